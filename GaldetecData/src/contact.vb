''' <summary>
''' Holds a person's name parts, job title and a primary-contact flag. fullName is rebuilt on each
''' read by joining first, middle and last names with single spaces. An empty or Nothing middle name
''' is dropped, so "Ann", "", "Lee" gives "Ann Lee".
''' </summary>
Public Class Contact

    Public Property salutation As String
    Public Property firstName As String
    Public Property middleName As String
    Public Property lastName As String

    Public Sub New()

    End Sub

    Public Sub New(salutation As String, firstName As String, middleName As String, lastName As String, title As String)
        Me.salutation = salutation
        Me.firstName = firstName
        Me.middleName = middleName
        Me.lastName = lastName
        Me.job_title = title
    End Sub

    Public ReadOnly Property fullName As String
        Get
            Return getFullName()
        End Get
    End Property

    Public Property job_title As String
    Public Property isPrimary As Boolean

    Private Function getFullName() As String
        If middleName <> "" Then
            Return firstName & " " & middleName & " " & lastName
        Else
            Return firstName & " " & lastName
        End If
    End Function

End Class
