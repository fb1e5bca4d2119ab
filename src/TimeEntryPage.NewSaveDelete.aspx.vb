' Runs the time entry form's life cycle: restoring the user's saved display settings, clearing the
' form for a new entry, validating and saving, deleting, and sending the user to filter pages. The
' save handlers validate required fields and hours and consult a zero-hour setting before calling
' saveTimeEntry. On success they either reset the form through fp_NewTE or lock it behind
' ImgCover, and they refresh the grid from page 0. Whether txtEmpProj holds the employee or the
' project depends on cmbViewBy: indexes 0 and 2 put the employee there, and index 1 puts the
' project there. Session holds the shared state: the connection in "cnGlobal", current and last
' IDs, cached picklist tables and feature flags.
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI.WebControls

Partial Public Class TimeEntryPage
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Restores controls from the user's saved "TCWV_DisplaySettings" string, split on " .| " into
    ''' positional fields: 0 view-by index, 1 ID, 2 period, 3 to 5 month/day/year indexes, 6 rows, 7
    ''' filters flag and 9 project name. Each later assignment has its own empty Try, so a bad or
    ''' missing field skips only that control.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        '*** Get user's last saved settings, specific to the time card (instead of global settings)
        Dim m_LoadDisplayOption As String
        m_LoadDisplayOption = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "TCWV_DisplaySettings", "0", True, UCase(Session("gs_UserID")))
        Dim Settings() As String = Split(m_LoadDisplayOption, " .| ")
        ' More than three fields (UBound above 2) counts as a saved setting. With only three
        ' fields, UBound is 2 and today's date is selected instead. With eight fields, Settings(9)
        ' throws inside its Try after txtEmpProj has already been set, so only the project name is
        ' left unchanged.
        If UBound(Settings) > 2 Then
            '*** setting index change loads appropriate employee/project ID
            cmbViewBy.SelectedIndex = Settings(0)
            ' The saved ID and project name are restored only when the session flag giTERUDNUrTEs
            ' is True; otherwise they are ignored.
            If Session("giTERUDNUrTEs") = False Then
            Else
                Try
                    txtEmpProj.Text = Settings(1)
                    txtProjectName.Text = Settings(9)
                Catch
                End Try
            End If
            Try
                cmbPeriod.SelectedIndex = Settings(2)
            Catch
            End Try
            Try
                ddMonth.SelectedIndex = Settings(3)
            Catch
            End Try
            Try
                ddDay.SelectedIndex = Settings(4)
            Catch
            End Try
            Try
                ddYear.SelectedIndex = Settings(5)
            Catch
            End Try
            Try
                ddRows.SelectedIndex = Settings(6)
            Catch
            End Try
            Try
                chkFilters.Checked = CBool(Settings(7))
            Catch ex As Exception
            End Try
        Else
            Try
                ' Month and day lists are zero-based, so the index is the value minus one; for
                ' example, the 15th of the third month selects month index 2 and day index 14. The
                ' year is matched by value, not by index.
                ddMonth.SelectedIndex = System.DateTime.Now.Month - 1
                ddDay.SelectedIndex = System.DateTime.Now.Day - 1
                ddYear.SelectedValue = System.DateTime.Now.Year
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The image button and the link both go to the same home navigation.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
    End Sub
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub
    ''' <summary>
    ''' Puts the form into add mode. It refreshes an empty grid, clears every entry field and resets
    ''' the tax fields to "0". It then applies security and the session tax-visibility flags,
    ''' enables only Save and Cancel All, and rebuilds the start/stop time lists from the session
    ''' time increment.
    ''' </summary>
    Private Sub fp_NewTE()
        ImgCover.Visible = False
        ' An empty grid (VirtualItemCount 0) is reloaded first. It uses the saved sort order from
        ' page 0 when one exists, otherwise ascending order at the current page.
        If gridTE.VirtualItemCount = 0 Then
            If Session("TCWV_TC2GridSortOrder") IsNot Nothing Then
                fp_Refresh(0, CStr(Session("TCWV_TC2GridSortOrder")))
            Else
                fp_Refresh(gridTE.CurrentPageIndex, "ASC")
            End If
        End If

        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            '*** Employee/Timesheet view, set project ID blank
            txtProjectName.Text = ""
        End If
        txtTEDescription.Text = ""
        txtEmpProj2.Text = String.Empty
        txtActivity.Text = String.Empty
        txtaHours.Text = ""
        txtTEHours.Text = ""

        txtTECostRate.Text = ""
        txtTEBillRate.Text = ""

        txtTETax1.Text = "0"
        txtTETax2.Text = "0"
        txtTETax3.Text = "0"

        chkOT.Checked = False
        chkXtra.Checked = False
        chkSubmit.Checked = False
        chkApproved.Checked = False

        txtTEMemo.Text = ""
        txtTEID.Text = ""

        cmdSave.Enabled = True
        lnkSave.Enabled = True

        chkComp.Checked = False

        ' The tax visibility block below runs after setSecurity, so its settings are the final
        ' ones for those six controls.
        setSecurity()

        If Session("ShowTax1FieldforTE") = True Then
            txtTETax1.Text = "0"
            txtTETax1.Visible = True
            lblTETax1.Visible = True
        Else
            txtTETax1.Visible = False
            lblTETax1.Visible = False
        End If
        If Session("ShowTax2FieldforTE") = True Then
            txtTETax2.Text = "0"
            txtTETax2.Visible = True
            lblTETax2.Visible = True
        Else
            txtTETax2.Visible = False
            lblTETax2.Visible = False
        End If
        If Session("ShowTax3FieldforTE") = True Then
            txtTETax3.Text = "0"
            txtTETax3.Visible = True
            lblTETax3.Visible = True
        Else
            txtTETax3.Visible = False
            lblTETax3.Visible = False
        End If

        chkFlag1.Checked = False
        chkFlag2.Checked = False
        chkFlag3.Checked = False

        txtOther1.Text = ""
        txtOther2.Text = ""
        txtOther3.Text = ""

        txtTEMemo.Enabled = True

        ' "HasCustomField1" is compared with the string "True", while the tax flags above are
        ' compared with a Boolean.
        If Session("HasCustomField1") = "True" Then
            txtTEOther1.Text = ""
        End If

        ' A new entry has no saved record yet, so Delete, Update, Print and New are disabled while
        ' Save and Cancel All stay enabled.
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False

        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False

        cmdPrint.Enabled = False
        lnkPrint.Enabled = False

        lnkNew.Enabled = False
        cmdNew.Enabled = False

        cmdCancelAll.Enabled = True
        lnkCancelAll.Enabled = True


        ' The start/stop lists are rebuilt each time a new entry starts, using the session value
        ' "SSTimeIncr".
        GeneralProcedures.PopulateStartTimeAndEndTimeCombos(ddStartTime, ddStopTime, Session("SSTimeIncr"), True)
    End Sub
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' The clicked control is stored in _RequestingControl before the form is reset.
        _RequestingControl = sender
        fp_NewTE()
    End Sub
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        _RequestingControl = sender
        fp_NewTE()
    End Sub

    ''' <summary>
    ''' First checks that activity, both IDs and description are non-blank. It then syncs the two
    ''' hours boxes, rejects blanks and applies the zero-hour setting before saveTimeEntry runs.
    ''' Unlike cmdSave_Click, this path does not validate the three Other custom fields.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Or, not OrElse, so all four checks are evaluated. Any blank field raises an alert and
        ' re-enables both Save controls.
        If txtActivity.Text.Trim.Equals(String.Empty) Or txtEmpProj.Text.Trim.Equals(String.Empty) Or txtEmpProj2.Text.Trim.Equals(String.Empty) Or txtTEDescription.Text.Trim.Equals(String.Empty) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            Exit Sub
        End If
        ' When one hours box is hidden, it is copied from the visible one so the checks below see
        ' a single value. For example, if txtaHours is hidden and txtTEHours is "2.5", both become
        ' "2.5".
        If txtaHours.Visible = False Then txtaHours.Text = txtTEHours.Text
        If txtTEHours.Visible = False Then txtTEHours.Text = txtaHours.Text

        If txtaHours.Text.Trim.Length <= 0 Or txtTEHours.Text.Trim.Length <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Hours field cannot be empty.'); </script>")
            Exit Sub
        End If

        ' When the "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY" setting (default "0") is true, the save runs
        ' without the zero-hour check.
        If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "") Then
            If saveTimeEntry() = False Then
            Else
                ' After a successful save, a True "RBAddNewModeTE" starts a fresh entry at once.
                ' Otherwise ImgCover is shown and Cancel All, Delete, Update and Save are all
                ' disabled.
                If Session("RBAddNewModeTE") = True Then
                    fp_NewTE()
                Else
                    ImgCover.Visible = True
                    cmdCancelAll.Enabled = False
                    lnkCancelAll.Enabled = False
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                    lnkUpdate.Enabled = False
                    cmdUpdate.Enabled = False
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False

                End If
            End If
        Else
            ' Zero is detected by exact text: "", "0" and "0.0" are rejected here, while a value
            ' such as "0.00" is not matched by this test.
            If txtaHours.Text = "" Or txtaHours.Text = "0" Or txtaHours.Text = "0.0" Or txtTEHours.Text = "" Or txtTEHours.Text = "0" Or txtTEHours.Text = "0.0" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Zero Hour Time entry is not allowed.'); </script>")
                Exit Sub
            Else
                If saveTimeEntry() = False Then
                Else
                    If Session("RBAddNewModeTE") = True Then
                        fp_NewTE()
                    Else
                        ImgCover.Visible = True
                        cmdCancelAll.Enabled = False
                        lnkCancelAll.Enabled = False
                        cmdDelete.Enabled = False
                        lnkDelete.Enabled = False
                        lnkUpdate.Enabled = False
                        cmdUpdate.Enabled = False
                        cmdSave.Enabled = False
                        lnkSave.Enabled = False
                    End If
                End If
            End If
        End If
        ' Runs after every path that gets this far, including a failed save, and reloads page 0 in
        ' ascending order. The early Exit Sub branches skip this refresh.
        fp_Refresh(0, "ASC")
    End Sub
    ''' <summary>
    ''' Follows the same save flow as lnkSave_Click, with one extra step: the three Other text boxes
    ''' are checked against their activity-defined types before the hours are examined.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        If txtActivity.Text.Trim.Equals(String.Empty) Or txtEmpProj.Text.Trim.Equals(String.Empty) Or txtEmpProj2.Text.Trim.Equals(String.Empty) Or txtTEDescription.Text.Trim.Equals(String.Empty) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            Exit Sub
        End If
        ' x and y are paired by position, so txtOther1 goes with session "Other1TypeAct", and so
        ' on. Each of the three session values must be present, since ToString is called on it.
        Dim x() As system.web.ui.webcontrols.textbox
        Dim y(2) As String
        x = {txtOther1, txtOther2, txtOther3}

        y(0) = Session("Other1TypeAct").ToString
        y(1) = Session("Other2TypeAct").ToString
        y(2) = Session("Other3TypeAct").ToString

        ' A failed custom-field check moves focus to the first field and stops the save.
        If fp_ValidateActivity_CustomFields(x, y) = False Then
            txtOther1.Focus()
            Exit Sub
        End If

        If txtaHours.Visible = False Then txtaHours.Text = txtTEHours.Text
        If txtTEHours.Visible = False Then txtTEHours.Text = txtaHours.Text

        If txtaHours.Text.Trim.Length <= 0 Or txtTEHours.Text.Trim.Length <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Hours field cannot be empty.'); </script>")
            Exit Sub
        End If

        If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "") Then
            If saveTimeEntry() = False Then
            Else
                If Session("RBAddNewModeTE") = True Then
                    fp_NewTE()
                Else
                    ImgCover.Visible = True
                    cmdCancelAll.Enabled = False
                    lnkCancelAll.Enabled = False
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                    lnkUpdate.Enabled = False
                    cmdUpdate.Enabled = False
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False

                End If
            End If
        Else
            If txtaHours.Text = "" Or txtaHours.Text = "0" Or txtaHours.Text = "0.0" Or txtTEHours.Text = "" Or txtTEHours.Text = "0" Or txtTEHours.Text = "0.0" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Zero Hour Time entry is not allowed.'); </script>")
                Exit Sub
            Else
                If saveTimeEntry() = False Then
                Else
                    If Session("RBAddNewModeTE") = True Then
                        fp_NewTE()
                    Else
                        ImgCover.Visible = True
                        cmdCancelAll.Enabled = False
                        lnkCancelAll.Enabled = False
                        cmdDelete.Enabled = False
                        lnkDelete.Enabled = False
                        lnkUpdate.Enabled = False
                        cmdUpdate.Enabled = False
                        cmdSave.Enabled = False
                        lnkSave.Enabled = False
                    End If
                End If

            End If
        End If
        fp_Refresh(0, "ASC")
    End Sub
    ''' <summary>
    ''' Opens the filter page for whatever sits in txtEmpProj2: the project filter in views 0 and 2,
    ''' the employee filter in view 1. ReturnURL is set first, and display settings are saved before
    ''' the redirect. Any other view index only sets ReturnURL and stays on the page.
    ''' </summary>
    Private Sub lnkEmpProj2Filters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkEmpProj2Filters.Click
        Session("ReturnURL") = "TimeExpense\TC2.aspx"

        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            'employee is listed on left side
            fp_SaveDisplaySettings()    '*** Save settings
            Response.Redirect("../filterpageprojectBI.aspx")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            'employee is listed on the right side
            fp_SaveDisplaySettings()    '*** Save settings
            Response.Redirect("../filterpageemployee.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors lnkEmpProj2Filters_Click for txtEmpProj: the employee filter in views 0 and 2, the
    ''' project filter in view 1.
    ''' </summary>
    Private Sub LnkEmpProjFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click
        Session("ReturnURL") = "TimeExpense\TC2.aspx"
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            'employee is listed o left side
            fp_SaveDisplaySettings()    '*** Save settings
            Response.Redirect("../filterpageemployee.aspx")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            'employee is listed on the right side
            fp_SaveDisplaySettings()    '*** Save settings
            Response.Redirect("../filterpageprojectBI.aspx")
        End If
    End Sub
    Private Sub lnkActivityFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkActivityFilters.Click
        Session("ReturnURL") = "TimeExpense\TC2.aspx"
        fp_SaveDisplaySettings()    '*** Save settings
        Response.Redirect("../filterpageactivity.aspx")
    End Sub
    ''' <summary>
    ''' Toggling filters rebuilds every cached picklist table in session using the new filter state,
    ''' and On Error Resume Next ignores errors throughout. fp_GetCurrentIDs runs both before and
    ''' after the rebuild. After the second call, the "Last" and "Current" keys hold the same form
    ''' IDs.
    ''' </summary>
    Private Sub chkFilters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        On Error Resume Next
        Dim isFilterChecked As Boolean
        isFilterChecked = chkFilters.Checked
        fp_GetCurrentIDs()
        On Error Resume Next

        'rebind picklists if filter setting changed
        Session("TcWVEmpVenTableAJAX") = Nothing
        Session("TcWVEmployeeTableAJAX") = Nothing
        Session("TcWVVendorTableAJAX") = Nothing
        Session("TcWVProjectTableAJAX") = Nothing
        Session("TcWVActivityTableAJAX") = Nothing


        ' The loader receives the current IDs, the logged-in user, the employee filter and the
        ' checkbox state. Each table type is then requested with active status for the time card
        ' page.
        obj_GetDataTable.CurrentEmployeeID = CStr(Session("TCWV_CurrentEmployeeID"))
        obj_GetDataTable.CurrentProjectID = CStr(Session("TCWV_CurrentProjectID"))
        obj_GetDataTable.CurrentUserLoggedIn = CStr(Session("gs_UserID"))
        obj_GetDataTable.EmpFilter = CStr(Session("gs_EmpFilter"))
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' If the session values are absent, MaximumRecords falls back to 1000 and ProjectControl
        ' falls back to False.
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000  'in case missing in DB for update
        End If
        If Not Session("UseProjectCtrl") Is Nothing Then
            obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
        Else
            obj_GetDataTable.ProjectControl = False
        End If
        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")
        Session("TcWVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.EmpVen, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcWVEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Employees, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcWVVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Vendors, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcWVProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcWVActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

        fp_GetCurrentIDs()

    End Sub

    ''' <summary>
    ''' Moves the current IDs into the "Last" session keys, then reads new current IDs from the
    ''' form. The view index decides which text box is the employee and which is the project. For
    ''' any other index, the employee and project IDs keep their previous values, but the activity
    ''' is still updated.
    ''' </summary>
    Private Sub fp_GetCurrentIDs()
        Session("TCWV_LastProjectID") = Session("TCWV_CurrentProjectID")
        Session("TCWV_LastEmployeeID") = Session("TCWV_CurrentEmployeeID")
        Session("TCWV_LastActivityID") = Session("TCWV_CurrentActivityID")
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            Session("TCWV_CurrentProjectID") = txtEmpProj2.Text
            Session("TCWV_CurrentEmployeeID") = txtEmpProj.Text
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            Session("TCWV_CurrentProjectID") = txtEmpProj.Text
            Session("TCWV_CurrentEmployeeID") = txtEmpProj2.Text
        End If
        Session("TCWV_CurrentActivityID") = txtActivity.Text
    End Sub
    ''' <summary>
    ''' Copies the picked calendar date into the second set of date lists when rViewBy2 is checked,
    ''' otherwise into the first set. Each list is matched by value, so the month list receives 1 to
    ''' 12.
    ''' </summary>
    Private Sub Calendar1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Calendar1.SelectionChanged
        Dim newDate As System.DateTime = Calendar1.SelectedDate
        If rViewBy2.Checked = True Then
            ddMonth2.SelectedValue = DateAndTime.Month(newDate)
            ddDay2.SelectedValue = DateAndTime.Day(newDate)
            ddYear2.SelectedValue = DateAndTime.Year(newDate)
        Else
            ddMonth.SelectedValue = DateAndTime.Month(newDate)
            ddDay.SelectedValue = DateAndTime.Day(newDate)
            ddYear.SelectedValue = DateAndTime.Year(newDate)
        End If
    End Sub
    ''' <summary>
    ''' A blank txtTEID means no entry is selected, so the click does nothing.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If txtTEID.Text.Trim.Equals(String.Empty) Then
        Else
            fp_DeleteTE()
        End If
    End Sub
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        If txtTEID.Text.Trim.Equals(String.Empty) Then
        Else
            fp_DeleteTE()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected entry unless its date, taken from the second date lists, is on or
    ''' before the session closing date, or it is linked to a vendor bill. It then clears the entry
    ''' fields and refreshes the grid at the current page with the saved sort order. The session
    ''' provider value picks the Access or SQL form of the TimeEntry object.
    ''' </summary>
    Private Sub fp_DeleteTE()

        Dim m_TE As DORVEDOR_TimeEntry.TimeEntry

        If Session("gs_DataProvider") = "JET" Then
            m_TE = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            m_TE = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        Dim m_TEdeletedDate As String = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)
        ' A blank closing date turns this check off. The comparison is inclusive, so an entry
        ' dated on the closing date itself is refused.
        If Not (Session("gs_ClosingDate").ToString.Trim = "") AndAlso CDate(m_TEdeletedDate) <= CDate(Session("gs_ClosingDate")) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Time Entries with date prior to the closing date cannot be deleted.'); </script>")
            Exit Sub
        End If

        If Session("gs_ClosingDate").ToString.Trim = "" OrElse CDate(m_TEdeletedDate) > Session("gs_ClosingDate") Then
            ' Any error in the lookup or the delete shows a message and leaves the form as it is.
            Try
                Dim strSql As String
                ' Parsing txtTEID as a Guid means only GUID text reaches the SQL string, and a
                ' parse failure lands in the Catch.
                Dim m_TEIDValue As String = New Guid(txtTEID.Text).ToString()
                ' For the SQL provider, the braced GUID is quoted as a string literal; otherwise
                ' it is written bare in braces.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    strSql = "SELECT VendorBillID FROM TimeEntry WHERE TEID =  '{" & m_TEIDValue & "}'  "
                Else
                    strSql = "SELECT VendorBillID FROM TimeEntry WHERE TEID = {" & m_TEIDValue & "}  "
                End If
                Dim m_VendorBill As String = ""
                m_VendorBill = gf_ExecuteQueryScalar(strSql, CType(Session("cnGlobal"), OleDbConnection))
                ' A non-empty VendorBillID blocks the delete. A Nothing result compares equal to
                ' "" in VB, so it also allows the delete.
                If m_VendorBill <> "" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript>alert(' Can not Delete Vendor Bill Item ') </script>")
                Else
                    m_TE.DeleteTimeEntry(txtTEID.Text)
                End If
            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Time entry could not be deleted.'); </script>")
                Exit Sub
            End Try
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Time Entries with date prior to the closing date cannot be deleted.'); </script>")
        End If
        ' These fields are cleared even when the vendor-bill check refused the delete. In views 0
        ' and 2 the project name is also cleared, and txtEmpProj keeps its ID in every view.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            txtProjectName.Text = String.Empty
            txtEmpProj2.Text = String.Empty
        Else
            txtEmpProj2.Text = String.Empty
        End If
        txtTEBillRate.Text = String.Empty
        txtTECostRate.Text = String.Empty
        txtTEDescription.Text = String.Empty
        txtTEMemo.Text = String.Empty
        txtTETax1.Text = String.Empty
        txtTETax2.Text = String.Empty
        txtTETax3.Text = String.Empty
        txtActivity.Text = String.Empty

        If Session("TCWV_TC2GridSortOrder") IsNot Nothing Then
            fp_Refresh(gridTE.CurrentPageIndex, CStr(Session("TCWV_TC2GridSortOrder")))
        Else
            fp_Refresh(gridTE.CurrentPageIndex, "ASC")
        End If
        ' Clearing the selection after the refresh leaves no grid row selected.
        gridTE.SelectedIndex = -1

    End Sub

End Class
