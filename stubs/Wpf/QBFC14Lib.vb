' Compile stand-in for the QuickBooks SDK's QBFC14 COM library (QBFC14Lib), so the WPF program compiles where
' the SDK is not installed: QBSessionManager and the interfaces and enums with only the members the code uses.
' Compile only: it talks to no QuickBooks, and its session methods throw.

Namespace QBFC14Lib
    ''' <summary>
    ''' Imitates the QBFC14 session manager and the request, response, filter and value interfaces
    ''' reached through it, as plain .NET interfaces. Unlike the real COM library, which opens
    ''' QuickBooks Desktop and runs qbXML requests against the company file, every method of
    ''' QBSessionManager throws NotSupportedException without touching its arguments. So no request
    ''' set or response can ever be obtained through it. Enums and interfaces carry only some of the
    ''' real members.
    ''' </summary>
    Public Class QBSessionManager
        Public Sub OpenConnection2(appID As String, appName As String, connType As ENConnectionType)
            ' Throws at once, where the real OpenConnection2 registers the application by ID and
            ' name with QuickBooks and opens a connection of the given type.
            Throw New NotSupportedException("QBFC14 compile stand-in")
        End Sub
        ''' <summary>
        ''' The real BeginSession opens the given company file in the given mode; here it throws, so
        ''' no session starts.
        ''' </summary>
        Public Sub BeginSession(qbFile As String, openMode As ENOpenMode)
            Throw New NotSupportedException("QBFC14 compile stand-in")
        End Sub
        ''' <summary>
        ''' Throws instead of returning the path of the open company file.
        ''' </summary>
        Public Function GetCurrentCompanyFileName() As String
            Throw New NotSupportedException("QBFC14 compile stand-in")
        End Function
        ''' <summary>
        ''' The real method returns an empty request set for the given country and qbXML version;
        ''' here it throws, so no request object is ever produced.
        ''' </summary>
        Public Function CreateMsgSetRequest(Country As String, QBXMLMajorVersion As Short, QBXMLMinorVersion As Short) As IMsgSetRequest
            Throw New NotSupportedException("QBFC14 compile stand-in")
        End Function
        ''' <summary>
        ''' Throws instead of sending the request set to QuickBooks and returning the matching
        ''' responses.
        ''' </summary>
        Public Function DoRequests(request As IMsgSetRequest) As IMsgSetResponse
            Throw New NotSupportedException("QBFC14 compile stand-in")
        End Function
        ''' <summary>
        ''' Throws instead of running a raw qbXML request string.
        ''' </summary>
        Public Function DoRequestsFromXMLString(qbXMLRequest As String) As IMsgSetResponse
            Throw New NotSupportedException("QBFC14 compile stand-in")
        End Function
        ''' <summary>
        ''' Throws, where the real EndSession ends the open session.
        ''' </summary>
        Public Sub EndSession()
            Throw New NotSupportedException("QBFC14 compile stand-in")
        End Sub
        ''' <summary>
        ''' Throws, where the real CloseConnection closes the connection to QuickBooks.
        ''' </summary>
        Public Sub CloseConnection()
            Throw New NotSupportedException("QBFC14 compile stand-in")
        End Sub
    End Class

    ''' <summary>
    ''' Lacks the real asInactiveOnly member; these two take the values 0 and 1 by position.
    ''' </summary>
    Public Enum ENActiveStatus
        asActiveOnly
        asAll
    End Enum

    Public Enum ENListDelType
        ldtAccount
        ldtClass
        ldtCustomer
        ldtCustomerType
        ldtEmployee
        ldtItemDiscount
        ldtItemInventory
        ldtItemInventoryAssembly
        ldtItemNonInventory
        ldtItemOtherCharge
        ldtItemService
        ldtPaymentMethod
        ldtSalesTaxCode
        ldtStandardTerms
        ldtVendor
    End Enum

    Public Enum ENTxnDelType
        tdtBill
        tdtCreditMemo
        tdtInvoice
        tdtJournalEntry
        tdtReceivePayment
        tdtSalesOrder
        tdtSalesReceipt
    End Enum

    ''' <summary>
    ''' Only omDontCare; the real enum also offers single-user and multi-user modes.
    ''' </summary>
    Public Enum ENOpenMode
        omDontCare
    End Enum

    ''' <summary>
    ''' Only the local QuickBooks Desktop type; the real enum also lists remote and launch-UI
    ''' connection types.
    ''' </summary>
    Public Enum ENConnectionType
        ctLocalQBD
    End Enum

    ''' <summary>
    ''' Only roeContinue; the real enum also has roeStop and roeRollback.
    ''' </summary>
    Public Enum ENRqOnError
        roeContinue
    End Enum

    ''' <summary>
    ''' Lacks the real itStop member, which ends an iterator early.
    ''' </summary>
    Public Enum ENiterator
        itStart
        itContinue
    End Enum

    ''' <summary>
    ''' Lacks the real mdNoMetaData member.
    ''' </summary>
    Public Enum ENmetaData
        mdMetaDataOnly
        mdMetaDataAndResponseData
    End Enum

    Public Enum ENJobStatus
        jsAwarded
        jsClosed
        jsInProgress
        jsNone
        jsNotAwarded
        jsPending
    End Enum

    Public Interface IRqAttributes
        Property OnError As ENRqOnError
    End Interface

    ''' <summary>
    ''' Holds only a small subset of the real request set's Append methods and properties.
    ''' </summary>
    Public Interface IMsgSetRequest
        ReadOnly Property Attributes As IRqAttributes
        Function ToXMLString() As String
        Sub ClearRequests()
        Function AppendAccountQueryRq() As IAccountQuery
        Function AppendBillQueryRq() As IBillQuery
        Function AppendChargeAddRq() As IChargeAdd
        Function AppendClassQueryRq() As IClassQuery
        Function AppendCreditMemoQueryRq() As ICreditMemoQuery
        Function AppendCurrencyQueryRq() As ICurrencyQuery
        Function AppendCustomerAddRq() As ICustomerAdd
        Function AppendCustomerModRq() As ICustomerMod
        Function AppendCustomerQueryRq() As ICustomerQuery
        Function AppendCustomerTypeQueryRq() As ICustomerTypeQuery
        Function AppendEmployeeAddRq() As IEmployeeAdd
        Function AppendEmployeeModRq() As IEmployeeMod
        Function AppendEmployeeQueryRq() As IEmployeeQuery
        Function AppendHostQueryRq() As IHostQuery
        Function AppendInvoiceQueryRq() As IInvoiceQuery
        Function AppendItemQueryRq() As IItemQuery
        Function AppendJournalEntryQueryRq() As IJournalEntryQuery
        Function AppendListDeletedQueryRq() As IListDeletedQuery
        Function AppendPaymentMethodQueryRq() As IPaymentMethodQuery
        Function AppendReceivePaymentQueryRq() As IReceivePaymentQuery
        Function AppendSalesOrderQueryRq() As ISalesOrderQuery
        Function AppendSalesReceiptQueryRq() As ISalesReceiptQuery
        Function AppendSalesTaxCodeQueryRq() As ISalesTaxCodeQuery
        Function AppendStandardTermsQueryRq() As IStandardTermsQuery
        Function AppendTxnDeletedQueryRq() As ITxnDeletedQuery
        Function AppendVendorAddRq() As IVendorAdd
        Function AppendVendorModRq() As IVendorMod
        Function AppendVendorQueryRq() As IVendorQuery
    End Interface

    Public Interface IMsgSetResponse
        ReadOnly Property ResponseList As IResponseList
        Function ToXMLString() As String
    End Interface

    ''' <summary>
    ''' Has no Count, unlike the real response list, so callers can only index into it.
    ''' </summary>
    Public Interface IResponseList
        Function GetAt(index As Integer) As IResponse
    End Interface

    Public Interface IResponse
        ReadOnly Property StatusCode As Integer
        ReadOnly Property StatusSeverity As String
        ReadOnly Property StatusMessage As String
        ReadOnly Property retCount As Integer
        ReadOnly Property iteratorID As String
        ReadOnly Property iteratorRemainingCount As Integer
        ReadOnly Property Detail As Object
    End Interface

    Public Interface IQBStringType
        Sub SetValue(val As String)
        Function GetValue() As String
    End Interface

    Public Interface IQBIdType
        Sub SetValue(val As String)
        Function GetValue() As String
    End Interface

    Public Interface IQBDateTimeType
        Sub SetValue(val As Date, Optional asDateOnly As Boolean = False)
    End Interface

    Public Interface IQBDateType
        Sub SetValue(val As Date)
    End Interface

    Public Interface IQBBoolType
        Sub SetValue(val As Boolean)
    End Interface

    Public Interface IQBAmountType
        Sub SetValue(val As Double)
        Function GetValue() As Double
        Function GetAsString() As String
    End Interface

    Public Interface IQBIntType
        Sub SetValue(val As Integer)
    End Interface

    Public Interface IQBUUIDType
        Sub SetValue(val As String)
    End Interface

    Public Interface IQBENActiveStatusType
        Sub SetValue(val As ENActiveStatus)
    End Interface

    Public Interface IQBENiteratorType
        Sub SetValue(val As ENiterator)
    End Interface

    Public Interface IQBENmetaDataType
        Sub SetValue(val As ENmetaData)
    End Interface

    Public Interface IQBENJobStatusType
        Sub SetValue(val As ENJobStatus)
    End Interface

    Public Interface IBSTRList
        ReadOnly Property Count As Integer
        Sub Add(val As String)
        Function GetAt(index As Integer) As String
    End Interface

    Public Interface IENListDelTypeList
        Sub Add(val As ENListDelType)
    End Interface

    Public Interface IENTxnDelTypeList
        Sub Add(val As ENTxnDelType)
    End Interface

    Public Interface IORListQuery
        ReadOnly Property ListIDList As IBSTRList
        ReadOnly Property ListFilter As IListFilter
    End Interface

    Public Interface IListFilter
        ReadOnly Property MaxReturned As IQBIntType
        ReadOnly Property ActiveStatus As IQBENActiveStatusType
        ReadOnly Property FromModifiedDate As IQBDateTimeType
    End Interface

    Public Interface IORCustomerListQuery
        ReadOnly Property ListIDList As IBSTRList
        ReadOnly Property CustomerListFilter As ICustomerListFilter
    End Interface

    Public Interface ICustomerListFilter
        ReadOnly Property MaxReturned As IQBIntType
        ReadOnly Property ActiveStatus As IQBENActiveStatusType
        ReadOnly Property FromModifiedDate As IQBDateTimeType
    End Interface

    Public Interface IORVendorListQuery
        ReadOnly Property ListIDList As IBSTRList
        ReadOnly Property VendorListFilter As IVendorListFilter
    End Interface

    Public Interface IVendorListFilter
        ReadOnly Property ActiveStatus As IQBENActiveStatusType
        ReadOnly Property FromModifiedDate As IQBDateTimeType
    End Interface

    Public Interface IORPaymentMethodListQuery
        ReadOnly Property PaymentMethodListFilter As IPaymentMethodListFilter
    End Interface

    Public Interface IPaymentMethodListFilter
        ReadOnly Property ActiveStatus As IQBENActiveStatusType
        ReadOnly Property FromModifiedDate As IQBDateTimeType
    End Interface

    Public Interface IORAccountListQuery
        ReadOnly Property AccountListFilter As IAccountListFilter
    End Interface

    Public Interface IAccountListFilter
        ReadOnly Property ActiveStatus As IQBENActiveStatusType
        ReadOnly Property FromModifiedDate As IQBDateTimeType
    End Interface

    Public Interface IORTxnQuery
        ReadOnly Property TxnFilter As ITxnFilter
    End Interface

    Public Interface ITxnFilter
        ReadOnly Property MaxReturned As IQBIntType
        ReadOnly Property ORDateRangeFilter As IORDateRangeFilter
    End Interface

    Public Interface IORTxnNoAccountQuery
        ReadOnly Property TxnFilterNoAccount As ITxnFilterNoAccount
    End Interface

    Public Interface ITxnFilterNoAccount
        ReadOnly Property ORDateRangeFilter As IORDateRangeFilter
    End Interface

    Public Interface IORInvoiceQuery
        ReadOnly Property InvoiceFilter As IInvoiceFilter
    End Interface

    Public Interface IInvoiceFilter
        ReadOnly Property MaxReturned As IQBIntType
        ReadOnly Property ORDateRangeFilter As IORDateRangeFilter
    End Interface

    Public Interface IORBillQuery
        ReadOnly Property BillFilter As IBillFilter
    End Interface

    Public Interface IBillFilter
        ReadOnly Property MaxReturned As IQBIntType
        ReadOnly Property ORDateRangeFilter As IORDateRangeFilter
    End Interface

    Public Interface IORDateRangeFilter
        ReadOnly Property ModifiedDateRangeFilter As IModifiedDateRangeFilter
        ReadOnly Property TxnDateRangeFilter As ITxnDateRangeFilter
    End Interface

    Public Interface IModifiedDateRangeFilter
        ReadOnly Property FromModifiedDate As IQBDateTimeType
    End Interface

    Public Interface ITxnDateRangeFilter
        ReadOnly Property ORTxnDateRangeFilter As IORTxnDateRangeFilter
    End Interface

    Public Interface IORTxnDateRangeFilter
        ReadOnly Property TxnDateFilter As ITxnDateFilter
    End Interface

    Public Interface ITxnDateFilter
        ReadOnly Property FromTxnDate As IQBDateType
    End Interface

    Public Interface IDeletedDateRangeFilter
        ReadOnly Property FromDeletedDate As IQBDateTimeType
    End Interface

    Public Interface IAddress
        ReadOnly Property Addr1 As IQBStringType
        ReadOnly Property Addr2 As IQBStringType
        ReadOnly Property Addr3 As IQBStringType
        ReadOnly Property City As IQBStringType
        ReadOnly Property State As IQBStringType
        ReadOnly Property PostalCode As IQBStringType
        ReadOnly Property Country As IQBStringType
    End Interface

    Public Interface IEmployeeAddress
        ReadOnly Property Addr1 As IQBStringType
        ReadOnly Property Addr2 As IQBStringType
        ReadOnly Property City As IQBStringType
        ReadOnly Property State As IQBStringType
        ReadOnly Property PostalCode As IQBStringType
    End Interface

    Public Interface IQBBaseRef
        ReadOnly Property ListID As IQBIdType
    End Interface

    Public Interface IAccountQuery
        ReadOnly Property ORAccountListQuery As IORAccountListQuery
    End Interface

    Public Interface IBillQuery
        ReadOnly Property ORBillQuery As IORBillQuery
        ReadOnly Property IncludeLineItems As IQBBoolType
        ReadOnly Property IncludeLinkedTxns As IQBBoolType
        ReadOnly Property OwnerIDList As IBSTRList
        ReadOnly Property iterator As IQBENiteratorType
        ReadOnly Property iteratorID As IQBUUIDType
        ReadOnly Property metaData As IQBENmetaDataType
    End Interface

    Public Interface IClassQuery
        ReadOnly Property ORListQuery As IORListQuery
    End Interface

    Public Interface ICreditMemoQuery
        ReadOnly Property ORTxnQuery As IORTxnQuery
        ReadOnly Property IncludeLineItems As IQBBoolType
    End Interface

    Public Interface ICurrencyQuery
        ReadOnly Property ORListQuery As IORListQuery
        ReadOnly Property metaData As IQBENmetaDataType
    End Interface

    Public Interface ICustomerQuery
        ReadOnly Property ORCustomerListQuery As IORCustomerListQuery
        ReadOnly Property IncludeRetElementList As IBSTRList
        ReadOnly Property OwnerIDList As IBSTRList
        ReadOnly Property iterator As IQBENiteratorType
        ReadOnly Property iteratorID As IQBUUIDType
    End Interface

    Public Interface ICustomerTypeQuery
        ReadOnly Property ORListQuery As IORListQuery
    End Interface

    Public Interface IEmployeeQuery
        ReadOnly Property ORListQuery As IORListQuery
        ReadOnly Property IncludeRetElementList As IBSTRList
    End Interface

    Public Interface IHostQuery
    End Interface

    Public Interface IInvoiceQuery
        ReadOnly Property ORInvoiceQuery As IORInvoiceQuery
        ReadOnly Property IncludeLineItems As IQBBoolType
        ReadOnly Property IncludeLinkedTxns As IQBBoolType
        ReadOnly Property OwnerIDList As IBSTRList
        ReadOnly Property iterator As IQBENiteratorType
        ReadOnly Property iteratorID As IQBUUIDType
        ReadOnly Property metaData As IQBENmetaDataType
    End Interface

    Public Interface IItemQuery
        ReadOnly Property ORListQuery As IORListQuery
        ReadOnly Property OwnerIDList As IBSTRList
        ReadOnly Property iterator As IQBENiteratorType
        ReadOnly Property iteratorID As IQBUUIDType
        ReadOnly Property metaData As IQBENmetaDataType
    End Interface

    Public Interface IJournalEntryQuery
        ReadOnly Property ORTxnQuery As IORTxnQuery
        ReadOnly Property IncludeLineItems As IQBBoolType
    End Interface

    Public Interface IListDeletedQuery
        ReadOnly Property ListDelTypeList As IENListDelTypeList
        ReadOnly Property DeletedDateRangeFilter As IDeletedDateRangeFilter
    End Interface

    Public Interface IPaymentMethodQuery
        ReadOnly Property ORPaymentMethodListQuery As IORPaymentMethodListQuery
    End Interface

    Public Interface IReceivePaymentQuery
        ReadOnly Property ORTxnQuery As IORTxnQuery
        ReadOnly Property IncludeLineItems As IQBBoolType
        ReadOnly Property iterator As IQBENiteratorType
        ReadOnly Property iteratorID As IQBUUIDType
    End Interface

    Public Interface ISalesOrderQuery
        ReadOnly Property ORTxnNoAccountQuery As IORTxnNoAccountQuery
        ReadOnly Property IncludeLineItems As IQBBoolType
        ReadOnly Property OwnerIDList As IBSTRList
    End Interface

    Public Interface ISalesReceiptQuery
        ReadOnly Property ORTxnQuery As IORTxnQuery
        ReadOnly Property IncludeLineItems As IQBBoolType
    End Interface

    Public Interface ISalesTaxCodeQuery
        ReadOnly Property ORListQuery As IORListQuery
    End Interface

    Public Interface IStandardTermsQuery
        ReadOnly Property ORListQuery As IORListQuery
    End Interface

    Public Interface ITxnDeletedQuery
        ReadOnly Property TxnDelTypeList As IENTxnDelTypeList
        ReadOnly Property DeletedDateRangeFilter As IDeletedDateRangeFilter
    End Interface

    Public Interface IVendorQuery
        ReadOnly Property ORVendorListQuery As IORVendorListQuery
        ReadOnly Property IncludeRetElementList As IBSTRList
    End Interface

    Public Interface ICustomerAdd
        ReadOnly Property Name As IQBStringType
        ReadOnly Property CompanyName As IQBStringType
        ReadOnly Property FirstName As IQBStringType
        ReadOnly Property MiddleName As IQBStringType
        ReadOnly Property LastName As IQBStringType
        ReadOnly Property Phone As IQBStringType
        ReadOnly Property AltPhone As IQBStringType
        ReadOnly Property Fax As IQBStringType
        ReadOnly Property Email As IQBStringType
        ReadOnly Property Contact As IQBStringType
        ReadOnly Property AltContact As IQBStringType
        ReadOnly Property AccountNumber As IQBStringType
        ReadOnly Property BillAddress As IAddress
        ReadOnly Property ShipAddress As IAddress
        ReadOnly Property ParentRef As IQBBaseRef
    End Interface

    Public Interface ICustomerMod
        ReadOnly Property ListID As IQBIdType
        ReadOnly Property EditSequence As IQBStringType
        ReadOnly Property Name As IQBStringType
        ReadOnly Property CompanyName As IQBStringType
        ReadOnly Property FirstName As IQBStringType
        ReadOnly Property MiddleName As IQBStringType
        ReadOnly Property LastName As IQBStringType
        ReadOnly Property Phone As IQBStringType
        ReadOnly Property AltPhone As IQBStringType
        ReadOnly Property Fax As IQBStringType
        ReadOnly Property Email As IQBStringType
        ReadOnly Property Contact As IQBStringType
        ReadOnly Property AltContact As IQBStringType
        ReadOnly Property AccountNumber As IQBStringType
        ReadOnly Property BillAddress As IAddress
        ReadOnly Property ShipAddress As IAddress
        ReadOnly Property ParentRef As IQBBaseRef
        ReadOnly Property CustomerTypeRef As IQBBaseRef
        ReadOnly Property CreditLimit As IQBAmountType
        ReadOnly Property JobDesc As IQBStringType
        ReadOnly Property JobStartDate As IQBDateType
        ReadOnly Property JobStatus As IQBENJobStatusType
    End Interface

    Public Interface IEmployeeAdd
        ReadOnly Property Name As IQBStringType
        ReadOnly Property FirstName As IQBStringType
        ReadOnly Property MiddleName As IQBStringType
        ReadOnly Property LastName As IQBStringType
        ReadOnly Property Phone As IQBStringType
        ReadOnly Property Email As IQBStringType
        ReadOnly Property PrintAs As IQBStringType
        ReadOnly Property EmployeeAddress As IEmployeeAddress
    End Interface

    Public Interface IEmployeeMod
        ReadOnly Property ListID As IQBIdType
        ReadOnly Property EditSequence As IQBStringType
        ReadOnly Property Name As IQBStringType
        ReadOnly Property FirstName As IQBStringType
        ReadOnly Property MiddleName As IQBStringType
        ReadOnly Property LastName As IQBStringType
        ReadOnly Property Phone As IQBStringType
        ReadOnly Property Email As IQBStringType
        ReadOnly Property PrintAs As IQBStringType
        ReadOnly Property EmployeeAddress As IEmployeeAddress
    End Interface

    Public Interface IVendorAdd
        ReadOnly Property Name As IQBStringType
        ReadOnly Property CompanyName As IQBStringType
        ReadOnly Property FirstName As IQBStringType
        ReadOnly Property MiddleName As IQBStringType
        ReadOnly Property LastName As IQBStringType
        ReadOnly Property Phone As IQBStringType
        ReadOnly Property Fax As IQBStringType
        ReadOnly Property Email As IQBStringType
        ReadOnly Property VendorAddress As IAddress
        ReadOnly Property IsVendorEligibleFor1099 As IQBBoolType
        ReadOnly Property VendorTaxIdent As IQBStringType
    End Interface

    Public Interface IVendorMod
        ReadOnly Property ListID As IQBIdType
        ReadOnly Property EditSequence As IQBStringType
        ReadOnly Property Name As IQBStringType
        ReadOnly Property CompanyName As IQBStringType
        ReadOnly Property FirstName As IQBStringType
        ReadOnly Property MiddleName As IQBStringType
        ReadOnly Property LastName As IQBStringType
        ReadOnly Property Phone As IQBStringType
        ReadOnly Property Fax As IQBStringType
        ReadOnly Property Email As IQBStringType
        ReadOnly Property VendorAddress As IAddress
        ReadOnly Property IsVendorEligibleFor1099 As IQBBoolType
        ReadOnly Property VendorTaxIdent As IQBStringType
    End Interface

    Public Interface IChargeAdd
        ReadOnly Property CustomerRef As IQBBaseRef
        ReadOnly Property ItemRef As IQBBaseRef
        ReadOnly Property Amount As IQBAmountType
        ReadOnly Property BilledDate As IQBDateType
        ReadOnly Property DueDate As IQBDateType
    End Interface

    ''' <summary>
    ''' The RetList interfaces from here on give only Count, apart from the customer, employee and
    ''' vendor lists that add GetAt, whereas every real RetList indexes its entries with GetAt.
    ''' </summary>
    Public Interface IAccountRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IBillRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IClassRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface ICreditMemoRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface ICurrencyRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface ICustomerRetList
        ReadOnly Property Count As Integer
        Function GetAt(index As Integer) As ICustomerRet
    End Interface

    Public Interface ICustomerTypeRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IEmployeeRetList
        ReadOnly Property Count As Integer
        Function GetAt(index As Integer) As IEmployeeRet
    End Interface

    Public Interface IInvoiceRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IJournalEntryRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IListDeletedRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IORItemRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IPaymentMethodRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IReceivePaymentRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface ISalesOrderRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface ISalesReceiptRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface ISalesTaxCodeRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IStandardTermsRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface ITxnDeletedRetList
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IVendorRetList
        ReadOnly Property Count As Integer
        Function GetAt(index As Integer) As IVendorRet
    End Interface

    Public Interface ICustomerRet
        ReadOnly Property ListID As IQBIdType
        ReadOnly Property EditSequence As IQBStringType
        ReadOnly Property Balance As IQBAmountType
        ReadOnly Property TotalBalance As IQBAmountType
    End Interface

    Public Interface IVendorRet
        ReadOnly Property ListID As IQBIdType
        ReadOnly Property EditSequence As IQBStringType
    End Interface

    Public Interface IEmployeeRet
        ReadOnly Property ListID As IQBIdType
        ReadOnly Property EditSequence As IQBStringType
    End Interface

    Public Interface IInvoiceRet
        ReadOnly Property TxnID As IQBIdType
        ReadOnly Property EditSequence As IQBStringType
    End Interface

    Public Interface IReceivePaymentRet
        ReadOnly Property TxnID As IQBIdType
        ReadOnly Property EditSequence As IQBStringType
    End Interface

    Public Interface IChargeRet
        ReadOnly Property TxnID As IQBIdType
    End Interface

    Public Interface IHostRet
        ReadOnly Property SupportedQBXMLVersionList As IBSTRList
    End Interface

End Namespace
