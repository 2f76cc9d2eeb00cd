' Holds the same members as InvoiceTemplate but is a separate class. Moving values between the two
' therefore means copying each property.
Namespace App.Templates
Public Class SalesOrderTemplate

	Public Property Id As Integer
	Public Property templateTypeId As Integer
	Public Property templateName As String
	Public Property desc As String
	Public Property css As String
	Public Property header As String
	Public Property body As String
	Public Property footer As String
	Public Property isStandard As Boolean
	Public Property isActive As Boolean
	Public Property isDefault As Boolean
	Public Property isLegacy As Boolean
	Public Property legacyPath As String
	Public Property sortOrder As Integer
	Public Property createdById As Integer
	Public Property createdByName As String
	Public Property createDate As Integer
	Public Property modifiedDate As Integer


End Class
End Namespace
