Imports DigitalOcean.API.Models.Responses

Namespace Integrations.DataCenter.DigitalOcean
''' <summary>
''' Extends the library's Droplet response model with one added upStatus string property.
''' </summary>
Public Class Droplet
    Inherits Global.DigitalOcean.API.Models.Responses.Droplet

    Public Property upStatus As String

End Class
End Namespace
