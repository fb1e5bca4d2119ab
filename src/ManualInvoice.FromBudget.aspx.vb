' Builds a manual invoice's lines from a stored budget: labor activities first, then expenses,
' then, when a project is set, a negative line for amounts already billed. Each item is written
' twice, into a row of the grid table kept in Session and into the page's per-item lists at the
' same index, and the row's ArrayNum column links the two. Expense amounts add markup, summed item
' tax rates and a margin tax taken from the project, and both kinds of item are scaled by percent
' complete when one is set. Two row counters live in Session under fixed keys, so each user keeps
' their own values across postbacks even though the properties are Shared. After filling, the
' method redraws the grid, saves the table back to Session, sets the misc amount and recalculates
' the list totals.
#Region " Imports "

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext

#End Region

Partial Class ManualInvoice
    Inherits System.Web.UI.Page

#Region " Declarations "

    ''' <summary>
    ''' Shared, yet backed by Session, so each user session keeps its own value across postbacks; a
    ''' key that was never set reads back as 0 through CType.
    ''' </summary>
    Private Shared Property fi_RowNum As Integer
        Get
            Return CType(HttpContext.Current.Session("MInvRowNum"), Integer)
        End Get
        Set(ByVal value As Integer)
            HttpContext.Current.Session("MInvRowNum") = value
        End Set
    End Property
    ''' <summary>
    ''' The budget loader keeps this equal to fi_RowNum: both are set to one past the last index
    ''' written.
    ''' </summary>
    Private Shared Property fi_LastRowNum As Integer
        Get
            Return CType(HttpContext.Current.Session("MInvLastRowNum"), Integer)
        End Get
        Set(ByVal value As Integer)
            HttpContext.Current.Session("MInvLastRowNum") = value
        End Set
    End Property

#End Region

