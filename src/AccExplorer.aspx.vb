' Checks that the request belongs to the logged-in session, then sets up four tab links whose
' client-side handlers load pages through showAccExplorerPages and swap panel backgrounds on
' hover. Labels come from session values, and a "tabname" request value can preselect a tab by
' registering a startup script through callJS.
Imports System.Web.UI

Partial Public Class AccExplorer
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch between the stored "ID" and the current session ID writes an expiry message
        ' and ends the response, so none of the setup below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        If Not IsPostBack Then
            lblVersion.Text = CStr(Session("ls_Version"))
            lnkPO.Text = CStr(Session("PurchaseOrder_CustomLabel"))
            ' A session value of "Supplier" gives the link text "Supplier Bill".
            lnkVB.Text = CStr(Session("VNDRCustonLabel") & " Bill")
            ' Each onclick returns the result of showAccExplorerPages, passing the link's ID and
            ' the page path to load.
            lnkCOA.Attributes.Add("onclick", "javascript:return showAccExplorerPages('lnkCOA','ChartofAccounts/ChartofAccounts.aspx')")
            lnkVB.Attributes.Add("onclick", "javascript:return showAccExplorerPages('lnkVB','VendorBills/frmVendorBills.aspx')")
            lnkRI.Attributes.Add("onclick", "javascript:return showAccExplorerPages('lnkRI','PurchaseOrder/ShowReceiveItems.aspx')")
            lnkPO.Attributes.Add("onclick", "javascript:return showAccExplorerPages('lnkPO','PurchaseOrder/PurchaseOrder.aspx')")

            ' Hover switches the matching panel to the highlight image, and mouse-out restores
            ' Tab2.jpg.
            lnkCOA.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlCOA','images/skins/slices-for-tabs_01.jpg')")
            lnkCOA.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlCOA','images/skins/Tab2.jpg')")

            lnkVB.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlVB','images/skins/slices-for-tabs_01.jpg')")
            lnkVB.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlVB','images/skins/Tab2.jpg')")

            lnkRI.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlRI','images/skins/slices-for-tabs_01.jpg')")
            lnkRI.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlRI','images/skins/Tab2.jpg')")

            lnkPO.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlPO','images/skins/slices-for-tabs_01.jpg')")
            lnkPO.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlPO','images/skins/Tab2.jpg')")

            lblCompany.Text = CStr(Session("gs_CoNameLoginInfo"))

            ' A missing or empty tabname skips preselection. Any unrecognised value opens Chart of
            ' Accounts, and "pnlRI", for example, opens ShowReceiveItems.aspx.
            If Request("tabname") <> "" Then
                Select Case Request("tabname")
                    Case "pnlVB"
                        callJS("lnkVB", "VendorBills/frmVendorBills.aspx")
                    Case "pnlRI"
                        callJS("lnkRI", "PurchaseOrder/ShowReceiveItems.aspx")
                    Case "pnlPO"
                        callJS("lnkPO", "PurchaseOrder/PurchaseOrder.aspx")
                    Case Else
                        callJS("lnkCOA", "ChartofAccounts/ChartofAccounts.aspx")
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' The script is registered under a fixed type and key, so only the first registration in a
    ''' request is emitted.
    ''' </summary>
    Private Sub callJS(ByVal objID As String, ByVal url As String)
        Dim jsStartupScript As String
        jsStartupScript = "<script language='javascript'>showAccExplorerPages('" & objID & "','" & url & "');</script>"
        Me.Page.ClientScript.RegisterStartupScript(GetType(System.Object), "SelectTabScript", jsStartupScript)
    End Sub

End Class
