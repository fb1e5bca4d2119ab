Imports System.Web
Imports System.Web.UI

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.UI.WebControls

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes one manual invoice in a fixed order: detail rows into ManInvDetail, then one
    ''' TransactionTable row carrying the same new transaction ID, then, if a payment was entered, a
    ''' Payment row plus a second transaction row that applies it. It then calls fp_TEProcessedForB,
    ''' fp_ExpProcessedForB and fp_AssocBillSched, optionally marks the project Completed, and runs
    ''' fp_CalcInvTotals. It reads form controls, the line-item lists, the Session connection and
    ''' several page fields, and it resets or sets some of those fields. Any exception is rethrown
    ''' to the caller.
    ''' </summary>
    Private Sub fp_AddNewInv()

        '**********************************************************************
        '*  Purpose: Adds the manual invoice detail rows and transaction, and
        '*           an entry to the Payment table if a payment is attached.
        '*
        '*    Date: 08/05/2002
        '**********************************************************************
        Dim cmdManInvDetail As New OleDbDataAdapter
        ' The payment and transaction adapters both use cmdTmp as their SelectCommand, so whatever
        ' CommandText was set last is what each Fill runs.
        Dim cmdPayment As New OleDbDataAdapter
        Dim cmdTransaction As New OleDbDataAdapter
        Dim ds As New DataSet
        ' These builders generate the INSERT commands that the adapters' Update calls use for
        ' newly added rows.
        Dim daManInvDetail As OleDbCommandBuilder = Nothing
        Dim daPayment As OleDbCommandBuilder = Nothing
        Dim daTransaction As OleDbCommandBuilder = Nothing
        ' This one command object is reused for every select in the method, so CommandText must be
        ' set right before each Fill.
        Dim cmdTmp As New OleDbCommand

        ' Used as the fallback invoice date, stored as the current date with the time dropped,
        ' until the dropdowns replace it.
        Dim ld_CurrDate As DateTime = Now()
        Dim ld_InvoiceDate As Date = ld_CurrDate.ToShortDateString

        ''Sets the Invoice Date

        Try
            ' Builds the invoice date from the day, month and year dropdowns, and the returned
            ' value is converted to Date by assignment; any failure is passed straight to the
            ' caller.
            ld_InvoiceDate = GeneralProcedures.gf_ConvertDateToString(Me.ddday.SelectedValue, _
                                                           Me.ddMonth.SelectedValue, _
                                                           Me.ddYear.SelectedValue)

        Catch ex As Exception
            Throw
        End Try

        ' A single row variable is reused for every new row built below, and it is cleared in
        ' Finally.
        Dim ldr_row As DataRow = Nothing

        Try

            Dim li_NumDetailRecs As Short = -1
            Dim li_CRAPRA As Short = -1

            daManInvDetail = New OleDbCommandBuilder(cmdManInvDetail)
            daPayment = New OleDbCommandBuilder(cmdPayment)
            daTransaction = New OleDbCommandBuilder(cmdTransaction)

            ' Blank amount fields are given the formatted zero of the current culture, so the CDec
            ' calls below do not fail on "" and the paid-today checks can compare against
            ' FormatCurrency("0").
            If mskPaidToday.Text = "" Then mskPaidToday.Text = FormatCurrency("0")
            If mskMisc.Text = "" Then mskMisc.Text = FormatCurrency("0")
            If mskDisc.Text = "" Then mskDisc.Text = FormatCurrency("0")
            If mskRetainer.Text = "" Then mskRetainer.Text = FormatCurrency("0")
            If txtRetainage.Text = "" Then txtRetainage.Text = FormatCurrency("0")
            If txtServiceAmt.Text = "" Then txtServiceAmt.Text = FormatCurrency("0")
            If txtServiceTaxAmt.Text = "" Then txtServiceTaxAmt.Text = FormatCurrency("0")
            If txtExpAmt.Text = "" Then txtExpAmt.Text = FormatCurrency("0")
            If txtExpTaxAmt.Text = "" Then txtExpTaxAmt.Text = FormatCurrency("0")
            If lblTotal.Text = "" Then lblTotal.Text = FormatCurrency("0")

            With cmdTmp
                ' Every query in this method runs on the connection stored in Session under
                ' "cnGlobal".
                .Connection = CType(Session("cnGlobal"), OleDbConnection)
                .CommandType = CommandType.Text
            End With


            ' The transaction adapter is attached here, but it only gets its TransactionTable
            ' query at the later CommandText change, just before it is filled.
            cmdTransaction.SelectCommand = cmdTmp
            '****************************************************
            '**  Add Info to the ManualInvoiceDetail Table FIRST!
            '********************************************************'

            Dim ls_SQL As String = "SELECT * FROM ManInvDetail;"
            ' SELECT * loads the whole detail table, which gives the DataTable its schema for
            ' NewRow and gives the builder the columns it needs for the INSERT.
            cmdTmp.CommandText = ls_SQL
            cmdManInvDetail.SelectCommand = cmdTmp


            '*******************
            'Fill empty dataset
            '****************************************
            If ds.Tables("ManInv") IsNot Nothing Then
                ds.Tables("ManInv").Clear()
            End If


            ' Fill creates the "ManInv" table inside the DataSet on first use.
            cmdManInvDetail.Fill(ds, "ManInv")

            ' The builder is created after the SELECT is in place, so it can derive the INSERT
            ' from that query.
            daManInvDetail = New OleDbCommandBuilder(cmdManInvDetail)

            '--------------------------------------------------
            '--Add entry datarow to dataset and update
            '**************************************************'

            fp_AddListEntry()
            ' Line numbers start at 0 and only go up for rows that are actually written, so
            ' skipped blank entries leave no gaps; for example, entries 0 and 2 kept with 1 blank
            ' get line numbers 0 and 1.
            Dim ls_NumRecsLineNum As Integer = 0
            ' This one GUID links every detail row, the main transaction row, the billing schedule
            ' update and fg_CurrTransID.
            Dim ls_CurrTransID As Guid = Guid.NewGuid()

            '*************************************************
            ' Construct new dataset with LISTARRAY info
            '*********************************************
            For ls_NumRecsLoop As Short = 0 To fs_MIDescription.Count - 1

                ' An entry is skipped only when description, item ID, amount and percent are all
                ' blank and the total is exactly "0"; an entry with total "0" but a description is
                ' still written.
                If fs_MIDescription.Item(ls_NumRecsLoop).ToString.Trim = "" And _
                   fs_ItemID.Item(ls_NumRecsLoop).ToString.Trim = "" And _
                   InvoiceItemAmounts.Item(ls_NumRecsLoop).ToString.Trim = "" And _
                   fs_PercentComplete.Item(ls_NumRecsLoop).ToString.Trim = "" And _
                   InvoiceItemTotals.Item(ls_NumRecsLoop).ToString.Trim = "0" Then
                    Continue For   'TAR 223615.  Skip blank entries, but don't give a error.
                End If

                ' NewRow takes its columns from the schema that was filled above.
                ldr_row = ds.Tables("ManInv").NewRow 'get new db row
                ldr_row("ManInvDetailID") = Guid.NewGuid() 'set autonum field
                ldr_row("TransactionID") = ls_CurrTransID
                ldr_row("ManInvDetailDesc") = fs_MIDescription.Item(ls_NumRecsLoop) & ""
                ' An empty item ID is stored as DBNull rather than as an empty string.
                If fs_ItemID.Item(ls_NumRecsLoop) = "" Then
                    ldr_row("ManInvItemID") = DBNull.Value
                Else
                    ldr_row("ManInvItemID") = fs_ItemID.Item(ls_NumRecsLoop) & ""
                End If
                ' When the item type is empty, the column is left unassigned on the new row.
                If fs_ItemType.Item(ls_NumRecsLoop) <> "" Then
                    ldr_row("ManInvItemType") = fs_ItemType.Item(ls_NumRecsLoop)
                End If

                ' Amount and percent are set only when they are non-blank, because CDec("") would
                ' throw.
                If CStr(InvoiceItemAmounts(ls_NumRecsLoop)) <> "" Then ldr_row("ManInvDetailAmt") = CDec(InvoiceItemAmounts.Item(ls_NumRecsLoop))
                If CStr(fs_PercentComplete(ls_NumRecsLoop)) <> "" Then ldr_row("PercentComplete") = CDec(fs_PercentComplete.Item(ls_NumRecsLoop))
                ' Tax rate and tax amount are copied from their lists without conversion.
                ldr_row("ManInvDetailTaxPerc") = InvoiceItemTaxRates.Item(ls_NumRecsLoop)
                ldr_row("ManInvDetailTaxAmt") = InvoiceItemTaxAmounts.Item(ls_NumRecsLoop)
                ' The total is always converted, so a non-numeric total raises an exception that
                ' reaches the caller.
                ldr_row("ManInvDetailTot") = CDec(InvoiceItemTotals.Item(ls_NumRecsLoop))
                ldr_row("ExpFlag") = fb_ExpFlag.Item(ls_NumRecsLoop)
                'TAR 39256 - We wanted to dump out the Detail Desc, Amt, perc, total sorted by sequence as much as possible
                ldr_row("ManInvLineNum") = ls_NumRecsLineNum
                ' Increment inside the loop, after the row is numbered, so the next kept entry
                ' gets the next number.
                ls_NumRecsLineNum = ls_NumRecsLineNum + 1  'Increment Line Number
                ' LastUpdated is stored as UTC, converted using the server's time zone.
                ldr_row("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                ' The table is updated on every pass, so detail rows written before a later
                ' failing entry are already saved.
                ds.Tables("ManInv").Rows.Add(ldr_row)

                'This is needed due to recieved errors
                'TAR: 29892
                cmdManInvDetail.Update(ds.Tables("ManInv"))

            Next

            '****************************************************
            '*  Then, add info to the Transaction Table SECOND! *
            '****************************************************

            ls_SQL = "SELECT  TransactionTable.* FROM TransactionTable"

            ' The Fill below goes through cmdTransaction, which has shared cmdTmp since it was
            ' attached, so this CommandText is what loads TransactionTable; cmdManInvDetail now
            ' points at the same command too.
            cmdTmp.CommandText = ls_SQL
            cmdManInvDetail.SelectCommand = cmdTmp

            '*******************
            'Fill empty dataset
            '****************************************
            If ds.Tables("TransactionTable") IsNot Nothing Then
                ds.Tables("TransactionTable").Clear()
            End If

            '--------------------------------------------------
            '--Add entry datarow to dataset and update
            '**************************************************'
            cmdTransaction.Fill(ds, "TransactionTable")

            ' The builder is created after the TransactionTable SELECT is in place, so the INSERT
            ' matches that table.
            daTransaction = New OleDbCommandBuilder(cmdTransaction)

            ' The main invoice row, keyed by the same ID as the detail rows.
            ldr_row = ds.Tables("TransactionTable").NewRow 'get new db row

            ' TransactionDate records when the invoice was entered, and InvoiceDate is the date
            ' chosen in the dropdowns.
            ldr_row("TransactionID") = ls_CurrTransID
            ldr_row("TransactionDate") = Now
            ldr_row("InvoiceDate") = ld_InvoiceDate

            ldr_row("ProjectID") = Trim(txtProjectID.Text.Trim) & ""  '##############  Add project ID here


            ' CDec accepts currency-formatted text in the current culture, so "$1,234.50" becomes
            ' 1234.50.
            ldr_row("ServiceAmt") = CDec(txtServiceAmt.Text)
            ldr_row("RetainageAmount") = CDec(txtRetainage.Text)
            ldr_row("TransactionInvBillAmt") = CDec(lblTotal.Text)

            ' Single quotes are doubled so the project ID can sit inside the SQL literal; O'Neil
            ' becomes O''Neil.
            Dim SQLQueryStr As String = "SELECT MessageOnInvoice FROM Project Where ProjectID='" & Replace(Trim(txtProjectID.Text), "'", "''") & "'"
            ldr_row("MessageOnInvoice") = GeneralProcedures.gf_ExecuteQueryScalar(SQLQueryStr, CType(Session("cnGlobal"), OleDbConnection))

            ' An empty project message is stored as DBNull rather than as blank text.
            If ldr_row("MessageOnInvoice").ToString.Trim = "" Then ldr_row("MessageOnInvoice") = DBNull.Value

            ' A payment entered today gives send-bill flag "B"; otherwise the flag is "Y". The
            ' same comparison decides below whether a Payment row is written.
            If mskPaidToday.Text <> FormatCurrency("0") Then
                ldr_row("TransactionInvSendBillFlag") = "B"
            Else
                ldr_row("TransactionInvSendBillFlag") = "Y"  '*****
            End If

            ldr_row("InvSendStatementFlag") = "Y"
            ldr_row("TransactionInvNum") = Trim(txtInv.Text) & ""
            ' -1 is the Visual Basic True value and marks this row as a manual invoice; the
            ' payment-applied row below stores 0.
            ldr_row("TransactionManInv") = -1
            ldr_row("TransactionManInvMiscAmt") = CDec(mskMisc.Text)
            ldr_row("TransactionManInvPaidToday") = CDec(mskPaidToday.Text)

            ldr_row("TransactionInvDiscount") = CDec(mskDisc.Text)
            'TAR 37222.  allow user to manually enter retainer amount.
            ldr_row("InvRetainerAmtApplied") = CDec(mskRetainer.Text)
            ' CRA and PRA are copied into the row and then reset to 0, so the next invoice on this
            ' page starts from zero.
            ldr_row("CRA") = fi_CurrentCRA
            ldr_row("PRA") = fi_CurrentPRA
            fi_CurrentCRA = 0
            fi_CurrentPRA = 0

            ' Client and client contact are written only when they are non-blank, so otherwise the
            ' columns stay unassigned.
            If Trim(fs_CurrClientID) <> "" Then ldr_row("ClientID") = fs_CurrClientID
            If Trim(fs_CurrCliConID) <> "" Then ldr_row("CliConID") = fs_CurrCliConID

            ldr_row("ServiceTaxAmt") = CDec(txtServiceTaxAmt.Text)
            ldr_row("ExpAmt") = CDec(txtExpAmt.Text)
            ldr_row("ExpTaxAmt") = CDec(txtExpTaxAmt.Text)

            ldr_row("IsDraft") = 0
            ldr_row("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            '*****************************************
            'BEGIN Currency changes
            '***************************************

            Dim drProject As DataRow()
            ' Looks up the project in the DataTable cached in Session; when a project ID is
            ' entered, a matching row is expected, because drProject(0) is read without a count
            ' check.
            drProject = CType(Session("MInvdtProject"), DataTable).Select("ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "'")
            If txtProjectID.Text.Trim <> "" Then

                ' A DBNull term or currency on the project becomes Guid.Empty, and a blank project
                ' ID gives Guid.Empty for both.
                If Not IsDBNull(drProject(0)("TermID")) Then fg_TermID = CType(drProject(0)("TermID"), Guid) Else fg_TermID = System.Guid.Empty

                If Not IsDBNull(drProject(0)("CurrencyID")) Then fg_CurID = CType(drProject(0)("CurrencyID"), Guid) Else fg_CurID = System.Guid.Empty

            Else
                fg_TermID = System.Guid.Empty
                fg_CurID = System.Guid.Empty

            End If



            If fg_TermID.ToString <> "00000000-0000-0000-0000-000000000000" Then ldr_row("TermID") = fg_TermID
            'add currency multiplier

            Dim lf_CurrMultiplier As Single
            Dim lvc_CurrDataFormat As String

            ' Gets the multiplier and the display format for the project currency through the
            ' by-ref arguments, and they are written to the row unchanged.
            Me.fp_subGetCurMF(fg_CurID.ToString, lf_CurrMultiplier, lvc_CurrDataFormat)

            ldr_row("CurrentMultiplier") = lf_CurrMultiplier
            ldr_row("CurrencyDataFormat") = lvc_CurrDataFormat

            'End: add currency multiplier

            '*****************************************
            'END Currency changes
            '***************************************

            'memo getting places on wrong field

            Dim USEMEMO2 As Boolean = False
            ' Reads the USEMEMO2 setting with "0" as its default, so when the setting is absent
            ' the memo goes into TransactionMemo.
            USEMEMO2 = CType(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "USEMEMO2", "0", False, ""), Boolean)

            If USEMEMO2 Then
                ldr_row("TransactionMemo2") = txtMemo.Text.Trim
            Else
                ldr_row("TransactionMemo") = txtMemo.Text.Trim
            End If

            ' Both memo columns are normalised, so whichever one received blank text, or was never
            ' set, ends up DBNull.
            If ldr_row("TransactionMemo").ToString.Trim = "" Then ldr_row("TransactionMemo") = DBNull.Value
            If ldr_row("TransactionMemo2").ToString.Trim = "" Then ldr_row("TransactionMemo2") = DBNull.Value

            ldr_row("RetainageAmount") = CDec(txtRetainage.Text)
            ' Sums retainage from earlier rows for this project; the new row is not saved yet, so
            ' it is not counted. An empty result becomes 0 on the next line.
            Dim cumRetPaid As String = gf_ExecuteQueryScalar("SELECT SUM(RetainageAmount) FROM TransactionTable WHERE ProjectID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
            ldr_row("CalcRetainageAmtToDate") = IIf(cumRetPaid.Trim = "", 0, cumRetPaid)

            ldr_row("TransactionJointInv") = 0
            ' The entering user's ID is taken from Session.
            ldr_row("EmployeeID") = Session("gs_UserID").ToString()


            'Updating and Re-Querying Here
            ds.Tables("TransactionTable").Rows.Add(ldr_row)
            ' The invoice row is inserted before the payment steps and before fp_AssocBillSched,
            ' which writes this transaction ID into the billing schedule.
            cmdTransaction.Update(ds.Tables("TransactionTable"))

            'TAR 277484 - Transaction ID mismatch assoc with Manula Invoice
            fg_CurrTransID = ls_CurrTransID

            '###########################################################################
            '  and finally add info to the Payment Table
            '###########################################################################

            If mskPaidToday.Text <> FormatCurrency("0") Then

                ' The Payment table is loaded only when a payment exists, giving the schema for
                ' the new Pay row and its INSERT.
                ls_SQL = "SELECT Payment.* FROM Payment;"
                cmdTmp.CommandText = ls_SQL
                cmdPayment.SelectCommand = cmdTmp

                '*******************
                'Fill empty dataset
                '****************************************

                If ds.Tables("Pay") IsNot Nothing Then
                    ds.Tables("Pay").Clear()
                End If

                cmdPayment.Fill(ds, "Pay")

                ' The builder is created after the Payment SELECT is in place, so the INSERT
                ' matches the Payment table.
                daPayment = New OleDbCommandBuilder(cmdPayment)

                ldr_row = ds.Tables("Pay").NewRow 'get new db row
                ldr_row("PayID") = Guid.NewGuid() 'set autonum field
                ' The payment is dated on the invoice date, not on the entry date.
                Dim ld_PayDate As Date = ld_InvoiceDate

                ldr_row("PayDate") = ld_PayDate
                ldr_row("PayAmt") = CDec(mskPaidToday.Text)
                ldr_row("PayMemo") = "MANUAL INVOICE"
                ldr_row("ClientID") = fs_CurrClientID

                ldr_row("PayLastModifiedOn") = ld_PayDate

                ldr_row("PayRetainer") = 0
                ldr_row("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                ldr_row("PayMethod") = "5"

                ds.Tables("Pay").Rows.Add(ldr_row)
                cmdPayment.Update(ds.Tables("Pay"))

                Dim ls_ManInvPayID As Guid
                With ds.Tables("Pay")
                    ' New rows are appended to the end of the table, so the last row is the
                    ' payment just added; its PayID links the transaction row below.
                    ls_ManInvPayID = CType(.Rows(.Rows.Count - 1)("PayID"), Guid)
                End With
                '###########################################################################
                '  Here we add an entry to the transaction table to apply the pay amount
                '  to the invoice as a billable transaction (type 1 not type 3)
                '###########################################################################
                '********************************************************'
                ldr_row = ds.Tables("TransactionTable").NewRow
                ' This second transaction row applies the payment to the invoice number under its
                ' own new ID, not the shared invoice ID.
                ldr_row("TransactionID") = Guid.NewGuid 'define autonum for adding

                Dim ld_TransDate As Date = ld_InvoiceDate

                ' The dates are reversed compared with the main row: TransactionDate is the
                ' invoice date, and InvoiceDate is the current time.
                ldr_row("TransactionDate") = ld_TransDate ' This sets the TransactionDate to the payment date.
                ldr_row("InvoiceDate") = Now
                ldr_row("ProjectID") = Trim(txtProjectID.Text) & ""  '##############  Add project ID here
                ldr_row("TransactionInvSendBillFlag") = "B"
                ldr_row("PayID") = ls_ManInvPayID
                ldr_row("TransactionPayAmtApplied") = CDec(mskPaidToday.Text)
                ldr_row("TransactionInvNum") = Trim(txtInv.Text) & ""
                ldr_row("TransactionPayLateFeeRecd") = 0
                ldr_row("ClientID") = fs_CurrClientID & ""
                ldr_row("TransactionJointInv") = 0
                ldr_row("TransactionManInv") = 0   'TAR: 38291
                ldr_row("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                If USEMEMO2 Then
                    ' The same memo setting chooses the column, and blank text is stored as
                    ' DBNull.
                    ldr_row("TransactionMemo2") = IIf(txtMemo.Text.Trim = "", DBNull.Value, txtMemo.Text.Trim)
                Else
                    ldr_row("TransactionMemo") = IIf(txtMemo.Text.Trim = "", DBNull.Value, txtMemo.Text.Trim)
                End If

                ds.Tables("TransactionTable").Rows.Add(ldr_row)
                ' The main invoice row was already saved by the earlier Update, so this Update
                ' only inserts the new payment-applied row.
                cmdTransaction.Update(ds.Tables("TransactionTable"))

            End If

            '############################################
            ' Update TE's
            '############################################
            fp_TEProcessedForB()

            '############################################
            ' Update Expense FlexiEsts and Receipts
            '############################################
            fp_ExpProcessedForB()

            '**************************************************
            '   Create BS ASSOC if projectid has BS's
            '*************************************************
            fp_AssocBillSched(ls_CurrTransID)

            '*****************************************
            ' BEGIN AUTO COMPLETE
            '*****************************************

            '*******************************************************
            'CHECKS IF BILLED AMOUNT = contract amount
            '*******************************************************
            Dim ls_ProjectIDForComp As String = Trim(txtProjectID.Text.Trim)

            ' Auto-complete runs only when the Session flag is True.
            If Session("Auto_Completed") = True Then

                ' The billed total already includes this invoice because it has been saved. The
                ' contract query returns nothing for a project that is already Completed, which
                ' skips the check.
                Dim ls_SumBilledProjectCon As String = gf_ExecuteQueryScalar("SELECT SUM(TransactionTable.ServiceAmt) FROM TransactionTable where ProjectID ='" & Replace(ls_ProjectIDForComp, "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
                Dim ls_ContractAmt As String = gf_ExecuteQueryScalar("SELECT ProjectConAmt FROM Project where ProjectID ='" & Replace(ls_ProjectIDForComp, "'", "''") & "' AND  ProjectStatus <>'Completed'", CType(Session("cnGlobal"), OleDbConnection))

                ' Example: a contract of $10,000 with $9,000 billed before and $1,000 now gives
                ' $10,000 >= $10,000, so the project is marked Completed and the user is alerted;
                ' a contract of 0 is never auto-completed.
                If ls_SumBilledProjectCon <> "" And ls_ContractAmt <> "" Then
                    If Decimal.Parse(ls_ContractAmt, System.Globalization.NumberStyles.Currency) > 0 Then
                        If Decimal.Parse(ls_SumBilledProjectCon, System.Globalization.NumberStyles.Currency) >= Decimal.Parse(ls_ContractAmt, System.Globalization.NumberStyles.Currency) Then
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE Project SET ProjectStatus ='Completed' WHERE ProjectID ='" & Replace(ls_ProjectIDForComp, "'", "''") & "'")
                            ' The alert text uses the custom project label stored in Session.
                            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('One or more of your " & Session("gs_Project_CusLabels_0").ToString() & "(s) have been billed 100% of the Contract Amount.'); </script>")
                        End If
                    End If
                End If

            End If

            ' Passes the shared transaction ID, the project and the loaded transaction table to
            ' fp_CalcInvTotals. If fb_flag is True afterwards, any pending changes in that table
            ' are saved.
            fp_CalcInvTotals(ls_CurrTransID, ls_ProjectIDForComp, ds.Tables("TransactionTable"))

            If fb_flag = True Then
                cmdTransaction.Update(ds.Tables("TransactionTable"))
            End If

            '*****************************************
            ' END AUTO COMPLETE
            '*****************************************

        Catch excCollection As Exception
            Throw

        Finally
            'Cleanup
            cmdTmp.Dispose()
            ' Disposes the shared command, the detail and payment adapters, and their builders.
            daManInvDetail.Dispose()
            cmdManInvDetail.Dispose()
            daPayment.Dispose()
            cmdPayment.Dispose()
            ldr_row = Nothing

        End Try

    End Sub
    ''' <summary>
    ''' Finds the lowest-numbered billing schedule detail for this project that has no transaction
    ''' yet. When fi_CurrBSProcessed is -1, it writes the given transaction ID into that entry and
    ''' sets its status to 'P'. The flag is then reset to 0.
    ''' </summary>
    Private Sub fp_AssocBillSched(ByRef transaction As System.Guid)
        '******************************************************************************
        '*  Purpose: When the user creates a manual invoice, need to check if blling
        '*           schedules exist for the current ProjectID.  If so, the
        '*           invoice will be written to the BS row.
        '*
        '*    Inputs: transaction - The TransactionID to update with.
        '*
        '*   Outputs: None
        '*
        '*      Date: 03/13/2003
        '****************************************************************************
        Dim cmdBillSchedule As OleDbDataAdapter = Nothing
        Dim dtaBillSchedule As OleDbCommandBuilder = New OleDbCommandBuilder(cmdBillSchedule)
        Dim lintMsgReturn As Short
        Try
            '********************************** SELECT

            'Get those BS that match the projectID, and have no assoc. 
            'then fill them in order of bill number.
            Dim lstrSQL As String

            ' TOP 1 with ORDER BY BSDBillNum picks the earliest open entry by bill number.
            lstrSQL = "SELECT TOP 1 BSDCounter FROM BillingScheduleDetail "
            lstrSQL = lstrSQL & "WHERE ProjectID = '" & Replace(Trim(Me.txtProjectID.Text.Trim), "'", "''") & "' AND (TransactionID IS NULL ) "
            lstrSQL = lstrSQL & "ORDER BY BSDBillNum;"

            ' The result is an empty string when no open entry is found.
            Dim lstrBSDCounter As String = gf_ExecuteQueryScalar(lstrSQL, CType(Session("cnGlobal"), OleDbConnection))

            ' Continues when an open entry was found or when fi_CurrBSProcessed is -1; otherwise
            ' the method leaves without writing anything.
            If lstrBSDCounter <> "" Or fi_CurrBSProcessed = -1 Then

                Dim lstrMsg As String = "There are unprocessed billing schedule entries associated with this " & vbLf
                lstrMsg = lstrMsg & "project. Would you like to associate this manual invoice with your " & vbLf
                lstrMsg = lstrMsg & "billing schedule?  WARNING: The amount specified in the manual invoice " & vbLf
                lstrMsg = lstrMsg & "takes precedent over the amount entered in the Billing Schedule. " & vbLf
                lstrMsg = lstrMsg & "This could effect fixed contract projects which are associated with " & vbLf
                lstrMsg = lstrMsg & "a billing schedule." & vbLf & vbLf
                ' With the flag at 0, lintMsgReturn stays 0 and nothing is written. With the flag
                ' at -1, the answer is set to vbYes and the flag is reset, so the association
                ' happens only once.
                If fi_CurrBSProcessed = 0 Then
                Else
                    lintMsgReturn = vbYes
                    fi_CurrBSProcessed = 0
                End If

                If lintMsgReturn = vbYes Then
                    ' Both GUIDs are wrapped in braces inside the SQL literals, and 'P' is the
                    ' status given to the linked entry.
                    lstrSQL = "UPDATE BillingScheduleDetail SET TransactionID = '{" & transaction.ToString & "}', "
                    lstrSQL = lstrSQL & "BSDStatus = 'P' WHERE BSDCounter = '{" & lstrBSDCounter & "}';"

                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lstrSQL)
                End If
            Else
                ' No open entry and no pending flag, so no billing schedule is changed.
                Exit Sub
            End If
        Catch excdbe As Exception
            Throw
        Finally
        End Try
    End Sub

End Class
