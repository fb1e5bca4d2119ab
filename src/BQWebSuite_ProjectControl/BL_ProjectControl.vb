' Builds the data for assignment grids and saves the assignments, linking employees, activities
' and expenses to a project and projects, activities and expenses to an employee. FillGrid picks
' one of four query builders. Each builder writes SQL for the configured database into the shared
' _SqlQuery field and reads the filter flags, ControlStatus and project or employee ID that must
' be set before the call. SaveProjectControl and SaveEmployeeControl read a posted DataGrid's
' checkboxes into a table of assigned IDs with billable flags and a list of unassigned IDs, then
' pass both to a type-specific save routine. Each save routine reads the stored control rows,
' deletes those whose ID was unchecked, and inserts a row for every checked ID through a new
' data-layer object.
Imports WebSuite.BQENUMS
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Namespace BQWebSuite_ProjectControl

    ''' <summary>
    ''' The fields used here but not declared in this class (_DatabaseType, _ProjectID, _EmployeeID,
    ''' _SqlQuery, _ShowOnlyAssigned, _ShowOnlyUnAssigned, ControlStatus, the paging values and the
    ''' connection settings) are read by every query builder and save routine, so a caller sets them
    ''' on this object before FillGrid or a Save method.
    ''' </summary>
    Public Class BL_ProjectControl
        Inherits Variables_ProjectControl

#Region "VARIABLES"

        Private strItemToAdd() As String
        ''' <summary>
        ''' Scratch list shared by the six save routines. Each routine resizes it to the unchecked
        ''' count, fills it with the IDs that also have a stored control row, and trims it to that
        ''' count before deleting.
        ''' </summary>
        Private strItemToRemove() As String

        ''' <summary>
        ''' False by default, so EmployeeQuery adds an Employee.IsSub=0 filter and hides those rows
        ''' until ShowVendors is set to True.
        ''' </summary>
        Private m_ShowVendors As Boolean = False
        ''' <summary>
        ''' Runs all four grid queries in FillGrid and reads the stored ProjectControl rows before
        ''' each project-side save.
        ''' </summary>
        Private _obj_DL_ProjCtrl As DL_ProjectControl
        ''' <summary>
        ''' Reads the stored EmployeeControl rows before each employee-side save. Like the
        ''' project-side object, it gets its connection as an argument through GetConnection on
        ''' every call.
        ''' </summary>
        Private _obj_DL_EmpCtrl As DL_ProjectControl

#End Region

