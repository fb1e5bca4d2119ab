' Marks time entries as overtime or compensatory, and submits the entries selected in the grid for
' approval. fp_CompOTCheck compares an employee's existing hours for the day and for the week with
' their standard limits, and sets the page-level IsOvertime and fi_isComp flags. fp_SubmitAll
' gathers the TEIDs shown in gridTE and stores them in Session. It then either redirects to
' SubmitForm.aspx or works out the approver itself and updates ApprovalStatus and ApprovedBy
' through an OleDbDataAdapter. Both submit controls call fp_SubmitAll, and every query runs on the
' connection kept in Session("cnGlobal").
Imports System.Data.OleDb

Partial Public Class TimeEntryPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each flag is set only when the hours already recorded, before pHours is added, are over the
    ''' limit. GEN:COMP entries never set a flag. The method only assigns flags to True-like values,
    ''' so callers must reset IsOvertime and fi_isComp beforehand.
    ''' </summary>
    Private Sub fp_CompOTCheck(ByVal ls_TEDate As Date, ByVal pEmployeeID As String, ByVal pHours As Decimal, ByVal pActivityID As String)
        ' One command object on the session connection is reused for every scalar query below and
        ' disposed at the end.
        Dim lo_Cmd As New OleDbCommand
        ' AutoOTCheck is held as a string and later tested with If, so VB converts it to Boolean.
        ' "False" and "True" from the database become the matching Boolean.
        Dim lb_AutoOTCheck As String = "False"
        Dim ls_SQL As String
        Dim ls_AutoSumHours As String
        Dim li_HoursMax As Single
        Dim ls_Daily As String
        Dim li_DailyMax As Single
        Dim ls_DateStart As Date
        Dim ls_DateEnd As Date
        Dim ll_HoursCalc As Single
        Dim ll_HoursPrevious As Single
        ' Single quotes are doubled so the ID can sit inside the quoted SQL literals below.
        Dim ls_EmpIDSql As String = Replace(pEmployeeID, "'", "''")

        lo_Cmd.Connection = Session("cnGlobal")
        ls_SQL = "SELECT AutoOTCheck FROM Employee WHERE EmployeeID = '" & ls_EmpIDSql & "';"
        lo_Cmd.CommandText = ls_SQL
        ' A DBNull AutoOTCheck leaves lb_AutoOTCheck as "False".
        If Not IsDBNull(lo_Cmd.ExecuteScalar) Then
            lb_AutoOTCheck = lo_Cmd.ExecuteScalar
        End If

        ls_SQL = "SELECT StandardHours FROM Employee WHERE EmployeeID = '" & ls_EmpIDSql & "';"
        ' StandardHours is the weekly limit. An empty result becomes "0", which later skips both
        ' weekly checks.
        ls_AutoSumHours = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
        If ls_AutoSumHours = "" Then ls_AutoSumHours = "0"

        ' CSng keeps fractions, so 37.5 standard hours stays 37.5
        ' and fractions of an hour remain in the limit.
        li_HoursMax = CSng(ls_AutoSumHours)

        '* START DAILY HOURS CHECK *
        If lb_AutoOTCheck Then
            '*START OF AUTOMATIC DAILY OVERTIME CHECK*
            ls_SQL = "SELECT StandardDayHours FROM Employee WHERE EmployeeID = '" & ls_EmpIDSql & "';"
            ' StandardDayHours is the daily limit and is read only when automatic overtime
            ' checking is on.
            ls_Daily = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
            If ls_Daily = "" Then ls_Daily = "0"

            li_DailyMax = CInt(ls_Daily)

            ' A zero or missing daily limit turns off the daily check.
            If li_DailyMax > 0 Then

                ls_DateStart = ls_TEDate

                '*SQL IS EITHER SQLServer OR ACCESS*
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' SQL Server needs the date quoted as a string, while Access needs it wrapped
                    ' in # delimiters, so the two providers build different WHERE clauses.
                    ls_SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & ls_EmpIDSql & "' AND TimeEntry.TEDate = '" & ls_DateStart & "';"
                Else
                    ls_SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & ls_EmpIDSql & "' AND TimeEntry.TEDate = #" & ls_DateStart & "#;"
                End If
                lo_Cmd.CommandText = ls_SQL
                ' SUM returns DBNull when the employee has no entries on that date. In that case
                ' ll_HoursCalc keeps its value and is not set from the query.
                If Not IsDBNull(lo_Cmd.ExecuteScalar) Then
                    ll_HoursCalc = lo_Cmd.ExecuteScalar
                End If
                ll_HoursPrevious = ll_HoursCalc
                ll_HoursCalc += pHours

                ' Example with a daily limit of 8: existing 9 plus new 1 is 10, and 9 > 8, so
                ' IsOvertime is set. Existing 7 plus new 2 is 9, and 7 is not > 8, so nothing
                ' changes.
                If ll_HoursCalc > li_DailyMax And pActivityID <> "GEN:COMP" Then
                    If (ll_HoursCalc - pHours) > li_DailyMax Then
                        IsOvertime = -1
                    End If
                End If
            End If
            '*END OF AUTOMATIC DAILY OVERTIME CHECK*
        End If
        '* END DAILY HOURS CHECK *

        '* START WEEKLY HOURS CHECK *
        If li_HoursMax > 0 Then

            '*START OF WEEKLY HOURS CHECK*
            '*GETTING START DATE OF WEEK FROM FIRSTDAYOFWEEK VARIABLE IN SYSTEM*

            ls_DateStart = ls_TEDate

            ' Weekday with Sunday as day 1 numbers the days 1 to 7, so Session("FirstDayOfWeek")
            ' must use the same numbering for this comparison to find the week start.
            If Weekday(ls_DateStart, FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
                Dim li_WeekStartDiff As Short = Weekday(ls_DateStart, FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek"))
                ' Negating the difference moves the date back to the week start when the start day
                ' comes earlier in the Sunday-based week. Example: Wednesday (4) with Monday (2)
                ' as the start gives a difference of -2, which lands on the Monday before.
                li_WeekStartDiff = (li_WeekStartDiff) * (-1)
                ls_DateStart = DateAdd(DateInterval.Day, li_WeekStartDiff, ls_DateStart)
                ' When the start day comes later in the Sunday-based week, the forward shift lands
                ' in the next week, so 7 days are taken off. Example: Wednesday (4) with Friday
                ' (6) gives +2, then -7, which lands on the Friday before.
                If li_WeekStartDiff > 0 Then ls_DateStart = DateAdd(DateInterval.Day, -7, ls_DateStart)
            End If

            ' The week runs 7 days, and BETWEEN includes both ends, so entries on the start date
            ' and on start plus 6 are both counted.
            ls_DateEnd = DateAdd("d", 6, ls_DateStart)

            '*SQL IS EITHER SQLServer OR ACCESS*
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' FormatDateTime returns a string, which is assigned back to a Date variable, so
                ' the date is parsed again before it goes into the SQL text.
                ls_DateStart = FormatDateTime(ls_DateStart, DateFormat.GeneralDate)
                ls_DateEnd = FormatDateTime(ls_DateEnd, DateFormat.GeneralDate)
                ls_SQL = "SELECT SUM(TimeEntry.aHours) " & _
                  "FROM TimeEntry WHERE EmployeeID = '" & ls_EmpIDSql & "' AND " & _
                    "TimeEntry.TEDate BETWEEN '" & ls_DateStart & "' AND '" & ls_DateEnd & "';"
            Else
                ls_DateStart = FormatDateTime(ls_DateStart, DateFormat.ShortDate)
                ls_DateEnd = FormatDateTime(ls_DateEnd, DateFormat.ShortDate)
                ls_SQL = "SELECT SUM(TimeEntry.aHours) " & _
                  "FROM TimeEntry WHERE EmployeeID = '" & ls_EmpIDSql & "' AND " & _
                    "TimeEntry.TEDate BETWEEN #" & ls_DateStart.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "# AND #" & ls_DateEnd.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#;"
            End If
            lo_Cmd.CommandText = ls_SQL
            If Not IsDBNull(lo_Cmd.ExecuteScalar) Then
                ll_HoursCalc = lo_Cmd.ExecuteScalar
            End If
            ll_HoursPrevious = ll_HoursCalc
            ll_HoursCalc += pHours

            ' Example with a weekly limit of 40: existing 41 plus new 2 flags overtime. Existing
            ' 39 plus new 2 reaches 41, but the existing 39 is not over 40, so it does not flag.
            If ll_HoursCalc > li_HoursMax And pActivityID <> "GEN:COMP" Then
                If (ll_HoursCalc - pHours) > li_HoursMax Then
                    ' When automatic daily checking is on, weekly overtime sets IsOvertime to
                    ' True. When it is off, IsOvertime is set to 0 (False) instead.
                    If lb_AutoOTCheck Then
                        IsOvertime = True
                    Else
                        'no daily OT check
                        IsOvertime = 0
                    End If
                End If
            End If
            '*END OF WEEKLY HOURS CHECK*
        End If
        '* END WEEKLY HOURS CHECK *

        '*CHECK FOR ENTRY IF TIME ENTRY IS COMPENSATORY TIME FOR THE WEEK HAVING ENDING DATE OF ls_TEDate*
        ls_DateStart = ls_TEDate
        ' The compensatory check repeats the week-start calculation and the weekly sum, but uses
        ' >= so reaching the limit exactly already counts.
        If li_HoursMax > 0 Then
            If Weekday(ls_DateStart, FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
                Dim li_WeekStartDiff As Short = Weekday(ls_DateStart, FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek"))
                li_WeekStartDiff = (li_WeekStartDiff) * (-1)
                ls_DateStart = DateAdd(DateInterval.Day, li_WeekStartDiff, ls_DateStart)
                If li_WeekStartDiff > 0 Then ls_DateStart = DateAdd(DateInterval.Day, -7, ls_DateStart)
            End If
            ls_DateEnd = DateAdd("d", 6, ls_DateStart)

            '*SQL IS EITHER SQLServer OR ACCESS*
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_DateStart = FormatDateTime(ls_DateStart, DateFormat.GeneralDate)
                ls_DateEnd = FormatDateTime(ls_DateEnd, DateFormat.GeneralDate)
                ls_SQL = "SELECT SUM(TimeEntry.aHours) " & _
                  "FROM TimeEntry WHERE EmployeeID = '" & ls_EmpIDSql & "' AND " & _
                    "TimeEntry.TEDate BETWEEN '" & ls_DateStart & "' AND '" & ls_DateEnd & "';"
            Else
                ls_DateStart = FormatDateTime(ls_DateStart, DateFormat.ShortDate)
                ls_DateEnd = FormatDateTime(ls_DateEnd, DateFormat.ShortDate)
                ls_SQL = "SELECT SUM(TimeEntry.aHours) " & _
                  "FROM TimeEntry WHERE EmployeeID = '" & ls_EmpIDSql & "' AND " & _
                    "TimeEntry.TEDate BETWEEN #" & ls_DateStart & "# AND #" & ls_DateEnd & "#;"
            End If
            lo_Cmd.CommandText = ls_SQL
            ' A null sum here means there are no entries in the week, and the running total is set
            ' to 0.
            If Not IsDBNull(lo_Cmd.ExecuteScalar) Then
                ll_HoursCalc = lo_Cmd.ExecuteScalar
            Else
                ll_HoursCalc = 0
            End If
            ll_HoursPrevious = ll_HoursCalc
            ll_HoursCalc += pHours

            ' Example with a limit of 40: existing 40 plus new 1 sets fi_isComp, because 40 >= 40.
            ' The earlier overtime check would not flag this case, because it needs the existing
            ' total to be strictly over the limit.
            If ll_HoursCalc >= li_HoursMax And pActivityID <> "GEN:COMP" Then
                If (ll_HoursCalc - pHours) >= li_HoursMax Then fi_isComp = True
            End If
        End If

        ' Only the command is disposed. The connection stays open because it belongs to the
        ' session.
        lo_Cmd.Dispose()

    End Sub
    ''' <summary>
    ''' Submission depends on Session("TCWV_Where") already filtering TimeEntry to the rows the grid
    ''' shows. The TEID lookup below searches only those loaded rows.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Dim ls_Msg As String
        Dim ls_SQL As String
        Dim lo_CB As OleDbCommandBuilder
        Dim i As Short
        Dim lar_Row() As DataRow
        Dim ls_Approve As String
        Dim lar_TEID() As String
        Dim ls_EmpParID As String
        Dim li_TocopyCnt As Short
        Me.MaintainScrollPositionOnPostBack = False
        ' An empty grid goes straight to Exit_Sub, so the session values from the previous submit
        ' are left as they were.
        If gridTE.Items.Count = 0 Then GoTo Exit_Sub

        '*Clear Session Variables*
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing

        i = CShort(gridTE.Items.Count)
        ' Each grid row holds up to seven TEIDs, in cells 2, 6, 10, 14, 18, 22 and 26, one for
        ' each day. The array is sized to rows × 7 to hold the most that can be collected.
        ReDim lar_TEID(i * 7 - 1)

        Dim li_cnt2 As Short
        Dim li_cnt1 As Short
        For li_cnt1 = 0 To i - 1
            For li_cnt2 = 2 To 26 Step 4
                ls_Msg = gridTE.Items(li_cnt1).Cells(li_cnt2).Text
                ' An empty cell renders as "&nbsp;", which marks a day with no entry.
                If ls_Msg <> "&nbsp;" Then
                    lar_TEID(li_TocopyCnt) = ls_Msg
                    li_TocopyCnt += 1
                End If
            Next
        Next
        ' The array is trimmed to the number of IDs collected. With none, ReDim to -1 leaves an
        ' empty array, and the alert below is shown.
        ReDim Preserve lar_TEID(li_TocopyCnt - 1)

        If lar_TEID.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('None of the time records have been selected.'); </script>")

            Exit Sub
        End If

        ' The TEIDs and the filter checkbox state are stored in Session so SubmitForm.aspx can use
        ' them if the flow redirects there.
        Session.Add("SubmitTEIDs", lar_TEID)
        Session.Add("SubmitFilterOn", Me.chkFilters.Checked)

        ' Of these origin flags, only FROM_TCWV2 is set to True, which marks this page as where
        ' the submit came from.
        Session("FROM_TCSV1") = False
        Session("FROM_EL1") = False
        Session("FROM_TCWV1") = False

        Session("FROM_TCSV3") = False
        Session("FROM_EL3") = False
        Session("FROM_TCWV3") = False

        Session("FROM_TCSV2") = False
        Session("FROM_EL2") = False
        Session("FROM_TCWV2") = True

        fp_SaveDisplaySettings()

        'Quick fix so that ViewBy shows in 3PE: uses the same session variable, 
        'but gets its value from the drop down box on the form.
        If Me.cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
            Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Me.txtEmpProj.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
        End If
        Dim ls_verifyempiD As String = ""
        ' The employee whose SubmitTo setting is checked comes from txtEmpProj only when the
        ' view-by index is 0 or 2. For other views ls_verifyempiD stays empty.
        If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then ls_verifyempiD = Me.txtEmpProj.Text
        'IF GLOBAL OPTION IS TO BYPASS SUBMIT OPTIONS PAGE THEN
        '*Get Submit To Person ID and ID Type to Check*
        '*1 = CLIENT MGR
        '*2 = PROJECT MGR
        '*3 = EMPLOYEE MGR

        Dim ls_SubmitTo As String = "" 'default value in case of no SubmitTo records

        ' When the global setting hides the submit-options page, the employee's SubmitTo code
        ' picks the approver type: 1 maps to CM, 2 to PM and 3 to EM. An empty value, "0" or any
        ' other code leaves ls_SubmitTo empty.
        If Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False Then
            ls_SubmitTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(ls_verifyempiD, "'", "''") & "';", Session("cnGlobal"))
            If ls_SubmitTo <> "" And ls_SubmitTo <> "0" Then
                Select Case ls_SubmitTo
                    Case "1"
                        ls_SubmitTo = "CM"
                    Case "2"
                        ls_SubmitTo = "PM"
                    Case "3"
                        ls_SubmitTo = "EM"
                    Case Else
                        ls_SubmitTo = ""
                End Select
            End If
        End If

        If ls_SubmitTo = "" Then

            If Me.cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(ls_verifyempiD, "'", "''") & "';", Session("cnGlobal"))
            End If

            ' Response.Redirect ends the current response by default, so the approval updates
            ' below run only when ls_SubmitTo holds CM, PM or EM.
            Response.Redirect("SubmitForm.aspx")
        Else

            Select Case ls_SubmitTo
                Case "CM"
                    '*CLIENT MANAGER*
                    ls_SubmitTo = "CM"
                Case "PM"
                    '*PROJECT MANAGER*
                    ls_SubmitTo = "PM"
                Case "EM"
                    '*EMPLOYEE MANAGER*
                    ls_SubmitTo = "EM"
            End Select
        End If

        '*GETTING TIMEENTRY INFORMATION OF SELECTED TIME ENTRIES*
        Dim lar_SubTEIDs() As String = Session("SubmitTEIDs")
        ' Only the TimeEntry rows matched by Session("TCWV_Where") are loaded. The command builder
        ' creates the UPDATE statement from this single-table SELECT.
        Dim lo_DS As New DataSet
        ls_SQL = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated,TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus FROM TimeEntry "
        ls_SQL = ls_SQL + Session("TCWV_Where")
        Dim lo_Da As New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
        lo_CB = New OleDbCommandBuilder(lo_Da)

        ' Constraint checking is turned off so the fill cannot fail on key or uniqueness rules
        ' inferred for the loaded rows.
        lo_DS.EnforceConstraints = False
        lo_Da.Fill(lo_DS, "dataTE")

        ls_Msg = "Selected entries were successfully Submitted for Approval"
        ls_Approve = ""

        For Each ls_ID As String In lar_SubTEIDs
            '*FINDING CORRESPONDING RECORD IN DATASET*
            If Not ls_ID Is Nothing Then
                ' Quotes in the TEID are doubled so the ID fits the DataTable filter syntax. Only
                ' the first matching row is changed.
                lar_Row = lo_DS.Tables("dataTE").Select("TEID='" & ls_ID.ToString.Replace("'", "''") & "'")

                If lar_Row.Length > 0 Then
                    lar_Row(0).BeginEdit()

                    '*SUBMIT TO OPTIONS FOR CLIENT, PROJECT, AND EMPLOYEE MANAGER*
                    ls_EmpParID = ""
                    If ls_SubmitTo = "CM" Then
                        ' For a client manager, the approver is the client's EmployeeID, found
                        ' through the project's ClientID. If that is empty, for example because
                        ' the project has no client, the project's EmployeeID is used instead.
                        ls_EmpParID = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(lar_Row(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        If ls_EmpParID.Trim = "" Then
                            ls_EmpParID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(lar_Row(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If
                    If ls_SubmitTo = "PM" Then
                        ls_EmpParID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(lar_Row(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If
                    If ls_SubmitTo = "EM" Then
                        'Commented As MgrEMPID Cell on gridView defaults to EMPID of current Login anyway

                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ls_EmpParID = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';", Session("cnGlobal"))
                        End If
                        If ls_EmpParID.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                            ls_EmpParID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(lar_Row(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If
                    '*END NEW CODE TO HANDLE APPROVALS*

                    '*APPROVING AN UNAPPROVED AND FORGOTTEN ENTRY *
                    If IsDBNull(lar_Row(0)("ApprovalStatus")) Then
                        'TC1 lowest security code on setting approved by to V_ManagerEMPID on gridView
                        lar_Row(0)("ApprovalStatus") = 1
                        lar_Row(0)("ApprovedBy") = ls_EmpParID
                    ElseIf lar_Row(0)("ApprovalStatus") = 0 Then
                        '*I assume that this condition is when the record is in an incomplete state*

                        '*CHANGES STATUS FROM INCOMPLTE TO 1*
                        lar_Row(0)("ApprovalStatus") = 1
                        lar_Row(0)("ApprovedBy") = ls_EmpParID
                    ElseIf lar_Row(0)("ApprovalStatus") = 1 Then
                        '*CHANGES STATUS FROM APPROVED TO UNAPPROVED*
                        If ls_EmpParID <> lar_Row(0)("ApprovedBy") Then
                            lar_Row(0)("ApprovalStatus") = 3
                            lar_Row(0)("ApprovedBy") = ls_EmpParID
                        End If
                    ElseIf lar_Row(0)("ApprovalStatus") = 4 Then
                        '4 = SAVED SUBMIT OR DELAYED SUBMIT
                        lar_Row(0)("ApprovalStatus") = 1
                        lar_Row(0)("ApprovedBy") = ls_EmpParID
                    End If

                    '*TC1 BEGIN FIX---line above and INSERT FOR EACH
                    lar_Row(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                    lar_Row(0).EndEdit()
                Else
                    ls_Msg = "Some of the Entries were skipped because they were already Approved"
                End If
            End If
            lar_Row = Nothing
        Next

        'Update the DataAdapter with Data From the DataSet
        If lo_DS.HasChanges(DataRowState.Modified) Then
            ' Only rows in the Modified state are sent, so rows that were loaded but not touched
            ' produce no UPDATE statements.
            lo_Da.Update(lo_DS.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If

Exit_Sub:

    End Sub

    ''' <summary>
    ''' The link and the image button both start the same submit routine.
    ''' </summary>
    Private Sub lnkSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

    Private Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        fp_SubmitAll()
    End Sub

End Class
