Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The employee control of a licensed copy (five paid users or more, set through the tests' login
''' helper): with security on and the user's flag off, the time card's pick lists and a report keep
''' to the projects and activities assigned in EmployeeControl. The firm's security switch and the
''' paid-user count are changed for it, so it runs alone.
''' </summary>
<Collection("Firm security")>
Public Class EmployeeControlTests

    <Fact>
    Public Sub PickListsAndReportsKeepToTheAssignedProjectsAndActivities()
        AddWebUser("ZECUSER", "Pass1")
        ' IDs that sort first, so that without the control the others are on the lists' first page.
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('AEC1', 'Assigned', 'Active'), ('AEC2', 'Not assigned', 'Active') ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable, AC_BillRate, AC_CostRate, IsInActive) VALUES ('AECA1', 'Assigned', -1, 1, 1, 0), ('AECA2', 'Not assigned', -1, 1, 1, 0) ON CONFLICT DO NOTHING")
        ' Time card flag 22 (skip the employee control) and the last system-report flag are off.
        Db.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (8, 'ZECUSER', 'ZECUSER|' || repeat('1|', 22) || '0|1'), (17, 'ZECUSER', 'ZECUSER|1|1|1|0|') ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO EmployeeControl (EmployeeID, ControlType, ControlID) VALUES ('ZECUSER', 1, 'AEC1'), ('ZECUSER', 2, 'AECA1') ON CONFLICT DO NOTHING")
        Using web As New WebSession()
            Try
                web.LogInWithSecurityOn("ZECUSER", "Pass1", "&PaidUsers=5")
                Dim timeCard As String = Net.WebUtility.HtmlDecode(web.Get("/TimeExpense/TC2.aspx"))
                For Each ids As String() In {New String() {"txtEmpProj2", "AEC1", "AEC2"}, New String() {"txtActivity", "AECA1", "AECA2"}}
                    Dim list As String = Regex.Match(timeCard, "frmList\.aspx\?[^']*reqtextbxName=" & ids(0) & "[^']*").Value
                    Assert.Contains("SkipEmployeeControl=False", list)
                    Dim shown As String = web.Get("/TimeExpense/" & list)
                    Assert.Contains(ids(1), shown)
                    Assert.DoesNotContain(ids(2), shown)
                Next
                web.Get("/ManagementNavigator.aspx")
                web.Click("lnkrptSPByProj")
                Dim viewer As String = web.Get("/WebiReports/Report_View.aspx")
                Assert.Contains("({TimeEntry.ProjectID} IN {?PARAM_PROJECT}) AND {TimeEntry.ActivityID} IN {?PARAM_ACTIVITY}", viewer)
                Assert.Matches("PARAM_PROJECT</td>\s*<td>AEC1</td>", viewer)
                Assert.Matches("PARAM_ACTIVITY</td>\s*<td>AECA1</td>", viewer)
            Finally
                web.Get("/Mobile/TestLogin.aspx?PaidUsers=0")
            End Try
        End Using
    End Sub
End Class
