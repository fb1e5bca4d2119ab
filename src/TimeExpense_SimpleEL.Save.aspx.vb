' Saves a weekly expense grid, moves the view to the next week, and loads the per-user permissions
' and display settings that the save path reads. fp_Save walks each row of dtNew together with the
' gridELSimple row at the same index, and each row's seven day columns. It compares the textbox
' values with the values held in dtNew to choose between fp_Delete, saveExpenseLog and
' updateExpenseLog. The Session rights set by fp_GetExpenseLogUserSecurity, and the week start and
' units/amount options set by fp_GetOtherSettings, must be in place before fp_Save runs. The Save
' and Next buttons both reach fp_Save, and a save with no reported failure ends in fp_Refresh.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports TimeLockRegLic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes only the day cells whose values differ from the loaded copy in dtNew. fs_result
    ''' becomes "failed" only when an insert or update returns False with a message, and that alone
    ''' suppresses the event-log entry and the refresh.
    ''' </summary>
    Private Sub fp_Save()
        Dim fs_EmployeeLabel As String
        ' The custom employee label is used only in the alert text, with "Employee" as the
        ' fallback.
        If Not Session("gs_Employee_CusLabels_0") Is Nothing Then
            fs_EmployeeLabel = CType(Session("gs_Employee_CusLabels_0"), String)
        Else
            fs_EmployeeLabel = "Employee"
        End If
        ' A user under security who can neither read all employees' data nor use the
        ' employee-manager rights can only save their own entries, so the employee box is
        ' overwritten with their user ID.
        If Session("gb_SecurityOn") = True AndAlso Session("giELReadAllEmpData") = False AndAlso Session("gi_ELAllow_RUD_EmpMNGR") = False Then
            txtEmpProj.Text = CType(Session("gs_UserID"), String)
        End If
        If txtEmpProj.Text.Trim = "" Then
            ' Every script block in this method registers under the same type and key "Alert
            ' Message". ClientScriptManager emits only the first block registered with a given key
            ' in a request, so later messages from the same postback are not sent.
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>alert('Please select " & fs_EmployeeLabel & " ID from the list.');</script>")
            Exit Sub
        End If
        Dim fs_employeeID, fs_ProjectID, fs_ExpID As String
        Dim fs_result As String = "success"
        Dim fs_Desc As String = ""
        Dim fs_HId As String = ""
        Dim fs_AId As String = ""
        Dim fs_ELMEMO As String = ""
        Dim fs_ProjectOld As String = ""
        Dim fs_ELID As String = ""
        Dim fs_ExpenseOld As String = ""
        Dim fs_ELDescriptionOld As String = ""
        Dim fs_HidOld As String = ""
        Dim fs_AidOld As String = ""
        Dim fs_ELMemoOld As String = ""
        Dim fs_ELIDOld As String = ""
        Dim fd_dateFrom As Date
        Dim fs_ExpMessage As String = ""
        ' The selected date is moved back to the configured first day of the week, so that day
        ' column n maps to week start plus n days.
        fd_dateFrom = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        If Weekday(fd_dateFrom) <> CInt(Session("FirstDayOfWeek")) Then
            ' Weekday counts Sunday as 1. With FirstDayOfWeek 2 and a Wednesday (4), fiDiff is -2,
            ' which gives the Monday before.
            Dim fiDiff As Int16 = -1 * (Weekday(fd_dateFrom) - CInt(Session("FirstDayOfWeek")))
            Dim fdBeginDate As Date = DateAdd(DateInterval.Day, fiDiff, fd_dateFrom)
            ' A positive shift would land in the next week. With FirstDayOfWeek 2 and a Sunday
            ' (1), fiDiff is +1, and subtracting 7 gives the Monday six days earlier.
            If fiDiff > 0 Then
                fdBeginDate = DateAdd(DateInterval.Day, -7, fdBeginDate)
            End If
            fd_dateFrom = fdBeginDate
        End If
        fs_InsertedGUIDArray = ""
        fs_deletedGUIDArray = ""
        fs_notdeletedGUIDArray = ""
        fs_updatedGUIDArray = ""
        fs_notupdatedGUIDArray = ""

        ' Grid row i is paired with dtNew row i by index, so the grid must be bound in the same
        ' row order as dtNew. The loop count comes from dtNew.
        For fi_row As Integer = 0 To dtNew.Rows.Count - 1
            fs_ProjectID = CType(gridELSimple.Rows(fi_row).FindControl("txtProjectID"), TextBox).Text
            fs_ExpID = CType(gridELSimple.Rows(fi_row).FindControl("txtExpID"), TextBox).Text
            fs_Desc = CType(gridELSimple.Rows(fi_row).FindControl("txtELDescription"), TextBox).Text
            ' A blank description is filled from the Expense table for the chosen ExpID, so a row
            ' with project and expense set can still pass the later test that needs all three.
            ' Doubling quotes keeps the ExpID inside the SQL string literal.
            If fs_ProjectID <> "" And fs_ExpID <> "" And fs_Desc = "" Then
                fs_Desc = gf_ExecuteQueryScalar("SELECT ExpDescription FROM Expense WHERE ExpID = '" & fs_ExpID.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            End If
            ' Appending "" turns a DBNull cell into an empty string, so stored values compare
            ' directly with textbox text.
            fs_ProjectOld = dtNew.Rows(fi_row)("ProjectID") & ""
            fs_ExpenseOld = dtNew.Rows(fi_row)("ExpID") & ""
            fs_ELDescriptionOld = dtNew.Rows(fi_row)("ELDescription") & ""

            ' The do-loop visits day columns 0 through 6. Each uses the controls H, A and ELMemo
            ' and the dtNew columns H, A, ELID and ELMemo with the day number appended.
            Dim fi_count As Integer = 0
            Do
                fs_HId = ""
                fs_HidOld = ""
                fs_AId = ""
                fs_AidOld = ""
                fs_ELID = ""
                fs_ELIDOld = ""
                fs_ELMEMO = ""
                fs_ELMemoOld = ""
                fs_ExpMessage = ""
                fs_HId = CType(gridELSimple.Rows(fi_row).FindControl("H" & fi_count), TextBox).Text
                fs_HidOld = dtNew.Rows(fi_row)("H" & fi_count) & ""
                fs_AId = CType(gridELSimple.Rows(fi_row).FindControl("A" & fi_count), TextBox).Text
                fs_AidOld = dtNew.Rows(fi_row)("A" & fi_count) & ""
                ' A non-empty ELID for the day marks an existing record. This decides between
                ' insert, update and delete below.
                fs_ELIDOld = dtNew.Rows(fi_row)("ELID" & fi_count) & ""
                Dim fd_date As Date = fd_dateFrom.AddDays(fi_count)
                ' A day outside the allowed date range gets only a status-bar message and is
                ' skipped. fs_result is not changed.
                If Not ff_AdjustDateBeyondSystemSettings(fd_date) Then
                    fs_ExpMessage = "Some of your expense record(s) cannot be saved because \n"
                    fs_ExpMessage &= "your security settings restrict you from saving an expense record(s) \n"
                    fs_ExpMessage &= "whose entry date falls before and after the specified date range as set in Global Settings."
                    Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript> window.status='" & fs_ExpMessage & "' </script>")
                Else
                    fs_ELMemoOld = dtNew.Rows(fi_row)("ELMemo" & fi_count) & ""
                    fs_ELMEMO = CType(gridELSimple.Rows(fi_row).FindControl("ELMemo" & fi_count), TextBox).Text & ""
                    Dim fb_validMemo As Boolean
                    ' fb_validMemo is True only when the memo text changed and the user has memo
                    ' rights. It is passed only to updateExpenseLog, while inserts always receive
                    ' the memo text.
                    If fs_ELMEMO <> fs_ELMemoOld Then
                        If Session("giELAllowMemo") Then
                            fb_validMemo = True
                        Else
                            fb_validMemo = False
                        End If
                    Else
                        fb_validMemo = False
                    End If
                    ' Nothing is written unless project, expense and description are all present
                    ' and at least one of the compared fields changed since loading.
                    If (fs_ProjectID <> "" And fs_ExpID <> "" And fs_Desc <> "") AndAlso _
                    (fs_AId <> fs_AidOld Or fs_HId <> fs_HidOld Or fs_ProjectID <> fs_ProjectOld Or fs_ExpID <> fs_ExpenseOld Or fs_Desc <> fs_ELDescriptionOld Or fs_ELMEMO <> fs_ELMemoOld) Then
                        ' Clearing the value of the active mode on an existing record deletes it.
                        ' For example, in units mode with H3 emptied and ELID3 holding an ID,
                        ' fp_Delete receives that ID.
                        If optUnits.Checked = True And fs_HId = "" And fs_ELIDOld <> "" Then
                            fp_Delete(fs_ELIDOld)
                        ElseIf optAmount.Checked = True And fs_AId = "" And fs_ELIDOld <> "" Then
                            fp_Delete(fs_ELIDOld)
                        Else
                            ' An insert needs a units or amount value and no existing record ID
                            ' for that day.
                            If (fs_HId <> "" Or fs_AId <> "") And fs_ELIDOld = "" Then  'Insert new expense entry
                                ' With no amount typed, the expense's ExpCost is used, or 0 when
                                ' it is blank. For example, H2 = "3" and A2 = "" saves ExpCost as
                                ' the amount.
                                If fs_AId = "" Then 'For Get ExpCost in NOT WF mode
                                    Dim fs_Cost As String = gf_ExecuteQueryScalar("SELECT ExpCost FROM Expense WHERE ExpID='" & fs_ExpID.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
                                    fs_AId = IIf(fs_Cost.Trim = "", 0, fs_Cost)
                                End If
                                ' A missing add right only shows a status message. fs_result stays
                                ' "success".
                                If Session("giELAllowAddNew") = True Then
                                    ' A True return needs no further action. A False return with
                                    ' an empty message also leaves fs_result as "success".
                                    If saveExpenseLog(fd_date, fs_HId, fs_AId, fs_ExpID, txtEmpProj.Text, fs_ProjectID, fs_Desc, fs_ExpMessage, fs_ELMEMO) Then
                                    Else
                                        If fs_ExpMessage <> "" Then
                                            fs_result = "failed"
                                            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='" & fs_ExpMessage & "' </script>")
                                        End If
                                    End If
                                Else
                                    Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='Your security settings do not allow to add new expense entries.' </script>")
                                End If
                            End If
                            ' Insert and update are mutually exclusive because both test
                            ' fs_ELIDOld, which the insert branch does not change.
                            If (fs_HId <> "" Or fs_AId <> "") And fs_ELIDOld <> "" Then  'Update existing expense entry
                                If Session("giELAllowUpdate") = True Then
                                    If updateExpenseLog(fd_date, fs_HId, fs_AId, fs_ExpID, txtEmpProj.Text, fs_ProjectID, fs_Desc, fs_ELIDOld, fs_ExpMessage, fb_validMemo, fs_ELMEMO) Then
                                    Else
                                        If fs_ExpMessage <> "" Then
                                            fs_result = "failed"
                                            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='" & fs_ExpMessage & "' </script>")
                                        End If
                                    End If
                                Else
                                    Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='Your security settings do not allow to update existing expense entries.' </script>")
                                End If
                            End If
                        End If
                    End If
                End If
                ' The loop condition fi_count <= 6 gives exactly seven days per row.
                fi_count += 1
            Loop While fi_count <= 6
        Next
        ' Deletes, skipped days and refused rights do not set fs_result, so they do not block the
        ' log entry and refresh.
        If fs_result = "success" Then
            WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Log", "New", txtEmpProj.Text.Trim)
            fp_Refresh()
        End If

    End Sub
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdSave.Click
        fp_Save()

    End Sub
    ''' <summary>
    ''' Next can arrive carrying the argument "Save", and then it saves before moving forward a
    ''' week.
    ''' </summary>
    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdNext.Click
        'if browser is not IE and when Enter key is pressed on click of save button....
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            ' Non-IE browsers save directly on that argument.
            If Request.Item(postEventArgumentID) = "Save" Then
                fp_Save()
            End If

        Else
            ' For IE, the session flag alternates. The first "Save" post only refreshes and sets
            ' the flag, and the next one saves and clears it.
            If Request.Item(postEventArgumentID) = "Save" And Session("SEL_IEDoublePostBackProblem") = True Then
                Session("SEL_IEDoublePostBackProblem") = False
                fp_Save()
            Else
                If Request.Item(postEventArgumentID) = "Save" Then
                    fp_Refresh()
                    Session("SEL_IEDoublePostBackProblem") = True
                End If
            End If
        End If
        ' The week advances in every case, whether or not a save ran.
        fp_NextWeek()

    End Sub
    ''' <summary>
    ''' Adds seven days to the selected date, writes day, month and year back to the dropdowns, then
    ''' refreshes. For example, 28 December moves to 4 January of the next year.
    ''' </summary>
    Private Sub fp_NextWeek()
        Dim fs_Date As String
        Dim fd_Date As Date
        fs_Date = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        fd_Date = DateAdd(DateInterval.Day, 7, DateValue(fs_Date))
        ddDay.SelectedValue = Microsoft.VisualBasic.Day(fd_Date)
        ddMonth.SelectedValue = Microsoft.VisualBasic.Month(fd_Date)
        ddYear.SelectedValue = Year(fd_Date)
        fp_Refresh()
    End Sub
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        Dim fs_result = ""
        Dim fa_Security(27) As Byte
        ' Defaults apply to supervisors and to users with security off. Almost all rights start
        ' granted, except adjusting dates and posting when the employee is a manager.
        Session("giAllowToUseEL") = True
        Session("giELAllowUpdate") = True
        Session("giELAllowDelete") = True
        Session("giELReadAllEmpData") = True
        Session("giELAccesTopEval") = True
        Session("giELAllowPrint") = True
        Session("giELAccesBillCol") = True
        Session("giELAllowRemb") = True
        Session("giELAllowMarkPaid") = True
        Session("giELAllowPost") = True
        Session("giELAllowMemo") = True
        Session("gi_ELAllowBilledEdit") = True
        Session("gi_ELAllowPostedEdit") = True
        Session("giELAllowAddNew") = True
        Session("giELAllowAdjustDate") = False
        Session("giELPostWhenEmpIsMgr") = False
        Session("gi_ELAllowDescriptionEdit") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True
        Session("giELAdjustDateBeyondSystemSettings") = True

        Session("gi_ELShowMarkup") = True
        Session("gi_ELShowChargeAmount") = True
        Session("gi_ELShowCostAmount") = True
        Session("gi_ELShowCost") = True

        Session("gi_ELShowSubmitoptionswhensubmitingExpense") = True
        Session("giEL_SkipEmployeeControl") = True

        ' The SUPERVISOR user ID, compared case-insensitively, keeps every default and skips the
        ' stored settings.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Function
        End If

        ' All 28 positions start at 1, so a position the settings string does not reach counts as
        ' granted.
        For fi As Int16 = 0 To fa_Security.Length - 1
            fa_Security(fi) = CType("1", Byte)
        Next
        Dim fi_count As Int16 = 0

        fs_result = gf_GetSecuritySettings(10, UID, CType(Session("cnGlobal"), OleDbConnection), True)
        ' Empty fields between pipes become 1. Replace works on non-overlapping matches, so runs
        ' need repeated passes: "0||||1" becomes "0|1||1|1" after the first pass and "0|1|1|1|1"
        ' after the second.
        fs_result = fs_result.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Reads every second character, which expects one-character values separated by single
        ' pipes. "1|0|1" fills positions 0, 1 and 2 with 1, 0 and 1.
        For fi As Int16 = 0 To CType(Len(Trim(fs_result)) - 1, Int16) Step 2
            Try
                ' Setting 1 first means a character that fails the Byte conversion leaves the
                ' position granted. A position beyond 27 throws into the empty Catch and is
                ' ignored.
                fa_Security(fi_count) = CType("1", Byte)
            Catch ex As Exception
            End Try
            Try
                fa_Security(fi_count) = CType(fs_result.Substring(fi, 1), Byte)
            Catch ex As Exception
            End Try
            fi_count += 1
        Next fi

        ' Stored settings restrict rights only while security is on. Otherwise the defaults above
        ' stand.
        If Session("gb_SecurityOn") = True Then
            ' Comparing a Byte with False treats False as 0, so only a stored 0 revokes a right.
            ' The "= 1" tests further down need exactly 1.
            If fa_Security(0) = False Then Session("giAllowToUseEL") = False
            If fa_Security(1) = False Then Session("giELAllowUpdate") = False
            If fa_Security(2) = False Then Session("giELAllowDelete") = False

            If fa_Security(3) = False Then Session("giELAllowAddNew") = False
            ' Without the read-all right, the employee box is fixed to the user's own ID and the
            ' lookup, filters and view-by controls are locked.
            If fa_Security(4) = False Then
                Session("giELReadAllEmpData") = False
                txtEmpProj.Text = Session("gs_UserID")
                txtEmpProj.Enabled = False
                txtEmpProj.BackColor = Drawing.Color.AliceBlue
                _employeeLookupImage.Visible = False
                LnkEmpProjFilters.Visible = False
                cmbViewBy.Enabled = False
            End If
            If fa_Security(5) = False Then Session("giELPostWhenEmpIsMgr") = False

            If fa_Security(6) = False Then Session("giELAllowPost") = False
            If fa_Security(7) = False Then Session("giELAccesBillCol") = False
            If fa_Security(9) = False Then Session("giELAllowRemb") = False
            If fa_Security(10) = False Then Session("giELAllowMarkPaid") = False
            If fa_Security(12) = False Then Session("giELAccesTopEval") = False

            If fa_Security(13) = False Then
                Session("giELAllowAdjustDate") = False
            Else
                Session("giELAllowAdjustDate") = True
            End If
            If fa_Security(14) = False Then Session("gi_ELAllowBilledEdit") = False
            If fa_Security(15) = False Then Session("gi_ELAllowPostedEdit") = False

            If fa_Security(16) = False Then Session("giELAllowMemo") = False
            If fa_Security(17) = False Then Session("giELAllowPrint") = False
            If fa_Security(18) = False Then Session("gi_ELAllowDescriptionEdit") = False

            If fa_Security(19) = False Then Session("gi_ELAllow_RUD_EmpMNGR") = False
            ' Position 19 set to 1 reopens view-by and the lookup even after position 4 locked
            ' them.
            If fa_Security(19) = 1 Then
                Session("gi_ELAllow_RUD_EmpMNGR") = True
                cmbViewBy.Enabled = True
                _employeeLookupImage.Visible = True
            End If

            If fa_Security(20) = False Then Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False

            ' Positions 24 to 27 override their defaults both ways: exactly 1 shows the column,
            ' and any other value hides it.
            If fa_Security(24) = 1 Then
                Session("gi_ELShowMarkup") = True
            Else
                Session("gi_ELShowMarkup") = False
            End If
            If fa_Security(25) = 1 Then
                Session("gi_ELShowChargeAmount") = True
            Else
                Session("gi_ELShowChargeAmount") = False
            End If
            If fa_Security(26) = 1 Then
                Session("gi_ELShowCostAmount") = True
            Else
                Session("gi_ELShowCostAmount") = False
            End If

            If fa_Security(27) = 1 Then
                Session("gi_ELShowCost") = True
            Else
                Session("gi_ELShowCost") = False
            End If

            If fa_Security(13) = False Then Session("giELAdjustDateBeyondSystemSettings") = False
            ' Under five paid users the employee control is always skipped. Otherwise position 22
            ' decides, where any non-zero value is True.
            If gvi_NumOfPaidUsers < 5 Then
                Session("giEL_SkipEmployeeControl") = True
            Else
                Session("giEL_SkipEmployeeControl") = CBool(fa_Security(22))
            End If

            ' Response.End stops page processing after the refusal message, so no further page
            ' code runs for this request.
            If Session("giAllowToUseEL") = False Then
                Response.Write("<center><font face=Arial><b>You do not have proper permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If

        End If


    End Function
    ''' <summary>
    ''' Loads per-user sort orders, display options, date limits and the week start into Session and
    ''' onto the page controls.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        ' With Resume Next, any statement that throws is skipped and leaves its target unchanged.
        ' This includes an index beyond the split display settings.
        On Error Resume Next
        Dim fs_Settings As String
        Dim fa_Settings() As String
        Dim fs_ViewBy As String
        fs_ViewBy = UCase(Session("gs_UserID"))

        ' The grid sort key is stored under "EL" plus the upper-cased user ID and is kept as a
        ' ready "ORDER BY field " fragment.
        Session("EL_OrderByEL") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EL_GRID_SORTFLD", "ELDate", True, "EL" & fs_ViewBy) & " "

        Session("EL_EmployeeListSortField") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EL_EMP_SORTFLD", "EmployeeID", True, fs_ViewBy)
        Session("EL_ProjectListSortField") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EL_PROJ_SORTFLD", "ProjectID", True, fs_ViewBy)
        Session("EL_ExpenseListSortField") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_SORTFLD", "ExpID", True, fs_ViewBy)
        Session("ShowVendors") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_VENDORS", "True", True, fs_ViewBy)
        Session("RBAddNewModeEE") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETURN_NEW_MODE_EE", "False", True, fs_ViewBy)

        fs_Settings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SEL_DisplaySettings", "0", True, fs_ViewBy)
        ' Display settings are split on the exact separator " .| ", and fields are read by
        ' position.
        fa_Settings = Split(fs_Settings, " .| ")

        ' The False value stored first becomes the default passed to the project-control lookup.
        Session("UseProjectCtrl") = False
        Session("UseProjectCtrl") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "USE_PROJECT_CONTROL", Session("UseProjectCtrl"))

        System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        ' Only a stored "0" turns billable-hours-only evaluation off. Any other value turns it on.
        If gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False) = "0" Then
            System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        Else
            System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = True
        End If

        ' The backward and forward entry limits default to 365.
        Session("DATE_ENT_OLDER_EXP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER_EXP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")

        ' The default week start is DayNames(0), which is the current culture's name for Sunday.
        ' fp_Save uses the resulting number to find the week start.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

        ' At least four fields are needed. With four or five fields, reading index 5 throws and
        ' that line is skipped under Resume Next.
        If UBound(fa_Settings) > 2 Then
            cmbViewBy.SelectedIndex = CType(fa_Settings(0), Integer)
            chkFilters.Checked = CType(fa_Settings(5), Boolean)
            If UBound(fa_Settings) > 5 Then
                chkShowMemo.Checked = CType(fa_Settings(6), Boolean)
            End If
            If UBound(fa_Settings) > 6 Then
                chkMatchByName.Checked = CType(fa_Settings(7), Boolean)
            End If
            If UBound(fa_Settings) > 7 Then
                ' "0" selects units mode with txtShowAmount 0, and any other value selects amount
                ' mode with -1. fp_Save uses these options to decide which cleared column deletes
                ' a record.
                If fa_Settings(8) = "0" Then
                    optUnits.Checked = True
                    optAmount.Checked = False
                    txtShowAmount.Value = 0
                Else
                    optAmount.Checked = True
                    optUnits.Checked = False
                    txtShowAmount.Value = -1
                End If
            End If
        End If

    End Sub
End Class
