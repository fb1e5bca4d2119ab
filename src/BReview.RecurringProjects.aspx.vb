' Builds bill-review rows for active recurring projects and appends them to the page's
' _billReviewTable. Projects come from one filtered query, optionally limited to those assigned to
' the signed-in employee. For each project, two aggregate queries over TransactionTable supply
' billed, paid and retainer totals, and client-level retainer figures come from tables already
' loaded into dsRetrieveBills. The latest invoice date is passed to SkipAddingProject, which can
' drop the project. For each row that is kept, the next amount due is capped, main taxes and their
' ceilings are applied, and the row is appended. The method relies on the open shared OleDb
' connection in Session("cnGlobal"), on fiGridRowCount and on Session("No_Decimals").
#Region "Imports"
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Data.OleDb
#End Region

Partial Public Class BReview
    Inherits System.Web.UI.Page

#Region "Private_User_Methods"

#Region "fp_AddRecurringProjects"

    ''' <summary>
    ''' strFilter is appended straight after a trailing "AND", so it must be a complete non-empty
    ''' SQL condition. New rows are numbered on from the rows already in _billReviewTable.
    ''' </summary>
    Private Sub fp_AddRecurringProjects(ByVal strFilter As String)

#Region "Dim local Variables "
        Dim cnT2My As New OleDbCommand
        Dim adpMy As OleDbDataAdapter = Nothing
        Dim dstMy As New DataSet
        Dim i As Integer
        Dim blnAdd As Boolean = False
        Dim dreader As OleDbDataReader = Nothing