#Region "INITIALIZE VARIABLES"

        ''' <summary>
        ''' The database type chosen here decides, in every query builder, between MS Access syntax
        ''' (IIf with True/False) and CASE-based syntax returning -1/0. It is also copied to the
        ''' data-layer object that each save routine creates.
        ''' </summary>
        Public Sub New(ByVal DataBaseType As DORVEDOR_DataBaseType)
            _DatabaseType = DataBaseType
            _obj_DL_ProjCtrl = New DL_ProjectControl
            _obj_DL_EmpCtrl = New DL_ProjectControl
        End Sub

#End Region

#Region "Fill the Datagrid"

        Public WriteOnly Property ShowVendors() As Boolean
            Set(ByVal Value As Boolean)
                ' Only EmployeeQuery reads this flag, so it changes the Employee grid alone.
                m_ShowVendors = Value
            End Set
        End Property

        'Fill the Employee DataGrid
        Public Function FillGrid(ByVal Fg As DORVEDOR_FillGridAS) As DataTable
            ' If Fg matches none of the four grid kinds, no branch assigns DT and the function
            ' returns Nothing.
            Dim DT As DataTable
            If Fg = DORVEDOR_FillGridAS.Employee Then
                ' Each branch builds its SQL first, then passes it with the current page, page
                ' size and all-rows flag unchanged to the data layer.
                DT = _obj_DL_ProjCtrl.GetDataTable(GetConnection, EmployeeQuery(), _CurrentPage, _PageSize, _GetAllRows)
            ElseIf Fg = DORVEDOR_FillGridAS.Project Then
                DT = _obj_DL_ProjCtrl.GetDataTable(GetConnection, ProjectQuery(), _CurrentPage, _PageSize, _GetAllRows)
            ElseIf Fg = DORVEDOR_FillGridAS.Activity Then
                ' In the activity queries the fifth column (index 4) is ControlBillable. The
                ' full-list query fills it from a subquery that yields NULL for an activity with
                ' no control row, and this loop replaces each such NULL with 0.
                DT = _obj_DL_ProjCtrl.GetDataTable(GetConnection, ActivityQuery(), _CurrentPage, _PageSize, _GetAllRows)
                ' An exception in the NULL pass is caught and dropped, and DT is returned as far
                ' as the loop got.
                Try
                    Dim IdRows As Int16
                    For IdRows = 0 To DT.Rows.Count - 1
                        If IsDBNull(DT.Rows(IdRows).Item(4)) Then
                            DT.Rows(IdRows).Item(4) = 0
                        End If
                    Next
                Catch ex As Exception

                End Try
            ElseIf Fg = DORVEDOR_FillGridAS.Expense Then
                ' Same NULL-to-0 pass as the activity branch, because the expense queries also put
                ' ControlBillable at index 4.
                DT = _obj_DL_ProjCtrl.GetDataTable(GetConnection, ExpenseQuery(), _CurrentPage, _PageSize, _GetAllRows)
                Try
                    Dim IdRows As Int16
                    For IdRows = 0 To DT.Rows.Count - 1
                        If IsDBNull(DT.Rows(IdRows).Item(4)) Then
                            DT.Rows(IdRows).Item(4) = 0
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
            Return DT
        End Function

        'Save the Project Control
        Public Function SaveProjectControl(ByRef Grid As DataGrid, ByVal ControlType As DORVEDOR_ProjectControlType) As Boolean
            ' Both arrays get the full grid row count because the checked/unchecked split is known
            ' only after the loop. In AssignedItem, column 0 holds the item ID and column 1 the
            ' billable flag.
            Dim AssignedItem(Grid.Items.Count - 1, 1) As String
            Dim UnAssignedItem(Grid.Items.Count - 1) As String
            Dim Item As DataGridItem
            Dim Chk As CheckBox
            Dim RowCt As Integer
            Dim UnRowCt As Integer
            For Each Item In Grid.Items
                ' The grid layout is fixed by these indexes: the assignment checkbox is the second
                ' control in cell 2, the item ID is cell 0's text, and the billable checkbox is
                ' the second control in cell 4.
                Chk = Item.Cells(2).Controls(1)
                If Chk.Checked = True Then
                    AssignedItem(RowCt, 0) = Item.Cells(0).Text
                    Chk = Item.Cells(4).Controls(1)
                    ' CInt of a Boolean gives -1 for True and 0 for False. For example, a checked
                    ' row with billable ticked is stored as (ID, "-1"), and with billable clear as
                    ' (ID, "0").
                    AssignedItem(RowCt, 1) = CInt(Chk.Checked)
                    ' AssignedItem fills from row 0 upward. With 5 grid rows and 3 checked, rows 0
                    ' to 2 are filled and rows 3 and 4 stay Nothing; the save routines skip those
                    ' through their IsNothing test.
                    RowCt += 1
                ElseIf Chk.Checked = False Then
                    UnAssignedItem(UnRowCt) = Item.Cells(0).Text
                    UnRowCt += 1
                End If
            Next
            ReDim Preserve AssignedItem(Grid.Items.Count - 1, 1)
            ' Trims the unassigned list to the rows found. With no unchecked rows UnRowCt is 0, so
            ' this makes an empty array of Length 0, which sizes strItemToRemove to nothing in the
            ' save routine.
            ReDim Preserve UnAssignedItem(UnRowCt - 1)
            ' Only these three control types are saved. Any other value saves nothing, and the
            ' method still returns True.
            If ControlType = DORVEDOR_ProjectControlType.Employee Then
                SaveEmployeeIntoProjectControl(AssignedItem, UnAssignedItem)
            ElseIf ControlType = DORVEDOR_ProjectControlType.Activity Then
                SaveActivitiesIntoProjectControl(AssignedItem, UnAssignedItem)
            ElseIf ControlType = DORVEDOR_ProjectControlType.Expense Then
                SaveExpensesIntoProjectControl(AssignedItem, UnAssignedItem)
            End If
            ' True is returned whenever the called save routine completes without throwing.
            Return True
        End Function

        'Save the Employee Control
        Public Function SaveEmployeeControl(ByRef Grid As DataGrid, ByVal ControlType As DORVEDOR_EmployeeControlType) As Boolean
            ' Reads the grid exactly as SaveProjectControl does, with the same cell indexes and
            ' the same "-1"/"0" billable strings; only the routines it calls differ.
            Dim AssignedItem(Grid.Items.Count - 1, 1) As String
            Dim UnAssignedItem(Grid.Items.Count - 1) As String
            Dim Item As DataGridItem
            Dim Chk As CheckBox
            Dim RowCt As Integer
            Dim UnRowCt As Integer
            For Each Item In Grid.Items
                Chk = Item.Cells(2).Controls(1)
                If Chk.Checked = True Then
                    AssignedItem(RowCt, 0) = Item.Cells(0).Text
                    Chk = Item.Cells(4).Controls(1)
                    AssignedItem(RowCt, 1) = CInt(Chk.Checked)
                    RowCt += 1
                ElseIf Chk.Checked = False Then
                    UnAssignedItem(UnRowCt) = Item.Cells(0).Text
                    UnRowCt += 1
                End If
            Next
            ReDim Preserve AssignedItem(Grid.Items.Count - 1, 1)
            ReDim Preserve UnAssignedItem(UnRowCt - 1)
            ' These routines write EmployeeControl rows for the current _EmployeeID rather than
            ' ProjectControl rows for _ProjectID.
            If ControlType = DORVEDOR_EmployeeControlType.Project Then
                SaveProjectIntoEmployeeControl(AssignedItem, UnAssignedItem)
            ElseIf ControlType = DORVEDOR_EmployeeControlType.Activity Then
                SaveActivitiesIntoEmployeeControl(AssignedItem, UnAssignedItem)
            ElseIf ControlType = DORVEDOR_EmployeeControlType.Expense Then
                SaveExpensesIntoEmployeeControl(AssignedItem, UnAssignedItem)
            End If
            Return True
        End Function

#End Region

#Region "SQL QUERIES"

        'Escape a text value for use inside a quoted SQL literal
        Private Function SqlText(ByVal Value As String) As String
            ' Returns Nothing unchanged instead of calling Replace on it.
            If Value Is Nothing Then Return Nothing
            ' Doubling each single quote keeps the value inside its quoted SQL literal; for
            ' example, a'b becomes a''b.
            Return Value.Replace("'", "''")
        End Function

        'Query for Employee
        Private Function EmployeeQuery() As String
            ' Access and other databases get separate SQL: Access uses IIf and literal True/False,
            ' the others use CASE returning -1 or 0. Each branch stops inside an open parenthesis
            ' that is closed after the vendor check below.
            If _DatabaseType = DORVEDOR_DataBaseType.MSAccess Then
                ' Assigned-only view: the WHERE on ProjectControl keeps only employees with a
                ' type-1 control row for this project, so IsAssigned is True on every returned
                ' row.
                If _ShowOnlyAssigned = True Then
                    ' IIf returns the Access Booleans True and False, which the grid reads as -1
                    ' and 0.
                    _SqlQuery = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, Employee.EmpFName + '  ' + Employee.EmpLName as Item1, IIf((ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=1 ),True,False) AS IsAssigned FROM ProjectControl RIGHT JOIN Employee ON ProjectControl.ControlID=Employee.EmployeeID WHERE " & " (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=1) AND (Employee.STATUS='Active' "
                ElseIf _ShowOnlyUnAssigned = True Then
                    ' Unassigned-only view: NOT IN drops every employee with a type-1 control row
                    ' for this project. The IIf has False in both branches, so IsAssigned is a
                    ' constant False column with the same name as in the other views.
                    _SqlQuery = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, Employee.EmpFName + '  ' + Employee.EmpLName as Item1, IIf( Employee.Status='Active',false,False) AS IsAssigned FROM  Employee where (Employee.EmployeeID  NOT IN (select  ProjectControl.ControlID from ProjectControl WHERE (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=1 )) AND Employee.STATUS='Active'"
                Else
                    ' Full list: the RIGHT JOIN can repeat an employee once per control row, and
                    ' DISTINCT collapses the repeats. The correlated subquery gives -1 when this
                    ' project has a control row for the employee and NULL otherwise.
                    _SqlQuery = "SELECT DISTINCT Employee.EmployeeID AS ITEMID,Employee.IsSub as Billable,'0'as ControlBillable, Employee.EmpFName+'  '+Employee.EmpLName AS Item1, (SELECT -1 From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND Employee.EmployeeID=ProjectControl.ControlID ) AS IsAssigned FROM ProjectControl RIGHT JOIN Employee ON ProjectControl.ControlID = Employee.EmployeeID WHERE (Employee.STATUS='Active' "
                End If
            Else
                If _ShowOnlyAssigned = True Then
                    ' Same three views for non-Access databases, with CASE yielding -1 or 0 in
                    ' place of IIf.
                    _SqlQuery = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, Employee.EmpFName + '  ' + Employee.EmpLName as Item1, (CASE WHEN (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=1 ) THEN -1 ELSE 0 END) AS IsAssigned FROM ProjectControl RIGHT JOIN Employee ON ProjectControl.ControlID=Employee.EmployeeID WHERE " & " (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=1) AND (Employee.STATUS='Active' "
                ElseIf _ShowOnlyUnAssigned = True Then
                    _SqlQuery = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, Employee.EmpFName + '  ' + Employee.EmpLName as Item1,( CASE WHEN (Employee.Status='Active')THEN 0 ELSE 0 END) AS IsAssigned FROM  Employee where (Employee.EmployeeID  NOT IN (select  ProjectControl.ControlID from ProjectControl WHERE (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=1 )) AND Employee.STATUS='Active'"
                Else
                    _SqlQuery = "SELECT DISTINCT Employee.EmployeeID AS ITEMID,Employee.IsSub as Billable,'0' as ControlBillable, Employee.EmpFName +'  '+ Employee.EmpLName AS Item1, (SELECT -1 From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND Employee.EmployeeID=ProjectControl.ControlID ) AS IsAssigned FROM ProjectControl RIGHT JOIN Employee ON ProjectControl.ControlID = Employee.EmployeeID WHERE (Employee.STATUS='Active' "
                End If
            End If
            ' Closes the open parenthesis left by every branch. With vendors hidden the tail reads
            ' Employee.STATUS='Active' And Employee.IsSub=0); with vendors shown it reads
            ' Employee.STATUS='Active' ).
            If m_ShowVendors = False Then
                _SqlQuery += "And Employee.IsSub=0)"
            Else
                _SqlQuery += " )"
            End If
            Return _SqlQuery
        End Function

        'Query for Activity
        Private Function ActivityQuery() As String
            ' ControlStatus picks the control table: "Project" uses ProjectControl keyed by
            ' _ProjectID, and "Employee" uses EmployeeControl keyed by _EmployeeID. Activities use
            ' ControlType 2, and only rows with IsInActive=0 are listed.
            If _DatabaseType = DORVEDOR_DataBaseType.MSAccess Then
                If ControlStatus = "Project" Then
                    If _ShowOnlyAssigned = True Then
                        ' Assigned-only: ControlBillable turns the stored Billable flag into -1 or
                        ' 0, and IsAssigned is True for every row the WHERE keeps.
                        _SqlQuery = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, IIf(ProjectControl.ProjectID='" & SqlText(_ProjectID) & "',True,False) AS IsAssigned, IIf(ProjectControl.Billable=True,-1,0) as ControlBillable FROM ProjectControl RIGHT JOIN Activity ON ProjectControl.ControlID=Activity.ActivityID WHERE " & " (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=2 AND ACTIVITY.IsInActive=0)"
                    ElseIf _ShowOnlyUnAssigned = True Then
                        ' Unassigned-only: there is no control row to read, so ControlBillable is
                        ' the literal '0' and IsAssigned a constant False.
                        _SqlQuery = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, IIf( ACTIVITY.IsInActive=0,false,False) AS IsAssigned,'0'as ControlBillable FROM  Activity where Activity.ActivityID  NOT IN (select  ProjectControl.ControlID from ProjectControl WHERE  ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=2 ) and ACTIVITY.IsInActive=0"
                    Else
                        ' Full list: both subqueries match on the activity ID and return NULL for
                        ' an activity without a control row for this project. FillGrid later
                        ' replaces the NULL ControlBillable with 0.
                        _SqlQuery = "SELECT DISTINCT Activity.ActivityID AS ItemID, Activity.ActivityBillable AS Billable, Activity.ActivityDescription AS Item1,(SELECT -1 From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=2 AND Activity.ActivityID=ProjectControl.ControlID ) AS IsAssigned,(SELECT Billable From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=2 AND Activity.ActivityID=ProjectControl.ControlID ) AS ControlBillable FROM ProjectControl RIGHT JOIN Activity ON ProjectControl.ControlID = Activity.ActivityID WHERE (((Activity.IsInActive)=0));"
                    End If
                ElseIf ControlStatus = "Employee" Then
                    If _ShowOnlyAssigned = True Then
                        ' Employee-side versions of the same three views, keyed on
                        ' EmployeeControl.EmployeeID instead of ProjectControl.ProjectID.
                        _SqlQuery = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, IIf(EmployeeCOntrol.EmployeeID='" & SqlText(_EmployeeID) & "',True,False) AS IsAssigned, IIf(EmployeeCOntrol.Billable=True,-1,0) as ControlBillable  FROM EmployeeControl  RIGHT JOIN Activity ON EmployeeControl.ControlID=Activity.ActivityID WHERE " & " (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=2 AND ACTIVITY.IsInActive=0)"
                    ElseIf _ShowOnlyUnAssigned = True Then
                        _SqlQuery = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, IIf( ACTIVITY.IsInActive=0,false,False) AS IsAssigned,'0'as ControlBillable FROM  Activity where Activity.ActivityID  NOT IN (select  EmployeeControl.ControlID from EmployeeControl WHERE  EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=2 ) and ACTIVITY.IsInActive=0"
                    Else
                        _SqlQuery = "SELECT DISTINCT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, (SELECT -1 From EmployeeCOntrol WHERE EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=2 AND Activity.ActivityID=EmployeeControl.ControlID ) AS IsAssigned ,(SELECT Billable From EmployeeCOntrol WHERE EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=2 AND Activity.ActivityID=EmployeeControl.ControlID ) AS ControlBillable From EmployeeCOntrol RIGHT JOIN Activity ON EmployeeControl.ControlID = Activity.ActivityID WHERE ACTIVITY.IsInActive=0"
                    End If
                End If
            Else
                ' Non-Access variants compare Billable with the string '-1' instead of True and
                ' use CASE for the IsAssigned and ControlBillable columns.
                If ControlStatus = "Project" Then
                    If _ShowOnlyAssigned = True Then
                        _SqlQuery = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, (CASE WHEN ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' THEN -1 ELSE 0 END) AS IsAssigned,(CASE WHEN ProjectControl.Billable='-1' THEN -1 ELSE 0 END) AS ControlBillable FROM ProjectControl RIGHT JOIN Activity ON ProjectControl.ControlID=Activity.ActivityID WHERE " & " (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=2 AND ACTIVITY.IsInActive=0)"
                    ElseIf _ShowOnlyUnAssigned = True Then
                        _SqlQuery = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, (CASE WHEN ACTIVITY.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0' as ControlBillable FROM  Activity where Activity.ActivityID  NOT IN (select  ProjectControl.ControlID from ProjectControl WHERE ( ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=2 )) and ACTIVITY.IsInActive=0"
                    Else
                        _SqlQuery = "SELECT DISTINCT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, (SELECT -1 From ProjectControl WHERE ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=2 AND Activity.ActivityID=ProjectControl.ControlID ) AS IsAssigned,(SELECT Billable From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=2 AND Activity.ActivityID=ProjectControl.ControlID ) AS ControlBillable FROM ProjectControl RIGHT JOIN Activity ON ProjectControl.ControlID = Activity.ActivityID WHERE (((Activity.IsInActive)=0))"
                    End If
                ElseIf ControlStatus = "Employee" Then
                    If _ShowOnlyAssigned = True Then
                        _SqlQuery = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, (CASE WHEN EmployeeCOntrol.EmployeeID='" & SqlText(_EmployeeID) & "'THEN -1 ELSE 0 END) AS IsAssigned,(CASE WHEN EmployeeCOntrol.Billable='-1' THEN -1 ELSE 0 END) as ControlBillable FROM EmployeeControl RIGHT JOIN Activity ON EmployeeControl.ControlID=Activity.ActivityID WHERE " & " (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=2 AND ACTIVITY.IsInActive=0)"
                    ElseIf _ShowOnlyUnAssigned = True Then
                        _SqlQuery = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, (CASE WHEN ACTIVITY.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0'as ControlBillable  FROM  Activity where Activity.ActivityID  NOT IN (select  EmployeeControl.ControlID from EmployeeControl WHERE  EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=2 ) and ACTIVITY.IsInActive=0"
                    Else
                        _SqlQuery = "SELECT DISTINCT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, Activity.ActivityDescription as Item1, (SELECT -1 From EmployeeCOntrol WHERE EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=2 AND Activity.ActivityID=EmployeeControl.ControlID ) AS IsAssigned ,(SELECT Billable From EmployeeCOntrol WHERE EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=2 AND Activity.ActivityID=EmployeeControl.ControlID ) AS ControlBillable FROM EmployeeControl RIGHT JOIN Activity ON EmployeeControl.ControlID = Activity.ActivityID WHERE ACTIVITY.IsInActive=0"
                    End If
                End If
            End If
            ' If ControlStatus is neither "Project" nor "Employee", no branch assigns _SqlQuery
            ' and the text left from the previous build is returned.
            Return _SqlQuery
        End Function

        'Query for Expense
        Private Function ExpenseQuery() As String
            ' Same structure as ActivityQuery for the Expense table, keyed on ExpID with
            ' ControlType 3. The column order ItemID, Billable, Item1, IsAssigned, ControlBillable
            ' lets FillGrid find ControlBillable at index 4.
            If _DatabaseType = DORVEDOR_DataBaseType.MSAccess Then
                If ControlStatus = "Project" Then
                    If _ShowOnlyAssigned = True Then
                        _SqlQuery = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, IIf(ProjectControl.ProjectID='" & SqlText(_ProjectID) & "',True,False)  AS IsAssigned,IIf(ProjectControl.Billable=True,-1,0) as ControlBillable   FROM ProjectControl RIGHT JOIN Expense ON ProjectControl.ControlID=Expense.ExpID WHERE " & " (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=3 AND Expense.IsInActive=0 )"
                    ElseIf _ShowOnlyUnAssigned = True Then
                        _SqlQuery = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, IIf( Expense.IsInActive=0,false,False) AS IsAssigned,'0' as ControlBillable   FROM  Expense where Expense.ExpID  NOT IN (select  ProjectControl.ControlID from ProjectControl WHERE  ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=3 ) and Expense.IsInActive=0"
                    Else
                        ' Full list: each subquery returns NULL for an expense without a type-3
                        ' control row for this project, and FillGrid turns the ControlBillable
                        ' NULLs into 0.
                        _SqlQuery = "SELECT DISTINCT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, (SELECT -1 From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=3 AND Expense.ExpID=ProjectControl.ControlID ) AS IsAssigned,(SELECT Billable From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=3  AND Expense.ExpID=ProjectControl.ControlID ) AS ControlBillable  FROM ProjectControl RIGHT JOIN Expense ON ProjectControl.ControlID = Expense.ExpID WHERE Expense.IsInActive=0"
                    End If
                ElseIf ControlStatus = "Employee" Then
                    If _ShowOnlyAssigned = True Then
                        ' Employee-side expense views use EmployeeControl with ControlType 3 and
                        ' the same column layout as the project-side ones.
                        _SqlQuery = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, IIf(EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "',True,False)  AS IsAssigned,IIf(EmployeeControl.Billable=True,-1,0) as ControlBillable FROM EmployeeControl RIGHT JOIN Expense ON EmployeeControl.ControlID=Expense.ExpID WHERE " & " (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=3 AND Expense.IsInActive=0 )"
                    ElseIf _ShowOnlyUnAssigned = True Then
                        _SqlQuery = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, IIf( Expense.IsInActive=0,false,False) AS IsAssigned, '0' as ControlBillable FROM  Expense where Expense.ExpID  NOT IN (select  EmployeeControl.ControlID from EmployeeControl WHERE  EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=3 ) and Expense.IsInActive=0"
                    Else
                        _SqlQuery = "SELECT DISTINCT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, (SELECT -1 From EmployeeControl WHERE EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=3 AND Expense.ExpID=EmployeeControl.ControlID ) AS IsAssigned,(SELECT Billable From EmployeeControl WHERE EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=3 AND Expense.ExpID=EmployeeControl.ControlID ) AS ControlBillable FROM EmployeeControl RIGHT JOIN Expense ON EmployeeControl.ControlID = Expense.ExpID WHERE Expense.IsInActive=0"
                    End If
                End If
            Else
                If ControlStatus = "Project" Then
                    If _ShowOnlyAssigned = True Then
                        ' Non-Access project-side expense views build IsAssigned and
                        ' ControlBillable with CASE, and a Billable value of '-1' becomes -1.
                        _SqlQuery = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, (CASE WHEN ProjectControl.ProjectID='" & SqlText(_ProjectID) & "' THEN -1 ELSE 0 END)  AS IsAssigned,(CASE WHEN ProjectControl.Billable='-1' THEN -1 ELSE 0 END)  AS ControlBillable FROM ProjectControl RIGHT JOIN Expense ON ProjectControl.ControlID=Expense.ExpID WHERE " & " (ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=3 AND Expense.IsInActive=0)"
                    ElseIf _ShowOnlyUnAssigned = True Then
                        _SqlQuery = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, (CASE WHEN Expense.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0' as ControlBillable FROM  Expense where Expense.ExpID  NOT IN (select  ProjectControl.ControlID from ProjectControl WHERE  ProjectControl.ProjectID='" & SqlText(_ProjectID) & "'  AND ProjectControl.ControlType=3 ) and Expense.IsInActive=0"
                    Else
                        _SqlQuery = "SELECT DISTINCT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, (SELECT -1 From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=3 AND Expense.ExpID=ProjectControl.ControlID ) AS IsAssigned,(SELECT Billable From ProjectCOntrol WHERE ProjectID='" & SqlText(_ProjectID) & "' AND ProjectControl.ControlType=3  AND Expense.ExpID=ProjectControl.ControlID ) AS ControlBillable  FROM ProjectControl RIGHT JOIN Expense ON ProjectControl.ControlID = Expense.ExpID WHERE Expense.IsInActive=0"
                    End If
                ElseIf ControlStatus = "Employee" Then
                    If _ShowOnlyAssigned = True Then
                        ' Non-Access employee-side expense views follow the same CASE pattern
                        ' against EmployeeControl.
                        _SqlQuery = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, (CASE WHEN EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "' THEN -1 ELSE 0 END)  AS IsAssigned,(CASE WHEN EmployeeControl.Billable='-1' THEN - 1 ELSE 0 END)  AS ControlBillable FROM EmployeeControl RIGHT JOIN Expense ON EmployeeControl.ControlID=Expense.ExpID WHERE " & " (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=3 AND Expense.IsInActive=0 )"
                    ElseIf _ShowOnlyUnAssigned = True Then
                        _SqlQuery = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, (CASE WHEN Expense.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0' as ControlBillable FROM  Expense where Expense.ExpID  NOT IN (select  EmployeeControl.ControlID from EmployeeControl WHERE  EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=3 ) and Expense.IsInActive=0"
                    Else
                        _SqlQuery = "SELECT DISTINCT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, Expense.ExpDescription as Item1, (SELECT -1 From EmployeeControl WHERE EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=3 AND Expense.ExpID=EmployeeControl.ControlID ) AS IsAssigned,(SELECT Billable From EmployeeControl WHERE EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=3 AND Expense.ExpID=EmployeeControl.ControlID ) AS ControlBillable FROM EmployeeControl RIGHT JOIN Expense ON EmployeeControl.ControlID = Expense.ExpID WHERE Expense.IsInActive=0"
                    End If
                End If
            End If
            ' As in ActivityQuery, if ControlStatus matches neither value, the previous _SqlQuery
            ' text is returned.
            Return _SqlQuery
        End Function

#End Region

#Region "Save Employee Into Project"

        'Method to save employee into project control
        Private Sub SaveEmployeeIntoProjectControl(ByVal AssignedEmp(,) As String, ByVal UnAssignedEmp() As String)
            ' Rewrites the type-1 ProjectControl rows of _ProjectID: stored rows for unchecked
            ' employees are deleted, then every checked employee is passed to InsertPCItem.
            Dim DT As New DataTable
            Dim DR As DataRow
            Dim i, RowCount As Integer
            ' Sized to the unchecked count as room for the matches, then trimmed once the match
            ' count is known.
            ReDim strItemToRemove(UnAssignedEmp.Length - 1)
            ' Reads the employee control rows already stored for this project with the current
            ' paging settings. Only IDs found here are deleted, so unchecking an employee with no
            ' stored row sends no delete.
            DT = _obj_DL_ProjCtrl.GetDataTable(GetConnection, "SELECT * FROM ProjectControl WHERE (ControlType=1 AND ProjectID='" & SqlText(_ProjectID) & "')", CurrentPage, PageSize, GetAllRows)
            For Each DR In DT.Rows
                For i = 0 To UnAssignedEmp.Length - 1
                    ' Exit For stops at the first matching unchecked ID, so each stored row adds
                    ' at most one entry.
                    If UnAssignedEmp(i) = DR.Item("ControlID") Then
                        strItemToRemove(RowCount) = UnAssignedEmp(i)
                        RowCount += 1
                        Exit For
                    End If
                Next
            Next
            ' With no matches RowCount is 0 and the array becomes empty, which selects the branch
            ' that deletes nothing.
            ReDim Preserve strItemToRemove(RowCount - 1)
            'CHECK FOR EVERY USER INTO DB
            Dim _obj_DL As New DL_ProjectControl
            ' A new data-layer object holds the database type, connection string, project ID and
            ' control type used by DeletePCItem and InsertPCItem. ControlID is reassigned before
            ' each call.
            _obj_DL.DatabaseType = _DatabaseType
            _obj_DL.ConnectionString = _ConnectionString
            _obj_DL.GetConnection()
            _obj_DL.ProjectID = _ProjectID
            _obj_DL.ControlType = DORVEDOR_ProjectControlType.Employee
            ' A single match is deleted directly and several in the loop; both paths call
            ' DeletePCItem once per matched ID.
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                _obj_DL.ControlID = strItemToRemove(0)
                _obj_DL.DeletePCItem()
            ElseIf strItemToRemove.Length = 0 Then
                'DO NOTHING
            Else
                For i = 0 To strItemToRemove.Length - 1
                    _SqlQuery = _SqlQuery & "'" & strItemToRemove(i) & "',"
                    _obj_DL.ControlID = strItemToRemove(i)
                    _obj_DL.DeletePCItem()
                Next
            End If
            ' Length of the two-column array counts both columns, so halving it gives the grid row
            ' count. For 5 grid rows Length is 10 and i runs 0 to 4.
            For i = 0 To AssignedEmp.Length / 2 - 1
                _obj_DL.ControlID = AssignedEmp(i, 0)
                ' Trailing slots never filled by a checked row are Nothing and are skipped. Each
                ' checked ID is passed to InsertPCItem whether or not it was already stored, and
                ' no Billable value is set for employees.
                If IsNothing(_obj_DL.ControlID) = False Then
                    _obj_DL.InsertPCItem()
                End If
            Next

            If Not _obj_DL Is Nothing Then
                _obj_DL = Nothing
            End If

        End Sub

#End Region

#Region "Save Project Into Employee"

        'Method to save projects into employee control
        Private Sub SaveProjectIntoEmployeeControl(ByVal AssignedEmp(,) As String, ByVal UnAssignedEmp() As String)
            ' Employee-side counterpart: rewrites the type-1 EmployeeControl rows of _EmployeeID
            ' with project IDs, reading the stored rows through _obj_DL_EmpCtrl.
            Dim DT As New DataTable
            Dim DR As DataRow
            Dim i, RowCount As Integer
            ReDim strItemToRemove(UnAssignedEmp.Length - 1)
            ' Stored project links of this employee; an unchecked project absent from this set is
            ' never sent to DeleteECItem.
            DT = _obj_DL_EmpCtrl.GetDataTable(GetConnection, "SELECT * FROM EmployeeControl WHERE (ControlType=1 AND EmployeeID='" & SqlText(_EmployeeID) & "')", CurrentPage, PageSize, GetAllRows)
            For Each DR In DT.Rows
                For i = 0 To UnAssignedEmp.Length - 1
                    ' Matches each stored ControlID against the unchecked project IDs and keeps
                    ' only the first hit per stored row.
                    If UnAssignedEmp(i) = DR.Item("ControlID") Then
                        strItemToRemove(RowCount) = UnAssignedEmp(i)
                        RowCount += 1
                        Exit For
                    End If
                Next
            Next
            ReDim Preserve strItemToRemove(RowCount - 1)
            'CHECK FOR EVERY USER INTO DB
            Dim _obj_DL As New DL_ProjectControl
            _obj_DL.DatabaseType = _DatabaseType
            _obj_DL.ConnectionString = _ConnectionString
            _obj_DL.GetConnection()
            ' EmployeeID and EControlType take the place of ProjectID and ControlType, and are set
            ' before DeleteECItem and InsertECItem run.
            _obj_DL.EmployeeID = _EmployeeID
            _obj_DL.EControlType = DORVEDOR_EmployeeControlType.Project
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                _obj_DL.ControlID = strItemToRemove(0)
                _obj_DL.DeleteECItem()
            ElseIf strItemToRemove.Length = 0 Then
                'DO NOTHING
            Else
                For i = 0 To strItemToRemove.Length - 1
                    _SqlQuery = _SqlQuery & "'" & strItemToRemove(i) & "',"
                    _obj_DL.ControlID = strItemToRemove(i)
                    _obj_DL.DeleteECItem()
                Next
            End If
            ' Same halving of Length as in the project-side save. Every checked project ID goes to
            ' InsertECItem, and no Billable value is set.
            For i = 0 To AssignedEmp.Length / 2 - 1
                _obj_DL.ControlID = AssignedEmp(i, 0)
                If IsNothing(_obj_DL.ControlID) = False Then
                    _obj_DL.InsertECItem()
                End If
            Next

            If Not _obj_DL Is Nothing Then
                _obj_DL = Nothing
            End If

        End Sub

#End Region

#Region "Save Activities into Control Table"

        ''' <summary>
        ''' Rewrites the type-2 ProjectControl rows of _ProjectID for activities and stores each
        ''' checked activity's billable flag with its insert.
        ''' </summary>
        Private Sub SaveActivitiesIntoProjectControl(ByVal AssignedActivities(,) As String, ByVal UnAssignedActivities() As String)
            Dim DT As New DataTable
            Dim DR As DataRow
            Dim i, RowCount As Integer
            ReDim strItemToRemove(UnAssignedActivities.Length - 1)
            ' Reads the activity control rows already stored for this project; only IDs both
            ' stored here and unchecked in the grid are queued for deletion.
            DT = _obj_DL_ProjCtrl.GetDataTable(GetConnection, "SELECT * FROM ProjectControl WHERE (ControlType=2 AND ProjectID='" & SqlText(_ProjectID) & "')", CurrentPage, PageSize, GetAllRows)
            ' Any exception while matching, deleting or inserting ends this save and is passed
            ' on to the caller.
            Try
                For Each DR In DT.Rows
                    For i = 0 To UnAssignedActivities.Length - 1
                        If UnAssignedActivities(i) = DR.Item("ControlID") Then
                            strItemToRemove(RowCount) = UnAssignedActivities(i)
                            RowCount += 1
                            Exit For
                        End If
                    Next
                Next
                ReDim Preserve strItemToRemove(RowCount - 1)
                'CHECK FOR EVERY USER INTO DB
                Dim _obj_DL As New DL_ProjectControl
                ' As in every save routine, ConnectionString and DatabaseType are both assigned
                ' before GetConnection is called.
                _obj_DL.ConnectionString = _ConnectionString
                _obj_DL.DatabaseType = _DatabaseType
                _obj_DL.GetConnection()
                _obj_DL.ProjectID = _ProjectID
                _obj_DL.ControlType = DORVEDOR_ProjectControlType.Activity
                ' One match or several, each queued ID gets its own DeletePCItem call with
                ' ControlType set to Activity.
                If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                    _obj_DL.ControlID = strItemToRemove(0)
                    _obj_DL.DeletePCItem()
                ElseIf strItemToRemove.Length = 0 Then
                    'DO NOTHING
                Else
                    For i = 0 To strItemToRemove.Length - 1
                        _SqlQuery = _SqlQuery & "'" & strItemToRemove(i) & "',"
                        _obj_DL.ControlID = strItemToRemove(i)
                        _obj_DL.DeletePCItem()
                    Next
                End If
                '// insert new control item
                For i = 0 To AssignedActivities.Length / 2 - 1
                    _obj_DL.ControlID = AssignedActivities(i, 0)
                    ' Billable receives the "-1" or "0" string recorded from the grid's billable
                    ' checkbox, so each inserted row keeps the flag shown on the page.
                    _obj_DL.Billable = AssignedActivities(i, 1)
                    If IsNothing(_obj_DL.ControlID) = False Then
                        _obj_DL.InsertPCItem()
                    End If
                Next
                If Not _obj_DL Is Nothing Then
                    _obj_DL = Nothing
                End If
            Catch ex As Exception
                Throw

            End Try
        End Sub

        ''' <summary>
        ''' Same match, delete and insert pass for the type-2 EmployeeControl rows of _EmployeeID,
        ''' with the billable flag stored on each insert. There is no Try block here, and exceptions
        ''' reach the caller as they do in the project-side version.
        ''' </summary>
        Private Sub SaveActivitiesIntoEmployeeControl(ByVal AssignedActivities(,) As String, ByVal UnAssignedActivities() As String)
            Dim DT As New DataTable
            Dim DR As DataRow
            Dim i, RowCount As Integer
            ReDim strItemToRemove(UnAssignedActivities.Length - 1)
            ' Stored activity links of this employee, read through _obj_DL_EmpCtrl; the unchecked
            ' IDs are matched against this set.
            DT = _obj_DL_EmpCtrl.GetDataTable(GetConnection, "SELECT * FROM EmployeeControl WHERE (ControlType=2 AND EmployeeID='" & SqlText(_EmployeeID) & "')", CurrentPage, PageSize, GetAllRows)
            For Each DR In DT.Rows
                For i = 0 To UnAssignedActivities.Length - 1
                    If UnAssignedActivities(i) = DR.Item("ControlID") Then
                        strItemToRemove(RowCount) = UnAssignedActivities(i)
                        RowCount += 1
                        Exit For
                    End If
                Next
            Next
            ReDim Preserve strItemToRemove(RowCount - 1)
            'CHECK FOR EVERY USER INTO DB
            Dim _obj_DL As New DL_ProjectControl
            _obj_DL.ConnectionString = _ConnectionString
            _obj_DL.DatabaseType = _DatabaseType
            _obj_DL.GetConnection()
            _obj_DL.EmployeeID = _EmployeeID
            ' EControlType Activity and the employee ID are set before any DeleteECItem or
            ' InsertECItem call.
            _obj_DL.EControlType = DORVEDOR_EmployeeControlType.Activity
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                _obj_DL.ControlID = strItemToRemove(0)
                _obj_DL.DeleteECItem()
            ElseIf strItemToRemove.Length = 0 Then
                'DO NOTHING
            Else
                For i = 0 To strItemToRemove.Length - 1
                    _SqlQuery = _SqlQuery & "'" & strItemToRemove(i) & "',"
                    _obj_DL.ControlID = strItemToRemove(i)
                    _obj_DL.DeleteECItem()
                Next
            End If
            '// insert new control item
            For i = 0 To AssignedActivities.Length / 2 - 1
                _obj_DL.ControlID = AssignedActivities(i, 0)
                ' The "-1"/"0" billable string from the grid goes with each inserted activity;
                ' empty trailing slots are skipped by the IsNothing test.
                _obj_DL.Billable = AssignedActivities(i, 1)
                If IsNothing(_obj_DL.ControlID) = False Then
                    _obj_DL.InsertECItem()
                End If
            Next
            If Not _obj_DL Is Nothing Then
                _obj_DL = Nothing
            End If

        End Sub

