Imports Xunit

''' <summary>The expense log (TimeExpense/EL1.aspx) and its printouts.</summary>
Public Class ExpenseLogTests

    ''' <summary>
    ''' Every row this class writes to ExpenseLog is keyed by this employee ID, so the constructor's
    ''' delete can clear what earlier tests left behind.
    ''' </summary>
    Private Const User As String = "ELOG"

    Public Sub New()
        AddWebUser(User, "Pass1")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType) VALUES ('ELP1', 'Expense log project', 'Active', 'Hourly') ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Expense (ExpID, ExpDescription, ExpCost, ExpBillable) VALUES ('ELMILES', 'Mileage', 0.5, -1) ON CONFLICT DO NOTHING")
        ' xUnit builds a new instance for each test, so this delete runs before every test and
        ' each test starts with no expense rows for the user.
        Db.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = @p0", User)
    End Sub

    ''' <summary>
    ''' Posts the full entry form with target as the postback control, fixed project ELP1,
    ''' description 'Site visit' and date 12/14/2026; the pairs in more are appended after the fixed
    ''' ones, as with txtELID on an update.
    ''' </summary>
    Private Shared Function Entry(ByVal web As WebSession, ByVal target As String, ByVal expense As String, ByVal units As String, ByVal ParamArray more() As String) As String
        Return web.Post(New String() {"__EVENTTARGET", target, "__EVENTARGUMENT", "", "ViewByGroup", "rViewBy", "txtEmpProj", User, "txtEmpProj2", "ELP1",
                                      "txtExpense", expense, "txtUnits", units, "txtELDescription", "Site visit", "ddMonth2", "12", "ddDay2", "14", "ddYear2", "2026"}.Concat(more).ToArray())
    End Function

    <Fact>
    Public Sub AddOpenUpdateAndPrintAnExpense()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/TimeExpense/EL1.aspx")
            ' A postback on the employee box picks the user whose entries the grid lists and whom
            ' new entries belong to.
            web.Post("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", User, "ViewByGroup", "rViewBy")
            ' No expense ID is given, so the save is refused with the required-fields alert and
            ' nothing is stored.
            Entry(web, "lnkSave", "", "12")
            Assert.Contains("alert('Please enter required fields.')", web.LastPage)
            web.Post("__EVENTTARGET", "lnkNew", "__EVENTARGUMENT", "", "ViewByGroup", "rViewBy", "txtEmpProj", User)
            ' ELNONE is not in Project, so the project check refuses the save.
            web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "ViewByGroup", "rViewBy", "txtEmpProj", User, "txtEmpProj2", "ELNONE", "txtExpense", "ELMILES", "txtUnits", "12")
            Assert.Contains("alert('The Project does not exist in the system.", web.LastPage)
            web.Post("__EVENTTARGET", "lnkNew", "__EVENTARGUMENT", "", "ViewByGroup", "rViewBy", "txtEmpProj", User)
            Entry(web, "lnkSave", "ELMILES", "12")
            Assert.Contains("alert('Data Saved Successfully')", web.LastPage)
            ' The charge is units times the expense's cost: 12 × 0.5 = 6.
            Assert.Equal(6D, CDec(Db.Execute("SELECT ELChgAmt FROM ExpenseLog WHERE EmployeeID = @p0", User)))
            ' The list shows the entry; opening it fills the form, and the form updates it.
            web.Post("__EVENTTARGET", "gridEL$ctl02$ctl00", "__EVENTARGUMENT", "", "ViewByGroup", "rViewBy", "txtEmpProj", User)
            ' The delete in the constructor leaves exactly one row for the user, so this lookup
            ' gets the entry just saved.
            Dim id As String = Db.Execute("SELECT ELID FROM ExpenseLog WHERE EmployeeID = @p0", User).ToString()
            Assert.Contains("value=""" & id & """", web.LastPage)
            ' Passing txtELID makes this an update of the same row, so the charge becomes 20 × 0.5
            ' = 10 and no second row appears.
            Entry(web, "lnkUpdate", "ELMILES", "20", "txtELID", id)
            Assert.Contains("alert('Data Updated Successfully')", web.LastPage)
            Assert.Equal(10D, CDec(Db.Execute("SELECT ELChgAmt FROM ExpenseLog WHERE EmployeeID = @p0", User)))
            ' Ticking the first grid row's check box and submitting sends the browser on to the
            ' submit form.
            web.Post("__EVENTTARGET", "lnkSubmit", "__EVENTARGUMENT", "", "ViewByGroup", "rViewBy", "txtEmpProj", User, "gridEL$ctl02$chkSelected", "on")
            Assert.Equal("/TimeExpense/SubmitForm.aspx", web.RedirectedTo.AbsolutePath)
            web.Get("/TimeExpense/frmList.aspx?frm=el&txtBx=1&ReqObj=0")  ' a pick list opened meanwhile keeps the printout by employee
            Assert.Contains("<td>Site visit</td>", web.Get("/TimeExpense/wbfrmPrintEL.aspx?Source=EL1"))
            ' The printout's header label carries the user's ID and name.
            Assert.Equal(User & " " & User & " Tester", web.Text("lblID"))
            Assert.Contains("<td>Site visit</td>", web.Get("/TimeExpense/wbfrmPrintEL2.aspx?Source=EL1"))
            ' A checked entry is deleted.
            web.Get("/TimeExpense/EL1.aspx")
            web.Post("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", User, "ViewByGroup", "rViewBy")
            ' The grid row is opened before the delete, in the same way the update step opens it.
            web.Post("__EVENTTARGET", "gridEL$ctl02$ctl00", "__EVENTARGUMENT", "", "ViewByGroup", "rViewBy", "txtEmpProj", User)
            web.Post("__EVENTTARGET", "lnkDelete", "__EVENTARGUMENT", "", "ViewByGroup", "rViewBy", "txtEmpProj", User, "gridEL$ctl02$chkSelected", "on")
            ' Only the ticked row existed, so deleting it leaves no rows for the user.
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM ExpenseLog WHERE EmployeeID = @p0", User))
        End Using
    End Sub

    <Fact>
    Public Sub PickListIconsShowAndThePickFlagsAreOnThePage()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            Dim page As String = web.Get("/TimeExpense/EL1.aspx")
            ' Each list icon must be an image with alt text "List", which is the text the
            ' assertion matches.
            For Each ls_Icon As String In {"EmployeeListIcon", "_employeeLookupLink2", "lstExpense"}
                Assert.Matches("<img id=""" & ls_Icon & """[^>]* alt=""List""", page)
            Next
            For Each ls_Flag As String In {"HdnDoPostBkExpnLst", "HdnDoPostBKtxtEmpProj2"}
                ' The click script sets the flag to 1; in the rendered attribute its quotes are
                ' HTML-encoded as &#39;, so the assertion matches the encoded form.
                Assert.Contains("document.getElementById(&#39;" & ls_Flag & "&#39;).value=1", page)
                Assert.Contains("<input type=""hidden"" id=""" & ls_Flag & """", page)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PaidSetsTodayAsThePaidDateAndUntickedClearsIt()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/TimeExpense/EL1.aspx")
            ' Posting chkPaid as "on" ticks it, and the page then selects today's day in the
            ' paid-day list.
            web.Post("__EVENTTARGET", "chkPaid", "__EVENTARGUMENT", "", "ViewByGroup", "rViewBy", "chkPaid", "on")
            ' Any number of options may come before the selected one, so the match only needs
            ' today's day to be the selected value.
            Assert.Matches("<select name=""ddDayPaid""[^>]*>\s*(<option value=""[^""]*"">[^<]*</option>\s*)*<option selected=""selected"" value=""" & Today.Day & """", web.LastPage)
            ' Leaving chkPaid out of the post means the box is unticked, and the day list goes
            ' back to its "DD" placeholder.
            web.Post("__EVENTTARGET", "chkPaid", "__EVENTARGUMENT", "", "ViewByGroup", "rViewBy")
            Assert.Matches("<select name=""ddDayPaid""[^>]*>\s*<option selected=""selected"" value=""DD""", web.LastPage)
        End Using
    End Sub
