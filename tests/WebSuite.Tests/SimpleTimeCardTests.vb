Imports Xunit

''' <summary>The simple time card (TimeExpense/SimpleTE.aspx): a week of time in a grid.</summary>
Public Class SimpleTimeCardTests

    ''' <summary>
    ''' This employee ID is used only here, so TimeEntry rows can be cleared and counted by it.
    ''' </summary>
    Private Const User As String = "STCARD"

    Public Sub New()
        AddWebUser(User, "Pass1")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('STP1', 'Simple project', 'Active') ON CONFLICT DO NOTHING")
        ' STDRAW is billable at a rate of 90 and active (IsInActive 0).
        Db.Execute("INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable, AC_BillRate, IsInActive) VALUES ('STDRAW', 'Drawing', -1, 90, 0) ON CONFLICT DO NOTHING")
        ' Removing earlier entries keeps the 3.0000 and 4.0000 checks from matching rows left by
        ' another run.
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID = @p0", User)
    End Sub

    <Fact>
    Public Sub EnterAWeekMoveBetweenWeeksAndSubmit()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            Dim page As String = web.Get("/TimeExpense/SimpleTE.aspx")
            Assert.Matches("<img id=""lstcmbEmp1""[^>]* alt=""List""", page)
            ' This finds the week's Sunday: Today minus its DayOfWeek number, for example Friday
            ' (5) minus five days.
            Dim sunday As Date = Date.Today.AddDays(-CInt(Date.Today.DayOfWeek))
            ' The grid heads its first column "Sun<BR>" followed by Sunday's day of the month.
            Assert.Contains("Sun<BR>" & sunday.Day, page)
            web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpProj", User,
                     "gridTESimple$ctl02$txtProjectID", "STP1", "gridTESimple$ctl02$txtActivityID", "STDRAW",
                     "gridTESimple$ctl02$txtTEDescription", "Plans", "gridTESimple$ctl02$H1", "3")
            ' H1 is stored on the Monday, sunday.AddDays(1).
            Assert.Equal(3D, CDec(Db.Execute("SELECT aHours FROM TimeEntry WHERE EmployeeID = @p0 AND TEDate = @p1", User, sunday.AddDays(1))))
            web.Click("lnkNext")
            ' The header moves forward seven days, for example from the 8th to the 15th.
            Assert.Contains("Sun<BR>" & sunday.AddDays(7).Day, web.LastPage)
            Assert.DoesNotContain("value=""3.0000""", web.LastPage)
            ' An image button posts its click point as name.x and name.y. Sending those fields is
            ' enough to press cmdPrevious.
            web.Post("cmdPrevious.x", "1", "cmdPrevious.y", "1")
            Assert.Contains("Sun<BR>" & sunday.Day, web.LastPage)
            Assert.Contains("value=""3.0000""", web.LastPage)
            ' Refresh and re-choosing the employee (below) must both keep the current week and its
            ' hours.
            web.Post("cmdRefresh.x", "1", "cmdRefresh.y", "1")
            Assert.Contains("value=""3.0000""", web.LastPage)
            web.Post("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", User)
            Assert.Contains("value=""3.0000""", web.LastPage)
            ' Closing writes script that shuts the window instead of redirecting.
            web.Click("lnkClose")
            Assert.Contains("top.close();", web.LastPage)
            ' The page is fetched again after the close so that lnkSubmit has a fresh page to post
            ' from.
            web.Get("/TimeExpense/SimpleTE.aspx")
            web.Click("lnkSubmit")
            Assert.Equal("/TimeExpense/SubmitForm.aspx", web.RedirectedTo.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub ALinkSavesAChangedCellBeforeMoving()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/TimeExpense/SimpleTE.aspx")
            ' BeforePostBack posts the link with the argument "Save" once a cell has changed.
            web.Post("__EVENTTARGET", "lnkNext", "__EVENTARGUMENT", "Save", "txtEmpProj", User, "gridTESimple$ctl02$txtProjectID", "STP1",
                     "gridTESimple$ctl02$txtActivityID", "STDRAW", "gridTESimple$ctl02$H2", "4")
            ' The grid was never saved directly, so this row exists only if the link saved the
            ' changed H2 cell before moving on.
            Assert.Equal(4D, CDec(Db.Execute("SELECT aHours FROM TimeEntry WHERE EmployeeID = @p0", User)))
        End Using
    End Sub

    <Fact>
    Public Sub AnEmployeeOutsideTheBudgetGroupCannotRecordTimeOnARestrictedProject()
        ' Use_EmpfromBudgetOnly -1 limits STPB to the employees that budget STB1 names through its
        ' activity's group.
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, BudgetID, Use_EmpfromBudgetOnly) VALUES ('STPB', 'Budget only', 'Active', 'STB1', -1) ON CONFLICT DO NOTHING")
        ' The budget row and group members are deleted and reinserted on every run. If this
        ' employee were still in STG1 from the run's second half, the first save would wrongly
        ' succeed.
        Db.Execute("DELETE FROM BudgetActivity WHERE BudgetID = 'STB1'")
        Db.Execute("INSERT INTO BudgetActivity (BudgetID, ActivityID, EGID) VALUES ('STB1', 'STDRAW', 'STG1')")
        Db.Execute("DELETE FROM EmployeeGroupDetail WHERE EGID = 'STG1'")
        ' STG1 starts out holding only a different employee.
        Db.Execute("INSERT INTO EmployeeGroupDetail (EGDetailID, EGID, EmployeeID) VALUES (gen_random_uuid(), 'STG1', 'SOMEONEELSE')")
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/TimeExpense/SimpleTE.aspx")
            web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpProj", User,
                     "gridTESimple$ctl02$txtProjectID", "STPB", "gridTESimple$ctl02$txtActivityID", "STDRAW", "gridTESimple$ctl02$H1", "2")
            ' The save outside the group must leave no row for STPB.
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM TimeEntry WHERE EmployeeID = @p0 AND ProjectID = 'STPB'", User))
            ' Once this employee joins STG1, the same post must store exactly one entry.
            Db.Execute("INSERT INTO EmployeeGroupDetail (EGDetailID, EGID, EmployeeID) VALUES (gen_random_uuid(), 'STG1', @p0)", User)
            web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpProj", User,
                     "gridTESimple$ctl02$txtProjectID", "STPB", "gridTESimple$ctl02$txtActivityID", "STDRAW", "gridTESimple$ctl02$H1", "2")
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM TimeEntry WHERE EmployeeID = @p0 AND ProjectID = 'STPB'", User))
        End Using
    End Sub
End Class
