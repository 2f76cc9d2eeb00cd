' Plain property classes describing a table request: each dtColumn carries its own dtColumnSearch
' filter (value plus regex flag), and dtOrder names a column by integer with a direction string.
Namespace App.DataTables
Public Class dtColumn
    Public Property name As String
    Public Property searchable As Boolean
    Public Property orderable As Boolean
    Public Property search As dtColumnSearch
    Public Property data As String
End Class
Public Class dtColumnSearch
    Public Property value As String
    Public Property regex As Boolean
End Class
Public Class dtOrder
    Public Property column As Integer
    Public Property dir As String
End Class
End Namespace
