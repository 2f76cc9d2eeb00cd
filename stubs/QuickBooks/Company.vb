' Part of the QuickBooks Desktop stand-in: answers one qbXML request message set against the
' company data (an XDocument whose root holds the ...Ret records). Queries filter by the
' request's filters, adds store a new record with new IDs and times, mods and DataExt mods
' update a record; each answer carries a qbXML status code.
Imports System.Globalization
Imports System.Runtime.InteropServices

Friend Class Company
    Private ReadOnly m_data As XElement
    ''' <summary>True once an add or mod has changed the data.</summary>
    Public Changed As Boolean

    Private Shared ReadOnly TxnKinds As String() = {"Invoice", "SalesReceipt", "ReceivePayment", "CreditMemo", "Check", "Bill",
        "BillPaymentCheck", "BillPaymentCreditCard", "Estimate", "SalesOrder", "PurchaseOrder", "JournalEntry", "Deposit",
        "TimeTracking", "CreditCardCharge", "CreditCardCredit", "ItemReceipt", "VendorCredit", "Charge", "InventoryAdjustment"}
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public Sub New(ByVal doc As XDocument)
        m_data = doc.Root
    End Sub

    Public Function Process(ByVal request As String) As String
        Dim msgs As XElement = Nothing
        Try
            Dim rq = XDocument.Parse(request)
            If rq.Root.Name = "QBXML" Then msgs = rq.Root.Element("QBXMLMsgsRq")
        Catch ex As Exception
        End Try
        If msgs Is Nothing Then Throw ParseError()
        Dim rs As New XElement("QBXMLMsgsRs")
        For Each r In msgs.Elements
            Dim a = Answer(r)
            rs.Add(a)
            If CInt(a.@statusCode) >= 1000 AndAlso msgs.@onError <> "continueOnError" Then Exit For
        Next
        Return "<?xml version=""1.0"" ?>" & vbCrLf & New XElement("QBXML", rs).ToString
    End Function

    Private Shared Function ParseError() As Exception
        Return New COMException("QuickBooks found an error when parsing the provided XML text stream.", &H80040400)
    End Function

    Private Function Answer(ByVal r As XElement) As XElement
        Dim name = r.Name.LocalName
        If Not name.EndsWith("Rq") Then Throw ParseError()
        Dim rs As New XElement(name.Substring(0, name.Length - 2) & "Rs")
        If r.@requestID IsNot Nothing Then rs.@requestID = r.@requestID
        If name.EndsWith("QueryRq") Then
            Query(r, name.Substring(0, name.Length - 7), rs)
        ElseIf name = "DataExtModRq" OrElse name = "DataExtAddRq" Then
            DataExt(r.Elements.First, rs)
        ElseIf name.EndsWith("AddRq") Then
            Add(r, name.Substring(0, name.Length - 5), rs)
        ElseIf name.EndsWith("ModRq") Then
            Modify(r, name.Substring(0, name.Length - 5), rs)
        Else
            Throw ParseError()
        End If
        If rs.@statusCode Is Nothing Then SetStatus(rs, 0, "Status OK")
        Return rs
    End Function

    Private Shared Sub SetStatus(ByVal rs As XElement, ByVal code As Integer, ByVal message As String)
        rs.@statusCode = code.ToString
        rs.@statusSeverity = If(code >= 1000, "Error", If(code >= 500, "Warn", "Info"))
        rs.@statusMessage = message
    End Sub

    Private Shared Function IsKind(ByVal x As XElement, ByVal kind As String) As Boolean
        Dim n = x.Name.LocalName
        If Not n.EndsWith("Ret") Then Return False
        Return n = kind & "Ret" OrElse (kind = "Item" AndAlso n.StartsWith("Item")) OrElse (kind = "Terms" AndAlso n.EndsWith("TermsRet"))
    End Function

    Private Function Records(ByVal kind As String) As IEnumerable(Of XElement)
        Return m_data.Elements.Where(Function(x) IsKind(x, kind))
    End Function

    Private Shared Function Id(ByVal x As XElement) As String
        Return If(x.<ListID>.Value, x.<TxnID>.Value)
    End Function

    Private Shared Function FullName(ByVal x As XElement) As String
        Return If(x.<FullName>.Value, x.<Name>.Value)
    End Function

    ' ---- queries ----
    Private Sub Query(ByVal r As XElement, ByVal kind As String, ByVal rs As XElement)
        Dim found = Records(kind)
        Dim ids = r.Elements.Where(Function(e) e.Name = "ListID" OrElse e.Name = "TxnID").Select(Function(e) e.Value).ToList
        Dim names = r.<FullName>.Select(Function(e) e.Value).ToList
        Dim refs = r.<RefNumber>.Select(Function(e) e.Value).ToList
        If ids.Count > 0 Then found = found.Where(Function(x) ids.Contains(Id(x)))
        If names.Count > 0 Then found = found.Where(Function(x) names.Contains(FullName(x), StringComparer.OrdinalIgnoreCase))
        If refs.Count > 0 Then found = found.Where(Function(x) refs.Contains(x.<RefNumber>.Value))
        ' A list query without ListID or FullName returns active records only, unless ActiveStatus says otherwise.
        Dim active = If(r.<ActiveStatus>.Value, If(ids.Count + names.Count > 0, "All", "ActiveOnly"))
        If active <> "All" Then found = found.Where(Function(x) x.<IsActive>.Value Is Nothing OrElse (x.<IsActive>.Value = "true") = (active = "ActiveOnly"))
        Dim fromMod = r.Descendants("FromModifiedDate").FirstOrDefault
        Dim toMod = r.Descendants("ToModifiedDate").FirstOrDefault
        If fromMod IsNot Nothing Then found = found.Where(Function(x) ParseTime(x.<TimeModified>.Value) >= ParseTime(fromMod.Value))
        If toMod IsNot Nothing Then found = found.Where(Function(x) ParseTime(x.<TimeModified>.Value) < EndOf(toMod.Value))
        Dim fromTxn = r.Descendants("FromTxnDate").FirstOrDefault
        Dim toTxn = r.Descendants("ToTxnDate").FirstOrDefault
        If fromTxn IsNot Nothing Then found = found.Where(Function(x) ParseTime(x.<TxnDate>.Value) >= ParseTime(fromTxn.Value))
        If toTxn IsNot Nothing Then found = found.Where(Function(x) ParseTime(x.<TxnDate>.Value) < EndOf(toTxn.Value))
        ' Only ListID, TxnID, FullName, RefNumber, ActiveStatus, the modified and transaction date
        ' ranges, EntityFilter, PaidStatus and MaxReturned are applied here. Any other filter,
        ' such as NameFilter, DateMacro or AccountFilter, is ignored, and iterator attributes are
        ' not read, whereas QuickBooks applies them.
        Dim entity = r.<EntityFilter>.FirstOrDefault
        If entity IsNot Nothing Then
            Dim keys = entity.Elements.Select(Function(e) e.Value).ToList
            found = found.Where(Function(x) x.Elements.Any(Function(e) (e.Name = "CustomerRef" OrElse e.Name = "VendorRef" OrElse e.Name = "EntityRef" OrElse e.Name = "PayeeEntityRef") AndAlso
                (keys.Contains(e.<ListID>.Value) OrElse keys.Contains(e.<FullName>.Value))))
        End If
        Dim paid = r.<PaidStatus>.Value
        If paid = "PaidOnly" OrElse paid = "NotPaidOnly" Then found = found.Where(Function(x) (x.<IsPaid>.Value = "true") = (paid = "PaidOnly"))
        If r.<MaxReturned>.Value IsNot Nothing Then found = found.Take(CInt(r.<MaxReturned>.Value))

        Dim owners = r.<OwnerID>.Select(Function(e) e.Value).ToList
        Dim include = r.<IncludeRetElement>.Select(Function(e) e.Value).ToList
        Dim lines = r.<IncludeLineItems>.Value = "true"
        Dim n = 0
        For Each x In found.ToList
            Dim c As New XElement(x)
            ' Line items, custom fields (DataExtRet) and unasked elements are returned only when asked for.
            c.Elements.Where(Function(e) (Not lines AndAlso (e.Name.LocalName.EndsWith("LineRet") OrElse e.Name.LocalName.EndsWith("LineGroupRet"))) OrElse
                (e.Name = "DataExtRet" AndAlso Not owners.Contains(e.<OwnerID>.Value)) OrElse
                (include.Count > 0 AndAlso Not include.Contains(e.Name.LocalName))).Remove()
            rs.Add(c)
            n += 1
        Next
        ' An empty result gives status 1 even when specific ListIDs, TxnIDs or FullNames were
        ' asked for, whereas QuickBooks answers such a query with a 500 warning naming the element
        ' it could not find.
        If n = 0 Then SetStatus(rs, 1, "A query request did not find a matching object in QuickBooks")
    End Sub

    Private Shared Function ParseTime(ByVal s As String) As DateTimeOffset
        If String.IsNullOrEmpty(s) Then Return DateTimeOffset.MinValue
        Return DateTimeOffset.Parse(s, Inv, DateTimeStyles.AssumeLocal)
    End Function

    ''' <summary>A To date without a time takes in the whole day.</summary>
    Private Shared Function EndOf(ByVal s As String) As DateTimeOffset
        Return If(s.Length = 10, ParseTime(s).AddDays(1), ParseTime(s).AddSeconds(1))
    End Function

    ' ---- adds and mods ----
    Private Shared Function Stamp() As String
        Return DateTimeOffset.Now.ToString("yyyy-MM-ddTHH:mm:sszzz", Inv)
    End Function

    Private m_lastId As Long

    ''' <summary>A new ListID / TxnID / TxnLineID: the highest number in the file plus one, then the creation time.</summary>
    Private Function NewId() As String
        If m_lastId = 0 Then
            m_lastId = m_data.Descendants.Where(Function(e) e.Name = "ListID" OrElse e.Name = "TxnID" OrElse e.Name = "TxnLineID").
                Select(Function(e) Long.Parse(e.Value.Split("-"c)(0), NumberStyles.HexNumber, Inv)).
                DefaultIfEmpty(&H80000000L).Max
        End If
        m_lastId += 1
        Return m_lastId.ToString("X") & "-" & DateTimeOffset.UtcNow.ToUnixTimeSeconds
    End Function

    Private Shared Function NextEditSequence(ByVal old As String) As String
        Dim n = DateTimeOffset.UtcNow.ToUnixTimeSeconds
        Dim o As Long
        If Long.TryParse(old, o) AndAlso o >= n Then n = o + 1
        Return n.ToString
    End Function

    ''' <summary>An XxxAdd / XxxMod element as stored: line and applied-to elements become ...Ret.</summary>
    Private Function AsRet(ByVal e As XElement) As XElement
        Dim n = e.Name.LocalName
        If (n.EndsWith("LineAdd") OrElse n.EndsWith("LineMod") OrElse n.StartsWith("AppliedToTxn")) AndAlso (n.EndsWith("Add") OrElse n.EndsWith("Mod")) Then
            Dim c As New XElement(n.Substring(0, n.Length - 3) & "Ret")
            If n.EndsWith("LineAdd") OrElse e.<TxnLineID>.Value = "-1" Then c.Add(New XElement("TxnLineID", NewId()))
            c.Add(e.Elements.Where(Function(x) Not (x.Name = "TxnLineID" AndAlso x.Value = "-1")).Select(Function(x) AsRet(x)))
            Return c
        End If
        Return New XElement(e)
    End Function

    ''' <summary>Fills ListID and FullName of every ...Ref from the list it names; returns the first it cannot find.</summary>
    Private Function ResolveRefs(ByVal ret As XElement) As XElement
        For Each rf In ret.Descendants.Where(Function(e) e.Name.LocalName.EndsWith("Ref")).ToList
            Dim lid = rf.<ListID>.Value, fn = rf.<FullName>.Value
            Dim target = m_data.Elements.FirstOrDefault(Function(x) x.<ListID>.Value IsNot Nothing AndAlso
                (x.<ListID>.Value = lid OrElse (lid Is Nothing AndAlso String.Equals(FullName(x), fn, StringComparison.OrdinalIgnoreCase))))
            If target Is Nothing Then Return rf
            rf.RemoveNodes()
            rf.Add(New XElement("ListID", target.<ListID>.Value), New XElement("FullName", FullName(target)))
        Next
        Return Nothing
    End Function

    Private Sub SetFullName(ByVal ret As XElement)
        If ret.<Name>.Value Is Nothing Then Return
        Dim parent = ret.<ParentRef>.<FullName>.Value
        Dim fn = If(parent Is Nothing, ret.<Name>.Value, parent & ":" & ret.<Name>.Value)
        ret.<FullName>.Remove()
        ret.<Sublevel>.Remove()
        ret.Element("Name").AddAfterSelf(New XElement("FullName", fn), New XElement("Sublevel", fn.Count(Function(ch) ch = ":"c)))
    End Sub

    Private Shared Function Amount(ByVal x As XElement, ByVal name As String) As Decimal
        Dim v = x.Element(name)
        Return If(v Is Nothing, 0D, Decimal.Parse(v.Value, Inv))
    End Function

    Private Shared Sub SetAmount(ByVal x As XElement, ByVal name As String, ByVal value As Decimal)
        x.SetElementValue(name, value.ToString("0.00", Inv))
    End Sub

    Private Sub Add(ByVal r As XElement, ByVal kind As String, ByVal rs As XElement)
        Dim addEl = r.Element(kind & "Add")
        If addEl Is Nothing Then Throw ParseError()
        Dim isTxn = TxnKinds.Contains(kind)
        Dim ret As New XElement(kind & "Ret", New XElement(If(isTxn, "TxnID", "ListID"), NewId()),
            New XElement("TimeCreated", Stamp()), New XElement("TimeModified", Stamp()), New XElement("EditSequence", NextEditSequence("")))
        If isTxn Then ret.Add(New XElement("TxnNumber", m_data.Elements.Select(Function(x) CInt(If(x.<TxnNumber>.Value, "0"))).DefaultIfEmpty(0).Max + 1))
        ret.Add(addEl.Elements.Select(Function(e) AsRet(e)))
        Dim bad = ResolveRefs(ret)
        If bad IsNot Nothing Then
            SetStatus(rs, 3140, "There is an invalid reference to QuickBooks " & bad.Name.LocalName & " """ & If(bad.<FullName>.Value, bad.<ListID>.Value) & """ in the " & kind & ".")
            Return
        End If
        If isTxn Then
            Totals(ret, kind)
        Else
            ' An employee's name is made of the person's names.
            If kind = "Employee" AndAlso ret.<Name>.Value Is Nothing Then ret.Element("EditSequence").AddAfterSelf(New XElement("Name", (ret.<FirstName>.Value & " " & ret.<LastName>.Value).Trim))
            ' Lists with sublevels carry FullName (parent:child) and Sublevel.
            If kind = "Customer" OrElse kind = "Account" OrElse kind = "Class" OrElse kind.StartsWith("Item") Then SetFullName(ret)
            ' The name is checked only against records of the same kind, whereas QuickBooks keeps
            ' customer, vendor, employee and other names unique across all of those lists
            ' together.
            If Records(kind).Any(Function(x) String.Equals(FullName(x), FullName(ret), StringComparison.OrdinalIgnoreCase)) Then
                SetStatus(rs, 3100, "The name """ & FullName(ret) & """ of the list element is already in use.")
                Return
            End If
            If ret.<IsActive>.Value Is Nothing Then ret.Element("EditSequence").AddAfterSelf(New XElement("IsActive", "true"))
            If (kind = "Customer" OrElse kind = "Vendor") AndAlso ret.<Balance>.Value Is Nothing Then
                SetAmount(ret, "Balance", Amount(ret, "OpenBalance"))
                If kind = "Customer" Then SetAmount(ret, "TotalBalance", Amount(ret, "OpenBalance"))
            End If
        End If
        m_data.Add(ret)
        Changed = True
        rs.Add(New XElement(ret))
    End Sub

    ''' <summary>Line amounts and the totals of a new transaction, and what it does to the customer's balance and the invoices it pays.</summary>
    Private Sub Totals(ByVal ret As XElement, ByVal kind As String)
        ' The total is the plain sum of the line amounts: no sales tax is computed and no rate is
        ' taken from the item when a line gives none, unlike QuickBooks, which fills in both.
        Dim total = 0D
        For Each line In ret.Elements.Where(Function(e) e.Name.LocalName.EndsWith("LineRet"))
            If line.<Amount>.Value Is Nothing AndAlso line.<Rate>.Value IsNot Nothing Then SetAmount(line, "Amount", Amount(line, "Rate") * If(line.<Quantity>.Value Is Nothing, 1D, Amount(line, "Quantity")))
            total += Amount(line, "Amount")
        Next
        Dim customer = Records("Customer").FirstOrDefault(Function(x) x.<ListID>.Value = ret.<CustomerRef>.<ListID>.Value)
        Dim change = 0D
        Select Case kind
            Case "Invoice"
                SetAmount(ret, "Subtotal", total)
                SetAmount(ret, "AppliedAmount", 0D)
                SetAmount(ret, "BalanceRemaining", total)
                ret.SetElementValue("IsPaid", If(total <= 0, "true", "false"))
                change = total
            Case "SalesReceipt"
                SetAmount(ret, "TotalAmount", total)
            Case "CreditMemo"
                SetAmount(ret, "TotalAmount", total)
                SetAmount(ret, "CreditRemaining", total)
                change = -total
            Case "Check"
                If ret.<Amount>.Value Is Nothing Then SetAmount(ret, "Amount", total)
            Case "ReceivePayment"
                Dim applied = 0D
                ' IsAutoApply is not read, so a payment is applied only to the invoices named in
                ' AppliedToTxnAdd. A TxnID that matches no invoice is skipped rather than rejected
                ' as it is in QuickBooks.
                For Each a In ret.<AppliedToTxnRet>
                    Dim invoice = Records("Invoice").FirstOrDefault(Function(x) x.<TxnID>.Value = a.<TxnID>.Value)
                    If invoice Is Nothing Then Continue For
                    Dim paid = Amount(a, "PaymentAmount")
                    applied += paid
                    SetAmount(invoice, "AppliedAmount", Amount(invoice, "AppliedAmount") - paid)
                    SetAmount(invoice, "BalanceRemaining", Amount(invoice, "BalanceRemaining") - paid)
                    invoice.SetElementValue("IsPaid", If(Amount(invoice, "BalanceRemaining") <= 0, "true", "false"))
                    invoice.SetElementValue("TimeModified", Stamp())
                    invoice.SetElementValue("EditSequence", NextEditSequence(invoice.<EditSequence>.Value))
                Next
                SetAmount(ret, "UnusedPayment", Amount(ret, "TotalAmount") - applied)
                change = -Amount(ret, "TotalAmount")
        End Select
        If customer IsNot Nothing AndAlso change <> 0 Then
            SetAmount(customer, "Balance", Amount(customer, "Balance") + change)
            SetAmount(customer, "TotalBalance", Amount(customer, "TotalBalance") + change)
            customer.SetElementValue("TimeModified", Stamp())
        End If
    End Sub

    Private Sub Modify(ByVal r As XElement, ByVal kind As String, ByVal rs As XElement)
        Dim modEl = r.Element(kind & "Mod")
        If modEl Is Nothing Then Throw ParseError()
        Dim key = Id(modEl)
        Dim target = Records(kind).FirstOrDefault(Function(x) Id(x) = key)
        If target Is Nothing Then
            SetStatus(rs, 3120, "Object """ & key & """ specified in the request cannot be found.")
            Return
        End If
        If modEl.<EditSequence>.Value <> target.<EditSequence>.Value Then
            SetStatus(rs, 3200, "The provided edit sequence """ & modEl.<EditSequence>.Value & """ is out-of-date.")
            Return
        End If
        Dim updated As New XElement(target)
        ' Lines: the lines of a kind sent in the mod replace all of that kind; an existing TxnLineID keeps its other fields.
        For Each group In modEl.Elements.Where(Function(e) e.Name.LocalName.EndsWith("LineMod")).GroupBy(Function(e) e.Name.LocalName)
            Dim retName = group.Key.Substring(0, group.Key.Length - 3) & "Ret"
            Dim old = updated.Elements(retName).ToList
            old.Remove()
            For Each lm In group
                Dim line = AsRet(lm)
                Dim was = old.FirstOrDefault(Function(o) o.<TxnLineID>.Value = lm.<TxnLineID>.Value)
                If was IsNot Nothing Then
                    For Each f In line.Elements.ToList
                        was.Elements(f.Name).Remove()
                        was.Add(f)
                    Next
                    line = was
                End If
                updated.Add(line)
            Next
        Next
        For Each f In modEl.Elements.Where(Function(e) Not e.Name.LocalName.EndsWith("LineMod") AndAlso e.Name <> "ListID" AndAlso e.Name <> "TxnID" AndAlso e.Name <> "EditSequence")
            updated.Elements(f.Name).Remove()
            updated.Add(AsRet(f))
        Next
        Dim bad = ResolveRefs(updated)
        If bad IsNot Nothing Then
            SetStatus(rs, 3140, "There is an invalid reference to QuickBooks " & bad.Name.LocalName & " """ & If(bad.<FullName>.Value, bad.<ListID>.Value) & """ in the " & kind & ".")
            Return
        End If
        If updated.<FullName>.Value IsNot Nothing Then SetFullName(updated)
        ' Totals runs only for adds, so a mod that changes lines or amounts leaves Subtotal,
        ' BalanceRemaining, IsPaid and the customer's balance as they were, whereas QuickBooks
        ' recalculates them.
        updated.SetElementValue("TimeModified", Stamp())
        updated.SetElementValue("EditSequence", NextEditSequence(target.<EditSequence>.Value))
        target.ReplaceWith(updated)
        Changed = True
        Dim reply As New XElement(updated)
        reply.<DataExtRet>.Remove()
        rs.Add(reply)
    End Sub

    ''' <summary>DataExtMod / DataExtAdd: sets one custom field of a list record or transaction.</summary>
    Private Sub DataExt(ByVal d As XElement, ByVal rs As XElement)
        Dim target As XElement
        Dim key As String
        If d.<ListDataExtType>.Value IsNot Nothing Then
            key = If(d.<ListObjRef>.<ListID>.Value, d.<ListObjRef>.<FullName>.Value)
            target = Records(d.<ListDataExtType>.Value).FirstOrDefault(Function(x) x.<ListID>.Value = key OrElse String.Equals(FullName(x), key, StringComparison.OrdinalIgnoreCase))
        Else
            key = d.<TxnID>.Value
            target = Records(d.<TxnDataExtType>.Value).FirstOrDefault(Function(x) x.<TxnID>.Value = key)
        End If
        If target Is Nothing Then
            SetStatus(rs, 3120, "Object """ & key & """ specified in the request cannot be found.")
            Return
        End If
        Dim owner = If(d.<OwnerID>.Value, "0")
        Dim ext = target.<DataExtRet>.FirstOrDefault(Function(x) x.<OwnerID>.Value = owner AndAlso x.<DataExtName>.Value = d.<DataExtName>.Value)
        If ext Is Nothing Then
            ' A custom field that is not there yet is created as STR255TYPE with no DataExtDef
            ' behind it, whereas QuickBooks refuses a DataExtAdd or DataExtMod for a field name
            ' that has not been defined.
            ext = New XElement("DataExtRet", New XElement("OwnerID", owner), New XElement("DataExtName", d.<DataExtName>.Value), New XElement("DataExtType", "STR255TYPE"), New XElement("DataExtValue"))
            target.Add(ext)
        End If
        ext.SetElementValue("DataExtValue", d.<DataExtValue>.Value)
        Changed = True
        rs.Add(New XElement(ext))
    End Sub
End Class
