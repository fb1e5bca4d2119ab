Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

#Region " Vars "


    ''' <summary>
    ''' Saves the visible week's grid back to the time-entry store. It compares each grid row's
    ''' controls with the matching row of dtNew, and each of the seven day cells becomes a delete,
    ''' an insert, an update or nothing. The grid is then reloaded through fp_Refresh.
    ''' </summary>
    Private Sub fp_Save()
        ' Falls back to "Employee" when no custom label is in the session, so the alert below
        ' always has a noun to show.
        Dim l_s_EmployeeCusLabels_internallc As String = "Employee"
        If Not Session("gs_Employee_CusLabels_0") Is Nothing Then
            l_s_EmployeeCusLabels_internallc = Session("gs_Employee_CusLabels_0")
        End If

        'Users limited to their own time entries always save under their own ID
        If Session("giTERUDNUrTEs") = False AndAlso Session("gi_TEAllow_RUD_EmpMNGR") = False Then
            txtEmpProj.Text = Session("gs_UserID")
        End If

        ' With no employee or vendor ID there is nothing to save against, so the user is alerted
        ' and the method returns before touching any row.
        If txtEmpProj.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>alert('Please select " & l_s_EmployeeCusLabels_internallc & " or Vendor ID from the list.');</script>")
            Exit Sub
        End If

        Dim l_s_CurrentWeek As String
        Dim l_s_StartDate As Date
        Dim l_dt_AdjustedDate As Date
        Dim l_si_ChangedSTDate As Int16

        ' The day, month and year dropdowns are joined into one date string. It is then assigned
        ' to a Date, so VB converts it implicitly.
        l_s_CurrentWeek = mdlGProc.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        l_s_StartDate = l_s_CurrentWeek
        ' Weekday with FirstDayOfWeek.Sunday numbers days 1 to 7 from Sunday, and the session
        ' value is compared on that same scale. For example, Wednesday (4) with a Monday start (2)
        ' gives an offset of -(4-2) = -2, which moves the date back to Monday.
        If Weekday(l_s_StartDate, FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
            l_si_ChangedSTDate = (-1 * (Weekday(l_s_StartDate, FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek"))))
            l_dt_AdjustedDate = DateAdd(DateInterval.Day, l_si_ChangedSTDate, l_s_StartDate)
            ' A positive offset means the chosen day falls before the configured first weekday, so
            ' the week began seven days earlier. For example, Sunday (1) with a Monday start gives
            ' +1, next Monday, and subtracting 7 lands on the previous Monday.
            If l_si_ChangedSTDate > 0 Then
                l_dt_AdjustedDate = DateAdd(DateInterval.Day, -7, l_dt_AdjustedDate)
            End If
            l_s_StartDate = l_dt_AdjustedDate
        End If

        ' These page-level GUID lists are emptied before any per-day call below runs, so they
        ' start empty for this save.
        fs_InsertedGUIDArray = ""
        fs_deletedGUIDArray = ""
        fs_notdeletedGUIDArray = ""

        fs_updatedGUIDArray = ""
        fs_notupdatedGUIDArray = ""

        Dim l_si_RowCounter As Integer
        Dim l_si_HourCounter As Integer
        Dim l_s_Project_new As String
        Dim l_s_Project_old As String
        Dim l_s_Activity_new As String
        Dim l_s_Activity_old As String
        Dim l_s_Description_new As String
        Dim l_s_Description_old As String


        Dim l_s_HourEntered_new As String
        Dim l_s_HourEntered_old As String
        Dim l_s_TEID As String
        Dim l_dt_TEDate As Date
        Dim l_s_ErrorMessage As String

        Dim l_s_TEMemo_old As String
        Dim l_s_TEMemo_new As String
        Dim l_b_TEMemoChanged As Boolean

        ' Grid rows are read by the same index as dtNew rows, so the grid must hold at least as
        ' many rows, in the same order, as the table it was bound from.
        For l_si_RowCounter = 0 To dtNew.Rows.Count - 1
            l_s_Project_new = CType(gridTESimple.Rows(l_si_RowCounter).FindControl("txtProjectID"), TextBox).Text
            l_s_Activity_new = CType(gridTESimple.Rows(l_si_RowCounter).FindControl("txtActivityID"), TextBox).Text
            l_s_Description_new = CType(gridTESimple.Rows(l_si_RowCounter).FindControl("txtTEDescription"), TextBox).Text

            'Get description from database if pOTReason was not set while loading the data grid or was overwritten bu the user.
            'This is necessary only to properly identify an overtime situation, which is based on the description field
            If l_s_Project_new <> "" And l_s_Activity_new <> "" And l_s_Description_new = "" Then
                ' A blank description is filled from the Activity table. Single quotes in the
                ' activity ID are doubled before being placed in the query text.
                l_s_Description_new = mdlGProc.gf_ExecuteQueryScalar("SELECT ActivityDescription FROM Activity WHERE ActivityID = '" & l_s_Activity_new.Replace("'", "''") & "';", Session("cnGlobal"))
            End If

            ' The stored values end in & "", so a DBNull column becomes an empty string and
            ' compares cleanly with the textbox values.
            l_s_Project_old = dtNew.Rows(l_si_RowCounter).Item("ProjectID") & ""
            l_s_Activity_old = dtNew.Rows(l_si_RowCounter).Item("ActivityID") & ""
            l_s_Description_old = dtNew.Rows(l_si_RowCounter).Item("TEDescription") & ""

            'Start saving hours.
            For l_si_HourCounter = 0 To 6
                ' The per-day values are cleared on every pass so nothing from the previous day
                ' leaks into this one.
                l_s_HourEntered_new = ""
                l_s_HourEntered_old = ""
                l_s_TEID = ""
                l_s_ErrorMessage = ""

                l_s_TEMemo_old = ""
                l_s_TEMemo_new = ""
                l_b_TEMemoChanged = False

                ' Day cells are named H0 to H6, with matching TEID and TEMemo columns. Index n is
                ' the start date plus n days, so H0 is the first day of the week.
                l_s_HourEntered_new = CType(gridTESimple.Rows(l_si_RowCounter).FindControl("H" & l_si_HourCounter), TextBox).Text
                l_s_HourEntered_old = dtNew.Rows(l_si_RowCounter).Item("H" & l_si_HourCounter) & ""
                l_s_TEID = dtNew.Rows(l_si_RowCounter).Item("TEID" & l_si_HourCounter) & ""
                l_dt_TEDate = l_s_StartDate.AddDays(l_si_HourCounter)

                ' A day outside the allowed entry window is skipped entirely, and only a
                ' status-bar message is emitted. The other days of the row are still processed.
                If Not ff_AdjustDateBeyondSystemSettings(l_dt_TEDate) Then
                    l_s_ErrorMessage = "Some of your time entry(s) cannot be saved because \n"
                    l_s_ErrorMessage = l_s_ErrorMessage & "your securtiy settings restrict you from saving an time entry(s) \n"
                    l_s_ErrorMessage = l_s_ErrorMessage & "whose entry date falls before and after the specified date range as set in Global Settings."
                    ' RegisterClientScriptBlock keeps only the first block per type and key. Every
                    ' message here shares the key "Alert Message", so only the first one raised in
                    ' a request reaches the page.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> window.status='" & l_s_ErrorMessage & "' </script>")
                Else
                    l_s_TEMemo_old = dtNew.Rows(l_si_RowCounter).Item("TEMemo" & l_si_HourCounter) & ""
                    l_s_TEMemo_new = CType(gridTESimple.Rows(l_si_RowCounter).FindControl("TEMemo" & l_si_HourCounter), TextBox).Text
                    ' The memo-changed flag only turns true when the user holds the memo right. It
                    ' is passed on to updateTimeEntry, while saveTimeEntry receives the memo text
                    ' alone.
                    If l_s_TEMemo_new <> l_s_TEMemo_old Then
                        If Session("giTEAllowMemo") Then
                            l_b_TEMemoChanged = True
                        Else
                            l_b_TEMemoChanged = False
                        End If
                    End If

                    ' A row needs project, activity and description before any of its days is
                    ' written. The description may have come from the Activity lookup above.
                    If l_s_Project_new <> "" And l_s_Activity_new <> "" And l_s_Description_new <> "" Then
                        ' Nothing is written unless at least one of hours, project, activity,
                        ' description or memo differs from what was loaded for this day.
                        If l_s_HourEntered_new <> l_s_HourEntered_old Or l_s_Project_new <> l_s_Project_old Or l_s_Activity_new <> l_s_Activity_old Or l_s_Description_new <> l_s_Description_old Or l_s_TEMemo_new <> l_s_TEMemo_old Then
                            ' Clearing the hours of a day that already has an entry ID removes
                            ' that entry. A blank cell with no ID falls through and does nothing.
                            If (l_s_HourEntered_new = "" And l_s_TEID <> "") Then
                                'Delete time entry
                                fp_Delete(l_s_TEID)
                            Else
                                ' Hours with no entry ID mean a new entry. It is only inserted
                                ' when the add-new right is set, otherwise a status message is
                                ' shown.
                                If l_s_HourEntered_new <> "" And l_s_TEID = "" Then
                                    If Session("giTEAllowAddNew") = True Then
                                        ' On failure, saveTimeEntry may fill the error message
                                        ' passed to it. An empty message leaves the page silent.
                                        If saveTimeEntry(l_dt_TEDate, l_s_HourEntered_new, l_s_Activity_new, txtEmpProj.Text, _
                                            l_s_Project_new, l_s_Description_new, l_s_ErrorMessage, l_s_TEMemo_new) = True Then
                                        Else
                                            'Error while saving time entry.
                                            If l_s_ErrorMessage <> "" Then
                                                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='" & l_s_ErrorMessage & "' </script>")
                                            End If
                                        End If
                                    Else
                                        Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='Your security settings do not allow to add new time entries.' </script>")
                                    End If
                                End If

                                ' Hours with an existing ID are sent as an update. This path is
                                ' gated by the update right, separately from the add-new right.
                                If l_s_HourEntered_new <> "" And l_s_TEID <> "" Then
                                    If Session("giTEAllowUpdate") = True Then
                                        If updateTimeEntry(l_dt_TEDate, l_s_HourEntered_new, l_s_Activity_new, txtEmpProj.Text, _
                                                            l_s_Project_new, l_s_Description_new, l_s_TEID, l_s_ErrorMessage, l_b_TEMemoChanged, l_s_TEMemo_new) = True Then
                                        Else
                                            'Error while saving time entry.
                                            If l_s_ErrorMessage <> "" Then
                                                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='" & l_s_ErrorMessage & "' </script>")
                                            End If
                                        End If
                                    Else
                                        Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='Your security settings do not allow to update existing time entries.' </script>")
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next

        'Refresh Data Grid
        fp_Refresh()
    End Sub

#End Region

#Region " Functions to Save Time Entry "

    ''' <summary>
    ''' Returns False when the entry date lies further in the past or the future than the session
    ''' day limit allows. The limit is only enforced when the user lacks the right to go beyond
    ''' system settings. The message built here stays local; callers only see the Boolean.
    ''' </summary>
    Private Function ff_AdjustDateBeyondSystemSettings(ByVal pELEntrydate As String) As Boolean
        Dim l_s_ErrorMessage As String = ""
        Dim l_by_part As Integer = 4 'DateInterval.Day
        Dim l_dt_ELEntryDate As Date
        Dim l_dt_now As Date
        Dim l_si_datediff As Integer
        Dim l_s_tempErr As String = ""
        Dim l_si_DaysOld As Integer
        Dim l_si_DaysAdvance As Integer

        ' The caller passes a Date, which is converted to a string for this parameter and back to
        ' a Date here.
        l_dt_ELEntryDate = pELEntrydate
        l_dt_now = Now()
        ' The ToShortDateString round trip drops today's time of day. The difference in days is
        ' positive for past entries and negative for future ones.
        l_si_datediff = DateDiff(CType(l_by_part, DateInterval), l_dt_ELEntryDate, CDate(l_dt_now.ToShortDateString))

        ' Both limits are read from DATE_ENT_GREATER, so the past and future windows have the same
        ' width.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            l_si_DaysOld = Session("DATE_ENT_GREATER")
            l_si_DaysAdvance = Session("DATE_ENT_GREATER")
            ' For example, with a limit of 2, an entry 3 days old gives a difference of 3 and
            ' returns False. An entry 2 days ahead gives -2, which passes.
            Select Case l_si_datediff
                Case 0
                Case Is > 0
                    If l_si_datediff <= l_si_DaysOld Then
                    Else
                        l_s_tempErr = "Your securtiy settings restrict you from recording a expense entry \n"
                        l_s_tempErr = l_s_tempErr & "that is more than " & l_si_DaysOld & " days old."
                        l_s_ErrorMessage = l_s_tempErr
                        Return False
                    End If
                Case Is < 0
                    If -l_si_datediff <= l_si_DaysAdvance Then
                    Else
                        l_s_tempErr = "Your securtiy settings restrict you from recording a expense entry \n"
                        l_s_tempErr = l_s_tempErr & "that is more than " & l_si_DaysAdvance & " days in advance."
                        l_s_ErrorMessage = l_s_tempErr
                        Return False
                    End If
            End Select
        End If
        ' Today's date, a date inside the window, or a user holding the adjust-beyond right all
        ' reach this line.
        Return True
    End Function

