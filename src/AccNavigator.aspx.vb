' Shows a navigator page with four image buttons that open tabs in the accounting explorer, once
' it confirms the session still belongs to the logged-in user. Every request first repeats that
' session check. The first load then sets two label captions from session values and attaches
' client-side click and hover scripts to the images. It finishes by applying per-module
' permissions from the session.
Partial Public Class AccNavigator
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing or different stored ID fails this test, so the page writes an expiry notice
        ' and Response.End stops all further processing.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        If IsPostBack = False Then

            lblPO.Text = Session("PurchaseOrder_CustomLabel")
            lblVB.Text = Session("VNDRCustonLabel") & " Bills"

            ' Each click passes OpenTabbedPage the explorer page, a page key and the id of the
            ' panel to show.
            imgPO.Attributes.Add("onclick", "javascript:OpenTabbedPage('AccExplorer.aspx','PurchaseOrder','pnlPO')")
            imgRI.Attributes.Add("onclick", "javascript:OpenTabbedPage('AccExplorer.aspx','ShowReceiveItems','pnlRI')")
            imgVB.Attributes.Add("onclick", "javascript:OpenTabbedPage('AccExplorer.aspx','frmVendorBills','pnlVB')")
            imgChartofAccounts.Attributes.Add("onclick", "javascript:OpenTabbedPage('AccExplorer.aspx','ChartofAccounts','pnlTabChartofAccounts')")

            ' Hovering swaps in the glow image and mouse-out restores the plain one, both through
            ' the same script function.
            imgVB.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/VendorBill_75x75_Glow.jpg')")
            imgVB.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/VendorBill_75x75.jpg')")
            imgPO.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/PO_75x75_Glow.jpg')")
            imgPO.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/PO_75x75.jpg')")
            imgRI.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/RI_75x75_Glow.jpg')")
            imgRI.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/RI_75x75.jpg')")
            imgChartofAccounts.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/ChartofAccounts_75x75_Glow.jpg')")
            imgChartofAccounts.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/ChartofAccounts_75x75.jpg')")

            Call fp_ImplementMainSecurity()

        End If

    End Sub

    Private Sub fp_ImplementMainSecurity()
        ' With security off, every control keeps its default enabled state.
        If Session("gb_SecurityOn") = False Then
            Exit Sub
        End If

        ' Each image and its label read one shared session flag, so a denied module disables both
        ' together.
        Me.imgChartofAccounts.Enabled = Session("MainSecurity_CHARTOFACCOUNTS")
        Me.lblChartofAccounts.Enabled = Session("MainSecurity_CHARTOFACCOUNTS")

        Me.imgPO.Enabled = Session("MainSecurity_PurchaseOrder")
        Me.lblPO.Enabled = Session("MainSecurity_PurchaseOrder")

        Me.imgRI.Enabled = Session("MainSecurity_ReceiveItems")
        Me.lblRI.Enabled = Session("MainSecurity_ReceiveItems")

        Me.imgVB.Enabled = Session("MainSecurity_VendorBill")
        Me.lblVB.Enabled = Session("MainSecurity_VendorBill")

    End Sub


End Class
