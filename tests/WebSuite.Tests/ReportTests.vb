Imports System.IO
Imports Xunit

''' <summary>Report links, the report selector, the viewer, and e-mailing a report.</summary>
Public Class ReportTests

    Public Sub New()
        AddWebUser("TUSER", "Pass1")
    End Sub

    Private Shared Function ViewerText(ByVal web As WebSession) As String
        Return web.Get("/WebiReports/Report_View.aspx")
    End Function

    <Fact>
    Public Sub NavigatorReportLinkOpensTheViewerOnThatReport()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            web.Get("/ManagementNavigator.aspx")
            web.Click("lnkrptSFS")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            Dim page As String = ViewerText(web)
            Assert.Contains("<h3>Service Fee Schedule.rpt</h3>", page)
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
            web.Get("/WebiReports/MoreReports.aspx")
            Assert.Contains(">Lists</a>", web.LastPage)
            ' Expanding the Lists folder lists its report files.
            Dim nodes As String = web.Callback("ReportTree", "0_0|Lists|||")
            Assert.Contains(">Terms.rpt</a>", nodes)
            web.Post("__EVENTTARGET", "ReportTree", "__EVENTARGUMENT", "sel|0_0_0", "ReportTree_ExpandStates", "|0|0_0|", "ReportTree_PopulatedStates", "|0_0|")
            Assert.Equal("\Lists\Terms.rpt", web.Text("lblReportName"))
            ' A named period fills the date range of the first date filter.
            web.Post("__EVENTTARGET", "cmbDate1", "cmbDate1", "Last Month", "ReportTree_ExpandStates", "|0|0_0|", "ReportTree_PopulatedStates", "|0_0|")
            Dim firstOfMonth As New Date(Date.Today.Year, Date.Today.Month, 1)
            Assert.Contains("value=""" & firstOfMonth.AddMonths(-1).ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture) & """ name=""dateFrom1""", web.LastPage)
            ' A ticked filter whose field is left at none adds nothing to the typed query.
            web.Submit("__EVENTTARGET", "lnkViewReport", "chk1", "on", "txtQuery", "{TermsTable.GraceDays} > 10", "ReportTree_ExpandStates", "|0|0_0|", "ReportTree_PopulatedStates", "|0_0|")
            Assert.Contains("window.open('Report_View.aspx','Terms'", web.LastPage)
            Dim viewer As String = ViewerText(web)
            Assert.Contains("<h3>Terms.rpt</h3>", viewer)
            Assert.Contains("Record selection formula: ({TermsTable.GraceDays} &gt; 10)", viewer)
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
            Dim log As String = Environment.GetEnvironmentVariable("WEBSUITE_SMTP_LOG")
            Dim before As Integer = File.ReadAllText(log).Length
            web.Post("txtTo", "", "txtCC", "", "txtMessage", "Hello", "btnSend.x", "1", "btnSend.y", "1")
            Threading.Thread.Sleep(300)
            Assert.Equal(before, File.ReadAllText(log).Length)
            web.Post("txtTo", "boss@example.test", "txtMessage", "Hello", "btnSend.x", "1", "btnSend.y", "1")
            Assert.Contains("CheckAfterSend(window)", web.LastPage)
            Threading.Thread.Sleep(500)
            Dim mail As String = File.ReadAllText(log).Substring(before)
            Assert.Contains("Subject: Expense Fees", mail)
            Assert.Contains("filename=""Expense Fee Schedule.pdf""", mail)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheViewerReleasesTheReport()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            web.Get("/ManagementNavigator.aspx")
            web.Click("lnkrptProjMasterList")
            ViewerText(web)
            Assert.Equal("0", web.Text("lblReportIndex"))
            web.Post("cmdClosepage.x", "1", "cmdClosepage.y", "1")
            Assert.Contains("window.close();", web.LastPage)
            ' The closed report's slot is released by its index.
            web.Get("/WebiReports/Report_View.aspx?IsClosing=1&ID=0")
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
            Assert.Contains("<div>Page 1 ", web.Get("/WebiReports/Report_View.aspx"))
            web.Post("__EVENTTARGET", "CrystalReportViewer1", "__EVENTARGUMENT", "page:3")
            Assert.Contains("<div>Page 3 ", web.LastPage)
            ' A postback of the page itself (a sort with no field chosen) shows the page last moved to.
            web.Post("btnSortAsc.x", "1", "btnSortAsc.y", "1")
            Assert.Contains("<div>Page 3 ", web.LastPage)
            web.Post("__EVENTTARGET", "CrystalReportViewer1", "__EVENTARGUMENT", "search", "CrystalReportViewer1$text", "fee schedule")
            Assert.Contains("Found: fee schedule", web.LastPage)
            web.Post("__EVENTTARGET", "CrystalReportViewer1", "__EVENTARGUMENT", "search", "CrystalReportViewer1$text", "Invoice")
            Assert.Contains("Not found: Invoice", web.LastPage)
            Assert.Contains("<div>Page 3 ", web.LastPage)
        End Using
    End Sub
End Class

<CollectionDefinition("Shared viewer page", DisableParallelization:=True)>
Public Class SharedViewerPageCollection
End Class