#End Region

#Region " Control Processing Code Here "

    ''' <summary>
    ''' The Save button runs the whole grid save, which ends by refreshing the grid.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save()
    End Sub

    ''' <summary>
    ''' Moves to the next week, first saving only when the posted event argument is "Save".
    ''' </summary>
    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click

        'Save time entry before retrieving next week's time entry list
        If Request.Browser.Browser.ToString.ToUpper = "IE" Then
            ' On IE a "Save" postback alternates: the first one only refreshes and sets the
            ' session flag. The next "Save" clears the flag and performs the save, so each IE save
            ' happens on the second of a pair.
            If Request.Item(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True Then
                Session("STC_IEDoublePostBackProblem") = False
                fp_Save()
            ElseIf Request.Item(postEventArgumentID) = "Save" Then
                ' This branch refreshes without saving and arms the flag for the next "Save"
                ' postback.
                fp_Refresh()
                Session("STC_IEDoublePostBackProblem") = True
            End If
        Else
            ' Other browsers save on every "Save" postback.
            If Request.Item(postEventArgumentID) = "Save" Then
                fp_Save()
            End If
        End If

        ' The week always advances, whether or not a save ran.
        fp_NextWeek()
    End Sub

    ''' <summary>
    ''' Moves the date dropdowns forward by seven days and reloads the grid for that week.
    ''' </summary>
    Private Sub fp_NextWeek()
        Dim l_dt_NewWeek As Date
        Dim l_s_CurrentWeek As String
        Dim l_dt_DateValue As Date

        l_s_CurrentWeek = mdlGProc.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        l_dt_DateValue = DateValue(l_s_CurrentWeek)
        ' DateAdd handles month and year rollover. For example, 28 February plus 7 days is 7 March
        ' in a non-leap year.
        l_dt_NewWeek = DateAdd(DateInterval.Day, 7, l_dt_DateValue)
        ' Each dropdown must contain the new value, or assigning SelectedValue will fail.
        ddDay.SelectedValue = Day(l_dt_NewWeek)
        ddMonth.SelectedValue = Month(l_dt_NewWeek)
        ddYear.SelectedValue = Year(l_dt_NewWeek)

        fp_Refresh()
    End Sub

