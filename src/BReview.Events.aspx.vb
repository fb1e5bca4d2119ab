' Event handlers for a billing review page that lists generated bills in a grid and lets the user
' inspect, print, write up and process them as single or joint invoices. On first load, settings
' are read through the session's OleDb connection into session keys and controls, then bills are
' generated and bound to the grid. Postbacks refresh, page, sort or select rows using the bill
' table kept in Session("dtBR") and sort state kept in session keys. Each image button has a
' matching link button that calls the same helper, and joint-invoice mode changes validation and
' blocks sorting.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.Control
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Globalization
Imports System.Threading
Imports System.Collections.Generic

Partial Public Class BReview
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Moves to the write-up page for the current bill. It needs both a selected grid row and a
    ''' project ID already in session; otherwise only a browser alert is registered. Display
    ''' settings are saved first so the grid can be restored when the user comes back through
    ''' Session("ReturnURL").
    ''' </summary>
    Private Sub fp_NavigateToWUDPage()
        ' Save grid display settings before navigating to the next page
        If (gridBR.SelectedIndex >= 0 And Not Session("BR_TEDProjectID") Is Nothing) Then
            fp_SaveDisplaySettings()

            Session("isJI") = False
            ' Clears joint-invoice edits by allocating a fresh 101 by 10 object array (indices 0
            ' to 100 and 0 to 9), so no earlier joint-invoice changes carry over.
            JI_ModifiedBill = New Object(100, 9) {}
            ' The date range is stored as strings built from the day, month and year dropdowns, so
            ' the write-up page reads the same period the user is reviewing.
            Session("BR_WUDDateFrom") = gf_ConvertDateToString(ddFromDay.SelectedValue, ddFromMonth.SelectedValue, ddFromYear.SelectedValue)
            Session("BR_WUDDateTo") = gf_ConvertDateToString(ddToDay.SelectedValue, ddToMonth.SelectedValue, ddToYear.SelectedValue)
            Session("ReturnURL") = "BReview.aspx"
            Me.MaintainScrollPositionOnPostBack = False
            ' Redirect ends this request, so nothing after it runs on this path.
            Response.Redirect("WriteUpPage.aspx")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.BReview), "Alert Message", "<script language=Javascript> alert('Nothing Selected.'); </script>")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request. The session check and per-request label and column setup always run,
    ''' while settings lookup, bill generation and client-script wiring happen only on the first
    ''' load.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Rejects requests whose stored ID no longer matches the current session ID. Response.End
        ' stops the page, so the user sees only the expiry message.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        ' The decimal-place count is placed in a hidden field, presumably for client-side
        ' formatting, on every request.
        txtDecPlaces.Value = Session("No_Decimals")

        gp_AddGlobalClientVar(Me.Page)

        If Not Page.IsPostBack Then

            fp_HideDetails()
            ' Security is read for the logged-in user before fp_HideFields and
            ' fp_ImplementSecurity run further down, which apply it to the controls.
            fp_GetBRSecurity(Session("gs_UserID").ToString)

            ' Initialize "Back To" :
            Session("ReturnURL") = "Billing/BReview.aspx"

            ' An empty last sort field means the first column click sorts ascending (see
            ' gridBR_SortCommand). The secondary grids get the same reset below.
            Session("BRLastSortField") = ""
            Session("BRLastSortOrder") = "DESC"

            ' Secondary grids
            Session("TDLastSortField") = ""
            Session("TDLastSortOrder") = "DESC"
            Session("EDLastSortField") = ""
            Session("EDLastSortOrder") = "DESC"
            Session("WUDLastSortField") = ""
            Session("WUDLastSortOrder") = "DESC"

            Dim strTmpVal As String
            ' The setting is read with a default of 0. CBool turns "0" into False and a non-zero
            ' numeric string into True, so a non-numeric value would raise a conversion error.
            strTmpVal = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CONTRACT_AMOUNT_TAX", 0, False, "")
            ' Kept in session as a Boolean for later invoice calculations, while the text box
            ' below receives the numeric form.
            Session("BR_INCLUDE_TAX_ON_INVOICE") = CBool(strTmpVal)

            ' just like timer/expense screens: populated text box will allow turning off of viewing the tax textbox
            txt_INCLUDE_TAX_ON_INVOICE.Text = CInt(strTmpVal)

            ' Can the user be allowed to update these boxes?
            Session("AutoCompleted") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, "")

            ' Tax ceilings come from settings with "0" as the default, then are reformatted below.
            txtMSTCeil.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_TAXES_MSTCEILING", "0", False, "")
            txtMETCeil.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_TAXES_METCEILING", "0", False, "")

            ' these are being shown on load, so we're parsing them here for formatting
            txtMSTCeil.Text = Decimal.Parse(Val(txtMSTCeil.Text), NumberStyles.Currency)
            ' Val keeps only the leading numeric part, so "1500abc" becomes 1500 and text with no
            ' number becomes 0. The result is then parsed as a currency decimal and written back
            ' for display.
            txtMETCeil.Text = Decimal.Parse(Val(txtMETCeil.Text), NumberStyles.Currency)

            ' Populate the View By combo.
            fp_FillViewByCombo()
            ' Runs after the View By combo is filled, so restored user choices can refer to its
            ' items.
            fp_GetLastUserInfo()

            txtminBillAmt.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_MINAMT", "0", False, "")

            Dim strBillingTo As String
            ' A billing-through setting other than empty or "0" pins the From date to 1 January
            ' 1980 and disables every From-date control, so only the To date limits the bill
            ' period.
            strBillingTo = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "BILLINGTHROUGH", "0", False, "")
            If strBillingTo.Trim <> "" And strBillingTo.Trim <> "0" Then
                ddFromMonth.Enabled = False
                ddFromMonth.Text = "1"
                ddFromDay.Enabled = False
                ddFromDay.Text = "1"
                ddFromYear.Enabled = False
                ddFromYear.Text = "1980"
                lnkFromNextDay.Enabled = False
                lnkFromPrevDay.Enabled = False
                lnkFromToday.Enabled = False
                ImgCalendar.Disabled = True
            End If

            ' Shows the last invoice number kept in session. ToString fails if that key is not
            ' set.
            lblInvNum.Text = Session("LastInvNum").ToString

            fp_HideFields()
            fp_ImplementSecurity()

            ' This is where different transactions from labor, units, etc are gathered into the table
            ' and also loads the deducted construct values
            fp_GenerateBills()
            ' Binding happens after fp_GenerateBills has built the bill data, so the grid shows
            ' the freshly generated rows.
            gridBR.DataBind()

            fp_ImplementCustomLabels()

            ' Set the labels accordingly.
            fp_ToggleLabels()
            ' Reorders the month and day dropdowns for each of the three date pickers.
            Call gp_SetDDmonthDDdayLocation(ddFromMonth, ddFromDay)
            Call gp_SetDDmonthDDdayLocation(ddToMonth, ddToDay)
            Call gp_SetDDmonthDDdayLocation(ddInvMonth, ddInvDay)

            AddControlAttributes()

        End If
        ' Column-chooser settings under the "BR" prefix are applied on postbacks too, so hidden
        ' columns stay hidden after each request.
        gp_SetColumnChooserSettings(Me.gridBR, Session, "BR")

        ' The service and expense tax labels and their tooltips take their captions from session
        ' on every request.
        Me.Label9.Text = Session("CMainServiceTax")
        Me.Label10.Text = Session("CMainExpenseTax")
        Me.Label9.ToolTip = Session("CMainServiceTax")
        Me.Label10.ToolTip = Session("CMainExpenseTax")

        ' Handle changes that need to be made on server side for joint invoices.
        If Page.IsPostBack AndAlso (chkJointInvoice.Checked And Session("isJI") = True) Then
            Call fp_handleJointInvChange()
        End If

    End Sub

    ''' <summary>
    ''' Wires client-side JavaScript handlers to the form controls. Called once on first load, since
    ''' attributes persist in view state. The script functions named here live in the page's client
    ''' script.
    ''' </summary>
    Private Sub AddControlAttributes()
        txtMemo.Attributes.Add("onblur", "javascript:MemoOnChange(this)")
        txtminBillAmt.Attributes.Add("onblur", "javascript:IsNumeric2(this)")

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/billing_and_payments/billing_review.htm',false)")
        txtDiscount.Attributes.Add("onchange", "javascript:BillEdited('txtDiscount')")
        txtDiscount.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMET.Attributes.Add("onchange", "javascript:BillEdited('txtMET')")
        txtMET.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMST.Attributes.Add("onchange", "javascript:BillEdited('txtMST')")
        txtMST.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtRetainer.Attributes.Add("onchange", "javascript:BillEdited('txtRetainer')")
        txtRetainer.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtNetBill.Attributes.Add("onchange", "javascript:BillEdited('txtNetBill')")
        txtNetBill.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtPerComplete.Attributes.Add("onchange", "javascript:BillEdited('txtPerComplete')")
        txtPerComplete.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtInvNo.Attributes.Add("onchange", "javascript:txtIsValidInvNo(this)")
        txtInvNo.Attributes.Add("onfocus", "javascript:Focused(this)")

        ' Blocking every keypress makes these boxes read-only in the browser while they remain
        ' enabled, so their values are still posted back.
        txtServiceAmt.Attributes.Add("onkeypress", "javascript:return false;")
        txtExpAmt.Attributes.Add("onkeypress", "javascript:return false;")
        txtContractAmt.Attributes.Add("onkeypress", "javascript:return false;")
        txtRetAvail.Attributes.Add("onkeypress", "javascript:return false;")
        txtClientRetAvail.Attributes.Add("onkeypress", "javascript:return false;")
        txtPONo.Attributes.Add("onkeypress", "javascript:return false;")

        ' The onchange handlers pass the control's own ID as a string, so the client script knows
        ' which bill field was edited.
        txtServiceAmt.Attributes.Add("onchange", "javascript:BillEdited('txtServiceAmt')")
        txtServiceAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExpAmt.Attributes.Add("onchange", "javascript:BillEdited('txtExpAmt')")
        txtExpAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtContractAmt.Attributes.Add("onchange", "javascript:BillEdited('txtContractAmt')")
        txtContractAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtRetAvail.Attributes.Add("onchange", "javascript:BillEdited('txtRetAvail')")
        txtRetAvail.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtClientRetAvail.Attributes.Add("onchange", "javascript:BillEdited('txtClientRetAvail')")
        txtClientRetAvail.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtPONo.Attributes.Add("onchange", "javascript:BillEdited('txtPONo')")
        txtPONo.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtFixedFee.Attributes.Add("onchange", "javascript:BillEdited('txtFixedFee')")
        txtFixedFee.Attributes.Add("onfocus", "javascript:Focused(this)")

        ' Each date part validates the whole day, month and year triple, so a change of month can
        ' correct an out-of-range day.
        ddFromDay.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromMonth.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromYear.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddToDay.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToMonth.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToYear.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddInvDay.Attributes.Add("onchange", "javascript:validateDates2('ddInvDay','ddInvMonth','ddInvYear')")
        ddInvMonth.Attributes.Add("onchange", "javascript:validateDates2('ddInvDay','ddInvMonth','ddInvYear')")
        ddInvYear.Attributes.Add("onchange", "javascript:validateDates2('ddInvDay','ddInvMonth','ddInvYear')")

        ' Today, next and previous links shift each date triple on the client without a postback.
        lnkFromToday.Attributes.Add("href", "javascript:ChangeDate2('ddFromDay','ddFromMonth','ddFromYear','today')")
        lnkFromNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddFromDay','ddFromMonth','ddFromYear','next')")
        lnkFromPrevDay.Attributes.Add("href", "javascript:ChangeDate2('ddFromDay','ddFromMonth','ddFromYear','previous')")
        lnkToToday.Attributes.Add("href", "javascript:ChangeDate2('ddToDay','ddToMonth','ddToYear','today')")
        lnkToNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddToDay','ddToMonth','ddToYear','next')")
        lnkToPrevDay.Attributes.Add("href", "javascript:ChangeDate2('ddToDay','ddToMonth','ddToYear','previous')")

        lnkInvToday.Attributes.Add("href", "javascript:ChangeDate2('ddInvDay','ddInvMonth','ddInvYear','today')")
        lnkInvNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddInvDay','ddInvMonth','ddInvYear','next')")
        lnkInvPrevDay.Attributes.Add("href", "javascript:ChangeDate2('ddInvDay','ddInvMonth','ddInvYear','previous')")


        ' Each button swaps between a glow image on hover and its normal image.
        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")
        cmdPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/printglow.gif')")
        cmdPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/print.gif')")
        cmdRefresh.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/refreshglow.gif')")
        cmdRefresh.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/refresh.gif')")
        cmdWriteUp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/WriteUpGlow.gif')")
        cmdWriteUp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/WriteUp.gif')")
        cmdTD.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/TimeDetailsGlow.gif')")
        cmdTD.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/TimeDetails.gif')")
        cmdProcess.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ProcessGlow.gif')")
        cmdProcess.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Process.gif')")
        ' The process button submits only if validateProcess returns true on the client.
        cmdProcess.Attributes.Add("onclick", "javascript:return validateProcess()")
        cmdDraft.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/DraftGlow.gif')")
        cmdDraft.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Draft.gif')")
        cmdExpDetails.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ExpenseDetailsGlow.gif')")
        cmdExpDetails.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/ExpenseDetails.gif')")

        LnkListFROM.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        LnkListFROM.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        LnkListTO.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        LnkListTO.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        LnkFinalPayment.Attributes.Add("href", "javascript:GetFinalBill()")

        ' The typed From and To values drive a match list by the View By choice. Browser
        ' autocomplete is turned off so it does not cover that list.
        txtFrom.Attributes.Add("onkeyup", "javascript:GetItemsBR(this,'cmbViewBy',event)")
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListboxBR('lstMatch','txtFrom')")
        txtTo.Attributes.Add("onkeyup", "javascript:GetItemsBR(this,'cmbViewBy',event)")
        txtTo.Attributes.Add("autocomplete", "off")
        txtTo.Attributes.Add("onblur", "javascript:hideListboxBR('lstMatch','txtTo')")
        ' The session value is placed inside the quoted script argument, so it reaches the client
        ' as a string.
        LnkListTO.Attributes.Add("onclick", "javascript:SetList('txtTo','cmbViewBy','" & Session("giBR_SkipEmployeeControl") & "')")
        LnkListFROM.Attributes.Add("onclick", "javascript:SetList('txtFrom','cmbViewBy','" & Session("giBR_SkipEmployeeControl") & "')")


    End Sub

    ''' <summary>
    ''' Changing what the range refers to (client, project, employee and so on) refills the From and
    ''' To lists and updates the matching labels.
    ''' </summary>
    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        ' Fill the View From and To Combo here based on selection.
        fp_FillFromToCombos()

        fp_ToggleLabels()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        ' Clears joint-invoice edits the same way as before navigating to the write-up page.
        JI_ModifiedBill = New Object(100, 9) {}
        If chkJointInvoice.Checked = False Then
            ' Blocks generation only when both fail: the combos lack a full selection and the text
            ' boxes lack a full pair. For example, with both combos selected, generation proceeds
            ' even if the text boxes are empty.
            If ((cmbFrom.SelectedIndex < 0 Or ToRangeCombo.SelectedIndex < 0) And (txtFrom.Text = "" Or txtTo.Text = "")) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.BReview), "Alert Message", "<script language=Javascript> alert('You must enter FROM & TO before generating bills.'); </script>")
                Exit Sub
            End If
        Else
            ' In joint mode only the From value, a client, is required, and the To controls are
            ' disabled because the range collapses to that one entry.
            If txtFrom.Text <> "" Then
                txtTo.Enabled = False
                LnkListTO.Enabled = False
                lblTo.Enabled = False
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.BReview), "Alert Message", "<script language=Javascript> alert('Please choose a ClientID.'); </script>")
                Exit Sub
            End If
        End If
        ' Resets the edited-entries marker before regenerating, so edits made against the old bill
        ' set do not carry over.
        Session("BR_ENTRIES_UPDATED") = ""
        fp_GenerateBills()
        fp_HideDetails()
        ' Unlike the link refresh, this path also saves display settings after regeneration.
        fp_SaveDisplaySettings()
        lblInvNum.Text = Session("LastInvNum").ToString

    End Sub

    Private Sub gridBR_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridBR.PageIndexChanged
        ' Selection is cleared around the rebind, so a row index from the old page does not point
        ' at a different bill on the new page.
        gridBR.CurrentPageIndex = e.NewPageIndex
        gridBR.SelectedIndex = -1
        BindGrid(gridBR, CType(Session("dtBR"), DataTable))
        gridBR.SelectedIndex = -1
    End Sub

    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        'Reset current page:
        gridBR.CurrentPageIndex = 0
        ' Page size comes from the dropdown value. The page index resets to 0 first, so the
        ' current page cannot be past the new page count.
        gridBR.PageSize = ddRows.SelectedValue
        gridBR.SelectedIndex = -1
        BindGrid(gridBR, CType(Session("dtBR"), DataTable))
    End Sub

    Private Sub gridBR_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridBR.SelectedIndexChanged

        ' Fills the detail controls from the chosen row, then shows them. The invoice label then
        ' copies the invoice number that the fill placed in txtInvNo.
        fp_FloodControls(gridBR.SelectedIndex)
        fp_ShowDetails()
        lblInvNum.Text = txtInvNo.Text

    End Sub

    ''' <summary>
    ''' Link and image process buttons share the same branch: joint or single invoice processing,
    ''' chosen by the checkbox.
    ''' </summary>
    Private Sub lnkProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkProcess.Click
        If chkJointInvoice.Checked Then
            fp_ProcessJointInv()
        Else
            fp_ProcessInvoice()
        End If

    End Sub

    Private Sub cmdProcess_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcess.Click
        If chkJointInvoice.Checked Then
            fp_ProcessJointInv()
        Else
            fp_ProcessInvoice()
        End If
    End Sub

    ' Draft Process
    Private Sub cmdDraft_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDraft.Click
        ' The draft flag is true only while the processing call runs and is reset afterwards, so
        ' later normal processing on this page instance is not treated as a draft.
        fbIsDraftInv = True
        If chkJointInvoice.Checked Then
            fp_ProcessJointInv()
        Else
            fp_ProcessInvoice()
        End If
        fbIsDraftInv = False
    End Sub

    Private Sub lnkDraft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDraft.Click
        fbIsDraftInv = True
        If chkJointInvoice.Checked Then
            fp_ProcessJointInv()
        Else
            fp_ProcessInvoice()
        End If
        fbIsDraftInv = False
    End Sub

    ''' <summary>
    ''' Switches the page between joint and normal invoice layouts according to the new checkbox
    ''' state.
    ''' </summary>
    Private Sub chkJointInvoice_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkJointInvoice.CheckedChanged
        fp_ToggleJointNormalInv(chkJointInvoice.Checked)
    End Sub

    ''' <summary>
    ''' Adds per-row client script when the grid binds. On Error Resume Next means a missing control
    ''' or failed cast in one row skips that statement and binding continues.
    ''' </summary>
    Private Sub gridBR_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridBR.ItemDataBound
        On Error Resume Next
        Select Case e.Item.ItemType
            Case ListItemType.EditItem, ListItemType.AlternatingItem, ListItemType.Item
                ' Rows without the joint checkbox get no joint wiring. The empty If branch is a
                ' not-null test written in reverse.
                If e.Item.FindControl("chkJoint") Is Nothing Then
                Else
                    ' Each row's joint invoice box and checkbox pass their own ClientID to the
                    ' client functions that copy joint invoice numbers across the selected rows.
                    CType(e.Item.FindControl("txtJInvNo"), WebControls.TextBox).Attributes.Add("onblur", "javascript: setSameJointInvNos('" & CType(e.Item.FindControl("txtJInvNo"), WebControls.TextBox).ClientID & "');")
                    CType(e.Item.FindControl("txtJInvNo"), WebControls.TextBox).Style.Add("width", "72px")
                    CType(e.Item.FindControl("chkJoint"), WebControls.CheckBox).Attributes.Add("onclick", "javascript: fillJointInvNos('" & CType(e.Item.FindControl("chkJoint"), WebControls.CheckBox).ClientID & "');")
                End If
                ' The project journal link is rewritten only for users allowed to update the
                ' review. Cell 4 supplies the project ID, and cell 0 with "{}" appended becomes
                ' the link ID, so the popup opens the journal for that bill.
                If Session("AllowUpdate_BR") = True Then
                    Dim lRequestedWriteup As String
                    lRequestedWriteup = e.Item.Cells(0).Text & "{}"
                    CType(e.Item.FindControl("lstProjJournal"), LinkButton).Attributes.Remove("href")
                    CType(e.Item.FindControl("lstProjJournal"), LinkButton).Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & e.Item.Cells(4).Text & "&jLinkID=" & lRequestedWriteup & "&JType=1','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=804,height=240,scrollbars=0,resizable=0');Nwnd.focus();")
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Image and link buttons for time and expense details share the same helpers.
    ''' </summary>
    Private Sub cmdTD_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTD.Click
        fp_ShowTimeDetails()
    End Sub

    Private Sub lnkTD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTD.Click
        fp_ShowTimeDetails()
    End Sub

    Private Sub cmdExpDetails_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdExpDetails.Click
        fp_ShowExpDetails()
    End Sub

    Private Sub lnkExpDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkExpDetails.Click
        fp_ShowExpDetails()
    End Sub

    Private Sub cmdWriteUp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdWriteUp.Click
        fp_NavigateToWUDPage()
    End Sub

    Private Sub chkFilters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        ' Refilling the range combos clears the typed From and To values, so they are saved and
        ' put back afterwards.
        Dim lToVal As String = txtTo.Text
        Dim lFromVal As String = txtFrom.Text
        fp_FillFromToCombos()
        txtTo.Text = lToVal
        txtFrom.Text = lFromVal
    End Sub

    Private Sub lnkFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkFilters.Click
        ' Initialize "Back To" :
        Session("ReturnURL") = "Billing/Breview.aspx"
        fp_SaveDisplaySettings()

        ' The filter page is picked by View By position: 0 is client, 1 is project, and 2 and 6
        ' are employee. Any other index leaves the page without redirecting.
        If cmbViewBy.SelectedIndex = 0 Then
            Response.Redirect("../FilterPageClient.aspx")

        ElseIf cmbViewBy.SelectedIndex = 1 Then
            Response.Redirect("../FilterPageProjectBI.aspx")

        ElseIf cmbViewBy.SelectedIndex = 2 Then
            Response.Redirect("../FilterPageEmployee.aspx")

        ElseIf cmbViewBy.SelectedIndex = 6 Then
            Response.Redirect("../FilterPageEmployee.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Sorting is disabled in joint-invoice mode, so row order is kept while bills are grouped.
    ''' </summary>
    Private Sub gridBR_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridBR.SortCommand
        ' When user clicks on the sort link.
        If chkJointInvoice.Checked Then
            Exit Sub   ' Don't allow sorting. just return
        End If
        Dim dsView As DataView = Nothing
        Try
            Dim strTempSrtStr As String

            ' Clicking the same column again flips the order. A new column always starts
            ' ascending. For example, clicking Amount gives "Amount ASC", and clicking it again
            ' gives "Amount DESC".
            If Session("BRLastSortField") = e.SortExpression.ToString Then
                If Session("BRLastSortOrder") = "ASC" Then
                    strTempSrtStr = e.SortExpression.ToString & " DESC"
                    Session("BRLastSortOrder") = "DESC"
                Else
                    strTempSrtStr = e.SortExpression.ToString & " ASC"
                    Session("BRLastSortOrder") = "ASC"
                End If
            Else
                strTempSrtStr = e.SortExpression.ToString & " ASC"
                Session("BRLastSortOrder") = "ASC"
            End If

            ' Sorts a view over the cached bill table, not the database, so no bills are
            ' regenerated.
            dsView = New DataView(Session("dtBR"))
            dsView.Sort = strTempSrtStr
            gridBR.DataSource = dsView
            gridBR.DataBind()
            ' The field is stored only after a successful bind, so a failed sort does not change
            ' which column counts as last sorted.
            Session("BRLastSortField") = e.SortExpression.ToString
            ' Reload the fields:
            fp_FloodControls(gridBR.SelectedIndex)
        Catch Ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.BReview), "Alert Message", "<script language=Javascript> alert('Unable to sort the bills.'); </script>")
        Finally
            dsView.Dispose()
        End Try
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click

        'print if selection is made or detail screen is on
        If gridBR.SelectedIndex < 0 And Session("BR_TEDProjectID") Is Nothing Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.BReview), "Alert Message", "<script language=Javascript> alert('No Bill is selected for printing.'); </script>")
            Exit Sub
        End If

        ' The report page uses this session key to know where the request came from.
        Session("CalledFrom") = "Billing\BReview.aspx"

        ' Opens the "BR" report using the current session state.
        gp_OpenReport("BR", Session, Me.Page, True, False)

    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        'print if selection is made or detail screen is on
        If gridBR.SelectedIndex < 0 And Session("BR_TEDProjectID") Is Nothing Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.BReview), "Alert Message", "<script language=Javascript> alert('No Bill is selected for printing.'); </script>")
            Exit Sub
        End If

        Session("CalledFrom") = "Billing\BReview.aspx"
        gp_OpenReport("BR", Session, Me.Page, True, False)
    End Sub

    Private Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click

        ' Same validation and regeneration as cmdRefresh_Click, except that display settings are
        ' not saved here.
        JI_ModifiedBill = New Object(100, 9) {}
        If chkJointInvoice.Checked = False Then
            If ((cmbFrom.SelectedIndex < 0 Or ToRangeCombo.SelectedIndex < 0) And (txtFrom.Text = "" Or txtTo.Text = "")) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.BReview), "Alert Message", "<script language=Javascript> alert('You must enter FROM & TO before generating bills.'); </script>")
                Exit Sub
            End If
        Else
            If txtFrom.Text <> "" Then
                txtTo.Enabled = False
                LnkListTO.Enabled = False
                lblTo.Enabled = False
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.BReview), "Alert Message", "<script language=Javascript> alert('Please choose a ClientID.'); </script>")
                Exit Sub
            End If
        End If
        Session("BR_ENTRIES_UPDATED") = ""
        fp_GenerateBills()
        fp_HideDetails()
        lblInvNum.Text = Session("LastInvNum").ToString
    End Sub

    Private Sub lnkWriteUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkWriteUp.Click
        fp_NavigateToWUDPage()
    End Sub

End Class
