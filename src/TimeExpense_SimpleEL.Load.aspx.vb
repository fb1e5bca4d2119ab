Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Drawing.Color
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports WebSuite.AJAXEngine


Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    Protected WithEvents gridELSimple As System.Web.UI.WebControls.GridView

    Protected WithEvents cmbViewBy As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtEmpProj As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ddMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTotalBillablePerc As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBillableUnits As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblNonBillableUnits As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalUnits As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnJournal As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnInvoice As Global.System.Web.UI.WebControls.CheckBox

#Region " Page Variables "

    '** AJAX **
    Dim obj_GetDataTable As GetDataTables

#End Region

    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
    Protected WithEvents lstExpense As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lstProject As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Calendar1 As System.Web.UI.WebControls.Calendar
    Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlMemo As System.Web.UI.WebControls.Panel


    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtHiddenIsDirty As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtShowAmount As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenF1 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Turns off client and proxy caching so that Back or a cached copy cannot show a stale
        ' week or replay an old form.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        ' Response.End stops the request at once, so nothing below runs for an expired or foreign
        ' session.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        ' With Option Strict off, a missing key compares as Nothing = False, which is True, so an
        ' unset permission also denies access.
        If Session("MainSecurity_EL") = False Then
            Response.Write("<center><font face=Arial><b>You do not have proper permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If

        '** AJAX **
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            ' Only the exact provider text JET (any case) selects Access; every other value is
            ' treated as SQL Server. A missing gs_DataProvider throws on ToString.
            obj_GetDataTable = New GetDataTables(Session("cnGlobal"), WebSuite.BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New GetDataTables(Session("cnGlobal"), WebSuite.BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        Session("IS_FRMST_LOADED") = True

        '**********************************
        '** Added code here for reminder  
        '*********************************
        Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        txtDecPlaces.Value = Session("No_Decimals")

        gp_AddGlobalClientVar(Me.Page)

        'New Validation being done for billable hours, as per requirement SC_305
        'is there a setting?
        Dim ls_settings_ret As Object = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, "")
        ' An empty setting turns the check on. Otherwise 0 turns it off and any other number turns
        ' it on, so the default "-1" means on. Non-numeric text makes CInt throw.
        If Trim(ls_settings_ret) <> "" Then
            'yes, then set that value to evaluate SC_305 code changes
            If CInt(ls_settings_ret) = 0 Then
                'False
                fb_EvaluateTEBillableOnly = False
            Else
                'True
                fb_EvaluateTEBillableOnly = True
            End If
        Else
            'no, then turn ON SC_305 code changes
            fb_EvaluateTEBillableOnly = True
        End If

        If Not Page.IsPostBack Then

            'This local variable "Session("SEL_IEDoublePostBackProblem")" is for dealing with a problem specifically with IE.
            'IE, every now and then (randomly), will post back twice, seemingly very close, but enough to cause a problem in
            'the SimpleEL code.  I believe the problem is caused by IE being to quick to click twice which would be one possible cause,
            'BUT, it is a completely different thing, for by the time you notice the posting problem (two saves are attempted,) you
            'navigate away from the page and then back to it BEFORE the page can redirect to Main Menu.  In IE you will then see the two
            'saves a second time because SimpleEL is remembering that IE posted back twice instead of self-correcting it.  (This corrected at least
            'one doublepost bug.)
            Session("SEL_IEDoublePostBackProblem") = True

            lblTotalUnits.Visible = False
            lblTotalBillablePerc.Visible = False
            lblBillableUnits.Visible = False
            lblNonBillableUnits.Visible = False

            Session("AUTOFILL_SIMPLE_TC") = gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_TC", "-1", True, Session("gs_UserID").ToUpper)
            Session("AUTOFILL_SIMPLE_ROWCOUNT") = gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_ROWCOUNT", "10", True, Session("gs_UserID").ToUpper)

            'If there is no user configuration for this value, turn on the global setting.
            If Session("AUTOFILL_SIMPLE_TC") = "" Then Session("AUTOFILL_SIMPLE_TC") = True
            If Session("AUTOFILL_SIMPLE_ROWCOUNT") = "" Then Session("AUTOFILL_SIMPLE_ROWCOUNT") = "10"

            '1st time we get into the page, we clean the session variable for project and employee to prevent future problems.
            Session("ELSTEmployeeTableAJAX") = Nothing
            Session("ELSTVendorTableAJAX") = Nothing
            Session("ELSTProjectTableAJAX") = Nothing
            Session("ExpenseTableAJAX") = Nothing

            DefineDataTable()
            ' ViewState holds this same table object and serializes it when the page saves state,
            ' so the rows added next are kept. Postbacks read it back from ViewState.
            Me.ViewState.Add("CurrentTable", dtNew)
            Dim counter As Integer

            ' Starts the grid with five blank rows (0 to 4).
            For counter = 0 To 4
                Dim row1 As DataRow = dtNew.NewRow()
                dtNew.Rows.Add(row1)
            Next

            'only allow 1,2,3-yes 4-no for Submitted and Approved
            Call fp_GetExpenseLogUserSecurity(Session("gs_UserID"))

            '** Set the header Labels **
            Me.gridELSimple.Columns(0).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            Me.gridELSimple.Columns(1).HeaderText = Session("EC_CustomLabel") & " ID"

            Me.gridELSimple.DataSource = dtNew
            Me.gridELSimple.DataBind()

            Session("ReturnURL") = "TimeExpense\SimpleEL.aspx"
            ' cmbViewBy must have at least two items, and their order (employee, then vendor) is
            ' assumed here.
            Me.cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            Me.cmbViewBy.Items(1).Text = Session("VNDRCustonLabel")

            Call fp_GetOtherSettings()
            Call fp_ControlAttributes()

            '** Apply Security
            If Session("giELReadAllEmpData") = False Then
                'If Manager's only, then let them see all employees
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    Session("gs_EmpFilter") = ""
                Else
                    ' Without read-all or manager rights, lists are limited to the user's own
                    ' EmployeeID. Single quotes are doubled because the ID is pasted into the SQL
                    ' text.
                    Session("gs_EmpFilter") = " AND (EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If
            Else
                Session("gs_EmpFilter") = ""
            End If

            Dim bFilters As Boolean = chkFilters.Checked
            'populate after the session variables are set.
            Session("ELST_CurrentProjectID") = ""
            Session("ELST_CurrentEmployeeID") = ""
            Session("ELST_CurrentExpID") = ""

            '** Default Employee to the one logged in **
            '1st get the employee table.
            If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 1) Then
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            End If

            '** AJAX **
            'Send the parameters to the WELLEZA Web Service WebWS.dll then to WELLEZA.dll.asmx.vb to set the WS properties.
            obj_GetDataTable.CurrentProjectID = Session("ELST_CurrentProjectID")
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked

            '** Set Codes for Project ID only or Description plus ID, currently set to ProjectID + " |. " + ProjectName **
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

            '**Set Values from Simple EL
            If Not (Session("MaximumRecords") Is Nothing) Then
                ' The list size is capped at 1000 records when no session value exists.
                obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If

            If Not Session("UseProjectCtrl") Is Nothing Then
                obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
            Else
                obj_GetDataTable.ProjectControl = False
            End If

            obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
            obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
            obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")

            'Retrieve Employees, Projects, Vendors, and Expenses.
            Session("ELSTEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Employees, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
            Session("ELSTVendorTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Vendors, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
            Session("ELSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Projects, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
            Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Expenses, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

            Call fp_GetLastUserInfo()

            Session("ELST_ReFillDDs") = True

            Session("ELST_LastProjectID") = ""
            Session("ELST_LastEmployeeID") = ""
            Session("ELST_LastExpID") = ""

            Session("PreviousELIDCol") = 0
            Session("PreviousRow") = 0

            ' This stays in effect for the rest of Page_Load on first load only. An error in any
            ' later call, including fp_Refresh, is skipped and the next statement still runs.
            On Error Resume Next

            '** Division Support
            Call gp_SetDDmonthDDdayLocation(ddMonth, ddDay)

            ' The defaults are "-1" (checked) and "0" (unchecked). The string is converted to
            ' Boolean on assignment.
            chkMemoOnInvoice.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
            chkMemoOnJournal.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")

            ' A full refresh needs an employee or vendor entered. Without one, only the dates are
            ' filled into the empty grid.
            If txtEmpProj.Text <> "" Then
                Call fp_Refresh()
            Else
                fp_FloodDateInGrid()
                Me.gridELSimple.DataBind()
            End If

        Else

            dtNew = ViewState("CurrentTable")

            ' Only postbacks raised by controls inside the grid go to gridPostBack, and their
            ' client IDs start with this prefix.
            If Request(postEventSourceID).StartsWith("gridELSimple_ctl") Then
                gridPostBack(Request(postEventArgumentID), Request(postEventSourceID))
            End If

        End If

        'Must be outside of the Not Page.IsPostBack region!
        pnlMemo.Style("visibility") = "hidden"

    End Sub


    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click

        'Re-enabling Save code in Post Backs since WelcomeAdmin form (a new browser) has been removed.
        'We can now save Groupings filled in on Main Menu by posting back, not by redirecting to TC OR/AND INC.
        'When in Simple EL, change the Employees Groupings from Main Menu THEN CLICK SIMPLE EL.  Repeat to incur bug.
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            ' Outside IE, a Save argument always saves and then refreshes. There is no double-post
            ' guard on this path.
            If Request(postEventArgumentID) = "Save" Then
                Call fp_Save()
            End If
            Call fp_Refresh()
        Else
            'DOUBLE SAVE / DOUBLE REFRESH CODE
            If Request(postEventArgumentID) = "Save" And Session("SEL_IEDoublePostBackProblem") = True Then
                'This handles a doublepost on save
                Session("SEL_IEDoublePostBackProblem") = False
                Call fp_Save()
            ElseIf Request(postEventArgumentID) = "Save" Then
                'This forces a redirect to resave since DBLPOST already occured.
                Call fp_Refresh()
                ' Setting the flag again lets the next deliberate Save go through.
                Session("SEL_IEDoublePostBackProblem") = True
            ElseIf Request(postEventArgumentID) = "" Then
                'Just run refresh without additional logic
                Call fp_Refresh()
            End If
        End If

    End Sub


    ' Method to get days of the current week
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String
        Dim sTemp As String = "01/01/1900"
        Dim fTemp As String = "01/01/2099"


        sTemp = pDate

        'Always force the date to be the closest Day the Monday, and force it backwards, i.e. - 7 instead of + 7 
        Dim iWkDay As Int16
        ' Weekday with Sunday first gives 1 to 7, and Session("FirstDayOfWeek") is compared on
        ' that same scale.
        If Weekday(CDate(sTemp), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) = CInt(Session("FirstDayOfWeek")) Then
            '1. Time Card is on correct day.
        Else
            'Subtract to get to first day of the week
            iWkDay = -1 * (Weekday(CDate(sTemp), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
            sTemp = DateAdd(DateInterval.Day, iWkDay, CDate(sTemp))
            If iWkDay > 0 Then
                sTemp = DateAdd(DateInterval.Day, -7, CDate(sTemp))
            End If
        End If

        ' The range covers seven days, so a week starting on day 2 runs through day 8.
        fTemp = DateAdd("d", 6, CDate(sTemp))

        ' Stored before the US formatting, so DateFrom is the plain date string.
        Session("DateFrom") = sTemp

        fromDate = sTemp
        toDate = fTemp

        ' Before this line, fromDate and toDate are plain date strings. In report mode they are
        ' replaced below with the US-formatted values.
        sTemp = WebSuite.mdlGProc.MakeUSDATE(CDate(sTemp), False)
        fTemp = WebSuite.mdlGProc.MakeUSDATE(CDate(fTemp), False)


        If Not RptPrint Then

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' SQL Server takes dates in quotes and Access takes them between # signs. BETWEEN
                ' includes both ends.
                Return "ELDate BETWEEN '" & sTemp & "' AND '" & fTemp & "'"
            Else
                Return "ELDate BETWEEN #" & sTemp & "# AND #" & fTemp & "#"
            End If

        ElseIf RptPrint Then
            fromDate = sTemp
            toDate = fTemp
            Return ""
        Else
            Return String.Empty
        End If

    End Function


    ' Method to define the datatable
    Private Sub DefineDataTable()
        ' Five row-level columns come first, followed by seven identical groups suffixed 0 to 6,
        ' one per grid day. That makes 54 columns in total. A new per-day column must be added to
        ' all seven groups.
        dtNew.Columns.Add("ProjectID")
        dtNew.Columns.Add("ExpID")
        dtNew.Columns.Add("ELDescription")
        dtNew.Columns.Add("RowTotal")
        dtNew.Columns.Add("RowTotalCost")
        dtNew.Columns.Add("H0") : dtNew.Columns.Add("A0") : dtNew.Columns.Add("ELID0") : dtNew.Columns.Add("ELBillable0") : dtNew.Columns.Add("ELBilled0") : dtNew.Columns.Add("ELPosted0") : dtNew.Columns.Add("ELMemo0")
        dtNew.Columns.Add("H1") : dtNew.Columns.Add("A1") : dtNew.Columns.Add("ELID1") : dtNew.Columns.Add("ELBillable1") : dtNew.Columns.Add("ELBilled1") : dtNew.Columns.Add("ELPosted1") : dtNew.Columns.Add("ELMemo1")
        dtNew.Columns.Add("H2") : dtNew.Columns.Add("A2") : dtNew.Columns.Add("ELID2") : dtNew.Columns.Add("ELBillable2") : dtNew.Columns.Add("ELBilled2") : dtNew.Columns.Add("ELPosted2") : dtNew.Columns.Add("ELMemo2")
        dtNew.Columns.Add("H3") : dtNew.Columns.Add("A3") : dtNew.Columns.Add("ELID3") : dtNew.Columns.Add("ELBillable3") : dtNew.Columns.Add("ELBilled3") : dtNew.Columns.Add("ELPosted3") : dtNew.Columns.Add("ELMemo3")
        dtNew.Columns.Add("H4") : dtNew.Columns.Add("A4") : dtNew.Columns.Add("ELID4") : dtNew.Columns.Add("ELBillable4") : dtNew.Columns.Add("ELBilled4") : dtNew.Columns.Add("ELPosted4") : dtNew.Columns.Add("ELMemo4")
        dtNew.Columns.Add("H5") : dtNew.Columns.Add("A5") : dtNew.Columns.Add("ELID5") : dtNew.Columns.Add("ELBillable5") : dtNew.Columns.Add("ELBilled5") : dtNew.Columns.Add("ELPosted5") : dtNew.Columns.Add("ELMemo5")
        dtNew.Columns.Add("H6") : dtNew.Columns.Add("A6") : dtNew.Columns.Add("ELID6") : dtNew.Columns.Add("ELBillable6") : dtNew.Columns.Add("ELBilled6") : dtNew.Columns.Add("ELPosted6") : dtNew.Columns.Add("ELMemo6")
    End Sub


    ''' <summary>
    ''' Any save is handled first, then the week always moves back, including after the IE
    ''' refresh-only branch. That case refreshes twice.
    ''' </summary>
    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click

        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            If Request(postEventArgumentID) = "Save" Then
                Call fp_Save()
            End If
        Else
            'DOUBLE SAVE / DOUBLE REFRESH CODE
            If Request(postEventArgumentID) = "Save" And Session("SEL_IEDoublePostBackProblem") = True Then
                'This handles a doublepost on save
                Session("SEL_IEDoublePostBackProblem") = False
                Call fp_Save()
            ElseIf Request(postEventArgumentID) = "Save" Then
                'This forces a redirect to resave since DBLPOST already occured.
                Call fp_Refresh()
                Session("SEL_IEDoublePostBackProblem") = True
            End If
        End If

        Call fp_PreviousWeek()

    End Sub


    Private Sub fp_PreviousWeek()
        Dim sTempDate As String
        Dim dTempDate As Date

        '(1) Get starting date using Session("FirstDayofWeek")
        'Adjust the date based on first day of week(14 days(2 week) have 1 week in common that is common
        'in payroll and time cards)

        If ddMonth.SelectedValue = "1" And ddDay.SelectedValue = "1" And ddYear.SelectedValue = "1980" Then
            ' When the dropdowns read month 1, day 1, year 1980, the week does not move.
            Exit Sub

        Else
            sTempDate = WebSuite.mdlGProc.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
            ' Subtracting days crosses month and year ends. Day 3 of month 1 becomes day 27 of
            ' month 12 of the year before.
            dTempDate = DateAdd(DateInterval.Day, -7, DateValue(sTempDate))

            ' Day, Month and Year give unpadded numbers such as 5. Each dropdown must contain that
            ' exact value, and the year list must include the earlier year, or setting
            ' SelectedValue throws.
            ddDay.SelectedValue = Microsoft.VisualBasic.DateAndTime.Day(dTempDate)
            ddMonth.SelectedValue = Microsoft.VisualBasic.DateAndTime.Month(dTempDate)
            ddYear.SelectedValue = Microsoft.VisualBasic.DateAndTime.Year(dTempDate)
            Call fp_Refresh()
        End If

    End Sub


End Class
