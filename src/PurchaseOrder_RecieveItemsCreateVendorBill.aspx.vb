' Records goods received against a purchase order's lines and, when the create-bill box is ticked,
' also writes a vendor bill header plus one TimeEntry or ExpenseLog row per received line, all
' linked by one bill GUID. Page_Load checks the session and security, then loads the PO named in
' the query string through TxtBxAjxPON_TextChanged, fp_FillPurchaseOrder and fp_BindGrid. Saving
' goes either through the grid's Update command for one row or through fp_Save for every ticked
' row. Both call fp_GenerateBills first, which builds the adapters, the DataSet tables and
' VendorGuid that fp_AddNew2TE and fp_AddNew2EL then fill. The bill tables are written before the
' PurchaseOrderReceived rows. The PO id, sort field and sort direction live in session, while the
' DataSet, adapters and VendorGuid last only for one request.
Imports System.Web.UI.WebControls

Public Class PurchaseOrder_RecieveItemsCreateVendorBill
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Page of PO detail rows loaded by fp_BindGrid. It is filled and cleared within each call, so
    ''' nothing reads it between requests.
    ''' </summary>
    Dim dtPoDet As DataTable
    Dim lsTemp As String
    Dim dt As DataTable
    ''' <summary>
    ''' Untyped so it can hold the settings string first and the incremented number afterwards,
    ''' inside ff_getPONum.
    ''' </summary>
    Dim OldPNum
    Dim msg As String = ""
    ''' <summary>
    ''' Request-level copy of the sort expression. The value that survives postbacks is
    ''' Session("sortfield_PODetailRecieveItems").
    ''' </summary>
    Dim sortfield As String = ""
    ''' <summary>
    ''' Sort direction kept in session. A missing key reads as False, which fp_BindGrid turns into
    ''' DESC. On first load the grid therefore sorts "ProjectID DESC", and the first header click
    ''' flips it to ASC.
    ''' </summary>
    Private Property toggle As Boolean
        Get
            Return Session("toggle_PODetailRecieveItems") IsNot Nothing AndAlso CBool(Session("toggle_PODetailRecieveItems"))
        End Get
        Set(ByVal value As Boolean)
            Session("toggle_PODetailRecieveItems") = value
        End Set
    End Property
    ''' <summary>
    ''' A new DataSet each request. fp_GenerateBills adds table "VendorBill", fp_GetEL adds "EL" and
    ''' fp_GetTE adds "TE". The rows added to them are written through the three adapters below.
    ''' </summary>
    Dim dsVendorBill As New DataSet
    ''' <summary>
    ''' Created by fp_GetEL with a command builder attached, so Update can generate its INSERT. The
    ''' field stays Nothing until fp_GenerateBills has run in the same request.
    ''' </summary>
    Dim daExpenseLog As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Created by fp_GetTE with a command builder attached. Like the other adapters, it stays
    ''' Nothing unless fp_GenerateBills ran earlier in this request.
    ''' </summary>
    Dim daTimeEntry As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Created by fp_GenerateBills over an empty VendorBill result. It writes the single bill
    ''' header row.
    ''' </summary>
    Dim daVendorBill As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' The bill id of this request's save. fp_GenerateBills sets it, and the save paths reset it
    ''' to Nothing when they finish.
    ''' </summary>
    Dim VendorGuid As System.Guid
    ''' <summary>
    ''' Untyped holder for the vendor bill number while ff_getVBNum searches for a free one.
    ''' </summary>
    Dim OldVBNum
