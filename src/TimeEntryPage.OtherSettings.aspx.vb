' Loads time-entry settings into session state, then uses them to show or hide the tax and "other"
' fields, enable approval, and restore the view and filter choices. Settings come from
' gf_GetSettings through a shared connection held in session. The sort handler flips the grid
' between ascending and descending and saves the direction under TCWV_GRD_SORTFLD, the key
' fp_GetOtherSettings reads back. The employee/project text handler uses MaximumRecords and
' UseProjectCtrl, which fp_GetOtherSettings writes, and falls back to 1000 and False when they are
' missing. It then caches five lookup tables in session.
Imports System.Web.SessionState
Partial Class TimeEntryPage
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
#Region " Web Form Designer Generated Code "

    Protected WithEvents lblOther1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblOther2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblOther3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTETax1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTETax2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTETax3 As System.Web.UI.WebControls.Label
    Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox


#End Region

    ''' <summary>
    ''' Shared by every call of txtEmpProj_TextChanged, which sets its filter and security
    ''' properties and then calls GetDataTable five times.
    ''' </summary>
    Dim obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables

#Region "Security"
    ''' <summary>
    ''' On Error Resume Next makes any failing read or conversion skip only that statement. For
    ''' example, CBool on non-boolean text leaves that session key with whatever value it already
    ''' had.
    ''' </summary>
    Sub fp_GetOtherSettings()
        On Error Resume Next
        Dim strUserID As String = UCase(Session("gs_UserID"))
        Dim arrFilterLines() As String = Nothing
        Dim strFilterLine As String = String.Empty
        Session("TCWV_EmployeeListSortField") = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "TCWV_EMP_SORTFLD", "EmployeeID", True, strUserID)
        ' strFilterLine is reused here for the grid sort direction and later for the packed
        ' display-settings line.
        strFilterLine = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "TCWV_GRD_SORTFLD", "ASC", True, strUserID)
        Session("TCWV_GridSortOrder") = strFilterLine
        Session("TCWV_ProjectListSortField") = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "TCWV_PROJ_SORTFLD", "ProjectID", True, strUserID)
        Session("TCWV_ActivityListSortField") = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "TCWV_ACTIVITY_SORTFLD", "ActivityID", True, strUserID)
        Session("ShowVendors") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "TCWV_SHOW_VENDORS", "True", True, strUserID))
        Session("RBAddNewModeTE") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_TE", "True", True, strUserID))
        ' Each tax field shows only when both the application-level flag read from gs_SettingPath
        ' and the per-user setting are true. When the application flag is off, the session flag is
        ' forced to False so later code treats the field as hidden.
        If TimeLockRegLic.ff_GetSettings("APPSETTINGS", "SHOWTIMETAX1", Session("gs_SettingPath")) = True Then
            Session("ShowTax1FieldforTE") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_TAX1_FLD_TE", "False", True, strUserID))
            If Session("ShowTax1FieldforTE") = True Then
                txtTETax1.Visible = True
                lblTETax1.Visible = True
            Else
                txtTETax1.Visible = False
                lblTETax1.Visible = False
            End If
        Else
            Session("ShowTax1FieldforTE") = False
            txtTETax1.Visible = False
            lblTETax1.Visible = False
        End If
        If TimeLockRegLic.ff_GetSettings("APPSETTINGS", "SHOWTIMETAX2", Session("gs_SettingPath")) = True Then
            Session("ShowTax2FieldforTE") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_TAX2_FLD_TE", "False", True, strUserID))
            If Session("ShowTax2FieldforTE") = True Then
                txtTETax2.Visible = True
                lblTETax2.Visible = True
            Else
                txtTETax2.Visible = False
                lblTETax2.Visible = False
            End If
        Else
            Session("ShowTax2FieldforTE") = False
            txtTETax2.Visible = False
            lblTETax2.Visible = False
        End If
        If TimeLockRegLic.ff_GetSettings("APPSETTINGS", "SHOWTIMETAX3", Session("gs_SettingPath")) = True Then
            Session("ShowTax3FieldforTE") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_TAX3_FLD_TE", "False", True, strUserID))
            If Session("ShowTax3FieldforTE") = True Then
                txtTETax3.Visible = True
                lblTETax3.Visible = True
            Else
                txtTETax3.Visible = False
                lblTETax3.Visible = False
            End If
        Else
            Session("ShowTax3FieldforTE") = False
            txtTETax3.Visible = False
            lblTETax3.Visible = False
        End If


        ' Only users whose session permission flag is True can change the Approved checkbox.
        If Session("giAllowToApproveTEs") = True Then
            chkApproved.Enabled = True
        Else
            chkApproved.Enabled = False
        End If


        Session("ShowAHrs") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_A_HRS", "True", False, ""))
        Session("ShowBHrs") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_B_HRS", "False", False, ""))
        Session("DoNotShowTotalsSys") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False", False, ""))
        Session("DoNotShowTotalsUser") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_USER", "0", True, Session("gs_UserID").ToUpper))
        ' The default passed in is the current session value, so a missing setting keeps whatever
        ' MaximumRecords already holds.
        Session("MaximumRecords") = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        ' Clearing the flag first makes False both the default for the read below and the value
        ' left behind if that read or its CBool fails.
        Session("UseProjectCtrl") = False
        Session("UseProjectCtrl") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "USE_PROJECT_CONTROL", Session("UseProjectCtrl"), False, ""))
        ' The default is the current culture's name for DayNames(0), which is converted to a
        ' number the same way as a stored day name.
        Session("FirstDayOfWeek") = GeneralProcedures.gf_ConvertWeekDayToNumber(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
        Session("MinTimeIncrement") = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, "")
        ' The stored increment is text such as "0.25". It is overwritten with the result of
        ' gf_ConvertUSNumToGlobalDecimal.
        Session("MinTimeIncrement") = GeneralProcedures.gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))
        Session("SSTimeIncr") = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "MODULE_FRMTIMECARD_SSTIMEINCR", "15", False, "")
        Session("DATE_ENT_OLDER") = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER") = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")
        Session("ShowWeekEnds") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_WEEKENDS", "0", True, Session("gs_UserID").ToUpper))
        Session("SHOW_START_STOP") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_START_STOP", "0", True, strUserID))
        Session("AllowNegTE") = CBool(GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))
        strFilterLine = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "TCWV_DisplaySettings", "0", True, strUserID)
        ' The display line is packed with " .| " between fields. Index 0 is the view-by selection,
        ' 7 is the filters flag and 8 is match-by-name. The default "0" splits into one element
        ' (UBound 0), so nothing is restored.
        arrFilterLines = Split(strFilterLine, " .| ")
        If UBound(arrFilterLines) > 2 Then
            Me.cmbViewBy.SelectedIndex = arrFilterLines(0)
            Me.chkFilters.Checked = CBool(arrFilterLines(7))
            ' Index 8 is read only when the line has at least nine parts, so shorter lines leave
            ' chkMatchByName as it was.
            If UBound(arrFilterLines) > 7 Then
                Me.chkMatchByName.Checked = CBool(arrFilterLines(8))
            End If
        End If
        ' Visible takes the setting text through implicit Boolean conversion. Each key is read
        ' twice, once for the label and once for its textbox.
        Me.lblOther3.Visible = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER3_FLD_TE", "False", True, strUserID)
        Me.txtOther3.Visible = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER3_FLD_TE", "False", True, strUserID)
        Me.lblOther2.Visible = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER2_FLD_TE", "False", True, strUserID)
        Me.txtOther2.Visible = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER2_FLD_TE", "False", True, strUserID)
        Me.lblOther1.Visible = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER1_FLD_TE", "False", True, strUserID)
        Me.txtOther1.Visible = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER1_FLD_TE", "False", True, strUserID)

    End Sub

#End Region

#Region "gridTE"

    ''' <summary>
    ''' Clicking the same column again flips the direction, and a new column always starts
    ''' ascending. For example, Date gives " ASC", Date again gives " DESC", and then Hours gives "
    ''' ASC". The order value keeps a leading space and is saved with that space.
    ''' </summary>
    Private Sub gridTE_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridTE.SortCommand
        Dim strSortOrder As String
        If Session("UMLastSortField") = e.SortExpression.ToString Then
            If Session("UMLastSortOrder") = "ASC" Then
                strSortOrder = " DESC"
                Session("UMLastSortOrder") = "DESC"
            Else
                strSortOrder = " ASC"
                Session("UMLastSortOrder") = "ASC"
            End If
        Else
            strSortOrder = " ASC"
            Session("UMLastSortOrder") = "ASC"
        End If
        ' The refresh runs before UMLastSortField is updated, so the last-field key changes only
        ' after the grid has been re-sorted.
        fp_Refresh(0, strSortOrder)
        Session("UMLastSortField") = e.SortExpression.ToString

        GeneralProcedures.gf_WriteSettings(Session("cnGlobal"), "TCWV_GRD_SORTFLD", strSortOrder, True, Session("gs_UserID").ToUpper)
    End Sub

