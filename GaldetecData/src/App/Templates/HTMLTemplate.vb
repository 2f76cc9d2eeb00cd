' Holds a template's name next to its raw HTML text.
Namespace App.Templates
Public Class HTMLTemplate

	Public Property templateName As String
    Public Property templateHTML As String


End Class
End Namespace
