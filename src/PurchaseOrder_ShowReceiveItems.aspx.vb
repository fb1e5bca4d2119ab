' Lists active purchase orders that still have units to receive in a paged, sortable grid, and
' adds the fully received ones when the show-all box is ticked. Page_Load checks the session and
' the user's permissions, then binds the grid once; later postbacks from paging, sorting, the
' row-count list and the check box all rebind through fp_BindGridRI. Sort column and sort
' direction are kept in session state, so they carry over between postbacks. Each grid row opens
' the receive-items window for its order when clicked.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI.WebControls

Partial Class PurchaseOrder_ShowReceiveItems
    Inherits System.Web.UI.Page



    ''' <summary>
    ''' Sort direction kept in session so it survives postbacks; reads False when the key is
    ''' missing, so the first sort click yields True, which means ascending.
    ''' </summary>
    Private Property toggle As Boolean
        Get
            Return Session("toggle_ShowRecieveItems") IsNot Nothing AndAlso CBool(Session("toggle_ShowRecieveItems"))
        End Get
        Set(ByVal value As Boolean)
            Session("toggle_ShowRecieveItems") = value
        End Set
    End Property
    ''' <summary>
    ''' Per-request copy of the sort expression; the value that persists lives in
    ''' Session("sortfield_ShowRecieveItems").
    ''' </summary>
    Private sortfield As String = ""
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Any request whose stored session ID differs from the current one is ended here, before
        ' any grid or security work runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        If Not IsPostBack Then
            ' Security is checked before the first bind, so a user without access is stopped by
            ' Response.End and no data is queried.
            fp_CheckSecurityRI(Session("gs_UserID").ToString)
            fp_BindGridRI()
            Session("sortfield_ShowRecieveItems") = "VendorID"
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/accounting/recieve_purchase_order.htm',false)")
        End If
    End Sub

    ''' <summary>
    ''' PageNumber 0 and the default both reset the grid to its first page; any other value is used
    ''' directly as the zero-based page index.
    ''' </summary>
    Private Sub fp_BindGridRI(Optional ByVal PageNumber As Int32 = 0)
        Dim sqlstring As String = ""
        Dim strWhere As String = ""
        If PageNumber = 0 Then
            gridShowReceiveItems.CurrentPageIndex = 0
        Else
            gridShowReceiveItems.CurrentPageIndex = PageNumber
        End If

        ' Page size comes from the rows drop-down, so the value passed below for fetching matches
        ' what the grid shows.
        gridShowReceiveItems.PageSize = ddRows.SelectedValue

        ' Selects active orders that have at least one detail line not fully received, tagged
        ' Recieved = 0. A line with no receipt rows gets a NULL sum from the LEFT JOIN, so it
        ' counts as open. For example, Units 10 with receipts of 4 and 6 gives 0 and is closed,
        ' while Units 10 with no receipts gives NULL and is open.
        sqlstring = "SELECT PurchaseOrder.* , 0 as Recieved  FROM PurchaseOrder WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID IN  " & _
                                   "(SELECT PurchaseOrderDetail.POID  FROM PurchaseOrderDetail LEFT JOIN  " & _
                                   "(SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON " & _
                                   " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID   WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"
        ' Show-all appends the complement set, meaning active orders with no open line, tagged
        ' Recieved = 1, so the grid can colour them.
        If (chkShowAll.Checked = True) Then
            sqlstring &= " Union ALL "
            sqlstring &= "SELECT PurchaseOrder.*, 1 as Recieved  FROM PurchaseOrder WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID NOT IN  " & _
                                       "(SELECT PurchaseOrderDetail.POID  FROM PurchaseOrderDetail LEFT JOIN  " & _
                                       "(SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON " & _
                                       " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID   WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"
        End If
        ' The full result set is loaded once here only to count its rows. That count becomes the
        ' grid's virtual item count for custom paging.
        Dim RecCount As Integer = gf_GetDataTable2(Session("cnGlobal"), sqlstring).Rows.Count

        If Not IsNothing(RecCount) Or RecCount < 1 Then
            gridShowReceiveItems.VirtualItemCount = RecCount
        Else
            gridShowReceiveItems.VirtualItemCount = 1
        End If

        Dim dtSource As New DataTable
        ' Fetches the rows for the requested page, passing the page number and the drop-down page
        ' size.
        dtSource = gf_GetDataTable(Session("CnGlobal"), sqlstring, PageNumber, ddRows.SelectedValue, 1000, 0)
        Dim dv As DataView = dtSource.DefaultView
        ' Sorting is applied to the DataView of the rows already fetched, so it orders the rows
        ' within that data, not the whole query.
        If Session("sortfield_ShowRecieveItems") <> "" Then
            If toggle Then
                dv.Sort = Session("sortfield_ShowRecieveItems") & " ASC"
            Else
                dv.Sort = Session("sortfield_ShowRecieveItems") & " DESC"
            End If
        End If
        gridShowReceiveItems.DataSource = dv
        gridShowReceiveItems.DataBind()
    End Sub

  
    Protected Sub gridShowReceiveItems_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridShowReceiveItems.ItemDataBound
        ' Only data rows get the click handler; header, footer and pager rows are left unchanged.
        If (e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem) And Not e.Item.ItemType = ListItemType.Footer Then
            ' Clicking the first cell opens the receive window. It passes cell 2's text as the
            ' order number and the current show-all state.
            e.Item.Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=" & e.Item.Cells(2).Text & "&ParamchkShowAll=" & chkShowAll.Checked & "','ReceiveItems','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
            e.Item.Cells(0).Attributes.Add("onMouseOver", "this.style.cursor='hand'")
            ' Cell 4 carries the Recieved flag from the query; a 1 marks a fully received order,
            ' drawn in blue.
            If (e.Item.Cells(4).Text.Trim = "1") Then
                e.Item.ForeColor = Color.Blue
                e.Item.ToolTip = "Received Purchase Order"
            Else
                e.Item.ToolTip = "Receive Purchase Order"
            End If
        End If

    End Sub

    Protected Sub chkShowAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowAll.CheckedChanged
        ' Rebinding with the default page number returns the grid to its first page, because the
        ' row set has changed.
        fp_BindGridRI()
    End Sub

    Sub fp_CheckSecurityRI(ByVal UID As String)
        Dim bAryPermissions(7) As Byte
        Dim value As String
        Dim iTemp As Int16
        If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            value = gf_GetSecuritySettings(44, UID, Session("cnGlobal"), True)
            ' An empty slot between pipes counts as 1 (granted). For example, "|1||0|" becomes
            ' "|1|1|0|".
            value = value.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(value, 1) = "|" Then
                ' Drops the leading pipe and the last character. For example, "|1|0|1|" (length 7)
                ' becomes "1|0|1".
                value = Mid(value, 2, value.Length - 2)
            End If

            ' Steps over every other character so only the digits between pipes are read. "1|0|1"
            ' yields slots 0, 1 and 2 as 1, 0 and 1.
            For i As Int16 = 0 To CShort(Len(Trim(value)) - 1) Step 2
                Try
                    ' Sets a default of 1 first, so a character that fails CByte leaves the slot
                    ' granted; errors from slots past the array's end are swallowed.
                    bAryPermissions(iTemp) = CByte("1")
                Catch
                End Try
                Try
                    bAryPermissions(iTemp) = CByte(value.Substring(i, 1))
                Catch
                End Try
                iTemp += 1
            Next

            'There is no access, bounce them
            If bAryPermissions(5) = 0 Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write("<center><font face=Arial><b>You don't have WebSuite permissions to access this page<br>" & _
                               "Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If
        End If
    End Sub


    Protected Sub gridShowReceiveItems_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridShowReceiveItems.PageIndexChanged
        Try
            ' Any failure during rebinding is swallowed, so the grid is left as it was.
            gridShowReceiveItems.CurrentPageIndex = e.NewPageIndex
            fp_BindGridRI(gridShowReceiveItems.CurrentPageIndex)
        Catch
        End Try
    End Sub
    Protected Sub gridShowReceiveItems_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridShowReceiveItems.SortCommand
        Try
            ' Each sort click flips the direction, even when the same column is clicked again, and
            ' keeps the current page.
            sortfield = e.SortExpression
            Session("sortfield_ShowRecieveItems") = sortfield
            toggle = Not toggle
            fp_BindGridRI(gridShowReceiveItems.CurrentPageIndex)
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            ' A row-count change resets to the first page. The grid is rebound only when it
            ' currently has rows.
            gridShowReceiveItems.CurrentPageIndex = 0
            gridShowReceiveItems.PageSize = ddRows.SelectedValue
            If gridShowReceiveItems.Items.Count > 0 Then
                fp_BindGridRI(gridShowReceiveItems.CurrentPageIndex)
            Else
                Exit Sub
            End If
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' Print opens the report named "Open Purchase Orders"; lnkPrint does the same.
        gp_OpenReport("Open Purchase Orders", Session, Me.Page, True, False)

    End Sub
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Errors are ignored so the close script is always attempted; it calls LogoutNavigator on
        ' the client.
        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_ShowReceiveItems), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' Same close path as cmdClose, for the link version of the control.
        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_ShowReceiveItems), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ' Same report call as cmdPrint_Click.
        gp_OpenReport("Open Purchase Orders", Session, Me.Page, True, False)

    End Sub
End Class
