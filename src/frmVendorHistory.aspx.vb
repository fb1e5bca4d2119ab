' Shows one vendor's bills and purchase orders in two data grids, with a currency total under each
' grid. On the first request, Page_Load resets the two session totals and calls
' fp_FillHistoryGrid. That method reads the vendor ID and the shared OleDb connection from session
' and loads the bill and PO rows. It works out each row's Amount and Status from detail tables
' loaded whole into memory, adds the amounts into the session totals, and binds sorted views.
' Every request rewrites the total labels from session, so they keep their values across
' postbacks. The ItemDataBound handlers add client script that opens the matching bill or PO page
' on double-click.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Class Vendor_frmVendorHistory : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Class-level DataSet; fp_FillHistoryGrid declares a local l_ds of its own, which hides this
    ''' field inside that method.
    ''' </summary>
    Dim l_ds As New DataSet
    ''' <summary>
    ''' When non-empty, fp_FillHistoryGrid sorts both grids by this expression instead of their
    ''' default columns.
    ''' </summary>
    Dim sortField As String = String.Empty
    ''' <summary>
    ''' Declared Shared, so one value is held for the whole application and every request and user
    ''' of this page reads and flips the same flag.
    ''' </summary>
    Shared toggle1 As Boolean

    ''' <summary>
    ''' Turns off scroll-position restore and registers a script block that closes the browser
    ''' window when the response reaches the client.
    ''' </summary>
    Protected Sub cmdClose_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_frmVendorHistory), "Close Window", "<script language=Javascript> window.close(); </script>")
    End Sub

    ''' <summary>
    ''' Does the same as cmdClose_Click with the same type and key "Close Window", so ClientScript
    ''' keeps only one copy of the script per response.
    ''' </summary>
    Protected Sub lnkClose_Click(sender As Object, e As System.EventArgs) Handles lnkClose.Click
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_frmVendorHistory), "Close Window", "<script language=Javascript> window.close(); </script>")
    End Sub

    ''' <summary>
    ''' Runs on every request: the session check first, then the one-time fill, then the label
    ''' refresh from session.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        'If logged in from Different location, report an error and exit
        If Session("ID") <> Session.SessionID Then
            ' A session whose stored "ID" differs from the current session ID gets a plain
            ' message, and Response.End stops the page there.
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        ' The totals are set to 0 before the fill because fp_FillHistoryGrid adds into them with
        ' +=; without the reset, a later first visit in the same session would add onto the old
        ' sums.
        If Not Page.IsPostBack Then
            Session("TotAmt") = 0
            Session("TotPOAmt") = 0
            'Fill the grid
            fp_DisplayCustomLabels()
            fp_FillHistoryGrid()
        End If

        'Display Total Amount
        lblTotAmt.Text = "Total: " & Format$(Session("TotAmt"), "C")
        ' Format "C" uses the current culture's currency format, e.g. 1234.5 shows as "$1,234.50"
        ' under en-US.
        lblTotAmtPO.Text = "Total: " & Format$(Session("TotPOAmt"), "C")

    End Sub

    Private Sub fp_DisplayCustomLabels()
        Try
        Catch ex As Exception
        End Try

    End Sub

    'Display VendorHistory
    Private Sub fp_FillHistoryGrid(Optional ByVal PageNumber As Integer = 0)
        Dim VendorID As String
        Dim em_cmd As OleDb.OleDbCommand
        Dim PageSize As Integer
        Dim l_VarRecordCount As Integer
        Dim l_String As String
        Dim l_StringPO As String
        Dim cnGlobal As OleDb.OleDbConnection

        Dim l_dt As DataTable
        Dim l_dtPO As DataTable
        Dim l_ds As DataSet
        Dim l_da As OleDb.OleDbDataAdapter
        Dim l_da2 As OleDb.OleDbDataAdapter
        Dim l_dr As DataRow
        Dim l_rows() As DataRow
        Dim l_row As DataRow
        Dim l_rowvr As DataRow
        Dim l_rowsvr() As DataRow
        Dim nLoop As Integer

        Dim lds As DataSet
        Dim lda As OleDb.OleDbDataAdapter
        Dim lcmd As OleDb.OleDbCommand
        Dim lda2 As OleDb.OleDbDataAdapter
        Dim TranNum As String, PayNo As String
        Dim InvAmt As Double
        Dim PayAmt As Double
        Dim PayStatus As String


        Try
            VendorID = Session("VendorID")
            ' An empty vendor ID leaves both grids unbound and the totals at zero.
            If (VendorID = "") Then
                Exit Sub
            End If
            'Display only Record count no. of pages
            If PageNumber = 0 Then
                ' Both grids always get the same page index.
                grdVendorHistory.CurrentPageIndex = 0
                grdPO.CurrentPageIndex = 0
            Else
                grdVendorHistory.CurrentPageIndex = PageNumber
                grdPO.CurrentPageIndex = PageNumber
            End If

            'Get the total no of records
            em_cmd = New OleDb.OleDbCommand("Select COUNT(*) FROM VendorBill Where VendorBill.VendorID = ?;", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' OleDb binds "?" placeholders by position, so the name "@VendorID" only labels the
            ' value.
            em_cmd.Parameters.AddWithValue("@VendorID", VendorID)

            ' ExecuteScalar runs twice, once for the DBNull test and once for the value. A count
            ' of 0 or a null result becomes 1, so VirtualItemCount is at least 1 and the grid is
            ' shown even for a vendor with no bills.
            If Not IsDBNull(em_cmd.ExecuteScalar) Then
                l_VarRecordCount = CInt(em_cmd.ExecuteScalar)

                If l_VarRecordCount = 0 Then l_VarRecordCount = 1

            Else
                l_VarRecordCount = 1
            End If
            em_cmd.Dispose()
            grdVendorHistory.VirtualItemCount = l_VarRecordCount

            'If there is no record
            If l_VarRecordCount <= 0 Then
                Exit Sub
            Else
                grdVendorHistory.Visible = True
            End If

            ' The vendor ID is trimmed and each single quote doubled before it is placed in the
            ' literal, e.g. O'Brien becomes 'O''Brien'.
            l_String = " SELECT VendorBill.VendorBillID, VendorBill.BillNumber, VendorBill.BillDate, VendorBill.VendorID, VendorBill.BillDueDate FROM VendorBill WHERE VendorBill.VendorID='" & VendorID.Trim.Replace("'", "''") & "' ORDER BY BillDate ;"

            ' Status is selected as an empty literal so the PO table already has a Status column
            ' for the receipt loop to write into.
            l_StringPO = "SELECT POID, PONumber, ClientID, PODate, IsInActive, '' AS Status FROM PurchaseOrder WHERE "
            l_StringPO = l_StringPO & "VendorID='" & VendorID.Trim.Replace("'", "''") & "' ORDER BY PODate"

            ' A page size of 1000 is passed with PageNumber to gf_GetDataTable for both the bill
            ' and the PO query.
            PageSize = 1000

            ' Amounts and statuses are worked out only on the first request. On a postback only
            ' the bill query runs again, so that table lacks the Status and Amount columns added
            ' here, and l_dtPO stays Nothing, which skips rebinding the PO grid.
            If Not Page.IsPostBack Then

                cnGlobal = CType(Session("cnGlobal"), OleDb.OleDbConnection)
                l_dt = gf_GetDataTable(cnGlobal, l_String, CShort(PageNumber), CShort(PageSize), 10, False)
                cnGlobal = CType(Session("cnGlobal"), OleDb.OleDbConnection)
                l_dtPO = gf_GetDataTable(cnGlobal, l_StringPO, CShort(PageNumber), CShort(PageSize), 10, False)

                ' These columns are added after the fill, and the loops below turn a DBNull Amount
                ' into 0 before adding to it.
                l_dt.Columns.Add("Status", GetType(String))
                l_dt.Columns.Item("Status").DefaultValue = ""

                l_dt.Columns.Add("Amount", GetType(Decimal))
                l_dt.Columns.Item("Amount").DefaultValue = 0

                l_dtPO.Columns.Add("Amount", GetType(Decimal))
                l_dtPO.Columns.Item("Amount").DefaultValue = 0

                l_ds = New DataSet()

                'Get the Amount
                l_StringPO = "SELECT PODetailID, POID, Units, Rate, (Units * Rate) AS Amount FROM PurchaseOrderDetail"
                ' Loads every PurchaseOrderDetail row for all orders, with Amount = Units * Rate
                ' (e.g. 4 units at 25 gives 100). The rows are filtered per PO in memory below.
                l_da = New OleDb.OleDbDataAdapter(l_StringPO, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                l_da.Fill(l_ds, "PurchaseOrderDetail")

                l_da2 = Nothing
                ' Gives one row per detail line with its total UnitsReceived. On the SQL provider
                ' the grouped ID is cast to text before MAX; on other providers MAX is taken on
                ' the ID as stored. Since the grouping is by that ID, MAX returns the group's own
                ' ID.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    l_StringPO = "SELECT MAX(CAST(PODetailID AS VARCHAR(100))) "
                Else
                    l_StringPO = "SELECT MAX(PODetailID) "
                End If
                l_StringPO = l_StringPO & " AS PODetailID, SUM(UnitsReceived) AS UnitsReceived FROM PurchaseOrderReceived GROUP BY PODetailID"
                l_da2 = New OleDb.OleDbDataAdapter(l_StringPO, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                l_da2.Fill(l_ds, "PurchaseOrderReceived")

                ' For each PO, each detail line updates Status in turn. A line with no receipts
                ' turns Closed into Partial Received, leaves Partial Received alone, and otherwise
                ' sets Open. A line with receipts sets Closed when UnitsReceived covers Units,
                ' else Partial Received. Example: lines A (fully received) then B (none) give
                ' Closed, then Partial Received; in the order B then A they give Open, then
                ' Closed.
                For Each l_dr In l_dtPO.Rows

                    l_rows = l_ds.Tables("PurchaseOrderDetail").Select("POID='" & l_dr("POID").ToString & "'")

                    For Each l_row In l_rows

                        l_rowsvr = l_ds.Tables("PurchaseOrderReceived").Select("PODetailID='" & l_row("PODetailID").ToString.Trim & "'")

                        If l_rowsvr.Length = 0 Then
                            If l_dr("Status").ToString = "Closed" Then
                                l_dr("Status") = "Partial Received"
                            ElseIf l_dr("Status").ToString = "Partial Received" Then
                            Else
                                l_dr("Status") = "Open"
                            End If
                        Else
                            ' Index 2 is Units in the detail query and index 1 is UnitsReceived in
                            ' the receipts query, so a change to either column order changes this
                            ' test.
                            If Double.Parse(l_row(2).ToString) <= Double.Parse(l_rowsvr(0)(1).ToString) Then
                                l_dr("Status") = "Closed"
                            Else
                                l_dr("Status") = "Partial Received"
                            End If
                        End If

                        If l_dr("Amount") Is DBNull.Value Then
                            l_dr("Amount") = 0
                        End If
                        ' A PO's Amount is the sum of its line amounts, e.g. lines of 100 and 50
                        ' give 150.
                        l_dr("Amount") = Double.Parse(l_dr("Amount").ToString) + Double.Parse(l_row("Amount").ToString)

                        ' IsInActive is set to 0 only on POs reached here, that is those with at
                        ' least one detail line.
                        If l_dr("IsInActive") Is DBNull.Value Then
                            l_dr("IsInActive") = 0
                        End If

                    Next

                Next

                For nLoop = 0 To l_dtPO.Rows.Count - 1
                    ' Adds every PO's Amount into the session PO total that Page_Load shows.
                    Session("TotPOAmt") += l_dtPO.Rows(nLoop)("Amount")
                Next


                lds = New DataSet
                ' TEAmount is the base hours times rate plus three tax percentages of that base,
                ' e.g. 10 hours at 50 with TETax1 = 8 and the others 0 gives 500 + 40 = 540.
                l_String = "SELECT TransactionID, VendorBillID, TEBillStatus,"
                l_String &= "((TEHours * TEBillRate) + (((TEHours * TEBillRate) * TETax1) / 100) + (((TEHours * TEBillRate) * TETax2) / 100) + (((TEHours * TEBillRate) * TETax3) / 100)) AS TEAmount "
                l_String &= "FROM TimeEntry WHERE VendorBillID IN (SELECT VendorBillID FROM VendorBill)"
                lda = New OleDb.OleDbDataAdapter(l_String, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                Dim lcb As OleDb.OleDbCommandBuilder
                lcb = New OleDb.OleDbCommandBuilder(lda)
                lda.Fill(lds, "TimeEntry")

                ' For expense rows, ELChgAmt is the amount added to the bill.
                l_String = "SELECT TransactionID, VendorBillID, ELBilled, ELChgAmt FROM ExpenseLog WHERE VendorBillID IN (SELECT VendorBillID FROM VendorBill)"
                lda2 = New OleDb.OleDbDataAdapter(l_String, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                lda2.Fill(lds, "ExpenseLog")

                ' Loads the non-draft transactions (IsDraft 0 or null). TransactionInvBillAmt
                ' gives the invoiced amount, and TransactionInvNum links to the payment IDs.
                l_String = "SELECT TransactionID, PayId, TransactionInvBillAmt, TransactionPayAmtApplied, TransactionInvNum FROM TransactionTable WHERE (IsDraft=0 OR IsDraft IS NULL)"
                Dim lda3 As OleDb.OleDbDataAdapter
                lda3 = New OleDb.OleDbDataAdapter(l_String, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                lda3.Fill(lds, "TransactionTable")

                ' Loads every payment; payments are matched to invoices by PayId inside the bill
                ' loop.
                l_String = "SELECT PayId, PayAmt FROM Payment"
                lda = New OleDb.OleDbDataAdapter(l_String, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                lda.Fill(lds, "Payment")

                ' These four are set once, before the bill loop, so their values carry from one
                ' bill into the next.
                TranNum = "" : PayNo = ""
                InvAmt = 0 : PayAmt = 0 : PayStatus = ""
                'Get the Amount
                For Each l_dr In l_dt.Rows

                    If l_dr("Amount") Is DBNull.Value Then
                        l_dr("Amount") = 0
                    End If

                    ' For each time entry on the bill, its transaction row is looked up when it
                    ' has a TransactionID, and its TEAmount is always added to the bill's Amount.
                    l_rows = lds.Tables("TimeEntry").Select("VendorBillID='" & l_dr("VendorBillID").ToString & "'")
                    For Each l_row In l_rows
                        If l_row("TransactionID").ToString <> "" Then
                            l_rowsvr = lds.Tables("TransactionTable").Select("TransactionID='" + l_row("TransactionID").ToString + "'")
                        End If
                        ' Invoice and payment amounts are added only when the TransactionID
                        ' differs from the one seen just before. Entries with IDs 7, 7, 9 add
                        ' invoice 7 once and invoice 9 once, while 7, 9, 7 add invoice 7 twice.
                        If TranNum <> l_row("TransactionID").ToString Then
                            TranNum = l_row("TransactionID").ToString
                            If l_rowsvr.Length > 0 Then
                                If l_rowsvr(0)("TransactionInvBillAmt") Is DBNull.Value Then
                                    l_rowsvr(0)("TransactionInvBillAmt") = 0
                                End If
                                InvAmt = InvAmt + Double.Parse(l_rowsvr(0)("TransactionInvBillAmt").ToString)
                                Dim l_rowsvr_pay, l_rowsvr_pay1 As DataRow()
                                ' Collects every transaction carrying the same invoice number and
                                ' a PayID; each payment is added only when its PayID differs from
                                ' the previous one.
                                l_rowsvr_pay = lds.Tables("TransactionTable").Select("TransactionInvNum='" + l_rowsvr(0)("TransactionInvNum").ToString + "' AND PayID IS NOT NULL")
                                For Each l_rowvr In l_rowsvr_pay
                                    l_rowsvr_pay1 = lds.Tables("Payment").Select("PayID='" + l_rowvr("PayID").ToString + "'")
                                    If PayNo <> l_rowvr("PayID").ToString Then
                                        PayNo = l_rowvr("PayID").ToString
                                        If l_rowsvr_pay1.Length > 0 Then
                                            If l_rowsvr_pay1(0)("PayAmt") Is DBNull.Value Then
                                                l_rowsvr_pay1(0)("PayAmt") = 0
                                            End If
                                            PayAmt = PayAmt + Double.Parse(l_rowsvr_pay1(0)("PayAmt").ToString)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        If l_row("TEAmount") Is DBNull.Value Then
                            l_row("TEAmount") = 0
                        End If
                        l_dr("Amount") = Double.Parse(l_dr("Amount").ToString) + Double.Parse(l_row("TEAmount").ToString)
                    Next

                    ' Expense entries go through the same invoice and payment steps as time
                    ' entries, then add ELChgAmt to the bill's Amount.
                    l_rows = lds.Tables("ExpenseLog").Select("VendorBillID='" & l_dr("VendorBillID").ToString & "'")
                    For Each l_row In l_rows
                        If l_row("TransactionID").ToString <> "" Then
                            l_rowsvr = lds.Tables("TransactionTable").Select("TransactionID='" + l_row("TransactionID").ToString + "'")
                        End If
                        If TranNum <> l_row("TransactionID").ToString Then
                            TranNum = l_row("TransactionID").ToString
                            If l_rowsvr.Length > 0 Then
                                If l_rowsvr(0)("TransactionInvBillAmt") Is DBNull.Value Then
                                    l_rowsvr(0)("TransactionInvBillAmt") = 0
                                End If
                                InvAmt = InvAmt + Double.Parse(l_rowsvr(0)("TransactionInvBillAmt").ToString)
                                Dim l_rowsvr_pay, l_rowsvr_pay1 As DataRow()
                                l_rowsvr_pay = lds.Tables("TransactionTable").Select("TransactionInvNum='" + l_rowsvr(0)("TransactionInvNum").ToString + "' AND PayID IS NOT NULL")
                                For Each l_rowvr In l_rowsvr_pay
                                    l_rowsvr_pay1 = lds.Tables("Payment").Select("PayID='" + l_rowvr("PayID").ToString + "'")
                                    If PayNo <> l_rowvr("PayID").ToString Then
                                        PayNo = l_rowvr("PayID").ToString
                                        If l_rowsvr_pay1.Length > 0 Then
                                            If l_rowsvr_pay1(0)("PayAmt") Is DBNull.Value Then
                                                l_rowsvr_pay1(0)("PayAmt") = 0
                                            End If
                                            PayAmt = PayAmt + Double.Parse(l_rowsvr_pay1(0)("PayAmt").ToString)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        If l_row("ELChgAmt") Is DBNull.Value Then
                            l_row("ELChgAmt") = 0
                        End If
                        l_dr("Amount") = Double.Parse(l_dr("Amount").ToString) + Double.Parse(l_row("ELChgAmt").ToString)
                    Next
                    ' Example: InvAmt 0 gives Not Billed. InvAmt 540 with PayAmt 540 gives Billed
                    ' and Paid. InvAmt 540, PayAmt 0 and Amount 540 give Billed, and anything else
                    ' gives Partial Billed. The Billed test compares the text forms of the two
                    ' numbers, so they must match digit for digit.
                    If InvAmt = 0 Then
                        l_dr("Status") = "Not Billed"
                    ElseIf PayAmt >= InvAmt Then
                        l_dr("Status") = "Billed and Paid"
                    ElseIf InvAmt.ToString = l_dr("Amount").ToString Then
                        l_dr("Status") = "Billed"
                    Else
                        l_dr("Status") = "Partial Billed"
                    End If

                Next

                For nLoop = 0 To l_dt.Rows.Count - 1
                    ' Adds every bill's Amount into the session total shown by Page_Load.
                    Session("TotAmt") += l_dt.Rows(nLoop)("Amount")
                Next

            Else
                cnGlobal = CType(Session("cnGlobal"), OleDb.OleDbConnection)
                ' l_String now holds the last query built above, the Payment select, not the bill
                ' select.
                l_dt = gf_GetDataTable(cnGlobal, l_String, CShort(PageNumber), CShort(PageSize), 10, False)
            End If

            If Not l_dt Is Nothing Then
                Dim Dv_k As DataView = New DataView(l_dt)
                ' Bills sort by BillNumber unless sortField is set. Both branches apply the same
                ' sort and differ only in flipping the shared toggle1.
                Dv_k.Sort = "BillNumber"
                If sortField <> "" Then
                    If toggle1 = True Then
                        Dv_k.Sort = sortField
                        toggle1 = False
                    Else
                        Dv_k.Sort = sortField
                        toggle1 = True
                    End If
                End If
                grdVendorHistory.DataSource = Dv_k
                grdVendorHistory.DataBind()
            End If

            If Not l_dtPO Is Nothing Then
                Dim Dv_k As DataView = New DataView(l_dtPO)
                ' The same sortField is applied to the PO view, so a column missing from either
                ' table makes the Sort assignment throw, and the method ends in the Catch block.
                Dv_k.Sort = "PONumber"
                If sortField <> "" Then
                    If toggle1 = True Then
                        Dv_k.Sort = sortField
                        toggle1 = False
                    Else
                        Dv_k.Sort = sortField
                        toggle1 = True
                    End If
                End If
                grdPO.DataSource = Dv_k
                grdPO.DataBind()
            End If
        Catch ex As Exception
        End Try

    End Sub

    Protected Sub ddRows_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddRows.SelectedIndexChanged

    End Sub

    Protected Sub grdVendorHistory_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdVendorHistory.ItemDataBound

        If (e.Item.ItemType = ListItemType.Item _
                Or e.Item.ItemType = ListItemType.AlternatingItem) _
                And Not e.Item.ItemType = ListItemType.Footer Then
            ' Double-click opens the vendor bill page in a new window, passing the sixth cell's
            ' text as VendorBillIDFrmOtherScreen. The handler only marks Item and AlternatingItem
            ' rows.
            e.Item.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & e.Item.Cells(5).Text & "');Nwnd.focus();")
            ' 'hand' is the cursor value only older Internet Explorer accepts.
            e.Item.Attributes.Add("onmouseover", "this.style.cursor='hand'")
            e.Item.ToolTip = "Open VendorBill"
        End If

    End Sub

    Protected Sub grdPO_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdPO.ItemDataBound

        If Not e.Item.ItemType = ListItemType.Header And _
           Not e.Item.ItemType = ListItemType.Footer Then
            ' Every row except the header and footer, including pager and separator rows, gets
            ' this handler. It opens the PO page with the first cell's text as
            ' PONumberFrmVendorHistory.
            e.Item.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../PurchaseOrder/PurchaseOrder.aspx?PONumberFrmVendorHistory=" & e.Item.Cells(0).Text & "');Nwnd.focus();")
            e.Item.Attributes.Add("onmouseover", "this.style.cursor='hand'")
            e.Item.ToolTip = "Open PurchaseOrder"
        End If

    End Sub

End Class
