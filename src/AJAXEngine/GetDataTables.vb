#Region "Imports"
Imports System.Data.OleDb
Imports System.Data
Imports System.Web
#End Region

Namespace AJAXEngine
Public Class GetDataTables
#Region "Declartions"

#Region "Private Variable"
    Private _Connection As OleDbConnection = Nothing
    Private _CurrentProjectID As String = String.Empty
    Private _CurrentUserLoggedIn As String = String.Empty
    Private _DelimiterCharacter As String = " |. "
    Private _EmployeeManagerSecurity As Boolean = False
    Private _FieldNames As String = String.Empty
    Private _FilterList As String = String.Empty
    Private _FiltersONOFF As Boolean = False
    Private _GetAllEmployeeData As Boolean = False
    Private _MaximumRecords As Integer = 1000
    Private _ProjectControl As Boolean = False
    Private _SkipEmployeeControl As Boolean = True
    Private _Status As BQENUMS.DORVEDOR_Status = BQENUMS.DORVEDOR_Status.Active
    Private _DataBaseType As BQENUMS.DORVEDOR_DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess
    Private _ssql As String = String.Empty
    Private _BudgetID As String = String.Empty
    Private _CurrentEmployeeID As String = String.Empty
    Private _EmpFilter As String = String.Empty
