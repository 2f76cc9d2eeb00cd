' Holds one customer record as plain properties with no behaviour: identity and hierarchy fields,
' name variants, audit times and balances, plus lists and single picks of contacts, addresses,
' phones and emails.
Imports Galdetec.Data.Emails
Namespace Customers
Public Class Customer
    Public Property Id As String
    Public Property recId As Integer
    Public Property parentId As String
    Public Property sublevel As Integer
    Public Property customerTypeId As String
    Public Property customerType As String
    Public Property firstName As String
    Public Property middleName As String
    Public Property lastName As String
    Public Property customerName As String
    Public Property customerNameFull As String
    Public Property companyName As String
    Public Property displayName As String
    Public Property domain As String
    Public Property currency As String
    Public Property timeCreated As DateTime
    Public Property timeModified As DateTime
    Public Property isActive As Boolean

    ''' <summary>
    ''' These five lists are created with each new instance, so code can add to them right away
    ''' without a Nothing check, unless a caller later assigns Nothing.
    ''' </summary>
    Public Property contacts As New List(Of Contact)
    Public Property billingAddresses As New List(Of Address)
    Public Property shippingAddresses As New List(Of Address)
    Public Property phoneNumbers As New List(Of PhoneNumber)
    Public Property emailAddresses As New List(Of EmailAddress)

    ''' <summary>
    ''' These are plain strings, separate from the Contact objects in the contacts list.
    ''' </summary>
    Public Property contact As String
    Public Property altContact As String
    ''' <summary>
    ''' Single-object references like this one start as Nothing, and nothing here links them to the
    ''' lists above.
    ''' </summary>
    Public Property primaryContact As Contact

    Public Property primaryEmail As EmailAddress
    Public Property invoiceToEmail As EmailAddress

    Public Property primaryPhone As PhoneNumber
    Public Property fax As PhoneNumber

    Public Property accountNumber As String
    ''' <summary>
    ''' Money amounts here are Double.
    ''' </summary>
    Public Property balance As Double
    Public Property totalBalance As Double
    Public Property creditLimit As Double
    Public Property deliveryMethod As String
    Public Property resaleNumber As String


End Class
End Namespace