#Region "Page Load"

    ''' <summary>
    ''' Runs on every request. The session check comes first so that no security query or PO load
    ''' happens for an expired or foreign session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing or different Session("ID") writes the expiry message. Response.End then stops
        ' the request, so none of the lines below run.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)
        If Not IsPostBack Then
            ' Both security checks run before any PO data is loaded. fp_CheckSecurityRI can end
            ' the response, while fp_getUserSecurity_VBill only disables the bill checkbox.
            fp_CheckSecurityRI(Session("gs_UserID").ToString)
            fp_getUserSecurity_VBill(Session("gs_UserID").ToString)
            ' Loads and binds the PO from ParamPONumber. This bind happens before the sort field
            ' is reset below, so the first display uses whatever sort field the session already
            ' holds.
            fp_showFirstRecordOnlOad()
            GridPODetail.EditItemIndex = -1
            fp_fillCombos()
            fp_attribs()
            ' Builds the PO autocomplete list in session. Page_PreRender points the client lookup
            ' at that session key.
            fp_FillPOAjaxDD()
            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)
            Session("sortfield_PODetailRecieveItems") = "ProjectID"
            Session("OprsnModePORecieveItems") = "new"
            ' Defaults the receive date to today, and ff_ReceiveDate reads it back from these
            ' combos. SelectedValue only accepts a value present in the list, so the combos must
            ' hold plain numbers, with day five as "5".
            cmbDay.SelectedValue = System.DateTime.Today.Day()
            cmbMonth.SelectedValue = System.DateTime.Today.Month()
            cmbYear.SelectedValue = System.DateTime.Today.Year()
            fp_SetControlAttributes()
        End If
    End Sub
#End Region

#Region "Set Control Values"
    ''' <summary>
    ''' Wires the hover image swaps and the client behaviour of the PO list button and box. It runs
    ''' only on first load, because control attributes persist across postbacks in view state.
    ''' </summary>
    Sub fp_SetControlAttributes()
        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")
        cmdPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/printglow.gif')")
        cmdPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/print.gif')")
        cmdHelp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/helpglow.gif')")
        cmdHelp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/help.gif')")
        cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/saveglow.gif')")
        cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/save.gif')")
        cmdCancel.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/cancelglow.gif')")
        cmdCancel.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/cancel.gif')")
        ImgListPONOS.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListPONOS.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' Opens the PO picker window and sets HiddnDoPostBkPONO to 1. ParamchkShowAll is
        ' URL-encoded for the query string and then JavaScript-encoded for the single-quoted
        ' literal. A missing ParamchkShowAll makes ToString throw, so the page needs that key.
        ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false&ReceivePOS=true&ReceivePOSAll=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(Request.QueryString("ParamchkShowAll").ToString)) & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        ' When the hidden flag is 1, focus returning to the PO box posts back with the box as
        ' target. That lets the server load whatever PO number the box now holds.
        TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/accounting/recieve_items.htm',false);")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/accounting/recieve_items.htm',false);")
    End Sub
#End Region

#Region "Check User Security Role"



    ''' <summary>
    ''' Ends the response unless settings id 44 grants access, and disables printing when its print
    ''' flag is 0. When security is off, or the user id is SUPERVISOR in any case, nothing is
    ''' checked.
    ''' </summary>
    Sub fp_CheckSecurityRI(ByVal UID As String)
        Dim sSQL As String
        ' Holds eight flags, indices 0 to 7. Unfilled entries stay 0, so a settings string with
        ' fewer than six flags leaves index 5 at 0 and denies the page.
        Dim ArrRole(7) As Byte
        Dim sRole As String
        Dim i As Int16
        Dim k As Int16
        If Session("gb_SecurityOn") = True And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
            sSQL = gf_GetSecuritySettings(44, UID, Session("cnGlobal"), True)
            ' Fills empty fields with 1. One Replace skips overlapping matches, so "|||0|" becomes
            ' "|1||0|" after one pass and "|1|1|0|" after two; three passes cover up to three
            ' empty fields in a row.
            sSQL = sSQL.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Drops the first and last characters, assuming the string is wrapped in pipes:
            ' "|1|1|0|" becomes "1|1|0".
            If Left$(sSQL, 1) = "|" Then
                sSQL = Mid$(sSQL, 2, sSQL.Length() - 2)
            End If

            ' Stepping by 2 reads only the flag characters between the pipes, so "1|1|0" gives 1,
            ' 1 and 0. Each flag must be one character.
            For i = 0 To Len(Trim(sSQL)) - 1 Step 2
                Try
                    ' Presets the slot to 1 so that a non-numeric flag character leaves it
                    ' allowed. Index errors from more than eight flags are swallowed by both Try
                    ' blocks.
                    ArrRole(k) = "1"
                Catch
                End Try
                Try

                    ArrRole(k) = CByte(sSQL.Substring(i, 1))
                Catch
                End Try
                k = k + 1
            Next
            ' Flag index 5 is the page-access flag; 0 means the user may not open this page.
            If ArrRole(5) = 0 Then
                Page.MaintainScrollPositionOnPostBack = False
                Response.Write("<center><font face=Arial><b>You don't have WebSuite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If

            ' Flag index 4 controls printing; 0 disables both print controls.
            If ArrRole(4) = 0 Then
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
            End If

        End If
    End Sub
    ''' <summary>
    ''' Parses settings id 46 the same way as fp_CheckSecurityRI, but first presets all seven flags
    ''' to 1. Missing flags therefore allow access here rather than deny it. Page_Load discards the
    ''' Boolean result.
    ''' </summary>
    Private Function fp_getUserSecurity_VBill(ByVal UID As String) As Boolean
        Dim ArrRole(6) As Byte
        Dim sRole As String
        Dim i As Int16
        Dim k As Int16
        Dim sSQL As String
        Try
            For i = 0 To 6
                ArrRole(i) = "1"
            Next
            If Session("gb_SecurityOn") = True And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
                sSQL = gf_GetSecuritySettings(46, UID, Session("cnGlobal"), True)
                sSQL = sSQL.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left$(sSQL, 1) = "|" Then
                    sSQL = Mid$(sSQL, 2, sSQL.Length() - 2)
                End If

                For i = 0 To Len(Trim(sSQL)) - 1 Step 2
                    Try
                        ArrRole(k) = "1"
                    Catch
                    End Try
                    Try
                        ArrRole(k) = CByte(sSQL.Substring(i, 1))
                    Catch
                    End Try
                    k = k + 1
                Next
                ' Flag index 2 governs vendor bill creation; 0 disables the checkbox, so neither
                ' save path can create a bill.
                If ArrRole(2) = 0 Then
                    ChkBxCreateVndrBill.Enabled = False
                End If

            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
#End Region

#Region "Page Load"


    ''' <summary>
    ''' ParamPONumber must be present in the query string, because ToString on a missing key throws
    ''' and Page_Load has no Try around this call. The TextChanged handler is called directly, and
    ''' its sender and event arguments are unused.
    ''' </summary>
    Sub fp_showFirstRecordOnlOad()
        TxtBxAjxListPON.Text = Request.QueryString("ParamPONumber").ToString
        TxtBxAjxPON_TextChanged(Nothing, Nothing)

    End Sub


#End Region

#Region "Grid Functions"

    ''' <summary>
    ''' Binds one page of a PO's detail lines with a computed Amount column and a total. The count
    ''' query feeds VirtualItemCount, and sort and direction come from session. Callers pass the
    ''' POID and usually the grid's current page.
    ''' </summary>
    Public Sub fp_BindGrid(ByVal PPOID As Object, Optional ByVal PageNumber As Integer = 0)



        Dim sSQL As String = ""


        'gets the correct page if deleting the last record or if the first record and validates it
        If PageNumber = 0 Then
            GridPODetail.CurrentPageIndex = 0
        Else
            GridPODetail.CurrentPageIndex = PageNumber
        End If

        'calculate page size
        GridPODetail.PageSize = 10

        ' The count query must use the same join and filter as the data query below, so that
        ' VirtualItemCount matches the rows shown.
        Dim oCmd As New OleDb.OleDbCommand(ff_GetRICountQury(PPOID), Session("cnGlobal"))



        Dim iNumOfRecs As Integer = 0
        If Not IsDBNull(oCmd.ExecuteScalar()) Then
            iNumOfRecs = oCmd.ExecuteScalar()
        Else
            ' A DBNull count is treated as one item.
            iNumOfRecs = 1
        End If

        oCmd.Dispose()


        GridPODetail.VirtualItemCount = iNumOfRecs

        ' For the JET provider the POID is compared as a braced literal, so "ABC" becomes '{ABC}'.
        ' Other providers compare the bare string.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            sSQL = "SELECT PurchaseOrderDetail.*, myPurchaseOrderReceivedTable.ReceivedUnits "
            sSQL = sSQL & "FROM PurchaseOrderDetail LEFT JOIN "
            sSQL = sSQL & "(SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID "
            sSQL = sSQL & "FROM PurchaseOrderReceived "
            sSQL = sSQL & "GROUP BY PODetailID) AS myPurchaseOrderReceivedTable "
            sSQL = sSQL & "ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID "
            sSQL = sSQL & "where PurchaseOrderDetail.POID='{" & ff_SqlText(PPOID.ToString) & "}'  "
            ' Unless Show All is ticked, only lines with units outstanding are shown. Units 10
            ' with 4 received gives 6 and shows; 10 received gives 0 and hides. A line with no
            ' receipts gets a null ReceivedUnits from the LEFT JOIN, so the difference is null and
            ' the line shows.
            If Not chkShowAll.Checked Then
                sSQL &= " and ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0  or (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If
        Else
            sSQL = "SELECT PurchaseOrderDetail.*, myPurchaseOrderReceivedTable.ReceivedUnits "
            sSQL = sSQL & "FROM PurchaseOrderDetail LEFT JOIN "
            sSQL = sSQL & "(SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID "
            sSQL = sSQL & "FROM PurchaseOrderReceived "
            sSQL = sSQL & "GROUP BY PODetailID) AS myPurchaseOrderReceivedTable "
            sSQL = sSQL & "ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID "
            sSQL = sSQL & "where PurchaseOrderDetail.POID='" & ff_SqlText(PPOID.ToString) & "'  "
            If Not chkShowAll.Checked Then
                sSQL = sSQL & " AND ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0  or (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If
        End If
        Try


            dtPoDet = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSQL, PageNumber, 10, 5000, False)
            ''Amount

            Dim AmColName As String = "Units*Rate"
            ' Amount is a computed Double column equal to Units*Rate. The Try ignores an Add that
            ' fails, such as when the name is already present.
            Dim AmContName As New DataColumn("Amount", System.Type.GetType("System.Double"), AmColName)
            Try
                dtPoDet.Columns.Add(AmContName)
            Catch ex As Exception

            End Try
            ' The total covers only the rows loaded for this page. Rows of 2×5 and 3×1.5 give
            ' 14.5, shown as "Total: " plus 14.5 in the current culture's currency format.
            Session("TotAmtPORI") = 0
            For mI As Integer = 0 To dtPoDet.Rows.Count - 1
                Session("TotAmtPORI") += dtPoDet.Rows(mI).Item("Amount")
            Next
            lblAmount.Text = "Total: " & Format(Session("TotAmtPORI"), "C")
            Dim myDataView As DataView
            myDataView = dtPoDet.DefaultView
            ' Sorts by the session sort field, ascending when toggle is True and descending
            ' otherwise.
            If Session("sortfield_PODetailRecieveItems") <> "" Then
                If toggle Then
                    myDataView.Sort = Session("sortfield_PODetailRecieveItems") & " ASC"
                Else
                    myDataView.Sort = Session("sortfield_PODetailRecieveItems") & " DESC"
                End If
            End If
            GridPODetail.DataSource = myDataView
            GridPODetail.DataBind()
            Session("dv") = myDataView
            ' Runs after DataBind because the Amount labels exist only once items are created, and
            ' they hold raw numbers until then.
            fp_SetAmountTemplateCellValueFormat()
            ' The grid items were already built by DataBind, so emptying the table does not change
            ' what is displayed.
            dtPoDet.Clear()
        Catch ex As Exception
            Dim exstr As String
            exstr = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Builds the COUNT(*) query for one PO. It uses the same provider-specific POID literal and
    ''' the same Show All filter as fp_BindGrid, so any change to one must be made to the other.
    ''' </summary>
    Public Function ff_GetRICountQury(ByVal POID As String) As String
        Dim strPOInfoSQL As String = ""
        Try
            strPOInfoSQL = "SELECT COUNT(*)"
            strPOInfoSQL &= " FROM PurchaseOrderDetail LEFT JOIN (SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID FROM PurchaseOrderReceived "
            strPOInfoSQL &= " GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID"

            If UCase(Session("gs_DataProvider")) = "JET" Then
                strPOInfoSQL &= " WHERE PurchaseOrderDetail.POID='{" & ff_SqlText(POID) & "}' "
            Else
                strPOInfoSQL &= " WHERE PurchaseOrderDetail.POID='" & ff_SqlText(POID) & "' "
            End If
            If Not chkShowAll.Checked Then
                strPOInfoSQL &= " and ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0 or (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If

            Return strPOInfoSQL
        Catch ex As Exception
            Return "0"
        End Try

    End Function

    ''' <summary>
    ''' Rewrites each row's Amount label as currency, with Session("No_Decimals") digits after the
    ''' point: 14.5 with 2 gives 14.50 with the culture's symbol. The Try wraps the whole loop, so
    ''' the first label that fails to convert leaves the later rows unformatted.
    ''' </summary>
    Public Sub fp_SetAmountTemplateCellValueFormat()
        Try
            For mI As Integer = 0 To GridPODetail.Items.Count - 1
                CType(GridPODetail.Items(mI).FindControl("Amount"), Label).Text = FormatCurrency(CType(CType(GridPODetail.Items(mI).FindControl("Amount"), Label).Text.Trim, Double), Session("No_Decimals"))
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Discards unsaved entries by unticking both boxes and reloading the PO. Show All is cleared
    ''' before the rebind, so the reloaded grid lists outstanding lines only. An empty PO box does
    ''' nothing.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click, lnkCancel.Click
        ChkBxCreateVndrBill.Checked = False
        chkShowAll.Checked = False
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then
                Exit Sub
            End If
            fp_FillPurchaseOrder()
            fp_isAddNewMode("D")
            cmbShipTo.Enabled = False
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), GridPODetail.CurrentPageIndex)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' A blank PO number only raises a client alert. Otherwise fp_FillPurchaseOrder loads the
    ''' header and binds the grid, and the grid is bound again after fp_isAddNewMode from the same
    ''' session POID.
    ''' </summary>
    Protected Sub TxtBxAjxPON_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> alert('PONumber cannot be left blank.'); </script>")
                Exit Sub
            Else
                fp_FillPurchaseOrder()
                fp_isAddNewMode("D")
                fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), GridPODetail.CurrentPageIndex)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Leaves edit mode and rebinds. The POID is looked up again from the PO number; the IIf yields
    ''' the box text in both branches.
    ''' </summary>
    Protected Sub GridPODetail_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.CancelCommand
        GridPODetail.EditItemIndex = -1
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & ff_SqlText(IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text)) & "'", Session("cnGlobal")), GridPODetail.CurrentPageIndex)
        VendorGuid = Nothing
    End Sub
    ''' <summary>
    ''' Setting EditItemIndex and then rebinding is what makes the edit template render.
    ''' ItemDataBound then focuses that row's units box.
    ''' </summary>
    Protected Sub GridPODetail_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.EditCommand
        GridPODetail.EditItemIndex = e.Item.ItemIndex
        GridPODetail.SelectedIndex = e.Item.ItemIndex
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & ff_SqlText(IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text)) & "'", Session("cnGlobal")), GridPODetail.CurrentPageIndex)
    End Sub

#End Region

#Region "Add New Mode"
    Public Sub fp_NewMode()
        fp_isAddNewMode("E")
    End Sub
    ''' <summary>
    ''' "E" clears the form to enter a new PO, and "D" only locks the ship-to combo. Any other value
    ''' does nothing.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)

        Select Case sAction
            Case "E"
                lblAmount.Text = "Total Amount:0.0"
                TxtAjxVendor.Focus()
                TxtAjxVendor.ReadOnly = False
                TxtAjxVendor.Text = ""
                txtShipToAjx.Text = ""
                txtShipAddress.Text = ""
                cmbShipTo.SelectedIndex = 0
                cmbDay.SelectedValue = System.DateTime.Today.Day()
                cmbMonth.SelectedValue = System.DateTime.Today.Month()
                cmbYear.SelectedValue = System.DateTime.Today.Year()
                ' A string used as a data source enumerates its characters, so an empty string
                ' binds zero rows and blanks the grid.
                GridPODetail.DataSource = ""
                GridPODetail.DataBind()
            Case "D"
                cmbShipTo.Enabled = False
        End Select
    End Sub
