Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "GLOBAL VARIABLES"

    '***********************************************************
    'Details      : This is the global variable decleration region.
    'Modified     : NA
    'Unused rvbls : NA
    'Reqd rvbls   : NA
    '***********************************************************

    '
#End Region

#Region "Web Controls"

#End Region


#Region "Grid functions"

    '***********************************************************
    'Details      : This is the Group by item code module
    'Modified     : 08/09/2005 for SOW Amt Preprint - Amt proration added
    'Unused rvbls : NA
    'Reqd rvbls   : NA
    '***********************************************************

    Private Sub fp_PopupateGridTE(Optional ByVal lb_FromBS As Boolean = False)

        Dim cmdDetail As New OleDb.OleDbCommand
        Dim datareader As OleDb.OleDbDataReader = Nothing
        Dim ls_QueryStr, ls_TempQuery As String
        Dim ls_String As String = ""
        Dim lbln_MSTNoItemTax As Boolean = False
        ' Project-level service tax percent; it stays 0 when the project has no value, so the
        ' project-tax step below then adds nothing.
        Dim ll_MainTaxID3 As Double
        Dim lrow_Add As DataRow ' New row to be added
        Dim ls_tmp As String
        Dim ls_str As String

        ' Without a project there is nothing to query, so the grid and the row counters are left
        ' as they are.
        If txtProjectID.Text.Trim = "" Then
            Exit Sub
        End If

        Try

            ls_TempQuery = "SELECT MainServiceTax FROM Project WHERE ProjectID=?"
            Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(ls_TempQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            cmd.Parameters.AddWithValue("?", txtProjectID.Text.Trim())
            ' Appending "" turns a null or DBNull scalar into an empty string, so a missing tax
            ' skips the assignment instead of failing the numeric conversion.
            ls_str = cmd.ExecuteScalar & ""
            If ls_str <> "" Then
                ll_MainTaxID3 = ls_str
            End If
            'END
            If CDbl(gf_ExecuteQueryScalar("SELECT MSTNoItemTax FROM Project WHERE ProjectID = '" + txtProjectID.Text.Trim.Replace("'", "''") + "'", Session("cnGlobal"))) = True Then
                ' When set, the project service tax is charged on the bare line amount only;
                ' otherwise it is charged on the amount plus the item's own taxes.
                lbln_MSTNoItemTax = True
            End If

            ' The From and To dropdowns are combined into date strings, then passed through
            ' MakeUSDATE before being embedded as literals in the BETWEEN clause.
            Dim ls_dayFrom = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)

            Dim ls_dayTo = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)

            ls_dayFrom = MakeUSDATE(ls_dayFrom, False)
            ls_dayTo = MakeUSDATE(ls_dayTo, False)

            ' Detail mode returns one row per time entry, so each entry becomes its own invoice
            ' line.
            If chkGroupbyItem.Checked = False Then ' People wants to see every detail in Manual Invoice items
                ls_QueryStr = "SELECT TEDate as pTEDate, TEBill as pTEBill, TEHours as pTEHours, TEDescription as pTEDescription,ActivityID as pActivityID, "
                ls_QueryStr += "TEBillRate as pTEBillRate, TETax1 as pTETax1, TETax2 as pTETax2, TETax3 as pTETax3, WUD as pWUD, "
                ' pChargeAmount is hours × rate × (1 + the three tax percents / 100) × WUD. For
                ' example, 8 h at 50 with 10% total tax and WUD 1 gives 440.
                ls_QueryStr += " (TEHours*TEBillRate*(1+("
                ' The SQL provider gets COALESCE. Any other provider gets the IIF form and,
                ' further down, #-delimited date literals instead of quoted ones.
                If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then ' If Sql database, then query has to be edited
                    ls_QueryStr += "COALESCE(TETax1, 0) + COALESCE(TETax2, 0) + COALESCE(TETax3, 0)"
                Else
                    ls_QueryStr += "IIF(TETax1 = NULL ,0,TETax1) + IIF(TETax2 = NULL ,0,TETax2) + IIF(TETax3 = NULL ,0,TETax3)"
                End If
                ls_QueryStr += ")/100))*WUD AS pChargeAmount "
                ' Only entries with bill status 'L' and TEPosted = -1 for this project are read.
                ' The project ID is the single ? parameter; the dates are concatenated into the
                ' text.
                ls_QueryStr = ls_QueryStr & "FROM TimeEntry WHERE TEBillStatus='L' AND ProjectID=? AND TEPosted=-1 AND (TEDate BETWEEN "
                Select Case Session("gs_DataProvider").ToString.ToUpper
                    Case "SQL"
                        ls_QueryStr += "'" & ls_dayFrom & "' AND '" & ls_dayTo & "') "
                    Case Else
                        ls_QueryStr += "#" & ls_dayFrom & "# AND #" & ls_dayTo & "#) "
                End Select
                ' A call with lb_FromBS narrows the list to entries flagged as extra work.
                If lb_FromBS = True Then
                    ls_QueryStr += "AND TimeEntry.TEXtraWork=-1  "
                End If


                ' Unless non-billable items are requested, only entries whose TEBill is -1 or 1
                ' are kept.
                If chkNonBilllableItems.Checked = False Then
                    ls_QueryStr += "AND (TEBill=-1 or TEBill = 1)"
                End If
                ls_QueryStr += " ORDER BY TEDate;"
            Else ' People doesn't want details
                ' Grouped mode makes one row per ActivityID and TEBill pair. Hours are
                ' pre-multiplied by WUD, and the latest date and the MAX description stand for the
                ' group.
                ls_QueryStr = "SELECT MAX(TEDate) as pTEDate, TEBill as pTEBill, SUM(TEHours*WUD) as pTEHours, MAX(TEDescription) as pTEDescription,ActivityID as pActivityID, " ' Hours*WUD added
                ' The rate is hours-weighted: SUM(rate×hours)/SUM(hours). Each tax is weighted by
                ' line value, so a 10% tax on 100 and 20% on 300 averages to 17.5%.
                ls_QueryStr += "(SUM(TEBillRate*TEHours)/SUM(TEHours)) as pTEBillRate, (SUM(TETax1*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) as pTETax1, " ' Hours*WUD added
                ' pWUD is fixed at 1 because WUD is already folded into pTEHours, so the per-row
                ' multiplication below does not apply it twice.
                ls_QueryStr += "(SUM(TETax2*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) as pTETax2, (SUM(TETax3*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) as pTETax3, 1 as pWUD, " ' Hours*WUD added
                ls_QueryStr += " SUM((TEHours*TEBillRate*(1+("
                If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                    ls_QueryStr += "COALESCE(TETax1, 0) + COALESCE(TETax2, 0) + COALESCE(TETax3, 0)"
                Else
                    ls_QueryStr += "IIF(TETax1 IS NULL ,0,TETax1) + IIF(TETax2 IS NULL ,0,TETax2) + IIF(TETax3 IS NULL ,0,TETax3)"
                End If
                ls_QueryStr += ")/100))*WUD) AS pChargeAmount "
                ls_QueryStr = ls_QueryStr & "FROM TimeEntry WHERE TEBillStatus='L' AND ProjectID=? AND TEPosted=-1 AND (TEDate BETWEEN "
                Select Case Session("gs_DataProvider").ToString.ToUpper
                    Case "SQL"
                        ls_QueryStr += "'" & ls_dayFrom & "' AND '" & ls_dayTo & "') "
                    Case Else
                        ls_QueryStr += "#" & ls_dayFrom & "# AND #" & ls_dayTo & "#) "
                End Select
                If lb_FromBS = True Then
                    ls_QueryStr += "AND TimeEntry.TEXtraWork=-1  "
                End If


                If chkNonBilllableItems.Checked = False Then
                    ls_QueryStr += "AND (TEBill=-1 or TEBill = 1)"
                End If
                ' Grouping on TEBill as well keeps billable and non-billable hours of one activity
                ' on separate lines.
                ls_QueryStr += "GROUP BY ActivityID, TEBill "
                ls_QueryStr += " ORDER BY MAX(TEDate);"


            End If
            ' The same session-held OleDb connection is used for every query in this method.
            cmdDetail = New OleDb.OleDbCommand(ls_QueryStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            cmdDetail.Parameters.AddWithValue("?", txtProjectID.Text.Trim())
            datareader = cmdDetail.ExecuteReader
            Dim li_tmp As Integer

            ' Only a normal load empties myTable. A load with lb_FromBS appends below the rows
            ' already there.
            If lb_FromBS = False Then
                If Not myTable Is Nothing Then
                    myTable.Clear()
                End If
            End If


            ' li_tmp is both the ArrayNum stored in each row and the index into all of the
            ' parallel item arrays. Appending continues from fi_RowNum.
            If lb_FromBS = True Then
                li_tmp = fi_RowNum
            Else
                li_tmp = 0
            End If

            ' The flag lets the "Extra Time" heading row be written once, before the first entry.
            ' It is written only if the query returns at least one row.
            Dim lb_Flag As Boolean = True ' Flag to display the BS total first

            While datareader.Read
                ' With dates shown, each description gets a "date - " prefix, left-padded with
                ' spaces to 19 characters so the descriptions line up.
                If chkShowDates.Checked = True Then
                    ls_tmp = DateValue(datareader("pTEDate")) & " - "
                    ls_tmp = ls_tmp.PadLeft(19, " "c)
                Else
                    ls_tmp = ""
                End If

                ' The heading row carries zero amounts and an empty item ID. It is stored in the
                ' table and the arrays but not passed to fp_AddListEntry. ls_String is still ""
                ' here on the first pass.
                If lb_Flag = True And lb_FromBS = True Then ' Before adding an Item, If it is from Base system then add the sum of Base System and display
                    lrow_Add = myTable.NewRow()
                    lrow_Add("Description") = ls_String & "Extra Time"
                    lrow_Add("Amount") = 0
                    lrow_Add("PercentComplete") = DBNull.Value
                    lrow_Add("Taxpercent") = 0
                    lrow_Add("TaxAmt") = 0
                    lrow_Add("ArrayNum") = li_tmp

                    lrow_Add("ExpFlag") = False
                    ' Add item ID and item Type to this DataRow for Manual Invoice Items
                    lrow_Add("ManInvItemID") = ""
                    lrow_Add("ManInvItemType") = 1 ' Type Pls refer Common.ManualInvoiceItem.vb
                    ' Add item ID and item type done
                    myTable.Rows.Add(lrow_Add)

                    ' The parallel arrays are filled at the same li_tmp as the table row's
                    ' ArrayNum, so the two stay aligned by index.
                    fs_MIDescription(li_tmp) = ls_String & "Extra Time"
                    InvoiceItemAmounts(li_tmp) = 0
                    fs_PercentComplete(li_tmp) = ""
                    InvoiceItemTaxRates(li_tmp) = 0
                    InvoiceItemTaxAmounts(li_tmp) = 0
                    InvoiceItemTotals(li_tmp) = 0
                    fd_MIPercentCompleteToTal(li_tmp) = 0
                    fb_ExpFlag(li_tmp) = False
                    li_tmp = li_tmp + 1
                    lb_Flag = False
                End If
                ' ls_String keeps the last description so it can be reused for the row and the
                ' arrays below.
                ls_String = ls_tmp & datareader("pTEDescription")

                ' A TEBill of 0 means non-billable: the line is kept with every amount at zero.
                If datareader("pTEBill") = 0 Then ' Non Billable
                    lrow_Add = myTable.NewRow()
                    ' The "(No Charge)" suffix is added only to the grid row; fs_MIDescription
                    ' below stores the description without it.
                    lrow_Add("Description") = ls_String & " (No Charge)"
                    lrow_Add("Amount") = 0
                    lrow_Add("PercentComplete") = DBNull.Value
                    lrow_Add("Taxpercent") = 0
                    lrow_Add("TaxAmt") = 0
                    lrow_Add("ArrayNum") = li_tmp

                    lrow_Add("ExpFlag") = False
                    ' Add item ID and item Type to this DataRow for Manual Invoice Items
                    lrow_Add("ManInvItemID") = datareader("pActivityID") & ""
                    lrow_Add("ManInvItemType") = "1" ' Type Pls refer Common.ManualInvoiceItem.vb
                    ' Add item ID and item type done
                    myTable.Rows.Add(lrow_Add)
                    fp_AddListEntry()

                    fs_MIDescription(li_tmp) = ls_String
                    InvoiceItemAmounts(li_tmp) = 0
                    fs_PercentComplete(li_tmp) = ""
                    InvoiceItemTaxRates(li_tmp) = 0
                    InvoiceItemTaxAmounts(li_tmp) = 0
                    InvoiceItemTotals(li_tmp) = 0
                    fd_MIPercentCompleteToTal(li_tmp) = 0
                    fb_ExpFlag(li_tmp) = False
                    ' Add item ID and item Type
                    fs_ItemID(li_tmp) = (datareader("pActivityID") & "")
                    ' Item type "1" marks a time-entry line; expense lines use "0".
                    fs_ItemType(li_tmp) = "1"
                    ' Add item ID and item Type

                Else ' Billable Expense Log item
                    Dim ldbl_ChargeAmt As Double
                    ' The charge is hours × rate × WUD. In grouped mode pWUD is 1 and the hours
                    ' already include WUD.
                    ldbl_ChargeAmt = datareader("pTehours") * datareader("pTeBillRate")
                    ldbl_ChargeAmt = ldbl_ChargeAmt * datareader("pWUD") ' Fix for time entry batch
                    Dim ldbl_TaxPercent, ldbl_TaxAmt, ldbl_MSAMTA As Double

                    If chkGroupbyItem.Checked = True Then ' Taxpercent uesd = (Chargeamt - billrate*hours*wud)* 100/(billrate*hours*wud)
                        ' Grouped rows carry no usable per-line tax, so the rate is recovered from
                        ' the totals. With pChargeAmount 550 and a charge of 500: (550 − 500)/500
                        ' × 100 = 10%.
                        ldbl_TaxPercent = ((datareader("pChargeAmount") - ldbl_ChargeAmt) / ldbl_ChargeAmt) * 100  'Formula derived from Charge amount and Bill rate *hours
                    Else ' Not groupby code, then Taxpercent= Tax1+Tax2+Tax3
                        ' In detail mode the three tax percents are summed, and empty (null) ones
                        ' are skipped.
                        ldbl_TaxPercent = 0
                        'SOW Amt Preprint
                        If datareader("pTETax1").ToString <> "" Then
                            ldbl_TaxPercent += datareader("pTETax1")
                        End If
                        If datareader("pTETax2").ToString <> "" Then
                            ldbl_TaxPercent += datareader("pTETax2")
                        End If
                        If datareader("pTETax3").ToString <> "" Then
                            ldbl_TaxPercent += datareader("pTETax3")
                        End If
                        'SOW Amt Preprint
                    End If
                    ' Item tax amount = percent × charge / 100; for example, 10% of 500 gives 50.
                    ldbl_TaxAmt = ldbl_TaxPercent * 0.01 * ldbl_ChargeAmt

                    ' Project tax on 500 with a 10% item tax and a 5% project rate: with the flag
                    ' set, 500 × 5% = 25 and the total tax is 75; without it, 550 × 5% = 27.5 and
                    ' the total tax is 77.5.
                    ldbl_MSAMTA = ll_MainTaxID3
                    If lbln_MSTNoItemTax = True Then
                        ldbl_MSAMTA = ldbl_ChargeAmt * ldbl_MSAMTA / 100
                    Else
                        ldbl_MSAMTA = (ldbl_ChargeAmt + ldbl_TaxAmt) * ldbl_MSAMTA / 100
                    End If
                    ldbl_TaxAmt += ldbl_MSAMTA
                    ' The displayed tax percent is recomputed from the combined tax (77.5/500 →
                    ' 15.5%). A zero charge forces 0 to avoid dividing by zero.
                    If ldbl_ChargeAmt = 0 Then
                        ldbl_TaxPercent = 0
                    Else
                        ldbl_TaxPercent = (ldbl_TaxAmt / ldbl_ChargeAmt) * 100
                    End If
                    ' FormatNumber with -1 rounds to the regional default number of decimals; the
                    ' resulting string is converted back into the Double.
                    ldbl_ChargeAmt = FormatNumber(ldbl_ChargeAmt, -1, , , )
                    ldbl_TaxAmt = FormatNumber(ldbl_TaxAmt, -1, , , )



                    lrow_Add = myTable.NewRow()
                    lrow_Add("Description") = ls_String
                    lrow_Add("Amount") = ldbl_ChargeAmt
                    lrow_Add("PercentComplete") = DBNull.Value
                    ' The tax percent is stored as text rounded to the session's No_Decimals
                    ' setting, whereas the array below keeps the unrounded Double.
                    lrow_Add("Taxpercent") = FormatNumber(ldbl_TaxPercent, Session("No_Decimals"), , , )

                    lrow_Add("TaxAmt") = ldbl_TaxAmt
                    ' Total Amt calc in edit mode
                    lrow_Add("TotalAmt") = ldbl_ChargeAmt + ldbl_TaxAmt
                    lrow_Add("ArrayNum") = li_tmp

                    lrow_Add("ExpFlag") = False
                    ' Add item ID and item Type to this DataRow for Manual Invoice Items
                    lrow_Add("ManInvItemID") = datareader("pActivityID") & ""
                    lrow_Add("ManInvItemType") = "1" ' Type Pls refer Common.ManualInvoiceItem.vb
                    ' Add item ID and item type done
                    myTable.Rows.Add(lrow_Add)
                    ' fp_AddListEntry is called once per item row, after the row is added to
                    ' myTable.
                    fp_AddListEntry()

                    fs_MIDescription(li_tmp) = ls_String
                    InvoiceItemAmounts(li_tmp) = ldbl_ChargeAmt
                    fs_PercentComplete(li_tmp) = ""
                    InvoiceItemTaxRates(li_tmp) = ldbl_TaxPercent
                    InvoiceItemTaxAmounts(li_tmp) = ldbl_TaxAmt
                    InvoiceItemTotals(li_tmp) = ldbl_ChargeAmt + ldbl_TaxAmt
                    ' For a time entry the percent-complete total is seeded with the full charge
                    ' amount.
                    fd_MIPercentCompleteToTal(li_tmp) = ldbl_ChargeAmt
                    fb_ExpFlag(li_tmp) = False
                    ' Add item ID and item Type
                    fs_ItemID(li_tmp) = (datareader("pActivityID") & "")
                    fs_ItemType(li_tmp) = "1"
                    ' Add item ID and item Type
                End If
                ' The index advances once per entry. The heading row, if any, has already advanced
                ' it separately.
                li_tmp = li_tmp + 1 ' Row number

            End While

            ' fi_RowNum and fi_LastRowNum both become the next free index, which is where the
            ' expense load starts appending.
            fi_RowNum = li_tmp
            fi_LastRowNum = fi_RowNum



        Catch ex As Exception
            ' On any failure the rows added so far remain and the browser shows an alert; the
            ' counters are not advanced.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "TELoadError", "<script language=Javascript> alert('Web Suite could not load the time entries. Please try again.') </script>")

        Finally

            ' The reader is closed before the command is disposed, so the shared connection is
            ' free for the next query.
            If Not datareader Is Nothing Then
                datareader.Close()
            End If
            If Not cmdDetail Is Nothing Then
                cmdDetail.Dispose()
            End If

            lrow_Add = Nothing

        End Try

    End Sub

    '***********************************************************
    'Details      : This is the Group by item EXP code module
    'Modified     : 08/09/2005 for SOW Amt Preprint - Amt proration added
    'Unused rvbls : NA
    'Reqd rvbls   : NA
    '***********************************************************

    Private Sub fp_PopupateGridEL(Optional ByVal lb_FromBS As Boolean = False)

        Dim cmdDetail As New OleDb.OleDbCommand
        Dim datareader As OleDb.OleDbDataReader = Nothing
        Dim ls_QueryStr, ls_TempQuery As String
        Dim ls_String As String = ""
        Dim lrow_Add As DataRow ' New row to be added
        ' Project-level expense tax percent; it is 0 when the project has none.
        Dim ll_MainTaxID1 As Double
        Dim ls_str As String

        If txtProjectID.Text.Trim = "" Then
            Exit Sub
        End If

        Try
            ls_TempQuery = "SELECT MainExpenseTax FROM Project WHERE ProjectID=?"
            Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(ls_TempQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            cmd.Parameters.AddWithValue("?", txtProjectID.Text.Trim())
            ' A null scalar becomes "" here, which leaves the tax at 0.
            ls_str = cmd.ExecuteScalar & ""
            If ls_str <> "" Then
                ll_MainTaxID1 = ls_str
            End If
            'end

            Dim ls_dayFrom = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)

            Dim ls_dayTo = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)

            ls_dayFrom = MakeUSDATE(ls_dayFrom, False)
            ls_dayTo = MakeUSDATE(ls_dayTo, False)
            ' To get the Billability of the item


            If chkGroupbyItem.Checked = False Then

                ' Detail mode returns each expense log entry with its units, cost, markup, stored
                ' charge and three taxes.
                ls_QueryStr = "SELECT ELDate as pELDate,ELDescription as pELDescription, ExpID as pExpID,ELUnits as pELUnits, "
                ls_QueryStr += "ELCost as pELCost, ELMarkup as pELMarkup, ELChgAmt as pELChgAmt, ELBillable as pELBillable, "
                ls_QueryStr += "ELTax1 as pELTax1, ELTax2 as pELTax2, ELTax3 as pELTax3, WUD as pWUD FROM ExpenseLog "
                ' Entries must have ELBilled 'L', ELPosted = -1 and belong to the project passed
                ' as the ? parameter.
                ls_QueryStr = ls_QueryStr & "WHERE ELBilled='L' AND ProjectID= ? AND ELPosted=-1 AND (ELDate BETWEEN "

                Select Case Session("gs_DataProvider").ToString.ToUpper
                    Case "SQL"
                        ls_QueryStr += "'" & ls_dayFrom & "' AND '" & ls_dayTo & "')"
                    Case Else
                        ls_QueryStr += "#" & ls_dayFrom & "# AND #" & ls_dayTo & "#)"
                End Select

                ' If the ChkNonBillableItem on the screen is not checked, then add the condition, not to get any non billable items
                If chkNonBilllableItems.Checked = False Or lb_FromBS = True Then
                    ' A call with lb_FromBS always drops non-billable expenses, even when the
                    ' checkbox asks for them.
                    ls_QueryStr += " AND (Elbillable=-1 or ElBillable = 1) "
                End If

                ls_QueryStr += " ORDER BY ELDate;"


            Else

                ' Grouped mode makes one row per ExpID and ELBillable pair, with units summed and
                ' WUD averaged.
                ls_QueryStr = "SELECT MAX(ELDate) as pELDate,MAX(ELDescription) as pELDescription, ExpID as pExpID,SUM(ELUnits) as pELUnits, "
                ' The cost is averaged over marked-up units, so cost × units × (1 + markup/100)
                ' later reproduces the marked-up total. Markup is weighted by cost × units.
                ls_QueryStr += "(SUM(ELCost*ELUnits*(1+ELMarkup/100))/(SUM(ELUnits*(1+ELMarkup/100)))) as pELCost, (SUM(ELCost*ELUnits*ELMarkup)/SUM(ELCost*ELUnits)) as pELMarkup, SUM(ELChgAmt) as pELChgAmt, "
                ' Each tax is weighted by cost × units: a 5% tax on 100 and 15% on 300 averages to
                ' 12.5%.
                ls_QueryStr += "ELBillable as pELBillable, (SUM(ELCost*ELTax1*ELUnits)/SUM(ELCost*ELUnits)) as pELTax1, (SUM(ELCost*ELTax2*ELUnits)/SUM(ELCost*ELUnits)) as pELTax2, (SUM(ELCost*ELTax3*ELUnits)/SUM(ELCost*ELUnits)) as pELTax3, AVG(WUD) as pWUD "
                ls_QueryStr = ls_QueryStr & "FROM ExpenseLog WHERE ELBilled='L' AND ProjectID= ? AND ELPosted=-1  AND (ELDate BETWEEN "

                Select Case Session("gs_DataProvider").ToString.ToUpper
                    Case "SQL"
                        ls_QueryStr += "'" & ls_dayFrom & "' AND '" & ls_dayTo & "') "
                    Case Else
                        ls_QueryStr += "#" & ls_dayFrom & "# AND #" & ls_dayTo & "#) "
                End Select

                If chkNonBilllableItems.Checked = False Or lb_FromBS = True Then
                    ls_QueryStr += " AND (Elbillable=-1 or ElBillable = 1) "
                End If

                ' Grouping on ELBillable keeps billable and non-billable amounts of one expense on
                ' separate lines.
                ls_QueryStr += "GROUP BY ExpID, ELBillable "
                ls_QueryStr += " ORDER BY MAX(ELDate);"

            End If


            Dim lbln_METNoItemTax As Boolean = False
            If CDbl(gf_ExecuteQueryScalar("SELECT METNoItemTax FROM Project WHERE ProjectID = '" + txtProjectID.Text.Trim.Replace("'", "''") + "'", Session("cnGlobal"))) = True Then
                ' When set, the project expense tax applies to the marked-up charge alone, not to
                ' the charge plus item taxes.
                lbln_METNoItemTax = True
            End If
            cmdDetail = New OleDb.OleDbCommand(ls_QueryStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            cmdDetail.Parameters.AddWithValue("?", txtProjectID.Text.Trim())
            datareader = cmdDetail.ExecuteReader
            Dim li_tmp As Integer = 0
            ' Expenses always append after fi_RowNum, which is normally set by the time-entry
            ' load, and myTable is never cleared here.
            li_tmp = fi_RowNum
            ' The "Expenses" heading row is written once, before the first expense, and only when
            ' at least one expense is returned.
            Dim lb_Flag As Boolean = True ' Flag to display the BS item total first
            Dim ls_tmp As String

            While datareader.Read
                If chkShowDates.Checked = True Then
                    ls_tmp = DateValue(datareader("pELDate")) & " - "
                    ' The date prefix is padded to 19 characters, the same as for time entries.
                    ls_tmp = ls_tmp.PadLeft(19, " "c)
                Else
                    ls_tmp = ""
                End If

                If lb_Flag = True And lb_FromBS = True Then ' Before adding an Item, If it is from Base system then add the sum of Base System and display
                    ' The heading row has zero amounts and an empty item ID. It is not passed to
                    ' fp_AddListEntry, and its item type is 1.
                    lrow_Add = myTable.NewRow()
                    lrow_Add("Description") = ls_String & "Expenses"
                    lrow_Add("Amount") = 0
                    lrow_Add("PercentComplete") = DBNull.Value
                    lrow_Add("Taxpercent") = 0
                    lrow_Add("TaxAmt") = 0
                    lrow_Add("ArrayNum") = li_tmp

                    lrow_Add("ExpFlag") = False
                    ' Add item ID and item Type to this DataRow for Manual Invoice Items
                    lrow_Add("ManInvItemID") = ""
                    lrow_Add("ManInvItemType") = 1 ' Type Pls refer Common.ManualInvoiceItem.vb
                    ' Add item ID and item type done
                    myTable.Rows.Add(lrow_Add)

                    fs_MIDescription(li_tmp) = ls_String & "Expenses"
                    InvoiceItemAmounts(li_tmp) = 0
                    fs_PercentComplete(li_tmp) = ""
                    InvoiceItemTaxRates(li_tmp) = 0
                    InvoiceItemTaxAmounts(li_tmp) = 0
                    InvoiceItemTotals(li_tmp) = 0
                    fd_MIPercentCompleteToTal(li_tmp) = 0
                    fb_ExpFlag(li_tmp) = False
                    li_tmp = li_tmp + 1
                    lb_Flag = False
                End If

                ls_String = ls_tmp & datareader("pElDescription")


                ' An ELBillable of 0 gives a zero-amount "(No Charge)" line. ExpFlag is still True
                ' so the line is identified as an expense.
                If datareader("pElBillable") = 0 Then ' Not Billable
                    lrow_Add = myTable.NewRow()
                    lrow_Add("Description") = ls_String & " (No Charge)"
                    lrow_Add("Amount") = 0
                    lrow_Add("PercentComplete") = DBNull.Value
                    lrow_Add("Taxpercent") = 0
                    lrow_Add("TaxAmt") = 0
                    lrow_Add("TotalAmt") = 0
                    lrow_Add("ArrayNum") = li_tmp

                    lrow_Add("ExpFlag") = True
                    ' Add item ID and item Type to this DataRow for Manual Invoice Items
                    lrow_Add("ManInvItemID") = datareader("pExpID") & ""
                    ' Item type "0" marks an expense line.
                    lrow_Add("ManInvItemType") = "0" ' Type Pls refer Common.ManualInvoiceItem.vb
                    ' Add item ID and item type done
                    myTable.Rows.Add(lrow_Add)
                    fp_AddListEntry()

                    fs_MIDescription(li_tmp) = ls_String
                    InvoiceItemAmounts(li_tmp) = 0
                    fs_PercentComplete(li_tmp) = ""
                    InvoiceItemTaxRates(li_tmp) = 0
                    InvoiceItemTaxAmounts(li_tmp) = 0
                    InvoiceItemTotals(li_tmp) = 0
                    fd_MIPercentCompleteToTal(li_tmp) = 0
                    fb_ExpFlag(li_tmp) = True

                    ' Add item ID and item Type
                    fs_ItemID(li_tmp) = (datareader("pExpID") & "")
                    fs_ItemType(li_tmp) = "0"
                    ' Add item ID and item Type
                Else
                    Dim ldbl_ChargeAmt As Double
                    ' The charge is cost × units × WUD. For example, 20 × 3 × 1 = 60.
                    ldbl_ChargeAmt = datareader("pElcost") * datareader("pELUnits")
                    ldbl_ChargeAmt = ldbl_ChargeAmt * datareader("pWUD")

                    ' Markup is applied only when present: 60 with a 10% markup becomes 66. A null
                    ' markup leaves the charge as it is.
                    If IsDBNull(datareader("pELMarkup")) = False Then
                        ldbl_ChargeAmt = ldbl_ChargeAmt * (1 + (datareader("pELMarkup") / 100))
                    End If

                    Dim ldbl_TaxPercent, ldbl_TaxAmt, ldbl_MSAMTA As Double

                    If chkGroupbyItem.Checked = True Then ' Taxpercent used = (Chargeamt - cost*unit*markup)* 100/(cost*unit*markup)

                        ' Grouped rows recover the tax rate from the summed stored charge: with
                        ' pELChgAmt 72.6 and a charge of 66, (72.6 − 66)/66 × 100 = 10%.
                        ldbl_TaxPercent = ((datareader("pELChgAmt") - ldbl_ChargeAmt) / ldbl_ChargeAmt) * 100 'Formula derived from Charge amount and cost*unit code
                    Else ' Not groupby code, then Taxpercent= Tax1+Tax2+Tax3
                        ' In detail mode the three tax percents are added, skipping any that are
                        ' null.
                        ldbl_TaxPercent = 0
                        'SOW Amt Preprint
                        If datareader("pElTax1").ToString <> "" Then
                            ldbl_TaxPercent += datareader("pElTax1")
                        End If
                        If datareader("pElTax2").ToString <> "" Then
                            ldbl_TaxPercent += datareader("pElTax2")
                        End If
                        If datareader("pElTax3").ToString <> "" Then
                            ldbl_TaxPercent += datareader("pElTax3")
                        End If
                        'SOW Amt Preprint
                    End If
                    ldbl_TaxAmt = ldbl_TaxPercent * 0.01 * ldbl_ChargeAmt
                    ' The project expense tax is layered on as for time entries. With 66, a 10%
                    ' item tax and a 5% project rate, the flag gives 3.3, and no flag gives 72.6 ×
                    ' 5% = 3.63.
                    ldbl_MSAMTA = ll_MainTaxID1
                    If lbln_METNoItemTax = True Then
                        ldbl_MSAMTA = ldbl_ChargeAmt * ldbl_MSAMTA / 100
                    Else
                        ldbl_MSAMTA = (ldbl_ChargeAmt + ldbl_TaxAmt) * ldbl_MSAMTA / 100
                    End If
                    ldbl_TaxAmt += ldbl_MSAMTA
                    ' The percent shown is the combined tax divided by the charge, with 0 when the
                    ' charge is zero.
                    If ldbl_ChargeAmt = 0 Then
                        ldbl_TaxPercent = 0
                    Else
                        ldbl_TaxPercent = (ldbl_TaxAmt / ldbl_ChargeAmt) * 100
                    End If

                    lrow_Add = myTable.NewRow()
                    ' Both amounts are rounded to the regional default decimals through a string
                    ' round trip.
                    ldbl_ChargeAmt = FormatNumber(ldbl_ChargeAmt, -1, , , )
                    ldbl_TaxAmt = FormatNumber(ldbl_TaxAmt, -1, , , )

                    lrow_Add("Description") = ls_String
                    lrow_Add("Amount") = ldbl_ChargeAmt
                    lrow_Add("PercentComplete") = DBNull.Value

                    lrow_Add("Taxpercent") = FormatNumber(ldbl_TaxPercent, Session("No_Decimals"), , , )

                    lrow_Add("TaxAmt") = ldbl_TaxAmt
                    ' TotalAmt is read back from the stored Amount column, which holds the same
                    ' rounded charge.
                    lrow_Add("TotalAmt") = lrow_Add("Amount") + ldbl_TaxAmt
                    lrow_Add("ArrayNum") = li_tmp

                    lrow_Add("ExpFlag") = True
                    ' Add item ID and item Type to this DataRow for Manual Invoice Items
                    lrow_Add("ManInvItemID") = datareader("pExpID") & ""
                    lrow_Add("ManInvItemType") = "0" ' Type Pls refer Common.ManualInvoiceItem.vb
                    ' Add item ID and item type done
                    myTable.Rows.Add(lrow_Add)
                    ' As with time entries, each real expense line is passed to fp_AddListEntry
                    ' after it is added to myTable.
                    fp_AddListEntry()

                    fs_MIDescription(li_tmp) = ls_String
                    InvoiceItemAmounts(li_tmp) = ldbl_ChargeAmt
                    fs_PercentComplete(li_tmp) = ""
                    InvoiceItemTaxRates(li_tmp) = ldbl_TaxPercent
                    InvoiceItemTaxAmounts(li_tmp) = ldbl_TaxAmt
                    InvoiceItemTotals(li_tmp) = ldbl_ChargeAmt + ldbl_TaxAmt
                    fd_MIPercentCompleteToTal(li_tmp) = ldbl_ChargeAmt
                    fb_ExpFlag(li_tmp) = True

                    ' Add item ID and item Type
                    fs_ItemID(li_tmp) = (datareader("pExpID") & "")
                    fs_ItemType(li_tmp) = "0"
                    ' Add item ID and item Type
                End If
                li_tmp = li_tmp + 1 ' Row number
            End While

            ' The counters end at the next free index after the last expense.
            fi_RowNum = li_tmp
            fi_LastRowNum = fi_RowNum

        Catch ex As Exception
            ' On any failure the rows already appended remain, and the browser shows an alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "ELLoadError", "<script language=Javascript> alert('Web Suite could not load the expenses. Please try again.') </script>")

        Finally

            ' The reader is closed before the command is disposed, so the shared session
            ' connection is left free.
            If Not datareader Is Nothing Then
                datareader.Close()
            End If
            If Not cmdDetail Is Nothing Then
                cmdDetail.Dispose()
            End If
            lrow_Add = Nothing

        End Try

    End Sub

#End Region

End Class
