Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Billing: the navigator, the billing frame, bill review and its details, the billing schedule.</summary>
''' <remarks>Bill review and manual invoice mark every unbilled entry in the database, so their tests take turns.</remarks>
<Collection("Billing marks")>
Public Class BillingTests

    ''' <summary>
    ''' Every page visit in these tests logs in as this one web user, and the constructor re-creates
    ''' it before each test.
    ''' </summary>
    Private Const User As String = "BILLER"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this setup runs before every test. It leaves
    ''' BC1's projects with the same unbilled time and expense and none of the invoices, schedules
    ''' or payments that earlier tests added.
    ''' </summary>
    Public Sub New()
        AddWebUser(User, "Pass1")
        Db.Execute("INSERT INTO Client (ClientID, ClientCompany) VALUES ('BC1', 'Billed client') ON CONFLICT DO NOTHING")
        ' ON CONFLICT DO NOTHING keeps the client and project rows from earlier runs. BP1 has a
        ' contract amount of 10000, which the billing schedule test reads back; BP2 has none.
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ProjectConAmt, ClientID) VALUES ('BP1', 'Billed one', 'Active', 'Hourly', 10000, 'BC1'), ('BP2', 'Billed two', 'Active', 'Hourly', 0, 'BC1') ON CONFLICT DO NOTHING")
        For Each ls_Table As String In {"TimeEntry", "ExpenseLog", "TransactionTable", "BillingScheduleDetail"}
            ' 'BP''3' is the SQL spelling of BP'3, the project the apostrophe test adds. Clearing
            ' it here keeps that test's entries from piling up between runs.
            Db.Execute("DELETE FROM " & ls_Table & " WHERE ProjectID IN ('BP1', 'BP2', 'BP''3')")
        Next
        Db.Execute("DELETE FROM Payment WHERE ClientID = 'BC1'")
        Db.Execute("DELETE FROM BQSTable WHERE UserID = @p0", User)
        ' BP1 gets 3 h and 2 h at rate 100, so 300 + 200 = 500 of time. BP2 gets 1 h at 100, so
        ' 100. The -1 flags are the True value that VB and these tables use.
        Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, TEBillRate, TEBill, TEPosted, WUD) VALUES " &
                   "(gen_random_uuid(), @p0, 'BP1', 'BDRAW', @p1, 3, 100, -1, -1, 1), (gen_random_uuid(), @p0, 'BP1', 'BDRAW', @p1, 2, 100, -1, -1, 1), " &
                   "(gen_random_uuid(), @p0, 'BP2', 'BDRAW', @p1, 1, 100, -1, -1, 1)", User, Date.Today)
        ' This is BP1's one expense: 10 units whose charge amount is 5. It brings BP1's bill to
        ' 500 + 5 = 505, the figure the tests expect before any retainer or edit.
        Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELMarkup, ELChgAmt, ELBillable, ELPosted) VALUES (gen_random_uuid(), @p0, 'BP1', 'BMILES', @p1, 10, 0.5, 0, 5, -1, -1)", User, Date.Today)
    End Sub

    ''' <summary>The bill review for client BC1 (its projects BP1 and BP2), with today's entries.</summary>
    Private Shared Function OpenReview(ByVal web As WebSession) As String
        ' This logs in fresh and loads the page before the postback, so the submit carries the
        ' page's own form state.
        web.LogIn(User, "Pass1")
        web.Get("/Billing/BReview.aspx")
        ' Refresh with From and To both set to BC1 lists only BP1 and BP2. Without both fields the
        ' page only shows the FROM & TO alert.
        Return web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "", "txtFrom", "BC1", "txtTo", "BC1")
    End Function

    ''' <summary>Clicks the Select link of a project's row.</summary>
    Private Shared Function SelectBill(ByVal web As WebSession, ByVal project As String) As String
        ' The grid's Select links post back with HTML-encoded quotes (&#39;), so the pattern keeps
        ' them encoded. It picks the link whose next cell holds the project ID. If no row matches,
        ' the target is empty and the submit posts nothing useful.
        Dim ls_Row As String = Regex.Match(web.LastPage, "__doPostBack\(&#39;(gridBR\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)"">Select</a></td><td>" & project & "<").Groups(1).Value
        Return web.Submit("__EVENTTARGET", ls_Row, "__EVENTARGUMENT", "")
    End Function


    <Fact>
    Public Sub NavigatorShowsInvoicesAndBillingDue()
        ' This is an unprinted, non-draft invoice of 500 for BP1. The counts in the asserts below
        ' are matched with \d+ because other rows in the shared database also count.
        Db.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, TransactionInvBillAmt, TransactionInvSendBillFlag, IsDraft, InvoiceDate) VALUES (gen_random_uuid(), 'BN1', 'BP1', 'BC1', 500, 'Y', 0, @p0)", Date.Today)
        ' A schedule line due three days ago is what makes the navigator list "Process Invoice for
        ' BP1" at its amount of 1200.
        Db.Execute("INSERT INTO BillingScheduleDetail (BSDCounter, ProjectID, BSDBillNum, BSDDate, BSDAmount) VALUES (gen_random_uuid(), 'BP1', 1, @p0, 1200)", Date.Today.AddDays(-3))
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            Dim page As String = web.Get("/BillingNavigator.aspx")
            Assert.Matches("\d+ unprinted Invoices - \$", page)
            Assert.Contains(">Billing - Process Invoice for BP1 - $1,200.00<", page)
            Assert.Matches("You have \d+ open Invoices - \$", page)
            Assert.Contains("OpenTabbedPage(&#39;Billing/Billing.aspx&#39;,&#39;BillingSchedule&#39;,&#39;pnlBS&#39;)", page)
            ' Choosing BILLING only answers with an alert pointing to Billing Review. Choosing
            ' OPEN opens the invoice review page.
            web.Post("__EVENTTARGET", "lnkShowInvoices", "__EVENTARGUMENT", "", "lbInvoices", "BILLING")
            Assert.Contains("alert('You can process Invoices from Billing Review Screen')", web.LastPage)
            web.Post("__EVENTTARGET", "lnkShowInvoices", "__EVENTARGUMENT", "", "lbInvoices", "OPEN")
            Assert.Contains("OpenPage('Billing/InvReview.aspx','InvReview')", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub BillingFrameOpensTheTabItIsAskedFor()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            ' The tabname query value decides which tab the frame opens: pnlBS opens the schedule,
            ' and pnlTabBR opens bill review.
            Assert.Contains("showBillingPages('lnkBS','BillingSchedule.aspx');", web.Get("/Billing/Billing.aspx?tabname=pnlBS"))
            Assert.Contains("showBillingPages('lnkBR','BReview.aspx');", web.Get("/Billing/Billing.aspx?tabname=pnlTabBR"))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateSelectEditAndProcessABill()
        ' This is an older invoice on BP2 numbered BDUP1. Processing BP1 under that number must be
        ' refused as a duplicate.
        Db.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, InvoiceDate) VALUES (gen_random_uuid(), 'BDUP1', 'BP2', @p0)", Date.Today.AddDays(-40))
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Billing/BReview.aspx")
            web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "")
            Assert.Contains("alert('You must enter FROM & TO before generating bills.')", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "", "txtFrom", "BC1", "txtTo", "BC1")
            Assert.Contains("<td>BP2</td>", web.LastPage)
            SelectBill(web, "BP1")
            ' 505 is BP1's 500 of time plus its 5 of expense, from the constructor.
            Assert.Equal("505", Box(web.LastPage, "txtNetBill"))
            web.Submit("__EVENTTARGET", "lnkProcess", "__EVENTARGUMENT", "", "txtInvNo", "BDUP1")
            Assert.Contains("alert('This Invoice No. is associated with an existing Invoice..", web.LastPage)
            ' The submitted net bill of 450 overrides the computed 505. It is what gets stored as
            ' the invoice amount, and both of BP1's time entries become billed ('P').
            web.Submit("__EVENTTARGET", "lnkProcess", "__EVENTARGUMENT", "", "txtInvNo", "BINV1", "txtNetBill", "450")
            Assert.Contains("alert('Selected Bill was Successfully Processed.')", web.LastPage)
            Assert.Equal(450D, CDec(Db.Execute("SELECT TransactionInvBillAmt FROM TransactionTable WHERE TransactionInvNum = 'BINV1' AND ProjectID = 'BP1' AND IsDraft = 0")))
            Assert.Equal(2L, Db.Execute("SELECT COUNT(*) FROM TimeEntry WHERE ProjectID = 'BP1' AND TEBillStatus = 'P'"))
            ' Once processed, BP1 has nothing unbilled left, so the refreshed list drops it.
            Assert.DoesNotContain("<td>BP1</td>", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub SaveABillAsDraft()
        Using web As New WebSession()
            OpenReview(web)
            SelectBill(web, "BP2")
            ' Draft saves without an invoice number. The check below expects the stored number to
            ' begin with "<" and the amount to be BP2's 100.
            web.Submit("__EVENTTARGET", "lnkDraft", "__EVENTARGUMENT", "")
            Assert.Contains("alert('Selected Bill was Successfully Processed.')", web.LastPage)
            Assert.StartsWith("<", CStr(Db.Execute("SELECT TransactionInvNum FROM TransactionTable WHERE ProjectID = 'BP2' AND IsDraft = -1 AND TransactionInvBillAmt = 100")))
        End Using
    End Sub

    <Fact>
    Public Sub AutoApplyTheRetainerAndUseTheScheduleReminderDate()
        ' This is a 300 retainer payment for BC1. The next row ties that payment to BP1 with
        ' invoice number '0', which is how the review finds retainer available to BP1.
        Db.Execute("INSERT INTO Payment (PayID, ClientID, PayDate, PayAmt, PayRetainer) VALUES (gen_random_uuid(), 'BC1', @p0, 300, -1)", Date.Today)
        Db.Execute("INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, PayID, TransactionInvNum, InvoiceDate) SELECT gen_random_uuid(), 'BP1', 'BC1', PayID, '0', @p0 FROM Payment WHERE ClientID = 'BC1'", Date.Today)
        ' This schedule line for BP2 falls 30 days ahead. It only matters once the reminder-date
        ' option is on, which hides BP2 because its date is not yet due.
        Db.Execute("INSERT INTO BillingScheduleDetail (BSDCounter, ProjectID, BSDBillNum, BSDDate, BSDAmount) VALUES (gen_random_uuid(), 'BP2', 1, @p0, 800)", Date.Today.AddDays(30))
        Using web As New WebSession()
            OpenReview(web)
            SelectBill(web, "BP1")
            ' Before auto-apply, the whole 300 shows as available and none as applied.
            Assert.Equal("300", Box(web.LastPage, "txtRetAvail"))
            Assert.Equal("0", Box(web.LastPage, "txtRetainer"))
            web.Submit("__EVENTTARGET", "chkAutoApplyRetainer", "__EVENTARGUMENT", "", "chkAutoApplyRetainer", "on")
            ' The bill is selected again because the auto-apply postback rebuilds the figures. The
            ' net then becomes 505 - 300 = 205.
            SelectBill(web, "BP1")
            Assert.Equal("300", Box(web.LastPage, "txtRetainer"))
            Assert.Equal("205", Box(web.LastPage, "txtNetBill"))
            Assert.Contains("<td>BP2</td>", web.LastPage)
            web.Submit("__EVENTTARGET", "chkUseBillingScheduleReminderDate", "__EVENTARGUMENT", "", "chkUseBillingScheduleReminderDate", "on")
            Assert.DoesNotContain("<td>BP2</td>", web.LastPage)
            Assert.Contains("<td>BP1</td>", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub AutoApplyReplacesTheRetainerAScheduleAlreadyHolds()
        ' A schedule of 400 already holds 100 of retainer; 1000 of retainer is paid for its project.
        Db.Execute("INSERT INTO Payment (PayID, ClientID, PayDate, PayAmt, PayRetainer) VALUES (gen_random_uuid(), 'BC1', @p0, 1000, -1)", Date.Today)
        ' This ties the 1000 retainer to BP2. The schedule line below bills 400 and already
        ' records 100 of retainer applied.
        Db.Execute("INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, PayID, TransactionInvNum, InvoiceDate) SELECT gen_random_uuid(), 'BP2', 'BC1', PayID, '0', @p0 FROM Payment WHERE ClientID = 'BC1'", Date.Today)
        Db.Execute("INSERT INTO BillingScheduleDetail (BSDCounter, ProjectID, BSDBillNum, BSDDate, BSDAmount, BSDRetainerAppliedAmt) VALUES (gen_random_uuid(), 'BP2', 1, @p0, 400, 100)", Date.Today)
        Using web As New WebSession()
            OpenReview(web)
            web.Submit("__EVENTTARGET", "chkAutoApplyRetainer", "__EVENTARGUMENT", "", "chkAutoApplyRetainer", "on")
            SelectBill(web, "BP2")
            ' Auto-apply sets the retainer to the schedule's full 400 rather than adding to the
            ' 100 it held. That leaves 400 - 400 = 0 to bill, with 600 of the 1000 unused.
            Assert.Equal("400", Box(web.LastPage, "txtRetainer"))
            Assert.Equal("0", Box(web.LastPage, "txtNetBill"))
        End Using
    End Sub

    <Fact>
    Public Sub ProcessAJointInvoice()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Billing/BReview.aspx")
            web.Submit("__EVENTTARGET", "chkJointInvoice", "__EVENTARGUMENT", "", "chkJointInvoice", "on")
            ' Only From is given here, yet the joint list still shows BC1's two projects, as the
            ' count below checks.
            web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "", "txtFrom", "BC1")
            ' Each listed project has a joint checkbox named after its grid row. The row prefixes
            ' are kept so both rows can be ticked and numbered in one post.
            Dim rows As MatchCollection = Regex.Matches(web.LastPage, "name=""(gridBR\$ctl\d+)\$chkJoint""")
            Assert.Equal(2, rows.Count)
            ' Posting with no joint box ticked must be refused before anything is written.
            web.Submit("__EVENTTARGET", "lnkProcess", "__EVENTARGUMENT", "")
            Assert.Contains("alert('No Bill is selected for processing.')", web.LastPage)
            ' Both rows carry the same joint invoice number BJ1. The check then finds two
            ' transaction rows under it, each flagged as joint (-1).
            web.Submit("__EVENTTARGET", "lnkProcess", "__EVENTARGUMENT", "",
                       rows(0).Groups(1).Value & "$chkJoint", "on", rows(0).Groups(1).Value & "$txtJInvNo", "BJ1",
                       rows(1).Groups(1).Value & "$chkJoint", "on", rows(1).Groups(1).Value & "$txtJInvNo", "BJ1")
            Assert.Contains("alert('Joint Invoice was Successfully Processed.')", web.LastPage)
            Assert.Equal(2L, Db.Execute("SELECT COUNT(*) FROM TransactionTable WHERE TransactionInvNum = 'BJ1' AND TransactionJointInv = -1"))
        End Using
    End Sub

    <Fact>
    Public Sub AJointInvoiceKeepsItsEditsWhileAnotherUserRefreshes()
        ' The second session, logged in as the same user, is used only to refresh its own review
        ' between the first session's postbacks.
        Using web As New WebSession(), other As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Billing/BReview.aspx")
            web.Submit("__EVENTTARGET", "chkJointInvoice", "__EVENTARGUMENT", "", "chkJointInvoice", "on")
            web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "", "txtFrom", "BC1")
            ' Here each row's Select link is followed by its joint invoice boxes.
            Dim lo_Rows As MatchCollection = Regex.Matches(web.LastPage, "(gridBR\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)"">Select<")
            web.Submit("__EVENTTARGET", lo_Rows(0).Groups(1).Value, "__EVENTARGUMENT", "")
            ' Posting only txtDiscount, with no event target, keeps the typed 25 in the selected
            ' row's edits. The next selection must then show that row's own 0.
            web.Submit("txtDiscount", "25")
            web.Submit("__EVENTTARGET", lo_Rows(1).Groups(1).Value, "__EVENTARGUMENT", "")
            Assert.Equal("0", Box(web.LastPage, "txtDiscount"))
            ' The other session's refresh of the same client must not wipe the first session's
            ' unsaved edit. Re-selecting row 0 should still show 25.
            OpenReview(other)
            web.Submit("__EVENTTARGET", lo_Rows(0).Groups(1).Value, "__EVENTARGUMENT", "")
            Assert.Equal("25", Box(web.LastPage, "txtDiscount"))
        End Using
    End Sub

    <Fact>
    Public Sub ListAndProcessAProjectWhoseIDHasAnApostrophe()
        Db.Execute("INSERT INTO Client (ClientID, ClientCompany) VALUES ('BC2', 'Second client') ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ProjectConAmt, ClientID) VALUES ('BP''3', 'Billed three', 'Active', 'Hourly', 0, 'BC2') ON CONFLICT DO NOTHING")
        ' BP'3 gets 4 h at 100, so the bill below shows 400. The SQL doubles the apostrophe, while
        ' the page and SelectBill use the plain BP'3.
        Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, TEBillRate, TEBill, TEPosted, WUD) VALUES (gen_random_uuid(), @p0, 'BP''3', 'BDRAW', @p1, 4, 100, -1, -1, 1)", User, Date.Today)
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Billing/BReview.aspx")
            web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "", "txtFrom", "BC2", "txtTo", "BC2")
            SelectBill(web, "BP'3")
            Assert.Equal("400", Box(web.LastPage, "txtNetBill"))
            web.Submit("__EVENTTARGET", "lnkProcess", "__EVENTARGUMENT", "", "txtInvNo", "BAPOS1")
            Assert.Contains("alert('Selected Bill was Successfully Processed.')", web.LastPage)
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM TransactionTable WHERE ProjectID = 'BP''3' AND TransactionInvNum = 'BAPOS1'"))
        End Using
    End Sub

    <Fact>
    Public Sub AMemoStaysWithItsTimeEntryWhenTheDetailsAreSorted()
        Using web As New WebSession()
            OpenReview(web)
            SelectBill(web, "BP1")
            web.Submit("__EVENTTARGET", "lnkTD", "__EVENTARGUMENT", "")
            ' The Amount header's postback target is read from the page, since its generated
            ' control name is not fixed.
            Dim sortByAmount As String = Regex.Match(web.LastPage, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Amount<").Groups(1).Value
            web.Submit("__EVENTTARGET", sortByAmount, "__EVENTARGUMENT", "")
            ' Sorting by amount can move the 3-hour row, so it is found by its hours each time,
            ' not by position.
            SelectThreeHours(web)
            ' The memo is typed and a sort is posted in the same request. The memo must follow its
            ' time entry to the new row order, not stay at the old row index.
            web.Submit("__EVENTTARGET", sortByAmount, "__EVENTARGUMENT", "", "txtTEMemo", "Three hours")
            SelectThreeHours(web)
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "")
            ' Only the 3-hour entry should carry the memo. The 2-hour entry's memo is read through
            ' COALESCE so that a NULL and an empty memo both count as "".
            Assert.Equal("Three hours", CStr(Db.Execute("SELECT TEMemo FROM TimeEntry WHERE ProjectID = 'BP1' AND TEHours = 3")))
            Assert.Equal("", CStr(Db.Execute("SELECT COALESCE(TEMemo, '') FROM TimeEntry WHERE ProjectID = 'BP1' AND TEHours = 2")))
        End Using
    End Sub

    ''' <summary>Clicks the Select link of the 3-hour time entry in the time details.</summary>
    Private Shared Sub SelectThreeHours(ByVal web As WebSession)
        ' The details grid shows hours with four decimals, so the 3-hour entry's box holds
        ' "3.0000". The row prefix from its name is also the prefix of that row's Select link
        ' ($ctl00).
        Dim ls_Row As String = Regex.Match(web.LastPage, "value=""3\.0000"" name=""(gridTD\$ctl\d+)\$txtBHrs""").Groups(1).Value
        web.Submit("__EVENTTARGET", ls_Row & "$ctl00", "__EVENTARGUMENT", "")
    End Sub

    <Fact>
    Public Sub MarkTimeBilledAndExcludeAnExpenseInTheDetails()
        Using web As New WebSession()
            OpenReview(web)
            SelectBill(web, "BP1")
            web.Submit("__EVENTTARGET", "lnkTD", "__EVENTARGUMENT", "")
            ' Time details opens by redirect. RedirectedTo checks where the session ended up, not
            ' just what the page says.
            Assert.Equal("/Billing/TEDetails.aspx", web.RedirectedTo.AbsolutePath)
            Dim firstTime As String = Regex.Match(web.LastPage, "name=""(gridTD\$ctl\d+)\$chkMarkBilled""").Groups(1).Value
            ' The first time row is marked billed and given rate 120. The checks below expect one
            ' entry billed ('P') and the other still 'L' at its original rate of 100.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", firstTime & "$chkMarkBilled", "on", firstTime & "$txtBillRate", "120")
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM TimeEntry WHERE ProjectID = 'BP1' AND TEBillStatus = 'P'"))
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM TimeEntry WHERE ProjectID = 'BP1' AND TEBillStatus = 'L' AND TEBillRate = 100"))
            web.Submit("__EVENTTARGET", "LinkReturn", "__EVENTARGUMENT", "")
            Assert.Equal("/Billing/BReview.aspx", web.RedirectedTo.AbsolutePath)
            ' Back on the review, the bills are generated again before BP1 can be selected for its
            ' expense details.
            web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "", "txtFrom", "BC1", "txtTo", "BC1")
            SelectBill(web, "BP1")
            web.Submit("__EVENTTARGET", "lnkExpDetails", "__EVENTARGUMENT", "")
            Assert.Equal("/Billing/ExpDetails.aspx", web.RedirectedTo.AbsolutePath)
            Dim expense As String = Regex.Match(web.LastPage, "name=""(gridED\$ctl\d+)\$chkExclude""").Groups(1).Value
            ' Excluding the one expense is expected to store ELBilled 'N' for it.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", expense & "$chkExclude", "on")
            Assert.Equal("N", Db.Execute("SELECT ELBilled FROM ExpenseLog WHERE ProjectID = 'BP1'"))
            web.Submit("__EVENTTARGET", "lnkReturn", "__EVENTARGUMENT", "")
            Assert.Equal("/Billing/BReview.aspx", web.RedirectedTo.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub ChooseColumnsPrintTheReviewAndClose()
        Using web As New WebSession()
            OpenReview(web)
            web.Submit("__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "")
            ' Printing needs a selected bill; without one the page only alerts.
            Assert.Contains("alert('No Bill is selected for printing.')", web.LastPage)
            SelectBill(web, "BP1")
            web.Submit("__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            web.Submit("__EVENTTARGET", "LnkColChooser", "__EVENTARGUMENT", "")
            ' The chooser's URL is relative to the Billing folder ("../"). The captured part is
            ' then fetched from the site root.
            Dim chooser As String = Regex.Match(web.LastPage, "window.open\('\.\./(ColumnChooser\.aspx\?[^']*)'").Groups(1).Value
            Assert.Contains("<h3>Bill Review Details.rpl</h3>", web.Get("/WebiReports/Report_View.aspx"))
            Assert.Contains(">Manager</label>", web.Get("/" & chooser))
            ' Saving with only the first three columns ticked hides the rest, Manager among them.
            ' The reopened review below must drop that column and keep Description.
            web.Post("cmdSave", "Save", "chkColumns$0", "on", "chkColumns$1", "on", "chkColumns$2", "on")
            Assert.Contains("window.opener.__doPostBack('', '')", web.LastPage)
            OpenReview(web)
            Assert.DoesNotContain(">Manager</a>", web.LastPage)
            Assert.Contains(">Description</a>", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkClose", "__EVENTARGUMENT", "")
            ' Closing the review hands control to the navigator's logout script.
            Assert.Contains("LogoutNavigator();", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub KeepAProjectsBillingSchedule()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Billing/BillingSchedule.aspx")
            web.Submit("__EVENTTARGET", "txtProj", "__EVENTARGUMENT", "", "txtProj", "BP1")
            ' Choosing BP1 loads its contract amount of 10000, stored with four decimals.
            Assert.Equal("10000.0000", Box(web.LastPage, "txtContractAmt"))
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtAmtEdtble", "", "txtRetEdtble", "")
            Assert.Contains("alert('Please enter amount first')", web.LastPage)
            ' With a 10000 contract, 2500 is 25%. Its net is 2500 - 250 retainer = 2250, which the
            ' check finds on bill 1 with BSDPercent 25. The 5000 line that follows becomes the
            ' second bill.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtAmtEdtble", "2500", "txtRetEdtble", "250", "txtBSNotesEdtble", "First")
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtAmtEdtble", "5000", "txtRetEdtble", "0")
            Assert.Equal(2250D, CDec(Db.Execute("SELECT calc_BSDNetBill FROM BillingScheduleDetail WHERE ProjectID = 'BP1' AND BSDBillNum = 1 AND BSDPercent = 25")))
            Dim firstLine As String = Regex.Match(web.LastPage, "__doPostBack\(&#39;(gridBS\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)""[^>]*>Select<").Groups(1).Value
            web.Submit("__EVENTTARGET", firstLine, "__EVENTARGUMENT", "")
            Assert.Equal("First", Box(web.LastPage, "txtBSNotesEdtble"))
            ' Only the amount is changed, so the line keeps its 250 retainer and its net becomes
            ' 3000 - 250 = 2750.
            web.Submit("__EVENTTARGET", "lnkUpdate", "__EVENTARGUMENT", "", "txtAmtEdtble", "3000")
            Assert.Equal(2750D, CDec(Db.Execute("SELECT calc_BSDNetBill FROM BillingScheduleDetail WHERE ProjectID = 'BP1' AND BSDBillNum = 1")))
            web.Submit("__EVENTTARGET", firstLine, "__EVENTARGUMENT", "")
            ' Deleting bill 1 leaves the 5000 line as the project's only line, now numbered 1, as
            ' the next two checks show.
            web.Submit("__EVENTTARGET", "lnkDelete", "__EVENTARGUMENT", "")
            Assert.Equal(5000D, CDec(Db.Execute("SELECT BSDAmount FROM BillingScheduleDetail WHERE ProjectID = 'BP1' AND BSDBillNum = 1")))
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM BillingScheduleDetail WHERE ProjectID = 'BP1'"))
            ' A line written straight to the database only appears once Refresh reloads the
            ' schedule.
            Db.Execute("INSERT INTO BillingScheduleDetail (BSDCounter, ProjectID, BSDBillNum, BSDDate, BSDAmount, BSDNotes) VALUES (gen_random_uuid(), 'BP1', 2, @p0, 700, 'Added')", Date.Today)
            web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "")
            Assert.Contains(">Added<", web.LastPage)
            web.Submit("__EVENTTARGET", firstLine, "__EVENTARGUMENT", "")
            ' New clears the edit boxes, so the amount shows 0 even though a line was just
            ' selected.
            web.Submit("__EVENTTARGET", "lnkNew", "__EVENTARGUMENT", "")
            Assert.Equal("0", Box(web.LastPage, "txtAmtEdtble"))
            web.Submit("__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkClose", "__EVENTARGUMENT", "")
            Assert.Contains("LogoutNavigator();", web.LastPage)
        End Using
    End Sub
End Class
