Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI.control

Partial Public Class BReview
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    'COMMENTS ON VARIABLES

    Private Sub fp_AddAlwaysBRProjects(strFilter As String)

        ' One command object on the session connection cnGlobal serves every per-project summary
        ' query, and its parameters are cleared before each reuse.
        Dim cmd As New OleDbCommand 'Project table
        Dim tcmd As OleDbDataAdapter

        ' Holds the "Temp" table of candidate projects that the adapter fills.
        Dim ds As New DataSet


        Dim lbStillLooking As Boolean = False
        ' Declared outside the Try so the Finally block can close a reader left open when an
        ' exception interrupts the loop.
        Dim dr_Proj2 As OleDbDataReader = Nothing
        Try

            Dim strProjectID As String = String.Empty
            Dim liSelectionFlag As New Integer
            Dim strCmd As String = ""

            With cmd

                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                .CommandTimeout = 90

            End With

            strCmd = "SELECT Project.* FROM Project "

            ' When the session flag is False, the inner join keeps only projects listed for the
            ' current user in EmployeeControl with ControlType 1. Otherwise every matching project
            ' qualifies.
            If Me.Session("giBR_SkipEmployeeControl") = False Then
                strCmd += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = ?) EC "

                strCmd += "ON Project.ProjectID = EC.ControlID "


            End If

            ' Only active projects marked AlwaysInBR = -1 are read. strFilter is appended as raw
            ' SQL after AND, so it must be a complete condition.
            strCmd += " WHERE (AlwaysInBR =-1) AND (ProjectStatus = 'Active') AND "
            strCmd += strFilter

            ' The join holds the query's only ? placeholder, so the user ID is bound under the
            ' same condition that added the join. The & "" turns a missing session value into an
            ' empty string.
            tcmd = New OleDbDataAdapter(strCmd, CType(Session("cnGlobal"), OleDbConnection))
            If Me.Session("giBR_SkipEmployeeControl") = False Then
                tcmd.SelectCommand.Parameters.AddWithValue("@EmployeeID", Me.Session("gs_UserID") & "")
            End If
            tcmd.Fill(ds, "Temp")
            ' New rows are numbered after the rows already in the table. For example, with 3 rows
            ' present the first added project gets Row 4 and the next gets Row 5.
            Dim liRow As Short = _billReviewTable.Rows.Count

            For liInc As Integer = 0 To ds.Tables("Temp").Rows.Count - 1

                'new row
                Dim dr As DataRow = _billReviewTable.NewRow

                Dim dr2 As DataRow = ds.Tables("Temp").Rows(liInc)
                strProjectID = dr2.Item("ProjectID") & ""

                'skip projects already in the grid
                For liRow1 As Integer = 0 To fiGridRowCount - 1

                    ' IDs are compared trimmed and upper-cased against the first fiGridRowCount
                    ' rows. A match jumps to SKIP_DETAIL, so the new DataRow is never added and
                    ' the project is skipped.
                    If UCase(Trim(strProjectID)) = UCase(Trim(_billReviewTable.Rows(liRow1)("ProjectID"))) Then
                        GoTo SKIP_DETAIL
                    End If

                Next liRow1

                ' The amounts start at 0 so the later CDec and CDbl steps on these columns do not
                ' meet DBNull.
                dr("AmtBilled") = 0
                dr("AmtPaid") = 0
                dr("AmtOwed") = 0
                dr("Discount") = 0
                dr("Retainer") = 0
                dr("BillSched") = 0
                dr("RetPaid") = 0
                dr("RetApply") = 0
                dr("RetAvail") = 0
                dr("ServiceAmt") = 0
                dr("ExpAmt") = 0
                dr("ServiceTaxAmt") = 0
                dr("ExpTaxAmt") = 0
                dr("ProjJointFlag") = False
                dr("ServiceAmtBilledtoDate") = 0
                dr("Bill") = 0
                dr("BillSched") = False
                dr("VenServiceAmt") = 0
                dr("VenServiceTaxAmt") = 0
                dr("VenExpAmt") = 0
                dr("VenExpTaxAmt") = 0



                ' A null due date leaves DueDate unset on the new row.
                If Not IsDBNull(dr2.Item("DueDate")) Then
                    dr("DueDate") = Format(dr2.Item("DueDate"), "Short Date")
                End If

                ' The invoice date defaults to today's date as short-date text.
                dr("InvDate") = FormatDateTime(Now, DateFormat.ShortDate)


                ' A null selection flag counts as 0.
                If Not IsDBNull(dr2.Item("SelectionFlag")) Then
                    liSelectionFlag = dr2.Item("SelectionFlag")
                Else
                    liSelectionFlag = 0

                End If


                dr("ProjectID") = strProjectID
                dr("ProjJointFlag") = dr2.Item("Joint_Invoice")
                dr("Description") = dr2.Item("ProjectName") & ""

                dr("ContractType") = dr2.Item("ProjectConType") & ""
                dr("PO#") = dr2.Item("ProjectPONum") & ""

                If Not IsDBNull(dr2.Item("TermID")) Then
                    dr("TermID") = dr2.Item("TermID").ToString()
                End If
                If Not IsDBNull(dr2.Item("CurrencyID")) Then
                    dr("CurrencyID") = dr2.Item("CurrencyID").ToString()
                End If
                ' The & "" turns DBNull into an empty string, which the next check replaces with
                ' 0.
                dr("PercentComplete") = dr2.Item("PercentComplete") & ""

                If dr("PercentComplete") = "" Then
                    dr("PercentComplete") = 0
                End If

                If Not IsDBNull(dr2.Item("ProjectConAmt")) Then
                    ' The contract amount goes through CDbl, so text that is not numeric raises an
                    ' error that the Catch below handles.
                    dr("ContractAmount") = CStr(CDbl(dr2.Item("ProjectConAmt") & ""))
                End If

                ' The tax rate falls back to 0 when the column is DBNull, because DBNull joined
                ' with "" gives an empty string.
                If dr2.Item("MainServiceTax") & "".Trim() <> "" Then
                    dr("MainServiceTax") = dr2.Item("MainServiceTax")
                Else
                    dr("MainServiceTax") = 0
                End If
                If dr2.Item("MainExpenseTax") & "".Trim() <> "" Then
                    dr("MainExpenseTax") = dr2.Item("MainExpenseTax")
                Else
                    dr("MainExpenseTax") = 0
                End If
                dr("AmtBillable") = 0
                dr("Hrs") = 0
                dr("Exp") = 0
                dr("ClientID") = dr2.Item("ClientID") & ""
                dr("CliConID") = dr2.Item("CliConID") & ""
                dr("ProjMgr") = dr2.Item("EmployeeID") & ""
                dr("Row") = liRow + 1  'This is the ID (Identity) field.  Same as the # column in the grid
                liRow = liRow + 1


                'get total invoiced against project
                strCmd = "SELECT TransactionTable.ProjectID, Sum(TransactionTable.TransactionInvBillAmt)"
                ' Sums the invoiced transactions, meaning those whose TransactionInvNum is not
                ' '0'. Grouping by project plus the HAVING on this project's ID yields at most one
                ' row.
                strCmd = strCmd & " AS SumOfTransactionInvBillAmt, Sum("
                strCmd = strCmd & "TransactionPayAmtApplied) AS AmtPaid,SUM(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate,SUM(TransactionTable.ExpAmt) AS ExpAmtBilledtoDate,"
                strCmd = strCmd & " SUM(TransactionTable.ServiceTaxAmt) AS ServiceTaxAmtBilledtoDate, "
                strCmd = strCmd & " SUM(TransactionTable.MainServiceTaxAmt) AS MSTBilledToDate, "
                strCmd = strCmd & " SUM(TransactionTable.MainExpenseTaxAmt) AS METBilledToDate, "
                strCmd = strCmd & " SUM(TransactionTable.ExpTaxAmt) AS ExpTaxAmtBilledToDate, "
                strCmd = strCmd & " Sum(TransactionTable.InvRetainerAmtApplied) AS SumOfInvRetainerAmtApplied"
                strCmd = strCmd & " From TransactionTable "
                strCmd = strCmd & " WHERE TransactionTable.TransactionInvNum <> '0' GROUP BY TransactionTable.ProjectID"
                strCmd = strCmd & " HAVING (((TransactionTable.ProjectID)= ?));"
                cmd.CommandText = strCmd
                ' Clearing first drops the parameter bound for the previous project, so the single
                ' ? is bound only to this one.
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@ProjectID", strProjectID)
                dr_Proj2 = cmd.ExecuteReader

                ' These start at 0 so a project with no invoiced transactions, where the reader
                ' returns no row, keeps zero totals.
                dr("AmtBilled") = 0
                dr("AmtPaid") = 0
                dr("ServiceAmtBilledtoDate") = 0
                dr("ExpAmtBilledtoDate") = 0

                While dr_Proj2.Read() 'Row by Project
                    If Not IsDBNull(dr_Proj2.Item("sumoftransactionInvBillAmt")) Then
                        dr("AmtBilled") = CStr(dr_Proj2.Item("sumoftransactionInvBillAmt")) & ""

                    End If
                    If Not IsDBNull(dr_Proj2.Item("AmtPaid")) Then
                        dr("AmtPaid") = dr_Proj2.Item("AmtPaid") & ""
                    End If
                    If Not IsDBNull(dr_Proj2.Item("ServiceAmtBilledtoDate")) Then
                        dr("ServiceAmtBilledtoDate") = CDec(dr_Proj2.Item("ServiceAmtBilledtoDate")) & ""
                    End If
                    If Not IsDBNull(dr_Proj2.Item("ExpAmtBilledtoDate")) Then
                        dr("ExpAmtBilledtoDate") = CDec(dr_Proj2.Item("ExpAmtBilledtoDate")) & ""
                    End If

                    dr("ServiceTaxAmtBilledtoDate") = 0
                    dr("ExpTaxAmtBilledToDate") = 0
                    dr("MSTBilledToDate") = 0
                    dr("METBilledToDate") = 0
                    If Not IsDBNull(dr_Proj2.Item("ServiceTaxAmtBilledtoDate")) Then
                        dr("ServiceTaxAmtBilledtoDate") = CDec(dr_Proj2.Item("ServiceTaxAmtBilledtoDate")) & ""
                    End If
                    If Not IsDBNull(dr_Proj2.Item("ExpTaxAmtBilledToDate")) Then
                        dr("ExpTaxAmtBilledToDate") = CDec(dr_Proj2.Item("ExpTaxAmtBilledToDate")) & ""
                    End If
                    If Not IsDBNull(dr_Proj2.Item("MSTBilledToDate")) Then
                        dr("MSTBilledToDate") = CDec(dr_Proj2.Item("MSTBilledToDate")) & ""
                    End If
                    If Not IsDBNull(dr_Proj2.Item("METBilledToDate")) Then
                        dr("METBilledToDate") = CDec(dr_Proj2.Item("METBilledToDate")) & ""
                    End If
                    If Not IsDBNull(dr_Proj2.Item("sumofInvRetainerAmtApplied")) Then
                        dr("RetApply") = dr_Proj2.Item("sumofInvRetainerAmtApplied") & ""
                    End If
                    ' Owed is billed minus paid. For example, 1000 billed and 600 paid give 400.
                    dr("AmtOwed") = CStr(CDec(dr("AmtBilled")) - CDec(dr("AmtPaid")))
                End While
                ' The reader must be closed before the same command and connection run the next
                ' query.
                dr_Proj2.Close()

                ' Sums the payments recorded with TransactionInvNum '0' into RetPaid. A project
                ' with none keeps 0.
                strCmd = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
                strCmd = strCmd & " From TransactionTable "
                strCmd = strCmd & " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
                strCmd = strCmd & " HAVING (((TransactionTable.ProjectID)= ?));"
                cmd.CommandText = strCmd
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@ProjectID", strProjectID)

                dr_Proj2 = cmd.ExecuteReader()
                dr("RetPaid") = 0
                If dr_Proj2.Read() Then

                    dr("RetPaid") = dr_Proj2.Item("RetPaid") & ""

                End If
                dr_Proj2.Close()

                ' Available is RetPaid minus RetApply. For example, 500 paid and 200 applied give
                ' 300. RetApply keeps its default of 0 when the first query found no invoices.
                dr("RetAvail") = CStr(CDec(dr("RetPaid")) - CDec(dr("RetApply")))

                'get date of last invoice
                strCmd = "SELECT Max(TransactionTable.InvoiceDate) AS TDate, TransactionTable.ProjectID"
                strCmd = strCmd & " From TransactionTable Where (((TransactionTable.TransactionInvBillAmt) > 0))"
                strCmd = strCmd & " GROUP BY TransactionTable.ProjectID HAVING (((TransactionTable.ProjectID)='" & strProjectID & "'));"

