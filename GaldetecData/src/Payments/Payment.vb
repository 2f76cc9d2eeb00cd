Imports Galdetec.enums

Namespace Payments
''' <summary>
''' A recorded payment. The trailing comments give the storage column each property maps to.
''' </summary>
Public Class Payment
    Public Property recId As Integer ' int not null primary key?,
    Public Property Id As String 'varchar(50) not null,
    Public Property payTypeId As Integer 'int not null,
    Public Property customerId As String 'int null,
    Public Property userTypeId As Integer 'int not null,
    Public Property userRecId As Integer 'int not null,
    Public Property archived As Boolean '0 default,
    Public Property archivedTag As String 'varchar(50) null,
    Public Property accountingARAccountId As String 'int default null,
    Public Property accountingPayMethodId As String 'int null,
    'accountingMethodId int - likely unused
    Public Property accountingTransFeeAccountId As String 'varchar(50) default null,
    Public Property refnum As String 'varchar(50) not null,
    Public Property gatewayRefnum As String 'varchar(50) null,
    'refType varchar(50) not null,
    Public Property gatewayId As Integer 'int not null,
    Public Property gatewayStatus As String 'varchar(50) null,
    Public Property transactionId As String 'varchar(50) default null,
    Public Property memo As String 'varchar(50) default null,
    Public Property notes As String 'varchar(50) default null,
    ''' <summary>
    ''' Decimal properties start at 0 when not set, which matches the money columns' default of 0.
    ''' </summary>
    Public Property amount As Decimal 'money not null default 0,
    Public Property unusedAmount As Decimal 'money null default 0,
    Public Property discountAmount As Decimal 'money not null default 0,
    Public Property transFeeAmount As Decimal 'money not null default 0,
    Public Property paymentMethod As String ' not null ?, 'varchar(50) default null,
    Public Property paymentDate As Date ' Not null ?, 'datetime not null,
    Public Property transDate As Integer ' not null?, 'int default null,
    Public Property addedFlag As Boolean 'int not null default 0,
    Public Property changedFlag As Boolean 'int not null default 0,
    Public Property xmlAddAgg As String 'text null,

    ''' <summary>
    ''' The class does not create these three objects, so each is Nothing until assigned. Check them
    ''' before use, especially before looping over paymentLines.
    ''' </summary>
    Public Property offlineCreditCard As CreditCard
    Public Property bankInfo As BankAccount
    Public Property paymentLines As List(Of PaymentItem)
End Class

Public Class LegacyPayOptions
    Public Property ccnum As String
End Class

End Namespace
