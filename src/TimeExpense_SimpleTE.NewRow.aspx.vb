' Code-behind for a simple timesheet grid page: it adds blank rows to the grid, checks an entry's
' date and hours against session-held security settings, and builds and inserts one time entry
' through a TimeEntry object. A click on the new-row link may first save or refresh, depending on
' the browser and the posted event argument, and then appends a row. saveTimeEntry runs its checks
' in a fixed order and returns early with rtnMessage set. It then loads activity, employee and
' project rows, applies budget and billable rules, inserts the entry and adds the new GUIDs to
' fs_InsertedGUIDArray. The database connection and all settings come from Session.
Imports System.Data
Imports System.Data.OleDb
Imports System.Resources
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports WebSuite.BQENUMS
Imports WebSuite.DORVEDOR_TimeEntry
Imports WebSuite.mdlGProc

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

#Region " Public Class Fields"

#Region " Private Variables "

#End Region

#End Region


#Region " Grid: Add Row "
    ''' <summary>
    ''' Handles the new-row link. The posted event argument decides whether pending grid edits are
    ''' saved before the blank row is added; with any other argument the row is added without
    ''' saving.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' Outside IE the browser name differs from "IE", so a "Save" argument saves at once.
        If Request.Browser.Browser.ToString.ToUpper() <> "IE" Then
            If Request(postEventArgumentID) = "Save" Then
                fp_Save()
            End If
        Else
            'IE posts back twice: the first postback only refreshes, the second one saves
            If (Request(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True) Then
                'workaround for the IE double postback problem
                Session("STC_IEDoublePostBackProblem") = False
                'this says save is trigger from grid
                fp_Save()
            Else
                ' On the first IE postback the grid is only refreshed and the session flag is set,
                ' so the next "Save" postback takes the save branch above and clears the flag.
                If Request(postEventArgumentID) = "Save" Then
                    fp_Refresh()
                    'workaround for the IE double postback problem
                    Session("STC_IEDoublePostBackProblem") = True
                End If
            End If
        End If
        ' The row is added in every path, after any save or refresh, so the rebind shows the blank
        ' row last.
        fp_AddNewRow()
        ' Focus moves to the project box of the last, newly added row.
        If gridTESimple.Rows.Count > 0 Then
            ' The cast expects each grid row to contain a TextBox with the ID txtProjectID.
            Session("gs_STFocusID") = CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectID"), Global.System.Web.UI.WebControls.TextBox).ClientID
        End If
    End Sub

    ''' <summary>
    ''' Appends an empty DataRow to dtNew and rebinds the whole grid to it, so every row already in
    ''' dtNew is rendered again with the blank one at the end.
    ''' </summary>
    Private Sub fp_AddNewRow()
        Dim dr As Data.DataRow
        dr = dtNew.NewRow
        dtNew.Rows.Add(dr)
        gridTESimple.DataSource = dtNew
        gridTESimple.DataBind()
    End Sub
#End Region

    ''' <summary>
    ''' Returns an empty string when the entry passes, or a message for the first rule it breaks.
    ''' CDate(pdate) runs before the Try, so a date that cannot be parsed throws to the caller.
    ''' </summary>
    Private Function fp_ValidatebeforeSave(ByVal pdate As String, ByVal paHours As String, ByVal pTEHours As String) As String
        Dim ls_Message As String
        Dim lDiffDate As Integer
        ' A positive difference means a future date. A date 3 days ahead gives 3, and 5 days back
        ' gives -5.
        lDiffDate = DateDiff(DateInterval.Day, Now, CDate(pdate))
        Try
            ' The date-range checks run only when the session does not allow dates beyond the
            ' system settings.
            If Not CBool(Session("giTEAdjustDateBeyondSystemSettings")) Then
                'code to restrict if entered date  is more than allowed days
                Try
                    ' A limit of 0 turns this check off. With a limit of 4, an entry 5 days back
                    ' gives 0 - (-5) = 5 > 4 and is rejected.
                    If Session("DATE_ENT_OLDER") <> 0 Then
                        If 0 - lDiffDate > CInt(Session("DATE_ENT_OLDER")) Then
                            ls_Message = "You are not allowed to record more than " & Session("DATE_ENT_GREATER") & " days past."
                            Return ls_Message
                        End If
                    End If

                Catch ex As Exception

                End Try
                ' Each check has its own Try, so a missing or non-numeric session value skips only
                ' that check.
                Try
                    ' With a limit of 2, an entry 3 days ahead gives 3 > 2 and is rejected.
                    If Session("DATE_ENT_GREATER") <> 0 Then
                        If lDiffDate > CInt(Session("DATE_ENT_GREATER")) Then
                            ls_Message = "You are not allowed to record more than " & Session("DATE_ENT_GREATER") & " days ahead."
                            Return ls_Message
                        End If
                    End If
                Catch ex As Exception

                End Try

            End If
            Try
                ' If either hours string cannot be converted, the exception is swallowed and the
                ' entry passes this check.
                If Session("AllowNegTE") = False And (CDbl(paHours) < 0 Or CDbl(pTEHours) < 0) Then
                    ls_Message = "You are not allowed to record a negative time."
                    Return ls_Message
                End If
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ls_Message = ""
            Return ls_Message
        End Try
        ls_Message = ""
        Return ls_Message

    End Function


    ''' <summary>
    ''' Returns True only when InsertTimeEntry succeeds. Any early False comes with rtnMessage
    ''' explaining why, except for the negative-hours check.
    ''' </summary>
    Private Function saveTimeEntry(ByVal pDate As String, ByVal pHours As String, ByVal pActivity As String, ByVal pEmployee As String, _
                                   ByVal pProject As String, ByVal pTEDescription As String, _
                                   ByRef rtnMessage As String, ByVal pMemo As String) As Boolean

        Dim bz_ExpDefActivity As String
        Session("dtTemp") = Nothing
        Dim lsDateTE As String
        lsDateTE = pDate

        ' The setting defaults to "0", so zero-hour entries are refused unless the setting holds a
        ' nonzero value.
        Dim lBoolAllowZeroHourTE As Boolean = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0"))

        ' Format local time strings to remove USA formatting
        If pHours <> ("") Then
            ' An empty hours string becomes "0". With zero hours not allowed, it is then rejected
            ' below.
            pHours = gf_ConvertUSNumToGlobalDecimal(pHours)
        Else
            pHours = "0"
        End If

        If lBoolAllowZeroHourTE = False And CDbl(pHours) = 0 Then
            rtnMessage = " Zero hour Time Entry is not allowed."
            Return False
        End If

        ' Dates on or before the closing date are refused, including the closing date itself.
        If CDate(lsDateTE) <= Session("gs_ClosingDate") Then
            rtnMessage = "Time Entries with date prior to the closing date are not permitted."
            Return False
        End If

        ' The sign here is the reverse of fp_ValidatebeforeSave: a date 10 days ago gives 10, and
        ' one 3 days ahead gives -3.
        Dim lsDateDifference As Integer = DateDiff(DateInterval.Day, CDate(lsDateTE), CDate(Now.ToShortDateString))
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim li_DateOlder As Integer = Session("DATE_ENT_OLDER")
            Dim li_DateGreater As Integer = Session("DATE_ENT_GREATER")
            ' With an older-limit of 7, an entry 10 days old fails. With an ahead-limit of 2, an
            ' entry 3 days ahead gives 0 - (-3) = 3 and fails.
            Select Case lsDateDifference
                Case 0
                    'do nothing
                Case Is > 0
                    If lsDateDifference > li_DateOlder Then
                        Dim strMessage As String
                        ' The backslash and "n" are joined into the text, so the JavaScript alert
                        ' shows a line break at that point.
                        strMessage = "Your security settings restrict you from recording a time entry " & "\" & "n"
                        strMessage += "that is more than " & li_DateOlder & " days old."
                        rtnMessage = strMessage
                        Me.Page.ClientScript.RegisterStartupScript(GetType(TimeExpense_SimpleTE), "Alert1Message", "<script language=Javascript>alert('" & strMessage & "') </script>")
                        Return False
                    End If
                Case Is < 0
                    If 0 - lsDateDifference > li_DateGreater Then
                        Dim strMessage As String
                        strMessage = "Your security settings restrict you from recording a time entry " & "\" & "n"
                        strMessage += "that is more than " & li_DateGreater & " days in advance."
                        rtnMessage = strMessage
                        Return False
                    End If
            End Select
        End If

        If Session("AllowNegTE") = False And (CDbl(pHours) < 0 Or CDbl(pHours) < 0) Then
            Return False
        End If

        ' rtnMessage is ByRef and has not been changed on this path, so any text the caller passed
        ' in makes the save stop here.
        If rtnMessage <> "" Then
            Return False
        End If

        'Determine default Activity from Activity Preferences
        bz_ExpDefActivity = pActivity

        ' Each activity code falls back to its shown default when the setting is absent, and the
        ' result is stored in Session.
        Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC")
        Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK")
        Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP")

        'Instantiate an ESO instance
        Dim lc_Timecard As TimeEntry

        ' The "JET" provider selects the Access database type. Any other provider selects SQL.
        If (Session("gs_DataProvider").ToString.ToUpper() = "JET") Then
            lc_Timecard = New TimeEntry(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            lc_Timecard = New TimeEntry(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        lc_Timecard.AllowOverTime = CBool(Session("gi_TEAllow_OT"))
        lc_Timecard.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

        ' IDs are embedded in SQL with single quotes doubled, so an ID containing an apostrophe
        ' still matches as literal text.
        lc_Timecard.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'")

        If (cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1) Then
            lc_Timecard.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'")
            lc_Timecard.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'")
        Else
            lc_Timecard.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'")
            lc_Timecard.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'")
        End If

        lc_Timecard.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = Me.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

        Dim BudgetID As String
        Dim Use_EmpfromBudgetOnly As Short

        ' Only view modes 0 and 1 apply the budget restriction. Rows(0) expects the project lookup
        ' to have returned a row.
        If (cmbViewBy.SelectedIndex = "0") Or (cmbViewBy.SelectedIndex = "1") Then

            BudgetID = lc_Timecard.ProjectTable.Rows(0)("BudgetID") & ""
            Use_EmpfromBudgetOnly = lc_Timecard.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly") & ""


            ' The Short flag is compared with True, which converts to -1, so the rule applies when
            ' the flag is -1 and the project has a budget.
            If Use_EmpfromBudgetOnly = True And BudgetID <> "" Then
                Dim lsSQLQuery As String
                lsSQLQuery = "SELECT EmployeeID FROM BudgetActivity WHERE "
                lsSQLQuery = lsSQLQuery & "BudgetID = ? AND "
                lsSQLQuery = lsSQLQuery & "EmployeeID = ?;"

                Dim lcCommand As OleDbCommand
                lcCommand = New OleDbCommand(lsSQLQuery, CType(Session("cnGlobal"), OleDbConnection))
                lcCommand.Parameters.AddWithValue("@BudgetID", BudgetID)
                ' OleDb binds "?" placeholders by position, so parameters must be added in the
                ' order BudgetID then EmployeeID.
                lcCommand.Parameters.AddWithValue("@EmployeeID", lc_Timecard.EmployeeID & "")
                Dim lDataReader As OleDbDataReader

                lDataReader = lcCommand.ExecuteReader
                ' The employee passes if listed directly on the budget. Otherwise a second query
                ' checks membership through an employee group linked by EGID.
                If Not lDataReader.Read Then
                    lDataReader.Close()
                    lsSQLQuery = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                    lsSQLQuery = lsSQLQuery & "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                    lsSQLQuery = lsSQLQuery & "((BudgetActivity.BudgetID = ?) AND (EmployeeGroupDetail.EmployeeID = ?));"
                    lcCommand.CommandText = lsSQLQuery
                    ' The command is reused, so the old parameters must be cleared before the two
                    ' new ones are added.
                    lcCommand.Parameters.Clear()
                    lcCommand.Parameters.AddWithValue("@BudgetID", BudgetID)
                    lcCommand.Parameters.AddWithValue("@EmployeeID", lc_Timecard.EmployeeID & "")
                    lDataReader = lcCommand.ExecuteReader

                    If Not lDataReader.Read Then
                        If Not lDataReader.IsClosed Then
                            lDataReader.Close()
                        End If
                        lDataReader = Nothing
                        lcCommand = Nothing
                        rtnMessage = "You are not allowed to record time against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to time entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted."
                        Return False
                    Else
                        lDataReader.Close()
                    End If
                End If

                If Not lDataReader.IsClosed Then
                    lDataReader.Close()
                End If

                lDataReader = Nothing
                lcCommand = Nothing

            End If
        End If

        If Session("gi_TEAllowDescriptionEdit") = True Then
            If pTEDescription <> String.Empty Then
                ' Descriptions longer than 100 characters are cut to the first 100; a
                ' 130-character text keeps only characters 1 through 100.
                If pTEDescription.Length > 100 Then
                    pTEDescription = pTEDescription.Substring(0, 100)
                End If
            End If
            lc_Timecard.Description = pTEDescription
        End If

        'Handle GENERAL Time
        lc_Timecard.GeneralTimeEntry = (New GeneralTimeEntry(CType(Session("cnGlobal"), OleDbConnection)))

        lc_Timecard.GetCorrectRates = (New RatesForTimeEntry(CType(Session("cnGlobal"), OleDbConnection)))

        lc_Timecard.IsOverTime = False
        lc_Timecard.ExtraWork = 0
        ' Billable starts from the activity row's ActivityBillable column and may be overridden by
        ' the cached activity list below.
        lc_Timecard.Billable = CType(lc_Timecard.ActivityTable.Rows(0)("ActivityBillable"), Integer)
        'take the billable flag from the cached activity list when it is available
        If Not Session("TcSTActivityTableAJAX") Is Nothing Then
            Dim lActivityTables As DataTable
            lActivityTables = CType(Session("TcSTActivityTableAJAX"), DataTable)
            If Not lActivityTables Is Nothing Then
                Dim lActivityRows() As System.Data.DataRow
                Dim lSTCActivity As Array
                ' Cached rows hold text split by " |. ", matched on a leading "<ActivityID> |. ".
                ' A two-column row uses its second column, otherwise the first.
                lActivityRows = lActivityTables.Select(("ID Like '" & lc_Timecard.ActivityID) & " |. %'")
                If Not lActivityRows Is Nothing AndAlso lActivityRows.Length > 0 Then
                    If lActivityRows(0).ItemArray.Length = 2 Then
                        lSTCActivity = Split(CStr(lActivityRows(0)(1)), " |. ")
                    Else
                        lSTCActivity = Split(CStr(lActivityRows(0)(0)), " |. ")
                    End If
                    If lSTCActivity.Length > 0 Then
                        ' A third segment of "NB" makes the entry non-billable (0); anything else
                        ' sets -1.
                        If lSTCActivity(2).ToString.Trim() = "NB" Then
                            lc_Timecard.Billable = 0
                        Else
                            lc_Timecard.Billable = -1
                        End If
                    End If
                End If

            End If
        End If
        lc_Timecard.Tax1 = 0.0#
        lc_Timecard.Tax2 = 0.0#
        lc_Timecard.Tax3 = 0.0#
        ' Method for obtaining Start and Stop Times is not firm. Currently using nominal default times
        lc_Timecard.StartTime = CDate(Now.ToShortDateString & " 8:00 AM")
        lc_Timecard.StopTime = CDate(Now.ToShortDateString & " 8:00 AM")
        If pHours <> ("") Then
            lc_Timecard.aHours = CDbl(pHours)
            lc_Timecard.TEHours = CDbl(pHours)
        End If
        ' An empty session value becomes the default minimum increment of 0.25 hours.
        If (Session("MinTimeIncrement") = "") Then
            Session("MinTimeIncrement") = "0.25"
        End If

        lc_Timecard.MinimumTimeIncrement = System.Convert.ToDouble(CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))))

        Dim lsNotificationEmail As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", 0)
        ' A non-numeric setting counts as 0, which turns EvaluateApplyToBHoursOnly off. Any
        ' nonzero number turns it on.
        If Not IsNumeric(lsNotificationEmail) Then
            lsNotificationEmail = 0
        End If

        If (CInt(lsNotificationEmail) = 0) Then
            lc_Timecard.EvaluateApplyToBHoursOnly = False
        Else
            lc_Timecard.EvaluateApplyToBHoursOnly = True
        End If

        lc_Timecard.IsApproved = 0
        lc_Timecard.TEDate = CDate("#" & pDate & "#")
        lc_Timecard.ApprovalStatus = 0
        lc_Timecard.Memo = pMemo

        ' The two memo flags copy the page checkboxes directly.
        If Not chkMemoOnJournal.Checked Then
            lc_Timecard.ShowMemoOnJournal = False
        Else
            lc_Timecard.ShowMemoOnJournal = True
        End If

        If Not chkMemoOnInvoice.Checked Then
            lc_Timecard.ShowMemoOnInvoice = False
        Else
            lc_Timecard.ShowMemoOnInvoice = True
        End If

        'Add comments from the activity.
        lc_Timecard.Other1 = gf_ExecuteQueryScalar(" SELECT Activity.Other1 FROM Activity WHERE ActivityID = '" & Replace(bz_ExpDefActivity, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
        ' Other1 through Other3 come from three separate scalar queries on the same activity row.
        lc_Timecard.Other2 = gf_ExecuteQueryScalar(" SELECT Activity.Other2 FROM Activity WHERE ActivityID = '" & Replace(bz_ExpDefActivity, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
        lc_Timecard.Other3 = gf_ExecuteQueryScalar(" SELECT Activity.Other3 FROM Activity WHERE ActivityID = '" & Replace(bz_ExpDefActivity, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

        'now insert the Timecard
        saveTimeEntry = lc_Timecard.InsertTimeEntry
        ' The TimeEntry's message replaces rtnMessage whether or not the insert succeeded.
        rtnMessage = lc_Timecard.ReturnMessage

        ' GUIDs from successive saves collect as one comma-separated list, with no leading comma
        ' on the first.
        If fs_InsertedGUIDArray = "" Then
            fs_InsertedGUIDArray = lc_Timecard.InsertedGUIDArray
        Else
            fs_InsertedGUIDArray += "," & lc_Timecard.InsertedGUIDArray
        End If

        ' A success message goes to the browser status bar when alerts are turned off (-1); every
        ' other message is shown as an alert. All calls share one script key, and ASP.NET
        ' registers a given type and key only once per page.
        If lc_Timecard.ReturnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='" & lc_Timecard.ReturnMessage & "' </script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>alert('" & lc_Timecard.ReturnMessage & "') </script>")
        End If

    End Function


    ''' <summary>
    ''' Saves the grid directly, without the IE two-postback handling used by the new-row link.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
            fp_Save()
    End Sub

End Class
