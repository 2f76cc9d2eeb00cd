' Models a custom menu as a list of items with label, link, FAClassName and new-window flag.
Namespace App.Accounts


    Public Class CustomMenu
        ''' <summary>
        ''' Created with New, so it starts empty, not Nothing.
        ''' </summary>
        Property menuItems As New List(Of CustomMenuItem)
    End Class

    Public Class CustomMenuItem
        Property menuLabel As String
        Property menuLink As String
        Property FAClassName As String
        Property openNewWindow As Boolean
    End Class

End Namespace
