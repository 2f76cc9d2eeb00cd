' The Windows Forms program's sync jobs (the Synchronize tab), driven through Form1's controls
' against the portal and QuickBooks stand-ins.
Public Class SyncTests

    ' 2026-01-01 10:00 UTC: the portal's last syncs of accounts and customers.
    Private Const SeededLastSync As Long = 1767261600

    ''' <summary>
    ''' Unlike Harness.PortalAccount, this gives the typed account; it is looked up on every call,
    ''' so it finds the account that Reset reloaded.
    ''' </summary>
    Private Shared Function Account() As Global.Portal.PortalAccount
        Return Portal.Account(SyncKey)
    End Function

    ''' <summary>
    ''' Fresh state with the account active. The last sync dates are Shared fields that outlive a
    ''' form, so they start empty as in a new process; the portal's own ones come in at start.
    ''' </summary>
    Private Shared Sub Begin()
        ' Reset reloads the portal's data, so the account can only be changed after it.
        Reset()
        Account().Active = True
        ' Six data months: a first sync of transactions then reaches back less than the year that
        ' makes check_fullyear_ok ask the user.
        Account().DataMonths = 6
        ' Seeding accounts and customers at a known time lets the tests compare against
        ' SeededLastSync; the other types keep what the portal's data file holds.
        Account().Settings("last_sync_act") = SeededLastSync
        Account().Settings("last_sync_cus") = SeededLastSync
        ' GetFields returns public fields, and SetValue with Nothing needs each match to be
        ' Shared; fields with the prefix but not of type Date are skipped.
        For Each fld In GetType(Form1).GetFields().Where(Function(x) x.Name.StartsWith("last_sync_") AndAlso x.FieldType Is GetType(Date))
            fld.SetValue(Nothing, Date.MinValue)
        Next
    End Sub

    Private Shared Function Company() As XElement
        ' Loaded again on each call, so the assertions see what the program wrote during the sync.
        Return XDocument.Load(Environment.GetEnvironmentVariable("QB_COMPANY_FILE")).Root
    End Function

    ''' <summary>The names (or numbers) of the records sent to the portal for one type.</summary>
    Private Shared Function Sent(ByVal dt As String) As List(Of String)
        ' Each upload is a response document whose records sit two levels under QBXMLMsgsRs; a
        ' record is named by FullName, else RefNumber, else TxnID. An upload with no records adds
        ' nothing, so an empty list can still follow an upload of that type.
        Return Account().Uploads.Where(Function(u) u.DataType = dt).
            SelectMany(Function(u) XDocument.Parse(u.Xml).Root.Element("QBXMLMsgsRs").Elements.Elements).
            Select(Function(r) If(r.<FullName>.Value, If(r.<RefNumber>.Value, r.<TxnID>.Value))).ToList
    End Function

    ''' <summary>Waits for the sync thread that ThreadTimer follows to end.</summary>
    Private Shared Sub WaitForSync(ByVal f As Form1)
        ' ThreadTimer stays enabled while the sync thread runs; at 60 seconds the wait returns
        ' without failing, and the assertions that follow catch an unfinished sync.
        Dim until As Date = Now.AddSeconds(60)
        Do
            Pump(100)
        Loop While f.ThreadTimer.Enabled AndAlso Now < until
    End Sub

    Private Shared Sub Sync(ByVal f As Form1, ByVal item As String)
        f.sync_combo.SelectedItem = item
        ' The click only starts the sync thread; WaitForSync then pumps messages so the thread's
        ' updates reach the form.
        f.btnSync.PerformClick()
        WaitForSync(f)
    End Sub

    <Fact>
    Public Sub AllDataTypesSendsEveryTypeAndMovesEveryWatermark()
        Begin()
        ' One second is taken off so a watermark written in the same second as the start still
        ' meets the >= check.
        Dim started As Long = Module1.DateTimeToUnixTime(Now) - 1
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       ' Form1_Load turns the check off; with it on, the sync thread may not touch a control.
                       Control.CheckForIllegalCrossThreadCalls = True
                       Try
                           Sync(f, "All Data Types")
                       Finally
                           ' Turned off again in Finally because the flag is Shared and would stay
                           ' on for later tests.
                           Control.CheckForIllegalCrossThreadCalls = False
                       End Try
                       ' An enabled btnQuit and a progress bar back at 0 show the form returned to
                       ' idle.
                       Assert.True(f.btnQuit.Enabled)
                       Assert.Equal(0, f.pbCUS.Value)
                   End Sub)

        ' Every one of the thirteen types must have been uploaded, with its watermark moved to or
        ' past the start.
        For Each dt In {"act", "cus", "emp", "ven", "itm", "cls", "pmd", "trm", "tax", "inv", "sal", "pay", "crd"}
            Assert.Contains(dt, Account().Uploads.Select(Function(u) u.DataType))
            Assert.True(Account().Settings("last_sync_" & dt) >= started, dt)
        Next
        ' Items had no last sync: all of them go; transactions only for the data months (the one
        ' credit memo is from 2024); accounts from their last sync on.
        Assert.Equal({"Consulting", "Site Visit", "Mulch Bag"}, Sent("itm"))
        ' Empty, not absent: the loop above already showed a crd upload was made.
        Assert.Empty(Sent("crd"))
        ' Of the accounts, only the one changed after SeededLastSync is sent.
        Assert.Equal({"Service Income"}, Sent("act"))
        ' Single requires exactly one balance update for the whole run.
        Assert.Single(Account().Balances)
    End Sub

    <Fact>
    Public Sub OneTypeSendsWhatChangedSinceItsLastSyncAndThenNothing()
        Begin()
        ' Cleared so nothing from the portal is added to the company file before the customer
        ' sync.
        Account().PendingAdds.Clear()
        Dim firstRun As List(Of String) = Nothing
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       Sync(f, "Customers")
                       firstRun = Sent("cus")
                       Assert.True(Form1.last_sync_cus > Module1.UnixToDateTime(SeededLastSync))
                       ' Cleared so the second run's uploads can be checked on their own.
                       Account().Uploads.Clear()
                       Sync(f, "Customers")
                   End Sub)

        Assert.Equal({"Abbott Gardens", "Cole Residence"}, firstRun)
        ' The second run still makes exactly one customer upload, but it carries no records
        ' because nothing changed after the first run's watermark.
        Assert.Equal({"cus"}, Account().Uploads.Select(Function(u) u.DataType))
        Assert.Empty(Sent("cus"))
    End Sub

    <Fact>
    Public Sub CustomersOfAccount42520597TakeTheirCustomFieldsFromThePortal()
        Begin()
        ' Set on both the portal account and the program's settings, so the two agree on the new
        ' id.
        Account().AccountId = "42520597"
        Global.My.Settings.account_id = "42520597"
        OnUiThread(Sub() Sync(StartForm1(), "Customers"))

        ' Single fails if that customer is missing or duplicated; the last step collects all of
        ' its custom-field entries.
        Dim ext = Company().<CustomerRet>.Single(Function(r) r.<ListID>.Value = "80000011-1700000000").<DataExtRet>
        Assert.Equal({"North"}, ext.Where(Function(x) x.<DataExtName>.Value = "Region").Select(Function(x) x.<DataExtValue>.Value))
        ' The portal's empty "Route" is not written.
        Assert.DoesNotContain(ext, Function(x) x.<DataExtName>.Value = "Route")
    End Sub

    <Fact>
    Public Sub InboundAddsLandInQuickBooksAndTheirFeedbackReachesThePortal()
        Begin()
        ' The name is escaped as &amp; in the add XML; the assertions expect a plain ampersand on
        ' both sides.
        Account().PendingAdds.Add(New Global.Portal.PendingAdd With {.DataType = "cus", .Id = "503", .AddAgg = "<CustomerAdd><Name>Brook &amp; Söhne</Name></CustomerAdd>"})
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       ' Only the customer add is made here; the invoice add with id 502 checked
                       ' below is already pending in the portal's data file.
                       Sync(f, "Invoices")
                       Sync(f, "Customers")
                   End Sub)

        ' Names pass unchanged both ways, an ampersand and letters outside ASCII included.
        Dim cus As XElement = Company().<CustomerRet>.Single(Function(r) r.<Name>.Value = "Brook & Söhne")
        ' The feedback row carries the portal's id, the new ListID and EditSequence, then the
        ' name, linking the portal record to the company record.
        Assert.Equal({"503", cus.<ListID>.Value, cus.<EditSequence>.Value, "Brook & Söhne"}, Account().Feedback.Single(Function(r) r.Fields(0) = "503").Fields)
        Dim inv As XElement = Company().<InvoiceRet>.Single(Function(r) r.<RefNumber>.Value = "1004")
        ' Single also proves there is exactly one invoice feedback row.
        Dim row As Global.Portal.FeedbackRow = Account().Feedback.Single(Function(r) r.DataType = "inv")
        Assert.Equal("inv", row.DataType)
        Assert.Equal({"502", inv.<TxnID>.Value, inv.<EditSequence>.Value}, row.Fields)
        ' A pending add that has produced feedback must be gone from the portal's list.
        Assert.DoesNotContain(Account().PendingAdds, Function(a) a.DataType = "inv")
        ' The new invoice also goes up with the invoices changed since the last sync.
        Assert.Contains("1004", Sent("inv"))
    End Sub

    <Fact>
    Public Sub ChecksWrittenOnThePortalArePrintedIntoQuickBooks()
        Begin()
        Account().PendingAdds.Add(New Global.Portal.PendingAdd With {.DataType = "chk", .Id = "601", .AddAgg =
            "<CheckAdd><AccountRef><FullName>Checking</FullName></AccountRef><PayeeEntityRef><FullName>Harbor Utilities</FullName></PayeeEntityRef>" &
            "<RefNumber>2046</RefNumber><ExpenseLineAdd><AccountRef><FullName>Office Supplies</FullName></AccountRef><Amount>75.00</Amount></ExpenseLineAdd></CheckAdd>"})
        OnUiThread(Sub() Sync(StartForm1(), "Checks"))

        Dim chk As XElement = Company().<CheckRet>.Single(Function(r) r.<RefNumber>.Value = "2046")
        ' The amount is expected exactly as the add gave it, with two decimals.
        Assert.Equal("75.00", chk.<Amount>.Value)
        ' Single requires the check to be the only feedback row.
        Assert.Equal({"601", chk.<TxnID>.Value, chk.<EditSequence>.Value}, Account().Feedback.Single().Fields)
        ' The Checks job only writes inbound checks into the company file and uploads nothing.
        Assert.Empty(Account().Uploads)
    End Sub

    <Fact>
    Public Sub BalancesOfCustomersAndOpenInvoicesReachThePortal()
        Begin()
        OnUiThread(Sub() Sync(StartForm1(), "Payments"))

        Dim bal As Global.Portal.BalanceUpdate = Account().Balances.Single()
        ' Each entry is an id and two amounts joined by commas, and entries are joined by "|" in a
        ' fixed order; negative amounts keep their sign and two decimals.
        Assert.Equal("80000011-1700000000,350.00,350.00|80000012-1700000000,-25.00,-25.00|80000013-1700000000,120.00,120.00|80000014-1700000000,0.00,0.00", bal.Customers)
        Assert.Equal("80000019-1700000000,300.00,0.00|8000001B-1700000000,50.00,-50.00|8000001D-1700000000,120.00,0.00", bal.Invoices)
    End Sub

    <Fact>
    Public Sub AutoSyncRunsWhenDueAndSchedulesTheNextRun()
        Begin()
        Dim nextRun As String = ""
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       ' "Do you want your first sync to run now?"
                       AnswerMessageBox("Yes")
                       f.chkEnableSync.Checked = True
                       Dim until As Date = Now.AddSeconds(60)
                       Do
                           Pump(200)
                       Loop While (Account().Uploads.Count = 0 OrElse f.ThreadTimer.Enabled) AndAlso Now < until
                       nextRun = f.lblNextTime.Text
                   End Sub)

        Assert.Contains("inv", Account().Uploads.Select(Function(u) u.DataType))
        ' The next run is syncevery (4) hours after this one.
        Assert.InRange(Date.Parse(nextRun), Now.AddHours(4).AddMinutes(-2), Now.AddHours(4))
    End Sub

    <Fact>
    Public Sub ReinitializeAllDataRewindsEveryWatermarkOnceADay()
        Begin()
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       ' Button6 asks for confirmation first; Yes lets the rebuild go ahead.
                       AnswerMessageBox("Yes")
                       f.Button6.PerformClick()
                       ' Customers rewind to 1 January 1980 and invoices to six months back, the
                       ' DataMonths that Begin set; the minute of slack covers the time between
                       ' the click and this check.
                       Assert.Equal(Module1.DateTimeToUnixTime(New Date(1980, 1, 1)), Account().Settings("last_sync_cus"))
                       Assert.InRange(Account().Settings("last_sync_inv"), Module1.DateTimeToUnixTime(Now.AddMonths(-6)) - 60, Module1.DateTimeToUnixTime(Now.AddMonths(-6)))
                       ' A second rebuild the same day is refused and changes nothing.
                       Account().Settings("last_sync_cus") = SeededLastSync
                       ' The same-day refusal is shown in a message box, answered OK.
                       AnswerMessageBox("OK")
                       f.Button6.PerformClick()
                   End Sub)

        ' Checked after the UI thread ends: the value put back before the second click is
        ' unchanged.
        Assert.Equal(SeededLastSync, Account().Settings("last_sync_cus"))
    End Sub

    <Fact>
    Public Sub SyncResetMovesTheWatermarkOfTheChosenType()
        Begin()
        Dim d As New Date(2025, 3, 1)
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       f.combo_sync_reset.SelectedItem = "Invoices"
                       ' Armed before the click, since btnSyncReset opens the dialog modally.
                       WhenShown(Of frmSyncReset)(Sub(r)
                                                      r.DateTimePicker1.Value = d
                                                      r.btnOK.PerformClick()
                                                  End Sub)
                       f.btnSyncReset.PerformClick()
                   End Sub)

        Assert.Equal(d, Form1.last_sync_inv)
        Assert.Equal(Module1.DateTimeToUnixTime(d), Account().Settings("last_sync_inv"))
        ' Only the chosen type's watermark moves; customers keep the seeded value.
        Assert.Equal(SeededLastSync, Account().Settings("last_sync_cus"))

        ' The portal answers the setting with an error page: the reset still closes and moves the
        ' program's own watermark.
        Portal.Replies("/ws2/synch/setClientSetting.html") = "<html><body>502 Bad Gateway</body></html>"
        ' A second OnUiThread builds a new Form1, since the harness cleared the default instance
        ' after the first.
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       f.combo_sync_reset.SelectedItem = "Customers"
                       WhenShown(Of frmSyncReset)(Sub(r)
                                                      r.DateTimePicker1.Value = d
                                                      r.btnOK.PerformClick()
                                                  End Sub)
                       f.btnSyncReset.PerformClick()
                   End Sub)
        Assert.Equal(d, Form1.last_sync_cus)
        ' The portal keeps its seeded value while the program's Shared field has moved.
        Assert.Equal(SeededLastSync, Account().Settings("last_sync_cus"))
    End Sub

    <Fact>
    Public Sub SuperUserIsChosenFromThePortalsUsers()
        Begin()
        Dim listed As New List(Of String)
        Dim label As String = ""
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       WhenShown(Of frmSuperUser)(Sub(u)
                                                      listed.AddRange(u.lstUsers.Items.Cast(Of String))
                                                      ' Index 1 is the second user listed; the label and
                                                      ' super_user_id must follow that choice.
                                                      u.lstUsers.SelectedIndex = 1
                                                      u.btnOK.PerformClick()
                                                  End Sub)
                       f.Button5.PerformClick()
                       label = f.lblSuperUser.Text
                   End Sub)

        Assert.Equal({"Pat Morgan", "Alex Chen"}, listed)
        Assert.Equal("Alex Chen", label)
        ' super_user_id holds the portal's id for the chosen user, compared as text.
        Assert.Equal("9", Form1.super_user_id)
    End Sub

    <Fact>
    Public Sub QuickBooksNotAnsweringLeavesTheWatermark()
        Begin()
        Dim log As String = ""
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       f.sync_combo.SelectedItem = "Customers"
                       f.btnSync.PerformClick()
                       ' QuickBooks loses its company file before the sync thread reaches it.
                       Environment.SetEnvironmentVariable("QB_COMPANY_FILE", Path.Combine(Path.GetTempPath(), "no-company-file.xml"))
                       WaitForSync(f)
                       log = String.Join(vbLf, f.ListBox1.Items.Cast(Of String))
                   End Sub)

        ' The failure is logged and nothing is uploaded.
        Assert.Contains("QuickBooks Error", log)
        Assert.Empty(Account().Uploads)
        ' Pending add 501 from the portal's data file stays, since it never reached the company
        ' file.
        Assert.Contains(Account().PendingAdds, Function(a) a.Id = "501")
        Assert.Equal(SeededLastSync, Account().Settings("last_sync_cus"))
        ' Neither the portal's nor the program's customer watermark moves.
        Assert.Equal(Module1.UnixToDateTime(SeededLastSync), Form1.last_sync_cus)
    End Sub

    <Fact>
    Public Sub PortalRefusingTheUploadLeavesTheWatermark()
        Begin()
        ' Taken before the UI thread, so the same account object is changed inside and checked
        ' afterwards.
        Dim acct As Global.Portal.PortalAccount = Account()
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       f.sync_combo.SelectedItem = "Customers"
                       f.btnSync.PerformClick()
                       ' The portal stops taking the program's key before the sync thread posts.
                       acct.SyncKey = "SK-revoked"
                       WaitForSync(f)
                   End Sub)

        Assert.Empty(acct.Uploads)
        ' Without an accepted upload, the program's customer watermark stays at the seeded time.
        Assert.Equal(Module1.UnixToDateTime(SeededLastSync), Form1.last_sync_cus)
    End Sub

End Class