#End Region

#Region "Save Expense Into Control Tables"

        ''' <summary>
        ''' Handles the type-3 ProjectControl rows of _ProjectID for expenses, with the same match,
        ''' delete and insert steps as the activity save, including the billable flag.
        ''' </summary>
        Private Sub SaveExpensesIntoProjectControl(ByVal AssignedExp(,) As String, ByVal UnAssignedExp() As String)
            Dim DT As New DataTable
            Dim DR As DataRow
            Dim i, RowCount As Integer
            ReDim strItemToRemove(UnAssignedExp.Length - 1)
            ' Stored expense links of this project; only unchecked IDs that appear here are
            ' deleted.
            DT = _obj_DL_ProjCtrl.GetDataTable(GetConnection, "SELECT * FROM ProjectControl WHERE (ControlType=3 AND ProjectID='" & SqlText(_ProjectID) & "')", CurrentPage, PageSize, GetAllRows)
            For Each DR In DT.Rows
                For i = 0 To UnAssignedExp.Length - 1
                    If UnAssignedExp(i) = DR.Item("ControlID") Then
                        strItemToRemove(RowCount) = UnAssignedExp(i)
                        RowCount += 1
                        Exit For
                    End If
                Next
            Next
            ReDim Preserve strItemToRemove(RowCount - 1)
            'CHECK FOR EVERY USER INTO DB
            Dim _obj_DL As New DL_ProjectControl
            _obj_DL.ConnectionString = _ConnectionString
            _obj_DL.DatabaseType = _DatabaseType
            _obj_DL.GetConnection()
            _obj_DL.ProjectID = _ProjectID
            ' ControlType Expense and the project ID are set before any delete or insert call.
            _obj_DL.ControlType = DORVEDOR_ProjectControlType.Expense
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                _obj_DL.ControlID = strItemToRemove(0)
                _obj_DL.DeletePCItem()
            ElseIf strItemToRemove.Length = 0 Then
                'DO NOTHING
            Else
                For i = 0 To strItemToRemove.Length - 1
                    _obj_DL.ControlID = strItemToRemove(i)
                    _obj_DL.DeletePCItem()
                Next
            End If
            '// insert new control item
            For i = 0 To AssignedExp.Length / 2 - 1
                _obj_DL.ControlID = AssignedExp(i, 0)
                ' Each inserted expense row takes the "-1"/"0" billable string captured from the
                ' grid.
                _obj_DL.Billable = AssignedExp(i, 1)
                If IsNothing(_obj_DL.ControlID) = False Then
                    _obj_DL.InsertPCItem()
                End If
            Next
            If Not _obj_DL Is Nothing Then
                _obj_DL = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Employee-side expense save: rewrites the type-3 EmployeeControl rows of _EmployeeID with
        ''' the same match, delete and insert steps.
        ''' </summary>
        Private Sub SaveExpensesIntoEmployeeControl(ByVal AssignedExp(,) As String, ByVal UnAssignedExp() As String)
            Dim DT As New DataTable
            Dim DR As DataRow
            Dim i, RowCount As Integer
            ReDim strItemToRemove(UnAssignedExp.Length - 1)
            ' Stored expense links of this employee, read through _obj_DL_EmpCtrl before any
            ' change is made.
            DT = _obj_DL_EmpCtrl.GetDataTable(GetConnection, "SELECT * FROM EmployeeControl WHERE (ControlType=3 AND EmployeeID='" & SqlText(_EmployeeID) & "')", CurrentPage, PageSize, GetAllRows)
            For Each DR In DT.Rows
                For i = 0 To UnAssignedExp.Length - 1
                    If UnAssignedExp(i) = DR.Item("ControlID") Then
                        strItemToRemove(RowCount) = UnAssignedExp(i)
                        RowCount += 1
                        Exit For
                    End If
                Next
            Next
            ReDim Preserve strItemToRemove(RowCount - 1)
            'CHECK FOR EVERY USER INTO DB
            Dim _obj_DL As New DL_ProjectControl
            _obj_DL.ConnectionString = _ConnectionString
            _obj_DL.DatabaseType = _DatabaseType
            _obj_DL.GetConnection()
            _obj_DL.EmployeeID = _EmployeeID
            ' EControlType Expense and the employee ID are set before DeleteECItem and
            ' InsertECItem run.
            _obj_DL.EControlType = DORVEDOR_EmployeeControlType.Expense
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                _obj_DL.ControlID = strItemToRemove(0)
                _obj_DL.DeleteECItem()
            ElseIf strItemToRemove.Length = 0 Then
                'DO NOTHING
            Else
                For i = 0 To strItemToRemove.Length - 1
                    _obj_DL.ControlID = strItemToRemove(i)
                    _obj_DL.DeleteECItem()
                Next
            End If
            '// insert new control item
            For i = 0 To AssignedExp.Length / 2 - 1
                _obj_DL.ControlID = AssignedExp(i, 0)
                ' Each checked expense is inserted with its billable string, and empty trailing
                ' slots are skipped.
                _obj_DL.Billable = AssignedExp(i, 1)
                If IsNothing(_obj_DL.ControlID) = False Then
                    _obj_DL.InsertECItem()
                End If
            Next
            If Not _obj_DL Is Nothing Then
                _obj_DL = Nothing
            End If

        End Sub

