' Holds the state of one synchronization job as a plain record of auto-implemented properties,
' with no methods, validation or derived values. Twelve job-level fields come first, followed by
' eighteen groups of twelve members, each group named by a three-letter prefix and laid out in the
' same order with the same types. Every value is set and read by outside code, so any rule linking
' one field to another has to be kept there. A new instance starts with every String as Nothing,
' every numeric field as 0 and every Boolean as False.
Namespace Integrations.Accounting.QBD.Sync
Public Class SyncJob
    ''' <summary>
    ''' Nothing until assigned, because nothing here generates or checks an identifier.
    ''' </summary>
    Public Property jobId As String
    Public Property account_id As Integer
    ''' <summary>
    ''' The job dates are plain Integer values rather than DateTime, so their unit and epoch depend
    ''' on the code that writes them. A value of 0 is the default, so it cannot be told apart from
    ''' an unset date by type alone.
    ''' </summary>
    Public Property dateCreated As Integer
    ''' <summary>
    ''' Stays 0 until assigned, which is also its value on any job that has not been given an end
    ''' date.
    ''' </summary>
    Public Property dateEnded As Integer
    ''' <summary>
    ''' isSingle and single_element are independent. Setting isSingle to True does not require
    ''' single_element to be filled, and clearing it does not reset single_element.
    ''' </summary>
    Public Property isSingle As Boolean
    Public Property single_element As String
    ''' <summary>
    ''' Defaults to False, so a job built without setting this flag reads as not ready.
    ''' </summary>
    Public Property readyToProcess As Boolean
    ''' <summary>
    ''' This value is not summed from the per-group Count fields. For example, actCount = 3 and
    ''' cusCount = 4 still leave totRecords at whatever value was last assigned.
    ''' </summary>
    Public Property totRecords As Integer
    ''' <summary>
    ''' Job-level error text, kept apart from each group's own Errors string. Neither one is copied
    ''' into the other here.
    ''' </summary>
    Public Property errorInfo As String
    ''' <summary>
    ''' This starts the first of eighteen prefixed groups. Each group has RecvDate, Data, LastSync,
    ''' Count, Del, Size, Processed, Status, Errors, Added, Updated and Deleted, in that order and
    ''' with the same types as here.
    ''' </summary>
    Public Property actRecvDate As Integer
    ''' <summary>
    ''' The payload is kept as an unparsed String. Nothing here ties actSize to the length of
    ''' actData, so writers must keep them in step if both are used.
    ''' </summary>
    Public Property actData As String
    Public Property actLastSync As Integer
    Public Property actCount As Integer
    Public Property actDel As Integer
    Public Property actSize As Integer
    ''' <summary>
    ''' False by default and never set automatically, even when actData is assigned.
    ''' </summary>
    Public Property actProcessed As Boolean
    ''' <summary>
    ''' Short limits the status to the range -32768 to 32767. No codes are defined here, so their
    ''' meaning comes from the writing code.
    ''' </summary>
    Public Property actStatus As Short
    Public Property actErrors As String
    ''' <summary>
    ''' Added, Updated and Deleted are stored separately from Count and Del. No relation between
    ''' them is enforced, so actAdded + actUpdated need not equal actCount.
    ''' </summary>
    Public Property actAdded As Integer
    Public Property actUpdated As Integer
    Public Property actDeleted As Integer
    ''' <summary>
    ''' Same twelve-member layout as the group above. Only the prefix differs, so code that handles
    ''' one group can be applied to another by changing the prefix.
    ''' </summary>
    Public Property cusRecvDate As Integer
    Public Property cusData As String
    Public Property cusLastSync As Integer
    Public Property cusCount As Integer
    Public Property cusDel As Integer
    Public Property cusSize As Integer
    Public Property cusProcessed As Boolean
    Public Property cusStatus As Short
    Public Property cusErrors As String
    Public Property cusAdded As Integer
    Public Property cusUpdated As Integer
    Public Property cusDeleted As Integer
    Public Property ctpRecvDate As Integer
    Public Property ctpData As String
    Public Property ctpLastSync As Integer
    Public Property ctpCount As Integer
    Public Property ctpDel As Integer
    Public Property ctpSize As Integer
    Public Property ctpProcessed As Boolean
    Public Property ctpStatus As Short
    Public Property ctpErrors As String
    Public Property ctpAdded As Integer
    Public Property ctpUpdated As Integer
    Public Property ctpDeleted As Integer
    Public Property venRecvDate As Integer
    Public Property venData As String
    Public Property venLastSync As Integer
    Public Property venCount As Integer
    Public Property venDel As Integer
    Public Property venSize As Integer
    Public Property venProcessed As Boolean
    Public Property venStatus As Short
    Public Property venErrors As String
    Public Property venAdded As Integer
    Public Property venUpdated As Integer
    Public Property venDeleted As Integer
    Public Property empRecvDate As Integer
    Public Property empData As String
    Public Property empLastSync As Integer
    Public Property empCount As Integer
    Public Property empDel As Integer
    Public Property empSize As Integer
    Public Property empProcessed As Boolean
    Public Property empStatus As Short
    Public Property empErrors As String
    Public Property empAdded As Integer
    Public Property empUpdated As Integer
    Public Property empDeleted As Integer
    Public Property pmdRecvDate As Integer
    Public Property pmdData As String
    Public Property pmdLastSync As Integer
    Public Property pmdCount As Integer
    Public Property pmdDel As Integer
    Public Property pmdSize As Integer
    Public Property pmdProcessed As Boolean
    Public Property pmdStatus As Short
    Public Property pmdErrors As String
    Public Property pmdAdded As Integer
    Public Property pmdUpdated As Integer
    Public Property pmdDeleted As Integer
    Public Property clsRecvDate As Integer
    Public Property clsData As String
    Public Property clsLastSync As Integer
    Public Property clsCount As Integer
    Public Property clsDel As Integer
    Public Property clsSize As Integer
    Public Property clsProcessed As Boolean
    Public Property clsStatus As Short
    Public Property clsErrors As String
    Public Property clsAdded As Integer
    Public Property clsUpdated As Integer
    Public Property clsDeleted As Integer
    Public Property itmRecvDate As Integer
    Public Property itmData As String
    Public Property itmLastSync As Integer
    Public Property itmCount As Integer
    Public Property itmDel As Integer
    Public Property itmSize As Integer
    Public Property itmProcessed As Boolean
    Public Property itmStatus As Short
    Public Property itmErrors As String
    Public Property itmAdded As Integer
    Public Property itmUpdated As Integer
    Public Property itmDeleted As Integer
    ''' <summary>
    ''' The pay group follows the same types as every other group. paySize is Integer and payStatus
    ''' is Short, like their counterparts.
    ''' </summary>
    Public Property payRecvDate As Integer
    Public Property payData As String
    Public Property payLastSync As Integer
    Public Property payCount As Integer
    Public Property payDel As Integer
    Public Property paySize As Integer
    Public Property payProcessed As Boolean
    Public Property payStatus As Short
    Public Property payErrors As String
    Public Property payAdded As Integer
    Public Property payUpdated As Integer
    Public Property payDeleted As Integer
    Public Property invRecvDate As Integer
    Public Property invData As String
    Public Property invLastSync As Integer
    Public Property invCount As Integer
    Public Property invDel As Integer
    Public Property invSize As Integer
    Public Property invProcessed As Boolean
    Public Property invStatus As Short
    Public Property invErrors As String
    Public Property invAdded As Integer
    Public Property invUpdated As Integer
    Public Property invDeleted As Integer
    Public Property taxRecvDate As Integer
    Public Property taxData As String
    Public Property taxLastSync As Integer
    Public Property taxCount As Integer
    Public Property taxDel As Integer
    Public Property taxSize As Integer
    Public Property taxProcessed As Boolean
    Public Property taxStatus As Short
    Public Property taxErrors As String
    Public Property taxAdded As Integer
    Public Property taxUpdated As Integer
    Public Property taxDeleted As Integer
    Public Property trmRecvDate As Integer
    Public Property trmData As String
    Public Property trmLastSync As Integer
    Public Property trmCount As Integer
    Public Property trmDel As Integer
    Public Property trmSize As Integer
    Public Property trmProcessed As Boolean
    Public Property trmStatus As Short
    Public Property trmErrors As String
    Public Property trmAdded As Integer
    Public Property trmUpdated As Integer
    Public Property trmDeleted As Integer
    Public Property crdRecvDate As Integer
    Public Property crdData As String
    Public Property crdLastSync As Integer
    Public Property crdCount As Integer
    Public Property crdDel As Integer
    Public Property crdSize As Integer
    Public Property crdProcessed As Boolean
    Public Property crdStatus As Short
    Public Property crdErrors As String
    Public Property crdAdded As Integer
    Public Property crdUpdated As Integer
    Public Property crdDeleted As Integer
    Public Property chkRecvDate As Integer
    Public Property chkData As String
    Public Property chkLastSync As Integer
    Public Property chkCount As Integer
    Public Property chkDel As Integer
    Public Property chkSize As Integer
    Public Property chkProcessed As Boolean
    Public Property chkStatus As Short
    Public Property chkErrors As String
    Public Property chkAdded As Integer
    Public Property chkUpdated As Integer
    Public Property chkDeleted As Integer
    Public Property jrnRecvDate As Integer
    Public Property jrnData As String
    Public Property jrnLastSync As Integer
    Public Property jrnCount As Integer
    Public Property jrnDel As Integer
    Public Property jrnSize As Integer
    Public Property jrnProcessed As Boolean
    Public Property jrnStatus As Short
    Public Property jrnErrors As String
    Public Property jrnAdded As Integer
    Public Property jrnUpdated As Integer
    Public Property jrnDeleted As Integer
    Public Property salRecvDate As Integer
    Public Property salData As String
    Public Property salLastSync As Integer
    Public Property salCount As Integer
    Public Property salDel As Integer
    Public Property salSize As Integer
    Public Property salProcessed As Boolean
    Public Property salStatus As Short
    Public Property salErrors As String
    Public Property salAdded As Integer
    Public Property salUpdated As Integer
    Public Property salDeleted As Integer
    Public Property ordRecvDate As Integer
    Public Property ordData As String
    Public Property ordLastSync As Integer
    Public Property ordCount As Integer
    Public Property ordDel As Integer
    Public Property ordSize As Integer
    Public Property ordProcessed As Boolean
    Public Property ordStatus As Short
    Public Property ordErrors As String
    Public Property ordAdded As Integer
    Public Property ordUpdated As Integer
    Public Property ordDeleted As Integer
    ''' <summary>
    ''' This is the last group. Adding another one means declaring all twelve members with these
    ''' same types, so that the per-group pattern holds for every prefix. Any code that maps these
    ''' properties by name depends on their exact spelling, including the mixed underscore and camel
    ''' case used by account_id and single_element.
    ''' </summary>
    Public Property bilRecvDate As Integer
    Public Property bilData As String
    Public Property bilLastSync As Integer
    Public Property bilCount As Integer
    Public Property bilDel As Integer
    Public Property bilSize As Integer
    Public Property bilProcessed As Boolean
    Public Property bilStatus As Short
    Public Property bilErrors As String
    Public Property bilAdded As Integer
    Public Property bilUpdated As Integer
    Public Property bilDeleted As Integer
End Class
End Namespace
