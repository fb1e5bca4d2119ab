#Region "Imports"
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports System.Web
#End Region

Partial Public Class frmList
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Builds the query behind one pick list, runs it against CN and returns the resulting
    ''' DataTable; pTableName chooses the list. Before the Select, it reads the project's BudgetID
    ''' and three budget-only flags, which several branches use to narrow employees, activities or
    ''' expenses to the budget's lines. Cases from "Employee" through "Billing Schedule Project" run
    ''' their own query and return. The later cases only set strSQL and fall through to the shared
    ''' tail. Both routes put the SQL text in Session("lstsSQL") and the table in
    ''' Session("ListTble").
    ''' </summary>
    Function ff_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, ByVal pUserID As String, _
                                ByVal MaxRecords As Integer, _
                                ByVal pDataProvider As String, _
                                ByRef CN As OleDb.OleDbConnection, _
                                ByVal pProjectID As String, _
                                ByVal pEmployeeID As String) As DataTable
        ' Starts empty, so a pTableName that matches no Case reaches the shared tail with this
        ' empty text and passes it to gf_GetDataTable unchanged.
        Dim strSQL As String = String.Empty
        ' The three flags keep their default False unless the project has a BudgetID. The
        ' "ControlExpenses" and "ControlActivity" cases may read their own flag again into these
        ' same variables.
        Dim b_UseEmpfromBudgetOnly, b_UseACfromBudgetOnly, b_UseECfromBudgetOnly As Boolean
        Dim dt As New DataTable
        ' Holds a count from gf_ExecuteQueryScalar as text, or the literal 0 turned into "0". The
        ' Employee, Activity and Expense cases compare it with "0" to decide whether project or
        ' employee control rows exist.
        Dim str_Pv1 As String = String.Empty
        ' Single quotes are doubled so the IDs can sit inside the single-quoted literals built
        ' below; for example O'Neil becomes O''Neil. The Nothing checks keep Replace from being
        ' called on an ID that was not passed.
        If pProjectID IsNot Nothing Then pProjectID = pProjectID.Replace("'", "''")
        If pEmployeeID IsNot Nothing Then pEmployeeID = pEmployeeID.Replace("'", "''")
        ' This BudgetID lookup runs on every call, whatever pTableName is, so the budget flags are
        ' set before the Select. An empty result means the project has no budget, and the three
        ' flags stay False.
        Dim ls_BudgetID As String = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & pProjectID & "';", CN)
        If ls_BudgetID.Length <> 0 Then
            ' Each flag comes from its own scalar query, and CBool converts the returned value, so
            ' -1 or True gives True and 0 gives False. These lookups sit before the Try, so an
            ' error here goes to the caller rather than to gp_ExceptionHandler.
            b_UseEmpfromBudgetOnly = CBool(gf_ExecuteQueryScalar("SELECT Use_EmpfromBudgetOnly FROM Project WHERE ProjectID ='" & pProjectID & "';", CN))
            b_UseACfromBudgetOnly = CBool(gf_ExecuteQueryScalar("SELECT Use_ACfromBudgetOnly FROM Project WHERE ProjectID ='" & pProjectID & "';", CN))
            b_UseECfromBudgetOnly = CBool(gf_ExecuteQueryScalar("SELECT Use_ECfromBudgetOnly FROM Project WHERE ProjectID ='" & pProjectID & "';", CN))
        End If
        ' The Try covers the whole Select and the shared tail. An exception is passed to
        ' gp_ExceptionHandler, and the function then ends without reaching a Return, so the caller
        ' receives Nothing.
        Try
            ' The early cases, from "Employee" to "Billing Schedule Project", build, run and
            ' return on their own. The cases from "Time Expense Item" on only assign strSQL and
            ' leave the Select to reach the shared tail after End Select.
            Select Case pTableName

                Case "Employee"
                    ' Base employee list: active rows whose IsSub is not -1. IDNAME and ID are
                    ' both EmployeeID, and Name joins first and last name with one space. Every
                    ' restriction added below begins with AND so it attaches to this WHERE.
                    strSQL = "SELECT EmployeeID as IDNAME, EmployeeID AS ID , EmpFName + ' ' + EmpLName as Name FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "

                    ' The session text in gs_EmpFilter is appended verbatim. It therefore has to
                    ' carry its own leading connector, such as AND, to join the WHERE above.
                    If Session("gs_EmpFilter") <> "" Then strSQL += Session("gs_EmpFilter")

                    ' Without _employeeEditRight the list is narrowed around the session user.
                    ' None of the project-control, budget or saved-filter steps in the Else part
                    ' are applied on this path.
                    If _employeeEditRight = False Then
                        If _employeeManageRight = True Then
                            ' With manage right the condition admits the user's own EmployeeID, or
                            ' any active non-IsSub employee whose EmpManager is the session user.
                            ' The session user ID is placed inside quotes as it stands.
                            strSQL += " AND Employee.EmployeeID='" & Session("gs_UserID") & "'" & " OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & Session("gs_UserID") & "' AND (Status = 'Active' AND IsSub <> -1)))) "
                        Else
                            ' Without manage right, only the session user's own row can match.
                            strSQL += " AND Employee.EmployeeID='" & Session("gs_UserID") & "' "
                        End If
                    Else
                        ' ProjectControl rows of ControlType 1 are counted only when a project ID
                        ' is given and projectcontrol is on. Otherwise the count is set to "0", so
                        ' later tests treat the project as having no employee control.
                        If Not pProjectID = String.Empty And projectcontrol Then
                            str_Pv1 = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & pProjectID & "'", CN)
                        Else
                            ' Assigning the number 0 to this String variable stores "0", which
                            ' matches the string comparisons with "0" that follow.
                            str_Pv1 = 0
                        End If
                        ' When clientRule is False the list again collapses to the session user's
                        ' own row, even for a user who has edit right. The count computed above is
                        ' still used by the filter step below.
                        If clientRule = False Then
                            strSQL += " AND Employee.EmployeeID='" & Session("gs_UserID") & "' "
                        Else
                            ' A nonzero count means the project names its own employees. The list
                            ' is then limited to that project's type 1 ControlIDs, and the budget
                            ' rule in the ElseIf is skipped.
                            If str_Pv1 <> "0" Then
                                '--- Project Employee Control
                                strSQL += " AND EmployeeID IN("

                                strSQL += " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & pProjectID & "'"

                                strSQL += ") "
                            ElseIf ls_BudgetID.Length <> 0 And b_UseEmpfromBudgetOnly = True Then
                                Dim strEMPIDs As String = String.Empty
                                ' For Reqfrm "tc1", "tc2", "st" or "tmr" the budget's
                                ' BudgetActivity lines are used, and for "el" its BudgetExpense
                                ' lines. An employee qualifies if listed directly on a line or as
                                ' a member of an employee group (EGID) on a line. Any other Reqfrm
                                ' leaves strEMPIDs empty, and nothing is added.
                                If Reqfrm = "tc1" Or Reqfrm = "tc2" Or Reqfrm = "st" Or Reqfrm = "tmr" Then
                                    strEMPIDs = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID = '" & ls_BudgetID & "')) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE BudgetActivity.BudgetID = '" & ls_BudgetID & "'))) "
                                ElseIf Reqfrm = "el" Then
                                    strEMPIDs = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID = '" & ls_BudgetID & "')) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE BudgetExpense.BudgetID = '" & ls_BudgetID & "'))) "
                                End If
                                strSQL += strEMPIDs
                            End If
                        End If
                        ' Saved filters apply only when FiltersOn is set and no project control
                        ' rows were counted. The stored list is pasted inside IN( ) as it is, so
                        ' it must already be a comma-separated list of SQL values.
                        If FiltersOn And str_Pv1 = "0" Then
                            ' gf_GetSettings reads the EMP_FILTERS setting for pUserID. The result
                            ' stays in the page member curr_Filterlist after this call returns.
                            Me.curr_Filterlist = gf_GetSettings(CN, "EMP_FILTERS", "", True, pUserID)
                            If curr_Filterlist <> "" Then
                                strSQL += " AND (EmployeeID IN(" & curr_Filterlist & ")) "
                            End If
                        End If
                    End If
                    ' An empty sort defaults to EmployeeID. Because curr_SortOrder is a page
                    ' member, that default stays in place for later calls on the same page
                    ' instance.
                    If curr_SortOrder = "" Then curr_SortOrder = "EmployeeID"
                    strSQL += " ORDER BY " & curr_SortOrder
                    ' The finished SQL text and, after the query runs, the table replace whatever
                    ' a previous list call left in Session("lstsSQL") and Session("ListTble").
                    Session("lstsSQL") = strSQL

                    ' Employee, Vendor, EmpVen, Project and Billing Schedule Project pass PageSize
                    ' as the fourth argument. The other early-return cases pass 10.
                    dt = gf_GetDataTable(CN, strSQL, 0, PageSize, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "Vendor"
                    ' The vendor list repeats the Employee logic for rows with IsSub = -1. It has
                    ' no gs_EmpFilter step and no clientRule check, so a user with edit right goes
                    ' straight to the project and budget rules.
                    strSQL = "SELECT EmployeeID as IDNAME, EmployeeID as ID, EmpFName + ' ' + EmpLName as Name FROM Employee WHERE ((Status = 'Active' AND IsSub = -1)) "

                    If _employeeEditRight = False Then
                        If _employeeManageRight = True Then
                            ' With manage right the condition admits the user's own row, or active
                            ' IsSub = -1 rows whose EmpManager is the session user.
                            strSQL += " AND Employee.EmployeeID='" & Session("gs_UserID") & "'" & " OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE  IsSub = -1 AND Employee.EmpManager='" & Session("gs_UserID") & "' AND (Status = 'Active' )))) "
                        Else
                            strSQL += " AND Employee.EmployeeID='" & Session("gs_UserID") & "' "
                        End If
                    Else
                        ' Despite its name, strProjectID holds the ProjectControl type 1 count as
                        ' text, as str_Pv1 does in the Employee case. It is "0" when there is no
                        ' project ID or projectcontrol is off.
                        Dim strProjectID As String = ""
                        If Not pProjectID = String.Empty And projectcontrol Then
                            strProjectID = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & pProjectID & "'", CN)
                        Else
                            strProjectID = 0
                        End If

                        ' A nonzero count limits vendors to the project's type 1 ControlIDs, as in
                        ' the Employee case, and skips the budget rule.
                        If strProjectID <> "0" Then
                            'Project Employee Control
                            strSQL += " AND EmployeeID IN("

                            strSQL += " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & pProjectID & "'"

                            strSQL += ") "
                        ElseIf ls_BudgetID.Length <> 0 And b_UseEmpfromBudgetOnly = True Then
                            Dim strEMPIDs As String = String.Empty
                            If Reqfrm = "tc1" Or Reqfrm = "tc2" Or Reqfrm = "st" Or Reqfrm = "tmr" Then
                                strEMPIDs = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID = '" & ls_BudgetID & "')) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE BudgetActivity.BudgetID = '" & ls_BudgetID & "'))) "
                            ElseIf Reqfrm = "el" Then
                                strEMPIDs = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID = '" & ls_BudgetID & "')) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE BudgetExpense.BudgetID = '" & ls_BudgetID & "'))) "
                            End If
                            strSQL += strEMPIDs
                        End If
                        ' EMP_FILTERS for pUserID apply only with FiltersOn and a zero control
                        ' count, just as for employees.
                        If FiltersOn And strProjectID = "0" Then
                            Me.curr_Filterlist = gf_GetSettings(CN, "EMP_FILTERS", "", True, pUserID)
                            If curr_Filterlist <> "" Then
                                strSQL += " AND (EmployeeID IN(" & curr_Filterlist & ")) "
                            End If
                        End If
                    End If
                    ' The default sort and session storage follow the Employee case.
                    If curr_SortOrder = "" Then curr_SortOrder = "EmployeeID"
                    strSQL += " ORDER BY " & curr_SortOrder
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, PageSize, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "EmpVen"
                    ' EmpVen lists employees and vendors together, with active status as the only
                    ' base condition. JET builds the kind label with IIf and other providers with
                    ' CASE. Both give a Name such as "first last |. VEN" for IsSub -1 and "first
                    ' last |. EMP" for other rows.
                    If pDataProvider = "JET" Then
                        strSQL = "SELECT  EmployeeID as IDNAME, EmployeeID as ID , EmpFName + ' ' + EmpLName + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as Name FROM Employee WHERE ((Status = 'Active'))"
                    Else
                        strSQL = "SELECT  EmployeeID as IDNAME, EmployeeID as ID ,EmpFName + ' ' + EmpLName + ' |. ' + (CASE WHEN Employee.IsSub='-1' then 'VEN' ELSE 'EMP' END) as Name FROM Employee WHERE ((Status = 'Active'))"
                    End If
                    ' The restrictions below mirror Employee and Vendor. The managed-employee
                    ' subquery here checks only EmpManager, with no IsSub or status test.
                    If _employeeEditRight = False Then
                        If _employeeManageRight = True Then
                            strSQL += " AND Employee.EmployeeID='" & Session("gs_UserID") & "'" & " OR (((Employee.EmployeeID) In (Select EmployeeID from Employee WHERE Employee.EmpManager='" & Session("gs_UserID") & "')))"
                        Else
                            strSQL += " AND Employee.EmployeeID='" & Session("gs_UserID") & "'"
                        End If
                    Else
                        ' Holds the ProjectControl type 1 count as text; it is "0" without a
                        ' project ID or with projectcontrol off.
                        Dim strProjectID As String = ""
                        If Not pProjectID = String.Empty And projectcontrol Then
                            strProjectID = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & pProjectID & "'", CN)
                        Else
                            strProjectID = 0
                        End If
                        ' A nonzero count limits the list to the project's type 1 ControlIDs.
                        If strProjectID <> "0" Then
                            'Project Employee Control
                            strSQL += " AND EmployeeID IN("

                            strSQL += " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & pProjectID & "'"

                            strSQL += ") "
                        ElseIf ls_BudgetID.Length <> 0 And b_UseEmpfromBudgetOnly = True Then
                            Dim strEMPIDs As String = String.Empty
                            If Reqfrm = "tc1" Or Reqfrm = "tc2" Or Reqfrm = "st" Or Reqfrm = "tmr" Then
                                strEMPIDs = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID = '" & ls_BudgetID & "')) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE BudgetActivity.BudgetID = '" & ls_BudgetID & "'))) "
                            ElseIf Reqfrm = "el" Then
                                strEMPIDs = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID = '" & ls_BudgetID & "')) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE BudgetExpense.BudgetID = '" & ls_BudgetID & "'))) "
                            End If
                            strSQL += strEMPIDs
                        End If
                        ' Saved employee filters apply only when no control rows were counted.
                        If FiltersOn And strProjectID = "0" Then
                            Me.curr_Filterlist = gf_GetSettings(CN, "EMP_FILTERS", "", True, pUserID)
                            If curr_Filterlist <> "" Then
                                strSQL += " AND (EmployeeID IN(" & curr_Filterlist & ")) "
                            End If
                        End If
                    End If
                    ' EmpVen sorts by curr_SortOrder, defaulting to EmployeeID, and stores its SQL
                    ' and table in the session like the other early cases.
                    If curr_SortOrder = "" Then curr_SortOrder = "EmployeeID"
                    strSQL += " ORDER BY " & curr_SortOrder
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, PageSize, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "Project"
                    ' The project list builds IDNAME as "ID |. name". JET joins text with & and
                    ' other providers with +, because the two dialects use different concatenation
                    ' operators.
                    If pDataProvider = "JET" Then
                        strSQL = "SELECT  ProjectID  & ' |. ' & ProjectName as IDNAME, ProjectID as ID, ProjectName as Name FROM Project "
                    Else
                        strSQL = "SELECT  ProjectID  + ' |. ' +  ProjectName as IDNAME, ProjectID as ID, ProjectName as Name FROM Project "
                    End If

                    ' Unless SkipEmployeeControl is set, projects are inner-joined to the session
                    ' user's EmployeeControl type 1 rows. A user with no such rows gets an empty
                    ' list.
                    If SkipEmployeeControl = False Then
                        strSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                        strSQL += " ON Project.ProjectID = EC.ControlID "
                    End If
                    ' With status True only active projects are listed. With status False the list
                    ' holds every project whose PreventTEEL is not -1, whatever its status.
                    If status = True Then
                        strSQL += " WHERE (ProjectStatus = 'Active')  "
                    Else
                        strSQL += " WHERE  (PreventTEEL <> -1) "
                    End If
                    ' With SkipEmployeeControl set, projectcontrol on and an employee given, the
                    ' query built above is discarded and replaced by a two-part UNION.
                    If SkipEmployeeControl = True Then
                        If projectcontrol = True AndAlso Not pEmployeeID = "" Then
                            If pDataProvider = "JET" Then
                                strSQL = "SELECT  Project.ProjectID  & ' |. ' & Project.ProjectName as IDNAME, Project.ProjectID as ID, Project.ProjectName as Name FROM Project "
                            Else
                                strSQL = "SELECT Project.ProjectID  + ' |. ' +  Project.ProjectName as IDNAME, Project.ProjectID  as ID, Project.ProjectName  as Name  FROM Project "
                            End If
                            ' First part of the UNION: projects that have a type 1 ProjectControl
                            ' row whose ControlID is the employee.
                            strSQL += " LEFT JOIN ProjectControl ON Project.ProjectID = ProjectControl.ProjectID "
                            If status = True Then
                                strSQL += " WHERE (ProjectStatus = 'Active') AND (PreventTEEL <> -1) "
                            Else
                                strSQL += "WHERE  (PreventTEEL <> -1) "
                            End If
                            ' Unlike the ControlProjects case, this branch also requires
                            ' PreventTEEL not equal to -1 when status is True.
                            strSQL += " AND (((ProjectControl.ProjectID) Is Not Null) AND ((ProjectControl.ControlType)=1) AND ((ProjectControl.ControlID)='" & pEmployeeID & "')) "

                            ' Second part: projects with no type 1 ProjectControl rows at all. The
                            ' LEFT JOIN to the derived table dProjectControl leaves its ProjectID
                            ' Null for those. For example, with P1 controlled for E1, P2
                            ' controlled for E2 and P3 uncontrolled, E1 gets P1 and P3.
                            If pDataProvider = "JET" Then
                                strSQL += " UNION SELECT Project.ProjectID  & ' |. ' & Project.ProjectName as IDNAME, Project.ProjectID as ID, Project.ProjectName as Name "
                            Else
                                strSQL += " UNION SELECT Project.ProjectID  + ' |. ' +  Project.ProjectName as IDNAME,  Project.ProjectID as ID, Project.ProjectName as Name "
                            End If
                            strSQL += " FROM Project LEFT JOIN (SELECT ProjectControl.ProjectID FROM ProjectControl WHERE ControlType=1) dProjectControl ON Project.ProjectID = dProjectControl.ProjectID "

                            If status = True Then
                                strSQL += " WHERE (ProjectStatus = 'Active') AND (PreventTEEL <> -1)  AND  (((dProjectControl.ProjectID) Is  Null)) "
                            Else
                                strSQL += " WHERE  (PreventTEEL <> -1)  AND  (((dProjectControl.ProjectID) Is  Null)) "
                            End If
                        End If
                        ' When ClientProjects is set, the list is narrowed to projects of
                        ' _clientId. The clause is added after the WHERE text built above, or
                        ' after the second half of the UNION when that was built.
                        If ClientProjects Then strSQL &= "AND ClientID = '" & _clientId & "'"
                        ' The saved project filter list has one trailing comma removed before use;
                        ' for example "A,B," becomes "A,B". An empty list adds no clause.
                        If FiltersOn = True Then
                            Me.curr_Filterlist = gf_GetSettings(CN, "PROJ_FILTERS", "", True, pUserID)
                            If curr_Filterlist.EndsWith(",") Then
                                curr_Filterlist = curr_Filterlist.Substring(0, curr_Filterlist.Length - 1)
                            End If
                            If curr_Filterlist <> "" Then strSQL &= "AND (Project.ProjectID IN(" & curr_Filterlist & ")) "
                        End If
                    Else
                        ' This is the path without SkipEmployeeControl, so the clauses attach to
                        ' the WHERE that follows the EmployeeControl join.
                        If ClientProjects Then strSQL &= " AND ClientID = '" & _clientId & "'"
                        If FiltersOn = True Then
                            Me.curr_Filterlist = gf_GetSettings(CN, "PROJ_FILTERS", "", True, pUserID)
                            If curr_Filterlist.EndsWith(",") Then
                                curr_Filterlist = curr_Filterlist.Substring(0, curr_Filterlist.Length - 1)
                            End If
                            If curr_Filterlist <> "" Then strSQL &= " AND (Project.ProjectID IN(" & curr_Filterlist & ")) "
                        End If
                    End If

                    ' An empty sort defaults to ProjectID.
                    If curr_SortOrder = "" Then curr_SortOrder = "ProjectID"
                    ' SortOrder2 keeps the page's sort value so it can be restored once the query
                    ' has run.
                    Dim SortOrder2 As String = curr_SortOrder
                    'If no username assigned to project, project list will not populate in list view
                    If SkipEmployeeControl = True AndAlso Session("UseProjectCtrl") = True And Not pEmployeeID = "" Then
                        If curr_SortOrder = "ProjectID" Then curr_SortOrder = "ID"
                        If curr_SortOrder = "ProjectName" Then curr_SortOrder = "Name"
                    End If
                    strSQL += " ORDER BY " & curr_SortOrder & ";"
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, PageSize, MaxRecords, True)
                    ' Restoring the saved value keeps curr_SortOrder holding a column name, not an
                    ' alias, for the next call.
                    curr_SortOrder = SortOrder2
                    Session("ListTble") = dt
                    Return dt


                Case "ControlProjects"
                    ' ControlProjects gets its base query from AJAXEngine.GetDataTables, built on
                    ' Session("cnGlobal") rather than CN. The database type passed in depends on
                    ' gs_DataProvider.
                    Dim cls_JoinEmployee As AJAXEngine.GetDataTables

                    ' ToUpper means a provider stored as "jet" or "Jet" also selects the MSAccess
                    ' type.
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        cls_JoinEmployee = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
                    Else
                        cls_JoinEmployee = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
                    End If

                    ' The selected fields are ProjectID (aliased CProjectID) and the "ID |. name"
                    ' text joined with +. The column reshaping at the end of this case treats
                    ' result column 0 as the ID and column 1 as the display text.
                    cls_JoinEmployee.ProjectFieldNames = " ProjectID AS CProjectID, ProjectID + ' |. ' + ProjectName"
                    strSQL = cls_JoinEmployee.GenerateQueryForProject

                    ' Counts the employee's EmployeeControl type 1 rows. With no employee given,
                    ' the count is "0" and no restriction is added.
                    Dim ls_PundProjID As String = String.Empty
                    If pEmployeeID <> String.Empty Then
                        ls_PundProjID = gf_ExecuteQueryScalar("SELECT Count(*) FROM EmployeeControl WHERE ControlType= 1 AND EmployeeID ='" & pEmployeeID & "'", CN)
                    Else
                        ls_PundProjID = 0
                    End If

                    ' The restriction begins with AND, so it joins whatever condition the
                    ' generated query ends with. It limits the list to the projects assigned to
                    ' pEmployeeID.
                    If ls_PundProjID <> "0" Then
                        strSQL += " AND ProjectID IN("

                        strSQL += " SELECT ControlID FROM EmployeeControl WHERE ControlType= 1 AND EmployeeID='" & pEmployeeID & "'"

                        strSQL += ") "
                    End If

                    ' With SkipEmployeeControl set, projectcontrol on and an employee given, the
                    ' generated query and the employee restriction above are replaced by a UNION.
                    ' The UNION has the same two parts as in the Project case.
                    If SkipEmployeeControl = True Then
                        If projectcontrol = True AndAlso Not pEmployeeID = "" Then
                            strSQL = "SELECT Project.ProjectID, Project.ProjectID + ' |. ' + Project.ProjectName as ID FROM Project "
                            strSQL += " LEFT JOIN ProjectControl ON Project.ProjectID = ProjectControl.ProjectID "
                            ' Here status True lists Active projects and status False lists only
                            ' InActive ones, unlike the Project case, which falls back to the
                            ' PreventTEEL test.
                            Select Case status
                                Case True
                                    strSQL += "WHERE (ProjectStatus = 'Active') "
                                Case False
                                    strSQL += "WHERE (ProjectStatus = 'InActive')  "
                            End Select
                            strSQL += " AND (((ProjectControl.ProjectID) Is Not Null) AND ((ProjectControl.ControlType)=1) AND ((ProjectControl.ControlID)='" & pEmployeeID & "')) "
                            strSQL += " UNION SELECT Project.ProjectID, Project.ProjectID + ' |. ' + Project.ProjectName as ID"
                            strSQL += " FROM Project LEFT JOIN (SELECT ProjectControl.ProjectID FROM ProjectControl WHERE ControlType=1) dProjectControl ON Project.ProjectID = dProjectControl.ProjectID "
                            Select Case status
                                Case True
                                    strSQL += " WHERE (ProjectStatus = 'Active')  "
                                Case False
                                    strSQL += " WHERE (ProjectStatus = 'InActive') "
                            End Select
                            strSQL += "  AND  (((dProjectControl.ProjectID) Is  Null)) "
                        End If

                        ' Both filter branches read PROJ_FILTERS for Session("gs_UserID") rather
                        ' than pUserID. They trim one trailing comma and add an IN( ) clause when
                        ' the list is not empty.
                        If projectcontrol = False And FiltersOn = True Then
                            Me.curr_Filterlist = gf_GetSettings(CN, "PROJ_FILTERS", "", True, Session("gs_UserID").ToString)
                            If curr_Filterlist.EndsWith(",") Then
                                curr_Filterlist = curr_Filterlist.Substring(0, curr_Filterlist.Length - 1)
                            End If
                            If curr_Filterlist.Length <> 0 Then
                                strSQL += "AND (Project.ProjectID IN(" & curr_Filterlist & ")) "
                            End If
                        ElseIf FiltersOn = True Then
                            Me.curr_Filterlist = gf_GetSettings(CN, "PROJ_FILTERS", "", True, Session("gs_UserID").ToString)
                            If curr_Filterlist.EndsWith(",") Then
                                curr_Filterlist = curr_Filterlist.Substring(0, curr_Filterlist.Length - 1)
                            End If
                            If curr_Filterlist.Length <> 0 Then
                                strSQL += " AND (Project.ProjectID IN(" & curr_Filterlist & ")) "
                            End If
                        End If
                    ElseIf FiltersOn = True Then
                        Me.curr_Filterlist = gf_GetSettings(CN, "PROJ_FILTERS", "", True, Session("gs_UserID").ToString)
                        If curr_Filterlist.EndsWith(",") Then
                            curr_Filterlist = curr_Filterlist.Substring(0, curr_Filterlist.Length - 1)
                        End If
                        If curr_Filterlist.Length <> 0 Then
                            strSQL += " AND (Project.ProjectID IN(" & curr_Filterlist & ")) "
                        End If
                    End If

                    ' Sorting is fixed to Project.ProjectID ascending; curr_SortOrder plays no
                    ' part in this case.
                    If Not strSQL = "" Then
                        strSQL += " ORDER BY Project.ProjectID ASC "
                    End If
                    Session("lstsSQL") = strSQL

                    ' The control lists pass 10 as the fourth argument rather than PageSize.
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    ' The table is reshaped to the ID/IDName/Name layout of the other lists. A
                    ' Name column is added at index 2, columns 1 and 0 are renamed, and the
                    ' display text is copied into Name row by row. A row ("P1", "P1 |. Alpha")
                    ' ends as ID "P1" with IDName and Name both "P1 |. Alpha".
                    dt.Columns.Add("Name", GetType(String))
                    dt.Columns(1).ColumnName = "IDName"
                    dt.Columns(0).ColumnName = "ID"
                    For index As Integer = 0 To dt.Rows.Count - 1
                        dt.Rows(index)(2) = dt.Rows(index)(1)
                    Next
                    Session("ListTble") = dt
                    Return dt

                Case "ControlExpenses"
                    Dim nSelectExpense As Integer = 4 'if group value is 3 , ETC is active
                    Dim ls_PundExpID As String = String.Empty
                    Dim ls_EBudgetID As String = String.Empty
                    ' The count starts at "0", so the budget and filter step below treats the list
                    ' as uncontrolled unless a later count says otherwise.
                    ls_PundExpID = "0"
                    ' An error inside this inner Try goes to gp_ExceptionHandler, and execution
                    ' continues: the query still runs with whatever strSQL held at that point.
                    Try

                        ' Without SkipEmployeeControl, the list is built from the session user's
                        ' EmployeeControl type 3 rows.
                        If SkipEmployeeControl = False Then

                            If pDataProvider = "JET" Then
                                If nSelectExpense = 3 Then
                                    strSQL = "SELECT  [Expense].[ExpID]& ' |. ' & [Expense].[ExpDescription] & ' |. ' &  (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense where IsInActive<>-1 AND ExpID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID='" & pProjectID & "')"
                                    strSQL = strSQL & "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID FROM ExpenseGroupDetail"
                                    strSQL = strSQL & " INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID = EmployeeControl.ControlID "
                                    strSQL = strSQL & " WHERE (((EmployeeControl.EmployeeID)='" & pProjectID & "') AND ((EmployeeControl.ControlType)=3)) "
                                Else
                                    ' JET form: the ID column is followed by "ID |. description |.
                                    ' B or NB |. cost |. markup |. R or NR". B/NB comes from the
                                    ' control row's Billable, not from the expense. Only expenses
                                    ' whose isInActive is 0 or Null are included.
                                    strSQL = "SELECT [Expense].[ExpID], [Expense].[ExpID] & ' |. ' & [Expense].[ExpDescription]& ' |. ' & (IIf([EmployeeControl].[Billable]=-1,'B','NB')) & ' |. '& [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID"
                                    strSQL = strSQL & " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                                    strSQL = strSQL & " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString & "' AND (isInActive=0 OR isInActive Is Null) "
                                End If
                            Else
                                If nSelectExpense = 3 Then
                                    strSQL = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense where IsInActive<>-1 AND ExpID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID='" & pProjectID & "')"
                                    strSQL = strSQL & "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID FROM ExpenseGroupDetail"
                                    strSQL = strSQL & " INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID = EmployeeControl.ControlID "
                                    strSQL = strSQL & " WHERE (((EmployeeControl.EmployeeID)='" & pProjectID & "') AND ((EmployeeControl.ControlType)=3)) "
                                Else
                                    ' Same list for other providers. Cost and markup are cast to
                                    ' varchar so + can join them with text, and each -1 flag
                                    ' becomes its letter code.
                                    strSQL = "SELECT Expense.ExpID, Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + CAST(ExpCost as varchar) + ' |. ' + CAST(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "
                                    strSQL = strSQL & " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                                    strSQL = strSQL & " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString & "' AND (isInActive=0 OR isInActive Is Null) "
                                End If
                            End If
                        Else
                            ' With SkipEmployeeControl set, the project's budget and its expense
                            ' flag are read again into ls_EBudgetID and b_UseECfromBudgetOnly. The
                            ' budget step below tests these. Without a project ID, ls_EBudgetID
                            ' stays empty and the budget rule cannot apply.
                            If Not pProjectID = String.Empty Then
                                ls_EBudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & pProjectID & "';", CN)
                                If ls_EBudgetID.Length > 0 Then
                                    b_UseECfromBudgetOnly = CBool(gf_ExecuteQueryScalar("SELECT Use_ECfromBudgetOnly FROM Project WHERE ProjectID ='" & pProjectID & "';", CN))
                                End If
                            End If

                            If pDataProvider = "JET" Then
                                If nSelectExpense = 3 Then
                                    strSQL = "SELECT [Expense].[ExpID], [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID " & _
                                                "FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null )" & _
                                                    "UNION SELECT XGID ,  XGID & ' |. ' & XGName AS ID FROM ExpenseGroup WHERE IsInActive<> -1  "
                                Else
                                    ' Base JET list: every expense whose IsInActive is 0 or Null,
                                    ' in the two-column ID / display-text layout.
                                    strSQL = "SELECT [Expense].[ExpID], [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID " & _
                                                "FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) "
                                End If
                            Else
                                If nSelectExpense = 3 Then
                                    strSQL = "SELECT Expense.ExpID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID " & _
                                                "FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) UNION SELECT DISTINCT ExpenseGroupDetail.XGID as ExpID,(ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID FROM ExpenseGroupDetail  "
                                Else
                                    ' Base list for other providers, with cost and markup cast to
                                    ' varchar for concatenation.
                                    strSQL = "SELECT Expense.ExpID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID " & _
                                                "FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) "
                                End If
                            End If
                            ls_PundExpID = "0"
                            ' VB gives AndAlso higher precedence than Or. The control count
                            ' therefore runs when projectcontrol applies to a given project, or
                            ' whenever an employee ID is given.
                            If projectcontrol = True AndAlso Not pProjectID = String.Empty Or Not pEmployeeID = "" Then
                                If nSelectExpense = 3 Then
                                    ls_PundExpID = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 3 AND ProjectID ='" & pProjectID & "';", CN)
                                Else
                                    ' Counts EmployeeControl type 3 rows for pEmployeeID. An
                                    ' employee with no rows leaves "0" and keeps the base list.
                                    ls_PundExpID = gf_ExecuteQueryScalar("SELECT Count(*) FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID ='" & pEmployeeID & "';", CN)
                                End If

                                ' A nonzero count replaces the base list with the employee's
                                ' assigned expenses, plus a union of expense groups (XGID) that
                                ' contain one of them. Group rows read "XGID |. Expenses |.
                                ' IsGroup", and the first column is named ExpensesID.
                                If ls_PundExpID <> "0" Then
                                    If pDataProvider = "JET" Then
                                        If nSelectExpense = 3 Then
                                            strSQL = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID " & _
                                                        "FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) " & _
                                                        "AND ExpID IN (SELECT ControlID FROM ProjectControl WHERE ControlType= 3 AND ProjectID='" & pProjectID & "')"

                                            strSQL = strSQL & "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID"
                                            strSQL = strSQL & " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.ExpID = ProjectControl.ControlID"
                                            strSQL = strSQL & " WHERE (((ProjectControl.ProjectID)='" & pProjectID & "') AND ((ProjectControl.ControlType)=3)) "
                                        Else
                                            strSQL = "SELECT  ExpID AS ExpensesID,[Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID " & _
                                                        "FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) " & _
                                                        "AND ExpID IN (SELECT ControlID FROM employeeControl WHERE ControlType= 3 AND employeeID='" & pEmployeeID & "')"

                                            strSQL = strSQL & "UNION SELECT DISTINCT XGID AS ExpensesID,(ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID"
                                            strSQL = strSQL & " FROM ExpenseGroupDetail INNER JOIN employeeControl ON ExpenseGroupDetail.ExpID = employeeControl.ControlID"
                                            strSQL = strSQL & " WHERE (((employeeControl.employeeID)='" & pEmployeeID & "') AND ((employeeControl.ControlType)=3)) "

                                        End If

                                    Else
                                        If nSelectExpense = 3 Then
                                            strSQL = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID " & _
                                                               "FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) " & _
                                                               "AND ExpID IN (SELECT ControlID FROM ProjectControl WHERE ControlType= 3 AND ProjectID='" & pProjectID & "')"

                                            strSQL = strSQL & "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID"
                                            strSQL = strSQL & " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.ExpID = ProjectControl.ControlID"
                                            strSQL = strSQL & " WHERE (((ProjectControl.ProjectID)='" & pProjectID & "') AND ((ProjectControl.ControlType)=3)) "
                                        Else

                                            ' Same employee-controlled list for other providers,
                                            ' with + concatenation and varchar casts.
                                            strSQL = "SELECT ExpID AS ExpensesID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID " & _
                                                               "FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) " & _
                                                               "AND ExpID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType= 3 AND  EmployeeID='" & pEmployeeID & "')"

                                            strSQL = strSQL & "UNION SELECT DISTINCT XGID AS ExpensesID,(ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID"
                                            strSQL = strSQL & " FROM ExpenseGroupDetail INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID =  EmployeeControl.ControlID"
                                            strSQL = strSQL & " WHERE ((( EmployeeControl.EmployeeID)='" & pEmployeeID & "') AND ((EmployeeControl.ControlType)=3)) "
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Comparing the text count with 0 relies on VB converting "0" to a number.
                        ' With no control rows, a budget flagged Use_ECfromBudgetOnly wins. The
                        ' saved expense filters are used only when that budget rule does not
                        ' apply.
                        If ls_PundExpID = 0 And Not ls_EBudgetID.Length = 0 And b_UseECfromBudgetOnly Then

                            ' An expense qualifies if the budget lists it directly in
                            ' BudgetExpense, or lists an expense group (XGID) whose
                            ' ExpenseGroupDetail includes it.
                            Dim strAnd As String = "AND ((ExpID IN (SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID = '" & ls_EBudgetID & "')) OR " & _
                                                    "(ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID WHERE BudgetExpense.BudgetID = '" & ls_EBudgetID & "'))) "

                            strSQL = strSQL & strAnd
                        ElseIf ls_PundExpID = 0 And FiltersOn = True Then
                            ' EXPENSE_FILTERS are read for Session("gs_UserID"). Unlike the
                            ' project lists, no trailing comma is trimmed before the list goes
                            ' inside IN( ).
                            Me.curr_Filterlist = gf_GetSettings(CN, "EXPENSE_FILTERS", "", True, Session("gs_UserID").ToString)
                            If curr_Filterlist.Length <> 0 Then
                                strSQL = strSQL & " AND (ExpID IN(" & curr_Filterlist & ")) "
                            End If
                        End If

                    Catch ex As Exception
                        gp_ExceptionHandler(ex)
                    End Try
                    ' These steps sit after the inner Try, so they run even when building the SQL
                    ' failed.
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    ' Same column reshaping as ControlProjects: column 0 becomes ID, column 1
                    ' becomes IDName, and Name receives a copy of column 1.
                    dt.Columns.Add("Name", GetType(String))
                    dt.Columns(1).ColumnName = "IDName"
                    dt.Columns(0).ColumnName = "ID"

                    For index As Integer = 0 To dt.Rows.Count - 1
                        dt.Rows(index)(2) = dt.Rows(index)(1)
                    Next
                    Session("ListTble") = dt
                    Return dt

                ' ControlActivity mirrors ControlExpenses for activities. It uses ControlType 2,
                ' ActivityGroupDetail groups (AGID) labelled "Service", BudgetActivity lines and
                ' ACTIVITY_FILTERS.
                Case "ControlActivity"
                    Dim nSelectActivity As Integer = 4 'if group value is 2 , ETC is active
                    Dim ls_ABudgetID As String = String.Empty
                    Dim ls_PundACID As String = String.Empty
                    ' The count starts at "0" so that, without a later count, the budget or filter
                    ' step can still apply.
                    ls_PundACID = "0"
                    Try
                        ' Without SkipEmployeeControl, the list is built from the session user's
                        ' EmployeeControl type 2 rows.
                        If SkipEmployeeControl = False Then
                            If pDataProvider = "JET" Then
                                If nSelectActivity = 3 Then
                                    strSQL = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & pEmployeeID & "')"
                                    strSQL = strSQL & "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID FROM ActivityGroupDetail"
                                    strSQL = strSQL & " INNER JOIN  EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID "
                                    strSQL = strSQL & " WHERE (((EmployeeControl.EmployeeID)='" & pEmployeeID & "') AND ((EmployeeControl.ControlType)=2)) "
                                Else
                                    ' JET form: ActivityID, then "ID |. description |. B or NB |.
                                    ' AC_MinHours". B/NB comes from the control row's Billable.
                                    ' Only activities whose isInActive is 0 or Null are included.
                                    strSQL = "SELECT Activity.ActivityID, Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & (IIf(EmployeeControl.Billable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID "
                                    strSQL = strSQL & " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                                    strSQL = strSQL & " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString & "' AND (isInActive=0 OR isInActive Is Null)"
                                End If
                            Else
                                If nSelectActivity = 3 Then
                                    strSQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & pProjectID & "')"
                                    strSQL = strSQL & "UNION SELECT DISTINCT (ActivityGroupDetail.AGID)  + ' |. ' + 'Service'  + ' |. ' + 'IsGroup' AS ID FROM ActivityGroupDetail"
                                    strSQL = strSQL & " INNER JOIN  EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID "
                                    strSQL = strSQL & " WHERE (((EmployeeControl.EmployeeID)='" & pEmployeeID & "') AND ((EmployeeControl.ControlType)=2)) "
                                Else
                                    ' Same list for other providers, with AC_MinHours cast to
                                    ' varchar so it can be joined with +.
                                    strSQL = "SELECT Activity.ActivityID, Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + (CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' +  cast(AC_MinHours as varchar) AS ID "
                                    strSQL = strSQL & " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                                    strSQL = strSQL & " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString & "' AND (isInActive=0 OR isInActive Is Null)"
                                End If
                            End If
                        Else
                            ' With SkipEmployeeControl set, the budget and its activity flag are
                            ' read again into ls_ABudgetID and b_UseACfromBudgetOnly for the
                            ' budget step below.
                            If Not pProjectID = String.Empty Then
                                ls_ABudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & pProjectID & "';", CN)
                                If ls_ABudgetID.Length > 0 Then
                                    b_UseACfromBudgetOnly = CBool(gf_ExecuteQueryScalar("SELECT Use_ACfromBudgetOnly FROM Project WHERE ProjectID ='" & pProjectID & "';", CN))
                                End If
                            End If
                            If pDataProvider = "JET" Then
                                If nSelectActivity = 3 Then
                                    strSQL = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity UNION Select AGID ,  AGID & ' |. ' & AGDesc AS ID FROM ActivityGroup WHERE IsInActive<>-1"
                                Else
                                    ' Base JET list: activities whose IsInActive is not -1, in the
                                    ' ID / display-text layout.
                                    strSQL = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  WHERE IsInActive<>-1"
                                End If
                            Else
                                If nSelectActivity = 3 Then
                                    strSQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity UNION Select AGID ,  AGID  + ' |. ' + AGDesc AS ID FROM ActivityGroup WHERE IsInActive<>-1"
                                Else
                                    strSQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  WHERE IsInActive<>-1"
                                End If
                            End If
                            ls_PundACID = "0"
                            ' As in ControlExpenses, the count runs when projectcontrol applies to
                            ' a given project, or whenever an employee ID is given.
                            If projectcontrol = True AndAlso Not pProjectID = String.Empty Or Not pEmployeeID = "" Then
                                If nSelectActivity = 3 Then
                                    ls_PundACID = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 2 AND ProjectID ='" & pProjectID & "';", CN)
                                Else
                                    ' Counts EmployeeControl type 2 rows for pEmployeeID.
                                    ls_PundACID = gf_ExecuteQueryScalar("SELECT Count(*) FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID ='" & pEmployeeID & "';", CN)
                                End If
                                ' A nonzero count replaces the base list with the activities
                                ' assigned to the employee. It also adds the activity groups that
                                ' contain one of them, labelled "AGID |. Service |. IsGroup".
                                If ls_PundACID <> "0" Then
                                    If pDataProvider = "JET" Then
                                        If nSelectActivity = 3 Then
                                            strSQL = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM ProjectControl WHERE ControlType= 2 AND ProjectID='" & pProjectID & "')"
                                            strSQL = strSQL & "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID"
                                            strSQL = strSQL & " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                                            strSQL = strSQL & " WHERE (((ProjectControl.ProjectID)='" & pProjectID & "') AND ((ProjectControl.ControlType)=2))"
                                        Else
                                            strSQL = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & pEmployeeID & "')"
                                            strSQL = strSQL & "UNION SELECT DISTINCT AGID AS ActivityID,(ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID"
                                            strSQL = strSQL & " FROM ActivityGroupDetail INNER JOIN EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID"
                                            strSQL = strSQL & " WHERE (((EmployeeControl.EmployeeID)='" & pEmployeeID & "') AND ((EmployeeControl.ControlType)=2))"
                                        End If

                                    Else
                                        If nSelectActivity = 3 Then
                                            strSQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM ProjectControl WHERE ControlType= 2 AND ProjectID='" & pProjectID & "')"
                                            strSQL = strSQL & "UNION SELECT DISTINCT (ActivityGroupDetail.AGID),ActivityGroupDetail.AGID + ' |. ' + 'Service' + ' |. ' + 'IsGroup' AS ID"
                                            strSQL = strSQL & " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                                            strSQL = strSQL & " WHERE (((ProjectControl.ProjectID)='" & pProjectID & "') AND ((ProjectControl.ControlType)=2))"
                                        Else
                                            strSQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & pEmployeeID & "')"
                                            strSQL = strSQL & "UNION SELECT DISTINCT (ActivityGroupDetail.AGID),ActivityGroupDetail.AGID + ' |. ' + 'Service' + ' |. ' + 'IsGroup' AS ID"
                                            strSQL = strSQL & " FROM ActivityGroupDetail INNER JOIN EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID"
                                            strSQL = strSQL & " WHERE (((EmployeeControl.EmployeeID)='" & pEmployeeID & "') AND ((EmployeeControl.ControlType)=2))"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' With no control rows, a budget flagged Use_ACfromBudgetOnly limits the
                        ' list to activities on the budget. Otherwise ACTIVITY_FILTERS for the
                        ' session user apply.
                        If ls_PundACID = "0" And ls_ABudgetID IsNot String.Empty And b_UseACfromBudgetOnly Then

                            ' An activity qualifies if BudgetActivity lists it directly, or lists
                            ' an activity group (AGID) whose ActivityGroupDetail includes it.
                            Dim strAnd As String = " AND ((ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID = '" & ls_ABudgetID & "')) OR " & _
                                                        "(ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID WHERE BudgetActivity.BudgetID = '" & ls_ABudgetID & "')))"

                            strSQL = strSQL & strAnd
                        ElseIf ls_PundACID = "0" And FiltersOn = True Then
                            Me.curr_Filterlist = gf_GetSettings(CN, "ACTIVITY_FILTERS", "", True, Session("gs_UserID").ToString)
                            If curr_Filterlist.Length <> 0 Then
                                strSQL = strSQL & " AND (ActivityID IN(" & curr_Filterlist & ")) "
                            End If
                        End If

                    Catch ex As Exception
                        gp_ExceptionHandler(ex)
                    End Try
                    ' The SQL is stored, the query runs with 10, and the two-column result is
                    ' reshaped into ID, IDName and Name, as in the other control lists.
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    dt.Columns.Add("Name", GetType(String))
                    dt.Columns(1).ColumnName = "IDName"
                    dt.Columns(0).ColumnName = "ID"

                    For index As Integer = 0 To dt.Rows.Count - 1
                        dt.Rows(index)(2) = dt.Rows(index)(1)
                    Next
                    Session("ListTble") = dt
                    Return dt

                ' The Activity list has three columns. IDNAME is "ID |. description |. B or NB |.
                ' AC_MinHours", ID is ActivityID, and Name is the same text without the ID. The
                ' WHERE below keeps active rows only.
                Case "Activity"
                    If pDataProvider = "JET" Then
                        strSQL = "SELECT ActivityID  & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours as IDNAME, ActivityID as ID , ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours as Name FROM Activity "
                    Else
                        strSQL = "SELECT ActivityID  + ' |. ' + ActivityDescription + ' |. ' +  (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' +  cast(AC_MinHours as varchar) as IDNAME, ActivityID as ID,  ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) as Name FROM Activity  "
                    End If
                    strSQL = strSQL & " WHERE ([Activity].[IsInActive] = 0 Or [Activity].[IsInActive] Is Null) "
                    ' With security on, SkipEmployeeControl off and a user other than SUPERVISOR
                    ' (compared in upper case), the list becomes the user's EmployeeControl type 2
                    ' activities. B/NB then comes from the control row. On this path str_Pv1 keeps
                    ' its initial empty value, so the filter step below is skipped.
                    If SkipEmployeeControl = False And Session("gb_SecurityOn") = True _
                    And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        strSQL = ""
                        If pDataProvider.Equals("JET") Then
                            strSQL = "SELECT ActivityID  & ' |. ' & ActivityDescription & ' |. ' & (IIf([EmployeeControl].[Billable] =-1,'B','NB')) & ' |. ' &  AC_MinHours as IDNAME, ActivityID as ID , ActivityDescription & ' |. ' & (IIf([EmployeeControl].[Billable]= -1,'B','NB')) & ' |. ' &  AC_MinHours as Name FROM Activity "
                        Else
                            strSQL = "SELECT ActivityID  + ' |. ' + ActivityDescription + ' |. ' +  (CASE WHEN EC.Billable = '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' +  cast(AC_MinHours as varchar) as IDNAME, ActivityID as ID,  ActivityDescription + ' |. ' + (CASE WHEN EC.Billable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) as Name FROM Activity  "
                        End If
                        strSQL += " INNER JOIN (SELECT *  FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" + Session("gs_UserID") + "') EC ON Activity.ActivityID = EC.ControlID  "
                        strSQL = strSQL & " WHERE ([Activity].[IsInActive] = 0 Or [Activity].[IsInActive] Is Null)"
                    Else
                        ' Reset to "0" so a missing project or employee means no control rows.
                        str_Pv1 = 0
                        ' Project control rows are checked first. Employee control rows are
                        ' counted only when no project ID is given, and both require
                        ' projectcontrol.
                        If Not pProjectID = "" And projectcontrol = True Then
                            str_Pv1 = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ProjectControl WHERE ControlType= 2 AND ProjectID ='" & pProjectID & "';", CN)
                        ElseIf Not pEmployeeID = "" And projectcontrol = True Then
                            str_Pv1 = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID ='" & pEmployeeID & "';", CN)
                        End If
                        If str_Pv1 <> "0" Then
                            '--- Project Activity Control
                            If Not pProjectID = "" And projectcontrol = True Then
                                strSQL = ""
                                If pDataProvider.Equals("JET") Then
                                    strSQL = "SELECT ActivityID  & ' |. ' & ActivityDescription & ' |. ' & (IIf([ProjectControl].[Billable] =-1,'B','NB')) & ' |. ' &  AC_MinHours as IDNAME, ActivityID as ID , ActivityDescription & ' |. ' & (IIf([ProjectControl].[Billable] =-1,'B','NB')) & ' |. ' &  AC_MinHours as Name  "
                                Else
                                    strSQL = "SELECT ActivityID  + ' |. ' + ActivityDescription + ' |. ' +  (CASE WHEN PC.Billable = '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' +  cast(AC_MinHours as varchar) as IDNAME, ActivityID as ID,  ActivityDescription + ' |. ' + (CASE WHEN PC.Billable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) as Name  "
                                End If
                                strSQL += " FROM Activity INNER JOIN ( SELECT *  FROM ProjectControl WHERE  ControlType = 2 AND ProjectControl.ProjectID = '" & pProjectID & "' ) PC ON Activity.ActivityID = PC.ControlID "
                                strSQL = strSQL & " WHERE ([Activity].[IsInActive] = 0 Or [Activity].[IsInActive] Is Null) "
                            ElseIf Not pEmployeeID = "" And projectcontrol = True Then
                                strSQL = ""
                                If pDataProvider.Equals("JET") Then
                                    strSQL = "SELECT ActivityID  & ' |. ' & ActivityDescription & ' |. ' & (IIf([EmployeeControl].[Billable] =-1,'B','NB')) & ' |. ' &  AC_MinHours as IDNAME, ActivityID as ID , ActivityDescription & ' |. ' & (IIf([EmployeeControl].[Billable] =-1,'B','NB')) & ' |. ' &  AC_MinHours as Name  "
                                Else
                                    strSQL = "SELECT ActivityID  + ' |. ' + ActivityDescription + ' |. ' +  (CASE WHEN EC.Billable = '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' +  cast(AC_MinHours as varchar) as IDNAME, ActivityID as ID,  ActivityDescription + ' |. ' + (CASE WHEN EC.Billable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) as Name  "
                                End If
                                strSQL += " FROM Activity INNER JOIN ( SELECT *  FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & pEmployeeID & "' ) EC ON Activity.ActivityID = EC.ControlID "
                                strSQL = strSQL & " WHERE ([Activity].[IsInActive] = 0 Or [Activity].[IsInActive] Is Null) "
                            End If
                        ElseIf str_Pv1 = 0 And Not ls_BudgetID.Length = 0 And b_UseACfromBudgetOnly Then
                            Dim strAnd As String = " AND ((ActivityID IN (SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID = '" & ls_BudgetID & "')) OR " & _
                                                       "(ActivityID IN ( SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID WHERE BudgetActivity.BudgetID = '" & ls_BudgetID & "')))"

                            strSQL = strSQL & strAnd
                        End If
                    End If

                    ' ACTIVITY_FILTERS for pUserID apply only while the count is "0". They are
                    ' therefore skipped whenever control rows were found and on the security path.
                    If FiltersOn = True And str_Pv1 = "0" Then
                        Me.curr_Filterlist = gf_GetSettings(CN, "ACTIVITY_FILTERS", "", True, pUserID)
                        If curr_Filterlist <> "" Then
                            strSQL &= " AND ( ActivityID IN (" & curr_Filterlist & ")) "
                        End If
                    End If


                    ' When the FromPC query-string key is present, the activity groups that
                    ' contain an activity controlled on the project are appended. Each group row
                    ' gets "AGID |. Service |. IsGroup" as IDName and ID, and AGID as Name. No
                    ' ORDER BY is added in this form.
                    If Not Request.QueryString("FromPC") Is Nothing Then
                        'add A|Group to list of activityID
                        If pDataProvider = "JET" Then
                            strSQL += " UNION SELECT AGID  & ' |. '  & 'Service'  & ' |. ' &  'IsGroup' as IDName , " & _
                                        " AGID  & ' |. '  & 'Service'  & ' |. ' &  'IsGroup' AS ID, AGID as Name "
                            strSQL = strSQL + " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                            strSQL = strSQL + " WHERE (((ProjectControl.ProjectID)='" & pProjectID & "') AND ((ProjectControl.ControlType)=2))"
                        Else
                            strSQL += " UNION SELECT AGID  + ' |. '  + 'Service'  + ' |. ' +  'IsGroup' as IDName , " & _
                            " AGID  + ' |. '  + 'Service'  + ' |. ' +  'IsGroup' AS ID, AGID as Name "
                            strSQL = strSQL + " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                            strSQL = strSQL + " WHERE (((ProjectControl.ProjectID)='" & pProjectID & "') AND ((ProjectControl.ControlType)=2))"
                        End If
                    Else
                        ' Without FromPC the list is sorted by curr_SortOrder, defaulting to
                        ' ActivityID.
                        If curr_SortOrder = "" Then curr_SortOrder = "ActivityID"
                        strSQL = strSQL & " ORDER BY " & curr_SortOrder
                    End If
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "Expense"
                    ' The Expense list puts ID first, then IDNAME "ID |. description |. B or NB |.
                    ' cost |. markup |. R or NR", then Name without the ID. The WHERE below keeps
                    ' active expenses only.
                    If pDataProvider.Equals("JET") Then
                        strSQL = "SELECT [Expense].[ExpID] as ID, [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS IDNAME, [Expense].[ExpDescription] +' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS Name FROM Expense  "
                    Else
                        strSQL = "SELECT Expense.ExpID as ID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as IDNAME,Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as Name FROM Expense "
                    End If

                    strSQL = strSQL + " WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null)"
                    ' With security on, SkipEmployeeControl off and a user other than SUPERVISOR,
                    ' the list becomes the user's EmployeeControl type 3 expenses, with B/NB from
                    ' the control row. On this path str_Pv1 stays empty, so the filter step is
                    ' skipped.
                    If SkipEmployeeControl = False And Session("gb_SecurityOn") = True _
                    And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        strSQL = ""
                        If pDataProvider.Equals("JET") Then
                            strSQL = "SELECT [Expense].[ExpID] as ID, [Expense].[ExpID] & ' |. '& [Expense].[ExpDescription] & ' |. ' & (IIf([EmployeeControl].[Billable]= -1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]= -1,'R','NR')) AS IDNAME, [Expense].[ExpDescription] & ' |. ' & (IIf([EmployeeControl].[Billable]= -1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]= -1,'R','NR')) AS Name FROM Expense  "
                        Else
                            strSQL = "SELECT Expense.ExpID as ID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN EC.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as IDNAME,Expense.ExpDescription + ' |. ' + (CASE WHEN EC.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as Name FROM Expense "
                        End If
                        strSQL += " INNER JOIN (SELECT *  FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" + Session("gs_UserID") + "') EC ON Expense.ExpID = EC.ControlID  "
                        strSQL = strSQL & " WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null)"
                    Else
                        ' Reset to "0". The project count is taken first, and the employee count
                        ' only when no project ID is given.
                        str_Pv1 = 0

                        If Not pProjectID = "" And projectcontrol = True Then
                            str_Pv1 = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 3 AND ProjectID ='" & pProjectID & "';", CN)
                        ElseIf Not pEmployeeID = "" And projectcontrol = True Then
                            str_Pv1 = gf_ExecuteQueryScalar("SELECT Count(*) FROM EmployeeControl WHERE ControlType= 3 AND  EmployeeID ='" & pEmployeeID & "';", CN)
                        End If

                        ' A nonzero count rebuilds the list from the project's ProjectControl type
                        ' 3 rows (alias PC) or, without a project, from the employee's
                        ' EmployeeControl rows (alias EC). B/NB is taken from that control row.
                        If str_Pv1 <> "0" Then
                            If Not pProjectID = "" And projectcontrol = True Then
                                strSQL = ""
                                If pDataProvider.Equals("JET") Then
                                    strSQL = "SELECT [Expense].[ExpID] as ID, [Expense].[ExpID]& ' |. '& [Expense].[ExpDescription] & ' |. ' & (IIf([ProjectControl].[Billable]= -1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]= -1,'R','NR')) AS IDNAME, [Expense].[ExpDescription] & ' |. ' & (IIf([ProjectControl].[Billable]= -1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]= -1,'R','NR')) AS Name "
                                Else
                                    strSQL = "SELECT [Expense].[ExpID] as ID , ([Expense].[ExpID]  + ' |. ' + [Expense].[ExpDescription]  + ' |. '  + CASE WHEN([PC].[Billable]= -1) THEN 'B' ELSE 'NB' END + ' |. '  + CAST(ExpCost as varchar)  + ' |. '  +  CAST (ExpMarkUp as varchar)  + ' |. '  + CASE WHEN ([Expense].[Reimbursable]= -1) THEN 'R' ELSE 'NR' END ) AS IDNAME, ([Expense].[ExpDescription]  + ' |. '  + CASE WHEN([PC].[Billable]= -1) THEN 'B' ELSE 'NB' END  + ' |. '  + CAST(ExpCost as varchar) + ' |. '  +  CAST (ExpMarkUp as varchar)  + ' |. '  + CASE WHEN([Expense].[Reimbursable]= -1) THEN 'R' ELSE 'NR' END) AS Name "
                                End If
                                strSQL += " FROM Expense INNER JOIN ( SELECT *  FROM ProjectControl WHERE  ControlType = 3 AND ProjectControl.ProjectID = '" & pProjectID & "' ) PC ON Expense.ExpID = PC.ControlID "
                                strSQL = strSQL & " WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) "
                            ElseIf Not pEmployeeID = "" And projectcontrol = True Then
                                strSQL = ""
                                If pDataProvider.Equals("JET") Then
                                    strSQL = "SELECT [Expense].[ExpID] as ID, [Expense].[ExpID]& ' |. '& [Expense].[ExpDescription] & ' |. ' & (IIf([EmployeeControl].[Billable]= -1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]= -1,'R','NR')) AS IDNAME, [Expense].[ExpDescription] & ' |. ' & (IIf([EmployeeControl].[Billable]= -1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]= -1,'R','NR')) AS Name "
                                Else
                                    strSQL = "SELECT [Expense].[ExpID] as ID , ([Expense].[ExpID]  + ' |. ' + [Expense].[ExpDescription]  + ' |. '  + CASE WHEN([EC].[Billable]= -1) THEN 'B' ELSE 'NB' END + ' |. '  + CAST(ExpCost as varchar)  + ' |. '  +  CAST (ExpMarkUp as varchar)  + ' |. '  + CASE WHEN ([Expense].[Reimbursable]= -1) THEN 'R' ELSE 'NR' END ) AS IDNAME, ([Expense].[ExpDescription]  + ' |. '  + CASE WHEN([EC].[Billable]= -1) THEN 'B' ELSE 'NB' END  + ' |. '  + CAST(ExpCost as varchar) + ' |. '  +  CAST (ExpMarkUp as varchar)  + ' |. '  + CASE WHEN([Expense].[Reimbursable]= -1) THEN 'R' ELSE 'NR' END) AS Name "
                                End If
                                strSQL += " FROM Expense INNER JOIN ( SELECT *  FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & pEmployeeID & "' ) EC ON Expense.ExpID = EC.ControlID "
                                strSQL = strSQL & " WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) "
                            End If
                        ElseIf str_Pv1 = 0 And Not ls_BudgetID.Length = 0 And b_UseECfromBudgetOnly Then
                            Dim strAnd As String = " AND (( ExpID IN (SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID = '" & ls_BudgetID & "')) OR " & _
                                                    "(ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID WHERE BudgetExpense.BudgetID = '" & ls_BudgetID & "')))"


                            strSQL = strSQL & strAnd
                        End If
                    End If

                    ' EXPENSE_FILTERS for pUserID apply only while the control count is "0".
                    If FiltersOn = True And str_Pv1 = "0" Then
                        Me.curr_Filterlist = gf_GetSettings(CN, "EXPENSE_FILTERS", "", True, pUserID)
                        If curr_Filterlist <> "" Then
                            strSQL &= " AND ( ExpID IN (" & curr_Filterlist & ")) "
                        End If
                    End If

                    ' With FromPC present, the expense groups that contain an expense controlled
                    ' on the project are appended with UNION, labelled "XGID |. Expense |.
                    ' IsGroup". No ORDER BY is added.
                    If Not Request.QueryString("FromPC") Is Nothing Then
                        If pDataProvider = "JET" Then
                            strSQL += " UNION SELECT XGID  & ' |. '  & 'Expense'  & ' |. ' &  'IsGroup' as IDName , " & _
                            " XGID  & ' |. '  & 'Expense'  & ' |. ' &  'IsGroup' AS ID, XGID as Name "
                            strSQL = strSQL + " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.EXPID = ProjectControl.ControlID"
                            strSQL = strSQL + " WHERE (((ProjectControl.ProjectID)='" & pProjectID & "') AND ((ProjectControl.ControlType)=3))"
                        Else
                            strSQL += " UNION SELECT XGID  + ' |. '  + 'Expense'  + ' |. ' +  'IsGroup' as IDName , " & _
                            " XGID  + ' |. '  + 'Expense'  + ' |. ' +  'IsGroup' AS ID, XGID as Name "
                            strSQL = strSQL + " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.EXPID = ProjectControl.ControlID"
                            strSQL = strSQL + " WHERE (((ProjectControl.ProjectID)='" & pProjectID & "') AND ((ProjectControl.ControlType)=3))"
                        End If
                    Else
                        ' Without FromPC the list is sorted by curr_SortOrder, defaulting to
                        ' ExpID.
                        If curr_SortOrder = "" Then curr_SortOrder = "ExpID"
                        strSQL = strSQL & " ORDER BY " & curr_SortOrder
                    End If
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "Client"
                    ' The Client list builds IDNAME as "ClientID |. company". A Null company
                    ' becomes an empty string, through IIF/ISNULL on JET and ISNULL elsewhere.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQL = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS IDNAME,Client.ClientID as ID,ClientCompany as Name FROM Client "
                    Else
                        strSQL = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS IDNAME,Client.ClientID as ID,ClientCompany as Name FROM Client "
                    End If
                    ' When clientRule is False the query is replaced. It lists distinct clients
                    ' that have a project whose EmployeeID is the session user and whose status is
                    ' not Main. This form adds no saved filter, no active-only test and no ORDER
                    ' BY.
                    If clientRule = False Then
                        If pDataProvider = "JET" Then
                            strSQL = "SELECT DISTINCT(Client.ClientID & ' |. ' & Client.ClientCompany)  as IDNAME,Client.ClientID as ID, ClientCompany as Name"
                        Else
                            strSQL = "SELECT DISTINCT(Client.ClientID + ' |. ' + Client.ClientCompany)  as IDNAME,Client.ClientID as ID,ClientCompany as Name "
                        End If
                        strSQL &= " FROM Client INNER JOIN Project ON Client.ClientID = Project.ClientID  "
                        ' The security join keeps only clients that have at least one project on
                        ' the session user's EmployeeControl type 1 rows.
                        If SkipEmployeeControl = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            strSQL += " INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                            strSQL += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                            strSQL += "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 "
                            strSQL += "ON Project.ProjectID = EC2.ControlID) EC "
                            strSQL += "ON Client.ClientID = EC.ClientID "
                        End If
                        strSQL &= " WHERE Project.EmployeeID ='" & Session("gs_UserID").ToString & "' AND Project.ProjectStatus <> 'Main' "
                    Else
                        If SkipEmployeeControl = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            strSQL += " INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                            strSQL += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                            strSQL += "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 "
                            strSQL += "ON Project.ProjectID = EC2.ControlID) EC "
                            strSQL += "ON Client.ClientID = EC.ClientID "
                        End If
                        ' The base query has no WHERE yet. The filter list and the
                        ' ShowActiveClientsOnly=yes test decide which of them opens it. With both,
                        ' the result is "WHERE ClientID IN(...) AND status <> 'Inactive'"; with
                        ' only the active test, "WHERE status <> 'Inactive'"; with neither, there
                        ' is no WHERE.
                        If FiltersOn Then
                            Me.curr_Filterlist = gf_GetSettings(CN, "CLIENT_FILTERS", "", True, pUserID)
                            If curr_Filterlist <> "" Then
                                strSQL &= " WHERE (Client.ClientID IN(" & curr_Filterlist & ")) "
                                'Add filter for Active client only
                                If Request.QueryString("ShowActiveClientsOnly") = "yes" Then
                                    strSQL &= " AND status <> 'Inactive' "
                                End If
                            ElseIf Request.QueryString("ShowActiveClientsOnly") = "yes" Then
                                strSQL &= " WHERE status <> 'Inactive' "
                            End If
                        Else
                            If Request.QueryString("ShowActiveClientsOnly") = "yes" Then
                                strSQL &= " WHERE status <> 'Inactive' "
                            End If
                        End If
                        ' The sort column is qualified with the Client table; an empty sort gives
                        ' "ORDER BY Client.ClientID;".
                        If curr_SortOrder = "" Then curr_SortOrder = "ClientID"
                        strSQL &= "ORDER BY Client." & curr_SortOrder & ";"
                    End If
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "EG"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' The group lists (EG, AG, PG, CG, ExG) read their group table unfiltered,
                        ' as "GID |. name" with a Null name shown as empty text.
                        strSQL = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS IDNAME,EGID as ID,EGName as Name FROM EmployeeGroup  "
                    Else
                        strSQL = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS IDNAME,EGID as ID,EGName as Name FROM EmployeeGroup  "
                    End If
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("lstsSQL") = strSQL
                    Session("ListTble") = dt
                    Return dt
                Case "AG"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQL = "SELECT AGID + ' |. ' + IIF(ISNULL(AGDesc),'',AGDesc) AS IDNAME,AGID as ID,AGDesc as Name FROM ActivityGroup  "
                    Else
                        strSQL = "SELECT AGID + ' |. ' + ISNULL(AGDesc,'') AS IDNAME,AGID as ID,AGDesc as Name FROM ActivityGroup  "
                    End If
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Session("lstsSQL") = strSQL
                    Return dt
                Case "PG"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS IDNAME,PGID as ID,PGName as Name FROM ProjectGroup  "
                    Else
                        strSQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS IDNAME,PGID as ID,PGName as Name FROM ProjectGroup  "
                    End If
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Session("lstsSQL") = strSQL
                    Return dt
                Case "CG"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQL = "SELECT CGID + ' |. ' + IIF(ISNULL(CGName),'',CGName) AS IDNAME,CGID as ID,CGName as Name FROM ClientGroup  "
                    Else
                        strSQL = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS IDNAME,CGID as ID,CGName as Name FROM ClientGroup  "
                    End If
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Session("lstsSQL") = strSQL
                    Return dt
                Case "ExG"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQL = "SELECT XGID + ' |. ' + IIF(ISNULL(XGName),'',XGName) AS IDNAME,XGID as ID,XGName as Name FROM ExpenseGroup  "
                    Else
                        strSQL = "SELECT XGID + ' |. ' + ISNULL(XGName,'') AS IDNAME,XGID as ID,XGName as Name FROM ExpenseGroup  "
                    End If
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Session("lstsSQL") = strSQL
                    Return dt
                Case "INVNUM"
                    ' Lists invoice numbers with their largest ProjectID as Name. GROUP BY
                    ' collapses the rows to one per invoice number.
                    strSQL = "SELECT DISTINCT TransactionInvNum as IDNAME, TransactionInvNum as ID, MAX(TransactionTable.ProjectID) as Name  FROM TransactionTable "

                    ' Unless SkipEmployeeControl is set, the transactions are limited to projects
                    ' on the session user's EmployeeControl type 1 rows.
                    If SkipEmployeeControl = False Then
                        strSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                        strSQL += " ON TransactionTable.ProjectID = EC.ControlID "
                    End If
                    ' Draft rows are excluded: isDraft must be Null or 0.
                    strSQL += " WHERE (isDraft IS NULL OR isDraft = 0) GROUP BY TransactionInvNum"
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Session("lstsSQL") = strSQL
                    Return dt

                Case "PARENTPROJECT"
                    ' This case tests for "SQL" rather than "JET". Any other provider value gets
                    ' the & form, and coalesce turns a Null project name into empty text.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        strSQL = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'')  AS IDNAME, ProjectID AS ID, ProjectName AS Name FROM Project "
                    Else
                        strSQL = "SELECT ProjectID & ' |. ' &  ProjectName  AS IDNAME, ProjectID AS ID, ProjectName AS Name   FROM Project "
                    End If
                    If SkipEmployeeControl = False Then
                        strSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                        strSQL += " ON Project.ProjectID = EC.ControlID "
                    End If
                    ' Parent candidates are projects whose status is not Inactive.
                    strSQL += " WHERE ( ProjectStatus <> 'Inactive') "
                    ' Unless AllowReadUpdateDeleteAll_Proj is set or the user is SUPERVISOR, only
                    ' projects whose EmployeeID is the session user are listed.
                    If Session("AllowReadUpdateDeleteAll_Proj") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                        strSQL += " AND EmployeeID='" & Session("gs_UserID") & "'"
                    End If
                    strSQL += "  ORDER BY ProjectID;"
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Session("lstsSQL") = strSQL
                    Return dt

                Case "Client Contact"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Client contacts are shown as "CliConID |. company", with a Null company
                        ' turned into empty text.
                        strSQL = "SELECT  CliConID + ' |. ' + IIF(ISNULL(CliConCompany),'',CliConCompany) AS IDNAME, CliConID AS ID,CliConCompany as Name"
                    Else
                        strSQL = "SELECT  CliConID + ' |. ' + ISNULL(CliConCompany,'') AS IDNAME,CliConID as ID, CliConCompany as Name "
                    End If
                    strSQL += " FROM ClientContact "
                    ' The security join keeps contacts whose client has a project on the session
                    ' user's EmployeeControl type 1 rows.
                    If SkipEmployeeControl = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        strSQL += "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                        strSQL += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 and EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 "
                        strSQL += "ON Project.ProjectID = EC2.ControlID) EC "
                        strSQL += "ON ClientContact.ClientID = EC.ClientID "
                    End If
                    ' CLIENT_FILTERS are read on every call here, but the clause is added only
                    ' with FiltersOn and a non-empty list. No ORDER BY is added.
                    Me.curr_Filterlist = gf_GetSettings(CN, "CLIENT_FILTERS", "", True, pUserID)
                    If FiltersOn AndAlso Not curr_Filterlist = "" Then strSQL += " WHERE ClientContact.ClientID IN(" & curr_Filterlist & ");"

                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "SFS" 'Schedule Fee Schedule List
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Schedule fee schedules: FeeSchedule rows whose status is not InActive.
                        strSQL = "SELECT FSID + ' |. ' + IIF(ISNULL(FSNAME),'',FSNAME) AS IDNAME,FSID AS ID, FSName as Name FROM FeeSchedule where status <> 'InActive'"
                    Else
                        strSQL = "SELECT FSID + ' |. ' + ISNULL(FSNAME,'') AS IDNAME,FSID as ID,FSName as name FROM FeeSchedule where status <> 'InActive'"
                    End If
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "EFS" 'Expense Fee Schedule List
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Expense fee schedules: FeeScheduleExp rows whose status is not InActive.
                        strSQL = "SELECT FSExpID + ' |. ' + IIF(ISNULL(FSNAME),'',FSNAME) AS IDNAME,FSExpID AS ID, FSName as Name FROM FeeScheduleExp where status <> 'InActive'"
                    Else
                        strSQL = "SELECT FSExpID + ' |. ' + ISNULL(FSNAME,'') AS IDNAME,FSExpID as ID,FSName as name FROM FeeScheduleExp where status <> 'InActive'"
                    End If
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "Budget"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Budgets are Budget rows with IsEstimate = 0 whose status is not
                        ' InActive. Name is "BudgetID |. Status".
                        strSQL = "SELECT BudgetID + ' |. ' + IIF(ISNULL(status),'',status) AS IDNAME,BudgetID AS ID,BudgetID + ' |. ' + Status AS name FROM Budget where IsEstimate=0 and status <> 'InActive'"
                    Else
                        strSQL = "SELECT BudgetID + ' |. ' + ISNULL(status,'') AS IDNAME,BudgetID as ID ,BudgetID + ' |. ' + Status AS name FROM Budget where IsEstimate=0 and status <> 'InActive'"
                    End If
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "Estimate"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Estimates come from the same table with IsEstimate = -1.
                        strSQL = "SELECT BudgetID + ' |. ' + IIF(ISNULL(status),'',status) AS IDNAME,BudgetID AS ID, BudgetID + ' |. ' + Status AS name FROM Budget where IsEstimate=-1 and status <> 'InActive'"
                    Else
                        strSQL = "SELECT BudgetID + ' |. ' + ISNULL(status,'') AS IDNAME,BudgetID AS ID,BudgetID + ' |. ' + Status AS name FROM Budget where IsEstimate=-1 and status <> 'InActive'"
                    End If
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "WebUsers"
                    If pDataProvider.Equals("JET") Then
                        ' Both branches select EmployeeID from WebUsers into all three columns.
                        strSQL = "select EmployeeID as IDNAME,EmployeeID as ID,EmployeeID AS name from WebUsers  "
                    Else
                        strSQL = "select EmployeeID as IDNAME,EmployeeID as ID,EmployeeID AS name from WebUsers "
                    End If
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "POActExp"
                    'since Activities and Expenses are same items so use same group
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' POActExp combines activities and expenses in one list. A row such as
                        ' activity A1 "Design" with a Null cost rate reads "A1 |. Design |.
                        ' Service |. 0". JET uses iif/isnull, and other providers use
                        ' CONVERT(VARCHAR(40), ISNULL(..., 0)).
                        strSQL = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. '  & 'Service'  & ' |. '  & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) as IDNAME,Activity.ActivityID AS ID," & _
                                 "Activity.ActivityID & ' |. ' & 'Service' & ' |. ' & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) AS Name FROM Activity "
                    Else
                        strSQL = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + 'Service' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) as IDNAME,Activity.ActivityID AS ID," & _
                                      "Activity.ActivityID + ' |. ' + 'Service' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) AS Name FROM Activity  "
                    End If
                    ' Under security, activities are limited to the session user's EmployeeControl
                    ' type 2 rows. Inactive activities (IsInActive -1) are dropped in both forms.
                    If SkipEmployeeControl = False And Session("gb_SecurityOn") = True _
                    And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        strSQL += " INNER JOIN EmployeeControl ON Activity.ActivityID= EmployeeControl.ControlID "
                        strSQL += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=2) "
                        strSQL += "AND (Activity.IsInActive<>-1)"
                    Else
                        strSQL += "WHERE (Activity.IsInActive<>-1) "
                    End If
                    ' The ACTIVITY_FILTERS clause is added before UNION, so it narrows only the
                    ' activity half.
                    If FiltersOn = True Then
                        Me.curr_Filterlist = gf_GetSettings(CN, "ACTIVITY_FILTERS", "", True, pUserID)
                        If curr_Filterlist <> "" Then
                            strSQL &= "AND (ActivityID IN(" & curr_Filterlist & ")) "
                        End If
                    End If
                    ' UNION joins the two halves and also removes duplicate rows.
                    strSQL += " UNION "
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' The expense half uses the same layout, with "Expense" as the kind and
                        ' ExpCost, or 0 when Null, as the amount.
                        strSQL += "SELECT Expense.ExpID &  ' |. ' & Expense.ExpDescription &  ' |. ' & 'Expense' & ' |. ' & iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS IDNAME,Expense.ExpID AS ID," & _
                                  "Expense.ExpID & ' |. ' & 'Expense' & ' |. ' & iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS Name FROM Expense "
                    Else
                        strSQL += "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + 'Expense' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS IDNAME,Expense.ExpID AS ID," & _
                                  "Expense.ExpID + ' |. ' + 'Expense' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS Name FROM Expense "
                    End If

                    ' Under security, expenses are limited to the user's EmployeeControl type 3
                    ' rows, and inactive expenses are dropped in both forms.
                    If SkipEmployeeControl = False And Session("gb_SecurityOn") = True _
                    And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        strSQL += " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
                        strSQL += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=3) "
                        strSQL += "AND  (Expense.IsInActive<>-1) "
                    Else
                        strSQL += "WHERE (Expense.IsInActive<>-1)"
                    End If
                    ' The EXPENSE_FILTERS clause follows the expense half, so it narrows only
                    ' expenses.
                    If FiltersOn = True Then
                        Me.curr_Filterlist = gf_GetSettings(CN, "EXPENSE_FILTERS", "", True, pUserID)
                        If curr_Filterlist <> "" Then
                            strSQL &= " AND (ExpID IN(" & curr_Filterlist & ")) "
                        End If
                    End If
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "PONumbers"

                    ' With ReceivePOS=true, the list holds active purchase orders with at least
                    ' one detail line still open. Units 10 with 4 received leaves 6 > 0, so the PO
                    ' is included. A line with no receipts gives a Null difference, which is also
                    ' included.
                    If Request.QueryString("ReceivePOS") = "true" Then
                        strSQL = "SELECT PONumber as IDNAME,PONumber AS ID, PONumber + ' |. ' + VendorID as Name FROM PurchaseOrder WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID IN " & _
                        " (SELECT PurchaseOrderDetail.POID  FROM PurchaseOrderDetail LEFT JOIN  (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON  PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID   WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"
                        ' ToString is called on ReceivePOSAll, so that key has to be present
                        ' whenever ReceivePOS is true. "True" adds the remaining active POs
                        ' through the NOT IN form.
                        If Request.QueryString("ReceivePOSAll").ToString = "True" Then
                            strSQL = strSQL + " Union "
                            strSQL = strSQL + "SELECT PONumber as IDNAME,PONumber AS ID, PONumber + ' |. ' + VendorID as Name FROM PurchaseOrder WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID NOT IN " & _
                            " (SELECT PurchaseOrderDetail.POID  FROM PurchaseOrderDetail LEFT JOIN  (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON  PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID   WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"
                        End If

                    Else
                        ' Without ReceivePOS, every purchase order is listed, ordered by PONumber.
                        strSQL = "SELECT PONumber as IDNAME, PONumber AS ID, PONumber + ' |. ' + VendorID as Name FROM PurchaseOrder order by PONumber "
                    End If


                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "VBNumbers"
                    ' Vendor bills are listed by BillNumber, with VendorID as Name.
                    strSQL = "SELECT  BillNumber as IDNAME , BillNumber AS ID,  VendorID as Name FROM VendorBill order by BillNumber "
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                    Session("ListTble") = dt
                    Return dt

                Case "Billing Schedule Project"
                    ' The billing schedule project list uses the same "ID |. name" layout as the
                    ' Project case.
                    If pDataProvider = "JET" Then
                        strSQL = "SELECT  ProjectID  & ' |. ' & ProjectName as IDNAME, ProjectID as ID, ProjectName as Name FROM Project "
                    Else
                        strSQL = "SELECT  ProjectID  + ' |. ' +  ProjectName as IDNAME, ProjectID as ID, ProjectName as Name FROM Project "
                    End If
                    ' Unless SkipEmployeeControl is set, the list is limited to projects on the
                    ' session user's EmployeeControl type 1 rows.
                    If SkipEmployeeControl = False Then
                        strSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                        strSQL += " ON Project.ProjectID = EC.ControlID "
                    End If
                    ' The three recurring contract types and the Main and Inactive statuses are
                    ' excluded.
                    strSQL += "WHERE  (ProjectConType <> 'Recurring') AND (ProjectStatus <> 'Main') AND (ProjectConType <> 'Recurring With Cap') And (ProjectStatus <> 'Inactive') And (ProjectConType <> 'Recurring + Expense') "


                    ' Saved project filters have one trailing comma trimmed and are added inside
                    ' IN( ) when the list is not empty.
                    If FiltersOn = True Then
                        Me.curr_Filterlist = gf_GetSettings(CN, "PROJ_FILTERS", "", True, pUserID)
                        If curr_Filterlist.EndsWith(",") Then
                            curr_Filterlist = curr_Filterlist.Substring(0, curr_Filterlist.Length - 1)
                        End If
                        If curr_Filterlist <> "" Then
                            strSQL &= "AND (Project.ProjectID IN(" & curr_Filterlist & ")) "
                        End If
                    End If

                    If curr_SortOrder = "" Then curr_SortOrder = "ProjectID"
                    Dim SortOrder2 As String = curr_SortOrder
                    ' The sort is swapped to the ID/Name aliases under the same conditions as the
                    ' Project case, then restored after the query.
                    If SkipEmployeeControl = True AndAlso Session("UseProjectCtrl") = True And Not pEmployeeID = "" Then
                        If curr_SortOrder = "ProjectID" Then curr_SortOrder = "ID"
                        If curr_SortOrder = "ProjectName" Then curr_SortOrder = "Name"
                    End If
                    strSQL += "ORDER BY " & curr_SortOrder & ";"
                    Session("lstsSQL") = strSQL
                    dt = gf_GetDataTable(CN, strSQL, 0, PageSize, MaxRecords, True)
                    curr_SortOrder = SortOrder2
                    Session("ListTble") = dt
                    Return dt

                Case "Time Expense Item"  '676
                    ' From here on, each case only sets strSQL and relies on the shared tail. This
                    ' one unions active activities and expenses into ID, NAME and IDNAME, sorted
                    ' by ID. Under security, each half is limited to the user's EmployeeControl
                    ' rows of type 2 or 3.
                    If SkipEmployeeControl = False And Session("gb_SecurityOn") = True _
                       And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        'ACTIVITY ID
                        strSQL = "SELECT ActivityID AS ID,ActivityDescription AS NAME,ActivityID + ' |. ' + ActivityDescription AS IDNAME FROM Activity "
                        strSQL += " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                        strSQL &= " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=2)) "
                        strSQL += " AND (isInActive = 0 OR isInActive IS NULL) "
                        strSQL &= " UNION "
                        'EXPENSE ID
                        strSQL &= "SELECT ExpID AS ID, ExpDescription AS NAME,ExpID + ' |. ' +  ExpDescription AS IDNAME FROM Expense "
                        strSQL += " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                        strSQL &= " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=3)) "
                        strSQL += " AND (isInActive = 0 OR isInActive IS NULL) "
                        strSQL += " ORDER BY ID;"
                    Else
                        'ACTIVITY ID
                        strSQL = "SELECT ActivityID AS ID, ActivityDescription as NAME,ActivityID +' |. ' + ActivityDescription AS IDNAME FROM Activity WHERE (isInActive=0 OR isInActive IS NULL) "
                        strSQL &= "UNION "
                        'EXPENSE ID
                        strSQL &= "SELECT ExpID  AS ID , ExpDescription as NAME,ExpID + ' |. ' + ExpDescription AS IDNAME FROM Expense WHERE (isInActive=0 OR isInActive IS NULL) ORDER BY ID;"
                    End If

                ' Active activities as ID, NAME and IDNAME. Under security they are limited to the
                ' user's EmployeeControl type 2 rows.
                Case "Activity ID", "Time Entry Activity ID"
                    'ACTIVITY ID
                    If SkipEmployeeControl = False And Session("gb_SecurityOn") = True _
                       And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        strSQL = "SELECT ActivityID AS ID,ActivityDescription AS NAME,ActivityID +' |. ' + ActivityDescription AS IDNAME FROM Activity "
                        strSQL += " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                        strSQL &= " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=2)) "
                        strSQL += " AND (isInActive = 0 OR isInActive IS NULL) "
                        strSQL += " ORDER BY ActivityID "
                    Else
                        strSQL = "SELECT ActivityID AS ID ,ActivityDescription AS NAME,ActivityID + ' |. ' + ActivityDescription AS IDNAME FROM Activity WHERE (isInActive=0 OR isInActive IS NULL) ORDER BY ActivityID;"
                    End If

                Case "Activity Group"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Activity groups, with a Null description shown as empty text, ordered by
                        ' AGID.
                        strSQL = "SELECT AGID AS ID,IIF(ISNULL(AGDesc),'',AGDesc) AS NAME, AGID +' |. ' + IIF(ISNULL(AGDesc),'',AGDesc) AS IDNAME FROM ActivityGroup ORDER BY AGID;"
                    Else
                        strSQL = "SELECT AGID AS ID,ISNULL(AGDesc,'') AS NAME, AGID +' |. ' + ISNULL(AGDesc,'') AS IDNAME FROM ActivityGroup ORDER BY AGID;"
                    End If
                Case "Budget ID", "Project Budget ID"
                    ' Every budget row, estimates included, with BudgetGroupDesc as NAME.
                    strSQL = "SELECT BudgetID AS ID,BudgetGroupDesc AS NAME,BudgetID +' |. ' + BudgetGroupDesc AS IDNAME FROM Budget ORDER BY BudgetID;"
                Case "Client ID", "Payment Client ID", "Project Client ID"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Every client, with a Null company shown as empty text.
                        strSQL = "SELECT ClientID AS ID,IIF(ISNULL(ClientCompany),'',ClientCompany) AS NAME,ClientID + ' |. ' +  IIF(ISNULL(ClientCompany),'',ClientCompany) AS IDNAME FROM Client ORDER BY ClientID;"
                    Else
                        strSQL = "SELECT ClientID AS ID,ISNULL(ClientCompany,'') AS NAME,ClientID + ' |. ' +  ISNULL(ClientCompany,'') AS IDNAME FROM Client ORDER BY ClientID;"
                    End If
                Case "Client Zip Code"
                    ' DISTINCT applies to the zip and ClientID pair, so a zip shared by two
                    ' clients appears twice. Null and empty zips are excluded.
                    strSQL = "SELECT DISTINCT ClientZip AS ID,ClientID AS NAME,ClientZip + ' |. ' + ClientID AS IDNAME FROM Client WHERE ClientZip IS NOT NULL AND ClientZip <> '' ORDER BY ClientZip;"
                Case "Client Group"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Client groups, with a Null name shown as empty text.
                        strSQL = "SELECT CGID AS ID,IIF(ISNULL(CGName),'',CGName) AS NAME,CGID + ' |. ' +  IIF(ISNULL(CGName),'',CGName) AS IDNAME FROM ClientGroup ORDER BY CGID;"
                    Else
                        strSQL = "SELECT CGID AS ID,ISNULL(CGName,'') AS NAME,CGID + ' |. ' +  ISNULL(CGName,'') AS IDNAME FROM ClientGroup ORDER BY CGID;"
                    End If
                Case "Employee ID", "Exp Log Employee ID", "Project Manager", "Time Entry Employee ID", "Time Expense Employee ID"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Every employee with last name as NAME; no status or IsSub test is
                        ' applied here.
                        strSQL = "SELECT EmployeeID AS ID,EmployeeID + ' |. ' +  IIF(ISNULL(EmpLName),'',EmpLName) AS IDNAME,IIF(ISNULL(EmpLName),'',EmpLName) AS NAME FROM Employee ORDER BY EmployeeID;"
                    Else
                        strSQL = "SELECT EmployeeID AS ID,EmployeeID + ' |. ' +  ISNULL(EmpLName,'') AS IDNAME,ISNULL(EmpLName,'') AS NAME FROM Employee ORDER BY EmployeeID;"
                    End If
                Case "Employee Department"
                    ' Distinct non-Null departments, with an empty NAME and " |. " appended in
                    ' IDNAME.
                    strSQL = "SELECT DISTINCT EmpDepartment AS ID,'' AS NAME,EmpDepartment + ' |. ' + '' AS IDNAME  FROM Employee WHERE EmpDepartment IS NOT NULL ORDER BY EmpDepartment;"
                Case "Employee Title"
                    ' Distinct non-Null titles in the same ID / empty NAME layout.
                    strSQL = "SELECT DISTINCT EmpTitle AS ID,EmpTitle + ' |. ' + '' AS IDNAME,'' AS NAME FROM Employee EmpTitle WHERE EmpTitle IS NOT NULL ORDER BY EmpTitle"
                Case "Employee Group"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Employee groups, with a Null name shown as empty text.
                        strSQL = "SELECT EGID AS ID,IIF(ISNULL(EGName),'',EGName) AS NAME,EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS IDNAME FROM EmployeeGroup ORDER BY EGID;"
                    Else
                        strSQL = "SELECT EGID AS ID,ISNULL(EGName,'') AS NAME,EGID + ' |. ' + ISNULL(EGName,'') AS IDNAME FROM EmployeeGroup ORDER BY EGID;"
                    End If
                Case "Expense ID", "Exp Log Expense ID"
                    ' Expenses, limited under security to the user's EmployeeControl type 3 rows;
                    ' no active test is applied.
                    If SkipEmployeeControl = False And Session("gb_SecurityOn") = True _
                       And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        strSQL = "SELECT ExpID AS ID,ExpDescription AS NAME,ExpID + ' |. ' + ExpDescription AS IDNAME FROM Expense "
                        strSQL += " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                        strSQL &= " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=3)) "
                        strSQL += " ORDER BY ExpID "
                    Else
                        strSQL = "SELECT ExpID AS ID,ExpDescription AS NAME,ExpID + ' |. ' + ExpDescription AS IDNAME FROM Expense ORDER BY ExpID;"
                    End If

                Case "Expense Group"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Expense groups, with a Null name shown as empty text.
                        strSQL = "SELECT XGID AS ID,IIF(ISNULL(XGName),'',XGName) AS NAME,XGID + ' |. ' + IIF(ISNULL(XGName),'',XGName) AS IDNAME FROM ExpenseGroup ORDER BY XGID;"
                    Else
                        strSQL = "SELECT XGID AS ID,ISNULL(XGName,'') AS NAME,XGID + ' |. ' + ISNULL(XGName,'') AS IDNAME FROM ExpenseGroup ORDER BY XGID;"
                    End If

                Case "Exp Log Expense ID"
                    strSQL = "SELECT ExpID AS ID,ExpDescription  AS NAME,ExpID + ' |. ' +  ExpDescription AS IDNAME FROM Expense ORDER BY ExpID;"
                Case "Exp Log Project ID", "Project ID", "Time Entry Project ID", "Transaction Project ID", "Project ID (PC)", "Time Expense Project ID"

                    ' Under security, projects are limited to the user's EmployeeControl type 1
                    ' rows. Otherwise every project is listed, ordered by ProjectID.
                    If SkipEmployeeControl = False And Session("gb_SecurityOn") = True _
                       And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        strSQL = "SELECT ProjectID AS ID,ProjectName AS NAME,ProjectID  + ' |. ' + ProjectName AS IDNAME "
                        strSQL += "FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID "
                        strSQL &= " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=1) "
                    Else
                        strSQL = "SELECT ProjectID AS ID,ProjectName AS NAME,ProjectID  + ' |. ' + ProjectName AS IDNAME  FROM Project ORDER BY ProjectID;"
                    End If

                Case "Parent Project ID"
                    ' Only projects that are not phases qualify as parents: ProjectIsPhase must be
                    ' 0 or Null.
                    strSQL = "SELECT ProjectID AS ID,ProjectName AS NAME,ProjectID  + ' |. ' +  ProjectName AS IDNAME FROM Project WHERE (ProjectIsPhase = 0 OR ProjectIsPhase IS NULL) ORDER BY ProjectID;"
                Case "Fee Schedule ID", "Project Fee Schedule"
                    ' Fee schedules whose status is Null or Active.
                    strSQL = "SELECT FSID AS ID,FSName AS NAME,FSID + ' |. ' + FSName AS IDNAME FROM FeeSchedule  WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
                Case "Payment ID"
                    ' Payments with ClientID as NAME.
                    strSQL = "SELECT PayID AS ID,PayID + ' |. ' + ClientID AS IDNAME,ClientID AS NAME FROM Payment ORDER BY PayID;"
                Case "Payment Retainer"
                    ' Distinct non-Null retainer values.
                    strSQL = "SELECT DISTINCT PayRetainer AS ID,'' AS NAME,PayRetainer + ' |. ' + '' AS IDNAME FROM Payment WHERE PayRetainer IS NOT NULL ORDER BY PayRetainer;"
                Case "Project Contract Type"
                    ' Distinct non-Null contract types.
                    strSQL = "SELECT DISTINCT ProjectConType AS ID,'' AS NAME,ProjectConType + ' |. ' + '' AS IDNAME FROM Project WHERE ProjectConType IS NOT NULL ORDER BY ProjectConType;"
                Case "Project Status"
                    ' Distinct non-Null project statuses.
                    strSQL = "SELECT DISTINCT ProjectStatus AS ID,'' AS NAME,ProjectStatus + ' |. ' + '' AS IDNAME FROM Project WHERE ProjectStatus IS NOT NULL ORDER BY ProjectStatus;"
                Case "Project Group"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' Project groups, with a Null name shown as empty text.
                        strSQL = "SELECT PGID AS ID,PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS IDNAME,IIF(ISNULL(PGName),'',PGName) AS NAME FROM ProjectGroup ORDER BY PGID;"
                    Else
                        strSQL = "SELECT PGID AS ID,PGID + ' |. ' + ISNULL(PGName,'') AS IDNAME,ISNULL(PGName,'') AS NAME FROM ProjectGroup ORDER BY PGID;"
                    End If
                Case "Time Expense Approval Status"
                    ' Distinct non-Null approval statuses, with no ORDER BY.
                    strSQL = "SELECT DISTINCT TimeExpense.ApprovalStatus AS ID,'' AS NAME,TimeExpense.ApprovalStatus + ' |. ' + '' AS IDNAME FROM TimeExpense WHERE TimeExpense.ApprovalStatus IS NOT NULL;"
                Case "Transaction Inv Num"
                    ' Distinct invoice numbers found in transactions.
                    strSQL = "SELECT DISTINCT TransactionInvNum AS ID,'' AS NAME,TransactionInvNum + ' |. ' + '' AS IDNAME FROM TransactionTable WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
                Case "Transaction Pay ID"
                    ' Distinct payment IDs found in transactions.
                    strSQL = "SELECT DISTINCT PayID AS ID ,'' AS NAME,PayID + ' |. ' + '' AS IDNAME FROM TransactionTable WHERE PayID IS NOT NULL ORDER BY PayID;"
                Case "Employee Other1", "Employee Other2", "Employee Other3", "Employee Other4", "Employee Other5"
                    ' The column comes from the last character of the case name, so "Employee
                    ' Other3" gives EmpOther3. Null and empty values are excluded.
                    Dim sSearch As String = "EmpOther" & pTableName.Substring(pTableName.Length - 1, 1) 'last character
                    strSQL = "SELECT DISTINCT " & sSearch & " AS ID,'' AS NAME," & sSearch & "  + ' |. ' + '' AS IDNAME FROM Employee "
                    strSQL &= "WHERE (" & sSearch & " IS NOT NULL) "
                    strSQL &= "AND (" & sSearch & " <> '');"
                Case "Client Other1", "Client Other2", "Client Other3", "Client Other4", "Client Other5"
                    ' "Client Other4" gives ClientOther4.
                    Dim sSearch As String = "ClientOther" & pTableName.Substring(pTableName.Length - 1, 1) 'last character
                    strSQL = "SELECT DISTINCT " & sSearch & " AS ID,'' AS NAME," & sSearch & "+ ' |. ' + '' AS IDNAME FROM Client "
                    strSQL &= "WHERE (" & sSearch & " IS NOT NULL) "
                    strSQL &= "AND (" & sSearch & " <> '');"
                Case "Project Other1", "Project Other2", "Project Other3", "Project Other4", "Project Other5", "Project Other6", "Project Other7"
                    ' Seven project fields are accepted, so "Project Other7" gives ProjectOther7.
                    Dim sSearch As String = "ProjectOther" & pTableName.Substring(pTableName.Length - 1, 1) 'last character
                    strSQL = "SELECT DISTINCT " & sSearch & " AS ID,'' AS NAME," & sSearch & " + ' |. ' + '' AS IDNAME FROM Project "
                    strSQL &= "WHERE (" & sSearch & " IS NOT NULL) "
                    strSQL &= "AND (" & sSearch & " <> '');"
                Case "Time Expense Bill Rate"
                    If pDataProvider = "JET" Then
                        ' Rates are turned into text so they can be concatenated and used as
                        ' string IDs. Sorting is therefore textual, so "10" sorts before "9.5".
                        strSQL = "SELECT DISTINCT Cstr(TEBillRate) AS ID,'' AS NAME,Cstr(TEBillRate) + ' |. ' + '' AS IDNAME FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY Cstr(TEBillRate);"
                    Else
                        strSQL = "SELECT DISTINCT CAST(TEBillRate AS Varchar) AS ID,'' AS NAME,CAST(TEBillRate AS Varchar) + ' |. ' + '' AS IDNAME FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY CAST(TEBillRate AS Varchar);"
                    End If
                Case "Time Expense Cost Rate"
                    If pDataProvider = "JET" Then
                        ' The cost rate list follows the same text conversion and ordering as the
                        ' bill rate list.
                        strSQL = "SELECT DISTINCT Cstr(TECostRate) AS ID,'' AS NAME,Cstr(TECostRate) + ' |. ' + '' AS IDNAME FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY Cstr(TECostRate);"
                    Else
                        strSQL = "SELECT DISTINCT CAST(TECostRate AS Varchar) AS ID,'' AS NAME,CAST(TECostRate AS Varchar) + ' |. ' + '' AS IDNAME FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY CAST(TECostRate AS Varchar);"
                    End If

            End Select

            ' Shared tail for the fall-through cases. These queries run with PageSize, and the SQL
            ' and table are stored in the session.
            Session("lstsSQL") = strSQL
            dt = gf_GetDataTable(CN, strSQL, 0, PageSize, MaxRecords, True)
            Session("ListTble") = dt
            Return dt

        Catch ex As Exception
            ' After the handler runs, control leaves the Try without a Return, so the function
            ' returns Nothing and the session values keep whatever they held before.
            gp_ExceptionHandler(ex)
        Finally
        End Try
    End Function




End Class
