' Handles the week-view time entry screen: refreshing, switching the view, saving the selected
' entry, paging and leaving the page. fp_Refresh reads the chosen day, month and year.
' GetDateFilter turns that date into a week range and stores the week start in
' Session("DateFrom"). fp_Refresh then builds the SELECT, WHERE and ORDER BY pieces in TCWV_
' session keys and joins them into Session("TCWV_sSQL"). It loads _timeEntryTable and passes it to
' fp_FillWeekView. ddRows reruns that stored query, so it depends on an earlier fp_Refresh in the
' same session.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TimeEntryPage
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Form Functions"

    ''' <summary>
    ''' Returns a TEDate range clause, or an empty string in print mode. The range defaults to
    ''' 01/01/1900 through 01/01/2099 unless the period combo reads WEEK. In WEEK mode it becomes
    ''' the seven days starting on the session's first day of the week.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String
        Dim datDateS As String = "01/01/1900"
        Dim datDateE As String = "01/01/2099"
        Dim iAdjust As Short
        ' The period is read from cmbPeriod's visible text, trimmed and upper-cased, so "week "
        ' also matches.
        Select Case UCase(Trim(cmbPeriod.SelectedItem.Text))
            Case "WEEK"
                datDateS = pDate
                ' Example: FirstDayOfWeek is 1 and the date is a Wednesday with Weekday 4. iAdjust
                ' is -(4-1) = -3, which moves back to the Sunday.
                If Weekday(datDateS) <> CInt(Session("FirstDayOfWeek")) Then
                    'Find beginning of the week, from selected day!
                    iAdjust = (-1) * (Weekday(datDateS) - CInt(Session("FirstDayOfWeek")))
                    datDateS = DateAdd(DateInterval.Day, iAdjust, CDate(datDateS))
                    ' A positive adjustment means the date falls before the configured first
                    ' weekday. Example: FirstDayOfWeek is 2 and the date is a Sunday with Weekday
                    ' 1, so iAdjust is 1. Moving forward one day and then back seven lands on the
                    ' previous Monday, so the week still contains the chosen date.
                    If iAdjust > 0 Then
                        datDateS = DateAdd(DateInterval.Day, (-7), CDate(datDateS))
                    End If
                End If
                ' The end is start plus 6, so BETWEEN covers an inclusive seven-day span.
                datDateE = DateAdd("d", 6, CDate(datDateS))
                ' Only the week branch updates DateFrom. fp_FillWeekView receives this value after
                ' the query runs.
                Session("DateFrom") = datDateS
        End Select
        ' The ByRef outputs first receive the unconverted dates. In print mode they are
        ' overwritten below with the US-format values.
        fromDate = datDateS
        toDate = datDateE
        datDateS = GeneralProcedures.MakeUSDATE(datDateS)
        datDateE = GeneralProcedures.MakeUSDATE(datDateE)
        If RptPrint = False Then
            ' The SQL provider takes quoted date literals. Any other provider gets #-delimited
            ' dates, for example TEDate BETWEEN #start# AND #end#.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    GetDateFilter = "TEDate BETWEEN '" & datDateS & "' AND '" & datDateE & "'"
                Case Else
                    GetDateFilter = "TEDate BETWEEN #" & datDateS & "# AND #" & datDateE & "#"
            End Select
        Else
            If RptPrint = True Then
                ' In print mode the caller gets the US-format range through fromDate and toDate
                ' instead of a WHERE fragment.
                fromDate = datDateS
                toDate = datDateE
                GetDateFilter = ""
            Else
                GetDateFilter = String.Empty
            End If
        End If
    End Function