#End Region

#Region "Project Control Queries"

        'Query Project
        Private Function ProjectQuery() As String
            ' Lists active projects for the employee grid from the type-1 EmployeeControl rows of
            ' _EmployeeID. Billable and ControlBillable are fixed '0' text columns, giving the
            ' same column names as the other grids.
            If _DatabaseType = DORVEDOR_DataBaseType.MSAccess Then
                If _ShowOnlyAssigned = True Then
                    ' Assigned-only: the WHERE keeps projects linked to this employee, so
                    ' IsAssigned is True on each returned row.
                    _SqlQuery = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1,IIf((EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=1 ),True,False) AS IsAssigned FROM  EmployeeControl RIGHT JOIN Project ON EmployeeControl.ControlID = Project.ProjectID WHERE  (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=1) AND (Project.ProjectStatus='Active' "
                ElseIf _ShowOnlyUnAssigned = True Then
                    ' Unassigned-only: NOT IN drops projects linked to this employee, and IIf with
                    ' False in both branches makes IsAssigned constant.
                    _SqlQuery = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1,IIf(Project.ProjectStatus='Active',false,False)AS IsAssigned FROM Project where(Project.ProjectID NOT IN (select  EmployeeControl.ControlID from EmployeeControl WHERE (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'AND EmployeeControl.ControlType=1 )) AND Project.ProjectStatus='Active'"
                Else
                    ' Full list: the correlated subquery gives -1 for a project linked to this
                    ' employee and NULL otherwise, and DISTINCT collapses repeats from the RIGHT
                    ' JOIN.
                    _SqlQuery = "SELECT DISTINCT Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName AS Item1, (SELECT -1 From EmployeeControl WHERE EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=1 AND Project.ProjectID=EmployeeControl.ControlID ) AS IsAssigned FROM EmployeeControl RIGHT JOIN Project ON EmployeeControl.ControlID = Project.ProjectID WHERE (Project.ProjectStatus='Active'"
                End If
            Else
                ' Non-Access variants produce the same three views with CASE returning -1 or 0.
                If _ShowOnlyAssigned = True Then
                    _SqlQuery = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1,(CASE WHEN (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=1 ) THEN - 1 ELSE 0 END) AS IsAssigned FROM  EmployeeControl RIGHT JOIN Project ON EmployeeControl.ControlID = Project.ProjectID WHERE  (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'  AND EmployeeControl.ControlType=1) AND (Project.ProjectStatus='Active' "
                ElseIf _ShowOnlyUnAssigned = True Then
                    _SqlQuery = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1,(CASE WHEN (Project.ProjectStatus='Active')THEN 0 ELSE 0 END) AS IsAssigned FROM Project where(Project.ProjectID NOT IN (select  EmployeeControl.ControlID from EmployeeControl WHERE (EmployeeControl.EmployeeID='" & SqlText(_EmployeeID) & "'AND EmployeeControl.ControlType=1 )) AND Project.ProjectStatus='Active'"
                Else
                    _SqlQuery = "SELECT DISTINCT Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName AS Item1, (SELECT -1 From EmployeeControl WHERE EmployeeID='" & SqlText(_EmployeeID) & "' AND EmployeeControl.ControlType=1 AND Project.ProjectID=EmployeeControl.ControlID ) AS IsAssigned FROM EmployeeControl RIGHT JOIN Project ON EmployeeControl.ControlID = Project.ProjectID WHERE (Project.ProjectStatus='Active'"
                End If
            End If
            ' Every branch leaves one parenthesis open; this closes it and sorts by project ID, so
            ' the full-list tail reads Project.ProjectStatus='Active') ORDER BY Project.ProjectID
            ' ASC.
            _SqlQuery += ") ORDER BY Project.ProjectID ASC "
            Return _SqlQuery
        End Function

#End Region

    End Class

End Namespace
