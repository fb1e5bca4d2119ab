Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Npgsql
Imports WebSuite.BQENUMS
Imports WebSuite.BQWebSuite_ProjectControl
Imports Xunit

''' <summary>Control hours and units (Project/ProjectControl2.aspx) and the assignment layer (BL_ProjectControl).</summary>
Public Class ProjectControlTests

    ''' <summary>
    ''' The employee the project is assigned to and the one whose controls are set up.
    ''' </summary>
    Private Const User As String = "ZPCUSER"

    ''' <summary>
    ''' Runs before each test and clears every control row for project PCP and this user's employee
    ''' controls, so the counts asserted start from nothing.
    ''' </summary>
    Public Sub New()
        AddWebUser(User, "Pass1")
        Db.Execute("DELETE FROM EmployeeProjectControl WHERE ProjectID = 'PCP'")
        Db.Execute("DELETE FROM ProjectControl WHERE ProjectID = 'PCP'")
        Db.Execute("DELETE FROM EmployeeControl WHERE EmployeeID = @p0", User)
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID) VALUES ('PCP', 'Controlled', 'Active', @p0) ON CONFLICT DO NOTHING", User)
        Db.Execute("INSERT INTO Activity (ActivityID, ActivityDescription, IsInActive) VALUES ('PCA1', 'Design', 0), ('PCA2', 'Drafting', 0) ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Expense (ExpID, ExpDescription, IsInActive) VALUES ('PCX', 'Prints', 0) ON CONFLICT DO NOTHING")
    End Sub


    Private Shared Function SelectLink(ByVal page As String, ByVal index As Integer) As String
        ' Returns the event target of the index-th Select link in the employee control grid,
        ' counting from 0; the MatchCollection indexer throws when there are fewer links.
        Return Regex.Matches(page, "__doPostBack\(&#39;(gridEmpControlData\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)"">Select")(index).Groups(1).Value
    End Function

    ''' <summary>Clicks the grid's column header of this text.</summary>
    Private Shared Sub SortBy(ByVal web As WebSession, ByVal header As String)
        ' [^&]+ stops at the encoded quote that closes the target; the header text goes into the
        ' pattern unescaped.
        web.Submit("__EVENTTARGET", Regex.Match(web.LastPage, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & header & "<").Groups(1).Value, "__EVENTARGUMENT", "")
    End Sub

    <Fact>
    Public Sub AssignUpdateAndDeleteControlHoursAndUnits()
        Using web As New WebSession()
            ' The extra query text selects project PCP, which the page then shows in txtProject.
            web.LogIn(User, "Pass1", "&ProjIdSelecte=PCP&Viewby=Project")
            web.Get("/Project/ProjectControl2.aspx")
            Assert.Equal("PCP", Box(web.LastPage, "txtProject"))
            ' Without an employee the save is refused with an alert.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtActivity", "PCA1", "txtControlHours", "40")
            Assert.Contains("alert('Employee, project and an activity or expense are required.')", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmployee", User, "txtActivity", "PCA1", "txtControlHours", "40")
            web.Submit("__EVENTTARGET", "lnkNew", "__EVENTARGUMENT", "")
            ' lnkNew is posted between the activity save and this expense save, and 12 control
            ' units are stored for PCX.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmployee", User, "txtExpense", "PCX", "txtControlUnits", "12")
            Assert.Equal(12D, CDec(Db.Execute("SELECT ControlUnits FROM EmployeeProjectControl WHERE ProjectID = 'PCP' AND ExpID = 'PCX'")))
            ' A second save for the same expense is refused with an "already controlled" message.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmployee", User, "txtExpense", "PCX", "txtControlUnits", "5")
            Assert.Contains("already controlled", web.LastPage)
            SortBy(web, "Units")
            ' After sorting by Units, the PCX row comes before the PCA1 row; (?s) lets .* run
            ' across lines.
            Assert.Matches("(?s)<td>PCX</td>.*<td>PCA1</td>", web.LastPage)
            SortBy(web, "ID")
            ' Sorted by ID, the first Select link loads PCA1 into the form.
            web.Submit("__EVENTTARGET", SelectLink(web.LastPage, 0), "__EVENTARGUMENT", "")
            Assert.Equal("PCA1", Box(web.LastPage, "txtActivity"))
            web.Submit("__EVENTTARGET", "lnkUpdate", "__EVENTARGUMENT", "", "txtControlHours", "35")
            Assert.Equal(35D, CDec(Db.Execute("SELECT ControlHours FROM EmployeeProjectControl WHERE ProjectID = 'PCP' AND ActivityID = 'PCA1'")))
            ' After the update, the second row is selected and deleted, leaving one control row
            ' for PCP.
            web.Submit("__EVENTTARGET", SelectLink(web.LastPage, 1), "__EVENTARGUMENT", "")
            web.Submit("__EVENTTARGET", "lnkDelete", "__EVENTARGUMENT", "")
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM EmployeeProjectControl WHERE ProjectID = 'PCP'"))
            web.Submit("__EVENTTARGET", "lnkClose", "__EVENTARGUMENT", "")
            ' Close redirects to projectcontrol.aspx.
            Assert.Equal("/Project/projectcontrol.aspx", web.RedirectedTo.AbsolutePath)
        End Using
    End Sub

    ''' <summary>A grid cell holding a blank and a box, as the assignment grids have them.</summary>
    Private Class BoxTemplate
        Implements ITemplate
        ''' <summary>
        ''' The literal takes index 0, so the check box is Controls(1) of the cell.
        ''' </summary>
        Public Sub InstantiateIn(ByVal container As Control) Implements ITemplate.InstantiateIn
            container.Controls.Add(New LiteralControl(" "))
            container.Controls.Add(New CheckBox())
        End Sub
    End Class

    ''' <summary>
    ''' Columns: 0 item ID, 1 name, 2 the assigned box, 3 billable, 4 a second box. Rows given in
    ''' the assigned list get box 2 checked.
    ''' </summary>
    Private Shared Function AssignmentGrid(ByVal rows As DataTable, ByVal ParamArray assigned() As String) As DataGrid
        Dim grid As New DataGrid With {.AutoGenerateColumns = False}
        grid.Columns.Add(New BoundColumn With {.DataField = "ItemID"})
        grid.Columns.Add(New BoundColumn With {.DataField = "Item1"})
        grid.Columns.Add(New TemplateColumn With {.ItemTemplate = New BoxTemplate()})
        grid.Columns.Add(New BoundColumn With {.DataField = "Billable"})
        grid.Columns.Add(New TemplateColumn With {.ItemTemplate = New BoxTemplate()})
        grid.DataSource = rows
        grid.DataBind()
        For Each item As DataGridItem In grid.Items
            CType(item.Cells(2).Controls(1), CheckBox).Checked = assigned.Contains(item.Cells(0).Text)
            ' Only PCA2 gets the second box checked, and the test then expects Billable -1 for
            ' PCA2 in ProjectControl.
            CType(item.Cells(4).Controls(1), CheckBox).Checked = (item.Cells(0).Text = "PCA2")
        Next
        Return grid
    End Function

    <Fact>
    Public Sub ListTheControlledActivitiesAndExpensesWithTheirGroups()
        ' Control type 2 is used for activity PCA1 and type 3 for expense PCX.
        Db.Execute("INSERT INTO ProjectControl (ProjectID, ControlType, ControlID) VALUES ('PCP', 2, 'PCA1'), ('PCP', 3, 'PCX')")
        Db.Execute("INSERT INTO EmployeeControl (EmployeeID, ControlType, ControlID) VALUES (@p0, 2, 'PCA2')", User)
        Dim lo_Session = ServerContext.Begin()
        Dim lo_Tables As New WebSuite.AJAXEngine.GetDataTables(lo_Session("cnGlobal"), DORVEDOR_DataBaseType.SQL) With {.ProjectControl = True, .CurrentProjectID = "PCP"}
        ' With ProjectControl on for PCP, exactly one activity and one expense come back.
        Assert.Single(lo_Tables.GetDataTable(DORVEDOR_TableName.Activities, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl).Rows)
        Assert.Single(lo_Tables.GetDataTable(DORVEDOR_TableName.Expenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl).Rows)
        ' With employee control on, the controls of the employee viewed.
        lo_Tables.SkipEmployeeControl = False
        ' CurrentProjectID is given the employee ID here; the single activity expected matches the
        ' one EmployeeControl row inserted above.
        lo_Tables.CurrentProjectID = User
        Assert.Single(lo_Tables.GetDataTable(DORVEDOR_TableName.Activities, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl).Rows)
        Assert.Single(lo_Tables.GetDataTable(DORVEDOR_TableName.ControlActivity, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl).Rows)
    End Sub

    <Fact>
    Public Sub AssignActivitiesToAProjectAndProjectsToAnEmployee()
        ' Host, port, database and user are taken from the Postgres connection string and written
        ' in "Host,Port" form; no password is copied over.
        Dim pg As New NpgsqlConnectionStringBuilder(Environment.GetEnvironmentVariable("WEBSUITE_DB"))
        Dim bl As New BL_ProjectControl(DORVEDOR_DataBaseType.SQL) With {.ConnectionString = "Data Source=" & pg.Host & "," & pg.Port & ";Initial Catalog=" & pg.Database & ";User ID=" & pg.Username, _
            .ProjectID = "PCP", .EmployeeID = User, .ControlStatus = "Project", .GetAllRows = True}
        ' GetAllRows is set, so both seeded activities are listed, assigned or not.
        Dim activities As DataTable = bl.FillGrid(DORVEDOR_FillGridAS.Activity)
        Assert.True(activities.Select("ItemID = 'PCA1'").Length = 1 AndAlso activities.Select("ItemID = 'PCA2'").Length = 1)
        bl.SaveProjectControl(AssignmentGrid(activities, "PCA1", "PCA2"), DORVEDOR_ProjectControlType.Activity)
        Assert.Equal(-1S, Db.Execute("SELECT Billable FROM ProjectControl WHERE ProjectID = 'PCP' AND ControlType = 2 AND ControlID = 'PCA2'"))
        ' The grid is refilled and saved with only PCA2 assigned, so PCA1's control row is removed
        ' and string_agg yields just "PCA2".
        bl.SaveProjectControl(AssignmentGrid(bl.FillGrid(DORVEDOR_FillGridAS.Activity), "PCA2"), DORVEDOR_ProjectControlType.Activity)
        Assert.Equal("PCA2", Db.Execute("SELECT string_agg(ControlID, ',') FROM ProjectControl WHERE ProjectID = 'PCP' AND ControlType = 2"))
        bl.ShowOnlyAssigned = True
        ' With ShowOnlyAssigned on, exactly one row is marked IsAssigned = -1.
        Assert.Single(bl.FillGrid(DORVEDOR_FillGridAS.Activity).Select("IsAssigned = -1"))
        bl.ShowOnlyAssigned = False
        ' The project grid is saved with PCP checked, which stores an employee control of type 1
        ' for this user.
        bl.SaveEmployeeControl(AssignmentGrid(bl.FillGrid(DORVEDOR_FillGridAS.Project), "PCP"), DORVEDOR_EmployeeControlType.Project)
        Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = @p0 AND ControlType = 1 AND ControlID = 'PCP'", User))
    End Sub
End Class
