Imports System.Math
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared

Partial Public Class ManualInvoice : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Identifies the transaction that fp_TEProcessedForB stamps onto newly billed time entries and
    ''' then reloads them by.
    ''' </summary>
    Private fg_CurrTransID As Guid

    ''' <summary>
    ''' Builds to-date totals for a project from its other invoiced transactions and writes them
    ''' into the row of rsTrans2 whose TransactionID matches transaction. Rows with no PayID count
    ''' as invoices and add to the billed sums. Rows with a PayID count as payments and are sorted
    ''' by payment method. After the loop, time and expense sums are read for this transaction.
    ''' fb_flag is set only when a matching row was found and filled.
    ''' </summary>
    Private Sub fp_CalcInvTotals(ByRef transaction As Guid, ByRef project As String, ByRef rsTrans2 As DataTable)
        Dim rsData As New DataSet()
        Dim daData As OleDbDataAdapter = Nothing
        Dim cmdPayment As New OleDbCommand

        Dim gui_LastPayID As Guid
        Dim gsngAmtInvBilled As Double
        Dim gsngAmtPaid As Double
        Dim tempstr As String
        Dim strLastBillDate As String
        Dim gsngLastAmountBilled As Double
        Dim dtLastBill As String
        Dim strPayMeth As String
        Dim strPayDate As String
        Dim dtGetLastApplied1 As String
        Dim gstrLastInvNum As String
        Dim sSql As String
        Dim rsTrans As DataTable
        Dim i As Integer
        Dim intLastRow As Integer
        Dim tempVar As String
        Dim guidVar As Guid
        Dim strExpTest As String
        Dim dblServiceCharge As Double
        Dim gsngCredits As Double
        Dim gsngWriteOff As Double
        Dim gsngLastAmtApplied As Double
        Dim gsngTotRetAmtApplied As Double
        Dim dblOwedToDate As Double
        Dim dbHoursBilltoDate As Double
        Dim lngTotalHoursBilled As Double
        Dim gsngServiceChargeBilledToDate As Double
        Dim gsngExpensesBilledToDate As Double
        Dim gsngServiceTaxBilledToDate As Double
        Dim gsngSTBilledToDate As Double
        Dim gsngETBilledToDate As Double
        Dim gsngExpTaxBilledToDate As Double
        Dim drArray() As DataRow

        Dim datarowArray() As DataRow

        Try

            gsngAmtInvBilled = 0
            gsngAmtPaid = 0
            gsngServiceChargeBilledToDate = 0
            gsngExpensesBilledToDate = 0
            gsngServiceTaxBilledToDate = 0
            gsngSTBilledToDate = 0
            gsngETBilledToDate = 0
            gsngExpTaxBilledToDate = 0
            gsngCredits = 0
            gsngWriteOff = 0
            dblOwedToDate = 0
            dbHoursBilltoDate = 0
            gsngLastAmountBilled = 0
            gsngLastAmtApplied = 0
            strLastBillDate = 0
            gsngTotRetAmtApplied = 0
            dblServiceCharge = 0
            gstrLastInvNum = 0

            With cmdPayment
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
            End With

            ' The early sentinel dates lose to the first real date they are compared with, so the
            ' first invoice and the first payment always replace them. strPayMeth starts as "5",
            ' which the method switch below counts as paid.
            intLastRow = -1
            strPayMeth = "5"
            gstrLastInvNum = 0
            dtGetLastApplied1 = "1/1/1800"
            dtLastBill = "1/1/1800"
            strLastBillDate = ""
            ' All payments are loaded once into the "Payment" table, so the loop can look up
            ' method and date in memory instead of querying for each row.
            sSql = "SELECT PayID, PayMethod, PayDate FROM Payment;"
            daData = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
            daData.Fill(rsData, "Payment")
            ' The transaction being calculated and rows whose invoice number is '0' are left out,
            ' so the totals cover only other invoiced transactions of the project.
            sSql = "SELECT * FROM TransactionTable"
            sSql = sSql & " WHERE ProjectID = '" & Replace(project, "'", "''") & "' And "
            sSql = sSql & "(TransactionID <> '{" & transaction.ToString & "}') And TransactionInvNum <> '0';"
            cmdPayment.CommandText = sSql
            ' The adapter is reused with the new command, and the second Fill adds a "Trans" table
            ' beside "Payment" in the same DataSet.
            daData.SelectCommand = cmdPayment
            daData.Fill(rsData, "Trans")
            rsTrans = rsData.Tables("Trans")

            For i = 0 To rsData.Tables("Trans").Rows.Count - 1

                ' A null PayID becomes an empty string and takes the invoice branch. A non-null
                ' PayID is rendered as GUID text and takes Case Else.
                If IsDBNull(rsTrans.Rows(i).Item("PayID")) Then strExpTest = "" Else guidVar = rsTrans.Rows(i).Item("PayID") : strExpTest = guidVar.ToString()
                tempVar = strExpTest
                Select Case tempVar

                    Case "", "0"
                        ' Appending "" turns a DBNull amount into an empty string, which the next
                        ' line replaces with "0", so missing amounts add nothing.
                        tempstr = rsTrans.Rows(i).Item("TransactionInvBillAmt") & ""
                        If tempstr = "" Then tempstr = "0"
                        gsngAmtInvBilled = gsngAmtInvBilled + (CDbl(tempstr))
                        tempstr = rsTrans.Rows(i).Item("ServiceAmt") & ""
                        If tempstr = "" Then tempstr = "0"
                        gsngServiceChargeBilledToDate = gsngServiceChargeBilledToDate + (CDbl(tempstr))
                        tempstr = rsTrans.Rows(i).Item("ExpAmt") & ""
                        If tempstr = "" Then tempstr = "0"
                        gsngExpensesBilledToDate = gsngExpensesBilledToDate + (CDbl(tempstr))
                        tempstr = rsTrans.Rows(i).Item("ServiceTaxAmt") & ""
                        If tempstr = "" Then tempstr = "0"
                        gsngServiceTaxBilledToDate = gsngServiceTaxBilledToDate + (CDbl(tempstr))
                        tempstr = rsTrans.Rows(i).Item("MainServiceTaxAmt") & ""
                        If tempstr = "" Then tempstr = "0"
                        gsngSTBilledToDate = gsngSTBilledToDate + (CDbl(tempstr))
                        tempstr = rsTrans.Rows(i).Item("MainExpenseTaxAmt") & ""
                        If tempstr = "" Then tempstr = "0"
                        gsngETBilledToDate = gsngETBilledToDate + (CDbl(tempstr))
                        tempstr = rsTrans.Rows(i).Item("ExpTaxAmt") & ""
                        If tempstr = "" Then tempstr = "0"
                        gsngExpTaxBilledToDate = gsngExpTaxBilledToDate + (CDbl(tempstr))
                        ' Tracks the latest invoice: a later InvoiceDate wins, and on the same
                        ' date the invoice number that compares greater or equal,
                        ' case-insensitively, wins. For example, on one date "INV9" beats "inv10",
                        ' because the comparison is by string and "INV9" > "INV10".
                        If (CDate(dtLastBill) < rsData.Tables("Trans").Rows(i).Item("InvoiceDate")) Or ((dtLastBill = CStr(rsData.Tables("Trans").Rows(i).Item("InvoiceDate"))) And (UCase(gstrLastInvNum) <= UCase(rsData.Tables("Trans").Rows(i).Item("TransactionInvNum")))) Then
                            gstrLastInvNum = rsTrans.Rows(i).Item("TransactionInvNum")
                            dtLastBill = rsTrans.Rows(i).Item("InvoiceDate")
                            tempstr = rsTrans.Rows(i).Item("TransactionInvBillAmt") & ""
                            If tempstr = "" Then tempstr = "0"
                            ' The last billed amount always comes from the invoice picked as
                            ' latest, not from the last row read.
                            gsngLastAmountBilled = tempstr
                            strLastBillDate = dtLastBill
                        End If

                    Case Else
                        ' Retainer amounts are summed over every payment row, whatever its method.
                        tempstr = rsTrans.Rows(i).Item("InvRetainerAmtApplied") & ""
                        If tempstr = "" Then tempstr = "0"
                        gsngTotRetAmtApplied = gsngTotRetAmtApplied + CDbl(tempstr)
                        ' The Payment table is searched only when PayID differs from the one
                        ' remembered. Consecutive rows with the same PayID reuse the method and
                        ' date already found. If no Payment row matches, the previous method and
                        ' date stay in force.
                        If gui_LastPayID.Equals(rsTrans.Rows(i).Item("PayID")) = False Then
                            gui_LastPayID = CType(rsTrans.Rows(i).Item("PayID"), Guid)
                            drArray = rsData.Tables("Payment").Select("PayID = '" & gui_LastPayID.ToString() & "'")
                            If drArray.Length > 0 Then

                                strPayMeth = drArray(0)("PayMethod") & ""
                                If strPayMeth = "" Then strPayMeth = "5"
                                strPayDate = drArray(0)("PayDate")
                            End If
                        End If
                        ' Because the test uses <=, a later row with the same payment date
                        ' replaces the earlier one. Its applied amount becomes the last amount
                        ' applied.
                        If CDate(dtGetLastApplied1) <= CDate(strPayDate) Then
                            dtGetLastApplied1 = strPayDate
                            gui_LastPayID = CType(rsTrans.Rows(i).Item("PayID"), Guid)
                            gsngLastAmtApplied = rsTrans.Rows(i).Item("TransactionPayAmtApplied")
                        End If
                        tempstr = rsTrans.Rows(i).Item("TransactionPayAmtApplied") & ""
                        If tempstr = "" Then tempstr = "0"
                        ' Methods 1, 2, 5, 6, 7, 8, 9 and A add to the amount paid, 3 to credits
                        ' and 4 to write-offs. Any other code adds to none of them. The string
                        ' tempstr is converted to Double by the addition.
                        Select Case strPayMeth
                            Case "1", "2", "5", "7", "8", "9", "A"
                                gsngAmtPaid = gsngAmtPaid + tempstr
                            Case "3"
                                gsngCredits = gsngCredits + tempstr
                            Case "4"
                                gsngWriteOff = gsngWriteOff + tempstr
                            Case "6"
                                gsngAmtPaid = gsngAmtPaid + tempstr
                        End Select

                End Select
            Next

            rsTrans = Nothing
            ' Example: billed 1000, paid 600, credits 50 and write-off 25 give 1000 − 675 = 325
            ' owed.
            dblOwedToDate = gsngAmtInvBilled - (gsngAmtPaid + gsngCredits + gsngWriteOff)

            ' Sums the hours of time entries already tied to this transaction with status 'P', the
            ' status that fp_TEProcessedForB assigns.
            sSql = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours "
            sSql = sSql & "From Timeentry "
            sSql = sSql & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            sSql = sSql & "((TimeEntry.TEBillStatus)='P'));"

            cmdPayment.CommandText = sSql
            If Not IsDBNull(cmdPayment.ExecuteScalar()) Then
                lngTotalHoursBilled = cmdPayment.ExecuteScalar()
            End If
            dbHoursBilltoDate = 0
            If (Not IsDBNull(lngTotalHoursBilled)) Then dbHoursBilltoDate = lngTotalHoursBilled Else dbHoursBilltoDate = 0

            ' The billable service amount is hours times bill rate over the same 'P' entries. An
            ' empty sum returns DBNull, and the charge is then 0.
            sSql = "SELECT Sum(TEHours*TEBillRate) AS AmtBillabletoDate "
            sSql = sSql & "From TimeEntry "
            sSql = sSql & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            sSql = sSql & "((TimeEntry.TEBillStatus)='P'));"
            cmdPayment.CommandText = sSql
            If Not IsDBNull(cmdPayment.ExecuteScalar()) Then
                lngTotalHoursBilled = cmdPayment.ExecuteScalar()
                dblServiceCharge = lngTotalHoursBilled
            Else
                dblServiceCharge = 0
            End If

            ' Charged amounts from ExpenseLog rows billed 'P' on this transaction are added to the
            ' service amount.
            sSql = "SELECT Sum(ELChgAmt) AS AmtBillabletoDate "
            sSql = sSql & "From ExpenseLog "
            sSql = sSql & "WHERE (((ExpenseLog.TransactionID)= '" & transaction.ToString & "') AND "
            sSql = sSql & "((ExpenseLog.ElBilled)='P'));"
            cmdPayment.CommandText = sSql
            If Not IsDBNull(cmdPayment.ExecuteScalar()) Then
                lngTotalHoursBilled = cmdPayment.ExecuteScalar()
                dblServiceCharge = dblServiceCharge + lngTotalHoursBilled
            End If
            ' The results go into the caller's table rsTrans2. If no row has this TransactionID,
            ' nothing is written and fb_flag is left unchanged.
            datarowArray = rsTrans2.Select("TransactionID = '" & transaction.ToString() & "'")
            If datarowArray.Length > 0 Then
                datarowArray(0).Item("calcAmtBilledtoDate") = gsngAmtInvBilled
                datarowArray(0).Item("calcAmtPaidtoDate") = gsngAmtPaid
                datarowArray(0).Item("calcAmtCreditedtoDate") = gsngCredits
                datarowArray(0).Item("calcAmtWriteOfftoDate") = gsngWriteOff
                datarowArray(0).Item("calcAmtOwedToDate") = dblOwedToDate
                datarowArray(0).Item("calcHoursWorked") = dbHoursBilltoDate
                datarowArray(0).Item("calcLastBillAmt") = gsngLastAmountBilled
                datarowArray(0).Item("calcLastBillPayAmt") = gsngLastAmtApplied
                ' The last bill date is written only when an invoice row was found, because
                ' strLastBillDate stays empty otherwise.
                If strLastBillDate <> "" Then datarowArray(0).Item("calcLastBillDate") = CDate(strLastBillDate)
                datarowArray(0).Item("calcTotRetAmtApplied") = gsngTotRetAmtApplied
                datarowArray(0).Item("calcLastBillInvNum") = gstrLastInvNum
                datarowArray(0).Item("calcServiceAmtBilledtoDate") = gsngServiceChargeBilledToDate
                datarowArray(0).Item("calcExpAmtBilledtoDate") = gsngExpensesBilledToDate
                datarowArray(0).Item("calcServiceTaxAmtBilledtoDate") = gsngServiceTaxBilledToDate
                datarowArray(0).Item("calcMSTBilledToDate") = gsngSTBilledToDate
                datarowArray(0).Item("calcMETBilledToDate") = gsngETBilledToDate
                datarowArray(0).Item("calcExpTaxAmtBilledToDate") = gsngExpTaxBilledToDate
                ' Signals that the calc columns of the matching row were filled.
                fb_flag = True
            End If
        Catch excp As Exception
            ' Columns written before a failure keep their new values, since the row is not rolled
            ' back.
            gp_ExceptionHandler(excp)
        Finally
            Erase drArray
            Erase datarowArray
            rsData.Dispose()
            daData.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns, through ByRef, the exchange multiplier and a "symbol|group separator|decimal
    ''' separator" format string for a currency ID. With an empty ID or no matching
    ''' CurrencyMultiplier row, it returns multiplier 1 and the session's currency settings.
    ''' </summary>
    Private Sub fp_subGetCurMF(ByVal guidCurID As String, ByRef sngCurMultiplier As Single, ByRef strCurFormat As String)
        Dim cmdCurMF As OleDbCommand
        Dim rdoCurMF As OleDbDataReader
        Dim strCurSymbol As String
        ' Text that is not a GUID makes the Guid constructor below throw before any query runs.
        If guidCurID.ToString.Trim <> "" Then
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' The SQL provider gets the GUID as a quoted braced string. Other providers get it
                ' as an unquoted braced literal.
                cmdCurMF = New OleDbCommand("SELECT CurrentMultiplier, CurrencySymbol, SeparatorChar, DecimalChar FROM CurrencyMultiplier WHERE CurrencyID = '{" & New Guid(guidCurID.ToString).ToString & "}'", Session("cnGlobal"))
            Else
                cmdCurMF = New OleDbCommand("SELECT CurrentMultiplier, CurrencySymbol, SeparatorChar, DecimalChar FROM CurrencyMultiplier WHERE CurrencyID = {" & New Guid(guidCurID.ToString).ToString & "}", Session("cnGlobal"))
            End If
            rdoCurMF = cmdCurMF.ExecuteReader

            If rdoCurMF.HasRows = True Then
                strCurSymbol = ""
                While rdoCurMF.Read
                    ' A null multiplier becomes 1, and blank fields fall back to "$", "," and ".".
                    ' For example, symbol "€", a blank separator and decimal "," give "€|,|,". If
                    ' several rows match, the last row read sets both outputs.
                    sngCurMultiplier = IIf(IsDBNull(rdoCurMF("CurrentMultiplier")), 1, rdoCurMF("CurrentMultiplier"))
                    strCurSymbol = IIf(rdoCurMF("CurrencySymbol") & "" = "", "$", rdoCurMF("CurrencySymbol")) & "|"
                    strCurSymbol &= IIf(rdoCurMF("SeparatorChar") & "" = "", ",", rdoCurMF("SeparatorChar")) & "|"
                    strCurSymbol &= IIf(rdoCurMF("DecimalChar") & "" = "", ".", rdoCurMF("DecimalChar"))
                    strCurFormat = strCurSymbol
                End While
            Else
                sngCurMultiplier = 1
                strCurFormat = Session("CurrencySymbol").ToString & "|" & Session("CurrencyGroupSeparator").ToString() & "|" & Session("currencyDecimalSeparator")
            End If
            rdoCurMF.Close()
        Else
            sngCurMultiplier = 1
            strCurFormat = Session("CurrencySymbol").ToString & "|" & Session("CurrencyGroupSeparator").ToString() & "|" & Session("currencyDecimalSeparator")
        End If

    End Sub

    ''' <summary>
    ''' Marks the project's posted time entries in status 'L' as processed ('P') and links them to
    ''' fg_CurrTransID. It then rescales each entry's WUD so that the taxed service total matches
    ''' the on-screen total less expenses, and numbers the lines in CreatedOn order. Any exception
    ''' is caught and the method ends without reporting it.
    ''' </summary>
    Private Sub fp_TEProcessedForB()
        Dim gs_SQLString As String
        Dim cnGPContext As OleDbConnection
        Dim largestMultiplier As String
        Dim strLineItemTotalAMount As String
        Dim multiplier As Double
        Dim daData As OleDbDataAdapter
        Dim dbcb_Data As OleDbCommandBuilder
        Dim dtGetActNames As DataTable
        Dim intIndex As Integer
        Try
            ' Only entries with TEPosted = -1 and status 'L' are changed. After this update, the
            ' queries below that filter by TransactionID can see them.
            gs_SQLString = "UPDATE TimeEntry SET TEBillStatus = 'P', TransactionID = '" & fg_CurrTransID.ToString & "'"
            gs_SQLString = gs_SQLString & " WHERE (TEBillStatus='L' AND ProjectID= '" & Replace(Trim(txtProjectID.Text.Trim), "'", "''") & "') AND TEPosted=-1;"
            cnGPContext = Session("cnGlobal")
            GeneralProcedures.gf_ExecuteQuery(cnGPContext, gs_SQLString)

            ' Current taxed service total: WUD × hours × rate × (1 + sum of the three tax percents
            ' / 100), counted only where TEBill is nonzero.
            gs_SQLString = "SELECT SUM(WUD * TEHours * TEBillRate * ( 1 + (TETax1 + TETax2 + TETax3 ) /100 )) AS ServiceTaxAmt FROM TimeEntry WHERE TransactionID = "
            ' The SQL provider takes a quoted braced GUID. Others take the ODBC {guid {...}}
            ' escape.
            gs_SQLString = gs_SQLString + IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            gs_SQLString = gs_SQLString & " AND TEBill<>0;"
            largestMultiplier = GeneralProcedures.gf_ExecuteQueryScalar(gs_SQLString, Session("cnGlobal"))
            ' Target service amount is the displayed total minus expenses and expense tax. Each
            ' text box must hold a number, or CDbl throws.
            strLineItemTotalAMount = CDbl(lblTotal.Text) - (CDbl(txtExpAmt.Text) + CDbl(txtExpTaxAmt.Text))

            multiplier = 1
            ' Scale factor is target ÷ current. Example: a target of 1200 over a current sum of
            ' 1000 gives 1.2. A blank or "0" sum or target leaves the factor at 1, and a computed
            ' 0 is also reset to 1.
            If largestMultiplier.Trim <> "" And largestMultiplier.Trim <> "0" And strLineItemTotalAMount.Trim <> "" And strLineItemTotalAMount.Trim <> "0" Then
                multiplier = CDbl(strLineItemTotalAMount.Trim) / CDbl(largestMultiplier.Trim)
                If multiplier = 0 Then
                    multiplier = 1
                End If
            End If
            gs_SQLString = "SELECT * FROM TimeEntry WHERE TransactionID = "
            gs_SQLString = gs_SQLString + IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            gs_SQLString = gs_SQLString & " ORDER BY CreatedOn;"
            daData = New OleDbDataAdapter(gs_SQLString, CType(Session("cnGlobal"), OleDbConnection))
            ' OleDbCommandBuilder derives the UPDATE from this SELECT. That needs the table's key
            ' among the selected columns for Update to write rows back.
            dbcb_Data = New OleDbCommandBuilder(daData)
            dtGetActNames = New DataTable()
            daData.Fill(dtGetActNames)
            intIndex = 1
            ' Every entry on the transaction is numbered from 1 and scaled, including TEBill = 0
            ' entries that the sum above left out.
            For Each dr As DataRow In dtGetActNames.Rows
                dr.Item("LineNumber") = intIndex
                ' A blank WUD counts as 1, so it becomes the factor itself. For example, with a
                ' factor of 1.2, blank becomes 1.2 and 0.5 becomes 0.6.
                dr.Item("WUD") = multiplier * If(dr.Item("WUD").ToString = "", 1, CDbl(dr.Item("WUD")))
                intIndex += 1
            Next
            ' Writes the new LineNumber and WUD values back to TimeEntry through the generated
            ' UPDATE command.
            daData.Update(dtGetActNames)
            daData.Dispose()
            dtGetActNames.Dispose()
        Catch ex As Exception
        End Try
    End Sub


End Class
