Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The manual invoice (Billing/ManualInvoice.aspx).</summary>
<Collection("Billing marks")>
Public Class ManualInvoiceTests

    Private Const User As String = "MIUSER"

    ''' <summary>
    ''' This class is in the "Billing marks" collection, so its tests do not run at the same time as
    ''' the other tests in that collection.
    ''' </summary>
    Public Sub New()
        AddWebUser(User, "Pass1")
        Db.Execute("INSERT INTO Client (ClientID, ClientCompany) VALUES ('MIC1', 'Invoiced client') ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ClientID) VALUES ('MIP1', 'Invoiced project', 'Active', 'Hourly', 'MIC1') ON CONFLICT DO NOTHING")
        ' The detail rows are found through MIP1's transactions, so they have to go before
        ' TransactionTable is cleared in the loop below.
        Db.Execute("DELETE FROM ManInvDetail WHERE TransactionID IN (SELECT TransactionID FROM TransactionTable WHERE ProjectID = 'MIP1')")
        For Each ls_Table As String In {"TimeEntry", "ExpenseLog", "TransactionTable", "BillingScheduleDetail"}
            Db.Execute("DELETE FROM " & ls_Table & " WHERE ProjectID = 'MIP1'")
        Next
        ' Two billable, posted hours at 100 make the time worth 200.
        Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, TEBillRate, TEBill, TEPosted, WUD, TEDescription) VALUES (gen_random_uuid(), @p0, 'MIP1', 'MIDRAW', @p1, 2, 100, -1, -1, 1, 'Plans')", User, Date.Today)
        ' Ten units at 0.5 and no markup give a 5 charge, so together with the time the fill comes
        ' to 205.
        Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELMarkup, ELChgAmt, ELBillable, ELPosted, ELDescription, WUD) VALUES (gen_random_uuid(), @p0, 'MIP1', 'MIMILES', @p1, 10, 0.5, 0, 5, -1, -1, 'Trip', 1)", User, Date.Today)
    End Sub


    ''' <summary>A new manual invoice for project MIP1.</summary>
    Private Shared Function Start(ByVal web As WebSession) As String
        web.LogIn(User, "Pass1")
        web.Get("/Billing/ManualInvoice.aspx")
        ' A postback on the project box loads the project's client and an invoice number, which
        ' the tests then build on.
        Return web.Submit("__EVENTTARGET", "txtProjectID", "__EVENTARGUMENT", "", "txtProjectID", "MIP1")
    End Function

    ''' <summary>Edits the grid's first line to this description and amount.</summary>
    Private Shared Function SetFirstLine(ByVal web As WebSession, ByVal description As String, ByVal amount As String, Optional ByVal command As String = "btnUpdate") As String
        ' The edit image is clicked first; it puts row ctl02 into edit mode, which the second post
        ' then fills and confirms or cancels.
        web.Submit("grdManualInv$ctl02$btnEdit.x", "1", "grdManualInv$ctl02$btnEdit.y", "1")
        Return web.Submit("grdManualInv$ctl02$txtEditDescription", description, "grdManualInv$ctl02$txtEditAmount", amount,
                          "grdManualInv$ctl02$" & command & ".x", "1", "grdManualInv$ctl02$" & command & ".y", "1")
    End Function

    ''' <summary>Adds a line in the grid's footer, without tax unless one is given.</summary>
    Private Shared Sub AddLine(ByVal web As WebSession, ByVal description As String, ByVal amount As String, Optional ByVal taxPercent As String = "0")
        ' The footer's control prefix changes with the number of rows in the grid, so it is read
        ' from the current page before each insert.
        Dim footer As String = Regex.Match(web.LastPage, "name=""(grdManualInv\$ctl\d+)\$txtNewDescription""").Groups(1).Value
        web.Submit(footer & "$txtNewDescription", description, footer & "$txtNewAmount", amount, footer & "$txtNewTaxPerc", taxPercent,
                   footer & "$btnInsert.x", "1", footer & "$btnInsert.y", "1")
    End Sub

    <Fact>
    Public Sub StartAManualInvoiceForAProject()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Billing/ManualInvoice.aspx")
            web.Submit("__EVENTTARGET", "lnkPreview", "__EVENTARGUMENT", "")
            ' Preview is refused while no project is chosen.
            Assert.Contains("alert('You must enter a Project before processing/Printing/Previewing an invoice.')", web.LastPage)
            web.Submit("__EVENTTARGET", "txtProjectID", "__EVENTARGUMENT", "", "txtProjectID", "MIP1")
            Assert.Matches("<textarea [^>]*name=""lblClient""[^>]*>\r?\n?Invoiced client\n", web.LastPage)
            ' Choosing the project also fills in an invoice number.
            Assert.NotEqual("", Box(web.LastPage, "txtInv"))
            ' New clears the form, including the project.
            web.Submit("__EVENTTARGET", "lnkNew", "__EVENTARGUMENT", "")
            Assert.Equal("", Box(web.LastPage, "txtProjectID"))
        End Using
    End Sub

    <Fact>
    Public Sub AddEditCancelAndDeleteLines()
        Using web As New WebSession()
            Start(web)
            ' 1000 with 10 percent tax gives a total of 1100.
            AddLine(web, "Design", "1000", "10")
            Assert.Equal("$1,100.00", Box(web.LastPage, "lblTotal"))
            ' The total goes from 1100 to 1400, so the first row counted for nothing before it was
            ' set to 300, and the taxed Design line stays.
            SetFirstLine(web, "Consulting", "300")
            Assert.Equal("$1,400.00", Box(web.LastPage, "lblTotal"))
            Assert.Contains("<td>Consulting</td>", web.LastPage)
            ' Cancelling the edit keeps the row and total as they were.
            SetFirstLine(web, "Changed", "999", "btnCancel")
            Assert.Contains("<td>Consulting</td>", web.LastPage)
            Assert.Equal("$1,400.00", Box(web.LastPage, "lblTotal"))
            ' Deleting the first row takes the 300 off and brings the total back to 1100.
            web.Submit("grdManualInv$ctl02$btnDel.x", "1", "grdManualInv$ctl02$btnDel.y", "1")
            Assert.Equal("$1,100.00", Box(web.LastPage, "lblTotal"))
            Assert.DoesNotContain("<td>Consulting</td>", web.LastPage)
            ' After a sort by description the line deleted is the one clicked.
            AddLine(web, "Survey", "50")
            ' The Description header's postback name is read from the page, and it is clicked
            ' twice, each time on the page that the last click returned.
            web.Submit("__EVENTTARGET", Regex.Match(web.LastPage, "__doPostBack\(&#39;([\w$]+)&#39;,&#39;&#39;\)""[^>]*>Description<").Groups(1).Value, "__EVENTARGUMENT", "")
            web.Submit("__EVENTTARGET", Regex.Match(web.LastPage, "__doPostBack\(&#39;([\w$]+)&#39;,&#39;&#39;\)""[^>]*>Description<").Groups(1).Value, "__EVENTARGUMENT", "")
            ' The row is found as the delete button followed by the Survey cell with no </tr>
            ' between them, so the row picked follows the sorted order.
            Dim survey As String = Regex.Match(web.LastPage, "name=""(grdManualInv\$ctl\d+)\$btnDel""(?:(?!</tr>).)*<td>Survey</td>", RegexOptions.Singleline).Groups(1).Value
            web.Submit(survey & "$btnDel.x", "1", survey & "$btnDel.y", "1")
            ' Only Survey's 50 went, so the total is back to 1100.
            Assert.Equal("$1,100.00", Box(web.LastPage, "lblTotal"))
        End Using
    End Sub

    <Fact>
    Public Sub TwoUsersBuildTheirOwnInvoices()
        ' The two sessions both open MIP1 with separate logins.
        Using web As New WebSession(), other As New WebSession()
            Start(web)
            AddLine(web, "Design", "1000")
            Start(other)
            ' The other session's line goes in between this session's two lines.
            AddLine(other, "Survey", "50")
            AddLine(web, "Extra", "10")
            ' This session's total is 1000 + 10, with no 50 from the other session.
            Assert.Equal("$1,010.00", Box(web.LastPage, "lblTotal"))
        End Using
    End Sub

    <Fact>
    Public Sub FillFromTimeAndExpense()
        Using web As New WebSession()
            Start(web)
            ' The fill loads MIP1's time and expense, which comes to 200 + 5.
            web.Submit("__EVENTTARGET", "lnkRefreshTE", "__EVENTARGUMENT", "")
            Assert.Contains("<td>Plans</td>", web.LastPage)
            Assert.Equal("$205.00", Box(web.LastPage, "lblTotal"))
        End Using
    End Sub

    <Fact>
    Public Sub FillFromABudgetAnEstimateAScheduleAndAPreviousInvoice()
        Db.Execute("INSERT INTO Budget (BudgetID, BudgetGroupDesc, IsEstimate, Status) VALUES ('MIB1', 'Budget', 0, 'Active'), ('MIE1', 'Estimate', -1, 'Active') ON CONFLICT DO NOTHING")
        Db.Execute("DELETE FROM BudgetActivity WHERE BudgetID IN ('MIB1', 'MIE1')")
        Db.Execute("INSERT INTO BudgetActivity (BudgetID, ActivityID, BADescription, BAHours, BARate) VALUES ('MIB1', 'MIDRAW', 'Budgeted design', 10, 80), ('MIE1', 'MIDRAW', 'Estimated design', 5, 90)")
        Db.Execute("DELETE FROM BudgetExpense WHERE BudgetID = 'MIB1'")
        ' An expense line with no units and no amount must not turn the total into NaN.
        Db.Execute("INSERT INTO BudgetExpense (BudgetID, ExpID, BEDescription, BEUnits, BEAmt) VALUES ('MIB1', 'MIMILES', 'Not yet priced', 0, 0)")
        ' Bill number 3 is the value later chosen from the schedule list.
        Db.Execute("INSERT INTO BillingScheduleDetail (BSDCounter, ProjectID, BSDBillNum, BSDDate, BSDAmount, BSDRetainerAppliedAmt, BSDPercent, calc_BSDNetBill) VALUES (gen_random_uuid(), 'MIP1', 3, @p0, 700, 0, 7, 700)", Date.Today)
        Using web As New WebSession()
            Start(web)
            web.Submit("__EVENTTARGET", "ddBudget", "__EVENTARGUMENT", "", "ddBudget", "MIB1")
            Assert.Contains("<td>Budgeted design</td>", web.LastPage)
            Assert.DoesNotContain("NaN", web.LastPage)
            ' The budget's total is 10 hours × 80 = 800, and the zero expense adds nothing.
            Assert.Equal("$800.00", Box(web.LastPage, "lblTotal"))
            web.Submit("__EVENTTARGET", "ddEstimate", "__EVENTARGUMENT", "", "ddEstimate", "MIE1")
            ' Choosing the estimate replaces the lines, so the total is 5 × 90 = 450 and not 800
            ' more.
            Assert.Equal("$450.00", Box(web.LastPage, "lblTotal"))
            web.Submit("__EVENTTARGET", "ddBillingSchedule", "__EVENTARGUMENT", "", "ddBillingSchedule", "3")
            Assert.Contains("<td>Services</td><td>700</td>", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkProcess", "__EVENTARGUMENT", "", "txtInv", "MIPREV1")
            ' The Yes confirm sends the invoice number typed with the process click.
            web.Submit("btnYes", "Yes")
            ' Processing marks the schedule line with P and stores the project's client on the
            ' transaction.
            Assert.Equal("P", Db.Execute("SELECT BSDStatus FROM BillingScheduleDetail WHERE ProjectID = 'MIP1'"))
            Assert.Equal("MIC1", Db.Execute("SELECT ClientID FROM TransactionTable WHERE TransactionInvNum = 'MIPREV1'"))
            Start(web)
            web.Submit("__EVENTTARGET", "ddPrevInvoice", "__EVENTARGUMENT", "", "ddPrevInvoice", "MIPREV1")
            ' Choosing the old invoice reloads its 700 line and its number.
            Assert.Matches(">Services</td><td[^>]*>700\.0000<", web.LastPage)
            Assert.Equal("MIPREV1", Box(web.LastPage, "txtInv"))
        End Using
    End Sub

    <Fact>
    Public Sub AnEstimateExpenseBillsItsMarkup()
        Db.Execute("INSERT INTO Budget (BudgetID, BudgetGroupDesc, IsEstimate, Status) VALUES ('MIE2', 'Estimate', -1, 'Active') ON CONFLICT DO NOTHING")
        Db.Execute("DELETE FROM BudgetExpense WHERE BudgetID = 'MIE2'")
        ' Two units at 50 give 100, and the 10 percent markup makes 110.
        Db.Execute("INSERT INTO BudgetExpense (BudgetID, ExpID, BEDescription, BEUnits, BEAmt, BEMarkUp) VALUES ('MIE2', 'MIMILES', 'Travel', 2, 50, 10)")
        ' A 10 already billed on MIP1 is taken off the invoice total.
        Db.Execute("INSERT INTO TransactionTable (TransactionID, ProjectID, TransactionInvNum, InvoiceDate, TransactionInvBillAmt) VALUES (gen_random_uuid(), 'MIP1', 'MIOLD', @p0, 10)", Date.Today)
        Using web As New WebSession()
            Start(web)
            web.Submit("__EVENTTARGET", "ddEstimate", "__EVENTARGUMENT", "", "ddEstimate", "MIE2")
            Assert.Equal("$110.00", Box(web.LastPage, "txtExpAmt"))
            ' Less the 10 already billed.
            Assert.Equal("$100.00", Box(web.LastPage, "lblTotal"))
        End Using
    End Sub

    <Fact>
    Public Sub RetainageStopsAtTheProjectMaximum()
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ClientID, RetainagePercent, MaxRetainageAmt) VALUES ('MIP2', 'Retained project', 'Active', 'Hourly', 'MIC1', 10, 100) ON CONFLICT DO NOTHING")
        Db.Execute("DELETE FROM TransactionTable WHERE ProjectID = 'MIP2'")
        ' 90 is already retained against the maximum of 100.
        Db.Execute("INSERT INTO TransactionTable (TransactionID, ProjectID, TransactionInvNum, InvoiceDate, RetainageAmount) VALUES (gen_random_uuid(), 'MIP2', 'MIR1', @p0, 90)", Date.Today)
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Billing/ManualInvoice.aspx")
            web.Submit("__EVENTTARGET", "txtProjectID", "__EVENTARGUMENT", "", "txtProjectID", "MIP2")
            AddLine(web, "Design", "300")
            ' 10 percent of 300 is 30, but only 10 of the maximum 100 is left after 90 retained.
            Assert.Equal("$10.00", Box(web.LastPage, "txtRetainage"))
        End Using
    End Sub

    <Fact>
    Public Sub RetainageKeepsItsPercentWhenTheRetainerIsAppliedAutomatically()
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ClientID, RetainagePercent, MaxRetainageAmt) VALUES ('MIP3', 'Retained project', 'Active', 'Hourly', 'MIC1', 10, 0) ON CONFLICT DO NOTHING")
        Db.Execute("DELETE FROM TransactionTable WHERE ProjectID = 'MIP3'")
        ' The upsert sets the retainer flag on even when a row for it already exists.
        Db.Execute("INSERT INTO BQSTable (ParamName, ParamValue, UserID) VALUES ('AUTOAPPLYRETAINER', '-1', '') ON CONFLICT (ParamName, UserID) DO UPDATE SET ParamValue = '-1'")
        Try
            Using web As New WebSession()
                web.LogIn(User, "Pass1")
                web.Get("/Billing/ManualInvoice.aspx")
                web.Submit("__EVENTTARGET", "txtProjectID", "__EVENTARGUMENT", "", "txtProjectID", "MIP3")
                AddLine(web, "Design", "1000")
                AddLine(web, "Survey", "500")
                ' 10 percent of the 1500 total is 150; with a maximum of 0, nothing caps it.
                Assert.Equal("$150.00", Box(web.LastPage, "txtRetainage"))
            End Using
        Finally
            ' The flag is deleted even when an assertion fails, so the other tests run without it.
            Db.Execute("DELETE FROM BQSTable WHERE ParamName = 'AUTOAPPLYRETAINER'")
        End Try
    End Sub

    <Fact>
    Public Sub ProcessPrintAndPreviewAnInvoice()
        Using web As New WebSession()
            Start(web)
            SetFirstLine(web, "Consulting", "300")
            web.Submit("__EVENTTARGET", "lnkProcess", "__EVENTARGUMENT", "", "txtInv", "MIINV1")
            ' Processing first asks for confirmation before it marks the entries as billed.
            Assert.Contains(">Mark the time and expense entries of this invoice as billed?<", web.LastPage)
            web.Submit("btnCancel", "Cancel")
            ' Cancel takes the confirmation away and processes nothing.
            Assert.DoesNotContain("btnYes", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkProcess", "__EVENTARGUMENT", "", "txtInv", "MIINV1")
            web.Submit("btnYes", "Yes")
            Assert.Contains("alert('Invoice was Successfully Processed.')", web.LastPage)
            ' The processed invoice is stored as a manual invoice with the 300 line, and its
            ' detail row keeps the line's description.
            Assert.Equal(300D, CDec(Db.Execute("SELECT TransactionInvBillAmt FROM TransactionTable WHERE TransactionInvNum = 'MIINV1' AND ProjectID = 'MIP1' AND TransactionManInv = -1")))
            Assert.Equal("Consulting", Db.Execute("SELECT ManInvDetailDesc FROM ManInvDetail WHERE ManInvDetailAmt = 300 AND TransactionID = (SELECT TransactionID FROM TransactionTable WHERE TransactionInvNum = 'MIINV1')"))
            ' A number that is already taken is refused.
            web.Submit("__EVENTTARGET", "txtProjectID", "__EVENTARGUMENT", "", "txtProjectID", "MIP1")
            SetFirstLine(web, "Drawing", "200")
            web.Submit("__EVENTTARGET", "lnkProcess", "__EVENTARGUMENT", "", "txtInv", "MIINV1")
            ' MIINV1 was processed above, so a second invoice with that number is refused.
            web.Submit("btnYes", "Yes", "txtInv", "MIINV1")
            Assert.Contains("alert('Duplicate invoice number. Please enter a different invoice number.')", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "", "txtInv", "MIINV2")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            ' Printing under a new number stores the 200 invoice with the flag B and opens the
            ' report viewer.
            Assert.Equal("B", Db.Execute("SELECT TransactionInvSendBillFlag FROM TransactionTable WHERE TransactionInvNum = 'MIINV2' AND TransactionInvBillAmt = 200"))
            web.Submit("__EVENTTARGET", "txtProjectID", "__EVENTARGUMENT", "", "txtProjectID", "MIP1")
            web.Submit("__EVENTTARGET", "ddPrevInvoice", "__EVENTARGUMENT", "", "ddPrevInvoice", "MIINV1")
            ' Previewing a previous invoice also opens the viewer, and the viewer then names the
            ' manual invoice report.
            web.Submit("__EVENTTARGET", "lnkPreview", "__EVENTARGUMENT", "")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            Assert.Contains("<h3>Manual Invoice.rpt</h3>", web.Get("/WebiReports/Report_View.aspx"))
        End Using
    End Sub

    <Fact>
    Public Sub ViewTheTimeAndExpenseDetailsAndClose()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Billing/ManualInvoice.aspx")
            ' The details link is refused while no project is chosen.
            web.Submit("__EVENTTARGET", "lnkTD", "__EVENTARGUMENT", "")
            Assert.Contains("alert('Please Select a Project  to view its Details')", web.LastPage)
            Start(web)
            web.Submit("__EVENTTARGET", "lnkTD", "__EVENTARGUMENT", "")
            Assert.Equal("/Billing/TEDetails.aspx", web.RedirectedTo.AbsolutePath)
            Assert.Contains(">Plans<", web.LastPage)
            ' Returning from the time details page brings back the invoice page with the project
            ' still chosen.
            web.Submit("__EVENTTARGET", "LinkReturn", "__EVENTARGUMENT", "")
            Assert.Equal("/Billing/ManualInvoice.aspx", web.RedirectedTo.AbsolutePath)
            Assert.Equal("MIP1", Box(web.LastPage, "txtProjectID"))
            web.Submit("__EVENTTARGET", "lnkExpDetails", "__EVENTARGUMENT", "")
            Assert.Equal("/Billing/ExpDetails.aspx", web.RedirectedTo.AbsolutePath)
            Assert.Contains(">Trip<", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkReturn", "__EVENTARGUMENT", "")
            ' Close leaves the page through the LogoutNavigator script.
            web.Submit("__EVENTTARGET", "lnkClose", "__EVENTARGUMENT", "")
            Assert.Contains("LogoutNavigator();", web.LastPage)
        End Using
    End Sub
End Class