#End Region

#Region "Fill Combos"

    ''' <summary>
    ''' Fills the ship-to combo with four options whose values 0 to 3 are in list order. Because of
    ''' that order, fp_FillPurchaseOrder can set SelectedIndex straight from
    ''' PurchaseOrder.ShipToType.
    ''' </summary>
    Private Sub fp_fillCombos()
        Dim aShipto(3) As String
        Dim dt As New DataTable
        dt.Columns.Add("ShipTo", System.Type.GetType("System.String"))
        dt.Columns.Add("Val", System.Type.GetType("System.Int16"))
        Dim dtRow As DataRow


        dtRow = dt.NewRow()
        dtRow("Val") = 0
        dtRow("ShipTo") = Session("Client_CustomLabel") & " Address"
        dt.Rows.Add(dtRow)

        dtRow = dt.NewRow()
        dtRow("Val") = 1
        dtRow("ShipTo") = Session("ClientCon_CustomLabel") & " Address"
        dt.Rows.Add(dtRow)

        dtRow = dt.NewRow()
        dtRow("Val") = 2
        dtRow("ShipTo") = Session("gs_Project_CusLabels_0") & " Address"
        dt.Rows.Add(dtRow)

        dtRow = dt.NewRow()
        dtRow("Val") = 3
        dtRow("ShipTo") = "Custom Address"
        dt.Rows.Add(dtRow)

        cmbShipTo.DataValueField = "Val"
        cmbShipTo.DataSource = dt
        cmbShipTo.DataBind()

    End Sub

#End Region

#Region "Set Attributes"
    Public Sub fp_attribs()

    End Sub
#End Region

#Region "Find PO Number"

    ''' <summary>
    ''' Caches, in Session("POIDRecieveItemsTableAjax"), "PONumber |. VendorID" strings for active
    ''' POs that have at least one line outstanding or never received. The client autocomplete reads
    ''' this list.
    ''' </summary>
    Public Sub fp_FillPOAjaxDD()
        Try

            Dim strPOInfoSQL As String = "SELECT PONumber + ' |. ' + VendorID as ID FROM PurchaseOrder " & _
                                         "WHERE PurchaseOrder.IsInActive=0 " & _
                                         "and PurchaseOrder.POID IN " & _
                                            " (SELECT PurchaseOrderDetail.POID " & _
                                             " FROM PurchaseOrderDetail LEFT JOIN " & _
                                             " (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID " & _
                                             "FROM PurchaseOrderReceived " & _
                                             "GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON " & _
                                              " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  " & _
                                             " WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"

            ' With ParamchkShowAll exactly "True", the query adds active POs that have no such
            ' line, so every active PO is listed. UNION removes duplicates.
            If Request.QueryString("ParamchkShowAll").ToString = "True" Then
                strPOInfoSQL &= " Union "
                strPOInfoSQL &= "SELECT PONumber + ' |. ' + VendorID as ID FROM PurchaseOrder " & _
                                         "WHERE PurchaseOrder.IsInActive=0 " & _
                                         "and PurchaseOrder.POID NOT IN " & _
                                            " (SELECT PurchaseOrderDetail.POID " & _
                                             " FROM PurchaseOrderDetail LEFT JOIN " & _
                                             " (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID " & _
                                             "FROM PurchaseOrderReceived " & _
                                             "GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON " & _
                                              " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  " & _
                                             " WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"

            End If
            ' "CnGlobal" reaches the same entry as "cnGlobal", because ASP.NET session keys are
            ' case-insensitive.
            Dim dt As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), strPOInfoSQL, 1, 50, 1000, True)
            Session("POIDRecieveItemsTableAjax") = dt

        Catch ex As Exception

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Blanks the header fields. fp_FillPurchaseOrder calls it first, so a PO number that matches
    ''' nothing leaves the header empty.
    ''' </summary>
    Public Sub fp_ClearPurchaseOrder()

        TxtAjxVendor.Text = ""
        cmbShipTo.SelectedIndex = 0
        txtShipToAjx.Text = ""
        txtShipAddress.Text = ""

    End Sub
    ''' <summary>
    ''' Resolves the typed PO number to a POID, keeps it in session for later binds, fills the
    ''' vendor and ship-to fields from the PurchaseOrder row and binds the detail grid. Any
    ''' exception empties the grid instead.
    ''' </summary>
    Public Sub fp_FillPurchaseOrder()

        Dim sSQL As String
        Dim sShipToID As String
        Dim sShipToAdd As String

        Dim rdr As OleDb.OleDbDataReader = Nothing
        Dim cmd As OleDb.OleDbCommand = Nothing

        Dim DefaultClientName As String = String.Empty
        Dim strShipTo As String = String.Empty
        Dim DefaultPaymentTerms As String = String.Empty
        Dim DefaultTaxRate As String = String.Empty

        fp_ClearPurchaseOrder()
        Try
            ' Every later bind, cancel and reload reads Session("POIDFromAjxListPORecieveItems"),
            ' which is set here.
            Session("POIDFromAjxListPORecieveItems") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & ff_SqlText(TxtBxAjxListPON.Text) & "'", Session("cnGlobal")).ToString

            ' The default form uses an ODBC-style GUID escape. When the provider is "SQL" it is
            ' replaced by a quoted, braced string.
            sSQL = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & ff_SqlText(Session("POIDFromAjxListPORecieveItems")) & "}};"
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = "SELECT * FROM PurchaseOrder WHERE POID = '{" & ff_SqlText(Session("POIDFromAjxListPORecieveItems")) & "}';"

            End If

            cmd = New OleDb.OleDbCommand(sSQL, Session("cnGlobal"))
            rdr = cmd.ExecuteReader

            While rdr.Read()

                TxtAjxVendor.Text = rdr("VendorID")
                TxtAjxVendor.ReadOnly = True

                ' ShipToType selects the combo item directly, which relies on fp_fillCombos
                ' listing values 0 to 3 in order.
                cmbShipTo.SelectedIndex = rdr("ShipToType")
                cmbShipTo.Enabled = False
                txtShipAddress.Text = rdr("ShipToAddress")


                ' Types 0, 1 and 2 show the client, contact or project id, with the matching
                ' session label. Concatenating with "" turns a DBNull id into an empty string. For
                ' type 3 no branch matches, so the ship-to box keeps the blank set by
                ' fp_ClearPurchaseOrder.
                If rdr("ShipToType") = 0 Then
                    txtShipToAjx.Text = rdr("ClientID") & ""
                    lblShipTo.Text = Session("Client_CustomLabel") & " ID"
                ElseIf rdr("ShipToType") = 1 Then
                    txtShipToAjx.Text = rdr("CliConID") & ""
                    lblShipTo.Text = Session("ClientCon_CustomLabel")
                ElseIf rdr("ShipToType") = 2 Then
                    txtShipToAjx.Text = rdr("ProjectID") & ""
                    lblShipTo.Text = Session("gs_Project_CusLabels_0") & " ID"
                ElseIf cmbShipTo.SelectedIndex = 4 Then
                    txtShipToAjx.Text = ""
                    lblShipTo.Text = ""
                End If

                Session("ls_PODateRI") = rdr("PODATE")
            End While
            ' Records the edit and detail modes in session for code that reads these keys.
            Session("POMODERI") = "EDIT"
            Session("PODETAILMODERCVITEMS") = "NEW"
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), GridPODetail.CurrentPageIndex)
            rdr.Close()
            rdr = Nothing

        Catch ex As Exception
            GridPODetail.DataSource = ""
            GridPODetail.DataBind()
        Finally
            ' Closes the reader when an exception skipped the close in the Try block.
            If rdr IsNot Nothing Then
                rdr.Close()
                rdr = Nothing
            End If
            cmd = Nothing
            sSQL = Nothing
            sShipToID = Nothing
            sShipToAdd = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Runs on every request. It sets the same attribute keys again and gives GetItems the session
    ''' key that holds the PO list built by fp_FillPOAjaxDD.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Me.TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POIDRecieveItemsTableAjax',true)")
        Me.TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','TxtBxAjxPON')")
        Me.TxtBxAjxListPON.Attributes.Add("autocomplete", "off")
    End Sub

