Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Sets the simple time card up: the session and permission checks, the lookup engine, the
    ''' settings and security, and on the first load the week grid of the user last shown; on a
    ''' postback the grid's rows come back from view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Cache.SetCacheability(HttpCacheability.NoCache)

        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        If Session("MainSecurity_TC") = False Then
            Response.Write("<center><font face=Arial><b>You do not have proper permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If

        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), WebSuite.BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), WebSuite.BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        txtDecPlaces.Value = Session("No_Decimals")
        gp_AddGlobalClientVar(Me.Page)

        ' As on the simple expense log: an empty or non-zero setting turns the check on.
        Dim ls_settings_ret As Object = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, "")
        fb_EvaluateTEBillableOnly = (Trim(ls_settings_ret) = "" OrElse CInt(ls_settings_ret) <> 0)

        If Not Page.IsPostBack Then
            Session("STC_IEDoublePostBackProblem") = True

            Session("AUTOFILL_SIMPLE_TC") = gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_TC", "-1", True, Session("gs_UserID").ToUpper)
            Session("AUTOFILL_SIMPLE_ROWCOUNT") = gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_ROWCOUNT", "10", True, Session("gs_UserID").ToUpper)
            If Session("AUTOFILL_SIMPLE_TC") = "" Then Session("AUTOFILL_SIMPLE_TC") = True
            If Session("AUTOFILL_SIMPLE_ROWCOUNT") = "" Then Session("AUTOFILL_SIMPLE_ROWCOUNT") = "10"

            Session("TcSTEmployeeTableAJAX") = Nothing
            Session("TcSTVendorTableAJAX") = Nothing
            Session("TcSTProjectTableAJAX") = Nothing
            Session("TcSTActivityTableAJAX") = Nothing

            DefineDataTable()
            Me.ViewState.Add("CurrentTable", dtNew)
            For counter As Integer = 0 To 4
                dtNew.Rows.Add(dtNew.NewRow())
            Next

            Call fp_GetTimeCardUserSecurity(Session("gs_UserID"))

            Me.gridTESimple.Columns(0).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            Me.gridTESimple.Columns(1).HeaderText = Session("Activity_CustomLabel") & " ID"
            Me.gridTESimple.DataSource = dtNew
            Me.gridTESimple.DataBind()

            Session("ReturnURL") = "TimeExpense\SimpleTE.aspx"
            Me.cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            Me.cmbViewBy.Items(1).Text = Session("VNDRCustonLabel")

            Call fp_GetOtherSettings()
            Call fp_ControlAttributes()

            If Session("giTERUDNUrTEs") = False Then
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    Session("gs_EmpFilter") = ""
                Else
                    Session("gs_EmpFilter") = " AND (EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If
            Else
                Session("gs_EmpFilter") = ""
            End If

            ' The user's last employee, week and filters, then the lookup lists for that employee.
            Call fp_GetLastUserInfo()
            If txtEmpProj.Text = "" Then txtEmpProj.Text = Session("gs_UserID")
            Call gridPostBack("", "")

            Call gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
            chkMemoOnInvoice.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
            chkMemoOnJournal.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")

            Call fp_Refresh()
        Else
            dtNew = ViewState("CurrentTable")
            If Request(postEventSourceID).StartsWith("gridTESimple") Then
                gridPostBack(Request(postEventArgumentID), Request(postEventSourceID))
            End If
        End If

        pnlMemo.Style("visibility") = "hidden"
    End Sub

    ''' <summary>
    ''' The grid's rows: project, activity, description and row total, then per day (0 to 6) the
    ''' hours, the entry's ID, billable flag, bill status, posted flag and memo.
    ''' </summary>
    Private Sub DefineDataTable()
        dtNew.Columns.Add("ProjectID")
        dtNew.Columns.Add("ActivityID")
        dtNew.Columns.Add("TEDescription")
        dtNew.Columns.Add("RowTotal")
        For li_Day As Integer = 0 To 6
            For Each ls_Column As String In New String() {"H", "TEID", "TEBill", "TEBillStatus", "TEPosted", "TEMemo"}
                dtNew.Columns.Add(ls_Column & li_Day)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The TEDate filter of the week holding pDate, the week beginning on Session("FirstDayOfWeek");
    ''' fromDate and toDate get its first and last day.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String
        Dim ld_From As Date = pDate
        Dim li_Adjust As Integer = -1 * (Weekday(pDate, FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
        If li_Adjust <> 0 Then
            ld_From = DateAdd(DateInterval.Day, li_Adjust, pDate)
            If li_Adjust > 0 Then ld_From = DateAdd(DateInterval.Day, -7, ld_From)
        End If
        Dim ld_To As Date = DateAdd(DateInterval.Day, 6, ld_From)
        Session("DateFrom") = ld_From
        fromDate = ld_From
        toDate = ld_To
        If RptPrint Then Return ""
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            Return "TEDate BETWEEN '" & MakeUSDATE(ld_From) & "' AND '" & MakeUSDATE(ld_To) & "'"
        End If
        Return "TEDate BETWEEN #" & MakeUSDATE(ld_From) & "# AND #" & MakeUSDATE(ld_To) & "#"
    End Function

    ''' <summary>Moves the grid one week back, as fp_NextWeek moves it on.</summary>
    Private Sub fp_PreviousWeek()
        Dim l_dt_NewWeek As Date = DateAdd(DateInterval.Day, -7, DateValue(mdlGProc.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)))
        ddDay.SelectedValue = Day(l_dt_NewWeek)
        ddMonth.SelectedValue = Month(l_dt_NewWeek)
        ddYear.SelectedValue = Year(l_dt_NewWeek)
        fp_Refresh()
    End Sub
End Class
