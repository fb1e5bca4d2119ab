' Sets up the client-side behaviour and per-user permissions of the expense log page and resets
' its toolbar when editing is cancelled. fp_ControlAttributes attaches JavaScript handlers to the
' page's text boxes, buttons, date drop-downs and links. fp_GetExpenseLogUserSecurity fills a set
' of Session flags from a pipe-separated security string. It starts from mostly permissive
' defaults and clears each flag the string turns off, so the rest of the page can read those flags
' from Session. The grid's select-all header checkbox is wired during data binding, and two
' identical cancel handlers, one for the image button and one for the link, put the buttons back
' into the no-record state.
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Data.OleDb
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System
Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    Implements System.Web.UI.ICallbackEventHandler


#Region " Control Attributes "
    ''' <summary>
    ''' Only adds attributes, so it must run before the page renders on each request for the
    ''' handlers to appear. Every script function named here lives in the page's client script, and
    ''' each one receives control IDs as literal strings, so renaming a control means editing these
    ''' strings as well.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        txtExpense.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
        txtExpense.Attributes.Add("autocomplete", "off")
        ' Posts the page back on focus only while the hidden field HdnDoPostBkExpnLst holds 1,
        ' which lets server code refresh the expense list before the user types.
        txtExpense.Attributes.Add("onfocus", "if(document.getElementById('HdnDoPostBkExpnLst').value==1) __doPostBack('txtExpense','');")
        ' Hides the suggestion list and then sends the typed value through CallServer, which fits
        ' the callback interface the class implements.
        txtExpense.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtExpense');CallServer(this.value,'');")
        txtEmpProj.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")
        txtEmpProj2.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
        txtEmpProj2.Attributes.Add("autocomplete", "off")
        txtEmpProj2.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj2')")

        TimeEntryLink.Attributes.Add("onclick", "javascript:OpenPage('TC1_AJAX.aspx','TC1_AJAX')")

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
        ' Raises lnkPrint above neighbouring elements while the print button is hovered and drops
        ' it back to 16 on mouse out, so the print link stays reachable.
        cmdPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/printglow.gif');document.getElementById('lnkPrint').style.zIndex='160';")
        cmdPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/print.gif');document.getElementById('lnkPrint').style.zIndex='16';")
        chkPaid.Attributes.Add("onclick", "javascript:isPaid()")
        chkReimb.Attributes.Add("onclick", "javascript:isReimb()")
        cmdSubmit.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/submitglow.gif')")
        cmdSubmit.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/submit.gif')")
        cmdRefresh.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/refreshglow.gif')")
        cmdRefresh.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/refresh.gif')")

        EmployeeListIcon.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        EmployeeListIcon.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        _employeeLookupLink2.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        _employeeLookupLink2.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        lstExpense.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        lstExpense.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        lnkFind.Attributes.Add("href", "javascript:FindScreen()")

        txtELTax1.Attributes.Add("onblur", "javascript:calcAmount()")
        txtELTax2.Attributes.Add("onblur", "javascript:calcAmount()")
        txtELTax3.Attributes.Add("onblur", "javascript:calcAmount()")
        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddDay2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")
        ddMonth2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")
        ddYear2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")
        lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today')")
        lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next')")
        lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous')")
        lnkToday2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','today')")
        lnkNextDay2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','next')")
        lnkPreviousDay2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','previous')")

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/time_and_expense/expense_log.htm','false')")
        ' Returning the result of PrintELReport lets the script cancel the click's default action
        ' when it returns false. The same handler is used on lnkPrint, cmdPrint and lnkPrintEL.
        lnkPrint.Attributes.Add("onclick", "javascript:return PrintELReport('EL1')")
        cmdPrint.Attributes.Add("onclick", "javascript:return PrintELReport('EL1')")
        lnkPrintEL.Attributes.Add("onclick", "javascript:return  PrintELReport('EL1')")
        lnkLastTen.Attributes.Add("href", "javascript:OpenPage('LastFifty.aspx','Last_Fifty')")
        txtELDescription.Attributes.Add("onblur", "javascript:checklength(this, '100')")
        ' When Hidden1 already holds 'true', it is overwritten with the user's answer to the
        ' confirm box. The server then reads true or false from it on the update postback; if
        ' Hidden1 holds anything else, no question is asked.
        cmdUpdate.Attributes.Add("onclick", "javascript:if (document.getElementById('Hidden1').value=='true')document.getElementById('Hidden1').value=confirm('The Expense Code you selected has Standard Memo attached to it.\nDo you want to replace the current memo with the Standard Memo?')")
    End Sub

#End Region

#Region "Control Styles For MAC"
    Private Sub fp_ControlStyleforMAC()

    End Sub
#End Region

    ''' <summary>
    ''' The permission string is read left to right, one character per slot. Slot positions are
    ''' fixed: slot 0 gates page access, slots 1 to 21 clear individual permissions, slot 22 drives
    ''' employee control, and slots 24 to 27 must be explicitly 1 to show cost and markup data.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        Dim laSecurity(27) As Byte
        Dim lnLen, i As Short
        Dim lsTemp As String
        Dim lnIndex As Short
        ' Defaults are set before any check so the supervisor account and the security-off case
        ' both leave with a complete flag set. Adjust-date and post-when-manager start False;
        ' every other flag starts True.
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
        Session("gi_ELShowSubmitoptionswhensubmitingExpense") = True
        Session("gi_ELAllowApproveMyExpenseEntries") = True
        Session("gi_ELShowMarkup") = True
        Session("gi_ELShowChargeAmount") = True
        Session("gi_ELShowCostAmount") = True
        Session("gi_ELShowCost") = True
        Session("giEL_SkipEmployeeControl") = True
        ' The supervisor exits here with every default in place, so none of its slots are ever
        ' read.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Function
        Else
            ' Every slot is prefilled with 1 (permitted), so slots the stored string does not
            ' reach keep their permission.
            For i = 0 To laSecurity.Length - 1
                laSecurity(i) = "1"
            Next i

            lsTemp = GeneralProcedures.gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True)
            ' Each Replace pass fills only alternate blanks in a run, so the call is repeated.
            ' "1|||0" becomes "1|1||0" after the first pass and "1|1|1|0" after the second, which
            ' turns empty fields into 1 before the characters are read.
            lsTemp = lsTemp.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' lnLen is the last character index of the trimmed string; the loop below reads up to
            ' it.
            lnLen = Len(Trim(lsTemp)) - 1
            lnIndex = 0
            ' Stepping by 2 skips the separators and assumes single-character values. For "1|0|1",
            ' lnLen is 4, i takes 0, 2 and 4, and slots 0, 1 and 2 become 1, 0 and 1.
            For i = 0 To lnLen Step 2
                Try
                    ' Resetting the slot to 1 first means that if the next conversion fails, the
                    ' slot stays permitted. When lnIndex passes 27, both assignments throw and are
                    ' swallowed, so extra characters are ignored.
                    laSecurity(lnIndex) = "1"
                Catch ex As Exception

                End Try

                Try
                    ' The character is implicitly converted to a Byte. A non-digit throws here and
                    ' leaves the 1 set just above.
                    laSecurity(lnIndex) = lsTemp.Substring(i, 1)
                Catch ex As Exception

                End Try
                lnIndex = lnIndex + 1
            Next i

            ' With security turned off, only the defaults above apply and the slot values are
            ' never consulted.
            If Session("gb_SecurityOn") = True Then
                ' A 0 in a slot clears its flag; any other digit leaves the default True.
                If laSecurity(0) = 0 Then  'Allow To Use Expense Log
                    Session("giAllowToUseEL") = False
                End If
                If laSecurity(1) = 0 Then
                    Session("giELAllowUpdate") = False
                End If
                If laSecurity(2) = 0 Then  'Allow Delete
                    Session("giELAllowDelete") = False
                End If
                If laSecurity(3) = 0 Then  'Allow AddNew
                    Session("giELAllowAddNew") = False
                End If

                If laSecurity(4) = 0 Then  'Allow All Employees Data
                    Session("giELReadAllEmpData") = False
                End If
                If laSecurity(5) = 0 Then
                    Session("giELPostWhenEmpIsMgr") = False
                End If
                If laSecurity(6) = 0 Then   'Allow Post
                    Session("giELAllowPost") = False
                End If
                If laSecurity(7) = 0 Then   'Allow Billing 
                    Session("giELAccesBillCol") = False
                End If
                If laSecurity(9) = 0 Then
                    Session("giELAllowRemb") = False
                End If
                If laSecurity(10) = 0 Then
                    Session("giELAllowMarkPaid") = False
                End If

                If laSecurity(12) = 0 Then   'Monitor Top Level Evaluator 
                    Session("giELAccesTopEval") = False
                End If
                ' This flag defaults to False, so it is set in both directions and follows slot 13
                ' exactly.
                If laSecurity(13) = 0 Then   'Adjust Date  
                    Session("giELAllowAdjustDate") = False
                Else
                    Session("giELAllowAdjustDate") = True
                End If

                If laSecurity(14) = 0 Then   'EL Allow Billed Edit 
                    Session("gi_ELAllowBilledEdit") = False
                End If
                If laSecurity(15) = 0 Then   'EL Allow Post Edit 
                    Session("gi_ELAllowPostedEdit") = False
                End If

                If laSecurity(16) = 0 Then   'EL Allow Memo 
                    Session("giELAllowMemo") = False
                End If
                If laSecurity(17) = 0 Then   'EL Allow Print 
                    Session("giELAllowPrint") = False
                End If
                If laSecurity(18) = 0 Then
                    Session("gi_ELAllowDescriptionEdit") = False
                End If
                If laSecurity(19) = 0 Then   'gi_ELAllow_RUD_EmpMNGR
                    Session("gi_ELAllow_RUD_EmpMNGR") = False
                End If
                If laSecurity(20) = 0 Then   'gi_ELShowSubmitoptionswhensubmitingExpense
                    Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False
                End If
                If laSecurity(21) = 0 Then   'gi_ELAllowApproveMyExpenseEntries
                    Session("gi_ELAllowApproveMyExpenseEntries") = False
                End If
                ' Slots 24 to 27 are treated as opt-in: only a 1 shows the value, and any other
                ' digit, including 2 or higher, hides it.
                If laSecurity(24) = 1 Then  'gi_ELShowMarkup
                    Session("gi_ELShowMarkup") = True
                Else
                    Session("gi_ELShowMarkup") = False
                End If
                If laSecurity(25) = 1 Then  'gi_ELShowChargeAmount
                    Session("gi_ELShowChargeAmount") = True
                Else
                    Session("gi_ELShowChargeAmount") = False
                End If
                If laSecurity(26) = 1 Then  'gi_ELShowCostAmount
                    Session("gi_ELShowCostAmount") = True
                Else
                    Session("gi_ELShowCostAmount") = False
                End If
                If laSecurity(27) = 1 Then  'gi_ELShowCost
                    Session("gi_ELShowCost") = True
                Else
                    Session("gi_ELShowCost") = False
                End If
                ' Below five paid users, employee control is always skipped regardless of slot 22.
                ' Otherwise, CBool makes a 0 in slot 22 False and any other digit True.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giEL_SkipEmployeeControl") = True
                Else
                    Session("giEL_SkipEmployeeControl") = CBool(laSecurity(22))
                End If
                ' Response.End stops the request here, so a user without access only sees the
                ' message and no later page code runs.
                If Session("giAllowToUseEL") = False Then
                    Response.Write("<center><font face=Arial><b>You don't have VelroVio Permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                    Response.End()
                End If
            End If
        End If

    End Function


    ''' <summary>
    ''' Only the header row is handled; data and footer rows pass through unchanged.
    ''' </summary>
    Private Sub gridEL_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEL.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If Not e.Item.FindControl("chkSelectHeader") Is Nothing Then
                    ' The checkbox's rendered ClientID is passed in because the naming container
                    ' changes its client ID. The script receives it together with the row checkbox
                    ' ID chkSelected, the grid ID and the number 3.
                    CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" + CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID + "','chkSelected','gridEL',3)")
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Leaves the toolbar with only New enabled and the cover image shown. Each button's paired
    ''' link is set the same way, so the two stay in step.
    ''' </summary>
    Private Sub cmdCancelAll_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancelAll.Click
        ShowHideEditPanel(False)
        cmdUpdate.Enabled = False
        cmdDelete.Enabled = False
        cmdSave.Enabled = False
        lnkUpdate.Enabled = False
        lnkDelete.Enabled = False
        lnkSave.Enabled = False
        cmdNew.Enabled = True
        lnkNew.Enabled = True
        cmdCancelAll.Enabled = False
        lnkCancelAll.Enabled = False
        ImgCover.Visible = True
    End Sub

    ''' <summary>
    ''' Repeats the image-button handler step for step; any change made to one should be mirrored in
    ''' the other to keep both cancel paths identical.
    ''' </summary>
    Private Sub lnkCancelAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancelAll.Click
        ShowHideEditPanel(False)
        cmdUpdate.Enabled = False
        cmdDelete.Enabled = False
        cmdSave.Enabled = False
        lnkUpdate.Enabled = False
        lnkDelete.Enabled = False
        lnkSave.Enabled = False
        cmdNew.Enabled = True
        lnkNew.Enabled = True
        cmdCancelAll.Enabled = False
        lnkCancelAll.Enabled = False
        ImgCover.Visible = True
    End Sub

End Class
