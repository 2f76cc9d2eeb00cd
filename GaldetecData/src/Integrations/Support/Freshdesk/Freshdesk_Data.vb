' Holds Freshdesk company data: Company carries the full record, while a search result carries
' only id and name pairs.
Namespace Integrations.Support.Freshdesk
    Public Class Company
        Public Property id As String
        Public Property name As String
        Public Property description As String
        Public Property note As String
        Public Property domains As List(Of String)
        ''' <summary>
        ''' Values are typed Object, so readers must cast each custom field to its actual type.
        ''' </summary>
        Public Property custom_fields As Dictionary(Of String, Object)
        Public Property created_at As Date
        Public Property updated_at As Date
    End Class
    Public Class CompanySearchResult
        ''' <summary>
        ''' Each entry is a companyResult, not a full Company.
        ''' </summary>
        Public Property companies As List(Of companyResult)
    End Class
    Public Class companyResult
        Public Property id As String
        Public Property name As String
    End Class
End Namespace
