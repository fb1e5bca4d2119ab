Imports System.IO
Imports Xunit

''' <summary>Report links, the report selector, the viewer, and e-mailing a report.</summary>
Public Class ReportTests

    ''' <summary>
    ''' Every test here logs in as TUSER, so the constructor makes sure that user exists.
    ''' </summary>
    Public Sub New()
        AddWebUser("TUSER", "Pass1")
    End Sub

    ''' <summary>
    ''' Fetching the viewer shows the report chosen by the previous post, so its text can be
    ''' checked.
    ''' </summary>
    Private Shared Function ViewerText(ByVal web As WebSession) As String
        Return web.Get("/WebiReports/Report_View.aspx")
    End Function

    ''' <summary>
    ''' Opens the report selector and picks a report as a user clicks it (expands its folder, then
    ''' selects the file); gives the tree's state fields, which every later post of the page sends.
    ''' </summary>
    Private Shared Function SelectReport(ByVal web As WebSession, ByVal folder As String, ByVal file As String) As String()
        web.Get("/WebiReports/MoreReports.aspx")
        ' The tree's single-word link texts are collected in page order. The folder's node index
        ' is then counted from the position of "Reports".
        Dim lo_Folders = Text.RegularExpressions.Regex.Matches(web.LastPage, ">(\w+)</a>").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value).ToList()
        ' The node index is the folder's offset past "Reports", less one. For example, "Reports"
        ' at 3 and "Lists" at 5 give node 0_1.
        Dim ls_Node As String = "0_" & (lo_Folders.IndexOf(folder) - lo_Folders.IndexOf("Reports") - 1)
        ' The tree callback with node|folder||| returns the folder's children. The file's position
        ' in that list becomes the last part of the selection argument, for example sel|0_1_2.
        Dim lo_Files = Text.RegularExpressions.Regex.Matches(web.Callback("ReportTree", ls_Node & "|" & folder & "|||"), ">([^<]+)</a>").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value).ToList()
        ' These state strings mark the root and the folder as expanded and populated. Sending them
        ' keeps the tree the same on each later post.
        Dim ls_Tree() As String = {"ReportTree_ExpandStates", "|0|" & ls_Node & "|", "ReportTree_PopulatedStates", "|" & ls_Node & "|"}
        web.Submit(ls_Tree.Concat({"__EVENTTARGET", "ReportTree", "__EVENTARGUMENT", "sel|" & ls_Node & "_" & lo_Files.IndexOf(file)}).ToArray())
        ' The label shows the chosen report as \folder\file.
        Assert.Equal("\" & folder & "\" & file, web.Text("lblReportName"))
        Return ls_Tree
    End Function

    <Fact>
    Public Sub NavigatorReportLinkOpensTheViewerOnThatReport()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            web.Get("/ManagementNavigator.aspx")
            web.Click("lnkrptSFS")
            ' The navigator link answers with a script that opens the viewer window.
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            Dim page As String = ViewerText(web)
            Assert.Contains("<h3>Service Fee Schedule.rpt</h3>", page)
            ' The viewer's e-mail button carries the report's names for the e-mail form.
            Assert.Contains("OpenEmail(&#39;ListEmail&#39;,&#39;Service Fee Schedule Report&#39;,&#39;Service Fee Schedule&#39;)", page)
            web.Get("/ManagementNavigator.aspx")
            web.Click("lnkMoreReports")
            Assert.Contains("window.open('/WebiReports/MoreReports.aspx'", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub SelectorBrowsesThePicksAndPreviewsAReport()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            ' Expanding the Lists folder lists its report files; selecting one names it.
            Dim tree() As String = SelectReport(web, "Lists", "Terms.rpt")
            ' Selecting the folder itself leaves the report chosen.
            web.Submit(tree.Concat({"__EVENTTARGET", "ReportTree", "__EVENTARGUMENT", "sel|" & tree(1).Split("|"c)(2)}).ToArray())
            ' The post above re-selected the folder node taken from tree(1). For "|0|0_1|", the
            ' third part of the split is 0_1.
            Assert.Equal("\Lists\Terms.rpt", web.Text("lblReportName"))
            ' A named period fills the date range of the first date filter.
            web.Submit(tree.Concat({"__EVENTTARGET", "cmbDate1", "cmbDate1", "Last Month"}).ToArray())
            Dim firstOfMonth As New Date(Date.Today.Year, Date.Today.Month, 1)
            ' For any day in March, dateFrom1 should show the first of February, written as
            ' M/d/yyyy. AddMonths also carries January back into December of the year before.
            Assert.Contains("value=""" & firstOfMonth.AddMonths(-1).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture) & """ name=""dateFrom1""", web.LastPage)
            ' A ticked filter whose field is left at none adds nothing to the typed query.
            web.Submit(tree.Concat({"__EVENTTARGET", "lnkViewReport", "chk1", "on", "txtQuery", "{TermsTable.GraceDays} > 10"}).ToArray())
            ' The viewer opens in a window named after the report.
            Assert.Contains("window.open('Report_View.aspx','Terms'", web.LastPage)
            Dim viewer As String = ViewerText(web)
            Assert.Contains("<h3>Terms.rpt</h3>", viewer)
            ' The typed query comes back in parentheses and HTML-encoded, with nothing added for
            ' the ticked filter.
            Assert.Contains("Record selection formula: ({TermsTable.GraceDays} &gt; 10)", viewer)
        End Using
    End Sub

    <Fact>
    Public Sub SelectorDateListFiltersTheReportByANamedPeriod()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            Dim tree() As String = SelectReport(web, "Lists", "Vendor List.rpt")
            ' Picking Vendor List fills the field lists with that report's date fields.
            Assert.Contains(">Employee Date Hired</option>", web.LastPage)
            web.Submit(tree.Concat({"__EVENTTARGET", "cmbDate1", "cmbDate1", "This Month"}).ToArray())
            web.Submit(tree.Concat({"__EVENTTARGET", "lnkViewReport", "cmbField1", "{Employee.EmpDateHired}"}).ToArray())
            Dim lo_First As New Date(Date.Today.Year, Date.Today.Month, 1)
            ' Adding a month and taking off a day gives the last day of the month, whether it has
            ' 28 or 31 days.
            Dim lo_Last As Date = lo_First.AddMonths(1).AddDays(-1)
            ' The period becomes two Date(yyyy, M, d) bounds joined by AND on the chosen field.
            Assert.Contains("Record selection formula: ({Employee.EmpDateHired} &gt;= Date(" & lo_First.ToString("yyyy, M, d") & ") AND {Employee.EmpDateHired} &lt;= Date(" & lo_Last.ToString("yyyy, M, d") & "))", ViewerText(web))
        End Using
    End Sub

    <Fact>
    Public Sub SelectorRangeValueAndPickedItemsJoinTheTypedQuery()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            Dim tree() As String = SelectReport(web, "TimeExpense", "Time and Expense Review.rpt")
            web.Submit(tree.Concat({"__EVENTTARGET", "cmbField3", "cmbField3", "{TimeExpense.ProjectID} "}).ToArray())
            web.Submit(tree.Concat({"__EVENTTARGET", "cmbField4", "cmbField4", "{TimeEntry.TEBill}"}).ToArray())
            web.Submit(tree.Concat({"__EVENTTARGET", "cmbField5", "cmbField5", "{TimeEntry.EmployeeID}"}).ToArray())
            ' The third filter picks its items from the grid: the button opens it, ticking a row and the button again closes it.
            web.Submit(tree.Concat({"__EVENTTARGET", "OptDiscrete3", "Opt3", "OptDiscrete3"}).ToArray())
            ' An image button is posted as its name with .x and .y coordinates.
            web.Submit(tree.Concat({"btnSelectItems3.x", "1", "btnSelectItems3.y", "1"}).ToArray())
            ' Finds the checkbox name of the grid row whose next cell is TUSER.
            Dim ls_Box As String = Text.RegularExpressions.Regex.Match(web.LastPage, "name=""(gridSI\$\w+\$chkSel)""[^>]*/></td><td>TUSER<").Groups(1).Value
            web.Submit(tree.Concat({"btnSelectItems3.x", "1", "btnSelectItems3.y", "1", ls_Box, "on"}).ToArray())
            ' The third filter's box shows how many items were picked, not the items themselves.
            Assert.Equal("1 Items Selected", Box(web.LastPage, "txtDiscrete3"))
            web.Submit(tree.Concat({"__EVENTTARGET", "lnkViewReport", "TxtFrom1", "A", "TxtTo1", "M", "cmbFrom4", "-1", "cmbTo4", "-1", "AndOr4", "Opt4o", _
                                    "txtQuery", "{TimeEntry.TEHours} > 1", "QuickSearch", "RadioQuickSearchOnly"}).ToArray())
            Dim page As String = ViewerText(web)
            ' The range filter gives A to M on ProjectID, and the fourth filter is joined with OR
            ' because it was posted with AndOr4 set to Opt4o. Picked items go in as IN {?PARAM5},
            ' and the typed query is appended with "or".
            Assert.Contains("Record selection formula: ({TimeExpense.ProjectID} &gt;= &#39;A&#39; AND {TimeExpense.ProjectID} &lt;= &#39;M&#39;)  OR ({TimeEntry.TEBill} &gt;= -1 AND {TimeEntry.TEBill} &lt;= -1)  AND ({TimeEntry.EmployeeID} IN {?PARAM5}) or ({TimeEntry.TEHours} &gt; 1)", page)
            ' The picked items are passed to the report as the value of PARAM5.
            Assert.Contains("<tr><td>PARAM5</td><td>TUSER</td></tr>", page)
        End Using
    End Sub

    <Fact>
    Public Sub SelectorKeepsTheTicksWhenAnotherFiltersItemsAreOpened()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            Dim tree() As String = SelectReport(web, "TimeExpense", "Time and Expense Review.rpt")
            web.Submit(tree.Concat({"__EVENTTARGET", "cmbField5", "cmbField5", "{TimeEntry.EmployeeID}"}).ToArray())
            web.Submit(tree.Concat({"__EVENTTARGET", "cmbField6", "cmbField6", "{TimeExpense.ProjectID} "}).ToArray())
            web.Submit(tree.Concat({"__EVENTTARGET", "OptDiscrete3", "Opt3", "OptDiscrete3"}).ToArray())
            web.Submit(tree.Concat({"__EVENTTARGET", "OptDiscrete4", "Opt4", "OptDiscrete4"}).ToArray())
            web.Submit(tree.Concat({"btnSelectItems3.x", "1", "btnSelectItems3.y", "1"}).ToArray())
            ' The TUSER row exists only in the third filter's item list, which is open at this
            ' point.
            Dim ls_Box As String = Text.RegularExpressions.Regex.Match(web.LastPage, "name=""(gridSI\$\w+\$chkSel)""[^>]*/></td><td>TUSER<").Groups(1).Value
            ' A tick in the third filter's items stays when the fourth filter's button swaps them.
            web.Submit(tree.Concat({"btnSelectItems4.x", "1", "btnSelectItems4.y", "1", ls_Box, "on"}).ToArray())
            ' The tick is kept for filter 3 even though filter 4's button was pressed. Its list no
            ' longer shows TUSER.
            Assert.Equal("1 Items Selected", Box(web.LastPage, "txtDiscrete3"))
            Assert.DoesNotContain("<td>TUSER</td>", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub ViewerSortsByTheChosenField()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            web.Get("/ManagementNavigator.aspx")
            web.Click("lnkrptSFS")
            ' The sort list gives each field as Table.Field with a readable label.
            Assert.Contains("<option value=""FeeScheduleDetail.ActivityID"">FeeScheduleDetail Activity ID</option>", ViewerText(web))
            web.Post("cmbSort", "FeeScheduleDetail.ActivityID", "btnSortDesc.x", "1", "btnSortDesc.y", "1")
            ' The sort label uses the readable field name, while the report text uses the bare
            ' field.
            Assert.Equal("Sorted by FeeScheduleDetail Activity ID (descending)", web.Text("lblSortText"))
            Assert.Contains("<p>Sorted by: ActivityID descending</p>", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub EmailSendsTheReportAsAnAttachmentAndNeedsARecipient()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            web.Get("/ManagementNavigator.aspx")
            web.Click("lnkrptEFS")
            ViewerText(web)
            web.Get("/WebiReports/frmGlobalEmail.aspx?EasyName=Expense%20Fees&EmailType=0&FileName=Expense%20Fee%20Schedule")
            ' The mail server appends each message to this log file. Lengths taken before and
            ' after show whether anything was sent.
            Dim log As String = Environment.GetEnvironmentVariable("WEBSUITE_SMTP_LOG")
            Dim before As Integer = File.ReadAllText(log).Length
            web.Post("txtTo", "", "txtCC", "", "txtMessage", "Hello", "btnSend.x", "1", "btnSend.y", "1")
            ' The pause gives a send time to reach the log before it is read. An unchanged length
            ' then means blank To and CC sent nothing.
            Threading.Thread.Sleep(300)
            Assert.Equal(before, File.ReadAllText(log).Length)
            web.Post("txtTo", "boss@example.test", "txtMessage", "Hello", "btnSend.x", "1", "btnSend.y", "1")
            Assert.Contains("CheckAfterSend(window)", web.LastPage)
            Threading.Thread.Sleep(500)
            ' Only the text written after before belongs to this send.
            Dim mail As String = File.ReadAllText(log).Substring(before)
            Assert.Contains("Subject: Expense Fees", mail)
            ' The attachment is named after FileName with .pdf added.
            Assert.Contains("filename=""Expense Fee Schedule.pdf""", mail)
            ' A copy recipient alone is enough.
            before = File.ReadAllText(log).Length
            ' With To blank, a CC address alone must still send.
            web.Post("txtTo", "", "txtCC", "copy@example.test", "txtMessage", "Hello", "btnSend.x", "1", "btnSend.y", "1")
            Assert.Contains("CheckAfterSend(window)", web.LastPage)
            Threading.Thread.Sleep(500)
            Assert.Contains("copy@example.test", File.ReadAllText(log).Substring(before))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheViewerReleasesTheReport()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            web.Get("/ManagementNavigator.aspx")
            web.Click("lnkrptProjMasterList")
            ViewerText(web)
            ' The open report takes slot 0.
            Assert.Equal("0", web.Text("lblReportIndex"))
            web.Post("cmdClosepage.x", "1", "cmdClosepage.y", "1")
            Assert.Contains("window.close();", web.LastPage)
            ' With no report left to close, Close still closes the window.
            web.Post("cmdClosepage.x", "1", "cmdClosepage.y", "1")
            ' A second Close with nothing open must still close the window.
            Assert.Contains("window.close();", web.LastPage)
            ' The closed report's slot is released by its index.
            web.Get("/WebiReports/Report_View.aspx?IsClosing=1&ID=0")
            ' The closing request names the slot by ID, and the page answers by closing the
            ' window.
            Assert.Contains("window.close();", web.LastPage)
        End Using
    End Sub
End Class

''' <summary>
''' The viewer's page is kept in a Shared field that every first showing of the viewer resets, so
''' these run alone.
''' </summary>
<Collection("Shared viewer page")>
Public Class ReportViewerPageTests

    Public Sub New()
        AddWebUser("TUSER", "Pass1")
    End Sub

    <Fact>
    Public Sub ViewerMovesThroughPagesSearchesAndKeepsItsPageOnPostback()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            web.Get("/ManagementNavigator.aspx")
            web.Click("lnkrptSFS")
            ' The viewer opens on page 1.
            Assert.Contains("<div>Page 1 ", web.Get("/WebiReports/Report_View.aspx"))
            ' The viewer control's event argument page:3 moves straight to page 3.
            web.Post("__EVENTTARGET", "CrystalReportViewer1", "__EVENTARGUMENT", "page:3")
            Assert.Contains("<div>Page 3 ", web.LastPage)
            ' A postback of the page itself (a sort with no field chosen) shows the page last moved to.
            web.Post("btnSortAsc.x", "1", "btnSortAsc.y", "1")
            ' A sort with no field chosen must still show page 3, not page 1.
            Assert.Contains("<div>Page 3 ", web.LastPage)
            web.Post("__EVENTTARGET", "CrystalReportViewer1", "__EVENTARGUMENT", "search", "CrystalReportViewer1$text", "fee schedule")
            Assert.Contains("Found: fee schedule", web.LastPage)
            web.Post("__EVENTTARGET", "CrystalReportViewer1", "__EVENTARGUMENT", "search", "CrystalReportViewer1$text", "Invoice")
            ' A failed search reports Not found and stays on page 3.
            Assert.Contains("Not found: Invoice", web.LastPage)
            Assert.Contains("<div>Page 3 ", web.LastPage)
            ' The page's own links move the viewer too.
            Assert.Contains("<div>Page 4 ", web.Click("lnknext"))
            Assert.Contains("<div>Page 3 ", web.Click("lnkprev"))
            ' Last goes to page 10, which is this report's final page.
            Assert.Contains("<div>Page 10 ", web.Click("lnklnklast"))
            Assert.Contains("<div>Page 1 ", web.Click("lnkfirst"))
        End Using
    End Sub
End Class

''' <summary>
''' DisableParallelization keeps this collection from running alongside any other collection, so no
''' other test resets the viewer page during it.
''' </summary>
<CollectionDefinition("Shared viewer page", DisableParallelization:=True)>
Public Class SharedViewerPageCollection
End Class
