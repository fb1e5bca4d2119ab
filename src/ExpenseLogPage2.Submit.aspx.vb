' Lets a user submit checked expense-log rows for approval, loads per-user page settings, and
' colors grid rows by status. fp_SubmitAll collects the checked ELIDs from gridEL and stores them
' in session. It then works out who approves them from the employee's SubmitTo code. With no code
' it redirects to SubmitForm.aspx; otherwise it sets ApprovalStatus and ApprovedBy on the matching
' ExpenseLog rows and writes them back. fp_GetOtherSettings fills many Session keys and control
' states that the rest of the page reads, and fp_ColorCoding reads fixed cell positions of the
' already bound grid.
Imports System.Drawing
Imports System.Globalization
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on postback from either submit control. Either the request ends in a redirect or a
    ''' DataSet filtered by Session("EL_Where") is updated in place.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Me.MaintainScrollPositionOnPostBack = False

        ' With an empty grid nothing is cleared or stored, so earlier session values stay.
        If gridEL.Items.Count = 0 Then Exit Sub
        ' Clears the previous submission's IDs and filter flag before new ones are collected.
        Session("SubmitELIDs") = Nothing
        Session("SubmitFilterOn") = Nothing
        Dim lCount As Integer = 0
        ' Sized for every row and trimmed after the loop to the number actually checked.
        Dim aryELids(gridEL.Items.Count - 1) As String
        For Each ItmX As DataGridItem In gridEL.Items
            Dim cbX As CheckBox
            ' The checkbox must be the second control of cell 1, and cell 2 must hold the ELID as
            ' plain text; a different layout throws here.
            cbX = CType(ItmX.Cells(1).Controls(1), CheckBox)
            If cbX.Checked = True Then
                aryELids(lCount) = ItmX.Cells(2).Text
                lCount = lCount + 1
            End If
        Next
        ' When nothing is checked lCount is 0, so the ReDim to -1 gives a zero-length array and
        ' the alert below fires.
        ReDim Preserve aryELids(lCount - 1)
        If aryELids.Length < 1 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('None of the expense records have been selected.'); </script>")
            Exit Sub
        End If
        'Save the SubmitELIDs in session, so that it can be picked up on management pages after redirection.
        Session.Add("SubmitELIDs", aryELids)
        Session.Add("SubmitFilterOn", Me.chkFilters.Checked)

        ' Of the nine source flags only FROM_EL3 is True, which marks this page as the origin for
        ' the pages reached after redirection.
        Session("FROM_TCSV1") = False
        Session("FROM_EL1") = False
        Session("FROM_TCWV1") = False

        Session("FROM_TCSV2") = False
        Session("FROM_EL2") = False
        Session("FROM_TCWV2") = False

        Session("FROM_TCSV3") = False
        Session("FROM_EL3") = True
        Session("FROM_TCWV3") = False

        Const cstrMessageDisplayed As String = "Selected entries were successfully Submitted for Approval"

        fp_SaveDisplaySettings() 'to save the vew mode selected and the filter selected.

        Dim strEmpID As String = ""

        ' View-by index 0 or 2 takes the employee from txtEmpProj and index 1 from txtEmpProj2;
        ' any other index leaves it empty.
        If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 2) Then
            strEmpID = txtEmpProj.Text
        ElseIf (cmbViewBy.SelectedIndex = 1) Then
            strEmpID = txtEmpProj2.Text
        End If

        Dim SubmitTO As String = ""

        ' The employee's stored SubmitTo code is used only when the submit options are not to be
        ' shown. For example, code "2" becomes "PM", and any code other than 1 to 3 becomes empty.
        If Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False Then
            SubmitTO = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(strEmpID, "'", "''") & "';", DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            If SubmitTO <> "" And SubmitTO <> "0" Then

                Select Case SubmitTO

                    Case "1"
                        SubmitTO = "CM"
                    Case "2"
                        SubmitTO = "PM"
                    Case "3"
                        SubmitTO = "EM"
                    Case Else
                        SubmitTO = ""

                End Select

            End If
        End If

        ' An empty SubmitTo sends the user to SubmitForm.aspx to choose. Response.Redirect with
        ' one argument ends the request, so the approval update below runs only for CM, PM or EM.
        If SubmitTO = "" Then
            ' The raw SubmitTo code is kept for SubmitForm only when the view-by value differs
            ' from the label held in gs_Project_CusLabels_0.
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(strEmpID, "'", "''") & "';", DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
            End If
            Response.Redirect("SubmitForm.aspx")
        Else
            Select Case SubmitTO
                Case "CM"
                    SubmitTO = "CM"
                Case "PM"
                    SubmitTO = "PM"
                Case "EM"
                    SubmitTO = "EM"
            End Select
        End If

        ' Reads back the array stored above; every ELID in it is looked up in the filled table.
        Dim arySavedELIDs As String() = CType(Session("SubmitELIDs"), String())
        Dim dsOV As New DataSet
        Dim strELSQL As String = "SELECT ExpenseLog.ELID, ExpenseLog.EmployeeID, ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, ExpenseLog.ELCost, ExpenseLog.ELMarkup, ExpenseLog.ELBillable, ExpenseLog.ELChgAmt, ExpenseLog.ELMemo, ExpenseLog.ELBilled, ExpenseLog.ELBilled, ExpenseLog.ELDate, ExpenseLog.TransactionID, ExpenseLog.ELUnits, ExpenseLog.TransNumOld, ExpenseLog.ELMemoFlag, ExpenseLog.ELPosted, ExpenseLog.ELFlag1, ExpenseLog.ELFlag2, ExpenseLog.ELFlag3, ExpenseLog.ELTax1, ExpenseLog.ELTax2, ExpenseLog.ELTax3, ExpenseLog.ELTaxFlag, ExpenseLog.Reimbursable, ExpenseLog.ELPaid, ExpenseLog.IsProduct, ExpenseLog.isSub, ExpenseLog.LastUpdated, ExpenseLog.ApprovedBy, ExpenseLog.ApprovalStatus FROM ExpenseLog "
        ' Session("EL_Where") supplies the WHERE text, so only rows it matches can be updated. An
        ' ELID outside that set counts as skipped.
        strELSQL = strELSQL + Session("EL_Where")
        Dim dadOV As New OleDb.OleDbDataAdapter(strELSQL, DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
        ' The command builder derives the UPDATE command that dadOV.Update uses from this SELECT.
        Dim cmdBuilder As New OleDb.OleDbCommandBuilder(dadOV)
        dadOV.Fill(dsOV, "DataEL")
        Dim sMessageDisplayed As String = cstrMessageDisplayed
        Dim rowcoll() As DataRow
        For Each Item As String In arySavedELIDs
            ' Quotes in the ELID are doubled so the DataTable filter expression stays valid.
            rowcoll = dsOV.Tables("DataEL").Select("ELID='" & Replace(Item.ToString, "'", "''") & "'")
            If rowcoll.Length > 0 Then

                rowcoll(0).BeginEdit()

                Dim strApproveBy As String = ""

                Select Case SubmitTO

                    ' CM approval goes to the client's employee on the row's project, falling back
                    ' to the project's own employee when that is blank.
                    Case "CM"

                        strApproveBy = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(rowcoll(0).Item("ProjectID")), "'", "''") & "'", DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

                        If strApproveBy.Trim = "" Then
                            strApproveBy = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(rowcoll(0).Item("ProjectID")), "'", "''") & "'", DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
                        End If

                    Case "PM"

                        strApproveBy = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(rowcoll(0).Item("ProjectID")), "'", "''") & "'", DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

                    Case "EM"

                        ' EM approval goes to the current user's EmpManager. A SUPERVISOR user, or
                        ' one with no manager, falls back to the project's employee.
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            strApproveBy = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
                        End If
                        If strApproveBy.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                            strApproveBy = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(rowcoll(0).Item("ProjectID")), "'", "''") & "'", DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
                        End If

                End Select

                ' Null, 0 and 4 all become 1 with the new approver. A row already at 1 keeps 1 if
                ' the approver is unchanged, else becomes 3. For example, 1 with ApprovedBy "E01"
                ' and new "E02" gives 3 and "E02". Any other status is left as is, yet LastUpdated
                ' is still stamped.
                If IsDBNull(rowcoll(0).Item("ApprovalStatus")) Then
                    rowcoll(0).Item("ApprovalStatus") = 1
                    rowcoll(0).Item("ApprovedBy") = strApproveBy
                ElseIf rowcoll(0).Item("ApprovalStatus") = 0 Then
                    rowcoll(0).Item("ApprovalStatus") = 1
                    rowcoll(0).Item("ApprovedBy") = strApproveBy
                ElseIf rowcoll(0).Item("ApprovalStatus") = 1 Then
                    If strApproveBy <> rowcoll(0).Item("ApprovedBy") Then
                        rowcoll(0).Item("ApprovalStatus") = 3
                    End If
                    rowcoll(0).Item("ApprovedBy") = strApproveBy
                ElseIf rowcoll(0).Item("ApprovalStatus") = 4 Then
                    rowcoll(0).Item("ApprovalStatus") = 1
                    rowcoll(0).Item("ApprovedBy") = strApproveBy
                End If

                ' The timestamp is stored in UTC by converting local Now.
                rowcoll(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                rowcoll(0).EndEdit()
            Else
                sMessageDisplayed = "Some of the Entries were skipped because they were already Approved"
            End If
        Next
        ' Only rows edited in the loop are passed to Update, so unchanged rows cause no database
        ' writes.
        If dsOV.HasChanges(DataRowState.Modified) = True Then
            dadOV.Update(dsOV.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If

        rowcoll = Nothing

    End Sub

    ''' <summary>
    ''' Both submit controls share the same submission path.
    ''' </summary>
    Private Sub lnkSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

    Private Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        fp_SubmitAll()
    End Sub

    ''' <summary>
    ''' Loads stored settings into Session and sets control visibility. On Error Resume Next means a
    ''' failing read skips that statement and the rest still run.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        On Error Resume Next
        Dim strWhere As String
        Dim strEmpID As String = UCase(Session("gs_UserID"))
        ' The grid sort field is keyed by "EL" plus the upper-cased user ID, unlike the list sort
        ' fields keyed by the plain ID. The default ELDate gives "ORDER BY ELDate ".
        strWhere = gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "EL_GRID_SORTFLD", "ELDate", True, "EL" & strEmpID)
        Session("EL_OrderByEL") = "ORDER BY " & strWhere & " "

        Session("EL_EmployeeListSortField") = gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "EL_EMP_SORTFLD", "EmployeeID", True, strEmpID)
        Session("EL_ProjectListSortField") = gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "EL_PROJ_SORTFLD", "ProjectID", True, strEmpID)
        Session("EL_ExpenseListSortField") = gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "EXPENSE_SORTFLD", "ExpID", True, strEmpID)

        Session("ShowVendors") = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SHOW_VENDORS", "True", True, strEmpID))
        Session("RBAddNewModeEE") = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "RETURN_NEW_MODE_EE", "False", True, strEmpID))

        ' A tax field shows only when the app-level flag reads -1 and the user's own setting is
        ' True; otherwise its Session flag is forced False and both controls are hidden.
        If ff_GetSettings("APPSETTINGS", "SHOWEXPTAX1", CStr(Session("gs_SettingPath"))) = -1 Then
            Session("ShowTax1FieldforEE") = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SHOW_TAX1_FLD_EE", "False", True, strEmpID))
            If Session("ShowTax1FieldforEE") = True Then
                txtELTax1.Visible = True
                lblELTax1.Visible = True
            Else
                txtELTax1.Visible = False
                lblELTax1.Visible = False
            End If
        Else
            Session("ShowTax1FieldforEE") = False
            txtELTax1.Visible = False
            lblELTax1.Visible = False
        End If

        If ff_GetSettings("APPSETTINGS", "SHOWEXPTAX2", CStr(Session("gs_SettingPath"))) = -1 Then
            Session("ShowTax2FieldforEE") = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SHOW_TAX2_FLD_EE", "False", True, strEmpID))
            If Session("ShowTax2FieldforEE") = True Then
                txtELTax2.Visible = True
                ExpenseTaxLabel2.Visible = True
            Else
                txtELTax2.Visible = False
                ExpenseTaxLabel2.Visible = False
            End If
        Else
            Session("ShowTax2FieldforEE") = False
            txtELTax2.Visible = False
            ExpenseTaxLabel2.Visible = False
        End If

        If ff_GetSettings("APPSETTINGS", "SHOWEXPTAX3", CStr(Session("gs_SettingPath"))) = -1 Then
            Session("ShowTax3FieldforEE") = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SHOW_TAX3_FLD_EE", "False", True, strEmpID))
            If Session("ShowTax3FieldforEE") = True Then
                txtELTax3.Visible = True
                ExpenseTaxLabel3.Visible = True
            Else
                txtELTax3.Visible = False
                ExpenseTaxLabel3.Visible = False
            End If
        Else
            Session("ShowTax3FieldforEE") = False
            txtELTax3.Visible = False
            ExpenseTaxLabel3.Visible = False
        End If
        ' Whether chkApproved can be changed follows the giELAllowPost session flag.
        If Session("giELAllowPost") = True Then
            chkApproved.Enabled = True
        Else
            chkApproved.Enabled = False
        End If


        strWhere = gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "EL_DisplaySettings", "0", True, strEmpID)
        ' The saved display string is split on " .| ". Part 0 is the view-by index, part 7 the
        ' filter flag and part 8, if present, the match-by-name flag.
        Dim strETDisplaying As String() = Split(strWhere, " .| ", -1)
        ' The False assigned first is passed as the default for the project-control setting.
        Session("UseProjectCtrl") = False
        Session("UseProjectCtrl") = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "USE_PROJECT_CONTROL", Session("UseProjectCtrl"), False, ""))
        HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        ' Any stored value other than "0" turns the billable-hours flag on.
        If gf_GetSettings(DirectCast(HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, "") = "0" Then
            HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        Else
            HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = True
        End If

        ' Both date limits default to "365" when no setting is stored.
        Session("DATE_ENT_OLDER_EXP") = gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "FRMEXPLOG_ELDATELIMIT", "365", False, "")

        Session("DATE_ENT_GREATER_EXP") = gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")

        ' The default is the current culture's DayNames(0), the name for Sunday, which is
        ' converted to a number before storing.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

        ' Display settings are applied only when the string split into at least four parts.
        If UBound(strETDisplaying) > 2 Then
            cmbViewBy.SelectedIndex = CInt(strETDisplaying(0))
            chkFilters.Checked = CBool(strETDisplaying(7))
            If UBound(strETDisplaying) > 7 Then
                chkMatchByName.Checked = CBool(strETDisplaying(8))
            End If
        End If

        ' Each Other field's label and textbox read the same setting separately, so they show or
        ' hide together.
        LblExpnsOthr1.Visible = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SHOW_OTHER1_FLD_EE", "False", True, strEmpID))
        TxtCstm1.Visible = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SHOW_OTHER1_FLD_EE", "False", True, strEmpID))

        LblExpnsOthr2.Visible = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SHOW_OTHER2_FLD_EE", "False", True, strEmpID))
        TxtCstm2.Visible = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SHOW_OTHER2_FLD_EE", "False", True, strEmpID))

        LblExpnsOthr3.Visible = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SHOW_OTHER3_FLD_EE", "False", True, strEmpID))
        TxtCstm3.Visible = CBool(gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SHOW_OTHER3_FLD_EE", "False", True, strEmpID))

    End Sub

    ''' <summary>
    ''' Sets each grid item's ForeColor by reading cell text after binding, so cells 11 and 13 must
    ''' hold the submitted and approval-status texts.
    ''' </summary>
    Private Sub fp_ColorCoding()
        With gridEL
            Dim lngRowsCount As Integer = .Items.Count

            Dim strStatus As String
            Dim strApprovalStatus As String

            ' Cell 11 equal to "No" shows the row in red. Otherwise, cell 13 equal to "N", "L" or
            ' an empty cell (rendered as "&nbsp;") shows it in black, and any other status in
            ' blue.
            For ictr As Int16 = 0 To lngRowsCount - 1

                strStatus = .Items(ictr).Cells(11).Text

                If strStatus = "No" Then
                    .Items(ictr).ForeColor = Color.Red
                Else

                    strApprovalStatus = .Items(ictr).Cells(13).Text

                    If strApprovalStatus = "N" Or strApprovalStatus = "L" Or strApprovalStatus = "&nbsp;" Then
                        .Items(ictr).ForeColor = Color.Black
                    Else
                        .Items(ictr).ForeColor = Color.Blue
                    End If

                End If

            Next
        End With
    End Sub

End Class