#End Region

        Try

            Dim strProj As String = String.Empty
            Dim intFlag As Int32 = 0
            Dim strSql As String = String.Empty
            Dim strFreq As String = String.Empty

            ' The shared session connection is neither opened nor closed here. The ExecuteReader
            ' calls below need it open already, while Fill opens and closes a closed connection by
            ' itself.
            cnT2My.Connection = CType(Session("cnGlobal"), OleDbConnection)

            cnT2My.CommandType = CommandType.Text
            cnT2My.CommandTimeout = 90

            strSql = "SELECT Project.* FROM Project "

            ' When employee control is on, the inner join keeps only projects that appear as
            ' ControlType 1 entries for the current employee.
            If Session("giBR_SkipEmployeeControl") = False Then
                strSql += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = ?) EC "
                strSql += "ON Project.ProjectID = EC.ControlID "
            End If

            'SelectionFlag = -1 selects projects to see on Review.
            strSql += " WHERE  (ProjectConType = 'Recurring' OR ProjectConType = 'Recurring With Cap' OR ProjectConType = 'Recurring + Expense'  OR SelectionFlag = -1) AND (ProjectStatus = 'Active') AND "
            strSql += strFilter

            adpMy = New OleDbDataAdapter(strSql, CType(Session("cnGlobal"), OleDbConnection))
            ' OleDb binds "?" placeholders by position, so the user id parameter is added only
            ' when the join holding its placeholder was added above.
            If Session("giBR_SkipEmployeeControl") = False Then
                adpMy.SelectCommand.Parameters.AddWithValue("?", Session("gs_UserID") & "")
            End If
            adpMy.Fill(dstMy, "Temp")

            ' Row numbers continue from the current row count; for example, with 3 existing rows
            ' the first added project gets Row 4.
            Dim intprojCount As Int16 = _billReviewTable.Rows.Count

            For i = 0 To dstMy.Tables("Temp").Rows.Count - 1
                Dim drNew As DataRow
                drNew = _billReviewTable.NewRow
                Dim dr As DataRow = dstMy.Tables("Temp").Rows(i)

                strProj = dr("ProjectID") & ""

                'Check if this row already exists.
                Dim jj As Integer
                ' A trimmed, case-insensitive id match in the first fiGridRowCount rows jumps to
                ' nxt, so drNew, which was never added, is discarded.
                For jj = 0 To fiGridRowCount - 1
                    If UCase(Trim(strProj)) = UCase(Trim(_billReviewTable.Rows(jj).Item("ProjectID"))) Then
                        GoTo nxt
                    End If
                Next

                'Start of initialization of variables:
                drNew("AmtBilled") = 0 : drNew("AmtPaid") = 0 : drNew("AmtOwed") = 0 : drNew("Discount") = 0 : drNew("Retainer") = 0 : drNew("BillSched") = 0
                drNew("RetPaid") = 0 : drNew("RetApply") = 0 : drNew("RetAvail") = 0 : drNew("ServiceAmt") = 0 : drNew("ExpAmt") = 0 : drNew("ServiceTaxAmt") = 0 : drNew("ExpTaxAmt") = 0 : drNew("ProjJointFlag") = False
                drNew("ServiceAmtBilledtoDate") = 0 : drNew("Bill") = 0 : drNew("BillSched") = False
                drNew("RetainageAmount") = 0 : drNew("ExtraTaxAmount") = 0 : drNew("calcExtraTaxAmtBilledToDate") = 0 : drNew("ExtraExpAmount") = 0 : drNew("calcExtraExpAmountBilledToDate") = 0 : drNew("ExtraExpTaxAmount") = 0 : drNew("calcExtraExpTaxAmtBilledToDate") = 0
                drNew("VenServiceAmt") = 0 : drNew("VenServiceTaxAmt") = 0 : drNew("VenExpAmt") = 0 : drNew("VenExpTaxAmt") = 0
                'end of initialization.
                If Not IsDBNull(dr("DueDate")) Then drNew("DueDate") = (Format(dr("DueDate"), "Short Date"))
                ' InvDate is always today's date in short date format, whatever the project's due
                ' date is.
                drNew("InvDate") = FormatDateTime(Now(), vbShortDate)
                strFreq = dr("ProjectBillSchedFreq") & ""
                ' A blank billing frequency defaults to Monthly, the value later passed to
                ' SkipAddingProject.
                If strFreq = "" Then strFreq = "Monthly"

                If Not IsDBNull(dr("SelectionFlag")) Then
                    intFlag = dr("SelectionFlag")
                Else
                    intFlag = 0
                End If

                drNew("ProjectID") = strProj

                drNew("ProjJointFlag") = dr("Joint_Invoice")
                drNew("Description") = dr("ProjectName") & ""
                drNew("ContractType") = dr("ProjectConType") & ""
                drNew("PO#") = dr("ProjectPONum") & ""
                If Not IsDBNull(dr("TermID")) Then drNew("TermID") = dr("TermID").ToString
                If Not IsDBNull(dr("CurrencyID")) Then drNew("CurrencyID") = dr("CurrencyID").ToString
                ' A DBNull value concatenated with "" gives an empty string, so a missing
                ' percentage becomes 0.
                drNew("PercentComplete") = dr("PercentComplete") & ""
                If drNew("PercentComplete") = "" Then
                    drNew("PercentComplete") = 0
                End If

                If Not IsDBNull(dr("ProjectConAmt")) Then drNew("ContractAmount") = CStr(CDbl(dr("ProjectConAmt") & ""))
                ' A null tax rate likewise concatenates to an empty string and falls back to 0.
                ' These rates are percentages used below to compute the main tax amounts.
                If dr("MainServiceTax") & "".Trim() <> "" Then
                    drNew("MainServiceTax") = dr("MainServiceTax")
                Else
                    drNew("MainServiceTax") = 0
                End If

                If dr("MainExpenseTax") & "".Trim() <> "" Then
                    drNew("MainExpenseTax") = dr("MainExpenseTax")
                Else
                    drNew("MainExpenseTax") = 0
                End If

                drNew("AmtBillable") = 0
                drNew("Hrs") = 0
                drNew("Exp") = 0

                If Not IsDBNull(dr("ProjectBillSchedRecurrAmt")) Then
                    ' The recurring amount is rounded to Session("No_Decimals") places and becomes
                    ' the starting amount due before the cap and taxes.
                    drNew("AmtNextDue") = Math.Round(CDbl(dr("ProjectBillSchedRecurrAmt")), Session("No_Decimals"))
                Else
                    drNew("AmtNextDue") = 0
                End If

                drNew("ClientID") = dr("ClientID") & ""
                drNew("CliConID") = dr("CliConID") & ""
                drNew("ProjMgr") = dr("EmployeeID") & ""
                intprojCount += 1
                drNew("Row") = intprojCount

                'Billed amount:

                strSql = "SELECT TransactionTable.ProjectID, Sum(TransactionTable.TransactionInvBillAmt)"
                strSql += " AS SumOfTransactionInvBillAmt, Sum("
                strSql += "TransactionPayAmtApplied) AS AmtPaid,SUM(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate,SUM(TransactionTable.ExpAmt) AS ExpAmtBilledtoDate, "
                strSql += " SUM(TransactionTable.ServiceTaxAmt) AS ServiceTaxAmtBilledtoDate, "
                strSql += " SUM(TransactionTable.MainServiceTaxAmt) AS MSTBilledToDate, "
                strSql += " SUM(TransactionTable.MainExpenseTaxAmt) AS METBilledToDate, "
                strSql += " SUM(TransactionTable.ExpTaxAmt) AS ExpTaxAmtBilledToDate, "
                strSql += " Sum(TransactionTable.InvRetainerAmtApplied) AS SumOfInvRetainerAmtApplied, "
                strSql += " Sum(TransactionTable.ExtraAmount) AS ExtraAmountBilledToDate,"
                strSql += " Sum(TransactionTable.RetainageAmount) AS SumRetainageAmountToDate,"
                strSql += " Sum(TransactionTable.ExtraTaxAmount) AS ExtraTaxAmtBilledToDate,"
                strSql += " Sum(TransactionTable.ExtraExpAmount) AS ExtraExpAmountBilledToDate,"
                strSql += " Sum(TransactionTable.ExtraExpTaxAmount) AS ExtraExpTaxAmtBilledToDate"


                strSql += " From TransactionTable "
                strSql += " WHERE TransactionTable.TransactionInvNum <> '0' GROUP BY TransactionTable.ProjectID"
                strSql += " HAVING (((TransactionTable.ProjectID)= ?));"

                ' This query covers invoiced transactions only (TransactionInvNum not '0').
                ' Grouping by ProjectID with HAVING on one id yields at most one row, so when
                ' there is no history the zero defaults set just before the loop remain.
                cnT2My.CommandText = strSql
                ' The command is reused for every project and query, so old parameters must be
                ' cleared before the single "?" is bound again.
                cnT2My.Parameters.Clear()
                cnT2My.Parameters.AddWithValue("?", strProj)

                dreader = cnT2My.ExecuteReader()

                drNew("AmtBilled") = 0
                drNew("AmtPaid") = 0 : drNew("ServiceAmtBilledtoDate") = 0 : drNew("ExpAmtBilledtoDate") = 0
                While dreader.Read
                    If Not IsDBNull(dreader("sumoftransactionInvBillAmt")) Then drNew("AmtBilled") = CStr(dreader("sumoftransactionInvBillAmt")) & ""
                    If Not IsDBNull(dreader("AmtPaid")) Then drNew("AmtPaid") = dreader("AmtPaid") & ""
                    If Not IsDBNull(dreader("ServiceAmtBilledtoDate")) Then drNew("ServiceAmtBilledtoDate") = CDec(dreader("ServiceAmtBilledtoDate")) & ""
                    If Not IsDBNull(dreader("ExpAmtBilledtoDate")) Then drNew("ExpAmtBilledtoDate") = CDec(dreader("ExpAmtBilledtoDate")) & ""
                    drNew("ServiceTaxAmtBilledtoDate") = 0 : drNew("ExpTaxAmtBilledToDate") = 0
                    drNew("MSTBilledToDate") = 0 : drNew("METBilledToDate") = 0
                    If Not IsDBNull(dreader("ServiceTaxAmtBilledtoDate")) Then drNew("ServiceTaxAmtBilledtoDate") = CDec(dreader("ServiceTaxAmtBilledtoDate")) & ""
                    If Not IsDBNull(dreader("ExpTaxAmtBilledToDate")) Then drNew("ExpTaxAmtBilledToDate") = CDec(dreader("ExpTaxAmtBilledToDate")) & ""
                    If Not IsDBNull(dreader("MSTBilledToDate")) Then drNew("MSTBilledToDate") = CDec(dreader("MSTBilledToDate")) & ""
                    If Not IsDBNull(dreader("METBilledToDate")) Then drNew("METBilledToDate") = CDec(dreader("METBilledToDate")) & ""

                    ' DBNull.ToString returns an empty string, so a null retainage sum is stored
                    ' as "0".
                    If dreader("SumRetainageAmountToDate").ToString.Trim() <> "" Then
                        drNew("RetainageAmount") = dreader("SumRetainageAmountToDate") & ""
                    Else
                        drNew("RetainageAmount") = "0"
                    End If
                    If Not IsDBNull(dreader("ExtraTaxAmtBilledToDate")) Then drNew("calcExtraTaxAmtBilledToDate") = dreader("ExtraTaxAmtBilledToDate").ToString & ""
                    If Not IsDBNull(dreader("ExtraExpAmountBilledToDate")) Then drNew("calcExtraExpAmountBilledToDate") = dreader("ExtraExpAmountBilledToDate").ToString & ""
                    If Not IsDBNull(dreader("ExtraExpTaxAmtBilledToDate")) Then drNew("calcExtraExpTaxAmtBilledToDate") = dreader("ExtraExpTaxAmtBilledToDate").ToString & ""
                    If Not IsDBNull(dreader("sumofInvRetainerAmtApplied")) Then drNew("RetApply") = dreader("sumofInvRetainerAmtApplied") & ""
                    ' Owed is billed minus paid; for example, 1200 billed and 800 paid gives 400.
                    drNew("AmtOwed") = CStr(CDec(drNew("AmtBilled")) - CDec(drNew("AmtPaid")))


                End While
                dreader.Close()


                ' Transactions with invoice number '0' are payments not tied to an invoice, and
                ' their applied amounts are summed here as the project's retainer paid.
                strSql = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
                strSql += " From TransactionTable "
                strSql += " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
                strSql += " HAVING (((TransactionTable.ProjectID)= ?));"

                cnT2My.CommandText = strSql
                cnT2My.Parameters.Clear()
                cnT2My.Parameters.AddWithValue("?", strProj)

                dreader = cnT2My.ExecuteReader()

                drNew("RetPaid") = 0
                If dreader.Read Then
                    drNew("RetPaid") = dreader("RetPaid") & ""

                End If

                dreader.Close()

                drNew("ClientRetAvail") = 0

                drNew("ClientRetApplied") = 0

                Dim drClient() As DataRow

                ' Client retainer figures are read from dsRetrieveBills, which must be filled
                ' beforehand. A missing or empty table leaves both client values at 0.
                If Not dsRetrieveBills.Tables("Transac2") Is Nothing AndAlso Not dsRetrieveBills.Tables("Transac2").Rows.Count = 0 Then

                    ' Apostrophes are doubled so that a ClientID containing a quote is still a
                    ' valid DataTable.Select expression.
                    drClient = dsRetrieveBills.Tables("Transac2").Select("ClientID = '" & drNew("ClientID").ToString().Replace("'", "''") & "'")
                    If drClient.Length > 0 Then
                        If Not IsDBNull(drClient(0)("ClientRetAmtApplied")) Then
                            drNew("ClientRetApplied") = drClient(0)("ClientRetAmtApplied")
                        Else
                            drNew("ClientRetApplied") = 0
                        End If
                    Else
                        drNew("ClientRetApplied") = 0
                    End If


                End If

                If Not dsRetrieveBills.Tables("ClientRetPaid") Is Nothing AndAlso Not dsRetrieveBills.Tables("ClientRetPaid").Rows.Count = 0 Then

                    drClient = dsRetrieveBills.Tables("ClientRetPaid").Select("MaxOfClientID = '" & drNew("ClientID").ToString().Replace("'", "''") & "'")
                    If drClient.Length > 0 Then
                        If Not IsDBNull(drClient(0)("ClientRetPayAmt")) Then
                            ' ClientRetApplied must be set before this step; for example, 500 paid
                            ' minus 200 applied leaves 300 available.
                            drNew("ClientRetAvail") = CStr(drClient(0)("ClientRetPayAmt") - CDec(drNew("ClientRetApplied")))
                        Else
                            drNew("ClientRetAvail") = 0
                        End If
                    Else
                        drNew("ClientRetAvail") = 0
                    End If

                End If

                ' Project-level retainer available is retainer paid minus the retainer already
                ' applied on invoices.
                drNew("RetAvail") = CStr(CDec(drNew("RetPaid")) - CDec(drNew("RetApply")))

                'this part will get the latest trn date.
                strSql = "SELECT Max(TransactionTable.InvoiceDate) AS TDate, TransactionTable.ProjectID"
                strSql += " FROM TransactionTable WHERE (("

                ' The SQL provider uses COALESCE, and any other provider gets IIF ... IS NULL
                ' syntax, so that null amounts count as 0 and only transactions with a positive
                ' billed or retainer amount count toward the latest date.
                If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                    strSql += "COALESCE(TransactionTable.TransactionInvBillAmt, 0) + COALESCE(TransactionTable.InvRetainerAmtApplied,0) "
                Else
                    strSql += "IIF(TransactionTable.TransactionInvBillAmt IS NULL ,0,TransactionTable.TransactionInvBillAmt) + IIF(TransactionTable.InvRetainerAmtApplied IS NULL ,0,TransactionTable.InvRetainerAmtApplied) "
                End If

                strSql += ") > 0) "

                strSql += " GROUP BY TransactionTable.ProjectID HAVING (((TransactionTable.ProjectID)=?));"
                ' Fill appends to an existing table, so the previous project's dates are cleared
                ' first.
                If Not dstMy.Tables("Reccurring") Is Nothing Then
                    dstMy.Tables("Reccurring").Clear()
                End If
                adpMy.SelectCommand.CommandText = strSql
                adpMy.SelectCommand.Parameters.Clear()
                adpMy.SelectCommand.Parameters.AddWithValue("?", strProj)
                adpMy.Fill(dstMy, "Reccurring")

                'this part will ensure that a recurring project does not get re-added again if it was processed during last run.
                Dim l As Integer
                For l = 0 To dstMy.Tables("Reccurring").Rows.Count - 1
                    dr = dstMy.Tables("Reccurring").Rows(l)
                    If Not IsDBNull(dr("TDate")) Then
                        ' SkipAddingProject receives the latest invoice date, the row and the
                        ' frequency. A True result drops the project before it is added.
                        If SkipAddingProject(CType(dr("TDate").ToString, Date), drNew, strFreq) Then
                            GoTo nxt
                        End If
                    End If
                Next l