#End Region
    Public _CallingPage As String = String.Empty
    Public _View_all_proj As String = "True"


    Public Sub New(ByVal Connection As OleDbConnection)
        _Connection = Connection
    End Sub

    Public Sub New(ByVal Connection As OleDbConnection, ByVal DataBaseType As BQENUMS.DORVEDOR_DataBaseType)
        _Connection = Connection
        _DataBaseType = DataBaseType
    End Sub

    Private Shared Function SqlEscape(ByVal value As String) As String
        If value Is Nothing Then Return Nothing
        Return value.Replace("'", "''")
    End Function

    Public WriteOnly Property DataBaseType() As BQENUMS.DORVEDOR_DataBaseType
        Set(ByVal value As BQENUMS.DORVEDOR_DataBaseType)
            _DataBaseType = value
        End Set
    End Property

    Public Property ProjectControl() As Boolean
        Get
            Return _ProjectControl
        End Get
        Set(ByVal value As Boolean)
            _ProjectControl = value
        End Set
    End Property

    Public Property SkipEmployeeControl() As Boolean
        Get
            Return _SkipEmployeeControl
        End Get
        Set(ByVal value As Boolean)
            _SkipEmployeeControl = value
        End Set
    End Property

    Public WriteOnly Property CurrentEmployeeID() As String
        Set(ByVal value As String)
            _CurrentEmployeeID = SqlEscape(value)
        End Set
    End Property

    Public Property Allow_View_all_proj() As String
        Get
            Return _View_all_proj
        End Get
        Set(ByVal value As String)
            _View_all_proj = value
        End Set
    End Property

    Public WriteOnly Property ProjectFieldNames() As String
        Set(ByVal value As String)
            _FieldNames = value
        End Set
    End Property

    Public ReadOnly Property DelimiterCharacter() As String
        Get
            Return _DelimiterCharacter
        End Get
    End Property

    Public Property FiltersONOFF() As Boolean
        Get
            Return _FiltersONOFF
        End Get
        Set(ByVal value As Boolean)
            _FiltersONOFF = value
        End Set
    End Property

    Public WriteOnly Property CurrentUserLoggedIn() As String
        Set(ByVal value As String)
            _CurrentUserLoggedIn = SqlEscape(value)
        End Set
    End Property

    Public WriteOnly Property CurrentProjectID() As String
        Set(ByVal value As String)
            _CurrentProjectID = SqlEscape(value)
        End Set
    End Property

    Public Property GetAllEmployeeData() As Boolean
        Get
            Return _GetAllEmployeeData
        End Get
        Set(ByVal value As Boolean)
            _GetAllEmployeeData = value
        End Set
    End Property

    Public WriteOnly Property Connection() As OleDbConnection
        Set(ByVal value As OleDbConnection)
            _Connection = value
        End Set
    End Property

    Public Property EmployeeManagerSecurity() As Boolean
        Get
            Return _EmployeeManagerSecurity
        End Get
        Set(ByVal value As Boolean)
            _EmployeeManagerSecurity = value
        End Set
    End Property

    Public Property MaximumRecords() As Integer
        Get
            Return _MaximumRecords
        End Get
        Set(ByVal value As Integer)
            _MaximumRecords = value
        End Set
    End Property

    Public WriteOnly Property EmpFilter() As String
        Set(ByVal value As String)
            _EmpFilter = value
        End Set
    End Property

    Public Property CallingPage() As BQENUMS.DORVEDOR_CallingPage
        Get
            Return _CallingPage
        End Get
        Set(ByVal value As BQENUMS.DORVEDOR_CallingPage)
            _CallingPage = value
        End Set
    End Property

    Private Function GetEmpVenData(ByVal str_TableName As String, Optional ByVal pCallingPage As BQENUMS.DORVEDOR_CallingPage = BQENUMS.DORVEDOR_CallingPage.TimeCardPage) As DataTable
        Dim strung_ControlCount As String = String.Empty
        Dim strung_BudgetID As String = String.Empty
        Dim bool_EmpVenBudgetLimited As Boolean

        If _CurrentProjectID <> String.Empty Then
            strung_BudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & _CurrentProjectID & "';", _Connection)
            If strung_BudgetID.Length <> 0 Then bool_EmpVenBudgetLimited = gf_ExecuteQueryScalar("SELECT Use_EmpfromBudgetOnly FROM Project WHERE ProjectID ='" & _CurrentProjectID & "';", _Connection)
        End If

        If str_TableName = "E" Then
            If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                _ssql = "SELECT EmployeeID + ' |. ' + iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) as ID FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "
            ElseIf _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.SQL Then
                _ssql = "SELECT EmployeeID + ' |. ' + isnull(EmpFName,'') + ' ' + isnull(EmpLName,'') as ID FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "
            End If
        ElseIf str_TableName = "V" Then
            If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                _ssql = "SELECT EmployeeID + ' |. ' + iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) as ID FROM Employee WHERE ((Status = 'Active' AND IsSub = -1)) "
            ElseIf _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.SQL Then
                _ssql = "SELECT EmployeeID + ' |. ' + isnull(EmpFName,'') + ' ' + isnull(EmpLName,'') as ID FROM Employee WHERE ((Status = 'Active' AND IsSub = -1)) "
            End If
        ElseIf str_TableName = "EV" Then
            If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                _ssql = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active'))"
            ElseIf _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.SQL Then
                _ssql = "SELECT EmployeeID + ' |. ' + isnull(EmpFName,'') + ' ' + isnull(EmpLName,'') + ' |. ' + (CASE WHEN Employee.IsSub='-1' then 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active'))"
            End If
        End If

        If _EmpFilter <> "" Then
            _ssql = _ssql & _EmpFilter
        End If

        If _GetAllEmployeeData = False Then
            If _EmployeeManagerSecurity Then
                If str_TableName = "E" Then
                    _ssql = _ssql & " AND Employee.EmployeeID='" & _CurrentUserLoggedIn & "' OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & _CurrentUserLoggedIn & "' AND (Status = 'Active' AND IsSub <> -1)))) "
                ElseIf str_TableName = "V" Then
                    _ssql = _ssql & " AND Employee.EmployeeID='" & _CurrentUserLoggedIn & "' OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & _CurrentUserLoggedIn & "' AND (Status = 'Active' AND IsSub = -1)))) "
                ElseIf str_TableName = "EV" Then
                    _ssql = _ssql & " AND Employee.EmployeeID='" & _CurrentUserLoggedIn & "' OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & _CurrentUserLoggedIn & "' AND (Status = 'Active')))) "
                End If
            End If
        Else
            If _CurrentProjectID <> String.Empty And _ProjectControl Then
                strung_ControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & _CurrentProjectID & "'", _Connection)
            Else
                strung_ControlCount = 0
            End If

            If strung_ControlCount <> "0" Then
                _ssql = _ssql & " AND EmployeeID IN("
                _ssql = _ssql & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & _CurrentProjectID & "'"
                _ssql = _ssql & ") "
            ElseIf strung_BudgetID.Length <> 0 And bool_EmpVenBudgetLimited Then
                If pCallingPage = BQENUMS.DORVEDOR_CallingPage.TimeCardPage Then
                    Dim Filter As String = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID = '" & strung_BudgetID & "')) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE BudgetActivity.BudgetID = '" & strung_BudgetID & "'))) "
                    _ssql = _ssql & Filter
                Else
                    Dim Filter As String = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID = '" & strung_BudgetID & "')) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE BudgetExpense.BudgetID = '" & strung_BudgetID & "'))) "
                    _ssql = _ssql & Filter
                End If
            End If

            If strung_ControlCount = "0" And _FiltersONOFF Then
                _FilterList = gf_GetSettings(_Connection, "EMP_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.Length <> 0 Then
                    _ssql = _ssql & " AND (EmployeeID IN(" & _FilterList & ")) "
                End If
            End If
        End If

        If _ssql <> "" Then
            _ssql = _ssql & " ORDER BY Employee.EmployeeID ASC "
        End If

        Return gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)
    End Function

    ''' <summary>
    ''' Generate query for project
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function GenerateQueryForProject() As String
        Dim strProjectQuery As String = String.Empty

        If Allow_View_all_proj = "True" Then
            strProjectQuery = "SELECT " & _FieldNames & " AS ID FROM PROJECT  "
            If _SkipEmployeeControl = False Then
                strProjectQuery += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & _CurrentUserLoggedIn & "') EC "
                strProjectQuery += "ON Project.ProjectID = EC.ControlID "
            End If
            If _Status = BQENUMS.DORVEDOR_Status.Active Then
                strProjectQuery += " WHERE (ProjectStatus = 'Active')"
            ElseIf _Status = BQENUMS.DORVEDOR_Status.InActive Then
                strProjectQuery += " WHERE (ProjectStatus = 'InActive') AND (PreventTEEL <> -1)"
            ElseIf _Status = BQENUMS.DORVEDOR_Status.All Then
                strProjectQuery += " WHERE (PreventTEEL <> -1)"
            End If


            Return strProjectQuery.ToString()
        Else
            strProjectQuery = "SELECT " & _FieldNames & " AS ID FROM PROJECT WHERE "
            If _Status = BQENUMS.DORVEDOR_Status.Active Then
                strProjectQuery += " (ProjectStatus = 'Active')  AND (PreventTEEL <> -1)"
            ElseIf _Status = BQENUMS.DORVEDOR_Status.InActive Then
                strProjectQuery += " (ProjectStatus = 'InActive') AND (PreventTEEL <> -1)"
            ElseIf _Status = BQENUMS.DORVEDOR_Status.All Then
                strProjectQuery += " (PreventTEEL <> -1)"
            End If
            strProjectQuery = strProjectQuery + " AND ( EmployeeID ='" & _CurrentUserLoggedIn & "')"
            Return strProjectQuery.ToString()
        End If
    End Function

    Private Function GetProjects() As DataTable
        _ssql = GenerateQueryForProject()
        If _SkipEmployeeControl = True Then
            If _ProjectControl AndAlso _CurrentEmployeeID <> "" Then
                _ssql = "SELECT Project.ProjectID + ' |. ' + Project.ProjectName as ID, Project.ProjectID, Project.ProjectName  FROM Project "
                _ssql += " LEFT JOIN ProjectControl ON Project.ProjectID = ProjectControl.ProjectID "
                If _Status = BQENUMS.DORVEDOR_Status.Active Then
                    _ssql += "WHERE (ProjectStatus = 'Active') "
                ElseIf _Status = BQENUMS.DORVEDOR_Status.All Then
                    _ssql += "WHERE (1 = 1) "

                ElseIf _Status = BQENUMS.DORVEDOR_Status.InActive Then
                    _ssql += "WHERE (ProjectStatus = 'InActive')  "
                End If
                _ssql = _ssql & " AND (((ProjectControl.ProjectID) Is Not Null) AND ((ProjectControl.ControlType)=1) AND ((ProjectControl.ControlID)='" & _CurrentEmployeeID & "')) "

                _ssql += " UNION SELECT Project.ProjectID + ' |. ' + Project.ProjectName as ID , Project.ProjectID, Project.ProjectName"
                _ssql += " FROM Project LEFT JOIN (SELECT ProjectControl.ProjectID FROM ProjectControl WHERE ControlType=1) dProjectControl ON Project.ProjectID = dProjectControl.ProjectID "

                If _Status = BQENUMS.DORVEDOR_Status.Active Then
                    _ssql += " WHERE (ProjectStatus = 'Active')  "
                ElseIf _Status = BQENUMS.DORVEDOR_Status.All Then
                    _ssql += " WHERE (1 = 1) "

                ElseIf _Status = BQENUMS.DORVEDOR_Status.InActive Then
                    _ssql += " WHERE (ProjectStatus = 'InActive') "
                End If

                _ssql += "  AND  (((dProjectControl.ProjectID) Is  Null)) "
            End If

            If _ProjectControl = False And _FiltersONOFF Then
                _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.EndsWith(",") Then
                    _FilterList = _FilterList.Substring(0, (_FilterList.Length - 1))
                End If
                If _FilterList.Length <> 0 Then
                    _ssql = _ssql & "AND (Project.ProjectID IN(" & _FilterList & ")) "
                End If
            ElseIf _FiltersONOFF Then
                _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.EndsWith(",") Then
                    _FilterList = _FilterList.Substring(0, (_FilterList.Length - 1))
                End If
                If _FilterList.Length <> 0 Then
                    _ssql = _ssql & " AND (Project.ProjectID IN(" & _FilterList & ")) "
                End If
            End If
        Else
            If _FiltersONOFF Then
                _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.EndsWith(",") Then
                    _FilterList = _FilterList.Substring(0, (_FilterList.Length - 1))
                End If
                If _FilterList.Length <> 0 Then
                    _ssql = _ssql & " AND (Project.ProjectID IN(" & _FilterList & ")) "
                End If
            End If
        End If

        If _ssql <> "" Then
            _ssql += " ORDER BY Project.ProjectID ASC "
        End If

        Return gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)
    End Function

    Private Function GetExpenses(Optional ByVal pCallingPage As BQENUMS.DORVEDOR_CallingPage = BQENUMS.DORVEDOR_CallingPage.NotApplicable) As DataTable
        Dim dt As DataTable = Nothing
        Dim strung_ControlCount As String = String.Empty
        Dim strung_BudgetID As String = String.Empty
        Dim bool_ExpsBudgetLimited As Boolean

        strung_ControlCount = "0"

        Try
            If _SkipEmployeeControl <> True Then
                If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                    If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT  [Expense].[ExpID]& ' |. ' & [Expense].[ExpDescription] & ' |. ' &  (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense where IsInActive<>-1 AND ExpID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID='" & _CurrentProjectID & "')"
                        _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID FROM ExpenseGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID = EmployeeControl.ControlID "
                        _ssql &= " WHERE (((EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=3)) "
                    Else
                        _ssql = "SELECT [Expense].[ExpID] & ' |. ' & [Expense].[ExpDescription]& ' |. ' & (IIf([EmployeeControl].[Billable]=-1,'B','NB')) & ' |. '& [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID"
                        _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                        _ssql &= " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null) "
                    End If
                ElseIf _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.SQL Then
                    If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense where IsInActive<>-1 AND ExpID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID='" & _CurrentProjectID & "')"
                        _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID FROM ExpenseGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID = EmployeeControl.ControlID "
                        _ssql &= " WHERE (((EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=3)) "
                    Else
                        _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + CAST(ExpCost as varchar) + ' |. ' + CAST(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "
                        _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                        _ssql &= " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null) "
                    End If
                End If
            Else
                If _CurrentProjectID <> String.Empty Then
                    strung_BudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & _CurrentProjectID & "';", _Connection)
                    If strung_BudgetID.Length > 0 Then bool_ExpsBudgetLimited = gf_ExecuteQueryScalar("SELECT Use_ECfromBudgetOnly FROM Project WHERE ProjectID ='" & _CurrentProjectID & "';", _Connection)
                End If

                If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                    If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT [Expense].[ExpID], [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null )UNION SELECT XGID ,  XGID & ' |. ' & XGName AS ID FROM ExpenseGroup WHERE IsInActive<> -1  "
                    Else
                        _ssql = "SELECT [Expense].[ExpID], [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) "
                    End If
                ElseIf _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.SQL Then

                    If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT Expense.ExpID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) UNION SELECT DISTINCT ExpenseGroupDetail.XGID as ExpID,(ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID FROM ExpenseGroupDetail  "
                    Else
                        _ssql = "SELECT Expense.ExpID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) "
                    End If
                End If

                strung_ControlCount = "0"

                If _ProjectControl AndAlso _CurrentProjectID <> String.Empty Then
                    strung_ControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 3 AND ProjectID ='" & _CurrentProjectID & "';", _Connection)
                    If strung_ControlCount <> "0" Then
                        If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                            If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                                _ssql = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) AND ExpID IN (SELECT ControlID FROM ProjectControl WHERE ControlType= 3 AND ProjectID='" & _CurrentProjectID & "')"
                                _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID"
                                _ssql += " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.ExpID = ProjectControl.ControlID"
                                _ssql &= " WHERE (((ProjectControl.ProjectID)='" & _CurrentProjectID & "') AND ((ProjectControl.ControlType)=3)) "
                            Else
                                _ssql = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & (IIf([ProjectControl].[Billable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID "
                                _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                                _ssql &= " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null) "
                            End If
                        Else
                            If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                                _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) AND ExpID IN (SELECT ControlID FROM ProjectControl WHERE ControlType= 3 AND ProjectID='" & _CurrentProjectID & "')"
                                _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID"
                                _ssql += " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.ExpID = ProjectControl.ControlID"
                                _ssql &= " WHERE (((ProjectControl.ProjectID)='" & _CurrentProjectID & "') AND ((ProjectControl.ControlType)=3)) "
                            Else
                                _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN ProjectControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + CAST(ExpCost as varchar) + ' |. ' + CAST(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "
                                _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                                _ssql &= " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null) "
                            End If
                        End If

                    End If

                End If

            End If

            If CDbl(strung_ControlCount) = 0 And strung_BudgetID.Length <> 0 And bool_ExpsBudgetLimited Then
                Dim filter As String = "AND ((ExpID IN (SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID = '" & strung_BudgetID & "')) OR (ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID WHERE BudgetExpense.BudgetID = '" & strung_BudgetID & "'))) "
                _ssql = _ssql & filter
            ElseIf CDbl(strung_ControlCount) = 0 And _FiltersONOFF Then
                _FilterList = gf_GetSettings(_Connection, "EXPENSE_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.Length <> 0 Then
                    _ssql = _ssql & " AND (ExpID IN(" & _FilterList & ")) "
                End If
            End If

            If _ssql <> "" Then
                If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                    _ssql += " ORDER BY ID ASC ;"
                Else
                    _ssql += " ORDER BY [Expense].[ExpID] ASC ;"
                End If
            End If

            dt = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            If (Not dt Is Nothing) Then
                GetExpenses = dt
            Else
                GetExpenses = Nothing
            End If
        End Try
    End Function

    Private Function GetControlExpenses(Optional ByVal pCallingPage As BQENUMS.DORVEDOR_CallingPage = BQENUMS.DORVEDOR_CallingPage.NotApplicable) As DataTable
        Dim dt As DataTable = Nothing
        Dim strung_ControlCount As String = String.Empty
        Dim strung_BudgetID As String = String.Empty
        Dim bool_ExpsBudgetLimited As Boolean

        strung_ControlCount = "0"

        Try
            If _SkipEmployeeControl <> True Then
                If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                    If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT  [Expense].[ExpID]& ' |. ' & [Expense].[ExpDescription] & ' |. ' &  (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense where IsInActive<>-1 AND ExpID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID='" & _CurrentProjectID & "')"
                        _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID FROM ExpenseGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID = EmployeeControl.ControlID "
                        _ssql &= " WHERE (((EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=3)) "
                    Else
                        _ssql = "SELECT [Expense].[ExpID] & ' |. ' & [Expense].[ExpDescription]& ' |. ' & (IIf([EmployeeControl].[Billable]=-1,'B','NB')) & ' |. '& [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID"
                        _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                        _ssql &= " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null) "
                    End If
                ElseIf _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.SQL Then
                    If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense where IsInActive<>-1 AND ExpID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID='" & _CurrentProjectID & "')"
                        _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID FROM ExpenseGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID = EmployeeControl.ControlID "
                        _ssql &= " WHERE (((EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=3)) "
                    Else
                        _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + CAST(ExpCost as varchar) + ' |. ' + CAST(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "
                        _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                        _ssql &= " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null) "
                    End If
                End If
            Else
                If _CurrentProjectID <> String.Empty Then
                    strung_BudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & _CurrentProjectID & "';", _Connection)
                    If strung_BudgetID.Length > 0 Then bool_ExpsBudgetLimited = gf_ExecuteQueryScalar("SELECT Use_ECfromBudgetOnly FROM Project WHERE ProjectID ='" & _CurrentProjectID & "';", _Connection)
                End If

                If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                    If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT [Expense].[ExpID], [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null )UNION SELECT XGID ,  XGID & ' |. ' & XGName AS ID FROM ExpenseGroup WHERE IsInActive<> -1  "
                    Else
                        _ssql = "SELECT [Expense].[ExpID], [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) "
                    End If
                ElseIf _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.SQL Then

                    If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT Expense.ExpID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) UNION SELECT DISTINCT ExpenseGroupDetail.XGID as ExpID,(ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID FROM ExpenseGroupDetail  "
                    Else
                        _ssql = "SELECT Expense.ExpID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) "
                    End If
                End If


                strung_ControlCount = "0"

                If _ProjectControl AndAlso _CurrentProjectID <> String.Empty Then
                    If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                        strung_ControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 3 AND ProjectID ='" & _CurrentProjectID & "';", _Connection)
                    ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                        strung_ControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID ='" & _CurrentProjectID & "';", _Connection)
                    End If
                    If strung_ControlCount <> "0" Then
                        If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                            If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                                If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                                    _ssql = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) AND ExpID IN (SELECT ControlID FROM ProjectControl WHERE ControlType= 3 AND ProjectID='" & _CurrentProjectID & "')"
                                    _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID"
                                    _ssql += " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.ExpID = ProjectControl.ControlID"
                                    _ssql &= " WHERE (((ProjectControl.ProjectID)='" & _CurrentProjectID & "') AND ((ProjectControl.ControlType)=3)) "
                                ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                                    _ssql = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) AND ExpID IN (SELECT ControlID FROM employeeControl WHERE ControlType= 3 AND employeeID='" & _CurrentProjectID & "')"
                                    _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID"
                                    _ssql += " FROM ExpenseGroupDetail INNER JOIN employeeControl ON ExpenseGroupDetail.ExpID = employeeControl.ControlID"
                                    _ssql &= " WHERE (((employeeControl.employeeID)='" & _CurrentProjectID & "') AND ((employeeControl.ControlType)=3)) "
                                End If
                            Else
                                _ssql = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & (IIf([ProjectControl].[Billable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID "
                                _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                                _ssql &= " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null) "
                            End If
                        Else
                            If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                                If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                                    _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) AND ExpID IN (SELECT ControlID FROM ProjectControl WHERE ControlType= 3 AND ProjectID='" & _CurrentProjectID & "')"
                                    _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID"
                                    _ssql += " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.ExpID = ProjectControl.ControlID"
                                    _ssql &= " WHERE (((ProjectControl.ProjectID)='" & _CurrentProjectID & "') AND ((ProjectControl.ControlType)=3)) "
                                ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                                    _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) AND ExpID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType= 3 AND  EmployeeID='" & _CurrentProjectID & "')"
                                    _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID"
                                    _ssql += " FROM ExpenseGroupDetail INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID =  EmployeeControl.ControlID"
                                    _ssql &= " WHERE ((( EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=3)) "
                                End If
                            Else
                                _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN ProjectControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + CAST(ExpCost as varchar) + ' |. ' + CAST(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "
                                _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                                _ssql &= " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null) "
                            End If
                        End If

                    End If

                End If

            End If

            If CDbl(strung_ControlCount) = 0 And strung_BudgetID.Length <> 0 And bool_ExpsBudgetLimited Then
                Dim filter As String = "AND ((ExpID IN (SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID = '" & strung_BudgetID & "')) OR (ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID WHERE BudgetExpense.BudgetID = '" & strung_BudgetID & "'))) "
                _ssql = _ssql & filter
            ElseIf CDbl(strung_ControlCount) = 0 And _FiltersONOFF Then
                _FilterList = gf_GetSettings(_Connection, "EXPENSE_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.Length <> 0 Then
                    _ssql = _ssql & " AND (ExpID IN(" & _FilterList & ")) "
                End If
            End If

            If _ssql <> "" Then
                _ssql += " ORDER BY ID ASC ;"
            End If
            dt = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            If (Not dt Is Nothing) Then
                GetControlExpenses = dt
            Else
                GetControlExpenses = Nothing
            End If
        End Try
    End Function

    Private Function GetControlActivities(Optional ByVal pCallingPage As BQENUMS.DORVEDOR_CallingPage = BQENUMS.DORVEDOR_CallingPage.NotApplicable) As DataTable
        Dim blnBudgetLimited As Boolean = False
        Dim strung_BudgetID As String = String.Empty
        Dim strung_ControlCount As String = String.Empty
        Dim strFilter As String

        strung_ControlCount = "0"

        Try
            If _SkipEmployeeControl <> True Then
                If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                    If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & _CurrentProjectID & "')"
                        _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID FROM ActivityGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID "
                        _ssql &= " WHERE (((EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=2)) "
                    Else
                        _ssql = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & (IIf(EmployeeControl.Billable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID "
                        _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                        _ssql &= " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null)"
                    End If
                ElseIf pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & _CurrentProjectID & "')"
                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID),ActivityGroupDetail.AGID  + ' |. ' + 'Service'  + ' |. ' + 'IsGroup' AS ID FROM ActivityGroupDetail"
                    _ssql += " INNER JOIN  EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID "
                    _ssql &= " WHERE (((EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=2)) "
                Else
                    _ssql = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + (CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' +  cast(AC_MinHours as varchar) AS ID "
                    _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                    _ssql &= " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null)"
                End If
            Else
                If _CurrentProjectID <> String.Empty Then
                    strung_BudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & _CurrentProjectID & "';", _Connection)
                    If strung_BudgetID.Length > 0 Then blnBudgetLimited = gf_ExecuteQueryScalar("SELECT Use_ACfromBudgetOnly FROM Project WHERE ProjectID ='" & _CurrentProjectID & "';", _Connection)
                End If

                If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                    If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity UNION Select AGID ,  AGID & ' |. ' & AGDesc AS ID FROM ActivityGroup WHERE IsInActive<>-1"
                    Else
                        _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  WHERE IsInActive<>-1"
                    End If
                ElseIf pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity UNION Select AGID ,  AGID  + ' |. ' + AGDesc AS ID FROM ActivityGroup WHERE IsInActive<>-1"
                Else
                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  WHERE IsInActive<>-1"
                End If
                strung_ControlCount = "0"

                If _ProjectControl AndAlso _CurrentProjectID <> String.Empty Then
                    If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                        strung_ControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 2 AND ProjectID ='" & _CurrentProjectID & "';", _Connection)
                    ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                        strung_ControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID ='" & _CurrentProjectID & "';", _Connection)
                    End If

                    If strung_ControlCount <> "0" Then
                        If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                            If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                                If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                                    _ssql = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM ProjectControl WHERE ControlType= 2 AND ProjectID='" & _CurrentProjectID & "')"
                                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID"
                                    _ssql += " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                                    _ssql &= " WHERE (((ProjectControl.ProjectID)='" & _CurrentProjectID & "') AND ((ProjectControl.ControlType)=2))"
                                ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                                    _ssql = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & _CurrentProjectID & "')"
                                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID"
                                    _ssql += " FROM ActivityGroupDetail INNER JOIN EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID"
                                    _ssql &= " WHERE (((EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=2))"
                                End If
                            Else
                                _ssql = "SELECT  [Activity].[ActivityID]&' |. '& [Activity].[ActivityDescription] &' |. ' & (IIf([ProjectControl].[Billable]= -1,'B','NB')) &' |. ' &  AC_MinHours AS ID "
                                _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                                _ssql &= " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null)"
                            End If
                        Else
                            If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                                If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM ProjectControl WHERE ControlType= 2 AND ProjectID='" & _CurrentProjectID & "')"
                                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID),ActivityGroupDetail.AGID + ' |. ' + 'Service' + ' |. ' + 'IsGroup' AS ID"
                                    _ssql += " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                                    _ssql &= " WHERE (((ProjectControl.ProjectID)='" & _CurrentProjectID & "') AND ((ProjectControl.ControlType)=2))"
                                ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & _CurrentProjectID & "')"
                                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID),ActivityGroupDetail.AGID + ' |. ' + 'Service' + ' |. ' + 'IsGroup' AS ID"
                                    _ssql += " FROM ActivityGroupDetail INNER JOIN EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID"
                                    _ssql &= " WHERE (((EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=2))"
                                End If
                            Else
                                _ssql = "SELECT  [Activity].[ActivityID]+' |. '+[Activity].[ActivityDescription] +' |. ' + (CASE WHEN ProjectControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' +  cast(AC_MinHours as varchar) AS ID "
                                _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                                _ssql &= " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null)"
                            End If
                        End If
                    End If
                End If
            End If

            If strung_ControlCount = "0" And strung_BudgetID IsNot String.Empty And blnBudgetLimited Then
                strFilter = " AND ((ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID = '" & strung_BudgetID & "')) OR (ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID WHERE BudgetActivity.BudgetID = '" & strung_BudgetID & "')))"
                _ssql += strFilter
            ElseIf strung_ControlCount = "0" And _FiltersONOFF Then
                _FilterList = gf_GetSettings(_Connection, "ACTIVITY_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.Length <> 0 Then
                    _ssql = _ssql & " AND (ActivityID IN(" & _FilterList & ")) "
                End If
            End If

            If _ssql <> "" Then
                _ssql += " ORDER BY ID ASC "
            End If

            Return gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
        Return Nothing
    End Function

    Private Function GetControlProject(Optional ByVal pCallingPage As BQENUMS.DORVEDOR_CallingPage = BQENUMS.DORVEDOR_CallingPage.NotApplicable) As DataTable
        Dim strung_ControlCount As String = String.Empty
        _ssql = GenerateQueryForProject()

        If _CurrentEmployeeID <> String.Empty Then
            strung_ControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM EmployeeControl WHERE ControlType= 1 AND EmployeeID ='" & _CurrentEmployeeID & "'", _Connection)
        Else
            strung_ControlCount = "0"
        End If

        If strung_ControlCount <> "0" Then
            _ssql = _ssql & " AND ProjectID IN("
            _ssql = _ssql & " SELECT ControlID FROM EmployeeControl WHERE ControlType= 1 AND EmployeeID='" & _CurrentEmployeeID & "'"
            _ssql = _ssql & ") "
        End If

        If _SkipEmployeeControl = True Then
            If _ProjectControl AndAlso _CurrentEmployeeID <> "" Then
                _ssql = "SELECT Project.ProjectID + ' |. ' + Project.ProjectName as ID, Project.ProjectID, Project.ProjectName  FROM Project "
                _ssql += " LEFT JOIN ProjectControl ON Project.ProjectID = ProjectControl.ProjectID "
                If _Status = BQENUMS.DORVEDOR_Status.Active Then
                    _ssql += "WHERE (ProjectStatus = 'Active') "
                ElseIf _Status = BQENUMS.DORVEDOR_Status.All Then
                    _ssql += "WHERE (1 = 1) "

                ElseIf _Status = BQENUMS.DORVEDOR_Status.InActive Then
                    _ssql += "WHERE (ProjectStatus = 'InActive')  "
                End If
                _ssql = _ssql & " AND (((ProjectControl.ProjectID) Is Not Null) AND ((ProjectControl.ControlType)=1) AND ((ProjectControl.ControlID)='" & _CurrentEmployeeID & "')) "

                _ssql += " UNION SELECT Project.ProjectID + ' |. ' + Project.ProjectName as ID , Project.ProjectID, Project.ProjectName"
                _ssql += " FROM Project LEFT JOIN (SELECT ProjectControl.ProjectID FROM ProjectControl WHERE ControlType=1) dProjectControl ON Project.ProjectID = dProjectControl.ProjectID "

                If _Status = BQENUMS.DORVEDOR_Status.Active Then
                    _ssql += " WHERE (ProjectStatus = 'Active')  "
                ElseIf _Status = BQENUMS.DORVEDOR_Status.All Then
                    _ssql += " WHERE (1 = 1) "

                ElseIf _Status = BQENUMS.DORVEDOR_Status.InActive Then
                    _ssql += " WHERE (ProjectStatus = 'InActive') "
                End If

                _ssql += "  AND  (((dProjectControl.ProjectID) Is  Null)) "
            End If

            If _ProjectControl = False And _FiltersONOFF Then
                _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.EndsWith(",") Then
                    _FilterList = _FilterList.Substring(0, (_FilterList.Length - 1))
                End If
                If _FilterList.Length <> 0 Then
                    _ssql = _ssql & "AND (Project.ProjectID IN(" & _FilterList & ")) "
                End If
            ElseIf _FiltersONOFF Then
                _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.EndsWith(",") Then
                    _FilterList = _FilterList.Substring(0, (_FilterList.Length - 1))
                End If
                If _FilterList.Length <> 0 Then
                    _ssql = _ssql & " AND (Project.ProjectID IN(" & _FilterList & ")) "
                End If
            End If
        Else
            If _FiltersONOFF Then
                _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.EndsWith(",") Then
                    _FilterList = _FilterList.Substring(0, (_FilterList.Length - 1))
                End If
                If _FilterList.Length <> 0 Then
                    _ssql = _ssql & " AND (Project.ProjectID IN(" & _FilterList & ")) "
                End If
            End If
        End If

        If _ssql <> "" Then
            _ssql += " ORDER BY Project.ProjectID ASC "
        End If

        Return gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)
    End Function

    Private Function GetActivities(Optional ByVal pCallingPage As BQENUMS.DORVEDOR_CallingPage = BQENUMS.DORVEDOR_CallingPage.NotApplicable) As DataTable
        Dim blnBudgetLimited As Boolean = False
        Dim strung_BudgetID As String = String.Empty
        Dim strung_ControlCount As String = String.Empty

        strung_ControlCount = "0"
        If _SkipEmployeeControl <> True Then
            If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                    _ssql = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & _CurrentProjectID & "')"
                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID FROM ActivityGroupDetail"
                    _ssql += " INNER JOIN  EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID "
                    _ssql &= " WHERE (((EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=2)) "
                Else
                    _ssql = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & (IIf(EmployeeControl.Billable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID "
                    _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                    _ssql &= " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null)"
                End If
            ElseIf pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & _CurrentProjectID & "')"
                _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID),ActivityGroupDetail.AGID  + ' |. ' + 'Service'  + ' |. ' + 'IsGroup' AS ID FROM ActivityGroupDetail"
                _ssql += " INNER JOIN  EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID "
                _ssql &= " WHERE (((EmployeeControl.EmployeeID)='" & _CurrentProjectID & "') AND ((EmployeeControl.ControlType)=2)) "
            Else
                _ssql = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + (CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' +  cast(AC_MinHours as varchar) AS ID "
                _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                _ssql &= " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null)"
            End If
        Else
            If _CurrentProjectID <> String.Empty Then
                strung_BudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & _CurrentProjectID & "';", _Connection)
                If strung_BudgetID.Length > 0 Then blnBudgetLimited = gf_ExecuteQueryScalar("SELECT Use_ACfromBudgetOnly FROM Project WHERE ProjectID ='" & _CurrentProjectID & "';", _Connection)
            End If

            If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                    _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity UNION Select AGID ,  AGID & ' |. ' & AGDesc AS ID FROM ActivityGroup WHERE IsInActive<>-1"
                Else
                    _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  WHERE IsInActive<>-1"
                End If
            ElseIf pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity UNION Select AGID ,  AGID  + ' |. ' + AGDesc AS ID FROM ActivityGroup WHERE IsInActive<>-1"
            Else
                _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  WHERE IsInActive<>-1"
            End If


            strung_ControlCount = "0"

            If _CurrentProjectID <> String.Empty And _ProjectControl Then
                strung_ControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 2 AND ProjectID ='" & _CurrentProjectID & "';", _Connection)

                If strung_ControlCount <> "0" Then
                    If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                        If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                            _ssql = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM ProjectControl WHERE ControlType= 2 AND ProjectID='" & _CurrentProjectID & "')"
                            _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID"
                            _ssql += " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                            _ssql &= " WHERE (((ProjectControl.ProjectID)='" & _CurrentProjectID & "') AND ((ProjectControl.ControlType)=2))"
                        Else
                            _ssql = "SELECT  [Activity].[ActivityID]&' |. '& [Activity].[ActivityDescription] &' |. ' & (IIf([ProjectControl].[Billable]= -1,'B','NB')) &' |. ' &  AC_MinHours AS ID "
                            _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                            _ssql &= " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null)"
                        End If
                    ElseIf pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                        _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM ProjectControl WHERE ControlType= 2 AND ProjectID='" & _CurrentProjectID & "')"
                        _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID),ActivityGroupDetail.AGID + ' |. ' + 'Service' + ' |. ' + 'IsGroup' AS ID"
                        _ssql += " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                        _ssql &= " WHERE (((ProjectControl.ProjectID)='" & _CurrentProjectID & "') AND ((ProjectControl.ControlType)=2))"
                    Else
                        _ssql = "SELECT  [Activity].[ActivityID]+' |. '+[Activity].[ActivityDescription] +' |. ' + (CASE WHEN ProjectControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' +  cast(AC_MinHours as varchar) AS ID "
                        _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                        _ssql &= " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null)"
                    End If
                End If
            End If
        End If

        If strung_ControlCount = "0" And strung_BudgetID IsNot String.Empty And blnBudgetLimited Then
            Dim strFilter As String = " AND ((ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID = '" & strung_BudgetID & "')) OR (ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID WHERE BudgetActivity.BudgetID = '" & strung_BudgetID & "')))"
            _ssql += strFilter
        ElseIf strung_ControlCount = "0" And _FiltersONOFF Then
            _FilterList = gf_GetSettings(_Connection, "ACTIVITY_FILTERS", "", True, _CurrentUserLoggedIn)
            If _FilterList.Length <> 0 Then
                _ssql = _ssql & " AND (ActivityID IN(" & _FilterList & ")) "
            End If
        End If

        If _ssql <> "" Then
            If pCallingPage = BQENUMS.DORVEDOR_CallingPage.ProjectControl Then
                _ssql += " ORDER BY ID ASC "
            Else
                _ssql += " ORDER BY Activity.ActivityID ASC "
            End If
        End If

        Return gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)
    End Function

    Private Function GetItems() As DataTable
        Dim strung_ControlCount As String
        If _SkipEmployeeControl <> True Then
            If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' &  '1' & ' |. ' & AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate AS ID "
                _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                _ssql &= " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null)"
            Else
                _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' +  '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) AS ID "
                _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                _ssql &= " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null)"
            End If
        Else
            strung_ControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 2 AND ProjectID ='" & _CurrentProjectID & "';", _Connection)

            If _CurrentProjectID <> String.Empty And _ProjectControl And strung_ControlCount <> "0" Then
                If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                    _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' &  '1' & ' |. ' & AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate AS ID "
                    _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                    _ssql &= " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null)"
                Else
                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' +  '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) AS ID "
                    _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                    _ssql &= " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null)"
                End If

            Else
                If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                    _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' &  '1' & ' |. ' & AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate AS ID "
                    _ssql += " FROM Activity WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                Else
                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' +  '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) AS ID "
                    _ssql += " FROM Activity WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                End If

                If _FiltersONOFF Then
                    _FilterList = gf_GetSettings(_Connection, "ACTIVITY_FILTERS", "", True, _CurrentUserLoggedIn)
                    If _FilterList.Length <> 0 Then
                        _ssql = _ssql & " AND (ActivityID IN(" & _FilterList & ")) "
                    End If
                End If
            End If
        End If

        _ssql += " UNION "

        If _SkipEmployeeControl <> True Then
            If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                _ssql += "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' &  '0' & ' |. ' & ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup AS ID "
                _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                _ssql &= " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null) "
            ElseIf _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.SQL Then
                _ssql += "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' +  '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) AS ID "
                _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                _ssql &= " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & _CurrentUserLoggedIn & "' AND (isInActive=0 OR isInActive Is Null) "
            End If
        Else
            strung_ControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 3 AND ProjectID ='" & _CurrentProjectID & "';", _Connection)
            If _CurrentProjectID <> String.Empty And _ProjectControl And strung_ControlCount <> "0" Then
                If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                    _ssql += "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' &  '0' & ' |. ' & ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup AS ID "
                    _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                    _ssql &= " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null) "
                ElseIf _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.SQL Then
                    _ssql += "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' +  '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) AS ID "
                    _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                    _ssql &= " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & _CurrentProjectID & "' AND (isInActive=0 OR isInActive Is Null) "
                End If
            Else
                If _DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                    _ssql += "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' &  '0' & ' |. ' & ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup AS ID "
                    _ssql += " FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                Else
                    _ssql += "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' +  '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) AS ID "
                    _ssql += " FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                End If

                If _FiltersONOFF Then
                    _FilterList = gf_GetSettings(_Connection, "EXPENSE_FILTERS", "", True, _CurrentUserLoggedIn)
                    If _FilterList.Length <> 0 Then
                        _ssql = _ssql & " AND (ExpID IN(" & _FilterList & ")) "
                    End If
                End If
            End If
        End If

        If _ssql <> "" Then
            _ssql += " ORDER BY ID ASC "
        End If

        _ssql += ";"

        Return gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)
    End Function

