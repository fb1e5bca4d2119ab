' Serves an expense log web form: every request checks the session and the expense log permission,
' sets labels from session custom labels and picks an Access or SQL data helper from the provider
' setting. Only on the first load does it build the employee filter and the default SQL pieces in
' session, set up the view and date controls, disable the action buttons, and cache the lookup
' tables in session before calling fp_Refresh. Postbacks only copy the project name back from the
' posted form. Each request registers a client CallServer function for callbacks, the grid gets
' number formats at init, and selecting a row loads that entry's details.
Imports System.Data.OleDb
Imports WebSuite.BQENUMS

Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The ID stored in session must equal the current SessionID; otherwise a message is
        ' written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        ' Users without the expense log permission flag get a message and the request ends here in
        ' the same way.
        If Session("MainSecurity_EL") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If
        lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name :"
        lblExpenseID.Text = Session("EC_CustomLabel") & ":"
        TimeEntryLink.Text = "Record " & Session("TECustomLabel").ToString
        ' Only the provider value "JET" (any case) selects the Access database type; every other
        ' value uses SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), DORVEDOR_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), DORVEDOR_DataBaseType.SQL)
        End If
        lnkLastTen.ToolTip = "Show recently used 50 " & Session("gs_Project_CusLabels_0") & "(s) and " & Session("EC_CustomLabel") & "(s)" 'rev 10/21/2004
        ' Passes the decimal places setting into the page through this field.
        txtDecPlaces.Value = Session("No_Decimals") 'rev 01/20/2010

        ''AJAX
        Call gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Then 'first time only
            lblCompany.Text = Session("CoName")
            Session("ReturnURL") = "TimeExpense/EL1.aspx"
            cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items(1).Text = Session("gs_Project_CusLabels_0")
            cmbViewBy.Items(2).Text = Session("VNDRCustonLabel")
            Call fp_GetExpenseLogUserSecurity(Session("gs_UserID"))
            ' A user who can read all data gets no filter, and so does a manager allowed to work
            ' with their employees' rows; anyone else is limited to their own EmployeeID, with
            ' single quotes doubled, so an ID AB'C becomes 'AB''C'.
            If Session("giELReadAllEmpData") = False Then
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    Session("gs_EmpFilter") = "" 'Can READ/UPDATE/DELETE ONLY Employees of this Manager
                Else
                    Session("gs_EmpFilter") = " AND (EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "') " 'cannot access other employees info on EL
                End If
            Else
                Session("gs_EmpFilter") = ""
            End If
            Call fp_GetCustomLabelAndTypes_CustomFields() 'Custom labels used in this series were set in frmUDEFCustLabels.aspx
            Call fp_GetOtherSettings()
            Call fp_ControlAttributes()
            Dim bFilters As Boolean
            bFilters = chkFilters.Checked
            ' The select, where and order by parts are kept in session so later code can rebuild
            ' the query; the starting WHERE matches only rows with an empty EmployeeID.
            Session("EL_Select") = "SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, " & _
                "ELUnits, ELCost, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, ELMemoFlag, VendorBillID,CreatedOn " & _
                 "FROM ExpenseLog "
            Session("EL_Where") = "WHERE EmployeeID = '' "
            ' With filters checked, the session EL_EmpFilter text is placed between the where
            ' clause and the order by clause.
            If bFilters Then
                Session("EL_sSQL") = Session("EL_Select") & Session("EL_Where") & Session("EL_EmpFilter") & Session("EL_OrderByEL") & ";"
            Else
                Session("EL_sSQL") = Session("EL_Select") & Session("EL_Where") & Session("EL_OrderByEL") & ";"
            End If

            If Session("Use_EmpfromBudgetOnly") = True Then
            End If
            Session("EL_CurrentProjectID") = ""
            Session("EL_CurrentEmployeeID") = ""
            Session("EL_CurrentExpenseID") = ""

            ' Index 0 is the employee view, index 2 the vendor view and anything else the project
            ' view, which swaps the two labels; ViewBy stays the employee label in the vendor view
            ' too.
            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
                lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
                Session("ViewBy") = Session("gs_Employee_CusLabels_0")
                lnkLastTen.Visible = True
            ElseIf cmbViewBy.SelectedIndex = 2 Then
                lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
                lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
                Session("ViewBy") = Session("gs_Employee_CusLabels_0")
                lnkLastTen.Visible = True
            Else
                lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
                lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
                Session("ViewBy") = Session("gs_Project_CusLabels_0")
                lnkLastTen.Visible = True
            End If
            Call fp_GetLastUserInfo()
            Session("EL_ReFillDDs") = True
            Session("EL_LastProjectID") = ""
            Session("EL_LastEmployeeID") = ""
            Session("EL_LastExpenseID") = ""
            ' From here to the end of Page_Load a runtime error just moves on to the next
            ' statement, so a date missing from a dropdown does not stop the load.
            On Error Resume Next
            ddMonth2.SelectedValue = Month(Now())
            ddDay2.SelectedValue = Day(Now())
            ddYear2.SelectedValue = Year(Now())
            ' A setting of "0" keeps the calendar default; otherwise the value is shifted down by
            ' one, so "2" becomes 1, which is Monday in the Calendar's week day enum.
            If Session("FirstDayOfWeek") <> "0" Then Calendar1.FirstDayOfWeek = CInt(Session("FirstDayOfWeek")) - 1
            Call fp_SetSecurity()
            ' Every action button and its link starts disabled, even after fp_SetSecurity; the New
            ' click below is the path that sets up an entry.
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdSubmit.Enabled = False
            lnkSubmit.Enabled = False
            cmdCancelAll.Enabled = False
            lnkCancelAll.Enabled = False
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            ' The flag is cleared at once so the approver view applies to one load only.
            If Session("ShowSubmitted") = True Then 'coming from OAD page
                Session("ShowSubmitted") = False
                If Session("ShowSubmittedEmpID") <> "" Then
                    If Session("ShowSubmittedEmpID").ToString.Length > 0 Then
                        cmbViewBy.SelectedIndex = 0
                        ' Keeps the part before " |. ", so "E01 |. Some Name" gives "E01".
                        txtEmpProj.Text = Split(Session("ShowSubmittedEmpID"), " |. ")(0)
                    End If
                    ' Limits the refresh to rows this user is named as approver on, showing all
                    ' periods with the Submitted filter.
                    Session("ApprovedBy") = " AND ApprovedBy='" & Replace(Session("gs_UserID"), "'", "''") & "' " 'passed to fp_Refresh function
                    Session("ShowSubmittedEmpID") = "" 'time entry was coming from OAD (approver) page to approve the presented rows
                    cmbPeriod.SelectedValue = "All"
                    ddApplyFilters.SelectedValue = "Submitted"
                End If
            End If
            ' In the employee and vendor views the first text box holds the employee and the
            ' second the project; the project view reverses them.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
                obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
            Else
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
                obj_GetDataTable.CurrentProjectID = txtEmpProj.Text

            End If
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ' Defaults to 1000 records and no project control when the session has no value.
            If Session("MaximumRecords") IsNot Nothing Then
                obj_GetDataTable.MaximumRecords = CType(Session("MaximumRecords"), Integer)
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If
            If Session("UseProjectCtrl") IsNot Nothing Then
                obj_GetDataTable.ProjectControl = CType(Session("UseProjectCtrl"), Boolean)
            Else
                obj_GetDataTable.ProjectControl = False
            End If
            obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
            obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
            obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")


            ' The helper settings above must be in place before these calls; the five active
            ' lookup tables are stored in session so later requests can reuse them.
            Session("ExpEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.EmpVen, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ExpenseLogPage)
            Session("ExpEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Employees, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ExpenseLogPage)
            Session("ExpVendorTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Vendors, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ExpenseLogPage)
            Session("ExpProjectTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ExpenseLogPage)
            Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Expenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ExpenseLogPage)

            Call fp_Refresh(0) 'rev 11/08/2008 , rev 08/04/2014
            ' When security leaves New enabled, its handler runs now so the form opens ready for a
            ' new entry.
            If cmdNew.Enabled Then Call cmdNew_Click(cmdNew, Nothing)
            Call gp_SetDDmonthDDdayLocation(ddMonth2, ddDay2)
            Call gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
            Call gp_SetDDmonthDDdayLocation(Me.ddMonthPaid, Me.ddDayPaid)

        Else
            ' Reads the browser's posted value for the project name directly from the request.
            txtProjectName.Text = Request.Form("txtProjectName")
        End If

        'ajax
        Dim cbReference As [String] = Page.ClientScript.GetCallbackEventReference(Me, "arg", "ReceiveServerData", "context")
        ' Wraps the callback reference in a client function CallServer(arg, context) whose results
        ' go to ReceiveServerData; the "CallServer" key keeps the block from being registered
        ' twice on a page.
        Dim callbackScript As String = ""
        callbackScript = callbackScript & "function CallServer(arg, context) { " & cbReference & "} ;"
        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "CallServer", callbackScript, True)
    End Sub

    ''' <summary>
    ''' Formats come from No_Decimals: with 2, Units uses "{0:F2}" so 1.5 shows 1.50, and Cost and
    ''' Amount use currency with 2 decimals; a header not found is skipped.
    ''' </summary>
    Protected Sub gridEL_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEL.Init
        Dim Column As BoundColumn
        Column = GetColumnByHeaderText(gridEL, "Units")
        If Not Column Is Nothing Then Column.DataFormatString = "{0:F" & Session("No_Decimals") & "}"
        Column = GetColumnByHeaderText(gridEL, "Cost")
        If Not Column Is Nothing Then Column.DataFormatString = "{0:C" & Session("No_Decimals") & "}"
        Column = GetColumnByHeaderText(gridEL, "Amount")
        If Not Column Is Nothing Then Column.DataFormatString = "{0:C" & Session("No_Decimals") & "}"
    End Sub

    ''' <summary>
    ''' Choosing a grid row loads that expense entry's details through GetExpenseEntryDetails.
    ''' </summary>
    Private Sub gridEL_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEL.SelectedIndexChanged
        GetExpenseEntryDetails()
    End Sub

End Class
