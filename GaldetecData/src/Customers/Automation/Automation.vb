' Holds plain data classes for customer automation: a customer record with notice dates and a
' computed full name, email, delivery and past-due exemption settings, autopay on/off flags, and
' autopay rules. Each AutoPay rule owns a list of AutoPayAttribute entries, and each entry pairs a
' type with generic value slots. The only logic is the FullName getter; every other member is a
' property that keeps whatever its caller sets.
Imports System.Reflection.Emit

Namespace Customers.Automation
    Public Class Customer

        Public Property Id As String = ""
        Public Property recId As Integer
        Public Property firstName As String = ""
        Public Property middleName As String = ""
        Public Property lastName As String = ""
        Public Property invoiceToEmail As String = ""
        Public Property acctSummary As String = ""
        Public Property displayName As String = ""
        Public Property customerName As String = ""
        Public Property companyName As String = ""
        Public Property accountBalance As Double = 0
        ''' <summary>
        ''' The three notice dates have no initializer, so they hold the default Date value until a
        ''' caller assigns them; send_tier likewise starts at 0.
        ''' </summary>
        Public Property last_tier_1_notice As Date
        Public Property last_tier_2_notice As Date
        Public Property last_tier_3_notice As Date
        Public Property send_tier As Integer

        ''' <summary>
        ''' This backing field is rebuilt on every read of FullName, so it never holds a stale name
        ''' between reads.
        ''' </summary>
        Private _fullname As String = ""
        Public ReadOnly Property FullName As String
            Get
                ' VB treats Nothing as equal to "", so a null middle name takes this branch too.
                ' With first "Ann" and last "Lee": middle "" gives "Ann Lee", "B." gives "Ann B.
                ' Lee", and "B" also gives "Ann B. Lee" because a period is appended.
                If middleName = "" Then
                    _fullname = firstName & " " & lastName
                Else
                    If Right(middleName, 1) = "." Then
                        _fullname = firstName & " " & middleName & " " & lastName
                    Else
                        _fullname = firstName & " " & middleName & ". " & lastName
                    End If
                End If

                Return _fullname

            End Get
        End Property

    End Class

    Public Class AutomationSettings

        Public Property autoEmail As Boolean
        Public Property invoiceToEmail As String
        Public Property preferredDelivery As String
        Public Property pastDueExempt As Boolean
        ''' <summary>
        ''' The Nullable type lets this date be left as Nothing, separately from the pastDueExempt
        ''' flag.
        ''' </summary>
        Public Property pastDueExemptUntil As Nullable(Of Date)

    End Class

    Public Class AutoPaySettings

        Public Property enabled As Boolean = False
        Public Property customerCanCreate As Boolean = False
        Public Property paused As Boolean

    End Class

    Public Class AutoPay

        Public Property active As Boolean
        Public Property createdById As Integer
        Public Property createdByName As String
        Public Property createdByTypeId As Integer
        Public Property createdByType As String
        ''' <summary>
        ''' Now is evaluated when each instance is constructed, so a new rule is stamped with the
        ''' local creation time unless a caller overwrites it.
        ''' </summary>
        Public Property createDate As Date = Now
        Public Property dateCreatedUnix As Integer
        Public Property id As String
        Public Property name As String
        Public Property weight As Integer
        ''' <summary>
        ''' The list is created with the object, so callers can add attributes without a null check.
        ''' </summary>
        Public Property autoPayAttributes As List(Of AutoPayAttribute) = New List(Of AutoPayAttribute)
        Public Property startDate As Date
        Public Property endDate As Date
        Public Property customerCanEdit As Boolean = False
        Public Property customerCanDelete As Boolean = False
        Public Property notes As String


    End Class

    Public Class AutoPayAttribute

        Public Property attributeType As AutoPayAttributeType
        ''' <summary>
        ''' These are generic value slots. Nothing in this class ties a particular slot to a
        ''' particular attributeType.
        ''' </summary>
        Public Property stringVal1 As String
        Public Property stringVal2 As String
        Public Property stringVal3 As String
        Public Property amountVal As Decimal
        Public Property booleanVal As Boolean

    End Class

End Namespace
