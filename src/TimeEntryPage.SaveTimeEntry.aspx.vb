Imports WebSuite.mdlGlobalConst
Imports WebSuite.mdlGlobalVar
Imports WebSuite.GeneralProcedures
Imports System.Data.OleDb
Imports System.Decimal
Imports System.Web
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Web.CrystalReportSource
Imports CrystalDecisions.Shared.TableLogOnInfos
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI
Imports System.Web.SessionState
Imports System.Drawing.Color
Imports System.Web.UI.WebControls.WebControl
Imports System.Drawing.Printing
Imports System.Web.Mail
Imports WebSuite.DORVEDOR_TimeEntry
Imports WebSuite.BQENUMS


Partial Class TimeEntryPage
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Web Form Designer Generated Code "




#End Region

    Private Function saveTimeEntry() As Boolean
        Dim Budget_ID As String
        Dim Use_EmpBudgetOnly As Short

        Dim TimeEntry As DORVEDOR_TimeEntry.TimeEntry

        'Check User date entry with Closing Date

        Dim TEDate As String = GeneralProcedures.gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)
        ' Entries dated on or before the closing date stored in Session are rejected with a
        ' browser alert, and the function returns False before any hours are read.
        If CDate(TEDate) <= Session("gs_ClosingDate") Then
            'The system needs to verify the TE date against the Closing date
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Time Entries with date prior to the closing date are not permitted.'); </script>")
            saveTimeEntry = False

            Exit Function
        End If

        'START CODE: For Security Measures to ensure user defined dates for entry are allowed.
        Dim intDiff As Integer = DateDiff(DateInterval.Day, CDate(TEDate), CDate(Now.ToShortDateString))
        ' The age limits apply only when the user may not adjust dates beyond the system settings.
        ' An entry dated today gives 0 and matches neither case below.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim iOlder As Integer = CInt(Session("DATE_ENT_OLDER"))
            Dim iGreater As Integer = CInt(Session("DATE_ENT_GREATER"))
            Select Case intDiff
                Case < 0
                    ' With DATE_ENT_GREATER at 3, an entry five days ahead gives -5; its absolute
                    ' value 5 exceeds 3, so the entry is refused.
                    If Math.Abs(intDiff) > iGreater Then
                        Dim sMsg As String = "Your securtiy settings restrict you from recording a time entry \n"
                        sMsg = sMsg & "that is more than " & iGreater & " days in advance."
                        Page.ClientScript.RegisterStartupScript(GetType(TimeEntryPage), "Alert1Message", "<script language=Javascript>alert('" & sMsg & "') </script>")
                        saveTimeEntry = False
                        Exit Function
                    End If
                Case > 0
                    ' With DATE_ENT_OLDER at 2, an entry three days old gives 3, which exceeds 2,
                    ' so the entry is refused.
                    If intDiff > iOlder Then
                        Dim sMsg As String = "Your securtiy settings restrict you from recording a time entry \n"
                        sMsg = sMsg & "that is more than " & iOlder & " days old."
                        Page.ClientScript.RegisterStartupScript(GetType(TimeEntryPage), "Alert1Message", "<script language=Javascript>alert('" & sMsg & "') </script>")
                        saveTimeEntry = False
                        Exit Function
                    End If
            End Select
        End If
        'END CODE: For Security Measures to ensure user defined dates for entry are allowed.

        If txtaHours.Text = "" Then txtaHours.Text = txtTEHours.Text
        If txtTEHours.Text = "" Then txtTEHours.Text = txtaHours.Text

        If System.Web.HttpContext.Current.Session("cultureSetting") IsNot Nothing Then
            If System.Web.HttpContext.Current.Session("cultureSetting").ToString().ToUpper() = "FINLAND" Then
                ' Under the Finland culture setting, dots become commas before the CDbl
                ' conversions below, so 1.5 is read as 1,5.
                txtTEHours.Text = txtTEHours.Text.Replace(".", ",")
                txtaHours.Text = txtaHours.Text.Replace(".", ",")
            End If
        End If


        ' When negative entries are not allowed, empty or negative hours end the save with False
        ' and no message.
        If Session("AllowNegTE") = False Then
            If txtaHours.Text.Trim = "" Or txtTEHours.Text.Trim = "" Then
                saveTimeEntry = False
                Exit Function
            End If
            If CDbl(txtaHours.Text.Trim) < 0 Or CDbl(txtTEHours.Text.Trim) < 0 Then
                saveTimeEntry = False
                Exit Function
            End If
        End If

        'BEGIN code ======== July 12 2004
        Dim strActivityID As String = txtActivity.Text

        ' The vacation, sick, holiday and comp activity settings are read again on every save and
        ' cached in Session for the comparison below.
        Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")

        Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' The class-level flag is True only when all three hold: the activity is one of the four
        ' listed activities, overtime is checked, and the session option is already on. In every
        ' other case the flag is cleared.
        If (strActivityID = Session("gs_DefaultGENVAC") Or strActivityID = Session("gs_DefaultGENSICK") Or strActivityID = Session("gs_DefaultGENHOL") Or strActivityID = Session("gs_DefaultGENCOMP")) And chkOT.Checked = True And Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
        Else
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        End If
        'end code =====

        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            ' A provider of "JET" selects the Access database type; any other provider selects
            ' SQL.
            TimeEntry = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), DORVEDOR_DataBaseType.MSAccess)
        Else
            TimeEntry = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), DORVEDOR_DataBaseType.SQL)
        End If

        TimeEntry.AllowOverTime = CBool(Session("gi_TEAllow_OT"))

        TimeEntry.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
        TimeEntry.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly

        ' Single quotes in the ID are doubled so the value fits inside the quoted SQL literal.
        TimeEntry.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ("Select * FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "'"))

        ' For view indexes 0 and 2, the first box holds the employee and the second holds the
        ' project. For any other index the two boxes are swapped.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            TimeEntry.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ("Select * FROM Employee WHERE EmployeeID='" & txtEmpProj.Text.Replace("'", "''") & "'"))

            TimeEntry.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ("Select * FROM Project WHERE ProjectID='" & txtEmpProj2.Text.Replace("'", "''") & "'"))
        Else
            TimeEntry.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ("Select * FROM Employee WHERE EmployeeID='" & txtEmpProj2.Text.Replace("'", "''") & "'"))

            TimeEntry.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ("Select * FROM Project WHERE ProjectID='" & txtEmpProj.Text.Replace("'", "''") & "'"))
        End If

        TimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

        'Check the employeeBudgetOnly Option
        If cmbViewBy.SelectedIndex = "0" Or cmbViewBy.SelectedIndex = "2" Then


            ' The budget rule is read from the first project row. Appending "" turns a DBNull
            ' budget ID into an empty string.
            Budget_ID = TimeEntry.ProjectTable.Rows(0).Item("BudgetID") & ""
            Use_EmpBudgetOnly = TimeEntry.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly") & ""

            ' With the employee-budget-only option on and a budget present, the employee must be
            ' listed for that budget. A direct listing in BudgetActivity is checked first, then
            ' membership of an employee group linked through EGID.
            If Use_EmpBudgetOnly = True Then
                If Budget_ID <> "" Then
                    Dim strSQL As String = "SELECT EmployeeID FROM BudgetActivity WHERE "
                    strSQL &= "BudgetID = ? AND "
                    strSQL &= "EmployeeID = ?;"

                    ' OleDb binds "?" placeholders by position, so the parameters must be added in
                    ' the same order as the placeholders: budget first, then employee.
                    Dim cmd As New OleDb.OleDbCommand(strSQL, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@BudgetID", Budget_ID)
                    cmd.Parameters.AddWithValue("@EmployeeID", TimeEntry.EmployeeID & "")
                    Dim dReader As OleDbDataReader = cmd.ExecuteReader

                    ' No direct row for this employee sends the check on to the group-membership
                    ' query.
                    If Not dReader.Read Then
                        dReader.Close()
                        strSQL = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                        strSQL &= "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                        strSQL &= "((BudgetActivity.BudgetID = ?) AND (EmployeeGroupDetail.EmployeeID = ?));"
                        cmd.CommandText = strSQL
                        ' The parameters are cleared before re-adding, so the second query
                        ' receives exactly two values in the right order.
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@BudgetID", Budget_ID)
                        cmd.Parameters.AddWithValue("@EmployeeID", TimeEntry.EmployeeID & "")
                        dReader = cmd.ExecuteReader
                        ' Failing both lookups shows an alert built from the custom labels. The
                        ' function then exits without setting a result, so it returns the Boolean
                        ' default, False.
                        If Not dReader.Read Then
                            If Not (dReader.IsClosed) Then
                                dReader.Close()
                            End If
                            dReader = Nothing
                            cmd = Nothing
                            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "BudgetMessage", "<script language=Javascript>alert('You are not allowed to record time against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to time entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted.') </script>")
                            Exit Function
                        Else
                            dReader.Close()
                        End If
                    End If
                    ' Every path that passes the budget check closes the reader here, before the
                    ' command's connection is used again.
                    If Not (dReader.IsClosed) Then
                        dReader.Close()
                    End If
                    dReader = Nothing
                    cmd = Nothing

                End If
            End If
        End If

        ' The description is set only when editing is allowed, and it is cut to its first 100
        ' characters.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            If txtTEDescription.Text <> String.Empty Then
                If txtTEDescription.Text.Length > 100 Then
                    txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If
            End If
            TimeEntry.Description = txtTEDescription.Text
        End If

        TimeEntry.GeneralTimeEntry = New GeneralTimeEntry(Session("cnGlobal"))
        TimeEntry.GetCorrectRates = New RatesForTimeEntry(Session("cnGlobal"))
        TimeEntry.IsOverTime = IIf(chkOT.Checked = True, True, False)
        TimeEntry.ExtraWork = IIf(chkXtra.Checked = True, True, False)

        ' A disabled Billable box means the user cannot choose, so the value is taken from the
        ' activity's ActivityBillable column instead.
        If chkBillable.Enabled = False Then
            If Not TimeEntry.ActivityTable Is Nothing Then
                TimeEntry.Billable = TimeEntry.ActivityTable.Rows(0).Item("ActivityBillable")
            End If
        Else
            TimeEntry.Billable = IIf(chkBillable.Checked = True, True, False)
        End If


        ' Each tax value is assigned only when its box has text; otherwise the TimeEntry object
        ' keeps whatever value it already holds.
        If Not txtTETax1.Text = "" Then TimeEntry.Tax1 = CDbl(txtTETax1.Text)
        If Not txtTETax2.Text = "" Then TimeEntry.Tax2 = CDbl(txtTETax2.Text)
        If Not txtTETax3.Text = "" Then TimeEntry.Tax3 = CDbl(txtTETax3.Text)
        ' The time increment falls back to "15" when the session has no value.
        TimeEntry.SSTimeIncr = IIf(Session("SSTimeIncr") Is Nothing, "15", Session("SSTimeIncr"))


        ' Start and stop times combine today's date with the selected time text, not the entry
        ' date. Hidden time pickers clear both values.
        If ddStartTime.Visible = True Then
            TimeEntry.StartTime = Now.ToShortDateString & " " & ddStartTime.SelectedItem.Text
            TimeEntry.StopTime = Now.ToShortDateString & " " & ddStopTime.SelectedItem.Text
        Else
            TimeEntry.StartTime = Nothing
            TimeEntry.StopTime = Nothing
        End If


        If Not txtTEBillRate.Text = "" Then TimeEntry.BillRate = CDbl(txtTEBillRate.Text)

        If Not txtTECostRate.Text = "" Then TimeEntry.CostRate = CDbl(txtTECostRate.Text)

        ' This return is reached only when both hours boxes were empty, since each was filled from
        ' the other above.
        If txtaHours.Text.Trim = "" And txtTEHours.Text.Trim = "" Then
            saveTimeEntry = False
            Exit Function
        End If

        ' Either hours value falls back to the other box. At this point at least one box is known
        ' to have text.
        If txtaHours.Text <> "" Then
            TimeEntry.aHours = CDbl(txtaHours.Text)
        Else
            TimeEntry.aHours = CDbl(txtTEHours.Text)
        End If

        If txtTEHours.Text <> "" Then
            TimeEntry.TEHours = CDbl(txtTEHours.Text)
        Else
            TimeEntry.TEHours = CDbl(txtaHours.Text)
        End If

        ' The three flags are stored as -1 for checked and 0 for unchecked.
        If chkFlag1.Checked = True Then
            TimeEntry.Flag1 = -1
        Else
            TimeEntry.Flag1 = 0
        End If
        If chkFlag2.Checked = True Then
            TimeEntry.Flag2 = -1
        Else
            TimeEntry.Flag2 = 0
        End If
        If chkFlag3.Checked = True Then
            TimeEntry.Flag3 = -1
        Else
            TimeEntry.Flag3 = 0
        End If
        ' An empty minimum increment is reset to the US-format "0.25" and saved back to Session.
        ' It is then converted to the local decimal form.
        If Session("MinTimeIncrement") = "" Then
            Session("MinTimeIncrement") = "0.25"
        End If

        'Convert the session based USNumber to the Global Language equivalent
        TimeEntry.MinimumTimeIncrement = CDec(gf_ConvertUSNumToGlobalDecimal(CStr(Session("MinTimeIncrement"))))


        TimeEntry.IsApproved = IIf(chkApproved.Checked = True, True, False)
        TimeEntry.ApprovedBy = UCase(Session("gs_UserID"))
        ' The date string is wrapped in # delimiters before CDate parses it.
        TimeEntry.TEDate = CDate("#" & TEDate & "#")
        TimeEntry.Memo = txtTEMemo.Text

        ' Each setting string is converted to a Boolean. The defaults passed in are "0" for the
        ' journal, which gives False, and "-1" for invoices, which gives True.
        TimeEntry.ShowMemoOnJournal = If(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, ""), True, False)
        TimeEntry.ShowMemoOnInvoice = If(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, ""), True, False)

        Dim iapp As Boolean = chkSubmit.Checked
        ' A checked Submit box saves the entry with approval status 1; otherwise the status is 0.
        TimeEntry.ApprovalStatus = If(iapp, 1, 0)

        If Session("HasCustomField1") = "True" Then TimeEntry.TEOther1 = txtTEOther1.Text

        TimeEntry.Other1 = txtOther1.Text
        TimeEntry.Other2 = txtOther2.Text
        TimeEntry.Other3 = txtOther3.Text

        ' The Boolean returned by the insert becomes the function's result at the end.
        Dim NewRecordID As Boolean = TimeEntry.InsertTimeEntry()


        ' A successful save goes to the browser status bar only when save alerts are turned off
        ' (-1). Any other message, or a success with alerts on, appears as a pop-up alert.
        If TimeEntry.ReturnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript>window.status='" & TimeEntry.ReturnMessage & "' </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript>alert('" & TimeEntry.ReturnMessage & "') </script>")
        End If
        saveTimeEntry = NewRecordID

    End Function

End Class
