Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class SubmitForm
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Page_Load sets this to 1 on the expense-list path and to 0 on every other path. As a page
    ''' field it holds its value only for the current request.
    ''' </summary>
    Dim _ReqPage As Integer = 0
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' On first load only, this picks the calling page from session flags and the query string,
    ''' enables approve and reject from that page's permission flag, fills the person list and
    ''' preselects the submit target. An unset session flag compares equal to False in these
    ''' late-bound tests, so a missing key acts as False.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not Page.IsPostBack Then
            ' The list starts disabled. The default-target cases below enable it only when the
            ' target is a person picked from it.
            cmbEmp.Enabled = False
            ' This is the time-entry path from the weekly view (the flags ending in 2) or the
            ' simple view (the flags ending in 1). Approve and reject follow giAllowToApproveTEs.
            If (Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True) Or (Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False) Then 'For Simple View & Weekly View
                If Session("giAllowToApproveTEs") = False Then
                    Me.rbApprove.Enabled = False
                    Me.rbReject.Enabled = False
                Else
                    Me.rbApprove.Enabled = True
                    Me.rbReject.Enabled = True
                End If
                _ReqPage = 0

                ' Every branch loads the list with ShowVndrs True, so vendor rows appear on first
                ' load. chk_ShowVendors can reload the list without them later.
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), _
                                    CType(Session("cnGlobal"), OleDbConnection), _
                                    CStr(Session("TCSV_CurrentProjectID")), _
                                    CStr(Session("TCSV_CurrentEmployeeID")), True)
            ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
                ' This is the expense-list path. Approve and reject follow giELAllowPost instead
                ' of the time-entry permission.
                If Session("giELAllowPost") = False Then
                    Me.rbApprove.Enabled = False
                    Me.rbReject.Enabled = False
                Else
                    Me.rbApprove.Enabled = True
                    Me.rbReject.Enabled = True
                End If
                ' This is the only path that sets _ReqPage to 1.
                _ReqPage = 1
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), _
                                    CType(Session("cnGlobal"), OleDbConnection), _
                                    CStr(Session("EL_CurrentProjectID")), _
                                    CStr(Session("EL_CurrentEmployeeID")), True)
            ElseIf Session("AJAX") = True Or Session("SIMPLETE") = True Then 'For Ajax
                ' This serves the AJAX or simple time-entry screen. It is handled like the
                ' time-entry views above, with project and employee taken from the TCSV_ keys.
                If Session("giAllowToApproveTEs") = False Then
                    Me.rbApprove.Enabled = False
                    Me.rbReject.Enabled = False
                Else
                    Me.rbApprove.Enabled = True
                    Me.rbReject.Enabled = True
                End If
                _ReqPage = 0

                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), _
                                    CType(Session("cnGlobal"), OleDbConnection), _
                                    CStr(Session("TCSV_CurrentProjectID")), _
                                    CStr(Session("TCSV_CurrentEmployeeID")), True)
            ElseIf Session("AJAX") = True Or Session("SIMPLEEL") = True Then
                ' The branch above already takes any request with AJAX set, so this one is reached
                ' through SIMPLEEL. It uses the expense permission and the ELST_ keys.
                If Session("giELAllowPost") = False Then
                    Me.rbApprove.Enabled = False
                    Me.rbReject.Enabled = False
                Else
                    Me.rbApprove.Enabled = True
                    Me.rbReject.Enabled = True
                End If
                _ReqPage = 0
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), _
                                    CType(Session("cnGlobal"), OleDbConnection), _
                                    CStr(Session("ELST_CurrentProjectID")), _
                                    CStr(Session("ELST_CurrentEmployeeID")), True)
            ElseIf Request.QueryString("PSubmit") <> Nothing Then
                ' PSubmit is compared trimmed and upper-cased. FRMREVEIWER enables approve and
                ' reject when either the time-entry or the expense permission is on, and
                ' FRMVENDORBILL always enables them.
                If Request.QueryString("PSubmit").Trim.ToUpper = "FRMREVEIWER" Then
                    If Session("giAllowToApproveTEs") = False And Session("giELAllowPost") = False Then
                        Me.rbApprove.Enabled = False
                        Me.rbReject.Enabled = False
                    Else
                        Me.rbApprove.Enabled = True
                        Me.rbReject.Enabled = True
                    End If
                    _ReqPage = 0
                    cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), _
                                    CType(Session("cnGlobal"), OleDbConnection), _
                                    CStr(Session("TCSV_CurrentProjectID")), _
                                    CStr(Session("TCSV_CurrentEmployeeID")), True)
                ElseIf Request.QueryString("PSubmit").Trim.ToUpper = "FRMVENDORBILL" Then

                    Me.rbApprove.Enabled = True
                    Me.rbReject.Enabled = True
                    _ReqPage = 0
                    cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), _
                                        CType(Session("cnGlobal"), OleDbConnection), _
                                        CStr(Session("TCSV_CurrentProjectID")), _
                                        CStr(Session("TCSV_CurrentEmployeeID")), True)
                End If
            End If

            ' Value and text are both the ID column, which joins EmployeeID, first and last name,
            ' and EMP or VEN with ' |. '. The posted value therefore carries all three parts, and
            ' the submit code cuts the EmployeeID off the front.
            cmbEmp.DataValueField = "ID"
            cmbEmp.DataTextField = "ID"
            cmbEmp.DataBind()
            ' SUPERVISOR is appended after binding as the last item, outside the Employee query.
            ' The submit code uses this value as it stands instead of splitting it.
            cmbEmp.Items.Insert(cmbEmp.Items.Count, "SUPERVISOR")


            Dim str As String
            ' A non-empty Session(SubmitTowhome), or a SUPERVISOR user, supplies the default
            ' target, and the session value is cleared so it applies to one showing only.
            ' Otherwise the user's SubmitTo column is read from Employee, with quotes in the ID
            ' doubled for the SQL literal.
            If Session("SubmitTowhome") <> "" Or Session("gs_UserID") = "SUPERVISOR" Then
                str = Session("SubmitTowhome")
                Session("SubmitTowhome") = ""
            Else
                str = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
            End If

            ' Default target: 0 or an empty value checks SubmitTo and enables the list, 1 checks
            ' the client manager, 2 the project manager and 3 the employee manager. Any other
            ' value leaves no option checked.
            Select Case str
                Case 0
                    Me.rbSubmitTo.Checked = True
                    cmbEmp.Enabled = True
                Case ""
                    Me.rbSubmitTo.Checked = True
                    cmbEmp.Enabled = True
                Case 1
                    Me.rbClientmanager.Checked = True
                Case 2
                    Me.rbProjManager.Checked = True
                Case 3
                    Me.rbEmpManager.Checked = True
            End Select

            ' This runs after the list is bound, because the SubmitTo confirmation text reads the
            ' list's selected value.
            addattributes()

        End If
    End Sub

    ''' <summary>
    ''' Each action option gets a client click script that replaces the onclick of both OK controls
    ''' with a confirm box naming that action. The confirm shown before the postback then matches
    ''' the option last picked in the browser.
    ''' </summary>
    Private Sub addattributes()
        rbApprove.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Do you want to approve the entries?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are You Sure You want Approve the Entries ?')};EnableRB()")
        rbClientmanager.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to submit to Client Manager ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to submit to Client Manager ?')};EnableRB()")
        rbEmpManager.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to submit to Employee Manager ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to submit to Employee Manager ?')};EnableRB()")
        rbProjManager.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to submit to Project Manager ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to submit to Project Manager ?')};EnableRB()")
        rbReject.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to Reject the Entries ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to Reject the Entries ?')};EnableRB()")
        ' The SubmitTo text uses the list value selected when this runs, cut at the first ' |. ',
        ' so 'E100 |. F L |. EMP' gives 'E100'. SUPERVISOR has no separator and stays whole.
        ' Picking another person in the browser does not change this text.
        Dim submitToName As String = cmbEmp.SelectedValue
        If submitToName.IndexOf(" |. ") >= 0 Then
            submitToName = submitToName.Substring(0, submitToName.IndexOf(" |. "))
        End If
        ' Quotes and backslashes are escaped so the ID cannot end the JavaScript string literal it
        ' is placed in.
        submitToName = HttpUtility.JavaScriptStringEncode(submitToName)
        rbSubmitTo.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to Submit the Entries ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to Submit the Entries To " & submitToName & "')};EnableRB()")
        rbUnSubmit.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to UnSubmit the Entries ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to UnSubmit the Entries ?')};EnableRB()")
    End Sub

    ''' <summary>
    ''' Builds the rows for the person list: one ID column per Employee row whose Status is Active
    ''' or null. Each value reads 'EmployeeID |. First Last |. VEN' for rows flagged as IsSub and
    ''' 'EMP' otherwise, with missing names as empty text.
    ''' </summary>
    Public Function ff_Build_ddTables(ByVal FiltersOn As Boolean, ByVal pUserID As String, ByVal MaxRecords As Integer, _
                                        ByVal pDataProvider As String, ByRef CN As OleDbConnection, ByVal pProjectID As String, ByVal pEmployeeID As String, Optional ByVal ShowVndrs As Boolean = False) As System.Data.DataTable

        '==============================================================================================================================================================
        'New function to retrieve Table Data to be bind to the associated Drop Down Tables
        'Parameters:
        '   pXxxxx = Session("XxXx")
        '==============================================================================================================================================================
        Dim dt As New DataTable, ssql As String

        ' JET needs IIF(ISNULL(x)) and a -1 true value for IsSub. The other branch uses the
        ' two-argument ISNULL and a CASE compared with '-1'.
        If pDataProvider = "JET" Then
            ssql = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName) + ' ' +  IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee "
        Else
            ssql = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'') + ' |. ' + (CASE WHEN Employee.IsSub='-1' then 'VEN' ELSE 'EMP' END) as ID FROM Employee "
        End If

        ' ShowVndrs True keeps vendor rows. False adds IsSub = 0, leaving only rows whose flag is
        ' 0.
        If ShowVndrs = True Then
            ssql = ssql & " WHERE (Status='Active' OR Status IS NULL) "
        Else
            ssql = ssql & " WHERE (Status='Active' OR Status IS NULL) and IsSub = 0 "

        End If


        dt = gf_GetDataTable(CN, ssql, 0, 10, 0, True)

        Return dt
    End Function

    ''' <summary>
    ''' Applies the chosen action to each selected expense entry. It loads ExpenseLog rows through
    ''' the WHERE clause the calling screen left in session, finds each ID from Session(SubmitELIDs)
    ''' among them and edits the row in memory. At the end it writes back only the modified rows in
    ''' one update.
    ''' </summary>
    Friend Sub cmdSubmit_ClickEL(ByVal conn As OleDbConnection)

        Dim Strsql As String

        Dim SubmitELIDs() As String
        Dim DataSet As New DataSet

        ' The array must be in session. IDs that fall outside the loaded rows are ignored, because
        ' they are looked up only in the filled table.
        SubmitELIDs = CType(Session("SubmitELIDs"), String())

        ' The command builder derives its UPDATE from this SELECT, so every column the loop writes
        ' (ApprovalStatus, ApprovedBy, ELPosted, LastUpdated) must stay in this list.
        Strsql = "SELECT ExpenseLog.ELID, ExpenseLog.EmployeeID, ExpenseLog.ProjectID, ExpenseLog.ExpID, " & _
                 "ExpenseLog.ELDescription, ExpenseLog.ELCost, ExpenseLog.ELMarkup, ExpenseLog.ELBillable, " & _
                 "ExpenseLog.ELChgAmt, ExpenseLog.ELMemo, ExpenseLog.ELBilled, ExpenseLog.ELBilled, " & _
                "ExpenseLog.ELDate, ExpenseLog.TransactionID, " & _
                "ExpenseLog.ELUnits, ExpenseLog.TransNumOld, ExpenseLog.ELMemoFlag, ExpenseLog.ELPosted, " & _
                "ExpenseLog.ELFlag1, ExpenseLog.ELFlag2, ExpenseLog.ELFlag3, " & _
                "ExpenseLog.ELTax1, ExpenseLog.ELTax2, ExpenseLog.ELTax3, ExpenseLog.ELTaxFlag, " & _
                "ExpenseLog.Reimbursable, ExpenseLog.ELPaid, ExpenseLog.IsProduct, ExpenseLog.isSub, " & _
                "ExpenseLog.LastUpdated, " & _
                "ExpenseLog.ApprovedBy, " & _
                "ExpenseLog.ApprovalStatus " & _
                "FROM ExpenseLog "
        ' TEReviewer picks Session(EL_Where) or Session(ELRevSqlWhere). The value is appended as
        ' it stands, so it must be a complete clause or empty.
        If Session("TEReviewer") = False Then 'Submit From Expense List Screen
            Strsql = Strsql + Session("EL_Where")
        Else
            Strsql = Strsql + Session("ELRevSqlWhere")
        End If


        Dim daView As New OleDbDataAdapter(Strsql, conn)
        ' The builder attached to daView here generates the UPDATE used by daView.Update at the
        ' end, so it must exist before that call.
        Dim cb As New OleDbCommandBuilder(daView)
        ' Fills a table named DataEL, the name the lookups and the final update also use.
        daView.Fill(DataSet, "DataEL")

        Dim msg As String = "Selected entries were successfully Submitted for Approval"
        Dim rows() As DataRow
        For Each SelectedID As String In SubmitELIDs
            ' A Nothing entry in the array is skipped.
            If SelectedID Is Nothing Then
                rows = Nothing
            Else
                ' Finds the loaded row with a DataTable filter on ELID. Only the first match is
                ' edited.
                rows = DataSet.Tables("DataEL").Select("ELID='" & SelectedID.ToString & "'")
            End If


            If Not rows Is Nothing AndAlso rows.Length > 0 Then
                ' Only rows with ELPosted 0 change. Approval sets ELPosted to -1, so an approved
                ' row is skipped on every later call.
                If rows(0)("ELPosted") = 0 Then
                    ' UnSubmit moves status 1, or a null status, to 0. A row in status 2, 3 or 4
                    ' keeps its status.
                    If rbUnSubmit.Checked Then
                        If IsDBNull(rows(0)("ApprovalStatus")) OrElse rows(0)("ApprovalStatus") = 1 Then
                            rows(0).BeginEdit()
                            rows(0)("ApprovalStatus") = 0
                            rows(0).EndEdit()
                        End If
                    ElseIf rbApprove.Checked Then
                        ' Approve sets status 2 and posts the row in two cases: the user may
                        ' approve own entries and the row is the user's (IDs compared
                        ' upper-cased), or giELAllowPost is on, for any row. Otherwise the status
                        ' is left as it is.
                        If Session("gi_ELAllowApproveOwnTime") = True _
                        And (rows(0)("EmployeeID").ToString.ToUpper = Session("gs_UserID").ToUpper) Then
                            rows(0).BeginEdit()
                            rows(0)("ApprovalStatus") = 2
                            rows(0)("ELPosted") = -1
                            rows(0).EndEdit()
                        ElseIf Session("giELAllowPost") <> False Then
                            rows(0).BeginEdit()
                            rows(0)("ApprovalStatus") = 2
                            rows(0)("ELPosted") = -1
                            rows(0).EndEdit()
                        End If
                    ElseIf rbReject.Checked Then
                        ' Reject needs the same rights as approve and moves only status 1 or 3 to
                        ' 4. Null, 0 and 2 stay as they are.
                        If (Session("gi_ELAllowApproveOwnTime") = True _
                        And (rows(0)("EmployeeID").ToString.ToUpper = Session("gs_UserID").ToUpper)) _
                        OrElse Session("giELAllowPost") <> False Then
                            If Not IsDBNull(rows(0)("ApprovalStatus")) Then
                                If rows(0)("ApprovalStatus") = 1 Or rows(0)("ApprovalStatus") = 3 Then
                                    rows(0).BeginEdit()
                                    rows(0)("ApprovalStatus") = 4
                                    rows(0).EndEdit()
                                End If
                            End If
                        End If
                    Else
                        ' Submit first finds the target, then moves the status. Null or 0 become
                        ' 1. Status 1 stays 1 when the target is unchanged and becomes 3 when it
                        ' changes. Status 4 becomes 1. Status 2 and 3 keep status and approver. In
                        ' every case that changes, ApprovedBy takes the target. For example,
                        ' status 1 with ApprovedBy E100 submitted to E200 gives status 3 and
                        ' ApprovedBy E200.
                        rows(0).BeginEdit()

                        Dim CMEMGR As String = ""   'current manager variable

                        ' These three options fill CMEMGR by lookups keyed on the row's ProjectID
                        ' or the user's ID, with single quotes doubled for the SQL literal.
                        If rbClientmanager.Checked Or rbProjManager.Checked Or rbEmpManager.Checked Then
                            If rbClientmanager.Checked Then
                                ' Client manager is the EmployeeID of the project's client,
                                ' reached through a LEFT JOIN. A blank result falls back to the
                                ' project's own EmployeeID.
                                CMEMGR = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(rows(0)("ProjectID")), "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
                                If CMEMGR.Trim = "" Then
                                    CMEMGR = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(rows(0)("ProjectID")), "'", "''") & "'", conn)
                                End If
                            End If
                            If rbProjManager.Checked Then
                                CMEMGR = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(rows(0)("ProjectID")), "'", "''") & "'", conn)
                            End If
                            If rbEmpManager.Checked Then
                                ' Employee manager is the user's own EmpManager. A SUPERVISOR
                                ' user, or a user whose manager comes back blank, falls back to
                                ' the project's EmployeeID.
                                If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                                    CMEMGR = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                                End If
                                If CMEMGR.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                                    CMEMGR = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(rows(0)("ProjectID")), "'", "''") & "'", conn)
                                End If
                            End If

                            If IsDBNull(rows(0)("ApprovalStatus")) Then
                                rows(0)("ApprovalStatus") = 1
                                rows(0)("ApprovedBy") = CMEMGR
                            Else
                                If rows(0)("ApprovalStatus") = 0 Then
                                    rows(0)("ApprovalStatus") = 1
                                    rows(0)("ApprovedBy") = CMEMGR
                                Else
                                    If rows(0)("ApprovalStatus") = 1 Then
                                        If CMEMGR <> rows(0)("ApprovedBy") Then
                                            rows(0)("ApprovalStatus") = 3
                                        End If
                                        rows(0)("ApprovedBy") = CMEMGR
                                    Else
                                        If rows(0)("ApprovalStatus") = 4 Then
                                            rows(0)("ApprovalStatus") = 1
                                            rows(0)("ApprovedBy") = CMEMGR
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' SubmitTo takes the target from the list instead of a lookup. It moves
                        ' the status by the same rules as the manager options above.
                        If rbSubmitTo.Checked Then
                            ' With an empty list the method returns at once, before the update at
                            ' its end. Rows already edited in this call are therefore not written.
                            If cmbEmp.Items.Count = 0 Then Exit Sub
                            Dim CMEMGR2 As String = cmbEmp.SelectedValue.ToString.Trim

                            If CMEMGR2 <> "SUPERVISOR" Then
                                ' Keeps the text before the first ' |. ', which is the EmployeeID:
                                ' 'E100 |. F L |. EMP' becomes 'E100'.
                                CMEMGR2 = CMEMGR2.Substring(0, CMEMGR2.IndexOf(" |. "))
                            End If


                            If IsDBNull(rows(0)("ApprovalStatus")) Then
                                rows(0)("ApprovalStatus") = 1
                                rows(0)("ApprovedBy") = CMEMGR2
                            Else
                                If rows(0)("ApprovalStatus") = 0 Then
                                    rows(0)("ApprovalStatus") = 1
                                    rows(0)("ApprovedBy") = CMEMGR2
                                Else
                                    If rows(0)("ApprovalStatus") = 1 Then
                                        If CMEMGR2 <> rows(0)("ApprovedBy") Then
                                            rows(0)("ApprovalStatus") = 3
                                        End If
                                        rows(0)("ApprovedBy") = CMEMGR2
                                    Else
                                        If rows(0)("ApprovalStatus") = 4 Then
                                            rows(0)("ApprovalStatus") = 1
                                            rows(0)("ApprovedBy") = CMEMGR2
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Every unposted row found gets this stamp, whatever the action did, so each
                    ' one counts as modified and is written back. The server's local time is
                    ' converted to UTC.
                    rows(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                    rows(0).EndEdit()
                Else
                    msg = "Some of the Entries were skipped because they were already Approved"
                End If
            End If
        Next
        If DataSet.HasChanges(DataRowState.Modified) Then

            ' Update receives only rows in ModifiedCurrent state, so untouched and skipped rows
            ' produce no SQL.
            daView.Update(DataSet.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If
        rows = Nothing

    End Sub
    ''' <summary>
    ''' Does the same for time entries as cmdSubmit_ClickEL does for expenses: the same actions and
    ''' status moves on TimeEntry rows from Session(SubmitTEIDs). It uses TEPosted and the flags
    ''' giAllowToApproveTEs and gi_TEAllowApproveOwnTime.
    ''' </summary>
    Friend Sub cmdSubmit_ClickTC(ByVal conn As OleDbConnection)

        Dim Strsql As String

        Dim SubmitTEIDs() As String
        Dim DataSet As New DataSet

        SubmitTEIDs = CType(Session("SubmitTEIDs"), String())

        ' The command builder derives its UPDATE from this column list, so ApprovalStatus,
        ' ApprovedBy, TEPosted and LastUpdated must stay in it.
        Strsql = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated,TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus FROM TimeEntry "
        ' The first flag set among FROM_TCSV, FROM_TCWV, SIMPLETE and TEReviewer picks the session
        ' WHERE clause. With none set, nothing is appended and every TimeEntry row is loaded.
        If Session("FROM_TCSV") = True Then 'Simple View
            Strsql = Strsql + Session("TCSV_Where")
        ElseIf Session("FROM_TCWV") = True Then 'Weekly View
            Strsql = Strsql + Session("TCWV_Where")
        ElseIf Session("SIMPLETE") = True Then
            Strsql = Strsql + Session("TCST_Where")
        ElseIf Session("TEReviewer") = True Then
            Strsql = Strsql + Session("TERevSqlWhere")
        End If

        Dim daView As New OleDbDataAdapter(Strsql, conn)
        Dim cb As New OleDbCommandBuilder(daView)
        ' Constraint checks on the DataSet are off while these rows are loaded and edited.
        DataSet.EnforceConstraints = False

        daView.Fill(DataSet, "dataTE")

        ' Any failure inside is rethrown unchanged by Throw, keeping its original stack trace.
        Try

            Dim msg As String = "Selected entries were successfully Submitted for Approval"

            Dim rows() As DataRow
            For Each SelectedID As String In SubmitTEIDs

                If SelectedID Is Nothing Then
                    rows = Nothing
                Else
                    rows = DataSet.Tables("dataTE").Select("TEID='" & SelectedID.ToString & "'")
                End If
                If Not rows Is Nothing AndAlso rows.Length > 0 Then

                    ' Same rule as for expenses: only rows with TEPosted 0 change, and approval
                    ' sets TEPosted to -1.
                    If rows(0)("TEPosted") = 0 Then

                        If rbUnSubmit.Checked Then

                            If IsDBNull(rows(0)("ApprovalStatus")) OrElse rows(0)("ApprovalStatus") = 1 Then
                                rows(0).BeginEdit()
                                rows(0)("ApprovalStatus") = 0
                                rows(0).EndEdit()
                            End If
                        ElseIf rbApprove.Checked Then
                            If Session("gi_TEAllowApproveOwnTime") = True _
                            And (rows(0)("EmployeeID").ToString.ToUpper = Session("gs_UserID").ToUpper) Then
                                rows(0).BeginEdit()
                                rows(0)("ApprovalStatus") = 2
                                rows(0)("TEPosted") = -1
                                rows(0).EndEdit()
                            ElseIf Session("giAllowToApproveTEs") <> False Then
                                rows(0).BeginEdit()
                                rows(0)("ApprovalStatus") = 2
                                rows(0)("TEPosted") = -1
                                rows(0).EndEdit()
                            End If
                        ElseIf rbReject.Checked Then
                            If (Session("gi_TEAllowApproveOwnTime") = True _
                            And (rows(0)("EmployeeID").ToString.ToUpper = Session("gs_UserID").ToUpper)) _
                            OrElse Session("giAllowToApproveTEs") <> False Then
                                If Not IsDBNull(rows(0)("ApprovalStatus")) Then
                                    If rows(0)("ApprovalStatus") = 1 Or rows(0)("ApprovalStatus") = 3 Then
                                        rows(0).BeginEdit()
                                        rows(0)("ApprovalStatus") = 4
                                        rows(0).EndEdit()
                                    End If
                                End If
                            End If
                        Else
                            rows(0).BeginEdit()

                            Dim CMEMGR As String = ""   'current manager variable
                            If rbClientmanager.Checked Or rbProjManager.Checked Or rbEmpManager.Checked Then
                                If rbClientmanager.Checked Then
                                    CMEMGR = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(rows(0)("ProjectID")), "'", "''") & "'", conn)
                                    If CMEMGR.Trim = "" Then
                                        CMEMGR = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(rows(0)("ProjectID")), "'", "''") & "'", conn)
                                    End If
                                End If
                                If rbProjManager.Checked Then
                                    CMEMGR = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(rows(0)("ProjectID")), "'", "''") & "'", conn)
                                End If
                                If rbEmpManager.Checked Then
                                    If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                                        CMEMGR = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", conn)
                                    End If
                                    If CMEMGR.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                                        CMEMGR = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(rows(0)("ProjectID")), "'", "''") & "'", conn)
                                    End If
                                End If
                                If IsDBNull(rows(0)("ApprovalStatus")) Then
                                    rows(0)("ApprovalStatus") = 1
                                    rows(0)("ApprovedBy") = CMEMGR
                                Else
                                    If rows(0)("ApprovalStatus") = 0 Then
                                        rows(0)("ApprovalStatus") = 1
                                        rows(0)("ApprovedBy") = CMEMGR
                                    Else
                                        If rows(0)("ApprovalStatus") = 1 Then
                                            ' Unlike cmdSubmit_ClickEL, ApprovedBy is rewritten
                                            ' here only when the target changes, and a null
                                            ' ApprovedBy is compared as empty text. For example,
                                            ' status 1 with ApprovedBy E100 and target E100 leaves
                                            ' both unchanged.
                                            If CMEMGR <> rows(0)("ApprovedBy") & "" Then
                                                rows(0)("ApprovalStatus") = 3
                                                rows(0)("ApprovedBy") = CMEMGR
                                            End If
                                        Else
                                            If rows(0)("ApprovalStatus") = 4 Then
                                                rows(0)("ApprovalStatus") = 1
                                                rows(0)("ApprovedBy") = CMEMGR
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            If rbSubmitTo.Checked Then
                                ' As with expenses, an empty list returns before the update, so
                                ' edits made so far in this call are not written.
                                If cmbEmp.Items.Count = 0 Then Exit Sub
                                Dim CMEMGR2 As String = cmbEmp.SelectedValue.ToString.Trim

                                If CMEMGR2 <> "SUPERVISOR" Then
                                    CMEMGR2 = CMEMGR2.Substring(0, CMEMGR2.IndexOf(" |. "))
                                End If


                                If IsDBNull(rows(0)("ApprovalStatus")) Then
                                    rows(0)("ApprovalStatus") = 1
                                    rows(0)("ApprovedBy") = CMEMGR2
                                Else
                                    If rows(0)("ApprovalStatus") = 0 Then
                                        rows(0)("ApprovalStatus") = 1
                                        rows(0)("ApprovedBy") = CMEMGR2
                                    Else
                                        If rows(0)("ApprovalStatus") = 1 Then
                                            ' The & "" turns a null ApprovedBy into empty text
                                            ' before the comparison, so status 1 with no approver
                                            ' moves to 3.
                                            If CMEMGR2 <> rows(0)("ApprovedBy") & "" Then
                                                rows(0)("ApprovalStatus") = 3
                                            End If
                                            rows(0)("ApprovedBy") = CMEMGR2
                                        Else
                                            If rows(0)("ApprovalStatus") = 4 Then
                                                rows(0)("ApprovalStatus") = 1
                                                rows(0)("ApprovedBy") = CMEMGR2
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Every unposted row found is stamped in UTC and is therefore written
                        ' back, even when its status did not change.
                        rows(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                        rows(0).EndEdit()
                    Else
                        msg = "Some of the Time Entries were skipped because they were already Approved"
                    End If
                End If
            Next

            If DataSet.HasChanges(DataRowState.Modified) Then

                daView.Update(DataSet.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
            End If
            rows = Nothing

        Catch ex As Exception
            Dim text As String = ex.Message
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Handles both OK controls. The first matching session flag picks which update methods run and
    ''' which page comes next. The flag is reset before Response.Redirect, which ends the request,
    ''' so the next visit does not take the same branch. TEVB and TEReviewer run the time-entry
    ''' update first, then the expense update.
    ''' </summary>
    Private Sub imgbtnok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imgbtnOK.Click, lnkOK.Click
        Dim conn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        If Session("SIMPLEEL") = True Then
            cmdSubmit_ClickEL(conn)
            Session("SIMPLEEL") = False
            Response.Redirect("..\TimeExpense\SimpleEL.aspx")

        ElseIf Session("SIMPLETE") = True Then
            cmdSubmit_ClickTC(conn)
            Session("SIMPLETE") = False
            Response.Redirect("..\TimeExpense\SimpleTE.aspx")

        ElseIf Session("AJAX") = True Then
            cmdSubmit_ClickTC(conn)
            Session("AJAX") = False
            Response.Redirect("..\TimeExpense\TC1_AJAX.aspx")

        ElseIf Session("TEVB") = True Then
            cmdSubmit_ClickTC(conn)
            cmdSubmit_ClickEL(conn)
            Session("TEVB") = False
            Response.Redirect("..\VendorBills\frmVendorBills.aspx")

        ElseIf Session("TEReviewer") = True Then

            cmdSubmit_ClickTC(conn)
            cmdSubmit_ClickEL(conn)
            Session("TEReviewer") = False
            Response.Redirect("..\TimeExpense\Reviewer.aspx")

        ElseIf Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True Then 'For Weekly View
            ' The three view paths reset no flags and run one update each: the weekly and simple
            ' views update time entries, and the expense list updates expenses.
            cmdSubmit_ClickTC(conn)
            Response.Redirect("..\TimeExpense\TC2.aspx")

        ElseIf Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False Then 'For Simple View
            cmdSubmit_ClickTC(conn)
            Response.Redirect("..\TimeExpense\TC1.aspx")

        ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
            cmdSubmit_ClickEL(conn)
            Response.Redirect("..\TimeExpense\EL1.aspx")
        End If

    End Sub
    ''' <summary>
    ''' Runs the same dispatch as imgbtnok_Click, without the SIMPLEEL and TEVB branches.
    ''' </summary>
    Private Sub lnkOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim conn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        If Session("SIMPLETE") = True Then
            cmdSubmit_ClickTC(conn)
            Session("SIMPLETE") = False
            Response.Redirect("..\TimeExpense\SimpleTE.aspx")

        ElseIf Session("AJAX") = True Then
            cmdSubmit_ClickTC(conn)
            Session("AJAX") = False
            Response.Redirect("..\TimeExpense\TC1_AJAX.aspx")

        ElseIf Session("TEReviewer") = True Then

            cmdSubmit_ClickTC(conn)
            cmdSubmit_ClickEL(conn)
            Session("TEReviewer") = False
            Response.Redirect("..\TimeExpense\Reviewer.aspx")

        ElseIf Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True Then 'For Weekly View
            cmdSubmit_ClickTC(conn)
            Response.Redirect("..\TimeExpense\TC2.aspx")

        ElseIf Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False Then 'For Simple View
            cmdSubmit_ClickTC(conn)
            Response.Redirect("..\TimeExpense\TC1.aspx")

        ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
            cmdSubmit_ClickEL(conn)
            Response.Redirect("..\TimeExpense\EL1.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Leaves without saving: removes the selected time-entry IDs and returns to the calling page.
    ''' Response.Redirect ends the request, so the first match wins. The order is AJAX, then the
    ''' three view flag sets, then SIMPLETE, TEReviewer, TEVB and SimpleEL. Only the matched
    ''' branch's flag, if it has one, is reset.
    ''' </summary>
    Private Sub imgbtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnCancel.Click
        Session.Remove("SubmitTEIDs")
        If Session("AJAX") = True Then
            Session("AJAX") = False
            Response.Redirect("..\TimeExpense\TC1_AJAX.aspx")
        Else
            If Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True Then
                Response.Redirect("..\TimeExpense\TC2.aspx")
            ElseIf Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False Then
                Response.Redirect("..\TimeExpense\TC1.aspx")
            ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
                Response.Redirect("..\TimeExpense\EL1.aspx")
            End If

            If Session("SIMPLETE") = True Then
                Session("SIMPLETE") = False
                Response.Redirect("..\TimeExpense\SimpleTE.aspx")
            End If
            If Session("TEReviewer") = True Then
                Session("TEReviewer") = False
                Response.Redirect("..\TimeExpense\Reviewer.aspx")
            End If
            If Session("TEVB") = True Then
                Session("TEVB") = False
                Response.Redirect("..\VendorBills\frmVendorBills.aspx")
            End If
            If Session("SimpleEL") = True Then
                Session("SimpleEL") = False
                Response.Redirect("..\TimeExpense\SimpleEL.aspx")
            End If
        End If


    End Sub
    ''' <summary>
    ''' Takes the same steps as imgbtnCancel_Click, for the text link.
    ''' </summary>
    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Session.Remove("SubmitTEIDs")
        If Session("AJAX") = True Then
            Session("AJAX") = False
            Response.Redirect("..\TimeExpense\TC1_AJAX.aspx")
        Else
            If Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True Then
                Response.Redirect("..\TimeExpense\TC2.aspx")
            ElseIf Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False Then
                Response.Redirect("..\TimeExpense\TC1.aspx")
            ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
                Response.Redirect("..\TimeExpense\EL1.aspx")
            End If

            If Session("SIMPLETE") = True Then
                Session("SIMPLETE") = False
                Response.Redirect("..\TimeExpense\SimpleTE.aspx")
            End If
            If Session("TEReviewer") = True Then
                Session("TEReviewer") = False
                Response.Redirect("..\TimeExpense\Reviewer.aspx")
            End If
            If Session("TEVB") = True Then
                Session("TEVB") = False
                Response.Redirect("..\VendorBills\frmVendorBills.aspx")
            End If
            If Session("SimpleEL") = True Then
                Session("SimpleEL") = False
                Response.Redirect("..\TimeExpense\SimpleEL.aspx")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads the person list with vendor rows when the box is checked and without them otherwise,
    ''' then appends SUPERVISOR again. The list is enabled only while SubmitTo is checked. The
    ''' project and employee arguments always come from the TCSV_ keys.
    ''' </summary>
    Protected Sub chk_ShowVendors_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_ShowVendors.CheckedChanged
        If chk_ShowVendors.Checked = True Then
            cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), _
                                    CType(Session("cnGlobal"), OleDbConnection), _
                                    CStr(Session("TCSV_CurrentProjectID")), _
                                    CStr(Session("TCSV_CurrentEmployeeID")), True)

        Else
            cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), _
                                    CType(Session("cnGlobal"), OleDbConnection), _
                                    CStr(Session("TCSV_CurrentProjectID")), _
                                    CStr(Session("TCSV_CurrentEmployeeID")), False)

        End If
        ' Both fields are ID, as in Page_Load, so the rebuilt items keep the ' |. ' format the
        ' submit code splits.
        cmbEmp.DataValueField = "ID"
        cmbEmp.DataTextField = "ID"
        cmbEmp.DataBind()
        cmbEmp.Items.Insert(cmbEmp.Items.Count, "SUPERVISOR")

        If rbSubmitTo.Checked = True Then
            cmbEmp.Enabled = True
        Else
            cmbEmp.Enabled = False
        End If
    End Sub


    'Adding parameter of Buttons Click to display confirmation while changing the radiobutton value
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' On each render with a list item selected, gives both OK controls a confirm text matching
        ' the option checked on the server. Clicking another option in the browser replaces it
        ' through the scripts from addattributes.
        If Not cmbEmp.SelectedIndex = -1 Then
            If rbReject.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Reject the Entries ?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Reject the Entries ?');")

            ElseIf rbUnSubmit.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to UnSubmit the Entries ?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to UnSubmit the Entries ?');")

            ElseIf rbApprove.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Approve the Entries ?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Approve the Entries ?');")

            ElseIf rbClientmanager.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Submit to Client Manager ?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Submit to Client Manager ?');")

            ElseIf rbEmpManager.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Submit to Employee Manager ?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Submit to Employee Manager ?');")

            ElseIf rbProjManager.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Submit to Project Manager ?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Submit to Project Manager ?');")

            ElseIf rbSubmitTo.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Submit the Entries ?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are You Sure, You want to Submit the Entries ?');")
            Else
                ' No option is checked, so the script shows an alert and returns false, which
                ' stops the click from posting back.
                imgbtnOK.Attributes.Add("onclick", "javascript:alert('Please specify to whom submit Entries! .');return false;")
                lnkOK.Attributes.Add("onclick", "javascript:alert('Please specify to whom submit Entries! .');return false;")
            End If
        End If
    End Sub

    Protected Sub rbSubmitTo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSubmitTo.CheckedChanged

    End Sub
End Class
