' Turns the bill selected on the billing review page, or every checked row of a joint invoice,
' into new TransactionTable rows and then marks the related work as processed. Each project row
' comes from the session table "dtBR". For it, the code picks an invoice number and builds one
' transaction row, either from the page's text boxes (single bill) or from the grid row plus
' JI_ModifiedBill overrides (joint bill). It computes retainage and billable-to-date totals and
' saves the row through one data adapter reused for the whole loop. After each insert it links
' ExpenseLog, TimeEntry and billing-schedule rows to the new TransactionID, renumbers their lines,
' may mark the project Completed and calls fp_CalcInvTotals. After the loop it may alert the user,
' record the last invoice numbers and write an event log entry.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Partial Public Class BReview
    Inherits System.Web.UI.Page

#Region " fp_ProcessBills: Process the bills (Insert Records in TransactionTable) "

    ''' <summary>
    ''' draftInvoice gives rows with IsDraft -1 and invoice numbers wrapped in angle brackets;
    ''' IsJointInv widens the loop to every grid row. Many branches below choose between text-box
    ''' values and grid values by testing chkJointInvoice.Checked rather than IsJointInv, so callers
    ''' pass IsJointInv matching that check box.
    ''' </summary>
    Private Sub fp_ProcessBills(ByVal draftInvoice As Boolean, Optional ByVal IsJointInv As Boolean = False)

        ' Declared outside the loop so a joint invoice carries one number across rows: after the
        ' first checked row it is no longer empty, so later rows take fs_JointInvNo instead of
        ' generating a new one.
        Dim InvNo As String = String.Empty
        Dim dtInvoiceDate As DateTime
        Dim decAmtBillableToDate As Decimal
        ' Collects the numbers of non-draft bills, grown one slot per bill with ReDim Preserve; it
        ' stays Nothing when only drafts are produced, which skips the LastInvNum update after the
        ' loop.
        Dim arrInvNum() As String = Nothing
        ' Set once a project's custom invoice number has been written back to the Project table;
        ' it then suppresses f_proUpdateLastInvNum after the loop.
        Dim CutInvNoFromProjTable As Boolean = False
        ' Set when any project is switched to Completed, so the user sees a single alert after the
        ' loop.
        Dim blnHasCompleted As Boolean = False
        Dim dadBills As OleDbDataAdapter = Nothing
        Dim dcbBills As OleDbCommandBuilder = Nothing
        Dim dtBills As DataTable = Nothing
        Dim drBills As DataRow = Nothing
        Dim strBillSchedNum As String = String.Empty
        Dim strBillSchedQry As String = String.Empty
        ' Rows of this session table are found by their "Row" column, matched either to grid cell
        ' 0 or to the session value BR_SelectedBillNo.
        Dim dtBRTemp As DataTable = CType(Session("dtBR"), DataTable)
        Dim dtProj As DataTable
        Dim ctrBillProcess As Integer = 0
        ' With iMin and iMax both 0 the loop runs once for a single bill; for a joint invoice with
        ' five grid items it runs i = 0 to 4.
        Dim iMin As Integer = 0
        Dim iMax As Integer = 0

        If IsJointInv Then iMax = gridBR.Items.Count - 1

        Dim _useMemo2 As Boolean = False
        ' Chooses which memo column receives memo text further down; the default "0" converts to
        ' False, giving TransactionMemo.
        _useMemo2 = CType(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "USEMEMO2", "0", False, ""), Boolean)

        ' The whole Project table is read once and searched in memory by ProjectID for each row
        ' billed.
        dtProj = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project;", 0, 10, 0, True)
        Dim drProject As DataRow
        For i As Integer = iMin To iMax
            Dim drCurrProjBeingBilled As DataRow()

            '* For Joint Invoice...Use the Row that has its checkbox checked
            If IsJointInv Then
                ' Rows whose chkJoint box is clear jump to SkipGridRecord, the label just before
                ' Next, so they produce no transaction.
                If ff_GetTemplateCellValue(i, "chkJoint", True) = True Then
                    drCurrProjBeingBilled = dtBRTemp.Select("Row='" & gridBR.Items(i).Cells(0).Text & "'")
                Else
                    GoTo SkipGridRecord
                End If
            Else
                ' In single-bill mode only the row named by BR_SelectedBillNo is billed.
                drCurrProjBeingBilled = dtBRTemp.Select("Row='" & Session("BR_SelectedBillNo").ToString & "'")
            End If

            ' When no review row matches, the iteration writes nothing.
            If drCurrProjBeingBilled.Length > 0 Then
                ' The project must exist in dtProj; Select returns an empty array otherwise and
                ' indexing (0) throws before any row is built. Quotes in the ProjectID are doubled
                ' so the filter expression stays valid.
                drProject = dtProj.Select("ProjectID='" & drCurrProjBeingBilled(0)("ProjectID").ToString.Replace("'", "''") & "'")(0)
                ' Paired with EndEdit after the linked records are updated.
                drCurrProjBeingBilled(0).BeginEdit()

                If Not IsJointInv Then
                    If Not draftInvoice Then
                        ' A blank invoice box takes the next number from f_funGetNextInvNo with
                        ' braces stripped and writes it back into the box. The box text is what
                        ' the LastInvNum comparison and the event log use after the loop.
                        If txtInvNo.Text.Trim = "" Then
                            InvNo = Replace(Replace(f_funGetNextInvNo(drCurrProjBeingBilled(0).Item("ProjectID").ToString), "{", ""), "}", "")
                            txtInvNo.Text = InvNo
                        Else
                            ' Typed numbers are cut to 12 characters; a 15-character entry keeps
                            ' its first 12.
                            If txtInvNo.Text.Length > 12 Then
                                InvNo = txtInvNo.Text.Substring(0, 12)
                            Else
                                InvNo = txtInvNo.Text
                            End If
                        End If
                    Else
                        ' Draft numbers come from gf_AutoIncrement with the "DRAFT" argument and
                        ' are kept in fs_JointInvNo.
                        InvNo = gf_AutoIncrement(Session, Session("LastInvNum").ToString, "LastInvNum", False, "DRAFT")
                        fs_JointInvNo = InvNo
                    End If
                Else
                    ' Trace for a joint draft: the first checked row finds InvNo empty, generates
                    ' a number and stores it in fs_JointInvNo. The row then wraps InvNo as "<n>",
                    ' so the next row sees a non-empty value and reloads the unwrapped n from
                    ' fs_JointInvNo. Non-draft joint invoices always take fs_JointInvNo.
                    If draftInvoice And InvNo = "" Then
                        InvNo = gf_AutoIncrement(Session, Session("LastInvNum").ToString, "LastInvNum", False, "DRAFT")
                        fs_JointInvNo = InvNo
                    Else
                        InvNo = fs_JointInvNo
                    End If
                End If

                '* 9/10/07 load only the needed value
                If drCurrProjBeingBilled(0).Item("BillSched") = True Then
                    ' Only the schedule's bill number is fetched, keyed by the row's BSDCounter.
                    strBillSchedQry = "SELECT BillingScheduleDetail.BSDBillNum FROM BillingScheduleDetail "
                    strBillSchedQry &= " WHERE BillingScheduleDetail.BSDCounter = '" & drCurrProjBeingBilled(0).Item("BSDCounter") & "';"
                    strBillSchedNum = gf_ExecuteQueryScalar(strBillSchedQry, CType(Session("cnGlobal"), OleDbConnection))
                    ' An empty result becomes "0" so the Int16 conversion into TransactionInvPPNum
                    ' does not fail.
                    If strBillSchedNum = "" Then strBillSchedNum = "0"
                End If

                '* Create Table Adapter, Command Builder, and DataTable
                If dadBills Is Nothing Then
                    ' WHERE 1=2 returns no rows; FillSchema and Fill give an empty table with
                    ' TransactionTable's columns and key, from which the command builder derives
                    ' the INSERT.
                    dadBills = New OleDbDataAdapter("SELECT TransactionTable.* FROM TransactionTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                    dcbBills = New OleDbCommandBuilder(dadBills)
                    dtBills = New DataTable
                    dadBills.FillSchema(dtBills, SchemaType.Source)
                    dadBills.Fill(dtBills)
                End If

                '* Create DataROw and Insert to dtBill data table...
                drBills = dtBills.NewRow
                drBills.BeginEdit()
                ' This GUID becomes the TransactionID that links the time, expense and schedule
                ' records below.
                drBills("TransactionID") = System.Guid.NewGuid
                drBills("TransactionDate") = FormatDateTime(Now, DateFormat.ShortDate)
                drBills("ProjectID") = drCurrProjBeingBilled(0).Item("ProjectID")

                ' Single bills take amounts from the text boxes as strings; the DataRow converts
                ' them to each column's type on assignment.
                If chkJointInvoice.Checked = False Then
                    drBills("TransactionInvBillAmt") = txtNetBill.Text
                    drBills("FixedFee") = txtFixedFee.Text
                Else ''IF ITS A JOINT INVOICE
                    ' JI_ModifiedBill(i, n) holds per-row overrides for grid row i. A nonzero
                    ' value replaces the dtBR value and zero falls back to it; column 1 is used
                    ' for the bill amount.
                    If JI_ModifiedBill(i, 1) <> 0 Then
                        drBills("TransactionInvBillAmt") = JI_ModifiedBill(i, 1)
                    Else
                        drBills("TransactionInvBillAmt") = drCurrProjBeingBilled(0).Item("AmtNextDue")
                    End If

                    drBills("FixedFee") = drCurrProjBeingBilled(0).Item("FixedFee")
                End If
                ' Retainage already held comes from the review row; the percentage and the cap
                ' come from the project.
                Dim strRetain As String = drCurrProjBeingBilled(0).Item("RetainageAmount").ToString
                Dim strRetainPer As String = drProject.Item("RetainagePercent")
                Dim strRetainAmount As String = drProject.Item("MaxRetainageAmt")

                ' Blank values become "0" so the Decimal.Parse calls below do not throw.
                If strRetainAmount.Trim = "" Then
                    strRetainAmount = "0"
                End If
                If strRetain.Trim = "" Then
                    strRetain = "0"
                End If
                If strRetainPer.Trim = "" Then
                    strRetainPer = "0"
                End If

                ' Retainage for this bill is percent / 100 × bill amount; at 10 percent on 2500
                ' that gives 250.
                Dim deRetain As Decimal = Decimal.Parse(((Decimal.Parse((strRetainPer), Globalization.NumberStyles.Currency)) / 100) * (drBills("TransactionInvBillAmt")), Globalization.NumberStyles.Currency)

                ' A cap of 0 means no cap. Otherwise, with cap 1000, 800 already retained and 250
                ' computed: 250 + 800 = 1050 exceeds 1000, so only 1000 − 800 = 200 is stored.
                If Decimal.Parse((strRetainAmount), Globalization.NumberStyles.Currency) = 0 Then
                    drBills("RetainageAmount") = deRetain
                ElseIf (deRetain + Decimal.Parse((strRetain), Globalization.NumberStyles.Currency)) <= (Decimal.Parse((strRetainAmount), Globalization.NumberStyles.Currency)) Then
                    drBills("RetainageAmount") = deRetain
                Else
                    drBills("RetainageAmount") = (CType(strRetainAmount, Double) - Decimal.Parse((strRetain), Globalization.NumberStyles.Currency))
                End If

                ' Stores the retainage held before this bill, not including it.
                drBills("CalcRetainageAmtToDate") = strRetain
                drBills("ExtraTaxAmount") = drCurrProjBeingBilled(0)("ExtraTaxAmount").ToString
                drBills("calcExtraTaxAmtBilledToDate") = drCurrProjBeingBilled(0)("calcExtraTaxAmtBilledToDate").ToString
                drBills("ExtraExpAmount") = drCurrProjBeingBilled(0)("ExtraExpAmount").ToString
                drBills("calcExtraExpAmountBilledToDate") = drCurrProjBeingBilled(0)("calcExtraExpAmountBilledToDate").ToString
                drBills("ExtraExpTaxAmount") = drCurrProjBeingBilled(0)("ExtraExpTaxAmount").ToString
                drBills("calcExtraExpTaxAmtBilledToDate") = drCurrProjBeingBilled(0)("calcExtraExpTaxAmtBilledToDate").ToString

                '9-12-07
                'set InvSendStatementFlag to "Y" when the InvSendBillFlag is "Y"
                drBills("TransactionInvSendBillFlag") = "Y"
                ' Both send flags are always "Y" for bills made here.
                drBills("InvSendStatementFlag") = "Y"

                drBills("MessageOnInvoice") = drProject.Item("MessageOnInvoice")
                ' A blank project message is stored as DBNull rather than an empty string.
                If drBills("MessageOnInvoice").ToString.Trim = "" Then
                    drBills("MessageOnInvoice") = DBNull.Value
                End If
                ' Drafts are marked -1 and their number is wrapped, so "1005" is saved as
                ' "<1005>". Only non-draft numbers enter arrInvNum; a joint invoice adds the same
                ' number once per billed row.
                If draftInvoice Then
                    drBills("IsDraft") = -1
                    InvNo = "<" & InvNo & ">"
                Else
                    drBills("IsDraft") = 0
                    InvNo = InvNo
                    ReDim Preserve arrInvNum(ctrBillProcess)
                    arrInvNum(ctrBillProcess) = InvNo
                    ctrBillProcess += 1
                End If

                ' Every row of one joint invoice gets the same TransactionInvNum, which groups
                ' them.
                drBills("TransactionInvNum") = InvNo
                drBills("calcHoursWorked") = drCurrProjBeingBilled(0).Item("Hrs")
                If chkJointInvoice.Checked = False Then
                    ' Memo text is written only when non-blank, into the column chosen by
                    ' USEMEMO2; joint rows take it from JI_ModifiedBill column 8.
                    If txtMemo.Text.Trim.Length > 0 Then
                        If _useMemo2 Then
                            drBills("TransactionMemo2") = txtMemo.Text.Trim
                        Else
                            drBills("TransactionMemo") = txtMemo.Text.Trim
                        End If
                    End If
                Else ''IF ITS A JOINT INVOICE
                    If JI_ModifiedBill(i, 8) <> "" Then
                        If _useMemo2 Then
                            drBills("TransactionMemo2") = JI_ModifiedBill(i, 8)
                        Else
                            drBills("TransactionMemo") = JI_ModifiedBill(i, 8)
                        End If

                    End If
                End If

                If chkJointInvoice.Checked = False Then
                    ' Single bills set PRA a few lines below, together with CRA.
                    drBills("InvRetainerAmtApplied") = txtRetainer.Text
                Else
                    If JI_ModifiedBill(i, 4) <> 0 Then
                        drBills("InvRetainerAmtApplied") = JI_ModifiedBill(i, 4)
                        ' PRA is the retainer applied minus the client retainer applied; 500
                        ' applied with 200 from the client gives 300. Column 4 of JI_ModifiedBill
                        ' overrides the row's Retainer.
                        drBills("PRA") = CType(JI_ModifiedBill(i, 4), Decimal) - CType(drCurrProjBeingBilled(0)("ClientRetApplied"), Decimal)
                    Else
                        drBills("InvRetainerAmtApplied") = drCurrProjBeingBilled(0).Item("Retainer")
                        drBills("PRA") = CType(drCurrProjBeingBilled(0).Item("Retainer"), Decimal) - CType(drCurrProjBeingBilled(0)("ClientRetApplied"), Decimal)
                    End If
                End If

                If chkJointInvoice.Checked = False Then
                    drBills("TransactionInvDiscount") = txtDiscount.Text
                    ' For single bills, CRA and PRA come from the text boxes, for example 500 −
                    ' 200 = 300.
                    drBills("CRA") = CType(txtClientRetApplied.Text, Decimal)
                    drBills("PRA") = CType(txtRetainer.Text, Decimal) - CType(txtClientRetApplied.Text, Decimal)
                Else
                    ' Column 3 of JI_ModifiedBill overrides the discount when nonzero.
                    If JI_ModifiedBill(i, 3) <> 0 Then
                        drBills("TransactionInvDiscount") = JI_ModifiedBill(i, 3)
                    Else
                        drBills("TransactionInvDiscount") = drCurrProjBeingBilled(0).Item("Discount")
                    End If

                    drBills("CRA") = CType(drCurrProjBeingBilled(0).Item("ClientRetApplied"), Decimal)
                End If

                ' The invoice period comes from the page drop-downs and is the same for every row
                ' of a joint invoice.
                Dim dateFromConstructor As String = gf_ConvertDateToString(ddFromDay.SelectedValue, ddFromMonth.SelectedValue, ddFromYear.SelectedValue)
                drBills("TransactionInvDateFrom") = CDate(dateFromConstructor)

                Dim dateToConstructor As String = gf_ConvertDateToString(ddToDay.SelectedValue, ddToMonth.SelectedValue, ddToYear.SelectedValue)
                drBills("TransactionInvDateTo") = CDate(dateToConstructor)
                'determines if a project is billschedule based _
                'when making another projects TransactionInvPPNum
                '9-11-2007
                If Not drCurrProjBeingBilled(0).Item("BillSched").ToString = "" Then
                    If drCurrProjBeingBilled(0).Item("BillSched") Then
                        drBills("TransactionInvPPNum") = CType(strBillSchedNum, Int16)
                    End If
                End If

                If chkJointInvoice.Checked = False Then
                    ' Flags use -1 for true and 0 for false, as IsDraft does.
                    drBills("TransactionJointInv") = 0
                Else
                    drBills("TransactionJointInv") = -1
                End If

                drBills("TransactionManInv") = False 'To Distinguish Manually created Bills

                If chkJointInvoice.Checked = False Then
                    ' Amounts are rounded to the session's decimal count; with 2 digits 123.456
                    ' becomes 123.46.
                    drBills("ServiceAmt") = Math.Round(CDbl(txtServiceAmt.Text), Session("No_Decimals"))
                    drBills("ServiceTaxAmt") = Math.Round(CDbl(txtServiceTaxAmt.Text), Session("No_Decimals"))
                Else
                    drBills("ServiceAmt") = drCurrProjBeingBilled(0).Item("ServiceAmt")
                    drBills("ServiceTaxAmt") = drCurrProjBeingBilled(0).Item("ServiceTaxAmt")
                End If

                drBills("ExpAmt") = drCurrProjBeingBilled(0).Item("ExpAmt")
                drBills("ExpTaxAmt") = drCurrProjBeingBilled(0).Item("ExpTaxAmt")
                drBills("VendorServiceAmt") = Convert.ToDecimal(drCurrProjBeingBilled(0).Item("VenServiceAmt"))
                drBills("VendorServiceTaxAmt") = Convert.ToDecimal(drCurrProjBeingBilled(0).Item("VenServiceTaxAmt"))
                drBills("VendorExpenseAmt") = Convert.ToDecimal(drCurrProjBeingBilled(0).Item("VenExpAmt"))
                drBills("VendorExpenseTaxAmt") = Convert.ToDecimal(drCurrProjBeingBilled(0).Item("VenExpTaxAmt"))

                drBills("ExtraAmount") = Convert.ToDecimal(drCurrProjBeingBilled(0).Item("ExtraAmount"))
                drBills("calcExtraAmountBilledtoDate") = Convert.ToDecimal(drCurrProjBeingBilled(0).Item("ExtraAmountBilledToDate"))

                If drCurrProjBeingBilled(0).Item("TermID").ToString <> "" Then
                    ' The stored TermID text is parsed into a Guid; a blank one leaves the column
                    ' unset.
                    Dim tempTermID As System.Guid = New System.Guid(CStr(drCurrProjBeingBilled(0).Item("TermID")))
                    drBills("TermID") = tempTermID
                End If

                Dim tmp_strGetCurrencyData As String = String.Empty
                Dim tmp_sngCurrentMultiplier As Single
                ' The multiplier and format saved are whatever the two locals hold after
                ' fp_subGetCurMF runs for the row's CurrencyID.
                fp_subGetCurMF(CStr(drCurrProjBeingBilled(0).Item("CurrencyID")), tmp_sngCurrentMultiplier, tmp_strGetCurrencyData)
                drBills("CurrentMultiplier") = tmp_sngCurrentMultiplier
                drBills("CurrencyDataFormat") = tmp_strGetCurrencyData


                If chkJointInvoice.Checked = False Then
                    drBills("MainServiceTaxAmt") = txtMST.Text
                    drBills("MainExpenseTaxAmt") = txtMET.Text
                    ' Single bills store the invoice date as the string built from the drop-downs.
                    drBills("InvoiceDate") = gf_ConvertDateToString(ddInvDay.SelectedValue, ddInvMonth.SelectedValue, ddInvYear.SelectedValue)
                    drBills("PercentComplete") = txtPerComplete.Text.Trim
                Else
                    dtInvoiceDate = CType(JI_ModifiedBill(i, 2), DateTime)
                    ' Year 1 is the DateTime default, treated as no date chosen, so the current
                    ' time is used instead.
                    If dtInvoiceDate.Year <> 1 Then
                        drBills("InvoiceDate") = CType(JI_ModifiedBill(i, 2), Date)
                    Else
                        drBills("InvoiceDate") = Date.Now
                    End If
                    ' Columns 5, 6 and 7 override the main service tax, main expense tax and
                    ' percent complete when nonzero.
                    If JI_ModifiedBill(i, 5) <> 0 Then
                        drBills("MainServiceTaxAmt") = JI_ModifiedBill(i, 5)
                    Else
                        drBills("MainServiceTaxAmt") = drCurrProjBeingBilled(0).Item("MainServiceTaxAmt")
                    End If
                    If JI_ModifiedBill(i, 6) <> 0 Then
                        drBills("MainExpenseTaxAmt") = JI_ModifiedBill(i, 6)
                    Else
                        drBills("MainExpenseTaxAmt") = drCurrProjBeingBilled(0).Item("MainExpenseTaxAmt")
                    End If
                    If JI_ModifiedBill(i, 7) <> 0 Then
                        drBills("PercentComplete") = JI_ModifiedBill(i, 7)
                    Else
                        drBills("PercentComplete") = drCurrProjBeingBilled(0).Item("PercentComplete")
                    End If
                End If

                drBills("ClientID") = drCurrProjBeingBilled(0).Item("ClientID")
                ' CliConID is copied only when non-blank, leaving the column unset otherwise.
                If Trim(drCurrProjBeingBilled(0).Item("CliConID")) <> "" Then
                    drBills("CliConID") = drCurrProjBeingBilled(0).Item("CliConID")
                End If

                ' Billable to date is AmtBillable + Exp + ServiceTaxAmt + ExpTaxAmt plus the main
                ' taxes. For example 1000 + 200 + 50 + 10 + 0 + 0 = 1260. Joint rows add the dtBR
                ' main taxes, not the JI_ModifiedBill overrides.
                decAmtBillableToDate = CType(drCurrProjBeingBilled(0).Item("AmtBillable"), Decimal) + CType(drCurrProjBeingBilled(0).Item("Exp"), Decimal)
                decAmtBillableToDate = (decAmtBillableToDate + CType(drCurrProjBeingBilled(0).Item("ServiceTaxAmt"), Decimal)) + CType(drCurrProjBeingBilled(0).Item("ExpTaxAmt"), Decimal)
                If chkJointInvoice.Checked = False Then
                    decAmtBillableToDate = (decAmtBillableToDate + CType(txtMST.Text, Decimal)) + CType(txtMET.Text, Decimal)
                Else
                    decAmtBillableToDate = (decAmtBillableToDate + CType(drCurrProjBeingBilled(0).Item("MainServiceTaxAmt"), Decimal)) + CType(drCurrProjBeingBilled(0).Item("MainExpenseTaxAmt"), Decimal)
                End If
                drBills("calcAmtBillabletoDate") = decAmtBillableToDate
                drBills("EmployeeID") = Session("gs_UserID")
                ' LastUpdated is stored in UTC, like the LastUpdated values set on the linked
                ' tables below.
                drBills("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                drBills("calcServiceAmtBilledtoDate") = drCurrProjBeingBilled(0).Item("ServiceAmtBilledtoDate")
                drBills("calcExpAmtBilledtoDate") = drCurrProjBeingBilled(0).Item("ExpAmtBilledtoDate")
                drBills("calcServiceTaxAmtBilledtoDate") = drCurrProjBeingBilled(0).Item("ServiceTaxAmtBilledtoDate")
                drBills("calcMSTBilledtoDate") = drCurrProjBeingBilled(0).Item("MSTBilledToDate")
                drBills("calcExpTaxAmtBilledToDate") = drCurrProjBeingBilled(0).Item("ExpTaxAmtBilledToDate")
                drBills("calcMETBilledtoDate") = drCurrProjBeingBilled(0).Item("METBilledToDate")

                ' A blank AvgofWUD is stored as 0.
                If drCurrProjBeingBilled(0).Item("AvgofWUD") <> "" Then
                    drBills("UsedWUD") = CType(drCurrProjBeingBilled(0).Item("AvgofWUD"), Int32)
                Else
                    drBills("UsedWUD") = 0
                End If

                drBills.EndEdit()
                ' The row is added then saved at once, so each iteration inserts exactly one
                ' transaction.
                dtBills.Rows.Add(drBills)

                Try
                    '* Update the DataBase
                    dadBills.Update(dtBills)
                Catch ex As Exception
                    '* Log Error
                    fp_ExceptionHandler(ex)
                    ' A failed insert ends the whole method: later grid rows, the completion
                    ' alert, the LastInvNum update, the event log and disposal are all skipped.
                    Exit Sub
                End Try

                ' Failures from here on are passed to fp_ExceptionHandler, and the loop continues
                ' with the next row.
                Try ''9/04/07 fill only the column (s) being used
                    Dim TransactionID As Guid = drBills("TransactionID")
                    Try
                        ''9/04/07 the sql statement too
                        strBillSchedQry = "UPDATE ExpenseLog SET ExpenseLog.ELBilled = 'P', "
                        strBillSchedQry &= "ExpenseLog.TransactionID = '" & TransactionID.ToString & "', "

                        ' The LastUpdated literal is formatted per provider: an ISO string for
                        ' SQL, a decimal date otherwise.
                        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                            strBillSchedQry &= "LastUpdated='" & gf_ConvertDateToISOFormat(DateTime.UtcNow) & "'"
                        Else
                            strBillSchedQry &= "LastUpdated=" & gf_GetDecimalDate(DateTime.UtcNow)
                        End If

                        strBillSchedQry &= " WHERE ExpenseLog.ELBilled='L' AND "
                        strBillSchedQry &= "ExpenseLog.ProjectID= '" & drCurrProjBeingBilled(0).Item("ProjectID") & "' AND (ExpenseLog.ELPosted=-1 or ExpenseLog.ELPosted = 1);"
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strBillSchedQry)

                        Dim strWUD As String
                        If chkJointInvoice.Checked Then
                            strWUD = drCurrProjBeingBilled(0)("WUD") & ""
                        Else
                            strWUD = txtWUD.Text.Trim
                        End If
                        ' A blank WUD becomes 0, which multiplies every affected TimeEntry.WUD to
                        ' 0.
                        If strWUD = "" Then
                            strWUD = "0"
                        End If
                        ' Commas become periods before an invariant parse, so "1,05" gives 1.05;
                        ' the value is written back with the invariant culture so the SQL text
                        ' always uses a period.
                        Dim decWUD As Decimal = Decimal.Parse(strWUD.Replace(",", "."), Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture)

                        ' Posted time entries still in status 'L' move to 'P', are linked to the
                        ' transaction and have their WUD multiplied by the factor.
                        strBillSchedQry = "UPDATE TimeEntry SET TimeEntry.TEBillStatus = 'P', TimeEntry.WUD = (TimeEntry.WUD * " & decWUD.ToString(Globalization.CultureInfo.InvariantCulture) & "), "
                        strBillSchedQry &= "TimeEntry.TransactionID = '" & TransactionID.ToString & "', "

                        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                            strBillSchedQry &= "LastUpdated='" & gf_ConvertDateToISOFormat(DateTime.UtcNow) & "'"
                        Else
                            strBillSchedQry &= "LastUpdated=" & gf_GetDecimalDate(DateTime.UtcNow)
                        End If

                        strBillSchedQry &= "" & " WHERE (((TimeEntry.TEBillStatus)='L') AND "
                        strBillSchedQry &= "((TimeEntry.ProjectID)= '" & drCurrProjBeingBilled(0).Item("ProjectID") & "') AND ((TimeEntry.TEPosted)= -1 or TimeEntry.TEPosted = 1));"
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strBillSchedQry)

                        Dim dtLog As DataTable = New DataTable()
                        ' Time entries now on this transaction are renumbered 1, 2, 3… in TEDate
                        ' then CreatedOn order. The GUID literal is quoted with braces for SQL and
                        ' uses the {guid {...}} escape otherwise.
                        strBillSchedQry = "SELECT TEID,TEDate,LineNumber,CreatedOn FROM TimeEntry"
                        If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                            strBillSchedQry &= " WHERE TransactionID = '{" & TransactionID.ToString & "}'"
                        Else
                            strBillSchedQry &= " WHERE TransactionID = {guid {" & TransactionID.ToString & "}}"
                        End If
                        strBillSchedQry &= " ORDER BY TEDate,CreatedOn;"

                        Dim cmdLog As New System.Data.OleDb.OleDbCommand(strBillSchedQry, CType(Session("cnGlobal"), OleDbConnection))
                        Dim daLog As New System.Data.OleDb.OleDbDataAdapter(cmdLog)
                        ' The command builder derives the UPDATE that daLog.Update uses to save
                        ' the new LineNumber values.
                        Dim cbLog As New System.Data.OleDb.OleDbCommandBuilder(daLog)
                        daLog.Fill(dtLog)
                        If Not dtLog Is Nothing Then
                            For ctr As Integer = 0 To dtLog.Rows.Count - 1
                                dtLog.Rows(ctr).Item("LineNumber") = (ctr + 1)
                            Next
                        End If
                        daLog.Update(dtLog)

                        ' Expense lines get the same renumbering, ordered by ELDate then
                        ' CreatedOn.
                        strBillSchedQry = "SELECT ELID,ELDate,LineNumber,CreatedOn FROM ExpenseLog"
                        If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                            strBillSchedQry &= " WHERE TransactionID = '{" & TransactionID.ToString & "}'"
                        Else
                            strBillSchedQry &= " WHERE TransactionID = {guid {" & TransactionID.ToString & "}}"
                        End If
                        strBillSchedQry &= " ORDER BY ELDate,CreatedOn;"

                        cmdLog = New System.Data.OleDb.OleDbCommand(strBillSchedQry, CType(Session("cnGlobal"), OleDbConnection))
                        daLog = New System.Data.OleDb.OleDbDataAdapter(cmdLog)
                        cbLog = New System.Data.OleDb.OleDbCommandBuilder(daLog)
                        dtLog.Clear()
                        daLog.Fill(dtLog)
                        If Not dtLog Is Nothing Then
                            For ctr As Integer = 0 To dtLog.Rows.Count - 1
                                dtLog.Rows(ctr).Item("LineNumber") = (ctr + 1)
                            Next
                        End If
                        daLog.Update(dtLog)

                        ' The schedule line that supplied TransactionInvPPNum is marked 'P' and
                        ' linked to this transaction.
                        If drCurrProjBeingBilled(0).Item("BillSched") Then
                            strBillSchedQry = "UPDATE BillingScheduleDetail "
                            strBillSchedQry &= "SET TransactionID = '{" & TransactionID.ToString & "}', "
                            strBillSchedQry &= "BSDStatus = 'P' "
                            strBillSchedQry &= "WHERE BSDCounter = '{" & drCurrProjBeingBilled(0).Item("BSDCounter") & "}';"
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strBillSchedQry)
                        End If
                    Catch ex As Exception
                        '* Log Error
                        fp_ExceptionHandler(ex)
                    End Try

                    drCurrProjBeingBilled(0).EndEdit()
                    ' Auto-completion applies only to projects not already Completed that have a
                    ' positive contract amount.
                    If Session("AutoCompleted") = True Then
                        Dim projectStatus As String = drProject.Item("ProjectStatus").ToString
                        If Not projectStatus = "Completed" Then
                            Dim conTtlAmt As String = drProject.Item("ProjectConAmt").ToString
                            If Not conTtlAmt.Trim = "" Then
                                If Decimal.Parse((conTtlAmt), Globalization.NumberStyles.Currency) > 0 Then
                                    Dim billAmtService As String = drCurrProjBeingBilled(0).Item("ServiceAmt")
                                    Dim billAmtServiceTax As String = drCurrProjBeingBilled(0).Item("ServiceTaxAmt")
                                    Dim billAmtExp As String = drCurrProjBeingBilled(0).Item("ExpAmt")
                                    Dim billAmtExpTax As String = drCurrProjBeingBilled(0).Item("ExpTaxAmt")
                                    Dim totServiceBilledToDate As String = drCurrProjBeingBilled(0).Item("ServiceAmtBilledToDate")
                                    Dim totServiceTaxBilledToDate As String = drCurrProjBeingBilled(0).Item("ServiceTaxAmtBilledToDate")
                                    Dim totExpBilledToDate As String = drCurrProjBeingBilled(0).Item("ExpAmtBilledToDate")
                                    Dim totExpTaxBilledToDate As String = drCurrProjBeingBilled(0).Item("ExpTaxAmtBilledToDate")
                                    ' The running total is kept as text and re-parsed at each
                                    ' step; blank parts are skipped.
                                    Dim theTotal As String = ""

                                    'first the amount to be billed
                                    theTotal = billAmtService

                                    'add amounts next
                                    If Not billAmtServiceTax.Trim = "" AndAlso Not theTotal.Trim = "" Then
                                        theTotal = (Decimal.Parse((theTotal), Globalization.NumberStyles.Currency)) + (Decimal.Parse((billAmtServiceTax), Globalization.NumberStyles.Currency))
                                    End If
                                    If Not totServiceBilledToDate.Trim = "" AndAlso Not theTotal.Trim = "" Then
                                        theTotal = (Decimal.Parse((theTotal), Globalization.NumberStyles.Currency)) + (Decimal.Parse((totServiceBilledToDate), Globalization.NumberStyles.Currency))
                                    End If
                                    If Not totServiceTaxBilledToDate.Trim = "" AndAlso Not theTotal.Trim = "" Then
                                        theTotal = (Decimal.Parse((theTotal), Globalization.NumberStyles.Currency)) + (Decimal.Parse((totServiceTaxBilledToDate), Globalization.NumberStyles.Currency))
                                    End If
                                    'exp is checked
                                    If drProject.Item("ExpPartofContract") = "-1" Then
                                        If Not billAmtExp.Trim = "" AndAlso Not theTotal.Trim = "" Then
                                            theTotal = (Decimal.Parse((theTotal), Globalization.NumberStyles.Currency)) + (Decimal.Parse((billAmtExp), Globalization.NumberStyles.Currency))
                                        End If
                                        If Not billAmtExpTax.Trim = "" AndAlso Not theTotal.Trim = "" Then
                                            theTotal = (Decimal.Parse((theTotal), Globalization.NumberStyles.Currency)) + (Decimal.Parse((billAmtExpTax), Globalization.NumberStyles.Currency))
                                        End If
                                        If Not totExpBilledToDate.Trim = "" AndAlso Not theTotal.Trim = "" Then
                                            theTotal = (Decimal.Parse((theTotal), Globalization.NumberStyles.Currency)) + (Decimal.Parse((totExpBilledToDate), Globalization.NumberStyles.Currency))
                                        End If
                                        If Not totExpTaxBilledToDate.Trim = "" AndAlso Not theTotal.Trim = "" Then
                                            theTotal = (Decimal.Parse((theTotal), Globalization.NumberStyles.Currency)) + (Decimal.Parse((totExpTaxBilledToDate), Globalization.NumberStyles.Currency))
                                        End If
                                    End If

                                    'now we check the conTtlAmt VS total
                                    If Not theTotal.Trim = "" AndAlso Not conTtlAmt.Trim = "" Then
                                        ' The project is completed when the billed-to-date total
                                        ' or this bill alone reaches the contract. Contract 10000
                                        ' with service 2000, tax 100, billed 7500 and tax billed
                                        ' 400 sums to exactly 10000, so it completes.
                                        If ((Decimal.Parse((theTotal), Globalization.NumberStyles.Currency)) >= (Decimal.Parse((conTtlAmt), Globalization.NumberStyles.Currency))) _
                                        OrElse _
                                        ((Decimal.Parse((drBills("TransactionInvBillAmt")), Globalization.NumberStyles.Currency)) >= (Decimal.Parse((conTtlAmt), Globalization.NumberStyles.Currency))) Then
                                            'update project status to complete
                                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE Project SET ProjectStatus ='Completed' WHERE ProjectID ='" & drCurrProjBeingBilled(0).Item("ProjectID") & "'")
                                            blnHasCompleted = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Called after the linked records are updated, with the new TransactionID and
                    ' the shared adapter.
                    fp_CalcInvTotals(TransactionID, dadBills, drCurrProjBeingBilled(0).Item("ProjectID"))

                    ' The custom number is written back only for non-draft bills and only when the
                    ' invoice box still equals the number shown in lblInvNum without braces.
                    If CType(drProject.Item("UseCustomInvNum").ToString, Double) = True And Not draftInvoice Then
                        If txtInvNo.Text.Trim = lblInvNum.Text.Trim.Replace("{", "").Replace("}", "").Trim Then
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), _
                             "UPDATE Project SET InvNum = '" & Session("InvoiceNumberOnly").ToString.Replace("'", "''") & "' WHERE ProjectID = '" _
                             & drProject.Item("ProjectID").ToString.Trim & "';")
                            CutInvNoFromProjTable = True
                        End If
                    End If
                Catch ex As Exception
                    fp_ExceptionHandler(ex)
                End Try


                'Update Project "PercentComplete"
                If Not chkJointInvoice.Checked Then
                    ' Single bills copy the text-box percentage to the project whenever the box is
                    ' checked, drafts included.
                    If chkChangePerChangeProj.Checked Then
                        strBillSchedQry = "UPDATE PROJECT SET PercentComplete = " & CType(txtPerComplete.Text.Trim, Int16) & " WHERE "
                        strBillSchedQry &= "ProjectID = '" & drCurrProjBeingBilled(0).Item("ProjectID") & "';"
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strBillSchedQry)
                    End If
                Else ''IF ITS A JOINT INVOICE
                    ' Joint rows update the project only for non-draft bills whose JI_ModifiedBill
                    ' column 9 is set and true, using column 7 as the percentage.
                    If Not draftInvoice And chkChangePerChangeProj.Checked Then
                        If JI_ModifiedBill(i, 9) <> Nothing Then
                            If JI_ModifiedBill(i, 9) = True Then
                                strBillSchedQry = "UPDATE PROJECT SET PercentComplete = " & CType(JI_ModifiedBill(i, 7), Int16) & " WHERE "
                                strBillSchedQry &= "ProjectID = '" & drCurrProjBeingBilled(0).Item("ProjectID") & "';"
                                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strBillSchedQry)
                            End If
                        End If
                    End If
                End If

            End If