#End Region

#Region "Buttons"
    ''' <summary>
    ''' Puts the toolbar back into new-entry state, with only New enabled and the cover image shown.
    ''' setSecurity runs after these assignments, so it can override them.
    ''' </summary>
    Private Sub cmdCancelAll_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancelAll.Click
        cmdUpdate.Enabled = False
        cmdDelete.Enabled = False
        cmdSave.Enabled = False
        lnkUpdate.Enabled = False
        lnkDelete.Enabled = False
        lnkSave.Enabled = False
        cmdNew.Enabled = True
        lnkNew.Enabled = True
        cmdCancelAll.Enabled = False
        lnkCancelAll.Enabled = False
        ImgCover.Visible = True

        setSecurity()
        _RequestingControl = sender
    End Sub

    ''' <summary>
    ''' Mirrors cmdCancelAll_Click for the link button, so both handlers must be changed together.
    ''' </summary>
    Private Sub lnkCancelAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancelAll.Click
        cmdUpdate.Enabled = False
        cmdDelete.Enabled = False
        cmdSave.Enabled = False
        lnkUpdate.Enabled = False
        lnkDelete.Enabled = False
        lnkSave.Enabled = False
        cmdNew.Enabled = True
        lnkNew.Enabled = True
        cmdCancelAll.Enabled = False
        lnkCancelAll.Enabled = False
        ImgCover.Visible = True

        setSecurity()
        _RequestingControl = sender
    End Sub

    ''' <summary>
    ''' Handles both boxes. With view-by index 0 or 2, txtEmpProj holds the employee and txtEmpProj2
    ''' the project; any other index swaps them.
    ''' </summary>
    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
      txtEmpProj.TextChanged, txtEmpProj2.TextChanged
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then '1/1/04 EmpID, and Project and Activity
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
            ' A direct call with a Nothing sender leaves the focus target unchanged. A change in
            ' the first box moves focus to the second box, and a change in the second box moves it
            ' to txtActivity.
            If sender Is Nothing Then
            ElseIf CType(sender, System.Web.UI.WebControls.TextBox).ID = "txtEmpProj" Then
                Session("gs_TC2FocusID") = "txtEmpProj2"
            Else
                Session("gs_TC2FocusID") = "txtActivity"
            End If
        Else
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
            If sender Is Nothing Then
            ElseIf CType(sender, System.Web.UI.WebControls.TextBox).ID = "txtEmpProj" Then
                Session("gs_TC2FocusID") = "txtEmpProj2"
            Else
                Session("gs_TC2FocusID") = "txtActivity"
            End If
        End If
        obj_GetDataTable.CurrentUserLoggedIn = CStr(Session("gs_UserID"))
        obj_GetDataTable.EmpFilter = CStr(Session("gs_EmpFilter"))
        obj_GetDataTable.FiltersONOFF = Me.chkFilters.Checked
        ' The project column is a text expression joining ID and name with " |. ". For example, ID
        ' P100 and name Fitout give "P100 |. Fitout".
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' If fp_GetOtherSettings has not set these keys, the record cap falls back to 1000 and
        ' project control to False.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
        Else
            obj_GetDataTable.ProjectControl = False
        End If
        ' The three session permission values are passed unconverted and decide which employee
        ' rows the lookups may return.
        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")
        ' All five lookups ask for active rows for the time-card page, and each is stored in
        ' session under its own AJAX key for later use.
        Session("TcWVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.EmpVen, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcWVEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Employees, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcWVVendorTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Vendors, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcWVProjectTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcWVActivityTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        fp_SaveDisplaySettings()
    End Sub
#End Region

End Class
