' Plain data holders for customer records exchanged with QuickBooks Desktop: Customer adds
' QuickBooks fields to the shared galdetec customer class. The smaller classes carry custom-field
' pairs, customer types and the ids of deleted records and transactions. None of them has methods,
' so callers fill and read the properties directly.
Imports System.Xml.Serialization

Namespace Integrations.Accounting.QBD

    Public Class Customer
        Inherits galdetec.Data.Customers.Customer

        ''' <summary>
        ''' Members take the implicit values 0 to 5 in the order declared, so a jobStatus that is
        ''' never set reads as jsAwarded, not jsNone.
        ''' </summary>
        Public Enum ENjobStatus
            jsAwarded
            jsClosed
            jsInProgress
            jsNone
            jsNotAwarded
            jsPending
        End Enum

        ' Quickbooks Customer fields
        Public Property editSequence As String
        Public Property class_id As String
        Public Property class_name As String
        Public Property sales_tax_code_id As String
        Public Property sales_tax_code As String
        Public Property item_sales_tax_code_id As String
        Public Property item_sales_tax_code As String
        Public Property terms_id As String
        Public Property terms_name As String
        Public Property sales_rep_id As String
        Public Property sales_rep As String
        Public Property credit_card_number As String
        ''' <summary>
        ''' The expiry fields are Integers and default to 0 when never set, which is neither a valid
        ''' month nor a valid year.
        ''' </summary>
        Public Property cc_exp_mo As Integer
        Public Property cc_exp_yr As Integer
        Public Property cc_name_on_card As String
        Public Property cc_street_address As String
        Public Property cc_postal_code As String
        Public Property jobStatus As ENjobStatus
        Public Property jobDesc As String
        ''' <summary>
        ''' Job dates that are never set hold Date's default minimum value rather than Nothing, so a
        ''' missing date must be checked against that value.
        ''' </summary>
        Public Property jobStartDate As Date
        Public Property jobEndDate As Date
        Public Property jobProjectedEndDate As Date
        Public Property preferredPaymentMethodId As String
        Public Property notes As String
        Public Property contact_name As String
        Public Property salutation As String
        Public Property first_name As String
        Public Property middle_name As String
        Public Property last_name As String
        Public Property job_title As String
        Public Property phone As String
        Public Property altPhone As String
        Public Property altContact As String
        Public Property fax As String
        Public Property mobile As String
        Public Property email As String
        ''' <summary>
        ''' Both addresses and the extension list are created with each Customer, so they are not
        ''' Nothing after construction, though a caller can still assign Nothing to them.
        ''' </summary>
        Public Property billingAddress As New Address
        Public Property ShippingAddress As New Address
        Public Property dataExtList As New List(Of DataExt)
        'Qbd Backend processing fields
        Public Property changed As Boolean
        Public Property added As Boolean
        Public Property add_agg As String
    End Class

    ''' <summary>
    ''' Holds a name and value pair; nothing stops the Customer list from holding several pairs with
    ''' the same name.
    ''' </summary>
    Public Class DataExt
        Public Property name As String
        Public Property value As String
    End Class

    Public Class CustomerType
        Public Property id As String
        Public Property EditSequence As String
        Public Property customerTypeName As String
        Public Property fullname As String
        Public Property isActive As Boolean
    End Class

    Public Class DeletedItem
        Public Property record_id As String
    End Class

    ''' <summary>
    ''' Keeps a deletion type string alongside the record id, unlike DeletedItem, which keeps the id
    ''' alone.
    ''' </summary>
    Public Class DeletedTxn
        Public Property txnDelType As String
        Public Property record_id As String
    End Class

End Namespace