' Target of the GoTo for unchecked joint rows, placed so Next still advances i.
SkipGridRecord:
        Next

        ' One alert covers all completed projects, using the session's custom project label.
        If blnHasCompleted Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('One or more of your " & Session("gs_Project_CusLabels_0").ToString & "(s) have been billed 100% of the Contract Amount.'); </script>")
        End If

        '* Update LastInvNumProperty
        If Not arrInvNum Is Nothing AndAlso arrInvNum.GetUpperBound(0) >= 0 And Not CutInvNoFromProjTable Then
            If txtInvNo.Text.Trim = lblInvNum.Text.Trim.Replace("{", "").Replace("}", "").Trim Then
                f_proUpdateLastInvNum(arrInvNum)
            End If
        End If

        ' Logs the invoice box text, which for a generated single bill was filled in during the
        ' loop.
        WriteToEventLogFile(Session("gs_UserID").ToString, "Billing Review", "Bill", txtInvNo.Text.Trim)

        ' Each object is disposed only if the loop created it; with no billed rows they are still
        ' Nothing.
        If dadBills IsNot Nothing Then dadBills.Dispose()
        If dcbBills IsNot Nothing Then dcbBills.Dispose()
        If dtBills IsNot Nothing Then dtBills.Dispose()
        drBills = Nothing

    End Sub

#End Region

End Class