' Target of the GoTo after SKIP_DETAIL. It resets lbStillLooking before the amounts are computed.
SKIP_INSERT:
                lbStillLooking = False

                'calculate the taxes
                'Second modification Since the service amount is rounded in the invoice itself
                'the sst is calculated from the rounded amount getting into calculation variance
                'of maximum 1 cents. so in BR also the amount need to be rounded at source
                'and then taxes need to be calculated so that BR Amt matches with the invoice amt
                'to satisfy the open invoice + BR amt = contract amt criteria

                dr("ServiceAmt") = dr("AmtNextDue") 'service amount
                ' Each main tax is a percentage of its amount plus that amount's own tax. For
                ' example, service 1000 with 50 service tax and a MainServiceTax rate of 10 gives
                ' an MST of 105.
                Dim siTotalService As Decimal = CDec(dr("ServiceAmt")) + CDec(dr("ServiceTaxAmt")) 'Service taxes
                Dim siTotalExp As Decimal = CDec(dr("ExpAmt")) + CDec(dr("ExpTaxAmt"))
                Dim fsMSTTax As String = CDec(CDbl(dr("MainServiceTax")) / 100 * siTotalService)
                Dim fsMETTax As String = CDec(CDbl(dr("MainExpenseTax")) / 100 * siTotalExp)

                ' Any result smaller than one cent is set to "0" before it is added.
                If Math.Abs(CDbl(fsMSTTax)) < 0.01 Then fsMSTTax = "0"
                If Math.Abs(CDbl(fsMETTax)) < 0.01 Then fsMETTax = "0"

                ' Both main taxes are added to the amount due. For example, 1000 + 105 + 0 gives
                ' 1105 before rounding.
                dr("AmtNextDue") = CStr(CDec(dr("AmtNextDue")) + CDec(fsMSTTax) + CDec(fsMETTax))

                ' Amounts are rounded to the session's No_Decimals. Math.Round on a Double sends a
                ' midpoint to the even digit, so 2.125 at 2 decimals gives 2.12.
                dr("AmtNextDue") = Math.Round(CDbl(dr("AmtNextDue")), Session("No_Decimals"))
                dr("ExpAmt") = Math.Round(CDbl(dr("ExpAmt")), Session("No_Decimals"))
                dr("ServiceAmt") = Math.Round(CDbl(dr("ServiceAmt")), Session("No_Decimals"))
                ' FormatCurrency rounds the tax to No_Decimals as currency text, and CDbl turns
                ' that text back into a number under the current culture.
                dr("MainServiceTaxAmt") = CDbl(FormatCurrency(fsMSTTax, Session("No_Decimals")))
                dr("MainExpenseTaxAmt") = CDbl(FormatCurrency(fsMETTax, Session("No_Decimals")))
                ' fp_GetOtherValues receives the row after its amounts and taxes are set and
                ' before the ceiling checks below.
                fp_GetOtherValues(dr, strProjectID)

                ' If the tax values are > Maxum allowed value change the calculated value to Max.
                If txtMSTCeil.Text <> "" AndAlso CDec(txtMSTCeil.Text) > 0 Then
                    ' A tax above a positive ceiling is replaced by the ceiling, and the amount
                    ' due drops by the difference. For example, a due amount of 1105 with an MST
                    ' of 105 and a ceiling of 80 becomes 1080.
                    If Convert.ToDecimal(dr("MainServiceTaxAmt")) > CDec(txtMSTCeil.Text) Then
                        dr("AmtNextDue") = ((Convert.ToDecimal(dr("AmtNextDue")) - Convert.ToDecimal(dr("MainServiceTaxAmt"))) + CDec(txtMSTCeil.Text)).ToString()
                        dr("MainServiceTaxAmt") = txtMSTCeil.Text
                    End If
                End If

                If txtMETCeil.Text <> "" AndAlso CDec(txtMETCeil.Text) > 0 Then
                    ' The expense tax ceiling works the same way. It applies after the service tax
                    ' ceiling, on the amount due that step may already have lowered.
                    If Convert.ToDecimal(dr("MainExpenseTaxAmt")) > CDec(txtMETCeil.Text) Then
                        dr("AmtNextDue") = ((Convert.ToDecimal(dr("AmtNextDue")) - Convert.ToDecimal(dr("MainExpenseTaxAmt"))) + CDec(txtMETCeil.Text)).ToString()
                        dr("MainExpenseTaxAmt") = txtMETCeil.Text

                    End If

                End If


                ' Only projects that passed the duplicate check reach this add.
                _billReviewTable.Rows.Add(dr)