#End Region

    ''' <summary>
    ''' Fills the session permission flags for this user. Everything is allowed first, then narrowed
    ''' by the stored time-expense rights when security is on. Finally the day-view rights decide
    ''' project-control access. fp_Save and ff_AdjustDateBeyondSystemSettings read several of these
    ''' flags.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        Dim lb_Rights(23) As Byte
        Dim l_str_Rights As String
        Dim l_si_count As Int16
        Dim l_si_c As Int16


        'Set the default
        'General
        Session("giAllowToUseTC") = True
        ' Every flag starts true, so an absent or unreadable right ends up granted.
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True
        Session("giTE_SkipEmployeeControl") = True

        'Supervisor keeps all rights
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            ' A user ID equal to SUPERVISOR in any letter case returns here and keeps every
            ' default right.
            Exit Sub
        End If


        'Get the Security Rights for E/PR Module
        For l_si_count = LBound(lb_Rights) To UBound(lb_Rights)
            ' The array holds 24 entries, indexes 0 to 23. The string "1" is converted to byte 1,
            ' so any position the stored string does not cover stays granted.
            lb_Rights(l_si_count) = "1"
        Next

        'Read Security Settings from Database
        l_str_Rights = mdlGProc.gf_GetSecuritySettings(mdlGeneral.enumSecurityModuleID.SysModuleID_TimeExpense, UID, Session("cnGlobal"), True)
        'Need to make this 1 because the Security Settings are not correctly deliminated 
        'Until the code in SecuritySettings (ws_setup_employee) is modified
        l_str_Rights = l_str_Rights.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        'Test to see if there was a | in front of the numbering
        If Left(l_str_Rights, 1) = "|" Then
            ' Removes the first and last characters, assuming the string is wrapped in pipes. For
            ' example, "|1|0|1|" (7 characters) becomes "1|0|1". The three Replace passes above
            ' are needed because one pass over "|||" only yields "|1||"; the second pass gives
            ' "|1|1|".
            l_str_Rights = Mid(l_str_Rights, 2, l_str_Rights.Length - 2)
        End If

        ' Stepping by 2 reads every other character, which are the digits between the pipes. In
        ' "1|0|1" those are positions 0, 2 and 4, giving rights 1, 0, 1.
        For l_si_count = 0 To Len(Trim(l_str_Rights)) - 1 Step 2
            Try
                ' Each right is preset to 1, then overwritten with the digit. A character that
                ' cannot convert to a byte leaves the 1 in place. An index past 23 is swallowed by
                ' the Catch blocks, so extra digits are ignored.
                lb_Rights(l_si_c) = "1"
            Catch
            End Try
            Try
                lb_Rights(l_si_c) = l_str_Rights.Substring(l_si_count, 1)
            Catch
            End Try
            l_si_c += 1
        Next

        ' The parsed rights are only applied while security is on; otherwise every default stays
        ' true.
        If Session("gb_SecurityOn") = True Then
            If lb_Rights(0) = 0 Then 'no use to security form edit time form
                Session("giAllowToUseTC") = False
            End If

            If lb_Rights(1) = 0 Then
                Session("giTEAllowUpdate") = False
            End If

            If lb_Rights(2) = 0 Then
                Session("giTEAllowDelete") = False
            End If

            If lb_Rights(3) = 0 Then
                Session("giTEAllowAddNew") = False
            End If

            ' Index 4 at 0 restricts the user to their own entries. The employee box is locked to
            ' their ID and the employee pickers are hidden, which is what makes fp_Save force the
            ' user's own ID.
            If lb_Rights(4) = 0 Then  'RUD and RUD EMP MNGR
                Session("giTERUDNUrTEs") = False
                txtEmpProj.Text = Session("gs_UserID")
                txtEmpProj.Enabled = False
                txtEmpProj.BackColor = System.Drawing.Color.AliceBlue

                lstcmbEmp1.Visible = False
                LnkEmpProjFilters.Visible = False
                cmbViewBy.Enabled = False
            End If
            ' Indexes 5, 8 and 11 are not read here.
            If lb_Rights(6) = 0 Then            'Approve Other's TEs
                Session("giAllowToApproveTEs") = False
            End If
            If lb_Rights(7) = 0 Then
                Session("giAllowBN_NB") = False
            End If
            If lb_Rights(9) = 0 Then
                Session("giTEAccesTopEval") = False
            End If
            If lb_Rights(10) = 0 Then
                Session("giTEAllowPrint") = False
            End If
            If lb_Rights(12) = 0 Then
                Session("giTEAdjustDateBeyondSystemSettings") = False
            End If
            If lb_Rights(13) = 0 Then
                Session("gi_TEAllowBilledEdit") = False
            End If
            If lb_Rights(14) = 0 Then
                Session("giTEAllowMemo") = False
            End If
            If lb_Rights(15) = 0 Then
                Session("gi_TEShowBill_CostRates") = False
            End If
            If lb_Rights(16) = 0 Then
                Session("gi_TEAllowPostedEdit") = False
            End If
            If lb_Rights(17) = 0 Then
                Session("gi_TEAllowDescriptionEdit") = False
            End If

            If lb_Rights(18) = 0 Then   '18   RUD for Emp. of Managers
                Session("gi_TEAllow_RUD_EmpMNGR") = False
            End If
            ' Index 18 is checked after index 4, so a manager right turns the view selector and
            ' employee list back on even when index 4 disabled them.
            If lb_Rights(18) = 1 Then
                Session("gi_TEAllow_RUD_EmpMNGR") = True
                cmbViewBy.Enabled = True
                lstcmbEmp1.Visible = True
            End If

            If lb_Rights(19) = 0 Then  'time entry can accept OT
                Session("gi_TEAllow_OT") = False
            End If
            If lb_Rights(20) = 0 Then
                Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
            End If
            If lb_Rights(21) = 0 Then
                Session("gi_TEAllowApproveOwnTime") = False
            End If

            ' Below five paid users the employee-control skip is always on. Otherwise it follows
            ' index 22, where any nonzero digit counts as true.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giTE_SkipEmployeeControl") = True
            Else
                Session("giTE_SkipEmployeeControl") = CBool(lb_Rights(22))
            End If

        End If

        ' Only the security block above can clear this flag. When it is false, a plain message is
        ' written and Response.End stops the request, so nothing after this runs.
        If Session("giAllowToUseTC") = False Then
            Response.Write("<center><font face=Arial><b>You don't have Web Suite Permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If

        ' The day-view rights use a five-entry array, indexes 0 to 4, parsed the same way as the
        ' main rights.
        Dim pb_DayViewSecurity(4) As Byte

        For l_si_count = LBound(pb_DayViewSecurity) To UBound(pb_DayViewSecurity)
            pb_DayViewSecurity(l_si_count) = "1"
        Next

        'Is Security Set for Day View
        l_str_Rights = mdlGProc.gf_GetSecuritySettings(mdlGeneral.enumSecurityModuleID.SysModuleID_TimeExpenseDayView, UID, Session("cnGlobal"), True)
        'Need to make this 1 because the Security Settings are not correctly deliminated 
        'Until the code in SecuritySettings (ws_setup_employee) is modified
        l_str_Rights = l_str_Rights.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        'Test to see if there was a | in front of the numbering
        If Left(l_str_Rights, 1) = "|" Then
            l_str_Rights = Mid(l_str_Rights, 2, l_str_Rights.Length - 2)
        End If

        ' The index was advanced by the first parsing loop, so it must be reset before reusing it.
        l_si_c = 0

        For l_si_count = 0 To Len(Trim(l_str_Rights)) - 1 Step 2
            Try
                pb_DayViewSecurity(l_si_c) = "1"
            Catch
            End Try
            Try
                pb_DayViewSecurity(l_si_c) = l_str_Rights.Substring(l_si_count, 1)
            Catch
            End Try
            l_si_c += 1
        Next

        ' A zero in either of the first two day-view positions clears project control. Nothing
        ' here ever sets it back to true.
        If pb_DayViewSecurity(0) = 0 Then 'no rights to access project control at all
            Session("gi_AllowProjectControl") = False
        End If

        If pb_DayViewSecurity(1) = 0 Then 'no rights to access project control at all
            Session("gi_AllowProjectControl") = False
        End If
    End Sub

End Class
