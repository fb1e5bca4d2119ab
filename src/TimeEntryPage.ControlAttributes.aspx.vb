' Attaches client-side JavaScript handlers to the time entry page's controls, shows or hides the
' first custom field from session settings, and loads the time card permissions into Session
' flags. fp_GetTimeCardUserSecurity first sets every flag to True. For any user other than
' SUPERVISOR, it parses pipe-delimited setting strings into byte arrays. It clears a flag only
' when security is on and that flag's slot holds 0. If the user may not use the time card, it ends
' the response.
Imports System
Imports System.web
Imports System.web.ui
Imports System.web.ui.webcontrols
Imports System.Drawing
Imports System.Data.OleDb
Imports WebSuite.UI
Imports WebSuite.TimeLockRegLic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportAppServer

Partial Class TimeEntryPage
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    Private Sub fp_ControlAttributes()
        ' The key-up lookup passes the textbox, the 'cmbViewBy' id and the key event. Turning off
        ' browser autocomplete keeps the browser's own suggestions from covering the 'lstMatch'
        ' list.
        txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
        txtActivity.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch')")
        ' txtActivity posts back on focus only when the hidden field HdnDoPostBkActLst holds 1, so
        ' most focus changes stay on the client.
        txtActivity.Attributes.Add("onfocus", "if(document.getElementById('HdnDoPostBkActLst').value==1) __doPostBack('txtActivity','');")

        txtEmpProj.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        ' Unlike txtActivity, the project boxes pass their own id as a second argument to
        ' hideListboxGen.
        txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")

        txtEmpProj2.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
        txtEmpProj2.Attributes.Add("autocomplete", "off")
        txtEmpProj2.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj2')")

        ' Each button swaps to its "glow" image on mouse-over and back to the plain image on
        ' mouse-out, so both paths must stay in step with the image files.
        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")
        cmdNew.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/newglow.gif')")
        cmdNew.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/new.gif')")
        cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/saveglow.gif')")
        cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/save.gif')")
        cmdUpdate.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/updateglow.gif')")
        cmdUpdate.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/update.gif')")
        cmdDelete.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/deleteglow.gif')")
        cmdDelete.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/delete.gif')")
        cmdPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/printglow.gif')")
        cmdPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/print.gif')")
        cmdSubmit.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/submitglow.gif')")
        cmdSubmit.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/submit.gif')")
        cmdRefresh.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/refreshglow.gif')")
        cmdRefresh.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/refresh.gif')")

        cmdNext.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/nextglow.gif')")
        cmdNext.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/next.gif')")
        cmdPrevious.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/previousglow.gif')")
        cmdPrevious.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/previous.gif')")

        ' Changing either the start or the stop dropdown reruns calculatetime.
        ddStartTime.Attributes.Add("onchange", "javascript:calculatetime()")
        ddStopTime.Attributes.Add("onchange", "javascript:calculatetime()")

        ' This adds an onchange key beside txtEmpProj's earlier keyup, autocomplete and blur
        ' attributes.
        txtEmpProj.Attributes.Add("onchange", "javascript:cmbEmpProj_onchange()")
        lnkFind.Attributes.Add("href", "javascript:FindScreen()")
        txtaHours.Attributes.Add("onblur", "javascript:ChangeAHrs()")
        txtTEHours.Attributes.Add("onblur", "javascript:ChangeBHrs()")
        ' The rate and tax boxes share one numeric check on blur.
        txtTECostRate.Attributes.Add("onblur", "javascript:validateNumbers(this)")
        txtTEBillRate.Attributes.Add("onblur", "javascript:validateNumbers(this)")
        txtTETax1.Attributes.Add("onblur", "javascript:validateNumbers(this)")
        txtTETax2.Attributes.Add("onblur", "javascript:validateNumbers(this)")
        txtTETax3.Attributes.Add("onblur", "javascript:validateNumbers(this)")

        ' There are two separate date triples; each dropdown passes the ids of its own triple, so
        ' the second set is validated on its own.
        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")

        ddDay2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")
        ddMonth2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")
        ddYear2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")
        ' The today, next and previous links step the same triple named in their arguments.
        lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today')")
        lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next')")
        lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous')")
        lnkToday2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','today')")
        lnkNextDay2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','next')")
        lnkPreviousDay2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','previous')")

        ' The length limit is passed to checklength as the string '100', not as a number.
        txtTEDescription.Attributes.Add("onblur", "javascript:checklength(this, '100')")

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/time_and_expense/time_entry_week_view.htm','false')")

        ' The onclick returns PrintTEReport's result, so a false return cancels the control's
        ' default click. All three print controls share the same call.
        lnkPrint.Attributes.Add("onclick", "javascript:return PrintTEReport('WeekView','TC1')")
        cmdPrint.Attributes.Add("onclick", "javascript:return PrintTEReport('WeekView','TC1')")
        lnkPrintTE.Attributes.Add("onclick", "javascript:return PrintTEReport('WeekView','TC1')")

        ' Opens LastFifty.aspx in a window named 'LastFifty'.
        lnkLastTen.Attributes.Add("href", "javascript:OpenPage('LastFifty.aspx','LastFifty')")
    End Sub

    ''' <summary>
    ''' Compares Session("HasCustomField1") with the string "True". Any other value, including a
    ''' missing one, hides both controls.
    ''' </summary>
    Private Sub fp_ControlStyleforMAC()
        'Show Other Labels From Company Settings
        If Session("HasCustomField1") = "True" Then
            lblTEOther1.Visible = True
            txtTEOther1.Visible = True
            ' The label keeps its markup text unless a non-empty custom label is configured.
            If Session("LabelCustomField1") <> "" Then lblTEOther1.Text = Session("LabelCustomField1")
        Else
            lblTEOther1.Visible = False
            txtTEOther1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The flags go into Session so they outlast this request. A user named SUPERVISOR keeps every
    ''' flag set to True and skips both parses.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        ' A VB upper bound of 23 gives 24 slots, indexes 0 through 23.
        Dim bTCSecSt(23) As Byte 'Security Settings TC Module(Each slot represents a securable feature)
        Dim iX As Short
        'Initializing variables that are not Used by this Version
        Session("giAllowToUseTC") = True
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

        Dim sSecuritySettings As String
        Dim iTempB As Short = 0
        Dim sTempB As Short
        ' ToUpper makes the SUPERVISOR match ignore case. That branch is empty, so the supervisor
        ' keeps the defaults.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
        Else
            ' The string "1" converts to the byte value 1, so any slot with no parsed value counts
            ' as allowed.
            For iX = 0 To bTCSecSt.Length - 1 'Setting all Permissions to 1 by default, Will only change if Security is ON and setting exists 
                bTCSecSt(iX) = "1"
            Next iX

            ' Fetches the settings string for code 8 for this user. The same parse is repeated
            ' below for code 31.
            sSecuritySettings = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True)
            ' Replace does not catch overlapping matches, so each pass fills only part of a run of
            ' empty slots. For example, "|||" becomes "|1||" after one pass and "|1|1|" after two.
            ' The three passes fill empty slots that default to 1.
            sSecuritySettings = sSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' When the string starts with a pipe, Mid drops both the first and the last character.
            ' This expects a trailing pipe as well, so "|1|0|1|" becomes "1|0|1".
            If Left(sSecuritySettings, 1) = "|" Then sSecuritySettings = Mid(sSecuritySettings, 2, sSecuritySettings.Length - 2)
            ' Stepping by 2 reads one character per slot and skips the separators. For "1|0|1", iX
            ' takes 0, 2 and 4, so slots 0, 1 and 2 get 1, 0 and 1. Each value must be a single
            ' character.
            For iX = 0 To Len(Trim(sSecuritySettings)) - 1 Step 2
                Try
                    ' An index past slot 23 throws, and the empty Catch ignores it, so extra
                    ' values are dropped.
                    bTCSecSt(iTempB) = "1" 'Default
                Catch
                End Try
                Try
                    ' A character that does not convert to Byte throws and is ignored, leaving the
                    ' default 1 in that slot.
                    bTCSecSt(iTempB) = sSecuritySettings.Substring(iX, 1) 'Select Marked Permissions
                Catch
                End Try
                iTempB += 1
            Next iX
            ' Flags are cleared only when security is on. Slots 5, 8, 11 and 23 are not read here.
            If Session("gb_SecurityOn") = True Then
                If bTCSecSt(0) = 0 Then Session("giAllowToUseTC") = False
                If bTCSecSt(1) = 0 Then Session("giTEAllowUpdate") = False
                If bTCSecSt(2) = 0 Then Session("giTEAllowDelete") = False
                If bTCSecSt(3) = 0 Then Session("giTEAllowAddNew") = False
                If bTCSecSt(4) = 0 Then Session("giTERUDNUrTEs") = False

                If bTCSecSt(6) = 0 Then Session("giAllowToApproveTEs") = False
                If bTCSecSt(7) = 0 Then Session("giAllowBN_NB") = False
                If bTCSecSt(9) = 0 Then Session("giTEAccesTopEval") = False
                If bTCSecSt(10) = 0 Then Session("giTEAllowPrint") = False
                If bTCSecSt(12) = 0 Then Session("giTEAdjustDateBeyondSystemSettings") = False
                If bTCSecSt(13) = 0 Then Session("gi_TEAllowBilledEdit") = False
                If bTCSecSt(14) = 0 Then Session("giTEAllowMemo") = False
                If bTCSecSt(15) = 0 Then Session("gi_TEShowBill_CostRates") = False
                If bTCSecSt(16) = 0 Then Session("gi_TEAllowPostedEdit") = False
                If bTCSecSt(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False
                If bTCSecSt(18) = 0 Then Session("gi_TEAllow_RUD_EmpMNGR") = False
                If bTCSecSt(19) = 0 Then Session("gi_TEAllow_OT") = False
                If bTCSecSt(20) = 0 Then Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
                If bTCSecSt(21) = 0 Then Session("gi_TEAllowApproveOwnTime") = False
                ' With fewer than 5 paid users, slot 22 is ignored and employee control is always
                ' skipped. Otherwise CBool maps 0 to False and any other value to True.
                If gvi_NumOfPaidUsers < 5 Then
                    Session("giTE_SkipEmployeeControl") = True
                Else
                    Session("giTE_SkipEmployeeControl") = CBool(bTCSecSt(22))
                End If
            End If
            ' This check also runs when security is off, but then the flag is still True.
            ' Response.End stops the rest of the request after the message is written.
            If Session("giAllowToUseTC") = False Then
                Response.Write("<center><font face=Arial><b>You don't have Web Suite Permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If

            ' This second array has 5 slots, indexes 0 through 4. It is filled with the same
            ' defaults and the same parsing as above.
            Dim bTCFirmSecSt(4) As Byte ' Firm Settings regarding TC Module
            For iX = 0 To bTCFirmSecSt.Length - 1 'Setting all Settings to 1 by default, Will only change if Security is ON and setting exists 
                bTCFirmSecSt(iX) = "1"
            Next iX
            sSecuritySettings = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True)
            sSecuritySettings = sSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            'Remove the leading "|" if it's still there
            If Left(sSecuritySettings, 1) = "|" Then sSecuritySettings = Mid(sSecuritySettings, 2, sSecuritySettings.Length - 2)

            'convert the string gotten from DB (Sequential) into corresponding array with spaces.
            sTempB = 0
            ' sTempB counts slots here the same way iTempB does in the first parse.
            For iX = 0 To Len(Trim(sSecuritySettings)) - 1 Step 2
                Try
                    bTCFirmSecSt(sTempB) = "1" 'Default
                Catch
                End Try
                Try
                    bTCFirmSecSt(sTempB) = sSecuritySettings.Substring(iX, 1) 'Select Marked Permissions
                Catch
                End Try
                sTempB += 1
            Next iX
            ' A 0 in either slot 0 or slot 1 clears gi_AllowProjectControl. This code never sets
            ' that flag to True, so any earlier value stays in place otherwise.
            If bTCFirmSecSt(0) = 0 Then Session("gi_AllowProjectControl") = False
            If bTCFirmSecSt(1) = 0 Then Session("gi_AllowProjectControl") = False
        End If

    End Sub

    ''' <summary>
    ''' These controls are set up by fp_ControlAttributes, and lblTEOther1 by fp_ControlStyleforMAC.
    ''' </summary>
    Protected WithEvents lnkNextDay2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPreviousDay2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblTEOther1 As System.Web.UI.WebControls.Label
    Protected WithEvents lnkPrintTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkLastTen As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkFind As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrevious As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdNext As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPreviousDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNextDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday As System.Web.UI.WebControls.LinkButton

End Class