#Region "Budget"
    ''' <summary>
    ''' Rebuilds every invoice line from the budget with this ID, replacing what the grid and the
    ''' lists held; the project is read from txtProjectID, not from the budget.
    ''' </summary>
    Private Sub fp_CreateInvFromBudget(ByVal pstrBudgetID As String)
        ' A failing statement, such as a conversion of a NULL scalar or a failed query, is skipped
        ' and execution resumes at the next one, so the method can finish with partial data
        ' instead of raising.
        On Error Resume Next
        Dim strSQL As String
        Dim sCmd As OleDbCommand
        Dim dReader As OleDbDataReader

        'Get values from budget to populate fields on Misc Exp Expander
        Dim dblMargin As Double
        ' True when the margin tax is figured on the expense amount alone; False when it is
        ' figured on the amount plus item tax.
        Dim blnMETNoItemTax As Boolean

        ' An empty ID returns before any list, grid or dropdown is touched.
        If pstrBudgetID = "" Then
            Exit Sub
        End If

        blnMETNoItemTax = False

        strSQL = "SELECT MainExpenseTax FROM Project " & _
                 "WHERE ProjectID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "';"
        ' The project's margin rate in percent; it is applied to every expense line below, with or
        ' without a percent complete.
        dblMargin = CDbl(gf_ExecuteQueryScalar(strSQL, CType(Session.Item("cnGlobal"), OleDbConnection)))

        ' The project flag is checked first, and the client flag of the project's client only when
        ' that one is not set; a value of -1 in either turns the flag on.
        If gf_ExecuteQueryScalar("SELECT MAX(METNoItemTax) FROM Project " & _
         "WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "'", CType(Session.Item("cnGlobal"), OleDbConnection)) = "-1" Then
            blnMETNoItemTax = True
        ElseIf gf_ExecuteQueryScalar("SELECT MAX(METNoItemTax) FROM Client " & _
                    "WHERE ClientID IN (SELECT ClientID FROM Project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "')", CType(Session.Item("cnGlobal"), OleDbConnection)) = "-1" Then

            blnMETNoItemTax = True
        Else
            blnMETNoItemTax = False
        End If

        'Reset those dropdown boxes
        ddPrevInvoice.SelectedValue = ""
        ' Both selectors are cleared so neither still shows a choice once the budget supplies the
        ' lines.
        ddEstimate.SelectedValue = ""

        sCmd = New OleDbCommand

        '*****************************************************
        'get budget labor items
        strSQL = "SELECT BADescription, BAHours, BARate , " & _
                 "PercentComplete, ActivityID " & _
                 "FROM BudgetActivity " & _
                 "WHERE BudgetID = ?;"

        With sCmd
            .Connection = CType(Session.Item("cnGlobal"), OleDbConnection)
            .CommandType = CommandType.Text
            .CommandText = strSQL
            ' The budget ID is passed as a parameter; the same parameter serves the expense query
            ' later, because the command object is reused.
            .Parameters.AddWithValue("@BudgetID", pstrBudgetID)
        End With

        ' Only one reader is open at a time on the shared connection; each is closed after its
        ' loop, before the next query runs.
        dReader = sCmd.ExecuteReader()

        ' The lists are reset before any entries are added for this budget.
        ' The client and contact IDs are kept through the reset, as AutoFill keeps them.
        Dim pstr_TempClientID As String = fs_CurrClientID
        Dim pstr_TempCliConID As String = fs_CurrCliConID
        fp_ResetGlobalVariables(False)
        fs_CurrClientID = pstr_TempClientID
        fs_CurrCliConID = pstr_TempCliConID

        'Assumption is that the grid is already empty
        myTable = CType(Session.Item("MInvmyTable"), DataTable)
        ' Rows are cleared from the session's table object itself, so its columns remain for the
        ' rows built below.
        myTable.Clear()

        Dim i As Integer
        ' i is one index shared by all three sections: labor items take 0 to n-1, expenses follow,
        ' and the billed line comes last.
        i = 0

        Dim row As DataRow
        Dim dblLaborAmt As Double
        Dim dblLaborTot As Double

        Do While dReader IsNot Nothing AndAlso dReader.Read
            'Labor Items
            'Initialize Values
            dblLaborAmt = 0
            dblLaborTot = 0

            row = myTable.NewRow
            ' Called before index i is written, so every list has a slot for this item.
            fp_AddListEntry()

            fs_MIDescription.Item(i) = dReader("BADescription") & ("")

            ' When rate or hours is NULL, the amount and total for this index are not written to
            ' the lists and the grid row gets no Amount or TotalAmt, while the other fields are
            ' still filled.
            If Not IsDBNull(dReader("BARate")) And Not IsDBNull(dReader("BAHours")) Then
                If Not IsDBNull(dReader("PercentComplete")) Then
                    ' With a percent complete, the amount is the full rate times hours and the
                    ' total is that share of it: rate 80, hours 10 and 25 percent give 800 and
                    ' 200.
                    dblLaborAmt = (CDbl(dReader("BARate")) * CDbl(dReader("BAHours")))
                    dblLaborTot = ((CDbl(dReader("BARate")) * CDbl(dReader("BAHours"))) * (CDbl(dReader("PercentComplete")) / 100))

                    ' FormatNumber with -1 digits uses the current culture's default decimal
                    ' count, and CDbl parses the text back, so the value ends up rounded to that
                    ' many places.
                    dblLaborAmt = CDbl(FormatNumber(dblLaborAmt, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    InvoiceItemAmounts.Item(i) = CStr(dblLaborAmt)
                    fs_PercentComplete.Item(i) = dReader("PercentComplete")

                    dblLaborTot = CDbl(FormatNumber(dblLaborTot, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    InvoiceItemTotals.Item(i) = dblLaborTot
                    fd_MIPercentCompleteToTal.Item(i) = (dblLaborTot)
                Else
                    ' Without a percent complete, the total equals the full amount and the percent
                    ' text is blank.
                    dblLaborAmt = (CDbl(dReader("BARate")) * CDbl(dReader("BAHours")))
                    dblLaborTot = dblLaborAmt

                    fs_PercentComplete.Item(i) = ""

                    dblLaborAmt = CDbl(FormatNumber(dblLaborAmt, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    InvoiceItemAmounts.Item(i) = CStr(dblLaborAmt)

                    dblLaborTot = CDbl(FormatNumber(dblLaborTot, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    InvoiceItemTotals.Item(i) = dblLaborTot
                    fd_MIPercentCompleteToTal.Item(i) = dblLaborTot
                End If
            End If

            ' Labor lines carry no tax: rate and amount are 0 and the expense flag is False.
            InvoiceItemTaxRates.Item(i) = 0
            InvoiceItemTaxAmounts.Item(i) = 0
            fb_ExpFlag.Item(i) = False
            fb_Memo.Item(i) = ""
            fs_ItemID.Item(i) = dReader("ActivityID") & ""
            ' Item type 1 marks a labor activity; expense lines use 0.
            fs_ItemType.Item(i) = "1"

            row = myTable.NewRow()
            row.Item("Description") = dReader("BADescription") & ""
            ' A zero amount leaves Amount and TotalAmt unset, so those cells stay blank.
            If dblLaborAmt <> 0 Then row.Item("Amount") = CStr(dblLaborAmt)
            ' Empty text serves as the NULL test, because DBNull concatenated with an empty string
            ' yields an empty string.
            If dReader("PercentComplete") & "" <> "" Then row.Item("PercentComplete") = CDbl(dReader("PercentComplete") & "")
            row.Item("Taxpercent") = 0
            row.Item("TaxAmt") = 0
            If dblLaborAmt <> 0 Then row.Item("TotalAmt") = CStr(dblLaborTot)
            ' ArrayNum ties the grid row to index i of the lists, which keeps the two in step.
            row.Item("ArrayNum") = i
            ' 0 here, and -1 on expense and billed rows, mirror the Boolean list flag as numbers.
            row.Item("ExpFlag") = 0
            row.Item("ManInvItemID") = dReader("ActivityID") & ""
            row.Item("ManInvItemType") = "1"

            ' Both counters are set to one past the index just written, so after the loops they
            ' equal the number of rows.
            fi_LastRowNum = i + 1
            fi_RowNum = i + 1
            i = i + 1
            myTable.Rows.Add(row)
        Loop
        dReader.Close()
        dReader = Nothing

        'Expenses
        'Get Budget Expense items
        'The command still holds the BudgetID parameter

        strSQL = "SELECT BEDescription, BEUnits, BEMarkUp, BEAmt, BETax1_Rate, " & _
                 "BETax2_Rate, BETax3_Rate, PercentComplete, ExpID "
        strSQL = strSQL & "FROM BudgetExpense " & _
                 "WHERE BudgetID = ?;"

        ' Only the text changes; the BudgetID parameter from the labor query is still attached.
        sCmd.CommandText = strSQL
        dReader = sCmd.ExecuteReader()

        Dim dblExpUnits As Double
        Dim dblExpTaxRate As Double
        Dim dblExpTaxAmt As Double
        Dim dblExpTot As Double
        Dim dblExpTotal As Double
        Dim dblStdMargin As Double
        Dim rowExp As DataRow

        Do While dReader IsNot Nothing AndAlso dReader.Read
            'Expense Items
            'Initialize Values
            dblExpUnits = 0
            dblExpTaxRate = 0
            dblExpTaxAmt = 0
            dblExpTot = 0
            dblExpTotal = 0

            rowExp = myTable.NewRow()
            fp_AddListEntry()

            fs_MIDescription.Item(i) = dReader("BEDescription") & ("")

            If Not IsDBNull(dReader("BEUnits")) And Not IsDBNull(dReader("BEAmt")) Then
                If Not IsDBNull(dReader("PercentComplete")) Then
                    ' The amount is units times unit amount, raised by BEMarkUp percent when
                    ' present; the three tax rates add into one rate, and a NULL rate counts as
                    ' nothing.
                    dblExpUnits = CDbl(dReader("BEUnits")) * CDbl(dReader("BEAmt"))
                    dblExpTotal = CDbl(dReader("BEUnits")) * CDbl(dReader("BEAmt")) * (CDbl(dReader("PercentComplete")) / 100)
                    If Not IsDBNull(dReader("BEMarkUp")) Then
                        dblExpUnits = dblExpUnits * (1 + (dReader("BEMarkUp") / 100))
                    End If

                    If Not IsDBNull(dReader("BETax1_Rate")) Then
                        dblExpTaxRate = CDbl(dReader("BETax1_Rate"))
                    End If

                    If Not IsDBNull(dReader("BETax2_Rate")) Then
                        dblExpTaxRate = dblExpTaxRate + dReader("BETax2_Rate")
                    End If

                    If Not IsDBNull(dReader("BETax3_Rate")) Then
                        dblExpTaxRate = dblExpTaxRate + dReader("BETax3_Rate")
                    End If
                    dblExpTot = dblExpUnits * (1 + (dblExpTaxRate / 100))
                    dblExpTaxAmt = dblExpUnits * (dblExpTaxRate / 100)
                    fs_PercentComplete.Item(i) = dReader("PercentComplete") & ""

                    ' Calculate Tax at Tax Margin (MET)
                    dblStdMargin = dblMargin
                    ' The margin tax base follows the flag: the amount only, or the amount plus
                    ' item tax.
                    If blnMETNoItemTax Then
                        dblStdMargin = (dblExpUnits * dblStdMargin) / 100
                    Else
                        dblStdMargin = ((dblExpUnits + dblExpTaxAmt) * dblStdMargin) / 100
                    End If

                    dblExpTaxAmt = dblExpTaxAmt + dblStdMargin
                    ' The effective rate folds the margin tax into the item tax. For example, 2
                    ' units at 50 with a 10 markup give 110, and tax rates of 5 and 3 give 8.8. A
                    ' margin of 10 on 118.8 adds 11.88, so the tax is 20.68 and the rate is 18.8.
                    ' A zero amount gives a rate of 0.
                    If dblExpUnits <> 0 Then dblExpTaxRate = (dblExpTaxAmt / dblExpUnits) * 100 Else dblExpTaxRate = 0

                    ' Calculate Percent Complete
                    dblExpTotal = (dblExpUnits + dblExpTaxAmt) * (CDbl(dReader("PercentComplete")) / 100)
                    ' Continuing the example above at 50 percent complete, the total is 130.68
                    ' times 0.5, or 65.34; the percent-complete list gets 110 times 0.5, or 55,
                    ' and the tax-amount list gets 20.68 times 0.5, or 10.34.
                    dblExpTot = dblExpTotal

                    ' Each figure is rounded the same way as the labor values before it is stored.
                    dblExpUnits = CDbl(FormatNumber(dblExpUnits, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblExpTot = CDbl(FormatNumber(dblExpTot, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblExpTaxAmt = CDbl(FormatNumber(dblExpTaxAmt, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblExpTaxRate = CDbl(FormatNumber(dblExpTaxRate, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblExpTotal = CDbl(FormatNumber(dblExpTotal, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))

                    InvoiceItemAmounts.Item(i) = CStr(dblExpUnits)
                    InvoiceItemTotals.Item(i) = CStr(dblExpTot)
                    ' The list keeps the effective rate, which includes the margin tax, not the
                    ' plain sum of the item rates.
                    InvoiceItemTaxRates.Item(i) = dblExpTaxRate
                    fd_MIPercentCompleteToTal.Item(i) = dblExpUnits * (CDbl(dReader("PercentComplete")) / 100)
                    ' In this branch the tax-amount list holds the tax scaled by percent complete,
                    ' while the grid row below shows the full tax.
                    InvoiceItemTaxAmounts.Item(i) = dblExpTaxAmt * (CDbl(dReader("PercentComplete")) / 100)

                    fs_ItemID.Item(i) = dReader("ExpID") & ""
                    fs_ItemType.Item(i) = "0"
                Else
                    ' Without a percent complete, the same markup, tax and margin steps run and
                    ' the total is the full amount plus tax: in the example, 110 plus 20.68 gives
                    ' 130.68.
                    fs_PercentComplete.Item(i) = ""

                    dblExpUnits = (CDbl(dReader("BEUnits")) * CDbl(dReader("BEAmt")))

                    If Not IsDBNull(dReader("BEMarkUp")) Then
                        dblExpUnits = dblExpUnits * (1 + (dReader("BEMarkUp") / 100))
                    End If

                    dblExpTotal = dblExpUnits

                    If Not IsDBNull(dReader("BETax1_Rate")) Then
                        dblExpTaxRate = CDbl(dReader("BETax1_Rate"))
                    End If

                    If Not IsDBNull(dReader("BETax2_Rate")) Then
                        dblExpTaxRate = dblExpTaxRate + dReader("BETax2_Rate")
                    End If

                    If Not IsDBNull(dReader("BETax3_Rate")) Then
                        dblExpTaxRate = dblExpTaxRate + dReader("BETax3_Rate")
                    End If

                    dblExpTot = (dblExpUnits * (1 + (dblExpTaxRate / 100)))
                    dblExpTaxAmt = (dblExpUnits * (dblExpTaxRate / 100))


                    ' Calculate Tax at Tax Margin (MET)
                    dblStdMargin = dblMargin
                    If blnMETNoItemTax Then
                        dblStdMargin = (dblExpUnits * dblStdMargin) / 100
                    Else
                        dblStdMargin = ((dblExpUnits + dblExpTaxAmt) * dblStdMargin) / 100
                    End If


                    dblExpTaxAmt = dblExpTaxAmt + dblStdMargin

                    If dblExpUnits <> 0 Then dblExpTaxRate = (dblExpTaxAmt / dblExpUnits) * 100 Else dblExpTaxRate = 0

                    dblExpTot = dblExpUnits + dblExpTaxAmt
                    dblExpUnits = CDbl(FormatNumber(dblExpUnits, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblExpTot = CDbl(FormatNumber(dblExpTot, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblExpTaxAmt = CDbl(FormatNumber(dblExpTaxAmt, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblExpTaxRate = CDbl(FormatNumber(dblExpTaxRate, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                    dblExpTotal = CDbl(FormatNumber(dblExpTotal, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))

                    InvoiceItemAmounts.Item(i) = CStr(dblExpUnits)

                    InvoiceItemTotals.Item(i) = CStr(dblExpTot)

                    InvoiceItemTaxRates.Item(i) = dblExpTaxRate
                    InvoiceItemTaxAmounts.Item(i) = dblExpTaxAmt
                    ' dblExpTotal here is the marked-up amount, so the percent-complete list gets
                    ' the full amount.
                    fd_MIPercentCompleteToTal.Item(i) = dblExpTotal

                    fs_ItemID.Item(i) = dReader("ExpID") & ""
                    fs_ItemType.Item(i) = "0"
                End If
            End If

            ' These are set again for every expense row, so items whose units or amount is NULL
            ' still get their ID, type 0 and the expense flag.
            fs_ItemID.Item(i) = dReader("ExpID") & ""
            fs_ItemType.Item(i) = "0"
            fb_ExpFlag.Item(i) = True
            fb_Memo.Item(i) = ""

            rowExp = myTable.NewRow()
            rowExp.Item("Description") = dReader("BEDescription") & ""
            ' As with labor, a zero amount leaves Amount and TotalAmt blank; the tax columns are
            ' always filled, with 0 when no tax was figured.
            If dblExpUnits <> 0 Then rowExp.Item("Amount") = CStr(dblExpUnits)
            If dReader("PercentComplete") & "" <> "" Then rowExp.Item("PercentComplete") = CDbl(dReader("PercentComplete") & "")
            rowExp.Item("Taxpercent") = dblExpTaxRate
            rowExp.Item("TaxAmt") = dblExpTaxAmt
            If dblExpUnits <> 0 Then rowExp.Item("TotalAmt") = CStr(dblExpTot)
            rowExp.Item("ArrayNum") = i
            rowExp.Item("ExpFlag") = (-1)
            rowExp.Item("ManInvItemID") = dReader("ExpID") & ""
            rowExp.Item("ManInvItemType") = "0"

            fi_LastRowNum = i + 1
            fi_RowNum = i + 1
            i = i + 1
            myTable.Rows.Add(rowExp)
        Loop
        dReader.Close()
        dReader = Nothing

        ' The billed line is added only when a project ID is present; without one, the invoice
        ' holds labor and expense lines only.
        If txtProjectID.Text.Trim <> "" Then

            'Get amounts already billed
            strSQL = "SELECT SUM(TransactionInvBillAmt) " & _
                     "FROM TransactionTable " & _
                     "WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & _
                     "' AND PayID IS NULL AND TransactionInvNum <> '0' ;"
            ' Sums invoice bill amounts over the project's transactions that have an invoice
            ' number other than '0' and no PayID.
            Dim totalBilled As Double = CDbl(gf_ExecuteQueryScalar(strSQL, CType(Session.Item("cnGlobal"), OleDbConnection)))

            strSQL = "SELECT SUM(InvRetainerAmtApplied) " & _
                     "FROM TransactionTable " & _
                     "WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & _
                     "' AND PayID IS NULL AND TransactionInvNum <> '0' ;"
            Dim totalApplied As Double = CDbl(gf_ExecuteQueryScalar(strSQL, CType(Session.Item("cnGlobal"), OleDbConnection)))
            ' Bill amounts and retainer applied are added and negated, so 1000 billed with 200 of
            ' retainer gives a line of -1200 that reduces the invoice.
            totalBilled = (totalBilled + totalApplied) * (-1)

            Dim rowPrevTM As DataRow
            rowPrevTM = myTable.NewRow()
            rowPrevTM("Description") = "Less Amount Billed"
            ' This grid row gets no ManInvItemID or ManInvItemType, and its tax columns are set to
            ' empty text rather than 0.
            fp_AddListEntry()

            fs_MIDescription.Item(i) = "Less Amount Billed"

            If totalBilled <> 0 Then
                ' The list keeps currency-formatted text, while the grid row keeps plain number
                ' text.
                rowPrevTM.Item("Amount") = CStr(totalBilled)
                ' Round to 2 digits
                InvoiceItemAmounts.Item(i) = FormatCurrency(CStr(totalBilled), , , , )
                fd_MIPercentCompleteToTal.Item(i) = InvoiceItemAmounts.Item(i)
            Else
                ' With nothing billed, the row shows a formatted zero and the lists hold 0.
                rowPrevTM("Amount") = FormatCurrency(CStr(0), , , , )
                InvoiceItemAmounts.Item(i) = CStr(0)
                fd_MIPercentCompleteToTal.Item(i) = InvoiceItemAmounts.Item(i)
            End If

            rowPrevTM.Item("Taxpercent") = ""
            rowPrevTM.Item("TaxAmt") = ""

            If totalBilled <> 0 Then
                ' Round to 2 digits
                rowPrevTM.Item("TotalAmt") = CStr(totalBilled)
                InvoiceItemTotals.Item(i) = FormatCurrency(CStr(totalBilled), , , , )
            Else
                rowPrevTM("TotalAmt") = FormatCurrency(CStr(0), , , , )
                InvoiceItemTotals.Item(i) = 0
            End If

            rowPrevTM.Item("ArrayNum") = i
            ' Marked -1, like an expense row.
            rowPrevTM.Item("ExpFlag") = (-1)

            fi_LastRowNum = i + 1
            fi_RowNum = i + 1
            i = i + 1
            myTable.Rows.Add(rowPrevTM)

        End If

        ' Runs only after all rows are added, so the grid draws the complete table.
        fp_PopulateManualInvoiceGrid(0, False)

        ' Clears any selection left from earlier rows.
        grdManualInv.SelectedIndex = -1

        ' Stored back so later postbacks read the rebuilt table.
        Session.Item("MInvmyTable") = myTable

        'Set miscellaneous amount
        mskMisc.Text = gf_ExecuteQueryScalar("SELECT SUM(BudgetMiscAmt) FROM Budget " & _
                                   "WHERE BudgetID = '" & Replace(pstrBudgetID, "'", "''") & "';", CType(Session.Item("cnGlobal"), OleDbConnection))

        ' Calculate Array Amounts
        fp_CalcArrayTotsLoop()


    End Sub
#End Region

End Class
