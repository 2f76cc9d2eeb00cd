' Holds plain data records for vendors, sales tax codes, payment terms and a transaction check,
' with no logic beyond property storage. Vendor is the only type with a constructor, which sets up
' its nested objects before callers fill in fields. The other classes leave every reference
' property as Nothing until assigned.
Namespace Integrations.Accounting.QBD


    Public Class Vendor

        ''' <summary>
        ''' Creates both addresses and the email list up front, so callers can set address fields or
        ''' add emails right away without a null check; the properties stay settable, so assigning
        ''' Nothing later brings that check back.
        ''' </summary>
        Public Sub New()
            vendorAddress = New Address()
            shippingAddress = New Address()
            authorizedEmails = New List(Of String)
        End Sub

        ''' <summary>
        ''' Text identifier, kept separate from the integer recId; no code here ties the two
        ''' together.
        ''' </summary>
        Public Property id As String
        Public Property recId As Integer
        Public Property editSequence As String
        Public Property timeCreated As DateTime
        Public Property timeModified As DateTime
        Public Property isActive As Boolean
        Public Property classId As String
        Public Property className As String
        Public Property vendorName As String
        Public Property companyName As String
        Public Property salutation As String
        Public Property firstName As String
        Public Property middleName As String
        Public Property lastName As String
        Public Property jobTitle As String
        Public Property phone As String
        Public Property altPhone As String
        Public Property fax As String
        Public Property email As String
        Public Property emailDomain As String
        ''' <summary>
        ''' Starts empty, not Nothing, and accepts duplicate entries, since List(Of String) does no
        ''' checking.
        ''' </summary>
        Public Property authorizedEmails As List(Of String)
        Public Property Cc As String
        Public Property contact As String
        Public Property altContact As String
        Public Property nameOnCheck As String
        Public Property accountNumber As String
        Public Property notes As String
        Public Property vendorTypeId As String
        Public Property vendorType As String
        Public Property termsId As String
        Public Property termsName As String
        Public Property creditLimit As Double
        Public Property vendorTaxId As String
        Public Property is1099 As Boolean
        Public Property balance As Double
        Public Property billingRateId As String
        Public Property billingRate As String
        Public Property currencyId As String
        Public Property currency As String
        Public Property vendorAddress As Address
        Public Property shippingAddress As Address
        ''' <summary>
        ''' Neither flag is updated when other properties change; only the code that sets them
        ''' decides their meaning.
        ''' </summary>
        Public Property changed As Boolean
        Public Property added As Boolean
    End Class

    Public Class SalesTaxCode
        Public Property id As String
        Public Property editSequence As String
        Public Property timeCreated As DateTime
        Public Property timeModified As DateTime
        Public Property isActive As Boolean
        Public Property taxCode As String
        Public Property Desc As String
        Public Property isTaxable As Boolean
    End Class


    Public Class Term
        Public Property id As String
        Public Property editSequence As String
        Public Property timeCreated As DateTime
        Public Property timeModified As DateTime
        Public Property isActive As Boolean
        Public Property termName As String
        Public Property termtype As String
        ''' <summary>
        ''' Short fields hold whole numbers from -32768 to 32767 only, so larger day counts overflow
        ''' when assigned.
        ''' </summary>
        Public Property discountDays As Short
        Public Property discountPercent As Double
        Public Property dueDays As Short
        Public Property dayOfMonthDue As Short
        Public Property dueNextMonthDays As Short
        Public Property discountDayofMonth As Short
        Public Property discountAccount As String
    End Class

    Public Class TransCheck
        ''' <summary>
        ''' Integer key, unlike the String id used by the other three classes.
        ''' </summary>
        Public Property id As Integer
        Public Property trans_date As DateTime
        Public Property add_agg As String
    End Class


End Namespace
