Imports System.Collections.Generic
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Globalization
Imports WebSuite.BQENUMS

Partial Public Class TimeEntryPage
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
#Region "New Functions Added"
#Region "setSecurity"
    Private Sub setSecurity()
        If Session("gb_SecurityOn") = True Then
            'is find allowd?
            If Session("MainSecurity_Find") = False Then
                lnkFind.Enabled = False
                cmdFind.Enabled = False
            Else
                lnkFind.Enabled = True
                cmdFind.Enabled = True
            End If
            'can user use time cards ?
            If Session("giAllowToUseTC") = False Then
                ' Response.End stops the request here, so none of the button settings below
                ' are applied.
                Response.Write("<center><font face=Arial><b>You don't have Web Suite Permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If
            '******************************************************* Save/edit Time card button *****************************************
            'is allow to  save ?
            If Session("giTEAllowUpdate") = True Then
                cmdUpdate.Enabled = True
                lnkUpdate.Enabled = True
                cmdSubmit.Enabled = True
                lnkSubmit.Enabled = True
            Else
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                cmdSubmit.Enabled = False
                lnkSubmit.Enabled = False
            End If
            '******************************************************* Delete Time card button *****************************************
            'is allow to Delete
            If Session("giTEAllowDelete") = True Then
                cmdDelete.Enabled = True
                lnkDelete.Enabled = True
            Else
                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
            End If
            '******************************************************* New Time card button *****************************************
            'is allow to add new
            If Session("giTEAllowAddNew") = True Then
                cmdSave.Enabled = True
                lnkSave.Enabled = True
                cmdNew.Enabled = True
                lnkNew.Enabled = True
            Else
                cmdSave.Enabled = False
                lnkSave.Enabled = False
                cmdNew.Enabled = False
                lnkNew.Enabled = False
            End If
            If Session("giTERUDNUrTEs") = True Then

            End If
            'is allow to approve
            If Session("giAllowToApproveTEs") = True Then
                chkApproved.Enabled = True
            Else
                chkApproved.Enabled = False
            End If
            'is allow to change billable
            If Session("giAllowBN_NB") = True Then
                chkBillable.Enabled = True
            Else
                chkBillable.Enabled = False
            End If
            'is allow to print
            If Session("giTEAllowPrint") = True Then
                cmdPrint.Enabled = True
                lnkPrint.Enabled = True
            Else
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
                ' Removing onclick stops the link's client script from running while it is
                ' disabled. The enabled branch does not add it back.
                lnkPrint.Attributes.Remove("onclick")
            End If
            'is allow to  Adjust Date on TC/TE.
            If Session("giTEAdjustDateBeyondSystemSettings") = True Then

            End If
            'is allow to Alter billed Time entries.
            If Session("gi_TEAllowBilledEdit") = True Then

            End If
            'Is Allow Add MEMO
            If Session("giTEAllowMemo") = True Then
                txtTEMemo.Enabled = True
            Else
                txtTEMemo.Enabled = False
            End If
            'Are Bill/cost rates allowed.
            If Session("gi_TEShowBill_CostRates") = True Then
                txtTEBillRate.Visible = True
                txtTECostRate.Visible = True
                lblTECostRate.Visible = True
                lblTEBillRate.Visible = True
            Else
                txtTEBillRate.Visible = False
                txtTECostRate.Visible = False
                lblTECostRate.Visible = False
                lblTEBillRate.Visible = False
            End If
            'is allow to change Posted Time Cards
            If Session("gi_TEAllowPostedEdit") = True Then

            End If
            'Are they allowed to edit the description?
            If Session("gi_TEAllowDescriptionEdit") = True Then
                txtTEDescription.ReadOnly = False
            Else
                txtTEDescription.ReadOnly = True
            End If
            'Can the click the calender with the rates and time expenses for the employee?
            If Session("gi_TEAllow_RUD_EmpMNGR") = True Then

            End If
            'Can they Enter OT.
            If Session("gi_TEAllow_OT") = True Then
                chkOT.Enabled = True
            Else
                chkOT.Enabled = False
            End If
            'Are they allowed to see the hours spent on TC/TE ONLY OR ?
            If Session("giTEAccesTopEval") = True Then

            End If
        Else
            ' With security off, only these controls are switched on. Every other control
            ' keeps its markup default.
            cmdPrint.Enabled = True
            lnkPrint.Enabled = True
            cmdSubmit.Enabled = True
            lnkSubmit.Enabled = True
            chkApproved.Enabled = True
        End If
    End Sub
#End Region
#End Region

#Region "Local variables"
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property [ApplicationInstance]() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance(), ASP.global_asax)
        End Get
    End Property

