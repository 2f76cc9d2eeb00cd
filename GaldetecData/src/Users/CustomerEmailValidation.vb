' Records that carry an email check against a customer: the request fields, the matched user's
' details, the chosen follow-up flags, and a refusal flag with its reason. UserCustomerAccess
' pairs a customer with default, primary and archive flags and a UserPermissions object.
' CustomerEmailValidation and CustomerUserSearchResult each hold a list of these entries, while
' CustomerUser holds a single one.
Imports Galdetec.Data.Customers

Namespace Users
    Public Class CustomerEmailValidation
        Public Property emailAddress As String
        Public Property customerId As String
        Public Property makeDefaultCustomer As Boolean
        Public Property isNewPending As Boolean
        Public Property isAdded As Boolean = False
        Public Property matched As Boolean
        Public Property matchedUserRecId As String
        Public Property matchedUserTypeId As Integer
        Public Property matchedUserFullName As String
        Public Property matchedUserFirstName As String
        Public Property matchedUserLastName As String
        Public Property selected As Boolean
        Public Property sendInviteEmail As Boolean
        Public Property enableAutomation As Boolean
        Public Property resetInvoiceSendState As Boolean
        Public Property notAllowed As Boolean
        Public Property notAllowedReason As String
        ''' <summary>
        ''' A fresh list is created for each instance, so entries can be added at once without a
        ''' null check.
        ''' </summary>
        Public Property customerAccess As New List(Of UserCustomerAccess)
    End Class

    Public Class UserCustomerAccess
        Public Property CustomerName As String
        Public Property CustomerId As String
        Public Property isUserDefault As Boolean
        Public Property isCusPrimary As Boolean
        ''' <summary>
        ''' Each access entry gets its own permissions object, so changing one entry's permissions
        ''' never alters another's.
        ''' </summary>
        Public Property permissions As New Customers.UserPermissions
        Public Property logoUrl As String
        Public Property archived As Boolean
        Public Property archived_tag As String
    End Class

    Public Class CustomerUserSearchResult
        Public Property id As String
        Public Property firstName As String
        Public Property middleName As String
        Public Property lastName As String
        Public Property fullName As String
        Public Property emailAddress As String
        Public Property customerAccess As New List(Of UserCustomerAccess)
    End Class

    Public Class CustomerUser
        Inherits User
        Public Property isPrimary As String
        ''' <summary>
        ''' Holds a single access entry, unlike the lists kept by the validation and search result
        ''' classes.
        ''' </summary>
        Public Property CustomerAccess As UserCustomerAccess
    End Class

    Public Class EnableRequest
        Public Property user_type_id As Integer
        Public Property userid As String

        Public Property email As String = ""
    End Class
End Namespace