SKIP_DETAIL:
                ' Both skipped and added projects pass through here. The jump back to SKIP_INSERT
                ' needs a selection flag of -1 and lbStillLooking set to True.
                If (liSelectionFlag = -1 And lbStillLooking = True) Then
                    lbStillLooking = False
                    GoTo SKIP_INSERT
                End If


            Next liInc

        Catch ex As Exception
            ' The error message and stack trace are shown in txtMsg, and rows added before the
            ' failure stay in _billReviewTable.
            fp_ExceptionHandler(ex)
        Finally
            ds.Dispose()
            ' A reader is still open here only when an exception struck between ExecuteReader and
            ' Close.
            If dr_Proj2 IsNot Nothing AndAlso Not dr_Proj2.IsClosed Then dr_Proj2.Close()
            If tcmd IsNot Nothing Then tcmd.Dispose()
            cmd.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' Returns the project's memo only when its UseProjectMemoOnInv is -1. It returns an empty
    ''' string when no row matches or the memo is null.
    ''' </summary>
    Private Function GetProjectMemo(pProjectID As String) As String

        Dim dbCnLocal As New OleDbConnection 'Holds connection to db
        'Connect to the database (local)
        dbCnLocal = Session("cnGlobal")
        Dim strSQL As String
        ' Single quotes in the ID are doubled so the ID stays inside the SQL string literal.
        strSQL = "SELECT ProjectMemo FROM Project WHERE Project.ProjectID='" & Replace(pProjectID, "'", "''") & "' AND Project.UseProjectMemoOnInv=-1"
        Dim dtExcept As DataTable = gf_GetDataTable(dbCnLocal, strSQL, 0, 10, 5000, False)

        Return If(dtExcept Is Nothing OrElse dtExcept.Rows.Count = 0 OrElse IsDBNull(dtExcept.Rows(0)(0)), "", CStr(dtExcept.Rows(0)(0)))

    End Function


End Class