#End Region

#Region "Grid Events"


    ''' <summary>
    ''' Sets up each row's units box according to mode. The edit row gets focus and an onblur
    ''' handler. In single-row mode (CheckBox1 off) every other row's box is set to 0. In multi-row
    ''' mode the first row is focused and typing ticks the row's apply box.
    ''' </summary>
    Protected Sub GridPODetail_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPODetail.ItemDataBound

        If e.Item.ItemType = ListItemType.EditItem Then

            If Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) Then
                CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Focus()
            End If
            ' The edit branch assumes the edit template contains TxtBxunitsRcvd, because the With
            ' block uses it without a null check.
            With CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)
                .Attributes.Add("onblur", "javascript:OnReceivedUnits_Changed(this)")
            End With
        ElseIf Not CheckBox1.Checked And Not e.Item.ItemType = ListItemType.EditItem Then

            ' Header and footer items have no units box, which is why FindControl is checked for
            ' Nothing here.
            If (Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox))) Then


                CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text = 0
            End If
        ElseIf CheckBox1.Checked And Not e.Item.ItemType = ListItemType.EditItem Then
            If (Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox))) Then

                If e.Item.ItemIndex = 0 Then
                    CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Focus()

                End If
                With CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)
                    .Attributes.Add("onblur", "javascript:OnReceivedUnits_Changed(this)")
                    Dim sChkbx As String = CType(e.Item.FindControl("ChckApply"), CheckBox).ClientID
                    ' Typing in the units box ticks the row's ChckApply, and fp_Save only saves
                    ' rows whose apply box is ticked.
                    .Attributes.Add("onkeyup", "javascript:document.getElementById('" + sChkbx + "').checked=true;")


                End With
            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns the receive date through gf_ConvertDateToString and also stores its parts in
    ''' session. A placeholder such as "MM", or any empty combo text, makes the whole date today.
    ''' Callers convert the result with CType to Date, so it must parse in the current culture.
    ''' </summary>
    Public Function ff_ReceiveDate() As String
        If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
            Session("PORIDateDay") = System.DateTime.Today.Day()
            Session("PORIDateMonth") = System.DateTime.Today.Month()
            Session("PORIDateYear") = System.DateTime.Today.Year()
        Else
            Session("PORIDateDay") = cmbDay.SelectedValue
            Session("PORIDateMonth") = cmbMonth.SelectedValue
            Session("PORIDateYear") = cmbYear.SelectedValue
        End If
        Return gf_ConvertDateToString(Session("PORIDateDay"), Session("PORIDateMonth"), Session("PORIDateYear"))
    End Function

    ''' <summary>
    ''' Saves the single row being edited. The bill rows are built first so that VendorGuid exists,
    ''' then the received row is added, the bill tables are written, and the received row is
    ''' inserted last. A blank units box exits without writing anything.
    ''' </summary>
    Protected Sub GridPODetail_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.UpdateCommand

        Dim dt As New DataTable
        Try
            If Trim(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text) = "" Then
                Exit Sub
            End If

            If ChkBxCreateVndrBill.Checked = True Then

                fp_GenerateBills()

            End If

            ' The condition 1=2 returns no rows but loads the column schema, so NewRow has every
            ' column. The command builder then supplies the INSERT used by Update.
            Dim sSQL1 As String = "SELECT * FROM PurchaseOrderReceived WHERE 1=2;"
            Dim da As New OleDb.OleDbDataAdapter(sSQL1, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            Dim cb As New OleDb.OleDbCommandBuilder(da)
            da.Fill(dt)
            Dim dtRow As DataRow
            dtRow = dt.NewRow

            Dim gTmpID As System.Guid
            gTmpID = System.Guid.NewGuid()
            dtRow("POReceiveID") = gTmpID
            dtRow("PODetailID") = CType(e.Item.FindControl("PODetailID"), Label).Text
            dtRow("UnitsReceived") = CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text
            dtRow("DateReceived") = CType(ff_ReceiveDate(), Date)
            dtRow("LastUpdated") = System.DateTime.UtcNow

            ' Links the received row to the bill header and adds a TimeEntry row when
            ' ChckBxSrvcExp is ticked, or an ExpenseLog row otherwise.
            If ChkBxCreateVndrBill.Checked = True Then
                dtRow("VendorBillID") = VendorGuid
                If CType(e.Item.FindControl("ChckBxSrvcExp"), CheckBox).Checked Then
                    fp_AddNew2TE(e.Item)
                Else
                    fp_AddNew2EL(e.Item)
                End If
            End If


            ' The VendorBill header is written before the EL and TE rows that carry its id.
            If ChkBxCreateVndrBill.Checked = True Then
                daVendorBill.Update(dsVendorBill.Tables("VendorBill"))
                daExpenseLog.Update(dsVendorBill.Tables("EL"))
                daTimeEntry.Update(dsVendorBill.Tables("TE"))
            End If

            dt.Rows.Add(dtRow)
            da.Update(dt)
            GridPODetail.EditItemIndex = -1

            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & ff_SqlText(IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text)) & "'", Session("cnGlobal")), GridPODetail.CurrentPageIndex)
            fp_FillPOAjaxDD()
            ' An empty grid means no line on this PO remains outstanding under the current filter,
            ' so the PO box and header are cleared.
            If GridPODetail.Items.Count = 0 Then
                TxtBxAjxListPON.Text = ""
                fp_ClearControls()
            End If


        Catch ex As Exception

        Finally
            ' Runs even when the save fails, so the next save starts without a bill id.
            VendorGuid = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Prepares one bill for this request. It loads the empty VendorBill schema with an
    ''' INSERT-capable adapter, makes the new VendorGuid, builds the EL and TE tables and adds the
    ''' header row. It must run before fp_AddNew2TE, fp_AddNew2EL and the adapter updates. Failures
    ''' are swallowed.
    ''' </summary>
    Private Sub fp_GenerateBills()
        Dim sSQL As String
        sSQL = "SELECT VendorBill.* FROM VendorBill where 1=2"
        Try

            daVendorBill = New OleDb.OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            daVendorBill.Fill(dsVendorBill, "VendorBill")
            ' The builder only has to exist before Update is called, so attaching it after Fill
            ' still generates the INSERT.
            Dim cb As New OleDb.OleDbCommandBuilder(daVendorBill)
            ' This one GUID goes on the bill header, each TE and EL row and each received row
            ' written in the same save.
            VendorGuid = System.Guid.NewGuid()

            fp_GetEL()
            fp_GetTE()

            fp_AddinVendorBillTable()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads the empty ExpenseLog schema as table "EL" and attaches a builder for its INSERT. Only
    ''' the listed columns exist in that table, so fp_AddNew2EL setting any other column throws
    ''' inside its Try and drops that row.
    ''' </summary>
    Private Sub fp_GetEL()
        Dim sSQL As String
        Try
            sSQL = "SELECT ELID, ProjectID, EmployeeID, ExpID, "
            sSQL &= " ELDescription, ELCost, ELBillable, ELChgAmt, ELDate, "
            sSQL &= " ELUnits, isSub, ApprovalStatus, ApprovedBy, VendorBillID, "
            sSQL &= " Reimbursable,"
            sSQL &= " ELMarkup, "
            sSQL &= " Other1, Other2, Other3,"
            sSQL &= " ELXtra ,"
            sSQL &= " ExpType, ELPosted,ELMemo,ELMemoFlag, ELBilled, LastUpdated,CreatedOn,ELTax1, ELTax2, ELTax3 FROM ExpenseLog WHERE 1=2;"
            daExpenseLog = New OleDb.OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            daExpenseLog.Fill(dsVendorBill, "EL")

            Dim cb As New OleDb.OleDbCommandBuilder(daExpenseLog)
        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Loads the empty TimeEntry schema as table "TE" and attaches a builder. Only the listed
    ''' columns can be set by fp_AddNew2TE.
    ''' </summary>
    Private Sub fp_GetTE()
        Dim sSQL As String
        Try
            sSQL = "SELECT TimeEntry.TEID, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ProjectName, "
            sSQL &= " TimeEntry.ActivityID,TimeEntry.TETax1,TimeEntry.TETax2,TimeEntry.TETax3, TimeEntry.TEHours, TimeEntry.TEDescription, TimeEntry.TEDate, "
            sSQL &= " TimeEntry.TEBill, TimeEntry.TEBillRate, TimeEntry.TECostRate, TimeEntry.aHours, "
            sSQL &= " TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3,"
            sSQL &= " TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus, TimeEntry.VendorBillID, TimeEntry.isSub, "
            sSQL &= " TimeEntry.TEPosted,TimeEntry.TEMemo, TimeEntry.TEMemoExists, TimeEntry.TEBillStatus, "
            sSQL &= " TimeEntry.LastUpdated,TimeEntry.TEXtraWork,CreatedOn,TimeEntry.TETaxFlag FROM TimeEntry WHERE 1=2;"


            daTimeEntry = New OleDb.OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            daTimeEntry.Fill(dsVendorBill, "TE")

            Dim cb As New OleDb.OleDbCommandBuilder(daTimeEntry)
        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Adds the one header row for this save. The bill number comes from ff_getVBNum, the bill and
    ''' due dates are both the receive date, and the vendor is the PO's vendor.
    ''' </summary>
    Private Sub fp_AddinVendorBillTable()
        Try
            Dim drTmp As DataRow
            drTmp = dsVendorBill.Tables("VendorBill").NewRow

            drTmp("VendorBillID") = VendorGuid
            drTmp("BillNumber") = ff_getVBNum()
            drTmp("BillDate") = CType(ff_ReceiveDate(), Date)
            drTmp("VendorID") = TxtAjxVendor.Text
            drTmp("BillDueDate") = CType(ff_ReceiveDate(), Date)
            drTmp("LastUpdated") = System.DateTime.UtcNow

            dsVendorBill.Tables("VendorBill").Rows.Add(drTmp)
        Catch ex As Exception

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Finds the next free PO number. With no LASTPONUM stored it writes 1000 and starts at 1001;
    ''' otherwise it starts at the stored value plus one. If "1005" is stored and POs 1006 and 1007
    ''' exist, it returns 1008.
    ''' </summary>
    Private Function ff_getPONum() As String
        OldPNum = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTPONUM", " ", False, "")
        If OldPNum Is String.Empty Then
            OldPNum = 1000
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTPONUM", CStr(OldPNum), False, "")

            OldPNum = OldPNum + 1
        Else
            OldPNum = CInt(OldPNum) + 1
        End If

        Dim strIDSQL As String
        Dim oCmd As Object

        'finds next available pnumber
        Do
            strIDSQL = "Select Count(*) from PurchaseOrder where PONumber='" & OldPNum.ToString & "'"
            oCmd = gf_ExecuteQueryScalar(strIDSQL, Session("cnGlobal"))

            ' An empty or zero count means no PO uses this number yet.
            If oCmd.ToString = "" Or oCmd.ToString = "0" Then
                Exit Do
            Else
                OldPNum = CInt(OldPNum) + 1
            End If

        Loop

        Return OldPNum
    End Function

    ''' <summary>
    ''' Finds the next free bill number. Unlike ff_getPONum, when no LASTVBNUM is stored it writes
    ''' 1000 and tests 1000 itself. With "1000" stored and bill 1001 taken, it returns 1002.
    ''' </summary>
    Private Function ff_getVBNum() As String
        OldVBNum = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTVBNUM", " ", False, "")
        If OldVBNum Is String.Empty Then
            OldVBNum = 1000
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTVBNUM", CStr(OldVBNum), False, "")
        Else
            OldVBNum = CInt(OldVBNum) + 1
        End If

        Dim strIDSQL As String
        Dim oCmd As Object

        'finds next available vbillnumber
        Do
            strIDSQL = "Select Count(*) from VendorBill where BillNumber='" & OldVBNum.ToString & "'"
            oCmd = gf_ExecuteQueryScalar(strIDSQL, Session("cnGlobal"))

            If oCmd.ToString = "" Or oCmd.ToString = "0" Then
                Exit Do
            Else
                OldVBNum = CInt(OldVBNum) + 1
            End If

        Loop

        Return OldVBNum
    End Function

    ''' <summary>
    ''' Reads a single value. The field, table and key column names go into the SQL as given, and
    ''' only the value is quote-escaped, so callers must pass fixed names. An exception returns
    ''' Nothing.
    ''' </summary>
    Private Function fp_getBillableStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String

        Try
            Dim strPOInfoSQL As String = ""
            strPOInfoSQL = "Select " & returnField & " from " & tbl & " where " & pID & "='" & ff_SqlText(value) & "'"
            Return gf_ExecuteQueryScalar(strPOInfoSQL, Session("cnGlobal"))

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Builds a TimeEntry row from one grid row. The PO vendor goes in as EmployeeID, the line item
    ''' as ActivityID and the units received as hours. Cost rate is the line's rate, and bill rate
    ''' comes from the fee schedule when one matches, otherwise from the line's rate. Any failure
    ''' drops the row.
    ''' </summary>
    Private Sub fp_AddNew2TE(ByVal gRow As System.Web.UI.WebControls.DataGridItem, Optional ByVal sID As String = "")

        Try
            Dim drTmp As DataRow

            drTmp = dsVendorBill.Tables("TE").NewRow

            drTmp("TEID") = System.Guid.NewGuid()
            drTmp("EmployeeID") = TxtAjxVendor.Text
            drTmp("ActivityID") = CType(gRow.FindControl("ItemID"), Label).Text
            drTmp("TEDescription") = CType(gRow.FindControl("Description"), Label).Text
            drTmp("TETax1") = gf_ExecuteQueryScalar("SELECT Tax1_Rate FROM Activity WHERE ActivityID='" & ff_SqlText(CType(gRow.FindControl("ItemID"), Label).Text) & "';", Session("cnGlobal"))
            drTmp("TETax2") = gf_ExecuteQueryScalar("SELECT Tax2_Rate FROM Activity WHERE ActivityID='" & ff_SqlText(CType(gRow.FindControl("ItemID"), Label).Text) & "';", Session("cnGlobal"))
            drTmp("TETax3") = gf_ExecuteQueryScalar("SELECT Tax3_Rate FROM Activity WHERE ActivityID='" & ff_SqlText(CType(gRow.FindControl("ItemID"), Label).Text) & "';", Session("cnGlobal"))

            Dim dblCostRate As Double
            Dim dblBillRate As Double
            Dim bBRateFound As Boolean = False
            ' True only when a fee schedule detail matches; on False the bill rate comes from the
            ' line's Rate label instead.
            bBRateFound = fp_getRatesfromSFS(CType(gRow.FindControl("ProjectID"), Label).Text, drTmp("EmployeeID"), drTmp("ActivityID"), dblBillRate, dblCostRate)
            If bBRateFound = True Then
                drTmp("TEBillRate") = dblBillRate
            Else
                drTmp("TEBillRate") = CType(gRow.FindControl("Rate"), Label).Text
            End If
            drTmp("TECostRate") = CType(gRow.FindControl("Rate"), Label).Text
            drTmp("TEBill") = fp_getBillableStatus("ActivityBillable", "Activity", "ActivityID", CType(gRow.FindControl("ItemID"), Label).Text)

            drTmp("CreatedOn") = System.DateTime.Now()


            drTmp("Other1") = fp_getELMarkup("Other1", "Activity", "ActivityID", drTmp("ActivityID"))
            drTmp("Other2") = fp_getELMarkup("Other2", "Activity", "ActivityID", drTmp("ActivityID"))
            drTmp("Other3") = fp_getELMarkup("Other3", "Activity", "ActivityID", drTmp("ActivityID"))


            drTmp("TEDate") = CType(ff_ReceiveDate(), Date)
            drTmp("aHours") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            drTmp("TEHours") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            drTmp("isSub") = -1
            drTmp("VendorBillID") = VendorGuid
            drTmp("ProjectID") = CType(gRow.FindControl("ProjectID"), Label).Text
            drTmp("ProjectName") = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & ff_SqlText(CType(gRow.FindControl("ProjectID"), Label).Text) & "';", Session("cnGlobal"))
            drTmp("LastUpdated") = System.DateTime.UtcNow
            drTmp("TEXtraWork") = 0
            ' An AutoApproveTE of -1 approves at once, by the current user, and posts the entry.
            ' Otherwise the project's EmployeeID becomes the approver and the entry stays
            ' unposted.
            Dim intAutoApprove As Integer = gf_ExecuteQueryScalar("SELECT AutoApproveTE FROM Project WHERE ProjectID='" & ff_SqlText(CType(gRow.FindControl("ProjectID"), Label).Text) & "';", Session("cnGlobal"))
            drTmp("TEBillStatus") = "N"
            If intAutoApprove = -1 Then
                drTmp("ApprovalStatus") = 2
                drTmp("ApprovedBy") = Session("gs_UserID")
                drTmp("TEPosted") = -1
            Else
                drTmp("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & ff_SqlText(CType(gRow.FindControl("ProjectID"), Label).Text) & "';", Session("cnGlobal"))
                drTmp("TEPosted") = 0
            End If
            drTmp("TEMemo") = System.DBNull.Value
            drTmp("TEMemoExists") = 0

            dsVendorBill.Tables("TE").Rows.Add(drTmp)


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds an ExpenseLog row from one grid row. Cost is the line's rate and units are the units
    ''' received. Markup, reimbursable and taxes come from the expense fee schedule when one
    ''' matches, otherwise from the Expense record. The charge amount is derived from these, and any
    ''' failure drops the row.
    ''' </summary>
    Private Sub fp_AddNew2EL(ByVal gRow As System.Web.UI.WebControls.DataGridItem, Optional ByVal sID As String = "")
        Dim gTmpID As System.Guid
        Dim drTmp As DataRow
        Dim intAutoApprove As Integer
        Dim bERateFound As Boolean = False
        Dim dblCostRate, dblBillRate As Double
        Dim Units As Double
        Dim MU, xtrawork As Double
        Dim Reimbur As Integer
        Dim dblTax1, dblTax2, dblTax3 As Double
        Dim sErrorTo As String = ""
        Try

            gTmpID = System.Guid.NewGuid()
            drTmp = dsVendorBill.Tables("EL").NewRow

            drTmp("ELID") = gTmpID
            drTmp("EmployeeID") = TxtAjxVendor.Text
            drTmp("ExpID") = CType(gRow.FindControl("ItemID"), Label).Text
            drTmp("ELDescription") = CType(gRow.FindControl("Description"), Label).Text
            drTmp("ELCost") = CType(gRow.FindControl("Rate"), Label).Text
            drTmp("ELBillable") = fp_getBillableStatus("ExpBillable", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            drTmp("ELDate") = CType(ff_ReceiveDate(), Date)
            drTmp("ELUnits") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            drTmp("isSub") = -1
            drTmp("VendorBillID") = VendorGuid

            drTmp("ExpType") = fp_getExpenseType(drTmp("ExpID"))
            drTmp("ProjectID") = CType(gRow.FindControl("ProjectID"), Label).Text
            drTmp("LastUpdated") = System.DateTime.UtcNow
            ' AutoApproveEL follows the same rule as TimeEntry: -1 approves and posts at once, and
            ' anything else assigns the project's EmployeeID as approver.
            intAutoApprove = gf_ExecuteQueryScalar("SELECT AutoApproveEL FROM Project WHERE ProjectID='" & ff_SqlText(CType(gRow.FindControl("ProjectID"), Label).Text) & "';", Session("cnGlobal"))
            drTmp("ELBilled") = "N"
            If intAutoApprove = -1 Then
                drTmp("ApprovalStatus") = 2
                drTmp("ApprovedBy") = Session("gs_UserID")
                drTmp("ELPosted") = -1
            Else
                drTmp("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & ff_SqlText(CType(gRow.FindControl("ProjectID"), Label).Text) & "';", Session("cnGlobal"))
                drTmp("ELPosted") = 0
            End If
            drTmp("CreatedOn") = System.DateTime.Now()
            drTmp("Other1") = fp_getELMarkup("Other1", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            drTmp("Other2") = fp_getELMarkup("Other2", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            drTmp("Other3") = fp_getELMarkup("Other3", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            bERateFound = False
            bERateFound = fp_getRatesfromEFS(CType(gRow.FindControl("ProjectID"), Label).Text, drTmp("EmployeeID"), drTmp("ExpID"), dblCostRate, dblBillRate, MU, dblTax1, dblTax2, dblTax3, Reimbur)
            If bERateFound = True Then
                drTmp("ELMarkup") = MU
                drTmp("Reimbursable") = Reimbur
                drTmp("ELTax1") = dblTax1
                drTmp("ELTax2") = dblTax2
                drTmp("ELTax3") = dblTax3
            Else
                ' Without a fee schedule match, fp_getELMarkup turns a missing or blank markup or
                ' tax into "0", so the arithmetic below has numbers to convert.
                drTmp("ELMarkup") = fp_getELMarkup("ExpMarkup", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                drTmp("Reimbursable") = fp_getBillableStatus("Reimbursable", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                drTmp("ELTax1") = fp_getELMarkup("Tax1_Rate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                drTmp("ELTax2") = fp_getELMarkup("Tax2_Rate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                drTmp("ELTax3") = fp_getELMarkup("Tax3_Rate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            End If


            ' The charge is cost × units × (1 + markup%) × (1 + total tax%). Cost 20, 3 units, 10%
            ' markup and taxes 5+2+0 give 20×3×1.10×1.07 = 70.62.
            Dim dbItemrateWithMU As Double = drTmp("ELMarkup")
            dbItemrateWithMU = 1 + (dbItemrateWithMU / 100)
            Dim dblRate As Double = drTmp("ELCost")
            Dim dblQuan As Double = drTmp("ELUnits")
            Dim dbltax As Double = drTmp("ELTax1") + drTmp("ELTax2") + drTmp("ELTax3")
            dbltax = 1 + (dbltax / 100)
            drTmp("ELChgAmt") = dblRate * dblQuan * dbItemrateWithMU * dbltax

            Try
                Dim ssql As String = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID='" & ff_SqlText(CType(gRow.FindControl("ProjectID"), Label).Text) & "'"


                ' When the project's ExpPartofContract is "-1", ELXtra is 0; otherwise it copies
                ' the expense's billable flag. This inner Try lets a failure leave ELXtra unset
                ' while the row is still added.
                If gf_ExecuteQueryScalar(ssql, Session("CnGlobal")) = "-1" Then
                    drTmp("ELXtra") = 0
                Else
                    drTmp("ELXtra") = fp_getBillableStatus("ExpBillable", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                End If
            Catch ex As Exception
            End Try


            drTmp("ELMemo") = DBNull.Value
            drTmp("ELMemoFlag") = 0


            dsVendorBill.Tables("EL").Rows.Add(drTmp)

        Catch ex As Exception

        Finally


        End Try

    End Sub
    ''' <summary>
    ''' Single-value lookup like fp_getBillableStatus. For any field whose name contains "Other" the
    ''' raw value is returned; for others a Nothing or blank result becomes "0", so a blank
    ''' Tax2_Rate returns "0".
    ''' </summary>
    Private Function fp_getELMarkup(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Try
            Dim strPOInfoSQL As String = ""
            strPOInfoSQL = "Select " & returnField & " from " & tbl & " where " & pID & "='" & ff_SqlText(value) & "'"
            Dim elInfo As String = gf_ExecuteQueryScalar(strPOInfoSQL, Session("cnGlobal"))
            If returnField.Contains("Other") Then
                Return elInfo
            Else
                If elInfo Is Nothing Then
                    elInfo = 0
                End If
                If elInfo.Trim = "" Then
                    elInfo = 0
                End If
                Return elInfo
            End If

        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Returns the expense's type, with an empty result giving "0". In Visual Basic, Nothing
    ''' compares equal to String.Empty, so a missing expense also gives "0".
    ''' </summary>
    Private Function fp_getExpenseType(ByVal expID As String) As String
        Dim elInfo As String
        Dim sSQL As String = "select expType from expense where ExpID='" & ff_SqlText(expID) & "';"
        Dim sTempExpType As Object = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
        If sTempExpType = String.Empty Then
            elInfo = 0
        Else
            elInfo = sTempExpType
        End If
        Return elInfo
    End Function
    ''' <summary>
    ''' Stores the clicked column and flips the direction on every click, whichever column it is.
    ''' After "ProjectID ASC", a click on Description gives "Description DESC".
    ''' </summary>
    Protected Sub GridPODetail_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridPODetail.SortCommand
        Try
            sortfield = e.SortExpression
            Session("sortfield_PODetailRecieveItems") = sortfield
            toggle = Not toggle
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & ff_SqlText(TxtBxAjxListPON.Text) & "'", Session("cnGlobal")).ToString, GridPODetail.CurrentPageIndex)
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save()
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_Save()
    End Sub

    ''' <summary>
    ''' Clears the header like fp_ClearPurchaseOrder and also resets the receive date to today. Both
    ''' save paths call it once no outstanding lines are left.
    ''' </summary>
    Private Sub fp_ClearControls()

        TxtAjxVendor.Text = ""
        cmbShipTo.SelectedIndex = 0
        txtShipToAjx.Text = ""
        txtShipAddress.Text = ""
        cmbDay.SelectedValue = System.DateTime.Today.Day()
        cmbMonth.SelectedValue = System.DateTime.Today.Month()
        cmbYear.SelectedValue = System.DateTime.Today.Year()
    End Sub
    ''' <summary>
    ''' Swaps the first two grid columns and enables the Save buttons only in multi-row mode, since
    ''' fp_Save reads ticked rows. The rebind lets ItemDataBound apply the new mode to each row.
    ''' </summary>
    Protected Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            GridPODetail.Columns(1).Visible = False
            GridPODetail.Columns(0).Visible = True
            cmdSave.Enabled = True
            lnkSave.Enabled = True
        Else
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            GridPODetail.Columns(1).Visible = True
            GridPODetail.Columns(0).Visible = False
        End If
        GridPODetail.EditItemIndex = -1

        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & ff_SqlText(IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text)) & "'", Session("cnGlobal")), GridPODetail.CurrentPageIndex)
    End Sub

    Protected Sub GridPODetail_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPODetail.SelectedIndexChanged

    End Sub
    ''' <summary>
    ''' Both the count query and the data query read chkShowAll, so a rebind is enough to apply it.
    ''' </summary>
    Protected Sub chkShowAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowAll.CheckedChanged
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & ff_SqlText(IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text)) & "'", Session("cnGlobal")), GridPODetail.CurrentPageIndex)

    End Sub

    ''' <summary>
    ''' The new index is set before binding because fp_BindGrid receives CurrentPageIndex as the
    ''' page to load.
    ''' </summary>
    Protected Sub GridPODetail_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridPODetail.PageIndexChanged


        Try


            GridPODetail.CurrentPageIndex = e.NewPageIndex
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & ff_SqlText(IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text)) & "'", Session("cnGlobal")), GridPODetail.CurrentPageIndex)
            GridPODetail.SelectedIndex = -1

        Catch
        End Try
    End Sub
#End Region

#Region "Close Form"
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.MaintainScrollPositionOnPostBack = False
        On Error Resume Next
        ' On Error Resume Next lets the handler finish even if registering the script fails.
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub LnlClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnlClose.Click
        Page.MaintainScrollPositionOnPostBack = False
        On Error Resume Next
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

#End Region

#Region "Standard Functions"
    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal: it's becomes it''s.
    ''' </summary>
    Private Function ff_SqlText(ByVal sValue As String) As String
        Return Replace(sValue, "'", "''")
    End Function

    ''' <summary>
    ''' Looks up activity rates. If the project has a fee schedule whose status is not 'InActive',
    ''' the first detail row matching the activity (directly or through its group) and the employee
    ''' (directly or through its group) supplies both rates and the result is True. Otherwise it
    ''' reads the Activity's rates into the ByRef arguments and returns False.
    ''' </summary>
    Private Function fp_getRatesfromSFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef billRate As Double, ByRef CostRate As Double) As Boolean
        Try
            Dim strPOInfoSQL As String = " SELECT Project.FSID FROM Project INNER JOIN FeeSchedule "
            strPOInfoSQL &= " ON (Project.FSID = FeeSchedule.FSID and FeeSchedule.status <> 'InActive' "
            strPOInfoSQL &= " and Project.ProjectID='" & ff_SqlText(sProjectID) & "') "

            Dim FSID As Object = gf_ExecuteQueryScalar(strPOInfoSQL, Session("cnGlobal"))

            Dim oCmd As OleDb.OleDbCommand
            Dim oAdp As OleDb.OleDbDataReader

            ' Visual Basic treats Nothing as equal to "", so a project with no active schedule
            ' skips straight to the Activity rates.
            If FSID <> "" Then
                strPOInfoSQL = " SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate , fsd.FSCostRate, fsd.FSOTMulti, "
                strPOInfoSQL &= "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours, fsd.FSMemo,"
                strPOInfoSQL &= "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
                strPOInfoSQL &= "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
                strPOInfoSQL &= "Employee.EmpOTBillRate, Employee_1.EmpBillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "
                strPOInfoSQL &= " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                strPOInfoSQL &= "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                strPOInfoSQL &= "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                strPOInfoSQL &= "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                strPOInfoSQL &= "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                strPOInfoSQL &= " WHERE ((FSID = '" & ff_SqlText(FSID.ToString) & "') "
                strPOInfoSQL &= " AND ((fsd.ActivityID = '" & ff_SqlText(Trim(ActivityId)) & "' OR "
                strPOInfoSQL &= "ActivityGroupDetail.ActivityID = '" & ff_SqlText(Trim(ActivityId)) & "') AND "
                strPOInfoSQL &= "(fsd.EmployeeID = '" & ff_SqlText(Trim(sEmployeeID)) & "' OR "
                strPOInfoSQL &= "EmployeeGroupDetail.EmployeeID = '" & ff_SqlText(Trim(sEmployeeID)) & "')));"
                oCmd = New OleDb.OleDbCommand(strPOInfoSQL, Session("cnGlobal"))
                oAdp = oCmd.ExecuteReader

                Using oAdp
                Do While oAdp.Read
                    billRate = oAdp("FSBillRate")
                    CostRate = oAdp("FSCostRate")
                    ' Returning inside Using still disposes the reader.
                    Return True
                Loop
                End Using
            End If

            strPOInfoSQL = "Select AC_CostRate, AC_BillRate from Activity where ActivityID='" & ff_SqlText(ActivityId) & "'"
            oCmd = New OleDb.OleDbCommand(strPOInfoSQL, Session("cnGlobal"))
            oAdp = oCmd.ExecuteReader
            Using oAdp
            Do While oAdp.Read
                billRate = oAdp("AC_BillRate")
                CostRate = oAdp("AC_CostRate")
            Loop
            End Using
            Return False
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' The expense version of fp_getRatesfromSFS. A matching FeeScheduleDetailExp row supplies
    ''' amount, cost, markup, taxes and reimbursable, and the result is True. The Expense fallback
    ''' fills cost, markup and taxes but leaves billRate and Reimbur unchanged, and the result is
    ''' False.
    ''' </summary>
    Private Function fp_getRatesfromEFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ExpenseId As String, ByRef billRate As Double, ByRef CostRate As Double, ByRef MU As Double, ByRef TAx1 As Double, ByRef tax2 As Double, ByRef tax3 As Double, ByRef Reimbur As Integer) As Boolean
        Try
            Dim sFeeSchedule As String = ""
            Dim strPOInfoSQL As String = " SELECT Project.FSExpID FROM Project INNER JOIN FeeScheduleExp "
            strPOInfoSQL &= " ON (Project.FSExpID = FeeScheduleExp.FSExpID and FeeScheduleExp.status<>'inactive' "
            strPOInfoSQL &= " and Project.ProjectID='" & ff_SqlText(sProjectID) & "') "

            Dim FSExpID As Object = gf_ExecuteQueryScalar(strPOInfoSQL, Session("cnGlobal"))
            Dim oCmd As OleDb.OleDbCommand
            Dim oAdp As OleDb.OleDbDataReader
            If FSExpID <> "" Then
                strPOInfoSQL = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                strPOInfoSQL &= "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
                strPOInfoSQL &= "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                strPOInfoSQL &= " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                strPOInfoSQL &= "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                strPOInfoSQL &= "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                strPOInfoSQL &= "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                strPOInfoSQL &= "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                strPOInfoSQL &= " WHERE ((FSExpID = '" & ff_SqlText(FSExpID.ToString) & "') "
                strPOInfoSQL &= " AND ((fsd.ExpID = '" & ff_SqlText(Trim(ExpenseId)) & "' OR "
                strPOInfoSQL &= "ExpenseGroupDetail.ExpID = '" & ff_SqlText(Trim(ExpenseId)) & "') AND "
                strPOInfoSQL &= "(fsd.EmployeeID = '" & ff_SqlText(Trim(sEmployeeID)) & "' OR "
                strPOInfoSQL &= "EmployeeGroupDetail.EmployeeID = '" & ff_SqlText(Trim(sEmployeeID)) & "')));"
                oCmd = New OleDb.OleDbCommand(strPOInfoSQL, Session("cnGlobal"))
                oAdp = oCmd.ExecuteReader
                Using oAdp
                Do While oAdp.Read
                    billRate = oAdp("Amount")
                    CostRate = oAdp("ExpCost")
                    MU = oAdp("FSExpMarkup")
                    TAx1 = oAdp("Tax1_Rate")
                    tax2 = oAdp("Tax2_Rate")
                    tax3 = oAdp("Tax3_Rate")
                    Reimbur = oAdp("Reimbursable")
                    Return True
                Loop
                End Using
            End If
            strPOInfoSQL = "Select ExpCost, ExpMarkup, Tax1_Rate, Tax2_Rate, Tax3_Rate from Expense where ExpID='" & ff_SqlText(ExpenseId) & "'"
            oCmd = New OleDb.OleDbCommand(strPOInfoSQL, Session("cnGlobal"))
            oAdp = oCmd.ExecuteReader
            Using oAdp
            Do While oAdp.Read
                CostRate = oAdp("ExpCost")
                MU = oAdp("ExpMarkup")
                TAx1 = oAdp("Tax1_Rate")
                tax2 = oAdp("Tax2_Rate")
                tax3 = oAdp("Tax3_Rate")
            Loop
            End Using
            Return False

        Catch ex As Exception

        End Try

    End Function
#End Region

#Region "Print Data"

    ''' <summary>
    ''' The report reads the trimmed PO number from Session("PONumber").
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        Session("PONumber") = TxtBxAjxListPON.Text.Trim
        gp_OpenReport("Purchase Orders Received Details", Session, Page, True, False)
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Session("PONumber") = TxtBxAjxListPON.Text.Trim
        gp_OpenReport("Purchase Orders Received Details", Session, Page, True, False)
    End Sub
    ''' <summary>
    ''' Saves every row whose apply box is ticked and whose units are non-blank and non-zero. The
    ''' receive date must fall after the closing date and at least one row must be ticked. Rows are
    ''' built in memory, then the bill tables are written before the received rows, and the grid and
    ''' PO list are refreshed.
    ''' </summary>
    Private Sub fp_Save()

        Dim dt As New DataTable
        Dim da As OleDb.OleDbDataAdapter = Nothing
        Dim bContinue As Boolean = False
        Try
            ' A receive date equal to or earlier than the closing date is rejected; only later
            ' dates pass.
            If CDate(ff_ReceiveDate()) <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> alert('Receive Item date cannot be older than the closing date.'); </script>")
                Exit Sub
            End If

            ' Checking for a ticked row first keeps fp_GenerateBills from adding a bill header
            ' that would have no lines.
            For Each oItem As DataGridItem In GridPODetail.Items
                If CType(oItem.FindControl("ChckApply"), CheckBox).Checked = True Then
                    bContinue = True
                    Exit For
                End If
            Next

            If bContinue = True Then

                If ChkBxCreateVndrBill.Checked = True Then

                    fp_GenerateBills()

                End If

            Else
                Exit Sub
            End If


            Dim sSQL As String = "SELECT * FROM PurchaseOrderReceived WHERE 1=2;"
            da = New OleDb.OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            Dim cb As New OleDb.OleDbCommandBuilder(da)
            da.Fill(dt)

            Dim dgItem As DataGridItem = Nothing

            For Each dgItem In GridPODetail.Items
                If Not (CType(dgItem.FindControl("TxtBxunitsRcvd"), TextBox).Text.Trim() = String.Empty Or CType(dgItem.FindControl("TxtBxunitsRcvd"), TextBox).Text.Trim() Is System.DBNull.Value) Then
                    ' Visual Basic compares the text with 0 as a number, so "0.0" is skipped too.
                    ' Non-numeric text throws to the outer Catch before any Update has run, so
                    ' nothing is written.
                    If Not CType(dgItem.FindControl("TxtBxunitsRcvd"), TextBox).Text = 0 Then
                        If CType(dgItem.FindControl("ChckApply"), CheckBox).Checked = True Then
                            Dim dtRow As DataRow
                            dtRow = dt.NewRow

                            Dim gTmpID As System.Guid
                            gTmpID = System.Guid.NewGuid()
                            dtRow("POReceiveID") = gTmpID
                            dtRow("PODetailID") = CType(dgItem.FindControl("PODetailID"), Label).Text
                            dtRow("UnitsReceived") = CType(dgItem.FindControl("TxtBxunitsRcvd"), TextBox).Text
                            dtRow("DateReceived") = CType(ff_ReceiveDate(), Date)
                            dtRow("LastUpdated") = System.DateTime.UtcNow
                            If ChkBxCreateVndrBill.Checked = True Then
                                dtRow("VendorBillID") = VendorGuid
                                If CType(dgItem.FindControl("ChckBxSrvcExp"), CheckBox).Checked Then
                                    fp_AddNew2TE(dgItem)
                                Else
                                    fp_AddNew2EL(dgItem)
                                End If
                            End If

                            dt.Rows.Add(dtRow)
                        End If

                    End If
                End If

            Next
            ' The header and lines are written before the received rows that carry the same
            ' VendorBillID. The adapters are then disposed, since the next save rebuilds them.
            If ChkBxCreateVndrBill.Checked = True Then
                daVendorBill.Update(dsVendorBill.Tables("VendorBill"))
                daExpenseLog.Update(dsVendorBill.Tables("EL"))
                daTimeEntry.Update(dsVendorBill.Tables("TE"))

                daVendorBill.Dispose()
                daVendorBill = Nothing
                daExpenseLog.Dispose()
                daExpenseLog = Nothing
                daTimeEntry.Dispose()
                daTimeEntry = Nothing
            End If
            da.Update(dt)
            ' Logging failures are ignored so that a saved receipt is not reported as a failed
            ' save.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString, "Received Items", "Modify", Me.TxtBxAjxListPON.Text & " -- " & TxtAjxVendor.Text)
            Catch
            End Try
            ' Unticks the bill box so the next save does not create a bill unless the user ticks
            ' it again.
            ChkBxCreateVndrBill.Checked = False
            GridPODetail.EditItemIndex = -1

            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & ff_SqlText(IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text, TxtBxAjxListPON.Text)) & "'", Session("cnGlobal")), GridPODetail.CurrentPageIndex)
            fp_FillPOAjaxDD()
            If GridPODetail.Items.Count = 0 Then
                TxtBxAjxListPON.Text = ""
                fp_ClearControls()
            End If
            da.Dispose()
            da = Nothing
            dt.Dispose()
            dt = Nothing

            VendorGuid = Nothing
        Catch ex As Exception

        Finally

        End Try
    End Sub

#End Region

End Class
