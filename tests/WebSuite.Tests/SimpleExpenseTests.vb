Imports Xunit

''' <summary>The simple expense log (TimeExpense/SimpleEL.aspx): a week of expenses in a grid.</summary>
Public Class SimpleExpenseTests

    ''' <summary>
    ''' Each test class uses its own employee ID, so this class deletes and counts ExpenseLog rows
    ''' by EmployeeID without touching rows from the other classes.
    ''' </summary>
    Private Const User As String = "SELOG"

    Public Sub New()
        AddWebUser(User, "Pass1")
        ' The ON CONFLICT clauses leave rows from an earlier run in place, so the constructor can
        ' run before every test. Mileage costs 0.5 per unit, and its billable flag -1 is the value
        ' VB's True converts to.
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType) VALUES ('SEP1', 'Expense project', 'Active', 'Hourly') ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Expense (ExpID, ExpDescription, ExpCost, ExpBillable) VALUES ('SEMILES', 'Mileage', 0.5, -1) ON CONFLICT DO NOTHING")
        ' The log is emptied before each test because the tests read ELChgAmt and row counts for
        ' this employee and expect to find only their own rows.
        Db.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = @p0", User)
    End Sub

    <Fact>
    Public Sub EnterAWeekOfExpensesAndMoveBetweenWeeks()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            ' The employee pick-list icon proves the page rendered for a logged-in user before any
            ' postback.
            Assert.Matches("<img id=""_employeeLookupImage""[^>]* alt=""List""", web.Get("/TimeExpense/SimpleEL.aspx"))
            ' Posting txtEmpProj as the event target chooses the employee. The grid posts that
            ' follow all repeat txtEmpProj and the Show option so the page keeps this employee.
            web.Post("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits")
            ' Today minus its DayOfWeek number gives this week's Sunday. A Wednesday (3) goes back
            ' three days, and a Sunday (0) stays put.
            Dim sunday As Date = Date.Today.AddDays(-CInt(Date.Today.DayOfWeek))
            ' The expense code SENONE was never inserted, so the save must be refused with a
            ' status-bar message.
            web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits",
                     "gridELSimple$ctl02$txtProjectID", "SEP1", "gridELSimple$ctl02$txtExpID", "SENONE", "gridELSimple$ctl02$txtELDescription", "Trip", "gridELSimple$ctl02$H1", "10")
            Assert.Contains("window.status='The expense item does not exist in the system.", web.LastPage)
            ' The expense code is valid this time and the project ID is not, which checks the
            ' project lookup on its own.
            web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits",
                     "gridELSimple$ctl02$txtProjectID", "SENONE", "gridELSimple$ctl02$txtExpID", "SEMILES", "gridELSimple$ctl02$txtELDescription", "Trip", "gridELSimple$ctl02$H1", "10")
            Assert.Contains("window.status='The Project does not exist in the system.", web.LastPage)
            web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits",
                     "gridELSimple$ctl02$txtProjectID", "SEP1", "gridELSimple$ctl02$txtExpID", "SEMILES",
                     "gridELSimple$ctl02$txtELDescription", "Trip", "gridELSimple$ctl02$H1", "10")
            ' H1 is expected to land on sunday.AddDays(1), the Monday of the week.
            Assert.Contains("alert('Data saved successfully.')", web.LastPage)
            ' Ten miles at the expense code's cost of 0.50 charge 5.00.
            Assert.Equal(5D, CDec(Db.Execute("SELECT ELChgAmt FROM ExpenseLog WHERE EmployeeID = @p0 AND ELDate = @p1", User, sunday.AddDays(1))))
            ' lnkNext moves to the following week, which has no entries, so the 10.0000 cell must
            ' not appear.
            web.Post("__EVENTTARGET", "lnkNext", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits")
            Assert.DoesNotContain("value=""10.0000""", web.LastPage)
            ' Reopened, the page remembers the employee and the week.
            Assert.Equal(User, Box(web.Get("/TimeExpense/SimpleEL.aspx"), "txtEmpProj"))
            ' The reopened page is still on the later week.
            Assert.DoesNotContain("value=""10.0000""", web.LastPage)
            ' lnkPrevious returns to the week holding the saved mileage.
            web.Post("__EVENTTARGET", "lnkPrevious", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits")
            Assert.Contains("value=""10.0000""", web.LastPage)
            ' Submitting redirects to the shared submit page, and approving there sends the user
            ' back to this grid.
            web.Post("__EVENTTARGET", "lnkSubmit", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits")
            Assert.Equal("/TimeExpense/SubmitForm.aspx", web.RedirectedTo.AbsolutePath)
            web.Submit("__EVENTTARGET", "lnkOK", "__EVENTARGUMENT", "", "SubmitAction", "rbApprove")
            Assert.Equal("/TimeExpense/SimpleEL.aspx", web.RedirectedTo.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub ALinkSavesAChangedCellBeforeMoving()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/TimeExpense/SimpleEL.aspx")
            web.Post("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits")
            ' The argument "Save" on lnkRefresh makes the link save the changed cell before it
            ' refreshes. H3 holds 6 miles, and 6 × 0.5 gives the charge of 3 checked below.
            web.Post("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "Save", "txtEmpProj", User, "Show", "optUnits", "gridELSimple$ctl02$txtProjectID", "SEP1",
                     "gridELSimple$ctl02$txtExpID", "SEMILES", "gridELSimple$ctl02$H3", "6")
            Assert.Equal(3D, CDec(Db.Execute("SELECT ELChgAmt FROM ExpenseLog WHERE EmployeeID = @p0", User)))
        End Using
    End Sub

    <Fact>
    Public Sub ChangingAndClearingADayKeepsTheProjectTotalsInStep()
        ' SEP2 is deleted and reinserted with every total at zero, so the totals asserted below
        ' start from 0 on every run.
        Db.Execute("DELETE FROM Project WHERE ProjectID = 'SEP2'")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, calc_TotNonReimbExpCost, calc_TotReimbExpCost, calc_TotalExpCostAmt, calc_TotalExpBillAmt, ProjectCost, calc_TotalAmtBillable) VALUES ('SEP2', 'Totals project', 'Active', 'Hourly', 0, 0, 0, 0, 0, 0)")
        ' Meals cost 10 each with an ExpMarkup of 10.
        Db.Execute("INSERT INTO Expense (ExpID, ExpDescription, ExpCost, ExpBillable, ExpMarkup) VALUES ('SEMEALS', 'Meals', 10, -1, 10) ON CONFLICT DO NOTHING")
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/TimeExpense/SimpleEL.aspx")
            web.Post("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits")
            ' One meal at 10 with 10% markup charges 11; two charge 22, and the bill total follows.
            For Each ls_Units As String In {"1", "2"}
                web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits", "gridELSimple$ctl02$txtProjectID", "SEP2",
                         "gridELSimple$ctl02$txtExpID", "SEMEALS", "gridELSimple$ctl02$txtELDescription", "Lunch", "gridELSimple$ctl02$H1", ls_Units)
                ' The second pass replaces the first entry rather than adding to it, so the bill
                ' total is 22 and not 11 + 22 = 33.
                Assert.Equal(11D * CDec(ls_Units), CDec(Db.Execute("SELECT calc_TotalExpBillAmt FROM Project WHERE ProjectID = 'SEP2'")))
            Next
            ' A cleared day deletes its entry and takes it off the totals.
            web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpProj", User, "Show", "optUnits", "gridELSimple$ctl02$txtProjectID", "SEP2",
                     "gridELSimple$ctl02$txtExpID", "SEMEALS", "gridELSimple$ctl02$txtELDescription", "Lunch", "gridELSimple$ctl02$H1", "")
            ' COUNT(*) is compared with 0L because the database returns it as a 64-bit integer.
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM ExpenseLog WHERE EmployeeID = @p0", User))
            ' Adding ProjectCost checks that both totals went back to zero.
            Assert.Equal(0D, CDec(Db.Execute("SELECT calc_TotalExpBillAmt + ProjectCost FROM Project WHERE ProjectID = 'SEP2'")))
        End Using
    End Sub
End Class