#End Region

#Region " Check Session functions "


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'check for every page if the user has loged out, don't allow user to come back by just pressing back button
        Session("Timercount") = Now
        ' Timercount is stamped before this check, so even a request rejected here updates it.
        ' A session whose stored ID differs from the current SessionID is treated as expired,
        ' and Response.End stops the rest of Page_Load.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        'User did not login from the login page.
        If Session("MainSecurity_TC") = False Then
            Response.Write("<center><font face=Arial><b>You don't have Web Suite Permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If

        'TO GET THE DATA USING AJAX WE NEED CONNECTION AND THE DATABASE PROVIDER TYPE
        'CHECK DATABASE PROVIDER
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            'SET DATABASE PROVIDER TO DROPDOWNS
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            'SET DATABASE PROVIDER TO DROPDOWNS
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name :"
        lblActivityID.Text = Session("Activity_CustomLabel") & ":"
        ' This is set on every request, before the postback check.
        Session("IS_FRMTC2_LOADED") = True
        ' The tooltip text says 50 regardless of the MaximumRecords limit set below.
        lnkLastTen.ToolTip = "Show recently used 50 " & Session("gs_Project_CusLabels_0") & "(s) and " & Session("Activity_CustomLabel") & "(s)"

        'Get decimal places from global
        txtDecPlaces.Value = Session("No_Decimals")

        ' This is added on every request, so client script can rely on it after postbacks too.
        GeneralProcedures.gp_AddGlobalClientVar(Page) 'add global client variable

        If Not Page.IsPostBack Then

            lblCompany.Text = Session("CoName")
            ' Go back on this page from Timecard page.
            Session("ReturnURL") = "TimeExpense\TC2.aspx"

            'SET LABELS ON VIEW BY DD AS PER CODB
            cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            ' The item order must match the view-by indexes tested below: employee, project,
            ' vendor.
            cmbViewBy.Items(1).Text = Session("gs_Project_CusLabels_0")
            cmbViewBy.Items(2).Text = Session("VNDRCustonLabel")

            'SET FLAG LABELS ON CHECKBOXS AS PER CODB.
            chkFlag1.Text = Session("TECustomLabelFlag1")
            chkFlag2.Text = Session("TECustomLabelFlag2")
            chkFlag3.Text = Session("TECustomLabelFlag3")

            'CALL THIS FUNCTION TO REMOVE LABELS BEHIND CALENDAR SHOWN IN INTERNET EXPLORER
            fp_ControlStyleforMAC()

            'GET TIME CARD USER SECURITY
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))

            'GET OTHER TC2 SETTINGS
            fp_GetOtherSettings()

            ''module function to populate start and stop times
            GeneralProcedures.PopulateStartTimeAndEndTimeCombos(ddStartTime, ddStopTime, Session("SSTimeIncr"), True)

            'GET CUSTOM LABELS AND TYPES
            fp_GetCustomLabelAndTypes_CustomFields()

            'FORMAT CONTROL AS PER SETTINGS
            fp_ControlAttributes()

            'Set filter values for TimeEntries Grid.
            If Session("giTERUDNUrTEs") = False Then
                ' The grid is limited to the user's own entries only when they may not see all
                ' entries and lack manager rights. Otherwise the filter is empty.
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    Session("gs_EmpFilter") = ""
                Else
                    ' Quotes in the user ID are doubled before it goes into the SQL literal.
                    ' For example, O'Neil becomes 'O''Neil'.
                    Session("gs_EmpFilter") = " AND (EmployeeID=" & "'" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If
            Else
                Session("gs_EmpFilter") = ""
            End If

            'Set whether to apply the filter in Grid
            Dim fbFiltersON As Boolean
            fbFiltersON = chkFilters.Checked

            'Set SQL string for the Grid
            Session("TCWV_Select") = "SELECT TEID, TEDate, ProjectID, EmployeeID, ActivityID, aHours, TEHours, TEDescription, ProjectName, TEBill, TEPosted FROM TimeEntry "
            ' The first grid query matches only rows with an empty EmployeeID. TCWV_OrderBy is
            ' not set in this method, and if it is Nothing it concatenates as an empty string.
            Session("TCWV_Where") = "WHERE EmployeeID = '' "
            Session("TCWV_sSQL") = Session("TCWV_Select") & Session("TCWV_Where") & Session("gs_EmpFilter") & Session("TCWV_OrderBy") & ";"

            'Set app setting DB values 
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_FRMTIMECARD_IGNORE_OT", "0", False, ""))

            'Set Project and Activity control as per CODB
            Session("TCWV_CurrentProjectID") = ""
            Session("TCWV_CurrentEmployeeID") = ""
            Session("TCWV_CurrentActivityID") = ""

            'CHECK CONDITION ON VIEWBY
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then

                'SET FILTER VALUES FOR DDLs
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
                obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
            Else
                'SET FILTER VALUES FOR DDLs
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
                obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
            End If

            'SET FILTER VALUES FOR DDLs
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked
            ' This is an SQL expression that joins ID and name. Project P100 named Main would
            ' list as "P100 |. Main".
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"


            If Not Session("MaximumRecords") Is Nothing Then
                obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
            Else
                ' With no MaximumRecords in session, the lists are capped at 1000 rows.
                obj_GetDataTable.MaximumRecords = 1000
            End If

            If Not Session("UseProjectCtrl") Is Nothing Then
                obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
            Else
                obj_GetDataTable.ProjectControl = False
            End If
            obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
            obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
            obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

            ''all the grid and dropdown tables data will get from ajax
            Session("TcWVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.EmpVen, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
            Session("TcWVEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Employees, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
            Session("TcWVVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Vendors, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
            Session("TcWVProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
            Session("TcWVActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)


            'Get Values for controls
            fp_GetLastUserInfo()

            'To Refill the dropdown lists on click of new button. 
            Session("TCWV_ReFillDDs") = True

            'SET LAST PROJ/ ACT VALUES
            Session("TCWV_LastProjectID") = ""
            Session("TCWV_LastEmployeeID") = ""
            Session("TCWV_LastActivityID") = ""
            Session("PreviousTEIDCol") = 0
            Session("PreviousRow") = 0

            'Set Todays date on Bottom DDs
            On Error Resume Next
            ddMonth2.SelectedValue = Month(Now())
            ddDay2.SelectedValue = Day(Now())
            ddYear2.SelectedValue = Year(Now())
            On Error GoTo 0

            'Set First Date Of Week
            Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
            ' "0" leaves the calendar's default start day. Any other value is shifted down by
            ' one to fit the FirstDayOfWeek enum, so a stored 2 becomes 1, which is Monday.
            If Session("FirstDayOfWeek") <> "0" Then
                Calendar1.FirstDayOfWeek = CType(Session("FirstDayOfWeek"), Integer) - 1
            End If

            'call to set security as per codb.
            setSecurity()

            ''DISABLE BUTTON
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdSubmit.Enabled = False
            lnkSubmit.Enabled = False
            ''DISABLE BUTTON
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            ddStartTime.Visible = False
            ddStopTime.Visible = False
            Label1.Visible = False
            Label2.Visible = False
            ' This relies on setSecurity having run first, because cmdNew.Enabled carries the
            ' add-new right. The handler is called with Nothing as its EventArgs, so it must
            ' not read e.
            If cmdNew.Enabled = True Then
                cmdNew_Click(cmdNew, Nothing)
            End If

            ' TO SET THE LOCATION OF DAYS AND MONTH LIST BOXES'
            GeneralProcedures.gp_SetDDmonthDDdayLocation(ddMonth, ddDay) 'for dates at top left
            GeneralProcedures.gp_SetDDmonthDDdayLocation(ddMonth2, ddDay2) 'for dates at bottom left

        Else
            'TO SAVE ENTERED VALUES ON POSTBACK
            txtProjectName.Text = Request.Form("txtProjectName")
            txtTEDescription.Text = Request.Form("txtTEDescription")
        End If


        ' These two settings are read on every request, postbacks included. The default is "0"
        ' when no setting is stored.
        fb_ApplyToBHoursOnly = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", "0", False, "")
        fb_EvaluateTEBillableOnly = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, "")

    End Sub


#End Region

End Class
