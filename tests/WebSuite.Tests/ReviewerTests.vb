Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Review and approval of time and expense (TimeExpense/Reviewer.aspx).</summary>
Public Class ReviewerTests

    ''' <summary>
    ''' Each test logs in as this user and reviews its own entries.
    ''' </summary>
    Private Const User As String = "REVIEW"
    ''' <summary>
    ''' The vendor's entry must appear only in the Vendors Only view and must never be approved with
    ''' the user's rows.
    ''' </summary>
    Private Const Vendor As String = "VREVIEW"

    ''' <summary>
    ''' The constructor clears the user's saved review setting, so each test starts from the default
    ''' view. It seeds one 3-hour time entry ("Plans") for the user and one 2-hour entry ("Vendor
    ''' work") for the vendor, plus a "Trip" expense, all dated today with ApprovalStatus 1.
    ''' </summary>
    Public Sub New()
        AddWebUser(User, "Pass1")
        Db.Execute("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub) VALUES (@p0, 'Vendor', 'Reviewed', 'Active', -1) ON CONFLICT DO NOTHING", Vendor)
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType) VALUES ('RP1', 'Review project', 'Active', 'Hourly') ON CONFLICT DO NOTHING")
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID IN (@p0, @p1)", User, Vendor)
        Db.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = @p0", User)
        Db.Execute("DELETE FROM BQSTable WHERE ParamName = 'TEREV_Setting' AND UserID = @p0", User)
        Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, TEDescription, ApprovalStatus) VALUES (gen_random_uuid(), @p0, 'RP1', 'RDRAW', @p2, 3, 'Plans', 1), (gen_random_uuid(), @p1, 'RP1', 'RDRAW', @p2, 2, 'Vendor work', 1)", User, Vendor, Date.Today)
        Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELChgAmt, ELDescription, ApprovalStatus) VALUES (gen_random_uuid(), @p0, 'RP1', 'RTAXI', @p1, 1, 5, 'Trip', 1)", User, Date.Today)
    End Sub

    ''' <summary>The rows the grid shows: the control name of each row with its description.</summary>
    Private Shared Function Rows(ByVal page As String) As Dictionary(Of String, String)
        ' Each row's LBLType span is followed by five cells, and the sixth cell holds the
        ' description. Rows are keyed by description and give the row's ctlNN name. If two rows
        ' share a description, the later row wins.
        Dim lo_Rows As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(page, "id=""grdReviewer_(ctl\d+)_LBLType_\d+"">\w+</span></td>(?:<td>[^<]*</td>){5}<td>([^<]*)</td>")
            lo_Rows(m.Groups(2).Value) = m.Groups(1).Value
        Next
        Return lo_Rows
    End Function

    ''' <summary>Posts the page with the view of the user's own entries for today.</summary>
    Private Shared Function Own(ByVal web As WebSession, ByVal ParamArray fields() As String) As String
        ' The fixed fields choose the Employees Only view of User alone, for today, at 10 rows.
        ' Extra fields come after them, so a field named twice is posted twice.
        Return web.Post(New String() {"cmbViewBy", "Employees Only", "txtFrom", User, "txtTo", User, "ddRows", "10",
                                      "ddFromMonth", CStr(Date.Today.Month), "ddFromDay", CStr(Date.Today.Day), "ddFromYear", CStr(Date.Today.Year),
                                      "ddToMonth", CStr(Date.Today.Month), "ddToDay", CStr(Date.Today.Day), "ddToYear", CStr(Date.Today.Year)}.Concat(fields).ToArray())
    End Function

    ''' <summary>
    ''' Switching the view and then refreshing is the order the page needs before its grid lists the
    ''' user's rows.
    ''' </summary>
    Private Shared Function OpenOwnView(ByVal web As WebSession) As String
        web.LogIn(User, "Pass1")
        web.Get("/TimeExpense/Reviewer.aspx")
        Own(web, "__EVENTTARGET", "cmbViewBy", "__EVENTARGUMENT", "")
        Return Own(web, "__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "")
    End Function

    <Fact>
    Public Sub ReviewByViewPageSortAndRowsPerPage()
        ' Ten more entries, Hour 11 to Hour 20, give the user 12 rows: these ten, Plans and Trip.
        For li_Hours As Integer = 11 To 20
            Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, TEDescription) VALUES (gen_random_uuid(), @p0, 'RP1', 'RDRAW', @p1, @p2, 'Hour ' || @p2)", User, Date.Today, li_Hours)
        Next
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/TimeExpense/Reviewer.aspx")
            web.Post("__EVENTTARGET", "cmbViewBy", "__EVENTARGUMENT", "", "cmbViewBy", "Vendors Only")
            Assert.Contains("Vendor work", web.LastPage)
            Assert.DoesNotContain("Plans", web.LastPage)
            Own(web, "__EVENTTARGET", "cmbViewBy", "__EVENTARGUMENT", "")
            Own(web, "__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "")
            ' Ten rows fit on the first page, and the vendor's row stays out.
            Assert.Equal(10, Rows(web.LastPage).Count)
            Assert.DoesNotContain("Vendor work", web.LastPage)
            ' Refreshing saves the view choice per user as a setting that starts with this text.
            Assert.StartsWith("1 .| REVIEW .| REVIEW .| ", CStr(Db.Execute("SELECT ParamValue FROM BQSTable WHERE ParamName = 'TEREV_Setting' AND UserID = @p0", User)))
            ' This pager link leads to the second page, which holds the 2 rows left of 12.
            Own(web, "__EVENTTARGET", "grdReviewer$ctl13$ctl01", "__EVENTARGUMENT", "")
            Assert.Equal(2, Rows(web.LastPage).Count)
            Own(web, "__EVENTTARGET", "ddRows", "__EVENTARGUMENT", "", "ddRows", "20")
            ' At 20 rows per page, all 12 rows show.
            Assert.Equal(12, Rows(web.LastPage).Count)
            ' A header click sorts by that column, and the next click reverses the order.
            Dim sorted As String = String.Join(",", Rows(Own(web, "__EVENTTARGET", "grdReviewer$ctl01$ctl05", "__EVENTARGUMENT", "", "ddRows", "20")).Keys)
            Dim reversed As String = String.Join(",", Rows(Own(web, "__EVENTTARGET", "grdReviewer$ctl01$ctl05", "__EVENTARGUMENT", "", "ddRows", "20")).Keys.Reverse())
            Assert.Equal(sorted, reversed)
            ' The one expense row, Trip, sorts to one end. With keys joined by commas, it shows as
            ' "Trip," at the start or ",Trip" at the end.
            Assert.Contains("Trip", Left(sorted, 5) & Right(sorted, 5))
        End Using
    End Sub

    <Fact>
    Public Sub ApproveTheSelectedEntries()
        Using web As New WebSession()
            Dim grid As Dictionary(Of String, String) = Rows(OpenOwnView(web))
            ' Only the ticked rows are approved.
            Own(web, "__EVENTTARGET", "lnkApprove", "__EVENTARGUMENT", "",
                "grdReviewer$" & grid("Plans") & "$chkSelected", "on", "grdReviewer$" & grid("Trip") & "$chkSelected", "on")
            ' Approved rows get ApprovalStatus 2 and TEPosted -1, with the reviewer as ApprovedBy.
            ' The expense row is checked the same way.
            Assert.Equal(2S, Db.Execute("SELECT ApprovalStatus FROM TimeEntry WHERE EmployeeID = @p0 AND TEPosted = -1 AND ApprovedBy = @p0", User))
            Assert.Equal(2S, Db.Execute("SELECT ApprovalStatus FROM ExpenseLog WHERE EmployeeID = @p0 AND ELPosted = -1 AND ApprovedBy = @p0", User))
            ' The vendor's entry was not shown or ticked, so it keeps status 1.
            Assert.Equal(1S, Db.Execute("SELECT ApprovalStatus FROM TimeEntry WHERE EmployeeID = @p0", Vendor))
        End Using
    End Sub

    <Fact>
    Public Sub SubmitTheSelectedEntriesOnward()
        Using web As New WebSession()
            Dim grid As Dictionary(Of String, String) = Rows(OpenOwnView(web))
            Own(web, "__EVENTTARGET", "lnkSubmit", "__EVENTARGUMENT", "")
            ' Submitting with nothing ticked is refused with an alert.
            Assert.Contains("alert('None of the time or expense records have been selected.')", web.LastPage)
            Own(web, "__EVENTTARGET", "lnkSubmit", "__EVENTARGUMENT", "", "grdReviewer$" & grid("Plans") & "$chkSelected", "on")
            ' With a row ticked, the page redirects to the submit form.
            Assert.Equal("/TimeExpense/SubmitForm.aspx?PSubmit=FrmReveiwer", web.RedirectedTo.PathAndQuery)
        End Using
    End Sub

    <Fact>
    Public Sub PrintAReviewReportAndClose()
        Using web As New WebSession()
            OpenOwnView(web)
            ' An empty From box is refused when printing.
            Own(web, "__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "", "txtFrom", "")
            Assert.Contains("alert('Please fill From and To fields. ')", web.LastPage)
            Own(web, "__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "")
            ' The report list opens with Time and Expense Review preselected.
            Assert.Contains("<option selected=""selected"" value=""Time and Expense Review"">", web.LastPage)
            Own(web, "__EVENTTARGET", "lstReporttypes", "__EVENTARGUMENT", "Time and Expense Review", "lstReporttypes", "Time and Expense Review")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            Own(web, "__EVENTTARGET", "lnkClose", "__EVENTARGUMENT", "")
            Assert.Contains("LogoutNavigator();", web.LastPage)
            ' The viewer shows the report chosen on the reviewer page.
            Dim report As String = web.Get("/WebiReports/Report_View.aspx")
            Assert.Contains("<h3>Time and Expense Review.rpt</h3>", report)
            ' The report is filtered from the reviewer's From value.
            Assert.Contains("{TimeExpense.EmployeeID} &gt;= &#39;REVIEW&#39;", report)
        End Using
    End Sub
End Class

''' <summary>The reviewer of a user whom the firm's security denies both the time card and the expense log.</summary>
<Collection("Firm security")>
Public Class ReviewerSecurityTests

    <Fact>
    Public Sub NoRowsWithoutTheTimeAndExpenseReadRights()
        ' RNOREAD exists only for this test. Its security row denies the first two main flags.
        AddWebUser("RNOREAD", "Pass1")
        ' The first two main flags are the time card and the expense log.
        Db.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'RNOREAD', 'RNOREAD|0|0|') ON CONFLICT DO NOTHING")
        Db.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = 'RNOREAD'")
        ' A Trip expense is seeded so there is a row that the rights must hide.
        Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELChgAmt, ELDescription, ApprovalStatus) VALUES (gen_random_uuid(), 'RNOREAD', 'RP1', 'RTAXI', @p0, 1, 5, 'Trip', 1)", Date.Today)
        Using web As New WebSession()
            web.LogInWithSecurityOn("RNOREAD", "Pass1")
            web.Get("/TimeExpense/Reviewer.aspx")
            Dim fields() As String = {"cmbViewBy", "Employees Only", "txtFrom", "RNOREAD", "txtTo", "RNOREAD", "ddRows", "10",
                                      "ddFromMonth", CStr(Date.Today.Month), "ddFromDay", CStr(Date.Today.Day), "ddFromYear", CStr(Date.Today.Year),
                                      "ddToMonth", CStr(Date.Today.Month), "ddToDay", CStr(Date.Today.Day), "ddToYear", CStr(Date.Today.Year)}
            ' The view switch is posted before the refresh, as in OpenOwnView.
            web.Post(fields.Concat({"__EVENTTARGET", "cmbViewBy", "__EVENTARGUMENT", ""}).ToArray())
            web.Post(fields.Concat({"__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", ""}).ToArray())
            ' The page still renders its controls, but no Expense row appears.
            Assert.Contains("id=""cmbViewBy""", web.LastPage)
            Assert.DoesNotContain(">Expense</span>", web.LastPage)
        End Using
    End Sub
End Class