nextflag:
                blnAdd = False

                If drNew("ContractType") = "Recurring With Cap" Then
                    ' For capped contracts, the amount due is trimmed to what remains; for
                    ' example, a 10000 contract with 9500 billed and 1000 recurring gives 500.
                    If (CDec(drNew("AmtNextDue")) + CDec(drNew("AmtBilled"))) > CDec(drNew("ContractAmount")) Then
                        drNew("AmtNextDue") = CStr(CDec(drNew("ContractAmount")) - CDec(drNew("AmtBilled")))
                    End If
                End If

                ' ServiceAmt keeps the pre-tax amount, while AmtNextDue gets the main taxes added
                ' below.
                drNew("ServiceAmt") = drNew("AmtNextDue")

                Dim dblSrvBilled As Decimal = CDec(drNew("ServiceAmt")) + CDec(drNew("ServiceTaxAmt"))
                Dim dblExpBilled As Decimal = CDec(drNew("ExpAmt")) + CDec(drNew("ExpTaxAmt"))

                Dim dblMainST, dblMainET As String
                ' Main tax is the rate percentage times amount plus tax. ServiceTaxAmt, ExpAmt and
                ' ExpTaxAmt are still 0 here, so for example 500 at 8 gives 40 service tax and 0
                ' expense tax.
                dblMainST = CDec((CDbl(drNew("MainServiceTax")) / 100) * dblSrvBilled)
                dblMainET = CDec((CDbl(drNew("MainExpenseTax")) / 100) * dblExpBilled)

                ' Tax results smaller than one cent either way are treated as zero.
                If Math.Abs(CDbl(dblMainST)) < 0.01 Then
                    dblMainST = "0"
                End If
                If Math.Abs(CDbl(dblMainET)) < 0.01 Then
                    dblMainET = "0"
                End If

                ' Continuing the example, 500 plus 40 gives 540, rounded to Session("No_Decimals")
                ' places.
                drNew("AmtNextDue") = CStr(CDec(drNew("AmtNextDue")) + CDec(dblMainST) + CDec(dblMainET))
                drNew("AmtNextDue") = Math.Round(CDbl(drNew("AmtNextDue")), Session("No_Decimals"))
                drNew("ExpAmt") = Math.Round(CDbl(drNew("ExpAmt")), Session("No_Decimals"))
                drNew("ServiceAmt") = Math.Round(CDbl(drNew("ServiceAmt")), Session("No_Decimals"))

                ' FormatCurrency rounds to Session("No_Decimals") places, and CDbl parses the text
                ' back under the current culture.
                drNew("MainServiceTaxAmt") = CDbl(FormatCurrency(dblMainST, Session("No_Decimals")))
                drNew("MainExpenseTaxAmt") = CDbl(FormatCurrency(dblMainET, Session("No_Decimals")))

                ' This runs after the amounts and taxes are set and before the ceilings are
                ' applied to them.
                fp_GetOtherValues(drNew, strProj)

                Dim dblMSTCeil, dblMETCeil As Double

                dblMSTCeil = 0 : dblMETCeil = 0

                ' Tax ceilings come from the page text boxes; a blank or zero ceiling applies no
                ' cap.
                If Me.txtMSTCeil.Text <> "" Then
                    dblMSTCeil = gf_ConvertUSNumToGlobalDecimal(Me.txtMSTCeil.Text)
                End If
                If Me.txtMETCeil.Text <> "" Then
                    dblMETCeil = gf_ConvertUSNumToGlobalDecimal(Me.txtMETCeil.Text)
                End If

                If CDec(dblMSTCeil) > 0 Then
                    If Convert.ToDecimal(drNew("MainServiceTaxAmt")) > CDec(dblMSTCeil) Then
                        ' The excess tax is removed from the amount due; for example, 540 due with
                        ' 40 tax and a 25 ceiling becomes 525, with tax 25.
                        drNew("AmtNextDue") = ((Convert.ToDecimal(drNew("AmtNextDue")) - Convert.ToDecimal(drNew("MainServiceTaxAmt"))) + CDec(dblMSTCeil)).ToString
                        drNew("MainServiceTaxAmt") = dblMSTCeil
                    End If
                End If

                If CDec(dblMETCeil) > 0 Then
                    If Convert.ToDecimal(drNew("MainExpenseTaxAmt")) > CDec(dblMETCeil) Then
                        drNew("AmtNextDue") = ((Convert.ToDecimal(drNew("AmtNextDue")) - Convert.ToDecimal(drNew("MainExpenseTaxAmt"))) + CDec(dblMETCeil)).ToString
                        drNew("MainExpenseTaxAmt") = dblMETCeil
                    End If
                End If

                ' Only rows that pass the duplicate check and SkipAddingProject reach this point
                ' and are added.
                _billReviewTable.Rows.Add(drNew)

nxt:            'same row already exists.
                'continue with old project if flag is on next if command is true.
                If intFlag = -1 And blnAdd = True Then
                    blnAdd = False
                    GoTo nextflag
                End If

            Next i
        Catch ex As Exception
            ' Rows added before an exception stay in _billReviewTable.
            fp_ExceptionHandler(ex)

        Finally
            If dreader IsNot Nothing AndAlso Not dreader.IsClosed Then dreader.Close()
            dstMy.Dispose()
            If adpMy IsNot Nothing Then adpMy.Dispose()
            ' Disposing the command does not close the shared session connection, which stays
            ' available to other page code.
            cnT2My.Dispose()

        End Try

    End Sub
#End Region

#End Region

End Class
