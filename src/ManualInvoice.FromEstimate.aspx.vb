Imports System.Web.UI.WebControls
Imports System.Data.OleDb


Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilds the invoice grid from one estimate. Each BudgetActivity row, then each
    ''' BudgetExpense row, becomes a DataTable row plus one slot in every parallel array. The row's
    ''' ArrayNum is the same index as its slot, which is how grid lines map back to the arrays. An
    ''' optional "Less Amount Billed" line may follow. The method then rebinds the grid, stores the
    ''' table back in Session, fills the misc amount and recalculates totals.
    ''' </summary>
    Private Sub fp_CreateInvFromEstimate(ByVal pstrEstimateID As String)

        'Populate table with budget activities and expenses from a certain estimate.  This really can't happen in the middle of an actual invoice because everything is tracked by row index number to allow deletion of lines in the grid but this is still implemented for usability incase the change is made to allow a budgetid to be an invoice number.

        On Error Resume Next
        ' An empty estimate ID leaves the grid, arrays and selectors untouched.
        If pstrEstimateID = "" Then Exit Sub

        ' Clearing the previous-invoice and budget selectors leaves the estimate as the only
        ' source shown as chosen.
        ddPrevInvoice.SelectedValue = ""
        ddBudget.SelectedValue = ""
        Dim MyInvCmd As New OleDbCommand
        Dim strSQL As String


        strSQL = "SELECT BADescription, BAHours, BARate, PercentComplete, ActivityID FROM BudgetActivity WHERE BudgetID = ?;"

        With MyInvCmd
            .Connection = CType(Session("cnGlobal"), OleDbConnection)
            .CommandType = CommandType.Text
            .CommandText = strSQL
            ' OleDb parameters are positional, so this single "?" value is bound to the BudgetID
            ' filter. The expense query below reuses this command and parameter by changing only
            ' CommandText.
            .Parameters.AddWithValue("?", pstrEstimateID)
        End With

        Dim dtrManualInv As OleDbDataReader
        dtrManualInv = MyInvCmd.ExecuteReader

        ' The client and contact IDs are kept through the reset, as AutoFill keeps them.
        Dim pstr_TempClientID As String = fs_CurrClientID
        Dim pstr_TempCliConID As String = fs_CurrCliConID
        ' The reset wipes the global invoice state. The client and contact IDs are saved before it
        ' and written back after it.
        fp_ResetGlobalVariables(False)
        fs_CurrClientID = pstr_TempClientID
        fs_CurrCliConID = pstr_TempCliConID

        ' The session table is cleared so the estimate replaces any existing lines. lngRowNum
        ' starts at 0 and is both the array index and the ArrayNum of each new row.
        myTable = CType(Session("MInvmyTable"), DataTable)
        myTable.Clear()
        Dim lngRowNum As Integer
        lngRowNum = 0

        Do While dtrManualInv.Read = True


            Dim dblMIAmt As Double = 0
            Dim dblMITot As Double = 0

            Dim row As DataRow = myTable.NewRow

            ' Called once for every line before slot lngRowNum of any array is assigned.
            Call fp_AddListEntry()

            fs_MIDescription(lngRowNum) = dtrManualInv("BADescription") & ""
            ' If rate or hours is null, amount and total stay 0 and the amount and total arrays
            ' are not set for this slot. Otherwise amount = rate × hours and total = amount ×
            ' PercentComplete / 100. For example, rate 50, hours 10 and 40% give amount 500 and
            ' total 200.
            If IsDBNull(dtrManualInv("BARate")) = False And IsDBNull(dtrManualInv("BAHours")) = False Then
                If IsDBNull(dtrManualInv("PercentComplete")) = False Then
                    dblMIAmt = CDbl(dtrManualInv("BARate")) * CDbl(dtrManualInv("BAHours"))
                    dblMITot = CDbl(dtrManualInv("BARate")) * CDbl(dtrManualInv("BAHours")) * (CDbl(dtrManualInv("PercentComplete")) / 100)

                    ' FormatNumber with the digit count omitted uses the regional default number
                    ' of decimals. Converting the string back with CDbl therefore rounds the
                    ' value.
                    dblMIAmt = CDbl(FormatNumber(dblMIAmt, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    InvoiceItemAmounts(lngRowNum) = CStr(dblMIAmt)
                    fs_PercentComplete(lngRowNum) = dtrManualInv("PercentComplete")
                    dblMITot = CDbl(FormatNumber(dblMITot, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    InvoiceItemTotals(lngRowNum) = dblMITot
                    fd_MIPercentCompleteToTal(lngRowNum) = dblMITot

                Else

                    ' When there is no PercentComplete, the whole rate × hours amount is the line
                    ' total.
                    dblMIAmt = CDbl(dtrManualInv("BARate")) * CDbl(dtrManualInv("BAHours"))
                    dblMITot = dblMIAmt
                    fs_PercentComplete(lngRowNum) = ""
                    dblMIAmt = CDbl(FormatNumber(dblMIAmt, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    InvoiceItemAmounts(lngRowNum) = CStr(dblMIAmt)
                    dblMITot = CDbl(FormatNumber(dblMITot, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    InvoiceItemTotals(lngRowNum) = dblMITot
                    fd_MIPercentCompleteToTal(lngRowNum) = dblMITot

                End If
            End If


            ' Activity lines carry no tax. An item type of "1" marks them as activities, unlike
            ' "0" for expenses below.
            InvoiceItemTaxRates(lngRowNum) = 0
            InvoiceItemTaxAmounts(lngRowNum) = 0
            fb_ExpFlag(lngRowNum) = False
            fb_Memo(lngRowNum) = ""
            fs_ItemID(lngRowNum) = dtrManualInv("ActivityID") & ""
            fs_ItemType(lngRowNum) = "1"

            Dim row2 As DataRow = myTable.NewRow()

            row2("Description") = dtrManualInv("BADescription") & ""
            ' A zero amount, which includes a null rate or hours, leaves the Amount cell blank
            ' instead of showing 0.
            If dblMIAmt <> 0 Then row2("Amount") = CStr(dblMIAmt)

            If dtrManualInv("PercentComplete") & "" <> "" Then row2("PercentComplete") = CDbl(dtrManualInv("PercentComplete") & "")
            row2("Taxpercent") = 0
            row2("TaxAmt") = 0
            row2("TotalAmt") = dblMITot
            ' ArrayNum links this grid row to slot lngRowNum in the parallel arrays.
            row2("ArrayNum") = lngRowNum
            row2("ExpFlag") = 0
            row2("ManInvItemID") = dtrManualInv("ActivityID") & ""
            row2("ManInvItemType") = "1"

            ' fi_LastRowNum and fi_RowNum always point one past the last slot filled.
            fi_LastRowNum = lngRowNum + 1
            fi_RowNum = lngRowNum + 1
            lngRowNum = lngRowNum + 1

            myTable.Rows.Add(row2)


        Loop

        dtrManualInv.Close()
        dtrManualInv = Nothing

        strSQL = "SELECT BEDescription, BEUnits, BEMarkUp, BEAmt, BETax1_Rate, BETax2_Rate, BETax3_Rate, PercentComplete, ExpID "
        strSQL = strSQL & "FROM BudgetExpense WHERE BudgetID = ?;"

        ' Same command and same bound estimate ID, now run against BudgetExpense.
        MyInvCmd.CommandText = strSQL

        Dim dtrManualInv2 As OleDbDataReader
        dtrManualInv2 = MyInvCmd.ExecuteReader
        Dim lngRowNum2 As Integer
        lngRowNum2 = 0

        Do While dtrManualInv2.Read = True

            Dim dblMIAmt As Double = 0
            Dim dblMIRate As Double = 0
            Dim dblMITaxAmt As Double = 0
            Dim dblMITot As Double = 0
            Dim dblMIPercentTot As Double = 0

            Dim row As DataRow = myTable.NewRow

            Call fp_AddListEntry()

            ' Expense lines continue the lngRowNum numbering after the activity lines, so arrays
            ' and ArrayNum stay one continuous sequence.
            fs_MIDescription(lngRowNum) = dtrManualInv2("BEDescription") & ""
            If IsDBNull(dtrManualInv2("BEUnits")) = False And IsDBNull(dtrManualInv2("BEAmt")) = False Then
                If IsDBNull(dtrManualInv2("PercentComplete")) = False Then
                    ' The amount is units × unit amount, raised by the markup percent when
                    ' present. The three tax rates are summed into one percent. Example: 2 × 100 =
                    ' 200, markup 10 gives 220, and rates 5 + 3 = 8 give tax 17.6 and full total
                    ' 237.6. At 50% complete the line total becomes (220 + 17.6) × 0.5 = 118.8.
                    dblMIAmt = CDbl(dtrManualInv2("BEUnits")) * CDbl(dtrManualInv2("BEAmt"))

                    If IsDBNull(dtrManualInv2("BEMarkUp")) = False Then dblMIAmt = dblMIAmt * (1 + (dtrManualInv2("BEMarkUp") / 100))
                    If IsDBNull(dtrManualInv2("BETax1_Rate")) = False Then dblMIRate = dtrManualInv2("BETax1_Rate")
                    If IsDBNull(dtrManualInv2("BETax2_Rate")) = False Then dblMIRate = dblMIRate + dtrManualInv2("BETax2_Rate")
                    If IsDBNull(dtrManualInv2("BETax3_Rate")) = False Then dblMIRate = dblMIRate + dtrManualInv2("BETax3_Rate")
                    dblMITot = (dblMIAmt * (1 + (dblMIRate / 100)))
                    dblMITaxAmt = (dblMIAmt * (dblMIRate / 100))
                    dblMIPercentTot = (dblMIAmt + dblMITaxAmt) * (CDbl(dtrManualInv2("PercentComplete")) / 100)
                    dblMITot = dblMIPercentTot

                    fs_PercentComplete(lngRowNum) = dtrManualInv2("PercentComplete") & ""

                    dblMIAmt = CDbl(FormatNumber(dblMIAmt, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblMITot = CDbl(FormatNumber(dblMITot, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblMITaxAmt = CDbl(FormatNumber(dblMITaxAmt, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblMIRate = CDbl(FormatNumber(dblMIRate, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblMIPercentTot = CDbl(FormatNumber(dblMIPercentTot, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))

                    InvoiceItemAmounts(lngRowNum) = CStr(dblMIAmt)
                    InvoiceItemTotals(lngRowNum) = CStr(dblMITot)

                    ' The percent total here uses the rounded pre-tax amount (220 × 0.5 = 110 in
                    ' the example), while InvoiceItemTotals includes tax. The tax amount is also
                    ' scaled by the percent: 17.6 × 0.5 = 8.8.
                    fd_MIPercentCompleteToTal(lngRowNum) = dblMIAmt * (CDbl(dtrManualInv2("PercentComplete")) / 100)
                    InvoiceItemTaxRates(lngRowNum) = dblMIRate
                    InvoiceItemTaxAmounts(lngRowNum) = dblMITaxAmt * (CDbl(dtrManualInv2("PercentComplete")) / 100)
                    fs_ItemID(lngRowNum) = dtrManualInv2("ExpID") & ""
                    fs_ItemType(lngRowNum) = "0"

                Else

                    dblMIAmt = CDbl(dtrManualInv2("BEUnits")) * CDbl(dtrManualInv2("BEAmt"))
                    If IsDBNull(dtrManualInv2("BEMarkUp")) = False Then dblMIAmt = dblMIAmt * (1 + (dtrManualInv2("BEMarkUp") / 100))
                    ' With no PercentComplete, the percent total is the full marked-up amount
                    ' before tax, and the line total is amount plus tax.
                    dblMIPercentTot = dblMIAmt
                    If IsDBNull(dtrManualInv2("BETax1_Rate")) = False Then dblMIRate = dtrManualInv2("BETax1_Rate")
                    If IsDBNull(dtrManualInv2("BETax2_Rate")) = False Then dblMIRate = dblMIRate + dtrManualInv2("BETax2_Rate")
                    If IsDBNull(dtrManualInv2("BETax3_Rate")) = False Then dblMIRate = dblMIRate + dtrManualInv2("BETax3_Rate")
                    dblMITot = (dblMIAmt * (1 + (dblMIRate / 100)))
                    dblMITaxAmt = (dblMIAmt * (dblMIRate / 100))

                    fs_PercentComplete(lngRowNum) = ""

                    dblMIAmt = CDbl(FormatNumber(dblMIAmt, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblMITot = CDbl(FormatNumber(dblMITot, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblMITaxAmt = CDbl(FormatNumber(dblMITaxAmt, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblMIRate = CDbl(FormatNumber(dblMIRate, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblMIPercentTot = CDbl(FormatNumber(dblMIPercentTot, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))


                    InvoiceItemAmounts(lngRowNum) = CStr(dblMIAmt)
                    InvoiceItemTotals(lngRowNum) = CStr(dblMITot)

                    fd_MIPercentCompleteToTal(lngRowNum) = dblMIPercentTot
                    InvoiceItemTaxRates(lngRowNum) = dblMIRate
                    InvoiceItemTaxAmounts(lngRowNum) = dblMITaxAmt
                    fs_ItemID(lngRowNum) = dtrManualInv2("ExpID") & ""
                    fs_ItemType(lngRowNum) = "0"

                End If
            End If

            ' Every expense line is flagged as an expense, whichever branch ran, and gets ExpFlag
            ' -1 in the grid row.
            fb_ExpFlag(lngRowNum) = True
            fb_Memo(lngRowNum) = ""

            Dim row2 As DataRow = myTable.NewRow()

            row2("Description") = dtrManualInv2("BEDescription") & ""
            If dblMIAmt <> 0 Then row2("Amount") = CStr(dblMIAmt)
            If dtrManualInv2("PercentComplete") & "" <> "" Then row2("PercentComplete") = CDbl(dtrManualInv2("PercentComplete") & "")
            row2("Taxpercent") = dblMIRate
            row2("TaxAmt") = dblMITaxAmt
            ' The total cell is left blank when the amount is zero, matching the Amount cell.
            If dblMIAmt <> 0 Then row2("TotalAmt") = CStr(dblMITot)
            row2("ArrayNum") = lngRowNum
            row2("ExpFlag") = -1
            row2("ManInvItemID") = dtrManualInv2("ExpID") & ""
            row2("ManInvItemType") = "0"

            fi_LastRowNum = lngRowNum + 1
            fi_RowNum = lngRowNum + 1
            lngRowNum = lngRowNum + 1

            myTable.Rows.Add(row2)

        Loop

        dtrManualInv2.Close()
        dtrManualInv2 = Nothing


        'Get budget and funds avaiable
        If txtProjectID.Text.Trim <> "" Then

            ' Sums billed amounts on this project's transactions that carry an invoice number
            ' other than '0' and have no PayID. Single quotes in the project ID are doubled before
            ' it is embedded in the SQL text.
            strSQL = "SELECT SUM(TransactionInvBillAmt) FROM TransactionTable WHERE ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "' AND PayID IS NULL AND TransactionInvNum <> '0' ;"

            Dim dblAmtBilledOnProject As Double = CDbl(gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection)))

            strSQL = "SELECT SUM(InvRetainerAmtApplied) FROM TransactionTable WHERE ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "' AND PayID IS NULL AND TransactionInvNum <> '0' ;"

            Dim dblRetPmtApplied As Double = CDbl(gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection)))

            ' Billed amount plus retainer applied is negated to form a deduction line. Example:
            ' 1500 billed and 200 retainer give -1700.
            Dim dblAmtLeftToBill As Double = (dblAmtBilledOnProject + dblRetPmtApplied) * -1


            Dim row2 As DataRow = myTable.NewRow()

            row2("Description") = "Less Amount Billed"
            ' The deduction line also gets an array slot, so the arrays and the table keep the
            ' same count.
            Call fp_AddListEntry()
            fs_MIDescription(lngRowNum) = "Less Amount Billed"

            If dblAmtLeftToBill <> 0 Then
                row2("Amount") = CStr(dblAmtLeftToBill)

                ' The arrays receive a currency-formatted string, while the grid row receives the
                ' plain number as text.
                InvoiceItemAmounts(lngRowNum) = FormatCurrency(CStr(dblAmtLeftToBill), , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            Else
                row2("Amount") = FormatCurrency("0", , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                InvoiceItemAmounts(lngRowNum) = "0"
            End If
            ' The deduction is copied into the percent-complete totals so it counts there as well.
            fd_MIPercentCompleteToTal(lngRowNum) = InvoiceItemAmounts(lngRowNum)

            row2("Taxpercent") = ""
            row2("TaxAmt") = ""
            If dblAmtLeftToBill <> 0 Then
                row2("TotalAmt") = CStr(dblAmtLeftToBill)
                InvoiceItemTotals(lngRowNum) = FormatCurrency(CStr(dblAmtLeftToBill), , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            Else
                row2("TotalAmt") = FormatCurrency("0", , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                InvoiceItemTotals(lngRowNum) = 0
            End If
            row2("ArrayNum") = lngRowNum
            ' The deduction row is flagged like an expense but has no item ID or item type.
            row2("ExpFlag") = -1
            fi_LastRowNum = lngRowNum + 1
            fi_RowNum = lngRowNum + 1
            lngRowNum = lngRowNum + 1
            myTable.Rows.Add(row2)

        End If


        ' Pads the table to at least ten rows and rebinds the grid on the first page.
        Call fp_PopulateManualInvoiceGrid()

        ' Clears any grid selection left from before the rebuild.
        grdManualInv.SelectedIndex = -1

        'Save current data to table.
        Session("MInvmyTable") = myTable

        'Populate Misc amount based on estimate if avaiable

        mskMisc.Text = gf_ExecuteQueryScalar("SELECT SUM(BudgetMiscAmt) FROM Budget WHERE BudgetID = '" & pstrEstimateID.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

        ' Totals are recalculated last, after every line and the misc amount are in place.
        fp_CalcArrayTotsLoop()

    End Sub

    ''' <summary>
    ''' Loads an existing invoice by its transaction ID. The string is parsed as a GUID first; an
    ''' empty ID exits without change.
    ''' </summary>
    Private Sub fp_CreateInvFromExistingInv(ByVal pstrTransactionID As String)


        On Error Resume Next
        If pstrTransactionID = "" Then Exit Sub

        Dim guidTransactionID As New Guid(pstrTransactionID)

        Call fp_GetOldInv(guidTransactionID)

    End Sub

    ''' <summary>
    ''' Choosing a budget rebuilds the invoice lines from that budget, using the trimmed selected
    ''' value.
    ''' </summary>
    Protected Sub ddBudget_SelectedIndexChanged(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles ddBudget.SelectedIndexChanged

        Call fp_CreateInvFromBudget(ddBudget.SelectedValue.Trim)

    End Sub

    ''' <summary>
    ''' Adds client script to grid rows as they bind. In the edit row and the footer, typing in the
    ''' item-ID box calls GetItems to look up matching items, browser autocomplete is turned off,
    ''' and leaving the box hides the match list. Each data row's delete button asks for
    ''' confirmation first; returning false from confirm cancels the postback.
    ''' </summary>
    Protected Sub grdManualInv_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdManualInv.ItemDataBound


        If e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.Footer Then
            ' UniqueID is passed to hideListbox so the script can tell which row's box lost focus.
            Dim strClientID As String = e.Item.UniqueID
            If e.Item.ItemType = ListItemType.EditItem Then
                CType(e.Item.FindControl("txtEditItemID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItems(this,event,'MIItemsTableAJAX',false)")
                CType(e.Item.FindControl("txtEditItemID"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtEditItemID"), TextBox).Attributes.Add("onblur", "javascript:hideListbox('lstMatch','" + strClientID + "')")
            End If
            If e.Item.ItemType = ListItemType.Footer Then
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItems(this,event,'MIItemsTableAJAX',false)")
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("onblur", "javascript:hideListbox('lstMatch','" + strClientID + "')")
            End If
        End If

        'EDIT DELETE BUTTONS
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            CType(e.Item.Cells(0).FindControl("btnDel"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are You Sure You want To Delete The Line Item?');")
        End If

    End Sub


    Private Sub grdManaulInv_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdManualInv.PageIndexChanged

        Try

            ' Edit mode is cancelled before the page changes, then the grid is rebound at the new
            ' page. Any exception is swallowed, so a failed rebind leaves the page as it was.
            grdManualInv.CurrentPageIndex = e.NewPageIndex
            grdManualInv.EditItemIndex = -1
            Call fp_PopulateManualInvoiceGrid(grdManualInv.CurrentPageIndex)

        Catch
            'Capture the page exceptions please.  I do not like seeing an ugly exception and end user.
        End Try

    End Sub

    Protected Sub grdManaulInv_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdManualInv.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Binds the session table to the grid. Tables under ten rows are first padded with blank rows,
    ''' each with its own array slot, so the grid always fills its first page. Page size comes from
    ''' ddRows, and an optional sort is applied. NotAllRows is not read here.
    ''' </summary>
    Public Sub fp_PopulateManualInvoiceGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)

        Try

            ' Both branches end with CurrentPageIndex equal to PageNumber.
            If PageNumber = 0 Then
                grdManualInv.CurrentPageIndex = 0
            Else
                grdManualInv.CurrentPageIndex = PageNumber
            End If

            myTable = CType(Session("MInvmyTable"), DataTable)
            If myTable.Rows.Count < 10 Then
                Dim x As Integer
                ' Example: with 3 rows, x runs from 3 to 9 and adds 7 blank rows with ArrayNum 3
                ' through 9. Their array slots are emptied, and their expense flag is False.
                For x = myTable.Rows.Count To 9
                    'add extra grid row so all grids show to bottom of first page

                    Dim row As DataRow = myTable.NewRow
                    row("ExpFlag") = False
                    row("ArrayNum") = x
                    myTable.Rows.Add(row)

                    fp_AddListEntry()
                    fs_MIDescription(x) = ""
                    InvoiceItemAmounts(x) = ""
                    fs_PercentComplete(x) = ""
                    InvoiceItemTaxRates(x) = 0
                    InvoiceItemTaxAmounts(x) = 0
                    InvoiceItemTotals(x) = 0
                    fd_MIPercentCompleteToTal(x) = 0
                    fb_ExpFlag(x) = False
                    fs_ItemID(x) = ""
                    fs_ItemType(x) = ""

                Next
            End If
            ' CInt throws if ddRows has no numeric selection; the Catch below then swallows the
            ' error and the grid is not rebound.
            grdManualInv.PageSize = CInt(ddRows.SelectedValue)

            Dim dv As DataView
            dv = myTable.DefaultView

            If sortField <> "" Then
                ' The direction flips on every call while sortField is set, including page
                ' changes. A missing SortToggle reads as False, so the first call sorts ascending,
                ' the next descending, and so on.
                If CBool(ViewState("SortToggle")) Then
                    dv.Sort = sortField & " DESC "
                Else
                    dv.Sort = sortField & " ASC "
                End If
                ViewState("SortToggle") = Not CBool(ViewState("SortToggle"))

            End If

            ' The grid binds to the table's default view, so the sort set above applies.
            grdManualInv.DataSource = dv
            grdManualInv.DataBind()

        Catch ex As Exception

        End Try


    End Sub

End Class
