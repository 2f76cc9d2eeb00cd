Imports Galdetec.Data.App
Namespace Integrations.Messaging.Emitter
    ''' <summary>
    ''' Exposes the base messaging message class unchanged under the Emitter namespace, adding no
    ''' members.
    ''' </summary>
    Public Class message
        Inherits Galdetec.Data.App.Messaging.message


    End Class
End Namespace
