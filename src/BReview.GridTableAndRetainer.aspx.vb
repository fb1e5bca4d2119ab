' Defines the billing review grid's column layout, moves available retainer into each grid row's
' next bill, and loads billing schedule details for the chosen range while marking unbilled time
' and expense entries as 'L'. fp_GetProjSettings reads the From/To IDs from session and the dates
' from the dropdowns, queries the open schedule lines, and stores parallel arrays under BR_
' session keys. It also runs updates on the session's shared "cnGlobal" connection.
' fp_AutoApplyRetainer walks _billReviewTable top to bottom and carries each client's remaining
' client retainer forward to that client's later rows, so row order decides which rows use it
' first.
#Region "  Imports  "

Option Explicit On

Imports System
Imports System.Globalization
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportAppServer.CommonObjectModel
Imports CrystalDecisions.ReportAppServer.Controllers
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Imports CrystalDecisions.Web
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO

#End Region

Partial Public Class BReview
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "File Specific Functions "

#Region "Billling Review"

    ''' <summary>
    ''' Builds an empty table whose columns match the billing review grid. Money amounts are Double,
    ''' Hrs and Bill are Single, and BillSched and ProjJointFlag are Boolean. Rows added later get
    ''' the defaults set below, and columns with no default start as DBNull. fp_AutoApplyRetainer
    ''' depends on AmtNextDue, Retainer, RetAvail and ClientRetAvail being 0 rather than DBNull for
    ''' new rows.
    ''' </summary>
    Private Function ff_GetBillRevGridTable() As DataTable
        Dim ltbl_Temp As New DataTable
        Try
            'Returns a table with default report items.
            With ltbl_Temp
                .Columns.Add("Inv", Type.GetType("System.String"))
                .Columns.Add("ProjectID", Type.GetType("System.String"))
                .Columns.Add("Description", Type.GetType("System.String"))
                .Columns.Add("ContractType", Type.GetType("System.String"))
                .Columns.Add("ContractAmount", Type.GetType("System.Double"))
                .Columns.Add("DueDate", Type.GetType("System.String"))
                .Columns.Add("AmtBilled", Type.GetType("System.Double"))
                .Columns.Add("AmtPaid", Type.GetType("System.Double"))
                .Columns.Add("AmtOwed", Type.GetType("System.Double"))
                .Columns.Add("Hrs", Type.GetType("System.Single"))
                .Columns.Add("AmtBillable", Type.GetType("System.Double"))
                .Columns.Add("Exp", Type.GetType("System.Double"))
                .Columns.Add("RetPaid", Type.GetType("System.Double"))
                .Columns.Add("RetApply", Type.GetType("System.Double"))
                .Columns.Add("RetAvail", Type.GetType("System.Double"))
                .Columns.Add("ClientRetAvail", Type.GetType("System.Double"))
                .Columns.Add("Discount", Type.GetType("System.Double"))
                .Columns.Add("Retainer", Type.GetType("System.Double"))
                .Columns.Add("AmtNextDue", Type.GetType("System.Double"))
                .Columns.Add("Bill", Type.GetType("System.Single"))
                .Columns.Add("ClientID", Type.GetType("System.String"))
                .Columns.Add("ProjMgr", Type.GetType("System.String"))
                .Columns.Add("Row", Type.GetType("System.String"))
                .Columns.Add("BillSched", Type.GetType("System.Boolean"))
                .Columns.Add("BSDCounter", Type.GetType("System.String"))
                .Columns.Add("Memo", Type.GetType("System.String"))
                .Columns.Add("ServiceAmt", Type.GetType("System.Double"))
                .Columns.Add("ExpAmt", Type.GetType("System.Double"))
                .Columns.Add("ServiceTaxAmt", Type.GetType("System.Double"))
                .Columns.Add("ExpTaxAmt", Type.GetType("System.Double"))
                .Columns.Add("ProjJointFlag", Type.GetType("System.Boolean"))
                .Columns.Add("InvDate", Type.GetType("System.String"))
                .Columns.Add("CliConID", Type.GetType("System.String"))
                .Columns.Add("MainServiceTaxAmt", Type.GetType("System.Double"))
                .Columns.Add("MainExpenseTaxAmt", Type.GetType("System.Double"))
                .Columns.Add("TaxAmt", Type.GetType("System.Double"))
                .Columns.Add("PercentComplete", Type.GetType("System.String"))
                .Columns.Add("TotalLabour", Type.GetType("System.Double"))
                .Columns.Add("TotalExpense", Type.GetType("System.Double"))
                .Columns.Add("ServiceAmtBilledtoDate", Type.GetType("System.Double"))
                .Columns.Add("ExpAmtBilledtoDate", Type.GetType("System.Double"))
                .Columns.Add("ServiceTaxAmtBilledtoDate", Type.GetType("System.Double"))
                .Columns.Add("MSTBilledToDate", Type.GetType("System.Double"))
                .Columns.Add("METBilledToDate", Type.GetType("System.Double"))
                .Columns.Add("ExpTaxAmtBilledToDate", Type.GetType("System.Double"))
                .Columns.Add("AvgofWUD", Type.GetType("System.String"))
                .Columns.Add("MainExpenseTax", Type.GetType("System.Double"))
                .Columns.Add("MainServiceTax", Type.GetType("System.Double"))
                .Columns.Add("ClientRetApplied", Type.GetType("System.Double"))
                .Columns.Add("ActualServiceAmt", Type.GetType("System.Double"))
                .Columns.Add("VenServiceAmt", Type.GetType("System.Double"))
                .Columns.Add("VenServiceTaxAmt", Type.GetType("System.Double"))
                .Columns.Add("VenExpAmt", Type.GetType("System.Double"))
                .Columns.Add("VenExpTaxAmt", Type.GetType("System.Double"))
                .Columns.Add("HasRules", Type.GetType("System.String"))
                .Columns.Add("WUD", Type.GetType("System.String"))
                ' The '#' is part of the column name, so code must use the exact string "PO#" to
                ' read this column.
                .Columns.Add("PO#", Type.GetType("System.String"))
                .Columns.Add("TermID", Type.GetType("System.String"))
                .Columns.Add("CurrencyID", Type.GetType("System.String"))

                .Columns.Add("ExtraAmount", Type.GetType("System.Double"))
                .Columns.Add("ExtraAmountBilledToDate", Type.GetType("System.Double"))

                ' Each column from here on is added and given its default right away; earlier
                ' columns get their defaults in the block further down.
                .Columns.Add("FixedFee", Type.GetType("System.Double"))
                .Columns("FixedFee").DefaultValue = 0
                .Columns.Add("RetainageAmount", Type.GetType("System.Double"))
                .Columns("RetainageAmount").DefaultValue = 0
                .Columns.Add("Retainage", Type.GetType("System.Double"))
                .Columns("Retainage").DefaultValue = 0
                .Columns.Add("ExpensePartOfContract", Type.GetType("System.String"))
                .Columns("ExpensePartOfContract").DefaultValue = "0"
                .Columns.Add("ProjectFixedFee", Type.GetType("System.Double"))
                .Columns("ProjectFixedFee").DefaultValue = 0
                .Columns.Add("ExtraTaxAmount", Type.GetType("System.Double"))
                .Columns("ExtraTaxAmount").DefaultValue = 0
                .Columns.Add("calcExtraTaxAmtBilledToDate", Type.GetType("System.Double"))
                .Columns("calcExtraTaxAmtBilledToDate").DefaultValue = 0
                .Columns.Add("ExtraExpAmount", Type.GetType("System.Double"))
                .Columns("ExtraExpAmount").DefaultValue = 0
                .Columns.Add("calcExtraExpAmountBilledToDate", Type.GetType("System.Double"))
                .Columns("calcExtraExpAmountBilledToDate").DefaultValue = 0
                .Columns.Add("ExtraExpTaxAmount", Type.GetType("System.Double"))
                .Columns("ExtraExpTaxAmount").DefaultValue = 0
                .Columns.Add("calcExtraExpTaxAmtBilledToDate", Type.GetType("System.Double"))
                .Columns("calcExtraExpTaxAmtBilledToDate").DefaultValue = 0
                .Columns.Add("METExcludeItemTax", Type.GetType("System.Double"))
                .Columns("METExcludeItemTax").DefaultValue = 0
                .Columns.Add("MSTExcludeItemTax", Type.GetType("System.Double"))
                .Columns("MSTExcludeItemTax").DefaultValue = 0

                ' A default set after a column is created still applies to every row added
                ' afterwards. The integer 0 given to string columns such as PercentComplete is
                ' converted to the column's type.
                .Columns("ExpAmtBilledtoDate").DefaultValue = 0
                .Columns("Discount").DefaultValue = 0
                .Columns("Retainer").DefaultValue = 0
                .Columns("MainServiceTaxAmt").DefaultValue = 0
                .Columns("MainExpenseTaxAmt").DefaultValue = 0
                .Columns("TaxAmt").DefaultValue = 0
                .Columns("AmtNextDue").DefaultValue = 0
                .Columns("PercentComplete").DefaultValue = 0
                .Columns("ExpAmt").DefaultValue = 0
                .Columns("ExpTaxAmt").DefaultValue = 0
                .Columns("ServiceAmt").DefaultValue = 0
                .Columns("ServiceTaxAmt").DefaultValue = 0
                .Columns("ContractAmount").DefaultValue = 0
                .Columns("ServiceAmtBilledtoDate").DefaultValue = 0
                .Columns("RetAvail").DefaultValue = 0
                .Columns("ClientRetAvail").DefaultValue = 0
                .Columns("ClientRetApplied").DefaultValue = 0

                .Columns("MainExpenseTax").DefaultValue = 0
                .Columns("MainServiceTax").DefaultValue = 0
                .Columns("ActualServiceAmt").DefaultValue = 0
                ' WUD and AvgofWUD are string columns, so their defaults are the text "0".
                .Columns("WUD").DefaultValue = "0"
                .Columns("TermID").DefaultValue = ""
                .Columns("CurrencyID").DefaultValue = ""

                .Columns("ServiceTaxAmtBilledtoDate").DefaultValue = 0
                .Columns("MSTBilledToDate").DefaultValue = 0
                .Columns("METBilledToDate").DefaultValue = 0
                .Columns("ExpTaxAmtBilledToDate").DefaultValue = 0
                .Columns("AvgofWUD").DefaultValue = "0"

                .Columns("ExtraAmount").DefaultValue = 0
                .Columns("ExtraAmountBilledToDate").DefaultValue = 0

            End With

            Return ltbl_Temp
        Catch lex_Exp As Exception
            ' Any failure is passed to fp_ExceptionHandler and the function returns Nothing, so
            ' callers must check for Nothing before using the table.
            fp_ExceptionHandler(lex_Exp)
            ltbl_Temp.Dispose()
            ff_GetBillRevGridTable = Nothing
        Finally
            ltbl_Temp.Dispose()
        End Try
    End Function

#End Region

#End Region
#Region "File Specific Procecures "

#Region "Billing Review"

    ''' <summary>
    ''' For every row with project retainer (RetAvail) or client retainer (ClientRetAvail)
    ''' available, moves as much as the bill needs into Retainer and takes it off AmtNextDue.
    ''' Project retainer is used before client retainer. Example: AmtNextDue 500, Retainer 0,
    ''' RetAvail 200, ClientRetAvail 400 gives Retainer 500, AmtNextDue 0, RetAvail 0,
    ''' ClientRetApplied 300 and ClientRetAvail 100. Later rows for the same client then see 100.
    ''' </summary>
    Private Sub fp_AutoApplyRetainer()
        Try
            Dim lr_Row As DataRow = Nothing
            Dim li_Index As Integer = (_billReviewTable.Rows.Count - 1)
            Dim ld_BillAmt As Double
            Dim ld_RetAvail As Double
            Dim ld_ClientRetAvail As Double
            Dim ld_TotRetAvail As Double

            ' The checkbox is ticked so the page shows that retainer was applied automatically.
            chkAutoApplyRetainer.Checked = True

            For li_ctr As Integer = 0 To li_Index
                lr_Row = _billReviewTable.Rows(li_ctr)

                ' Values are parsed with NumberStyles.Currency, so formatted text such as a
                ' currency symbol or thousands separators is accepted for the current culture.
                ' DBNull counts as 0.
                If Not IsDBNull(lr_Row("AmtNextDue")) Then
                    ld_BillAmt = Double.Parse(CType(lr_Row("AmtNextDue"), String), NumberStyles.Currency)
                Else
                    ld_BillAmt = 0
                End If
                If Not IsDBNull(lr_Row("RetAvail")) Then
                    ld_RetAvail = Double.Parse(CType(lr_Row("RetAvail"), String), NumberStyles.Currency)
                Else
                    ld_RetAvail = 0
                End If
                If Not IsDBNull(lr_Row("ClientRetAvail")) Then
                    ld_ClientRetAvail = Double.Parse(CType(lr_Row("ClientRetAvail"), String), NumberStyles.Currency)
                Else
                    ld_ClientRetAvail = 0
                End If

                ld_TotRetAvail = ld_RetAvail + ld_ClientRetAvail

                ' Rows with no retainer available are left as they are, but the loop further down
                ' still passes their ClientRetAvail on to later rows of the same client.
                If ld_TotRetAvail > 0 Then
                    ' Any retainer already in Retainer is added back first, so the new amount
                    ' replaces the old one instead of being taken off a second time. ld_BillAmt
                    ' is read again after this add-back.
                    lr_Row("AmtNextDue") = Convert.ToString(CDbl(lr_Row("AmtNextDue")) + CDbl(lr_Row("Retainer")))
                    ld_BillAmt = CDbl(lr_Row("AmtNextDue"))
                    ' The test is strictly greater. When the bill equals the available total, the
                    ' else branch applies the full bill, which is the same amount.
                    If ld_BillAmt > ld_TotRetAvail Then
                        'fully applied  from Retainer Available
                        lr_Row("Retainer") = ld_TotRetAvail
                    Else
                        'apply only amount needed.
                        lr_Row("Retainer") = ld_BillAmt
                    End If

                    ' The columns are Object values, so this subtraction and the comparisons below
                    ' rely on late binding converting them to numbers.
                    lr_Row("AmtNextDue") = lr_Row("AmtNextDue") - lr_Row("Retainer")

                    ' If the project retainer alone covers the applied amount, only RetAvail is
                    ' reduced. Otherwise RetAvail is used up and the rest comes out of the client
                    ' retainer. Example: Retainer 500 with RetAvail 200 takes 300 from
                    ' ClientRetAvail and records 300 in ClientRetApplied.
                    If lr_Row("Retainer") <= lr_Row("RetAvail") Then
                        lr_Row("RetAvail") = lr_Row("RetAvail") - lr_Row("Retainer")
                        lr_Row("ClientRetApplied") = 0
                    Else
                        lr_Row("ClientRetAvail") = lr_Row("ClientRetAvail") - (lr_Row("Retainer") - lr_Row("RetAvail"))
                        lr_Row("ClientRetApplied") = lr_Row("Retainer") - lr_Row("RetAvail")
                        lr_Row("RetAvail") = 0
                    End If
                End If

                ' Client retainer is shared by every project of a client, so the remaining balance
                ' is copied to all later rows with the same ClientID. Earlier rows keep the value
                ' they had, and each later row then draws from the reduced balance.
                For li_Ctr_1 As Integer = li_ctr + 1 To li_Index
                    If lr_Row("ClientID") = _billReviewTable.Rows(li_Ctr_1).Item("ClientID") Then
                        _billReviewTable.Rows(li_Ctr_1).Item("ClientRetAvail") = lr_Row("ClientRetAvail")
                    End If
                Next
            Next
        Catch lex_Exp As Exception
            fp_ExceptionHandler(lex_Exp)
        End Try
    End Sub

    ''' <summary>
    ''' Loads open billing schedule lines for the projects picked by cmbViewBy and the session
    ''' From/To IDs, and saves them as index-aligned arrays in session. Unless entries were already
    ''' marked for this review, it marks unbilled expense and posted time entries in the date range
    ''' as 'L'. It then gives every 'L' time entry without a WUD a WUD of 100. The selection filter
    ''' is also kept in fs_OtherFilter.
    ''' </summary>
    Private Sub fp_GetProjSettings()
        Dim lsql_Command As New OleDbCommand
        Dim ldt_BillSched As New DataTable
        Dim ls_Sql, ls_Amount As String
        Dim ls_Retainer As String
        Dim ls_OtherFilter As String
        Dim ldt_StartDate As String
        Dim ldt_EndDate As String
        Dim lda_Adapter As OleDbDataAdapter
        Dim li_ctr As Int16
        Dim li_Count As Int16
        Try
            'TD0204 - Get all project settings pertinent to the client!
            ls_Sql = String.Empty
            ls_Amount = String.Empty
            ls_Retainer = String.Empty
            ls_OtherFilter = String.Empty
            ldt_StartDate = String.Empty
            ldt_EndDate = String.Empty

            'TD0815
            With lsql_Command
                .CommandType = CommandType.Text
                ' The command shares the connection held in session. ExecuteNonQuery below needs
                ' that connection to be open already.
                .Connection = CType(Session.Item("cnGlobal"), OleDbConnection)
                .CommandTimeout = 90
            End With

            Dim ls_Date As String = String.Empty

            ' Day, month and year dropdowns are joined into a date string and then formatted by
            ' MakeUSDATE. The results are placed straight into the date range of the UPDATE
            ' statements.
            ls_Date = GeneralProcedures.gf_ConvertDateToString(ddFromDay.SelectedValue, ddFromMonth.SelectedValue, ddFromYear.SelectedValue)
            ldt_StartDate = GeneralProcedures.MakeUSDATE(CType(ls_Date, Date), False)
            ls_Date = GeneralProcedures.gf_ConvertDateToString(ddToDay.SelectedValue, ddToMonth.SelectedValue, ddToYear.SelectedValue)
            ldt_EndDate = GeneralProcedures.MakeUSDATE(CType(ls_Date, Date), False)

            ' The selected index picks which Project column, or which group or client lookup, the
            ' From/To range applies to. Both ends come from session, are trimmed, and have single
            ' quotes doubled so they stay inside the SQL string literals.
            Select Case cmbViewBy.SelectedIndex
                Case 0  'ClientID 
                    ls_OtherFilter = " (Project.ClientID BETWEEN '" & Trim(Session.Item("FromID").ToString).Replace("'", "''") & "' AND '" & Trim(Session.Item("ToID").ToString).Replace("'", "''") & "') "
                Case 1  'ProjectID 
                    ls_OtherFilter = " (Project.ProjectID BETWEEN '" & Trim(Session.Item("FromID").ToString).Replace("'", "''") & "' AND '" & Trim(Session.Item("ToID").ToString).Replace("'", "''") & "') "
                Case 2  'EmployeeID 
                    ls_OtherFilter = " (Project.EmployeeID BETWEEN '" & Trim(Session.Item("FromID").ToString).Replace("'", "''") & "' AND '" & Trim(Session.Item("ToID").ToString).Replace("'", "''") & "') "
                Case 3  'ClientGroupID 
                    ls_OtherFilter = " (Project.ClientID IN ( SELECT ClientID FROM ClientGroupDetail WHERE CGID BETWEEN '" & Session.Item("FromID").ToString.Trim.Replace("'", "''") & "' AND '" & Session.Item("ToID").ToString.Trim.Replace("'", "''") & "')) "
                Case 4  'ProjectGroupID 
                    ls_OtherFilter = " (Project.ProjectID IN ( SELECT ProjectID FROM ProjectGroupDetail WHERE PGID BETWEEN '" & Session.Item("FromID").ToString.Trim.Replace("'", "''") & "' AND '" & Session.Item("ToID").ToString.Trim.Replace("'", "''") & "')) "
                Case 5  'EmpGroupID 
                    ls_OtherFilter = " (Project.EmployeeID IN ( SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID BETWEEN '" & Session.Item("FromID").ToString.Trim.Replace("'", "''") & "' AND '" & Session.Item("ToID").ToString.Trim.Replace("'", "''") & "')) "
                ' This case matches on the EmployeeID stored on the Client table, not on Project.
                Case 6  'ProjectMgr
                    ls_OtherFilter = " (Project.ClientID IN ( SELECT ClientID FROM Client WHERE EmployeeID BETWEEN '" & Session.Item("FromID").ToString.Trim.Replace("'", "''") & "' AND '" & Session.Item("ToID").ToString.Trim.Replace("'", "''") & "')) "
                Case 7  'Contract Type
                    ls_OtherFilter = " (Project.ProjectConType BETWEEN '" & Session.Item("FromID").ToString.Trim.Replace("'", "''") & "' AND '" & Session.Item("ToID").ToString.Trim.Replace("'", "''") & "') "
            End Select

            'TD0412 - Exclude LastBilled bill schedules!
            fs_OtherFilter = ls_OtherFilter

            'TD0412
            'TD0849

            'AC0346 - Remove date filter
            ls_Sql = "SELECT BillingScheduleDetail.* "
            ' Selects schedule lines with status null, 'N' or 'L' for projects that pass the
            ' filter. There is no date filter. Rows are ordered by BSDBillNum, so the arrays below
            ' follow bill number order.
            ls_Sql &= " FROM Project INNER JOIN BillingScheduleDetail ON "
            ls_Sql &= " Project.ProjectID = BillingScheduleDetail.ProjectID"
            'TD2873 - If BSDStatus is blank then include for Billing Review process
            ls_Sql &= " WHERE ((BillingScheduleDetail.BSDStatus Is Null) OR"
            ls_Sql &= " (BillingScheduleDetail.BSDStatus ='N') OR"
            ls_Sql &= " (BillingScheduleDetail.BSDStatus='L')) AND"
            ls_Sql = ls_Sql & " (" & ls_OtherFilter & ") "
            'AC0460
            ls_Sql &= " ORDER BY BillingScheduleDetail.BSDBillNum;"

            lda_Adapter = New OleDbDataAdapter(ls_Sql, CType(Session.Item("cnGlobal"), OleDbConnection))
            lda_Adapter.Fill(ldt_BillSched)

            fi_BillSchedCount = 0
            ' The count is narrowed to Int16, so more than 32767 schedule lines raises an overflow
            ' and the handler below is called.
            fi_BillSchedCount = CType(ldt_BillSched.Rows.Count, Int16)
            'redim lists
            Dim la_InclExp(fi_BillSchedCount) As Int16
            Dim la_BillSchedProj(fi_BillSchedCount) As String
            Dim la_BSRetainer(fi_BillSchedCount) As String
            Dim la_BillSchedAmt(fi_BillSchedCount) As String
            Dim la_BSDCounter(fi_BillSchedCount) As Guid
            Dim la_BSDNotes(fi_BillSchedCount) As String
            Dim la_InclExtra(fi_BillSchedCount) As Int16

            li_ctr = -1
            li_Count = CType(ldt_BillSched.Rows.Count - 1, Int16)

            ' Index i of every array describes the same schedule row. The stored amount is
            ' BSDAmount minus BSDRetainerAppliedAmt, and null counts as "0". Example: 1000 and 250
            ' give amount "750" and retainer "250".
            For li_ctr = 0 To li_Count
                With ldt_BillSched
                    la_BillSchedProj(li_ctr) = CType(.Rows(li_ctr)("ProjectID"), String)
                    ls_Amount = CType(.Rows(li_ctr)("BSDAmount") & "", String)
                    If ls_Amount = "" Then ls_Amount = "0"
                    ls_Retainer = CType(.Rows(li_ctr)("BSDRetainerAppliedAmt") & "", String)
                    If ls_Retainer = "" Then ls_Retainer = "0"
                    ls_Amount = CType(CDbl(ls_Amount) - CDbl(ls_Retainer), String)
                    la_BSRetainer(li_ctr) = ls_Retainer
                    la_BillSchedAmt(li_ctr) = ls_Amount
                    la_BSDCounter(li_ctr) = CType(.Rows(li_ctr)("BSDCounter"), Guid)
                    ' Null include flags leave the slot at 0.
                    If Not IsDBNull(.Rows(li_ctr)("BSDInclExp")) Then la_InclExp(li_ctr) = CType(.Rows(li_ctr)("BSDInclExp"), Int16)
                    If Not IsDBNull(.Rows(li_ctr)("BSDInclExtra")) Then la_InclExtra(li_ctr) = CType(.Rows(li_ctr)("BSDInclExtra"), Int16)
                    ' Notes are stored only when BSShowNotesonInv is true; otherwise the slot
                    ' stays Nothing.
                    If Not IsDBNull(.Rows(li_ctr)("BSShowNotesonInv")) AndAlso CBool(.Rows(li_ctr)("BSShowNotesonInv")) = True Then
                        la_BSDNotes(li_ctr) = CType(.Rows(li_ctr)("BSDNotes") & "", String)
                    End If
                End With
            Next

            'TD0815
            If Session.Item("BR_ENTRIES_UPDATED") <> "ENTRYDETAILS_UPDATED" Then

                ' Marks expense entries in the date range whose ELBilled is 'N', null or empty as
                ' 'L'. For the "SQL" provider the dates are quoted; any other provider gets '#'
                ' date delimiters.
                ls_Sql = "UPDATE ExpenseLog SET ELBilled = 'L' WHERE"
                Select Case CType(Session.Item("gs_DataProvider"), String).ToUpper
                    Case "SQL"
                        ls_Sql = ls_Sql & " (ELDate BETWEEN '" & ldt_StartDate & "' AND '" & ldt_EndDate & "')"
                    Case Else
                        ls_Sql = ls_Sql & " (ELDate BETWEEN #" & ldt_StartDate & "# AND #" & ldt_EndDate & "#)"
                End Select

                'TD0412 - Added extra update queries
                ls_Sql = ls_Sql & " AND ((ElBilled = 'N') OR (ElBilled is Null) OR (ElBilled = ''));"
                lsql_Command.CommandText = ls_Sql
                lsql_Command.ExecuteNonQuery()

                ' Does the same for time entries, and also requires TEPosted to be non-zero, so
                ' unposted time is not picked up.
                ls_Sql = "UPDATE TimeEntry SET TEBillStatus = 'L' WHERE"
                Select Case CType(Session.Item("gs_DataProvider"), String).ToUpper
                    Case "SQL"
                        ls_Sql = ls_Sql & " (TEDate BETWEEN '" & ldt_StartDate & "' AND '" & ldt_EndDate & "')"
                    Case Else
                        ls_Sql = ls_Sql & " (TEDate BETWEEN #" & ldt_StartDate & "# AND #" & ldt_EndDate & "#)"
                End Select


                'TD0412 - Added extra update queries
                ls_Sql = ls_Sql & " AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''))"


                'AC0607
                '06/26/08
                'start
                ls_Sql = ls_Sql & " AND (TEPosted <> 0);"
                'end

                lsql_Command.CommandText = ls_Sql
                lsql_Command.ExecuteNonQuery()
            End If


            'TD0778
            ls_Sql = "UPDATE TimeEntry SET TimeEntry.WUD = 100 "
            ' This runs on every call, even when the session flag skipped the marking above. It
            ' fills WUD only where it is null on 'L' time entries.
            ls_Sql &= "WHERE (TimeEntry.WUD IS NULL) "
            ls_Sql &= "AND (TimeEntry.TEBillStatus='L');"

            lsql_Command.CommandText = ls_Sql
            lsql_Command.ExecuteNonQuery()

            ' The arrays are published only after every query has succeeded. After a failure, the
            ' BR_ session keys keep whatever they held before.
            Session.Item("BR_BSDInclExp") = la_InclExp
            Session.Item("BR_BillSchedProjects") = la_BillSchedProj
            Session.Item("BR_BSRetainer") = la_BSRetainer
            Session.Item("BR_BillSchedAmount") = la_BillSchedAmt
            Session.Item("BR_BSDCounterReal") = la_BSDCounter
            Session.Item("BR_BSDNotes") = la_BSDNotes
            Session.Item("BR_BSDInclExtra") = la_InclExtra
        Catch lex_Exp As Exception
            fp_ExceptionHandler(lex_Exp)
        Finally
            ' The schedule table and the command are released here, but the shared session
            ' connection is left open for other code.
            ldt_BillSched.Dispose()
            lda_Adapter = Nothing
            lsql_Command.Dispose()
        End Try
    End Sub

#End Region
#End Region

End Class