#End Region

    ''' <summary>
    ''' Refreshes only when an employee or project ID is entered. It returns to the first page and
    ''' reuses the stored sort order, falling back to ASC.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        If Not txtEmpProj.Text = String.Empty Then
            If Not Session("TCWV_TC2GridSortOrder") Is Nothing Then
                fp_Refresh(0, Session("TCWV_TC2GridSortOrder"))
            Else
                fp_Refresh(0, "ASC")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Link counterpart of cmdRefresh with identical logic, so any change must be made in both.
    ''' </summary>
    Private Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        If Not txtEmpProj.Text = String.Empty Then
            If Not Session("TCWV_TC2GridSortOrder") Is Nothing Then
                fp_Refresh(0, Session("TCWV_TC2GridSortOrder"))
            Else
                fp_Refresh(0, "ASC")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switching between employee (0), project (1) and vendor (2) views clears every entry field.
    ''' Because txtEmpProj is emptied, the fp_Refresh call at the end takes its early exit: it hides
    ''' the grid and shows txtMsg without querying.
    ''' </summary>
    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        'Reset data
        txtEmpProj.Text = String.Empty
        txtEmpProj2.Text = String.Empty
        txtActivity.Text = String.Empty
        txtTEDescription.Text = String.Empty
        txtProjectName.Text = String.Empty

        If cmbViewBy.SelectedIndex = 0 Then
            Session("TCWV_CurrentProjectID") = ""
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
            lnkLastTen.Visible = True

        ElseIf cmbViewBy.SelectedIndex = 1 Then
            Session("TCWV_CurrentProjectID") = ""
            Session("ViewBy") = Session("gs_Project_CusLabels_0")
            lnkLastTen.Visible = False

        ElseIf cmbViewBy.SelectedIndex = 2 Then
            ' Unlike the other two views, the vendor view leaves TCWV_CurrentProjectID as it was.
            Session("ViewBy") = Session("VNDRCustonLabel")
            lnkLastTen.Visible = True

        End If

        ' Requests a dropdown refill. fp_Refresh resets this flag to False.
        Session("TCWV_ReFillDDs") = True

        If Not Session("TCWV_TC2GridSortOrder") Is Nothing Then
            fp_Refresh(0, Session("TCWV_TC2GridSortOrder"))
        Else
            fp_Refresh(0, "ASC")
        End If
    End Sub

    ''' <summary>
    ''' Saves the selected entry. Nothing happens without a TEID, so an entry must already be
    ''' chosen. Employee/project, the second ID and activity are all required.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        If txtTEID.Text.Trim.Equals(String.Empty) Then
            Return
        End If

        If txtEmpProj.Text.Trim.Equals(String.Empty) Or txtEmpProj2.Text.Trim.Equals(String.Empty) _
            Or txtActivity.Text.Trim.Equals(String.Empty) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
        Else
            ' Only one hours box may be visible. The hidden one copies the visible one so the
            ' length check and zero check below see the same value.
            If Not txtaHours.Visible Then txtaHours.Text = txtTEHours.Text
            If Not txtTEHours.Visible Then txtTEHours.Text = txtaHours.Text

            If txtaHours.Text.Trim.Length > 0 And txtTEHours.Text.Trim.Length > 0 Then

                Dim cnTemp As OleDbConnection = Session("cnGlobal")

                ' The setting defaults to "0", which CBool reads as False, so zero-hour entries
                ' are blocked unless the setting is enabled.
                If CBool(GeneralProcedures.gf_GetSettings(cnTemp, "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")) = True Then
                    If updateTimeEntry() = True Then
                        ' After a successful save in add-new mode, fp_NewTE prepares the next
                        ' entry. Otherwise saving is disabled until something changes.
                        If Session("RBAddNewModeTE") = True Then
                            fp_NewTE()
                        Else
                            cmdSave.Enabled = False
                            lnkSave.Enabled = False
                        End If
                    End If
                Else
                    ' These are exact text matches. "0", "0.0" and empty count as zero, but "0.00"
                    ' or " 0" do not.
                    If txtaHours.Text = "" Or txtaHours.Text = "0" Or txtaHours.Text = "0.0" Or _
                        txtTEHours.Text = "" Or txtTEHours.Text = "0" Or txtTEHours.Text = "0.0" Then
                        cmdSave.Enabled = False
                        lnkSave.Enabled = False
                        ' A zero-hour entry disables saving and returns without an alert and
                        ' without the refresh below.
                        Return
                    Else
                        If updateTimeEntry() = True Then
                            If Session("RBAddNewModeTE") = True Then
                                fp_NewTE()
                            Else
                                cmdSave.Enabled = False
                                lnkSave.Enabled = False
                            End If
                        End If
                    End If
                End If

                ' This runs whether or not updateTimeEntry succeeded. It uses the defaults, page 0
                ' and ASC, rather than the stored sort order.
                fp_Refresh()
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Hours field cannot be empty.'); </script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Link counterpart of cmdUpdate with identical logic, so validation changes must be made in
    ''' both.
    ''' </summary>
    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        If txtTEID.Text.Trim.Equals(String.Empty) Then
            Return
        End If

        If txtEmpProj.Text.Trim.Equals(String.Empty) Or txtEmpProj2.Text.Trim.Equals(String.Empty) _
            Or txtActivity.Text.Trim.Equals(String.Empty) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
        Else
            If Not txtaHours.Visible Then txtaHours.Text = txtTEHours.Text
            If Not txtTEHours.Visible Then txtTEHours.Text = txtaHours.Text

            If txtaHours.Text.Trim.Length > 0 And txtTEHours.Text.Trim.Length > 0 Then

                Dim cnTemp As OleDbConnection = Session("cnGlobal")

                If CBool(GeneralProcedures.gf_GetSettings(cnTemp, "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")) = True Then
                    If updateTimeEntry() = True Then
                        If Session("RBAddNewModeTE") = True Then
                            fp_NewTE()
                        Else
                            cmdSave.Enabled = False
                            lnkSave.Enabled = False
                        End If
                    End If
                Else
                    If txtaHours.Text = "" Or txtaHours.Text = "0" Or txtaHours.Text = "0.0" Or _
                        txtTEHours.Text = "" Or txtTEHours.Text = "0" Or txtTEHours.Text = "0.0" Then
                        cmdSave.Enabled = False
                        lnkSave.Enabled = False
                        Return
                    Else
                        If updateTimeEntry() = True Then
                            If Session("RBAddNewModeTE") = True Then
                                fp_NewTE()
                            Else
                                cmdSave.Enabled = False
                                lnkSave.Enabled = False
                            End If
                        End If
                    End If
                End If

                fp_Refresh()
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Hours field cannot be empty.'); </script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the TimeEntry query for the current view, date and submission filter. It stores
    ''' every piece in session, loads the requested page and redraws the week view.
    ''' </summary>
    Private Sub fp_Refresh(Optional ByVal PageNumber As Integer = 0, Optional ByVal SortOrder As String = "ASC")
        ' Page 0 selects the first grid page. Any other value is used directly as the page index.
        If (PageNumber = 0) Then
            gridTE.CurrentPageIndex = 0
        Else
            gridTE.CurrentPageIndex = PageNumber
        End If
        gridTE.PageSize = CInt(ddRows.SelectedValue)

        ' With no ID entered, the grid is hidden and the stored query is left unchanged.
        If txtEmpProj.Text = String.Empty Then
            gridTE.Visible = False
            txtMsg.Visible = True
            Return
        End If

        Dim sID As String = txtEmpProj.Text
        Session("ItemID") = sID

        Dim datDate As String = GeneralProcedures.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ' Besides the clause, this call updates Session("DateFrom"), which is used when the week
        ' view is filled.
        Dim strDateFilter As String = GetDateFilter(sID, CDate(datDate))

        Calendar1.VisibleDate = CDate(datDate)

        Session("TCWV_Select") = "SELECT TEID, TEDate, ProjectID, EmployeeID, ActivityID, aHours FROM TimeEntry "

        If cmbViewBy.SelectedIndex = 0 Then
            'Employee view
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
            ' Single quotes in the ID are doubled so the value stays inside its SQL string
            ' literal.
            Session("TCWV_Where") = " WHERE EmployeeID = '" & sID.Replace("'", "''") & "' AND " & strDateFilter & " "

            ' Item 0 keeps submitted but unposted entries (ApprovalStatus 1, TEPosted 0). Item 1
            ' keeps unsubmitted ones, where the status is null or 0. If both are selected, item 0
            ' wins.
            If chkSubmitted.Items(0).Selected = True Then
                Session("TCWV_Where") &= "AND (ApprovalStatus=1 and TEPosted=0) "
            ElseIf chkSubmitted.Items(1).Selected = True Then
                Session("TCWV_Where") &= " AND ((TimeEntry.ApprovalStatus IS NULL) OR (TimeEntry.ApprovalStatus = 0)) "
            End If

            fp_GetCurrentIDs()
            ' Clears the refill request set by cmbViewBy_SelectedIndexChanged once the current IDs
            ' have been read.
            If Session("TCWV_ReFillDDs") = True Or Session("TCWV_CurrentProjectID") <> Session("TCWV_LastProjectID") Or Session("TCWV_CurrentEmployeeID") <> Session("TCWV_LastEmployeeID") Then
                Session("TCWV_ReFillDDs") = False
            End If

        ElseIf cmbViewBy.SelectedIndex = 1 Then
            'Project view
            Session("ViewBy") = Session("gs_Project_CusLabels_0")
            Session("TCWV_Where") = " WHERE ProjectID = '" & sID.Replace("'", "''") & "' AND " & strDateFilter & " "

            If chkSubmitted.Items(0).Selected = True Then
                Session("TCWV_Where") &= "AND (ApprovalStatus=1 and TEPosted=0) "
            ElseIf chkSubmitted.Items(1).Selected = True Then
                Session("TCWV_Where") &= " AND ((TimeEntry.ApprovalStatus IS NULL) OR (TimeEntry.ApprovalStatus = 0)) "
            End If

            fp_GetCurrentIDs()
            If Session("TCWV_ReFillDDs") = True Or Session("TCWV_CurrentProjectID") <> Session("TCWV_LastProjectID") Or Session("TCWV_CurrentEmployeeID") <> Session("TCWV_LastEmployeeID") Then
                Session("TCWV_ReFillDDs") = False
            End If
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            'Vendor view
            Session("ViewBy") = Session("VNDRCustonLabel")
            ' The vendor view filters on the EmployeeID column, like the employee view.
            Session("TCWV_Where") = " WHERE EmployeeID = '" & sID.Replace("'", "''") & "' AND " & strDateFilter & " "

            If chkSubmitted.Items(0).Selected = True Then
                Session("TCWV_Where") &= "AND (ApprovalStatus=1 and TEPosted=0) "
            ElseIf chkSubmitted.Items(1).Selected = True Then
                Session("TCWV_Where") &= " AND ((TimeEntry.ApprovalStatus IS NULL) OR (TimeEntry.ApprovalStatus = 0)) "
            End If

            fp_GetCurrentIDs()
            If Session("TCWV_ReFillDDs") = True Or Session("TCWV_CurrentProjectID") <> Session("TCWV_LastProjectID") Or Session("TCWV_CurrentEmployeeID") <> Session("TCWV_LastEmployeeID") Then
                Session("TCWV_ReFillDDs") = False
            End If
        End If


        ' SortOrder applies only to the second column. For example, "ORDER BY TEDate, ProjectID
        ' DESC" still lists dates ascending.
        If cmbViewBy.SelectedIndex = 1 Then
            'Project view
            Session("TCWV_OrderBy") = "ORDER BY  TEDate, EmployeeID " & SortOrder
        Else
            Session("TCWV_OrderBy") = "ORDER BY  TEDate, ProjectID " & SortOrder
        End If

        ' The session employee filter is inserted as-is between the WHERE clause and ORDER BY.
        Session("TCWV_sSQL") = Session("TCWV_Select") & Session("TCWV_Where") & Session("gs_EmpFilter") & Session("TCWV_OrderBy") & ";"

        ' The query loads only the requested page, at the ddRows page size, capped by
        ' MaximumRecords.
        _timeEntryTable = GeneralProcedures.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("TCWV_sSQL"), PageNumber, CShort(ddRows.SelectedValue), Session("MaximumRecords"), True)
        fp_FillWeekView(_timeEntryTable, cmbViewBy.SelectedIndex, Session("DateFrom"))

        ' Permissions are applied after filling. Update and delete are then disabled on every
        ' refresh.
        setSecurity()

        'Reset Buttons
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False

        cmdDelete.Enabled = False
        lnkDelete.Enabled = False

    End Sub

    ''' <summary>
    ''' Changing rows per page returns to the first page, because the old page index may exceed the
    ''' new page count.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        gridTE.CurrentPageIndex = 0
        gridTE.PageSize = CInt(ddRows.SelectedValue)

        ' Reruns the last stored query unchanged and fills the week view from it, as fp_Refresh does.
        _timeEntryTable = GeneralProcedures.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("TCWV_sSQL"), 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"), True)
        fp_FillWeekView(_timeEntryTable, cmbViewBy.SelectedIndex, Session("DateFrom"))
    End Sub

    ''' <summary>
    ''' Saves the screen state as one setting row keyed by the upper-cased user ID. The ten values
    ''' are joined by " .| " in a fixed order that a reader must split the same way. For example: "0
    ''' .| E100 .| 0 .| 3 .| 14 .| 2 .| 1 .| -1 .| 0 .| ".
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()

        Dim strIDs As String, strTemp As String
        Try

            strIDs = Session("gs_UserID").ToUpper
            strTemp = cmbViewBy.SelectedIndex
            strTemp &= " .| " & txtEmpProj.Text
            strTemp &= " .| " & cmbPeriod.SelectedIndex
            strTemp &= " .| " & ddMonth.SelectedIndex
            strTemp &= " .| " & ddDay.SelectedIndex
            strTemp &= " .| " & ddYear.SelectedIndex
            strTemp &= " .| " & ddRows.SelectedIndex
            ' CInt of True is -1 in Visual Basic, so a checked box is stored as -1 and an
            ' unchecked one as 0.
            strTemp &= " .| " & CInt(chkFilters.Checked)
            strTemp &= " .| " & CInt(chkMatchByName.Checked)
            strTemp &= " .| " & txtProjectName.Text


            ' Any exception while building or writing the setting is swallowed, so leaving the
            ' page never fails here.
            GeneralProcedures.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TCWV_DisplaySettings", strTemp, True, strIDs)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Leaves the page. On Error Resume Next lets every later step run even if one fails.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        _timeEntryTable = Nothing : _employeeTable = Nothing : dt_Proj = Nothing : dt_Activity = Nothing : dt_Vendor = Nothing
        ' The permission and default keys are removed only when none of the other three timecard
        ' forms is marked loaded, since those forms read the same keys.
        If Session("IS_FRMTC1_LOADED") Is Nothing And Session("IS_FRMST_LOADED") Is Nothing And Session("IS_FRMTIMER_LOADED") Is Nothing Then
            Session.Remove("giTEAllowUpdate")
            Session.Remove("giTEAllowDelete")

            Session.Remove("giTERUDNUrTEs")
            Session.Remove("giTEAccesTopEval")

            Session.Remove("giAllowPostTEs")
            Session.Remove("giAllowBN_NB")

            Session.Remove("giTEAllowPrint")
            Session.Remove("giTEAllowMemo")
            Session.Remove("giTEAllowAddNew")

            Session.Remove("gi_TEAllowPostedEdit")
            Session.Remove("gi_TEAllowBilledEdit")
            Session.Remove("gi_TEShowBill_CostRates")
            Session.Remove("gi_TEAllowDescriptionEdit")

            Session.Remove("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")
            Session.Remove("gs_DefaultGENVAC")
            Session.Remove("gs_DefaultGENSICK")
            Session.Remove("gs_DefaultGENHOL")
            Session.Remove("gs_DefaultGENCOMP")

            Session.Remove("HideTaxFieldforTE")

            Session.Remove("DATE_ENT_OLDER")
            Session.Remove("DATE_ENT_GREATER")
            Session.Remove("SHOW_START_STOP")

            Session.Remove("gi_allow_RUD_EmpMNGR")
            Session.Remove("gi_TEAllow_OT")
        End If
        Session.Remove("gs_TC2FocusID")
        ' Display settings are saved before this page's loaded flag is removed.
        fp_SaveDisplaySettings()
        MaintainScrollPositionOnPostBack = False
        Session.Remove("IS_FRMTC2_LOADED")
        ' Navigation itself happens in the browser through the LogoutNavigator script.
        Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

End Class