#End Region

#Region "Public Methods"

    Public Function GetDataTable(ByVal TableName As BQENUMS.DORVEDOR_TableName, ByVal Status As BQENUMS.DORVEDOR_Status, Optional ByVal pCallingPage As BQENUMS.DORVEDOR_CallingPage = BQENUMS.DORVEDOR_CallingPage.TimeCardPage) As DataTable
        _Status = Status
        _CallingPage = pCallingPage
        If TableName = BQENUMS.DORVEDOR_TableName.Activities Then
            Return GetActivities(_CallingPage)
        ElseIf TableName = BQENUMS.DORVEDOR_TableName.Employees Then
            Return GetEmpVenData("E", _CallingPage)
        ElseIf TableName = BQENUMS.DORVEDOR_TableName.EmpVen Then
            Return GetEmpVenData("EV", _CallingPage)
        ElseIf TableName = BQENUMS.DORVEDOR_TableName.Expenses Then
            Return GetExpenses(_CallingPage)
        ElseIf TableName = BQENUMS.DORVEDOR_TableName.Projects Then
            Return GetProjects()
        ElseIf TableName = BQENUMS.DORVEDOR_TableName.Vendors Then
            Return GetEmpVenData("V", _CallingPage)
        ElseIf TableName = BQENUMS.DORVEDOR_TableName.Items Then
            Return GetItems()
        ElseIf TableName = BQENUMS.DORVEDOR_TableName.ControlActivity Then
            Return GetControlActivities(_CallingPage)
        ElseIf TableName = BQENUMS.DORVEDOR_TableName.ControlExpenses Then
            Return GetControlExpenses(_CallingPage)
        ElseIf TableName = BQENUMS.DORVEDOR_TableName.ControlProject Then
            Return GetControlProject(_CallingPage)
        End If
        Return Nothing
    End Function

#End Region

End Class
End Namespace
