Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Vendor bills (VendorBills/frmVendorBills.aspx): lines, unbilled entries, received PO items, submit.</summary>
<Collection("Billing marks")>
Public Class VendorBillTests

    ''' <summary>
    ''' This user owns project VBP, and the constructor removes its time entries between tests.
    ''' </summary>
    Private Const User As String = "VBILLUSER"

    Public Sub New()
        AddWebUser(User, "Pass1")
        ' This must run before the PurchaseOrderDetail delete, because its subquery finds the
        ' received rows through the details of project VBP.
        Db.Execute("DELETE FROM PurchaseOrderReceived WHERE PODetailID IN (SELECT PODetailID FROM PurchaseOrderDetail WHERE ProjectID = 'VBP')")
        Db.Execute("DELETE FROM PurchaseOrderDetail WHERE ProjectID = 'VBP'")
        Db.Execute("DELETE FROM PurchaseOrder WHERE VendorID LIKE 'VBV%'")
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID LIKE 'VBV%' OR EmployeeID = @p0", User)
        Db.Execute("DELETE FROM ExpenseLog WHERE EmployeeID LIKE 'VBV%'")
        Db.Execute("DELETE FROM VendorBill WHERE VendorID LIKE 'VBV%'")
        ' Vendors VBV1 to VBV5 get IsSub -1, the value a saved vendor gets in VendorTests. ON
        ' CONFLICT keeps rows that already exist from an earlier run.
        Db.Execute("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub) SELECT 'VBV' || i, 'Bill', 'Vendor', 'Active', -1 FROM generate_series(1, 5) i ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID) VALUES ('VBP', 'Bills', 'Active', @p0) ON CONFLICT DO NOTHING", User)
        ' The activity's cost rate of 40 (not its bill rate of 60) and the expense's cost of 5 are
        ' the rates the tests expect in txtrate.
        Db.Execute("INSERT INTO Activity (ActivityID, ActivityDescription, AC_BillRate, AC_CostRate, IsInActive) VALUES ('VBA', 'Setup', 60, 40, 0) ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Expense (ExpID, ExpDescription, ExpCost, IsInActive) VALUES ('VBX', 'Paper', 5, 0) ON CONFLICT DO NOTHING")
    End Sub


    ''' <summary>
    ''' This returns the names of the form fields that match the pattern, in page order. The pattern
    ''' goes inside a capture group as is, so callers escape $ themselves.
    ''' </summary>
    Private Shared Function Names(ByVal page As String, ByVal pattern As String) As String()
        Return (From m As Match In Regex.Matches(page, "name=""(" & pattern & ")""") Select m.Groups(1).Value).ToArray()
    End Function

    ''' <summary>
    ''' This builds the flat name/value list that Submit takes: the given fields first, then each
    ''' box followed by "on". For example, Ticked({"a","b"}, "x", "1") gives
    ''' {"x","1","a","on","b","on"}.
    ''' </summary>
    Private Shared Function Ticked(ByVal boxes() As String, ByVal ParamArray fields() As String) As String()
        Return fields.Concat(boxes.SelectMany(Function(b) {b, "on"})).ToArray()
    End Function

    ''' <summary>
    ''' This posts a change of txtVendorID on a freshly loaded form and returns what Submit returns
    ''' for it. Later tests check web.LastPage for the prompts this raises.
    ''' </summary>
    Private Shared Function OpenBill(ByVal web As WebSession, ByVal vendor As String) As String
        web.LogIn(User, "Pass1")
        web.Get("/VendorBills/frmVendorBills.aspx")
        Return web.Submit("__EVENTTARGET", "txtVendorID", "__EVENTARGUMENT", "", "txtVendorID", vendor)
    End Function

    <Fact>
    Public Sub SaveEditDeleteLinesThenFindPrintAndDeleteTheBill()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/VendorBills/frmVendorBills.aspx")
            ' The bill number the new form proposes is kept so the bill can be reloaded and
            ' checked after the form is cleared.
            Dim bill As String = Box(web.LastPage, "txtBillNo")
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "")
            Assert.Contains("alert('Please Enter Vendor Id and Bill No ')", web.LastPage)
            web.Submit("__EVENTTARGET", "txtVendorID", "__EVENTARGUMENT", "", "txtVendorID", "VBV1")
            ' Changing txtActivity posts back and fills txtrate. VBA is an activity, so the rate
            ' comes out as its cost rate, 40.
            web.Submit("__EVENTTARGET", "txtActivity", "__EVENTARGUMENT", "", "txtProj", "VBP", "txtActivity", "VBA")
            Assert.Equal("40", Box(web.LastPage, "txtrate"))
            web.Submit("__EVENTTARGET", "txtActivity", "__EVENTARGUMENT", "", "txtProj", "VBP", "txtActivity", "VBX")
            Assert.Equal("5", Box(web.LastPage, "txtrate"))
            ' Three units at the expense rate of 5 give the $15.00 total.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtUnits", "3", "TxtDescription", "Copies")
            Assert.Contains("Total: $15.00", web.LastPage)
            ' Replacing chkSelected with ctl00 in a row's checkbox name gives that row's select
            ' link. Posting it loads the line into the edit boxes.
            web.Submit("__EVENTTARGET", Names(web.LastPage, "gridVendorBills\$ctl\d+\$chkSelected")(0).Replace("chkSelected", "ctl00"), "__EVENTARGUMENT", "")
            Assert.Equal("Copies", Box(web.LastPage, "TxtDescription"))
            ' Saving while the line is selected changes that line rather than adding a new one.
            ' The database then holds VBX with 4 units.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtUnits", "4")
            Assert.Equal("VBX", Db.Execute("SELECT ExpID FROM ExpenseLog WHERE EmployeeID = 'VBV1' AND ELUnits = 4"))
            ' The second line is 2 x 5 = 10, and the first is now 4 x 5 = 20, giving $30.00.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtProj", "VBP", "txtActivity", "VBX", "txtUnits", "2", "txtrate", "5", "TxtDescription", "Binding")
            Assert.Contains("Total: $30.00", web.LastPage)
            web.Submit("__EVENTTARGET", Names(web.LastPage, "gridVendorBills\$ctl\d+\$chkSelected")(1).Replace("chkSelected", "ctl00"), "__EVENTARGUMENT", "")
            ' The negative lookahead skips delete buttons that are rendered disabled. It takes the
            ' first enabled one, after the second line has been selected.
            Dim del As String = Regex.Match(web.LastPage, "name=""(gridVendorBills\$ctl\d+\$btnDel)""(?![^>]*disabled=)").Groups(1).Value
            ' An image button is clicked by posting its .x and .y coordinates.
            web.Submit(del & ".x", "1", del & ".y", "1")
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM ExpenseLog WHERE EmployeeID = 'VBV1' AND ELDescription = 'Binding'"))
            web.Submit("__EVENTTARGET", "lnkNew", "__EVENTARGUMENT", "")
            web.Submit("__EVENTTARGET", "lnkCancel", "__EVENTARGUMENT", "")
            Assert.Equal("", Box(web.LastPage, "txtBillNo"))
            web.Submit("__EVENTTARGET", "ViewVendorBillLink", "__EVENTARGUMENT", "")
            web.Submit("__EVENTTARGET", "txtBillNo", "__EVENTARGUMENT", "", "txtBillNo", bill)
            Assert.Equal("VBV1", Box(web.LastPage, "txtVendorID"))
            ' With the Binding line gone, only 4 x 5 = $20.00 is left.
            Assert.Contains("Total: $20.00", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkAttachFiles", "__EVENTARGUMENT", "")
            ' Vendor bills attach files with Type=7.
            Assert.Contains("FileAttach.aspx?ID=" & bill & "&Type=7", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkDelete", "__EVENTARGUMENT", "")
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM VendorBill WHERE BillNumber = @p0", bill))
            ' Deleting the bill also removes the expense lines saved on it.
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM ExpenseLog WHERE EmployeeID = 'VBV1'"))
            web.Submit("__EVENTTARGET", "lnkClose", "__EVENTARGUMENT", "")
            Assert.Contains("LogoutNavigator();", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub AnotherBillShowsItsOwnMemoAndLines()
        ' Both bills share one date parameter. Only the first has a memo, so switching to the
        ' second shows whether the memo is carried over.
        Db.Execute("INSERT INTO VendorBill (VendorBillID, BillNumber, BillDate, BillDueDate, VendorID, BillMemo) VALUES (gen_random_uuid(), 'VBMEMO1', @p0, @p0, 'VBV2', 'Rush order'), (gen_random_uuid(), 'VBMEMO2', @p0, @p0, 'VBV3', '')", Date.Today)
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/VendorBills/frmVendorBills.aspx")
            web.Submit("__EVENTTARGET", "ViewVendorBillLink", "__EVENTARGUMENT", "")
            web.Submit("__EVENTTARGET", "txtBillNo", "__EVENTARGUMENT", "", "txtBillNo", "VBMEMO1")
            Assert.Matches("<textarea [^>]*name=""txtMemo""[^>]*>\s*Rush order<", web.LastPage)
            web.Submit("__EVENTTARGET", "txtBillNo", "__EVENTARGUMENT", "", "txtBillNo", "VBMEMO2")
            ' \s*< requires the textarea to be empty, apart from whitespace, after switching from
            ' the bill that has a memo.
            Assert.Matches("<textarea [^>]*name=""txtMemo""[^>]*>\s*<", web.LastPage)
            ' A line saved without a description comes back empty when it is selected.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtProj", "VBP", "txtActivity", "VBX", "txtUnits", "1", "txtrate", "5", "TxtDescription", "")
            web.Submit("__EVENTTARGET", Names(web.LastPage, "gridVendorBills\$ctl\d+\$chkSelected")(0).Replace("chkSelected", "ctl00"), "__EVENTARGUMENT", "")
            Assert.Equal("", Box(web.LastPage, "TxtDescription"))
        End Using
    End Sub

    <Fact>
    Public Sub EditedLinesTakeTheBillsNewDate()
        ' Yesterday's date is used so that the new date differs from the date each line was saved
        ' with.
        Dim day As Date = Today.AddDays(-1)
        Using web As New WebSession()
            OpenBill(web, "VBV1")
            ' VBX saves an expense line and VBA saves a time line, so both tables are covered.
            For Each item As String In {"VBX", "VBA"}
                web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtProj", "VBP", "txtActivity", item, "txtUnits", "1", "txtrate", "5")
            Next
            For line As Integer = 0 To 1
                web.Submit("__EVENTTARGET", Names(web.LastPage, "gridVendorBills\$ctl\d+\$chkSelected")(line).Replace("chkSelected", "ctl00"), "__EVENTARGUMENT", "")
                web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "ddMonth", CStr(day.Month), "ddday", CStr(day.Day), "ddYear", CStr(day.Year))
            Next
            Assert.Equal(day, CDate(Db.Execute("SELECT ELDate FROM ExpenseLog WHERE EmployeeID = 'VBV1'")))
            Assert.Equal(day, CDate(Db.Execute("SELECT TEDate FROM TimeEntry WHERE EmployeeID = 'VBV1'")))
        End Using
    End Sub

    <Fact>
    Public Sub PullUnbilledTimeAndExpenseIntoTheBill()
        ' This is a posted, unbilled expense of 2 x 5 = 10. The time entry below is 3 hours at a
        ' cost of 40 = 120. Together they make the $130.00 total checked at the end.
        Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELPosted, ELBilled) VALUES (gen_random_uuid(), 'VBV2', 'VBP', 'VBX', @p0, 2, 5, -1, 'N')", Date.Today)
        Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, TECostRate, TEPosted, TEBillStatus) VALUES (gen_random_uuid(), 'VBV2', 'VBP', 'VBA', @p0, 3, 40, -1, 'L')", Date.Today)
        Using web As New WebSession()
            OpenBill(web, "VBV2")
            Assert.Contains("There are approved and unbilled", web.LastPage)
            ' Answering Yes to the unbilled prompt lists the entries with a checkbox each.
            web.Submit("BtnOkPnlMsgOnbilled", "Yes")
            Dim boxes() As String = Names(web.LastPage, "grdFrmTE\$ctl\d+\$chkSel")
            Assert.Equal(2, boxes.Length)
            web.Submit(Ticked(boxes, "__EVENTTARGET", "lnkOkTE", "__EVENTARGUMENT", "", "HiddenFieldUnbilledTE", "True"))
            ' Both pulled entries must point at the bill record created for VBV2.
            Dim bill As Object = Db.Execute("SELECT VendorBillID FROM VendorBill WHERE VendorID = 'VBV2'")
            Assert.Equal(bill, Db.Execute("SELECT VendorBillID FROM ExpenseLog WHERE EmployeeID = 'VBV2'"))
            Assert.Equal(bill, Db.Execute("SELECT VendorBillID FROM TimeEntry WHERE EmployeeID = 'VBV2'"))
            Assert.Contains("Total: $130.00", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub PullItemsReceivedWithoutABill()
        Db.Execute("INSERT INTO PurchaseOrder (POID, PONumber, PODate, VendorID) VALUES (gen_random_uuid(), 'VB-PO', @p0, 'VBV3')", Date.Today)
        ' The expense detail orders 5 units at 4, and the time detail (ItemType 1) orders 2 units
        ' at 40.
        Db.Execute("INSERT INTO PurchaseOrderDetail (PODetailID, POID, ProjectID, ItemID, ItemType, Description, Units, Rate) SELECT gen_random_uuid(), POID, 'VBP', 'VBX', 0, 'Paper', 5, 4 FROM PurchaseOrder WHERE VendorID = 'VBV3'")
        Db.Execute("INSERT INTO PurchaseOrderDetail (PODetailID, POID, ProjectID, ItemID, ItemType, Description, Units, Rate) SELECT gen_random_uuid(), POID, 'VBP', 'VBA', 1, 'Setup', 2, 40 FROM PurchaseOrder WHERE VendorID = 'VBV3'")
        ' Each detail is received one unit short: 4 units of the expense and 1 unit of the time.
        Db.Execute("INSERT INTO PurchaseOrderReceived (POReceiveID, PODetailID, UnitsReceived, DateReceived) SELECT gen_random_uuid(), PODetailID, Units - 1, @p0 FROM PurchaseOrderDetail WHERE ProjectID = 'VBP'", Date.Today)
        Using web As New WebSession()
            OpenBill(web, "VBV3")
            Assert.Contains("id=""Panel3""", web.LastPage)
            web.Submit("cmdPnlOk", "Yes")
            Dim boxes() As String = Names(web.LastPage, "gridPORecv\$ctl\d+\$chkSel")
            ' Both received rows are pulled through the single checkbox the grid shows.
            Assert.Single(boxes)
            web.Submit(Ticked(boxes, "__EVENTTARGET", "lnkOk", "__EVENTARGUMENT", "", "HiddenFieldUnReceivedPOs", "True"))
            Dim bill As Object = Db.Execute("SELECT VendorBillID FROM VendorBill WHERE VendorID = 'VBV3'")
            ' The expense line takes the received units at the order rate: 4 x 4 = 16.
            Assert.Equal(16D, CDec(Db.Execute("SELECT ELUnits * ELCost FROM ExpenseLog WHERE VendorBillID = @p0 AND ExpID = 'VBX'", bill)))
            Assert.Equal(1D, CDec(Db.Execute("SELECT TEHours FROM TimeEntry WHERE VendorBillID = @p0 AND ActivityID = 'VBA'", bill)))
            ' Every received row of project VBP is now linked to a bill, so the received-items
            ' panel is no longer shown.
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM PurchaseOrderReceived r JOIN PurchaseOrderDetail d USING (PODetailID) WHERE d.ProjectID = 'VBP' AND r.VendorBillID IS NULL"))
            Assert.DoesNotContain("id=""Panel3""", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub SubmitBillEntriesAndRefuseToDeleteABilledBill()
        Using web As New WebSession()
            OpenBill(web, "VBV4")
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtProj", "VBP", "txtActivity", "VBX", "txtUnits", "1", "txtrate", "5")
            web.Submit("__EVENTTARGET", "lnkSubmit", "__EVENTARGUMENT", "")
            Assert.Contains("alert('None of the time or expense records have been selected.')", web.LastPage)
            ' Ticking every line and submitting again leads to the submit form, which is told the
            ' submit came from the vendor bill.
            web.Submit(Ticked(Names(web.LastPage, "gridVendorBills\$ctl\d+\$chkSelected"), "__EVENTTARGET", "lnkSubmit", "__EVENTARGUMENT", ""))
            Assert.Equal("/TimeExpense/SubmitForm.aspx?PSubmit=FrmVendorBill", web.RedirectedTo.PathAndQuery)
            ' rbApprove approves the selected entries and sends the browser back to the bill form.
            ' The ApprovalStatus then reads 2.
            web.Submit("imgbtnOK.x", "1", "imgbtnOK.y", "1", "SubmitAction", "rbApprove")
            Assert.Equal("/VendorBills/frmVendorBills.aspx", web.RedirectedTo.AbsolutePath)
            Assert.Equal(2, Db.Execute("SELECT ApprovalStatus FROM ExpenseLog WHERE EmployeeID = 'VBV4'"))
            ' Giving the entry a TransactionID marks it as billed, so the bill delete that follows
            ' is refused.
            Db.Execute("UPDATE ExpenseLog SET TransactionID = gen_random_uuid() WHERE EmployeeID = 'VBV4'")
            web.Submit("__EVENTTARGET", "lnkDelete", "__EVENTARGUMENT", "")
            Assert.Contains("have already been billed.", web.LastPage)
            ' After the refusal the bill stays loaded on the form and remains in the database.
            Assert.Equal("VBV4", Box(web.LastPage, "txtVendorID"))
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM VendorBill WHERE VendorID = 'VBV4'"))
        End Using
    End Sub

    <Fact>
    Public Sub NothingSelectedLeavesOtherPagesSubmitsTheirOwn()
        ' After the alert, a submit from the time card is the time card's, not the bill's.
        Using web As New WebSession()
            OpenBill(web, "VBV5")
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtProj", "VBP", "txtActivity", "VBX", "txtUnits", "1", "txtrate", "5")
            web.Submit("__EVENTTARGET", "lnkSubmit", "__EVENTARGUMENT", "")
            Assert.Contains("alert('None of the time or expense records have been selected.')", web.LastPage)
            web.Get("/TimeExpense/TC2.aspx")
            ' TC2 was just loaded fresh, so every field of the time entry is posted together,
            ' dated today.
            web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpProj", User, "txtEmpProj2", "VBP", "txtActivity", "VBA", "txtTEDescription", "Setup",
                     "txtaHours", "1", "ddMonth2", CStr(Today.Month), "ddDay2", CStr(Today.Day), "ddYear2", CStr(Today.Year))
            web.Submit("__EVENTTARGET", "lnkSubmit", "__EVENTARGUMENT", "")
            ' Only the path is compared. The query must not send the approval back to the vendor
            ' bill form, and the redirect after approving shows that.
            Assert.Equal("/TimeExpense/SubmitForm.aspx", web.RedirectedTo.AbsolutePath)
            web.Submit("imgbtnOK.x", "1", "imgbtnOK.y", "1", "SubmitAction", "rbApprove")
            Assert.Equal("/TimeExpense/TC2.aspx", web.RedirectedTo.AbsolutePath)
        End Using
    End Sub
End Class