End Class

''' <summary>
''' This class shares a collection with the other tests that turn firm security on, so xUnit does
''' not run them at the same time.
''' </summary>
<Collection("Firm security")>
Public Class ExpenseLogSecurityTests

    <Fact>
    Public Sub PrintoutsOfAUserWhoReadsOnlyTheirOwnExpenses()
        AddWebUser("ELOWN", "Pass1")
        ' The expense log flags for reading every user's expenses (the fifth) and managing
        ' employees (the twentieth) are off.
        Db.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (10, 'ELOWN', 'ELOWN|1|1|1|1|0|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|') ON CONFLICT DO NOTHING")
        Db.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = 'ELOWN'")
        ' The row is dated today and belongs to ELOWN alone, so it is the one row the user's own
        ' view may show.
        Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELChgAmt, ELDescription) VALUES (gen_random_uuid(), 'ELOWN', 'ELP1', 'ELMILES', @p0, 2, 0.5, 1, 'Own trip')", Date.Today)
        Using web As New WebSession()
            web.LogInWithSecurityOn("ELOWN", "Pass1")
            web.Get("/TimeExpense/EL1.aspx")
            ' The refresh loads the user's own entries into the list before either printout is
            ' requested.
            web.Post("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "", "txtEmpProj", "ELOWN", "ViewByGroup", "rViewBy")
            Assert.Contains("<td>Own trip</td>", web.Get("/TimeExpense/wbfrmPrintEL.aspx?Source=EL1"))
            Assert.Contains("<td>Own trip</td>", web.Get("/TimeExpense/wbfrmPrintEL2.aspx?Source=EL1"))
        End Using
    End Sub
End Class
