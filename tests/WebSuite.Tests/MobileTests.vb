Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The mobile pages: time and expense viewers, add and edit forms, delete.</summary>
Public Class MobileTests

    ''' <summary>
    ''' The employee all of these tests act as; the constructor wipes this employee's time and
    ''' expense rows, so every row-count assertion below starts from zero.
    ''' </summary>
    Private Const User As String = "MOBILE"
    ''' <summary>
    ''' Posted as the option value of the project dropdown, so it has to match the option text the
    ''' forms render exactly; Friend so MobileSecurityTests can post the same value.
    ''' </summary>
    Friend Const Project As String = "MP1 |. Mobile project"
    Private Const Activity As String = "MDRAW |. Drawing |. B |. 0.0000"
    ''' <summary>
    ''' Posted as the expense dropdown value, which must equal the option the form lists; shared
    ''' with MobileSecurityTests.
    ''' </summary>
    Friend Const Expense As String = "MTAXI |. Taxi |. B |. 0.5000 |. 0.0000 |. NR"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this setup runs before every test; the ON
    ''' CONFLICT DO NOTHING seeds are idempotent, while the deletes reset this user's data.
    ''' </summary>
    Public Sub New()
        AddWebUser(User, "Pass1")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType) VALUES ('MP1', 'Mobile project', 'Active', 'Hourly') ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable, AC_BillRate, IsInActive) VALUES ('MDRAW', 'Drawing', -1, 90, 0) ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Expense (ExpID, ExpDescription, ExpCost, ExpBillable) VALUES ('MTAXI', 'Taxi', 0.5, -1) ON CONFLICT DO NOTHING")
        ' Leftovers from another test would change the grid counts, such as the 10 rows asserted
        ' per page.
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID = @p0", User)
        Db.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = @p0", User)
    End Sub

    ''' <summary>The postback target of the grid link that shows this text (a header or the pager).</summary>
    Private Shared Function LinkTo(ByVal page As String, ByVal text As String) As String
        ' The quotes inside the postback call are HTML-encoded as &#39;, and the link text sits
        ' between > and <; group 1 is the event target, or an empty string when nothing matches.
        ' The text is escaped, so "&gt;" finds the pager's next link literally.
        Return Regex.Match(page, "__doPostBack\(&#39;([\w$]+)&#39;,&#39;&#39;\)""[^>]*>" & Regex.Escape(text) & "<").Groups(1).Value
    End Function

    Private Shared Function Rows(ByVal page As String) As Integer
        ' Each grid row carries one edit link whose target ends in $lnkEdit, so this counts the
        ' rows on the page currently shown.
        Return Regex.Matches(page, "\$lnkEdit&#39;").Count
    End Function

    <Fact>
    Public Sub ListMyTimeEntriesForAPeriodPageSortAndRefresh()
        ' Eleven entries of 1 to 11 hours, all dated today: one more than the ten rows a page
        ' shows, so the eleventh lands on page two.
        For li_Hours As Integer = 1 To 11
            Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, aHours) VALUES (gen_random_uuid(), @p0, 'MP1', 'MDRAW', @p1, @p2)", User, Date.Today, li_Hours)
        Next
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Mobile/mTimeViewer.aspx")
            ' Posting the dropdown as __EVENTTARGET mimics its auto-postback, which reloads the
            ' grid for the chosen period.
            web.Post("__EVENTTARGET", "ddPeriod", "__EVENTARGUMENT", "", "ddPeriod", "TODAY")
            Assert.Equal(10, Rows(web.LastPage))
            ' The first sort on Hours is ascending, so page one holds 1 to 10 and 11 goes to page
            ' two; the second click reverses this, so 11 to 2 show and 1 moves off.
            web.Click(LinkTo(web.LastPage, "Hours"))
            Assert.Contains("<td>1.0000</td>", web.LastPage)
            Assert.DoesNotContain("<td>11.0000</td>", web.LastPage)
            web.Click(LinkTo(web.LastPage, "Hours"))
            Assert.Contains("<td>11.0000</td>", web.LastPage)
            Assert.DoesNotContain("<td>1.0000</td>", web.LastPage)
            ' With the descending order, the next page holds only the single remaining entry.
            web.Click(LinkTo(web.LastPage, "&gt;"))
            Assert.Equal(1, Rows(web.LastPage))
            ' All eleven entries are dated today, so the LAST WEEK period shows none.
            web.Post("__EVENTTARGET", "ddPeriod", "__EVENTARGUMENT", "", "ddPeriod", "LAST WEEK")
            Assert.Equal(0, Rows(web.LastPage))
            ' Inserted after the page was rendered and dated seven days back, so it shows up only
            ' once Refresh re-queries with LAST WEEK still chosen.
            Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, aHours) VALUES (gen_random_uuid(), @p0, 'MP1', 'MDRAW', @p1, 7.5)", User, Date.Today.AddDays(-7))
            web.Post("ddPeriod", "LAST WEEK", "cmdRefresh", "Refresh")
            ' The grid formats hours with four decimals, so 7.5 appears as 7.5000.
            Assert.Contains("<td>7.5000</td>", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub ListMyExpensesForAPeriodPageSortAndRefresh()
        ' Eleven amounts dated today give one full page of ten plus one row on page two, as in the
        ' time test.
        For li_Amount As Integer = 1 To 11
            Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELChgAmt) VALUES (gen_random_uuid(), @p0, 'MP1', 'MTAXI', @p1, @p2)", User, Date.Today, li_Amount)
        Next
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Mobile/mExpViewer.aspx")
            web.Post("__EVENTTARGET", "ddPeriod", "__EVENTARGUMENT", "", "ddPeriod", "TODAY")
            Assert.Equal(10, Rows(web.LastPage))
            web.Click(LinkTo(web.LastPage, "Amount"))
            ' After the first sort on Amount, 11 must not be on page one; the second sort must
            ' push 1 off it.
            Assert.DoesNotContain("<td>11.0000</td>", web.LastPage)
            web.Click(LinkTo(web.LastPage, "Amount"))
            Assert.DoesNotContain("<td>1.0000</td>", web.LastPage)
            web.Click(LinkTo(web.LastPage, "&gt;"))
            Assert.Equal(1, Rows(web.LastPage))
            web.Post("__EVENTTARGET", "ddPeriod", "__EVENTARGUMENT", "", "ddPeriod", "LAST WEEK")
            Assert.Equal(0, Rows(web.LastPage))
            Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELChgAmt) VALUES (gen_random_uuid(), @p0, 'MP1', 'MTAXI', @p1, 7.5)", User, Date.Today.AddDays(-7))
            web.Post("ddPeriod", "LAST WEEK", "cmdRefresh", "Refresh")
            Assert.Contains("<td>7.5000</td>", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub AddUpdateAndCancelATimeEntry()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            Assert.Contains("Add Time Entry", web.Get("/Mobile/mAddEditTE.aspx"))
            ' An empty hours box is refused with a script alert, and nothing is saved.
            web.Post("ddProjID", Project, "ddActID", Activity, "txtTEHours", "", "cmdSave", "Save")
            Assert.Contains("alert('Hours field cannot be empty.')", web.LastPage)
            web.Post("ddProjID", Project, "ddActID", Activity, "txtTEHours", "2.5", "cmdSave", "Save")
            ' A valid save redirects back to the time viewer.
            Assert.Equal("/Mobile/mTimeViewer.aspx", web.RedirectedTo.AbsolutePath)
            Assert.Equal(2.5D, CDec(Db.Execute("SELECT aHours FROM TimeEntry WHERE EmployeeID = @p0 AND TEDate = @p1", User, Date.Today)))
            ' The constructor cleared this user's entries, so the scalar query returns the only
            ' TEID just saved.
            Dim id As String = Db.Execute("SELECT TEID FROM TimeEntry WHERE EmployeeID = @p0", User).ToString()
            web.Post("__EVENTTARGET", "ddPeriod", "__EVENTARGUMENT", "", "ddPeriod", "TODAY")
            ' ctl02 names the first data row of the DataGrid; its edit link opens the form with
            ' the entry's TEID in the query string.
            web.Click(Regex.Match(web.LastPage, "gridTE\$ctl02\$lnkEdit").Value)
            Assert.Equal("/Mobile/mAddEditTE.aspx?TEID=" & id, web.LastUrl.PathAndQuery)
            Assert.Contains("Update Time Entry", web.LastPage)
            ' The entry keeps its own tax rate while its activity stays.
            Db.Execute("UPDATE TimeEntry SET TETax1 = 5 WHERE TEID = @p0::uuid", id)
            ' Activity is posted unchanged, and the assertion below checks that the TETax1 value
            ' of 5 set directly in the database survives the update.
            web.Post("ddProjID", Project, "ddActID", Activity, "txtTEHours", "4", "txtTEDescription", "Plans", "cmdSave", "Save")
            Assert.Contains("alert('Data Updated Successfully.')", web.LastPage)
            Assert.Equal("Plans", Db.Execute("SELECT TEDescription FROM TimeEntry WHERE TEID = @p0::uuid AND aHours = 4 AND TETax1 = 5", id))
            ' Cancel leaves the form without saving and returns to the viewer.
            web.Post("cmdCancel", "Cancel")
            Assert.Equal("/Mobile/mTimeViewer.aspx", web.LastUrl.AbsolutePath)
            ' February of a leap year offers its 29th day.
            web.Get("/Mobile/mAddEditTE.aspx")
            ' Picking a month posts back and rebuilds the day list for that month and year.
            web.Post("__EVENTTARGET", "ddMonth", "__EVENTARGUMENT", "", "ddMonth", "Feb", "ddYear", "2024")
            Assert.Contains(">29</option>", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub AddUpdateAndCancelAnExpense()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            Assert.Contains("Add Expense Log", web.Get("/Mobile/mAddEditEL.aspx"))
            ' Units left empty while the expense's cost is 0.5.
            web.Post("ddProjID", Project, "ddExpID", Expense, "txtUnits", "", "txtELDescription", "Cab", "cmdSave", "Save")
            Assert.Equal("/Mobile/mExpViewer.aspx", web.RedirectedTo.AbsolutePath)
            ' Empty units count as one.
            Assert.Equal(0.5D, CDec(Db.Execute("SELECT ELChgAmt FROM ExpenseLog WHERE EmployeeID = @p0 AND ELDate = @p1", User, Date.Today)))
            ' The only expense row of this user, given the constructor's cleanup.
            Dim id As String = Db.Execute("SELECT ELID FROM ExpenseLog WHERE EmployeeID = @p0", User).ToString()
            web.Post("__EVENTTARGET", "ddPeriod", "__EVENTARGUMENT", "", "ddPeriod", "TODAY")
            web.Click(Regex.Match(web.LastPage, "gridEL\$ctl02\$lnkEdit").Value)
            Assert.Equal("/Mobile/mAddEditEL.aspx?ELID=" & id, web.LastUrl.PathAndQuery)
            ' The edit form is pre-filled with the saved description.
            Assert.Contains("value=""Cab""", web.LastPage)
            ' Three units at a cost of 0.5 with markup 0 give the charge of 1.5 asserted below.
            web.Post("ddProjID", Project, "ddExpID", Expense, "txtUnits", "3", "txtCost", "0.5", "txtMU", "0", "txtELDescription", "Cab home", "cmdSave", "Save")
            Assert.Equal("/Mobile/mExpViewer.aspx", web.RedirectedTo.AbsolutePath)
            Assert.Equal(1.5D, CDec(Db.Execute("SELECT ELChgAmt FROM ExpenseLog WHERE ELID = @p0::uuid AND ELDescription = 'Cab home'", id)))
            ' A fresh add form, so Cancel is tested from the add mode as well.
            web.Get("/Mobile/mAddEditEL.aspx")
            web.Post("cmdCancel", "Cancel")
            Assert.Equal("/Mobile/mExpViewer.aspx", web.LastUrl.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub DeleteATimeEntryAndAnExpenseAfterConfirming()
        ' RETURNING makes the scalar call hand back the new TEID, which the delete URL must carry.
        Dim teid As Object = Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, aHours) VALUES (gen_random_uuid(), @p0, 'MP1', 'MDRAW', @p1, 1) RETURNING TEID", User, Date.Today)
        Dim elid As Object = Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELChgAmt) VALUES (gen_random_uuid(), @p0, 'MP1', 'MTAXI', @p1, 1) RETURNING ELID", User, Date.Today)
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Mobile/mTimeViewer.aspx")
            web.Post("__EVENTTARGET", "ddPeriod", "__EVENTARGUMENT", "", "ddPeriod", "TODAY")
            ' The delete link goes to a confirmation page naming the record type and its ID.
            web.Click("gridTE$ctl02$lnkDelete")
            Assert.Equal("/Mobile/mDelete.aspx?Type=TIME&ID=" & teid.ToString(), web.LastUrl.PathAndQuery)
            ' Answering No returns to the viewer and leaves the entry in place, as the count of 1
            ' shows.
            web.Post("cmdNo", "No")
            Assert.Equal("/Mobile/mTimeViewer.aspx", web.LastUrl.AbsolutePath)
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM TimeEntry WHERE TEID = @p0", teid))
            ' The confirmation page is reopened straight from its address to answer Yes this time.
            web.Get("/Mobile/mDelete.aspx?Type=TIME&ID=" & teid.ToString())
            web.Post("cmdYes", "Yes")
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM TimeEntry WHERE TEID = @p0", teid))
            web.Get("/Mobile/mExpViewer.aspx")
            ' The expense grid's first row holds the one expense inserted above.
            web.Click("gridEL$ctl02$lnkDelete")
            Assert.Equal("/Mobile/mDelete.aspx?Type=EXP&ID=" & elid.ToString(), web.LastUrl.PathAndQuery)
            web.Post("cmdYes", "Yes")
            Assert.Equal("/Mobile/mExpViewer.aspx", web.LastUrl.AbsolutePath)
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM ExpenseLog WHERE ELID = @p0", elid))
            ' Another employee's entries stay, whatever ID the address names.
            teid = Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, aHours) VALUES (gen_random_uuid(), 'MOTHER', 'MP1', 'MDRAW', @p0, 1) RETURNING TEID", Date.Today)
            elid = Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELChgAmt) VALUES (gen_random_uuid(), 'MOTHER', 'MP1', 'MTAXI', @p0, 1) RETURNING ELID", Date.Today)
            web.Get("/Mobile/mDelete.aspx?Type=TIME&ID=" & teid.ToString())
            web.Post("cmdYes", "Yes")
            web.Get("/Mobile/mDelete.aspx?Type=EXP&ID=" & elid.ToString())
            web.Post("cmdYes", "Yes")
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM TimeEntry WHERE TEID = @p0", teid))
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM ExpenseLog WHERE ELID = @p0", elid))
            ' The constructor only clears MOBILE's rows, so MOTHER's rows are removed here to keep
            ' them out of later tests.
            Db.Execute("DELETE FROM TimeEntry WHERE TEID = @p0", teid)
            Db.Execute("DELETE FROM ExpenseLog WHERE ELID = @p0", elid)
        End Using
    End Sub
End Class

''' <summary>
''' An expense refused where the session does not allow new ones. The firm's security switch is
''' turned on for it, so it runs alone.
''' </summary>
<Collection("Firm security")>
Public Class MobileSecurityTests

    <Fact>
    Public Sub AddingAnExpenseIsRefusedWithoutThePermission()
        ' A separate user, so the security row below affects no other test.
        AddWebUser("MNOEXP", "Pass1")
        ' This class has no constructor of its own, so it seeds the project and expense it posts.
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType) VALUES ('MP1', 'Mobile project', 'Active', 'Hourly') ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Expense (ExpID, ExpDescription, ExpCost, ExpBillable) VALUES ('MTAXI', 'Taxi', 0.5, -1) ON CONFLICT DO NOTHING")
        ' The fourth expense flag is "add new".
        Db.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (10, 'MNOEXP', 'MNOEXP|1|1|1|0') ON CONFLICT DO NOTHING")
        Using web As New WebSession()
            ' Logs in with the firm's security switch on, so the security settings above apply.
            web.LogInWithSecurityOn("MNOEXP", "Pass1")
            web.Get("/Mobile/mAddEditEL.aspx")
            web.Post("ddProjID", MobileTests.Project, "ddExpID", MobileTests.Expense, "txtUnits", "2", "cmdSave", "Save")
            ' The refusal is written to window.status rather than shown as an alert.
            Assert.Contains("window.status='Your security settings do not allow to add new expense entries.'", web.LastPage)
            ' The refused save leaves no expense row for this user.
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM ExpenseLog WHERE EmployeeID = 'MNOEXP'"))
        End Using
    End Sub
End Class

''' <summary>
''' Tests in the Firm security collection do not run in parallel with any other test collection.
''' </summary>
<CollectionDefinition("Firm security", DisableParallelization:=True)>
Public Class FirmSecurityCollection
End Class
