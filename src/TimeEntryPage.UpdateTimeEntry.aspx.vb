Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TimeEntryPage
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Form controls for one time entry; FillTimeEntryDetails writes the stored record into them
    ''' and updateTimeEntry reads them back to save it. Both methods fill the time and tax fields
    ''' from the same record properties, so changes to one side usually need the other.
    ''' </summary>
    Protected WithEvents ddStartTime As DropDownList
    Protected WithEvents ddStopTime As DropDownList
    Protected WithEvents txtOther1 As TextBox
    Protected WithEvents txtOther3 As TextBox
    Protected WithEvents txtOther2 As TextBox
    Protected WithEvents chkSubmit As CheckBox
    Protected WithEvents txtActivity As TextBox
    Protected WithEvents txtTEDescription As TextBox
    Protected WithEvents txtaHours As TextBox
    Protected WithEvents txtTEHours As TextBox
    Protected WithEvents txtTECostRate As TextBox
    Protected WithEvents txtTEBillRate As TextBox
    Protected WithEvents txtTETax1 As TextBox
    Protected WithEvents txtTETax2 As TextBox
    Protected WithEvents txtTETax3 As TextBox
    Protected WithEvents chkBillable As CheckBox
    Protected WithEvents chkApproved As CheckBox
    Protected WithEvents chkOT As CheckBox
    Protected WithEvents chkXtra As CheckBox
    Protected WithEvents chkComp As CheckBox
    Protected WithEvents chkBillStatus As CheckBox
    Protected WithEvents txtTEMemo As TextBox
    Protected WithEvents chkFlag1 As CheckBox
    Protected WithEvents chkFlag2 As CheckBox
    Protected WithEvents chkFlag3 As CheckBox
    Protected WithEvents txtTEOther1 As TextBox
    Protected WithEvents lnkCancelAll As LinkButton
    Protected WithEvents lnkDelete As LinkButton
    Protected WithEvents cmdDelete As ImageButton
    Protected WithEvents cmdUpdate As ImageButton
    Protected WithEvents lnkUpdate As LinkButton
    Protected WithEvents cmdCancelAll As ImageButton

    ''' <summary>
    ''' Checks the edited entry against the date window, the negative-hours rule, the activity and
    ''' the closing date, then merges the form values into the stored record and saves it. Each
    ''' rejection returns False, and most of them register a browser alert first.
    ''' </summary>
    Private Function updateTimeEntry() As Boolean
        Dim DateX As String = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)
        Dim i_Days As Integer = DateInterval.Day
        Dim d_DateX, d_DateNow As Date
        Dim i_DateConditionX As Integer
        Dim i_DateOlder As Integer
        Dim i_DateGreater As Integer
        d_DateX = CType(DateX, Date)
        d_DateNow = Now()
        ' DateDiff counts days from the entered date to today at midnight, so a past date is
        ' positive and a future date is negative. An entry dated three days ago gives 3 and one
        ' dated two days ahead gives -2.
        i_DateConditionX = DateDiff(CType(i_Days, DateInterval), d_DateX, CType(d_DateNow.ToShortDateString, Date), vbSunday, vbFirstJan1)

        ' When the session flag is True, the Select below is skipped, and any date passes this
        ' stage.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then   'bypass rule if system setting = true
            i_DateOlder = Session("DATE_ENT_OLDER")
            i_DateGreater = Session("DATE_ENT_GREATER")
            Select Case i_DateConditionX
                Case 0  'date entered is current
                    'proceed to record the time entry to the database
                Case Is > 0   'date entered is less than the current date'PAST DATE ENTRY
                    ' A past date is accepted up to the limit itself. With DATE_ENT_OLDER = 5, a
                    ' date 5 days old passes and one 6 days old is rejected.
                    If i_DateConditionX <= i_DateOlder Then
                    Else
                        Dim s_AlertMessage As String = "Your securtiy settings restrict you from recording a time entry \n"
                        s_AlertMessage = s_AlertMessage & "that is more than " & i_DateOlder & " days old."
                        Page.ClientScript.RegisterStartupScript(GetType(TimeEntryPage), "Alert1Message", "<script language=Javascript>alert('" & s_AlertMessage & "') </script>")
                        Return False
                    End If

                Case Is < 0 'date entered greater than today'FUTURE DATE ENTRY
                    ' The negative difference is flipped before the comparison. A date 2 days
                    ' ahead gives -2, becomes 2, and passes when DATE_ENT_GREATER is 2 or more.
                    If (0 - i_DateConditionX) <= i_DateGreater Then
                    Else
                        Dim s_AlertMessage As String = "Your securtiy settings restrict you from recording a time entry \n"
                        s_AlertMessage = s_AlertMessage & "that is more than " & i_DateGreater & " days in advance."
                        Page.ClientScript.RegisterStartupScript(GetType(TimeEntryPage), "Alert1Message", "<script language=Javascript>alert('" & s_AlertMessage & "') </script>")
                        Return False
                    End If

            End Select
        End If

        ' If exactly one hours box is blank, it takes the other's value. If both are blank, both
        ' stay blank and the later assignments at 199 and 203 are skipped.
        If txtaHours.Text = "" Then
            txtaHours.Text = txtTEHours.Text
        End If
        If txtTEHours.Text = "" Then
            txtTEHours.Text = txtaHours.Text
        End If

        ' This rejection registers no alert, so the page gives no reason. VB converts the trimmed
        ' text to a number for the comparison.
        If Session("AllowNegTE") = False And (txtaHours.Text.Trim < 0 Or txtTEHours.Text.Trim < 0) Then
            Return False
        End If

        'Dates Code End.
        Dim day As String = txtActivity.Text
        ' The four activity codes are re-read from settings on every update and kept in session.
        ' The next condition compares the entry's activity against them.
        Session("gs_DefaultGENVAC") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")
        'Determine if Vacation, Holiday, Comp , Sick or Regular Time
        If (day = Session("gs_DefaultGENVAC") Or day = Session("gs_DefaultGENSICK") Or day = Session("gs_DefaultGENHOL") Or day = Session("gs_DefaultGENCOMP")) And chkOT.Checked = True And Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
        Else
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        End If

        Dim tcTE As DORVEDOR_TimeEntry.TimeEntry
        ' A provider of "JET" in any letter case selects the Access database type, and any other
        ' value selects SQL. FillTimeEntryDetails uses the same choice.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            tcTE = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            tcTE = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If
        tcTE.TEID = txtTEID.Text
        ' The stored record is loaded first, so any field the form leaves untouched keeps its
        ' saved value.
        tcTE.GetTimeEntryDetails("")
        tcTE.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
        tcTE.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly
        Dim aHours As Double = tcTE.aHours
        ' If the activity is unchanged, typed taxes replace the stored ones. If it changed, the
        ' activity must exist, and its rates are loaded, with DBNull becoming 0.
        If tcTE.ActivityID = txtActivity.Text Then
            If txtTETax1.Text <> "" Then
                tcTE.Tax1 = txtTETax1.Text
            End If
            If txtTETax2.Text <> "" Then
                tcTE.Tax2 = txtTETax2.Text
            End If
            If txtTETax3.Text <> "" Then
                tcTE.Tax3 = txtTETax3.Text
            End If
            ' Single quotes are doubled so that an ActivityID containing an apostrophe stays
            ' inside the SQL literal.
            tcTE.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "'", 0, 10, 10, False)
        Else
            tcTE.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "'", 0, 10, 10, False)
            If tcTE.ActivityTable.Rows.Count = 0 Then
                Page.ClientScript.RegisterStartupScript(GetType(TimeEntryPage), "Alert1Message", "<script language=Javascript>alert('The activity ID entered does not exist.') </script>")
                Return False
            End If
            'GET TAXES FROM ACTIVITY.
            If Not IsDBNull(tcTE.ActivityTable.Rows(0)("Tax1_Rate")) Then
                tcTE.Tax1 = tcTE.ActivityTable.Rows(0)("Tax1_Rate")
            Else
                tcTE.Tax1 = 0
            End If
            If Not IsDBNull(tcTE.ActivityTable.Rows(0)("Tax2_Rate")) Then
                tcTE.Tax2 = tcTE.ActivityTable.Rows(0)("Tax2_Rate")
            Else
                tcTE.Tax2 = 0
            End If
            If Not IsDBNull(tcTE.ActivityTable.Rows(0)("Tax3_Rate")) Then
                tcTE.Tax3 = tcTE.ActivityTable.Rows(0)("Tax3_Rate")
            Else
                tcTE.Tax3 = 0
            End If
        End If
        ' Indexes 0 and 2 hold the employee in txtEmpProj and the project in txtEmpProj2. Other
        ' indexes swap them, matching how FillTimeEntryDetails filled the boxes.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            tcTE.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & txtEmpProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)
            tcTE.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & txtEmpProj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
        Else
            tcTE.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & txtEmpProj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
            tcTE.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & txtEmpProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)
        End If
        ' Descriptions longer than 100 characters are cut to 100, and the cut text is also written
        ' back into the box. When editing is not allowed, the loaded description is kept.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            If txtTEDescription.Text <> String.Empty Then
                If txtTEDescription.Text.Length > 100 Then
                    txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If
            End If
            tcTE.Description = txtTEDescription.Text
        End If


        tcTE.IsOverTime = chkOT.Checked
        tcTE.ExtraWork = chkXtra.Checked
        tcTE.Billable = chkBillable.Checked
        'WE SHOULD GET TAXES FROM ACTIVITY IF NON OF THEM WAS ALTERED, IF ONLY ONE OF THEM WAS ALTERED THEN USE THE ONE WITH DATA.
        If txtTETax1.Text <> "" Then
            tcTE.Tax1 = txtTETax1.Text
        End If
        If txtTETax2.Text <> "" Then
            tcTE.Tax2 = txtTETax2.Text
        End If
        If txtTETax3.Text <> "" Then
            tcTE.Tax3 = txtTETax3.Text
        End If

        ' When no increment is in session, "15" is used.
        tcTE.SSTimeIncr = IIf(Session("SSTimeIncr") Is Nothing, "15", Session("SSTimeIncr"))
        If ddStartTime.Visible = True Then
            ' Only the time of day comes from the dropdowns, with today's date in front. When the
            ' dropdowns are hidden, both times become midnight.
            tcTE.StartTime = (Now.ToShortDateString & " " & ddStartTime.SelectedItem.Text).ToString
            tcTE.StopTime = (Now.ToShortDateString & " " & ddStopTime.SelectedItem.Text).ToString
        Else
            tcTE.StartTime = #12:00:00 AM#
            tcTE.StopTime = #12:00:00 AM#
        End If

        ' Blank rate boxes leave the loaded rates unchanged.
        If txtTEBillRate.Text <> "" Then
            tcTE.BillRate = txtTEBillRate.Text
        End If
        If txtTECostRate.Text <> "" Then
            tcTE.CostRate = txtTECostRate.Text
        End If

        tcTE.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
        If txtaHours.Text <> "" Then
            tcTE.aHours = txtaHours.Text
        End If

        If txtTEHours.Text <> "" Then
            tcTE.TEHours = txtTEHours.Text
        End If
        ' Flags are stored as -1 and 0, VB's numeric values for True and False.
        If chkFlag1.Checked = True Then
            tcTE.Flag1 = -1
        Else
            tcTE.Flag1 = 0
        End If
        If chkFlag2.Checked = True Then
            tcTE.Flag2 = -1
        Else
            tcTE.Flag2 = 0
        End If
        If chkFlag3.Checked = True Then
            tcTE.Flag3 = -1
        Else
            tcTE.Flag3 = 0
        End If
        ' A blank increment falls back to "0.25", which is also written back to session. It is
        ' converted through gf_ConvertUSNumToGlobalDecimal before CDec.
        If Session("MinTimeIncrement") = "" Then
            Session("MinTimeIncrement") = "0.25"
        End If
        tcTE.MinimumTimeIncrement = CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement")))
        tcTE.IsApproved = chkApproved.Checked
        ' ApprovedBy is set to the current user in upper case on every update, whether or not
        ' chkApproved is checked.
        tcTE.ApprovedBy = UCase(Session("gs_UserID"))
        ' The date is passed wrapped in # characters.
        tcTE.TEDate = "#" & DateX & "#"
        tcTE.Memo = txtTEMemo.Text
        ' A checked submit box saves ApprovalStatus 1, and an unchecked one saves 0.
        tcTE.ApprovalStatus = IIf(chkSubmit.Checked, 1, 0)

        ' Session holds the string "True" here, not a Boolean. The other three custom fields are
        ' copied unconditionally.
        If Session("HasCustomField1") = "True" Then
            tcTE.TEOther1 = txtTEOther1.Text
        End If
        tcTE.Other1 = txtOther1.Text
        tcTE.Other2 = txtOther2.Text
        tcTE.Other3 = txtOther3.Text

        ' Only dates strictly after the closing date are saved, so an entry dated on the closing
        ' date itself is refused. That branch has no Return, so the function yields the Boolean
        ' default, False.
        If CDate(DateX) > Session("gs_ClosingDate") Then
            Dim b As Boolean
            b = tcTE.UpdateTimeEntry(aHours)
            ' The success text is compared after trimming and upper-casing. When
            ' TurnOffSaveUpdateMsgAlerts is -1, a success goes to the status bar; otherwise, and
            ' for every failure, the message is shown in an alert.
            If tcTE.ReturnMessage.Trim.ToUpper = "DATA UPDATED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then 'true
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript>window.status='" & tcTE.ReturnMessage & "' </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript>alert('" & tcTE.ReturnMessage & "') </script>")
            End If
            Return b
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "Alert Message", "<script language=Javascript> alert('Time Entries with date prior to the closing date cannot be updated.'); </script>")
        End If
    End Function

    ''' <summary>
    ''' Shows the entry whose id is in txtTEID in the edit controls and sets which of Update,
    ''' Delete, Save and Cancel All are enabled. A blank id leaves the page unchanged.
    ''' </summary>
    Sub FillTimeEntryDetails()
        If txtTEID.Text = "" Then
            Exit Sub
        End If
        ' These controls are revealed, and setSecurity runs, before the record is read. A failed
        ' read still leaves them visible but unfilled.
        ImgCover.Visible = False
        txtActivity.Visible = True
        txtEmpProj2.Visible = True
        ddMonth2.Visible = True
        ddDay2.Visible = True
        ddYear2.Visible = True
        setSecurity() 'SECURITY GROUP BUSSINESS RULES.
        Dim tcTE As DORVEDOR_TimeEntry.TimeEntry
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            tcTE = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            tcTE = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If
        tcTE.TEID = txtTEID.Text
        If tcTE.GetTimeEntryDetails("") = True Then
            ' Each value must exist in its dropdown's list, since setting SelectedValue to a value
            ' not in the list throws.
            ddDay2.SelectedValue = tcTE.TEDate.Day
            ddMonth2.SelectedValue = tcTE.TEDate.Month
            ddYear2.SelectedValue = tcTE.TEDate.Year
            ' This mirrors the box assignment in updateTimeEntry, so a round trip keeps employee
            ' and project in the same boxes.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then 'if view by proj or Employee
                txtEmpProj2.Text = tcTE.ProjectID
                txtEmpProj.Text = tcTE.EmployeeID 'this should'nt be editable
            Else 'if view by all
                txtEmpProj.Text = tcTE.ProjectID
                txtEmpProj2.Text = tcTE.EmployeeID
            End If
            txtProjectName.Text = tcTE.ProjectName
            txtActivity.Text = tcTE.ActivityID
            txtaHours.Text = tcTE.aHours
            txtTEHours.Text = tcTE.TEHours
            Dim drViewStartTime, drViewStopTime As Object
            drViewStartTime = Nothing
            drViewStopTime = Nothing
            ' Items are matched by the short time string. When no item matches, the current
            ' selection is left as it is.
            If IsDBNull(tcTE.StartTime) = False Then
                drViewStartTime = ddStartTime.Items.FindByValue(tcTE.StartTime.ToShortTimeString)
                If Not drViewStartTime Is Nothing Then
                    ddStartTime.SelectedValue = drViewStartTime.ToString
                End If
            End If
            If IsDBNull(tcTE.StopTime) = False Then
                drViewStopTime = ddStartTime.Items.FindByValue(tcTE.StopTime.ToShortTimeString) 'finds the row that has the same time.
                If Not drViewStopTime Is Nothing Then
                    ddStopTime.SelectedValue = drViewStopTime.ToString
                End If
            End If
            txtTECostRate.Text = tcTE.CostRate
            txtTEBillRate.Text = tcTE.BillRate
            txtTETax1.Text = tcTE.Tax1
            txtTETax2.Text = tcTE.Tax2
            txtTETax3.Text = tcTE.Tax3
            txtTEMemo.Text = tcTE.Memo
            txtTEDescription.Text = tcTE.Description
            chkBillable.Checked = tcTE.Billable
            chkApproved.Checked = tcTE.IsApproved 'IF TRUE DO NOT ALLOW POSTING.
            chkOT.Checked = tcTE.IsOverTime
            chkXtra.Checked = tcTE.ExtraWork
            chkComp.Checked = tcTE.IsCompTime
            chkSubmit.Checked = tcTE.ApprovalStatus

            If Session("HasCustomField1") = "True" Then 'BEGIN CUSTOM FIELDS
                txtTEOther1.Text = tcTE.TEOther1
            End If
            txtOther1.Text = tcTE.Other1
            txtOther2.Text = tcTE.Other2
            txtOther3.Text = tcTE.Other3

            chkFlag1.Checked = tcTE.Flag1
            chkFlag2.Checked = tcTE.Flag2
            chkFlag3.Checked = tcTE.Flag3

            ' All four buttons start enabled, and the blocks below only disable them or re-enable
            ' them from permissions.
            cmdUpdate.Enabled = True
            lnkUpdate.Enabled = True
            cmdDelete.Enabled = True
            lnkDelete.Enabled = True
            ' BillStatus "P" marks the record as posted. When billed edits are not allowed, Update
            ' and Delete are all disabled; otherwise each follows its own permission.
            If tcTE.BillStatus = "P" And Not tcTE.BillStatus = "" Then 'THEN THIS IS A POSTED RECORD.IF THE CLIENT HAS PERMISSION TO FUKK WITH A POSTED RECORD ALLOW DELETE AND UPDATE ELSE DO NOT ALLOW. TRY NOT TO LOOP IN HERE
                chkBillStatus.Checked = True 'set the checkbox.If posted then disable ALL controls EXCEPT FOR CANCEL ALL
                If Session("gi_TEAllowBilledEdit") = False Then
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                Else
                    If Session("giTEAllowUpdate") = True Then
                        cmdUpdate.Enabled = True
                        lnkUpdate.Enabled = True
                    Else
                        cmdUpdate.Enabled = False
                        lnkUpdate.Enabled = False
                    End If

                    If Session("giTEAllowDelete") = True Then
                        cmdDelete.Enabled = True
                        lnkDelete.Enabled = True
                    Else
                        cmdDelete.Enabled = False
                        lnkDelete.Enabled = False
                    End If

                End If
            Else
                chkBillStatus.Checked = False
                If Session("giTEAllowUpdate") = True Then
                    cmdUpdate.Enabled = True
                    lnkUpdate.Enabled = True
                Else
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                End If
                If Session("giTEAllowDelete") = True Then
                    cmdDelete.Enabled = True
                    lnkDelete.Enabled = True
                Else
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                End If
            End If

            chkApproved.Checked = tcTE.IsApproved
            If chkApproved.Checked = True Then 'TRUE  'IF POSTED BY CLIENT THEN DISABLE ALL CONTROLS(WHICH TURNS OUT TO BE THE SAME AS FOR BILLED...THE ONLY DIFFERENCE IS THE BOX CHECKED TO SHOW IT IS POSTED
                If Session("gi_TEAllowPostedEdit") = True Then
                    If Session("giTEAllowUpdate") = True Then
                        cmdUpdate.Enabled = True
                        lnkUpdate.Enabled = True
                    Else
                        cmdUpdate.Enabled = False
                        lnkUpdate.Enabled = False
                    End If

                    If Session("giTEAllowDelete") = True Then
                        cmdDelete.Enabled = True
                        lnkDelete.Enabled = True
                    Else
                        cmdDelete.Enabled = False
                        lnkDelete.Enabled = False
                    End If
                Else
                    lnkUpdate.Enabled = False 'Posted or approved recs not allowed to be edited
                    cmdUpdate.Enabled = False 'record is approved /posted.
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                End If
            End If

            ' Save is for new entries, so it is turned off while an existing entry is shown.
            ' Cancel All stays available.
            cmdSave.Enabled = False
            lnkSave.Enabled = False

            cmdCancelAll.Enabled = True
            lnkCancelAll.Enabled = True
        End If 'END IF (IF ROW IS RETURNED)
    End Sub
End Class
