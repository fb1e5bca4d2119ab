' Prepares the purchase order page on each request. A request is stopped with a message when the
' stored session ID does not match the current one. On first load the page fills its lists,
' applies the user's security, sets custom labels and rollover images, and enters new-entry mode.
' On every load it handles a pending clone request held in Session("NewPOCloneID") and replays
' filter state when Session("FromFilterPage") is set; these session keys carry state between this
' page and others.
Imports System.Web.UI
Imports System.Data.SQLClient
Imports System.Web.UI.WebControls

Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'The Web Form Designer requires the following declaration.

#End Region
#Region " Variable Declaration "
    ''' <summary>
    ''' Shared, so one value is held for every request and user in the application domain, not per
    ''' page instance.
    ''' </summary>
    Shared chkValidation As Object = 0
#End Region
#Region " Page Load "
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        '*********Detects Session is expired or not
        If Session("ID") <> Session.SessionID Then
            ' Response.End ends the request after the message, so none of the setup below runs for
            ' a mismatched or empty session ID.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        Session("SetShipToAddrs_AjxAttribs") = False
        gp_AddGlobalClientVar(Me.Page)

        If Not IsPostBack Then
            Me.Page.Title = Session("PurchaseOrder_CustomLabel") & ""
            ' Returning false from the client click handler stops the user from toggling this
            ' checkbox in the browser.
            chkdServiceOrExp.Attributes.Add("onclick", "javascript:return false;")
            fp_getUserSecurity_PurchaseOrder(Session("gs_UserID"))
            fp_fillCombos()
            fp_attribs()
            funFillTerms()
            fp_FillActExpItems()
            fp_FillAjaxControls()
            fp_FillPOAjaxDD()
            fp_FillProjectsForPoDetails("")
            fp_SetAjaxAttributes()
            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)
            Session("sortfield_PODetail") = "ProjectID"
            ' The mode is set to "new" before fp_NewMode runs.
            Session("OprsnMode") = "new"
            fp_NewMode()
            TxtAjxVendor.Focus()
            fp_SetCustomLabels()
            fp_SetRollOverImagesEffect()
            ' The PO number from the query string is copied into NewPOCloneID, which the block
            ' below consumes on this same request.
            If Request.QueryString("PONumberFrmVendorHistory") <> Nothing Then
                Session("NewPOCloneID") = Request.QueryString("PONumberFrmVendorHistory")
            End If
        End If
        ' Runs on postbacks too, so the hidden field always reflects the current session setting.
        txtDecPlaces.Value = Session("No_Decimals")
        If Session("NewPOCloneID") <> "" Then

            ' When the PO numbers for the clone cannot be loaded, the page falls back to new mode
            ' and clears the request. Exit Sub then skips the filter replay below for this
            ' request.
            If Not ff_GetPreviousPONOs(Session("NewPOCloneID")) Then
                TxtPONOAjx.Enabled = True
                TxtPONOAjx.Visible = True
                TxtBxAjxListPON.Visible = False
                Session("OprsnMode") = "new"
                fp_NewMode()
                Session("NewPOCloneID") = ""
                Exit Sub
            Else
                fp_ToggleShipToLabelText()
            End If
            ' After a successful load, Save and Clone follow the add-new permission while Update
            ' stays disabled.
            Session("OprsnMode") = ""
            cmdSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
            LnkSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            CmdClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
            LnkClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
            ' Cleared so later postbacks do not load the clone again.
            Session("NewPOCloneID") = ""
        End If
        ' Any exception raised in the filter replay is caught and ignored, so the page still
        ' renders.
        Try
            If Session("FromFilterPage") = True Then
                ' The handler is called with Nothing for both sender and e. The flag is reset
                ' afterwards, so the replay happens once per return from the filter page.
                chkFilters_CheckedChanged(Nothing, Nothing)
                Session("FromFilterPage") = False
                If Session("Control_ID") <> "" Then
                    ' Emits a startup script that puts focus back on the control whose ID was
                    ' stored in session, then clears that ID.
                    Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript>document.getElementById('" & Session("Control_ID") & "').focus();</script>")
                    Session("Control_ID") = ""
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each label falls back to a default when the custom session label is empty; for example, a
    ''' label of "Supplier" yields "Supplier ID". Column 4 of the grid gets the same text, and the
    ''' grid is then rebound.
    ''' </summary>
    Sub fp_SetCustomLabels()
        lblVendorID.Text = IIf(Session("VNDRCustonLabel") = "", "Vendor ID", Session("VNDRCustonLabel") & " ID")
        lblProjID.Text = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID", Session("gs_Project_CusLabels_0") & " ID")
        GridPODetail.Columns(4).HeaderText = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID", Session("gs_Project_CusLabels_0") & " ID")
        GridPODetail.DataBind()
        fp_ToggleShipToLabelText()
        FilterAct.Text = "Filters (" & Session("Activity_CustomLabel") & ")/"
        FilterExp.Text = "(" & Session("EC_CustomLabel") & ")"
    End Sub

    ''' <summary>
    ''' Each button gets a pair of client handlers that swap in the glow image on hover and restore
    ''' the plain image on exit. cmdCancel reuses the images of the New button.
    ''' </summary>
    Private Sub fp_SetRollOverImagesEffect()
        CmdClone.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/cloneGlow.gif')")
        CmdClone.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/clone.gif')")
        cmdNew.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/newGlow.gif')")
        cmdNew.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/new.gif')")
        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeGlow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")
        cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/saveGlow.gif')")
        cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/save.gif')")
        cmdUpdate.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/UpdateGlow.gif')")
        cmdUpdate.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Update.gif')")
        cmdCancel.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/newGlow.gif')")
        cmdCancel.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/new.gif')")
        cmdDelete.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/DeleteGlow.gif')")
        cmdDelete.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Delete.gif')")
        cmdPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/printGlow.gif')")
        cmdPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/print.gif')")
        cmdHelp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/helpGlow.gif')")
        cmdHelp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/help.gif')")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/accounting/purchase_order.htm',false)")
    End Sub
#End Region

End Class
