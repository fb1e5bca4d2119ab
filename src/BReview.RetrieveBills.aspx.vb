Option Strict Off
Option Explicit On

Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Drawing
Imports System.ComponentModel
Imports System.Data
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.Mail
Imports System.Security.Cryptography
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.ReportAppServer.ClientDoc
Imports System.Globalization



Partial Class BReview
    Inherits System.Web.UI.Page

#Region " Methods "
    ''' <summary>
    ''' Retrieve data for Bill Review
    ''' </summary>
    ''' <param name="strFilter">Additional filters generated based on user selections on the page
    ''' </param>
    ''' <remarks></remarks>
    Private Sub fp_RetrieveBills(ByVal strFilter As String)

        ' One adapter and one command are reused for every query below. Each step swaps the
        ' CommandText and calls Fill again, and both objects are released in the Finally block.
        Dim dsDataAdapter As OleDbDataAdapter = New OleDbDataAdapter
        Dim cmdCommand As OleDbCommand = New OleDbCommand
        Dim strSQL As String

        ' fiGridRowCount counts only the rows this call adds to _billReviewTable. It is
        ' incremented just before each Rows.Add near the end of the loop.
        fiGridRowCount = 0

        Try
            Dim strFromDate As String
            Dim strToDate As String

            'Compile string dates
            _billReviewTable.Clear()
            ' The dates are built as month/day/year text with no leading zeros, because CInt turns
            ' a dropdown value of "03" into 3. The same two strings are embedded in every
            ' date-range test below, quoted for the SQL provider and wrapped in # for any other
            ' provider.
            strFromDate = CInt(ddFromMonth.SelectedValue) & "/" & CInt(ddFromDay.SelectedValue) & "/" & CInt(ddFromYear.SelectedValue)
            strToDate = CInt(ddToMonth.SelectedValue) & "/" & CInt(ddToDay.SelectedValue) & "/" & CInt(ddToYear.SelectedValue)

            'User ID with its quotes doubled for use in SQL text
            Dim strUserID As String = Replace(CStr(Session("gs_UserID")), "'", "''")

            'Set up the query command
            With cmdCommand
                ' The command runs on the connection stored in Session("cnGlobal"). That
                ' connection must already be open, because none of the Fill calls here open it.
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
                ' The timeout is 90 seconds per query. These are aggregate queries over the time
                ' and expense tables.
                .CommandTimeout = 90
            End With

            'Sum the billable time, service taxes, etc....

            strSQL = "SELECT TimeEntry.ProjectID, Sum(TimeEntry.TEHours) AS Hrs, "
            ' AmtBillable is WUD × hours × rate, grossed up by the three item tax percentages. For
            ' example, WUD 1, 10 hours and rate 100 with taxes 5, 2 and 1 give 1000 × 1.08 = 1080.
            strSQL = strSQL & "SUM((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
            strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))) AS AmtBillable, "
            ' ServiceAmt is the same product without the tax factor, 1000 in the example above.
            ' The loop later derives ServiceTaxAmt as AmtBillable − ServiceAmt, which is 80.
            strSQL = strSQL & "MAX(Project.ClientID) AS ClientID, SUM((TimeEntry.WUD)*TimeEntry.TEHours*"
            strSQL = strSQL & "TimeEntry.TEBillRate) AS ServiceAmt, "
            ' The loop only checks whether AvgofWUD equals 1. It does not look at individual
            ' entries, so entries whose values average exactly 1 still count as 1.
            strSQL = strSQL & "Avg(TimeEntry.WUD) AS AvgofWUD, "
            ' TEXtraWork holds -1 when set and 0 otherwise. Multiplying by -1 therefore keeps
            ' extra-work entries at full value and zeroes all others. Two extra hours at rate 50
            ' with WUD 1 give 100.
            strSQL = strSQL & "SUM(-1 * TimeEntry.TEXtraWork * TimeEntry.WUD * TimeEntry.TEHours*TimeEntry.TEBillRate) AS ExtraAmount, "
            ' ExtraTaxAmount applies only the tax percentage, without the leading 1. With 8% total
            ' tax, the 100 of extra work above yields 8.
            strSQL = strSQL & "SUM(-1*(TimeEntry.TEXtraWork) *(TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
            strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))) AS ExtraTaxAmount "
            ' This condition recurs before each query. When the skip flag is off, security is on
            ' and the user is not SUPERVISOR, the query joins EmployeeControl so that only
            ' projects linked to the user are summed.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN (Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID )"
                strSQL = strSQL & " ON EmployeeControl.ControlID =Project.ProjectID  "
            Else
                strSQL = strSQL & " FROM Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID "
            End If
            ' The provider name decides the date literal syntax. "SQL" uses quoted dates, and
            ' every other provider uses #...# delimiters.
            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    ' Time counts only when it has bill status 'L', is billable (TEBill = -1), is
                    ' posted and falls in the date range. strFilter sits between two ANDs, so it
                    ' must be a complete boolean expression.
                    strSQL = strSQL & "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.TEBill)=-1) AND "
                    strSQL = strSQL & "((TimeEntry.TEDate) Between '" & strFromDate & "' And '" & strToDate & "') AND "
                    strSQL = strSQL & strFilter
                    strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "

                Case Else
                    strSQL = strSQL & "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.TEBill)=-1) AND "
                    strSQL = strSQL & "((TimeEntry.TEDate) Between #" & strFromDate & "# And #" & strToDate & "#) AND "
                    strSQL = strSQL & strFilter
                    strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
            End Select
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The user restriction is added after the WHERE parentheses close. Doubling the
                ' quotes in strUserID earlier keeps an apostrophe in the ID from ending the
                ' literal.
                strSQL = strSQL + " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') "
            End If
            ' Grouping by ProjectID gives one PTE row per project. The loop relies on this and
            ' reads only the first match of its Select.
            strSQL = strSQL & "GROUP BY TimeEntry.ProjectID "
            strSQL = strSQL & "ORDER BY TimeEntry.ProjectID; "
            cmdCommand.CommandText = strSQL
            dsDataAdapter.SelectCommand = cmdCommand
            ' Fill creates the PTE table in dsRetrieveBills on first use and adds the grouped rows
            ' to it.
            dsDataAdapter.Fill(dsRetrieveBills, "PTE")

            'Sum the billable expenses, service taxes, etc....

            strSQL = "SELECT ExpenseLog.ProjectID, SUM(ExpenseLog.ELChgAmt) AS Exp, "
            ' ClientID comes from Max over the joined Project rows. Every row in a group shares
            ' the same project, so Max just returns that project's client.
            strSQL = strSQL & "MAX(Project.ClientID) AS ClientID, "
            ' Expense charges are stored tax-inclusive, so dividing by 1 + tax/100 recovers the
            ' pre-tax amount. A charge of 108 with taxes totalling 8 gives ExpAmt 100, and the
            ' loop later sets ExpTaxAmt = 108 − 100 = 8.
            strSQL = strSQL & "Sum(ExpenseLog.ElchgAmt / (1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as ExpAmt, "
            ' ELXtra follows the same -1 convention as TEXtraWork, so only extra expenses
            ' contribute their pre-tax amount here.
            strSQL = strSQL & "Sum( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as ExtraExpAmount, "
            ' This is the tax portion of the extra expenses: the pre-tax extra amount times the
            ' tax rate. For 100 pre-tax at 8%, it is 8.
            strSQL = strSQL & "Sum(( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)))*((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)) as ExtraExpTaxAmount "
            ' The secured form of the expense query joins EmployeeControl on the project in the
            ' same way as the time query.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN (Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID ) "
                strSQL = strSQL & " ON  EmployeeControl.ControlID =Project.ProjectID "
            Else
                strSQL = strSQL & " FROM Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID "
            End If
            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    ' Expenses must have billed status 'L', be posted, be billable and fall in the
                    ' date range. The trailing AND is completed by strFilter a few lines below.
                    strSQL = strSQL & "WHERE (((ExpenseLog.ELBilled)='L') AND ((ExpenseLog.ELPosted)=-1) AND "
                    strSQL = strSQL & "((ExpenseLog.ELBillable)=-1) AND "
                    strSQL = strSQL & "((ExpenseLog.ELDate) Between '" & strFromDate & "' And '" & strToDate & "') AND "
                Case Else
                    strSQL = strSQL & "WHERE (((ExpenseLog.ELBilled)='L') AND ((ExpenseLog.ELPosted)=-1) AND "
                    strSQL = strSQL & "((ExpenseLog.ELBillable)=-1) AND "
                    strSQL = strSQL & "((ExpenseLog.ELDate) Between #" & strFromDate & "# And #" & strToDate & "#) AND "
            End Select
            ' strFilter and the closing parenthesis are added after the provider branch, so both
            ' providers share them.
            strSQL = strSQL & strFilter & ") "

            ' The user restriction again comes after the parenthesised WHERE group and before
            ' GROUP BY.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL + " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "')"
            End If
            strSQL = strSQL & " GROUP BY ExpenseLog.ProjectID "
            strSQL = strSQL & " ORDER BY ExpenseLog.ProjectID; "
            ' Only the text changes here. SelectCommand is still the same command object on the
            ' same connection.
            dsDataAdapter.SelectCommand.CommandText = strSQL
            ' PEL receives one row per project with expense totals. The loop uses these for Exp,
            ' ExpAmt and the extra-expense amounts.
            dsDataAdapter.Fill(dsRetrieveBills, "PEL")

            'Sum the vendor billable time, service taxes, etc....

            strSQL = "SELECT TimeEntry.ProjectID, "
            ' This repeats the PTE money formulas but joins Employee and keeps only entries whose
            ' employee has IsSub = -1. The results go into separate Ven* columns.
            strSQL = strSQL & "SUM((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
            strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))) AS VenAmtBillable, "
            strSQL = strSQL & "SUM((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate) AS VenServiceAmt "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' In the secured branch the WHERE keyword is written here. The employee-control
                ' test is then added after the IsSub test, ending with AND so the status tests can
                ' follow.
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN ((Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID ) INNER JOIN Employee on TimeEntry.EmployeeID = Employee.EmployeeID)"
                strSQL = strSQL & " ON  EmployeeControl.ControlID = Project.ProjectID "
                ' Every branch of this query leaves the text ending in "AND ", which the status
                ' block below expects.
                strSQL = strSQL & " WHERE Employee.IsSub = -1 AND "
            Else
                strSQL = strSQL & "FROM (Project INNER JOIN TimeEntry on Project.ProjectID = TimeEntry.ProjectID) "
                strSQL = strSQL & "INNER JOIN Employee on TimeEntry.EmployeeID = Employee.EmployeeID "
                strSQL = strSQL & "WHERE Employee.IsSub = -1 AND "
            End If
            ' This adds the user restriction before the status conditions, unlike the PTE and PEL
            ' queries, which add it after.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL + "  (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') AND "
            End If
            ' Both provider branches emit the same status text. The parenthesis opened here is
            ' closed by the posted test after strFilter.
            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    strSQL = strSQL & "(((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.TEBill)=-1) AND "
                Case Else
                    strSQL = strSQL & "(((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.TEBill)=-1) AND "
            End Select
            ' Only the date literal differs between providers in this part.
            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    strSQL = strSQL & "((TimeEntry.TEDate) Between '" & strFromDate & "' And '" & strToDate & "') AND "
                Case Else
                    strSQL = strSQL & "((TimeEntry.TEDate) Between #" & strFromDate & "# And #" & strToDate & "#) AND "
            End Select
            ' strFilter is inserted between the date test and the posted test, so it must again be
            ' a standalone condition.
            strSQL = strSQL & strFilter
            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
                Case Else
                    strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
            End Select
            strSQL = strSQL & " GROUP BY TimeEntry.ProjectID "
            strSQL = strSQL & " ORDER BY TimeEntry.ProjectID; "
            cmdCommand.CommandText = strSQL
            dsDataAdapter.SelectCommand = cmdCommand
            ' VTE is emptied before the fill. Otherwise rows from an earlier call in this page
            ' instance would remain alongside the new ones.
            If Not dsRetrieveBills.Tables.Item("VTE") Is Nothing Then dsRetrieveBills.Tables.Item("VTE").Clear()
            ' VTE supplies VenServiceAmt and VenAmtBillable for each project that has matching
            ' time.
            dsDataAdapter.Fill(dsRetrieveBills, "VTE")

            'Sum the vendor billable expenses

            strSQL = "SELECT ExpenseLog.ProjectID, SUM(ExpenseLog.ELChgAmt) AS VenExp, "
            ' VenExpAmt is the pre-tax part of the charges, computed as in the PEL query. The loop
            ' takes VenExpTaxAmt as VenExp − VenExpAmt.
            strSQL = strSQL & "Sum(ExpenseLog.ElchgAmt/(1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as VenExpAmt "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The secured form mirrors the vendor time query, with ExpenseLog in place of
                ' TimeEntry.
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN ((Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID ) INNER JOIN Employee on ExpenseLog.EmployeeID = Employee.EmployeeID )"
                strSQL = strSQL & " ON  EmployeeControl.ControlID = Project.ProjectID "
                strSQL = strSQL & " WHERE Employee.IsSub = -1 AND "
            Else
                strSQL = strSQL & "FROM (Project INNER JOIN ExpenseLog on Project.ProjectID = ExpenseLog.ProjectID) "
                strSQL = strSQL & "INNER JOIN Employee on ExpenseLog.EmployeeID = Employee.EmployeeID "
                strSQL = strSQL & "WHERE Employee.IsSub = -1 AND "
            End If
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL + " (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') AND "
            End If
            ' The three provider switches below produce the same text for both providers except
            ' for the date literals.
            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    strSQL = strSQL & "(((ExpenseLog.ELBilled)='L') AND ((ExpenseLog.ELPosted)=-1) AND "
                Case Else
                    strSQL = strSQL & "(((ExpenseLog.ELBilled)='L') AND ((ExpenseLog.ELPosted)=-1) AND "
            End Select

            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    strSQL = strSQL & "((ExpenseLog.ELBillable)=-1) AND "
                Case Else
                    strSQL = strSQL & "((ExpenseLog.ELBillable)=-1) AND "
            End Select

            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    strSQL = strSQL & "((ExpenseLog.ELDate) Between '" & strFromDate & "' And '" & strToDate & "') AND "
                Case Else
                    strSQL = strSQL & "((ExpenseLog.ELDate) Between #" & strFromDate & "# And #" & strToDate & "#) AND "
            End Select
            ' strFilter is added and the condition group closed. This query has no user clause
            ' after the group, because the user clause was placed before the status tests.
            strSQL = strSQL & strFilter & ") "

            strSQL = strSQL & " GROUP BY ExpenseLog.ProjectID "
            strSQL = strSQL & " ORDER BY ExpenseLog.ProjectID; "

            dsDataAdapter.SelectCommand.CommandText = strSQL
            ' VEL is emptied before the fill, as VTE was, so repeat calls do not accumulate rows.
            If Not dsRetrieveBills.Tables.Item("VEL") Is Nothing Then dsRetrieveBills.Tables.Item("VEL").Clear()
            dsDataAdapter.Fill(dsRetrieveBills, "VEL")

            ' PTran aggregates invoice history per project. It is the table that drives the loop:
            ' each of its rows is a candidate for the grid.
            strSQL = "SELECT SUM(TransactionTable.TransactionPayAmtApplied) AS AmtPaid, "
            ' AmtOwed is total billed minus total payments applied. For 2000 billed and 1500
            ' applied, it is 500.
            strSQL = strSQL & "SUM(TransactionTable.TransactionInvBillAmt) AS AmtBilled, (Sum(TransactionTable.TransactionInvBillAmt))-(Sum(TransactionTable.TransactionPayAmtApplied)) AS AmtOwed, "
            strSQL = strSQL & "SUM(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, SUM(TransactionTable.ExpAmt) AS ExpAmtBilledtoDate, "
            strSQL = strSQL & "SUM(TransactionTable.ServiceTaxAmt) AS ServiceTaxAmtBilledtoDate, "
            strSQL = strSQL & "SUM(TransactionTable.MainServiceTaxAmt) AS MSTBilledToDate, "
            strSQL = strSQL & "SUM(TransactionTable.MainExpenseTaxAmt) AS METBilledToDate, "
            strSQL = strSQL & "SUM(TransactionTable.ExpTaxAmt) AS ExpTaxAmtBilledToDate, "
            strSQL = strSQL & "SUM(TransactionTable.ExtraAmount) AS ExtraAmountBilledToDate, "
            strSQL = strSQL & "SUM(TransactionTable.RetainageAmount) AS RetainageAmountToDate, "
            strSQL = strSQL & "SUM(TransactionTable.FixedFee) AS FixedFeeToDate, "
            strSQL = strSQL & "SUM(TransactionTable.RetainagePayAmt) AS RetainagePayAmtToDate, "
            strSQL = strSQL & "SUM(TransactionTable.ExtraTaxAmount) AS ExtraTaxAmtBilledToDate, "
            strSQL = strSQL & "SUM(TransactionTable.ExtraExpAmount) AS ExtraExpAmountBilledToDate, "
            strSQL = strSQL & "SUM(TransactionTable.ExtraExpTaxAmount) AS ExtraExpTaxAmtBilledToDate, "
            strSQL = strSQL & "Max(TransactionTable.InvoiceDate) AS TDate, "
            ' Project columns are wrapped in Max or Min only to satisfy the GROUP BY. Each group
            ' holds one project, so they return that project's values.
            strSQL = strSQL & "Max(Project.ClientID) AS ClientID, Max(Project.CliConID) as CliConID, Max(Project.EmployeeID) AS ProjMgr, "
            strSQL = strSQL & "Min(Project.Joint_Invoice) AS Joint_Invoice, Max(Project.PercentComplete) AS PercentComplete, "
            strSQL = strSQL & "Max(Project.ProjectBillSchedRecurrAmt) AS RecurrAmt, Max(Project.ProjectBillSchedFreq) "
            strSQL = strSQL & "AS BSFreq, Project.ProjectID AS ProjID, Max(Project.ProjectName) AS Description, Max(Project.ProjectPONum) as ProjectPONum, "
            strSQL = strSQL & "Max(Project.ProjectConType) AS ConType, Max(Project.ProjectConAmt) AS ConAmt, Max(Project.DueDate) AS DueDate, "
            ' This switch uses UCase on the session value, while the others call ToUpper on its
            ' string form. Both compare against "SQL".
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' For the SQL provider, Max is applied to a 40-character text form of TermID
                    ' and CurrencyID. The loop copies these values as strings either way.
                    strSQL = strSQL & "Max(CONVERT(VARCHAR(40),Project.TermID)) as TermID, Max(CONVERT(VARCHAR(40),Project.CurrencyID)) as CurrencyID, "
                Case Else
                    strSQL = strSQL & "Max(Project.TermID) as TermID, Max(Project.CurrencyID) as CurrencyID, "
            End Select
            strSQL = strSQL & "Max(Project.MainServiceTax) as MainServiceTax, Max(Project.MainExpenseTax) as MainExpenseTax, Max(Project.SelectionFlag) AS SelectionFlag "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The LEFT JOIN keeps projects that have no transactions. Their summed columns
                ' come back as DBNull, and the loop treats those as 0.
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN (Project LEFT JOIN TransactionTable ON Project.ProjectID = TransactionTable.ProjectID)"
                strSQL = strSQL & " ON EmployeeControl.ControlID = Project.ProjectID  "
            Else
                ' Without security, every project that matches strFilter produces a PTran row,
                ' whether or not it had any billing history.
                strSQL = strSQL & " FROM Project LEFT JOIN TransactionTable ON Project.ProjectID = TransactionTable.ProjectID "
            End If
            ' Unlike the earlier queries, PTran has no date range or status filter. Only strFilter
            ' and the user restriction limit it.
            strSQL = strSQL & " WHERE (" & strFilter & ") "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL + " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') "
            End If
            ' This groups by Project.ProjectID, not TransactionTable.ProjectID, so projects with
            ' no transactions still form their own group.
            strSQL = strSQL & " GROUP BY Project.ProjectID "
            strSQL = strSQL & " ORDER BY Project.ProjectID; "

            dsDataAdapter.SelectCommand.CommandText = strSQL
            ' PTran's row count becomes lngProjTbRows, the upper bound of the loop.
            dsDataAdapter.Fill(dsRetrieveBills, "PTran")

            'Get Retainer Payments 
            Select Case UCase(Session("gs_DataProvider"))
                ' Retainer payments are summed per project. The SQL provider takes Max over a text
                ' form of PayID, and other providers use the raw column.
                Case "SQL"
                    strSQL = "SELECT Max(CONVERT(VARCHAR(40),Payment.PayID)) AS MaxOfPayID, Max(Payment.ClientID) "
                Case Else
                    strSQL = "SELECT Max(Payment.PayID) AS MaxOfPayID, Max(Payment.ClientID) "
            End Select
            ' RetPayAmt is the total retainer paid against the project. It reaches the grid row as
            ' RetPaid.
            strSQL = strSQL & "AS MaxOfClientID, Sum(Payment.PayAmt) AS RetPayAmt, TransactionTable.ProjectID "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The secured form uses an INNER JOIN and links EmployeeControl through
                ' TransactionTable.ProjectID, because Payment is reached only through
                ' transactions.
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN (Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID)"
                strSQL = strSQL & " ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                ' The unsecured form LEFT JOINs TransactionTable. A payment without a transaction
                ' would group under a null ProjectID, which no project lookup in the loop matches.
                strSQL = strSQL & " FROM Payment LEFT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            End If
            ' PayRetainer = -1 keeps only payments flagged as retainers.
            strSQL = strSQL & "WHERE (Payment.PayRetainer = -1) "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL + " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') "
            End If
            strSQL = strSQL & " GROUP BY TransactionTable.ProjectID "
            strSQL = strSQL & " ORDER BY TransactionTable.ProjectID;"
            dsDataAdapter.SelectCommand.CommandText = strSQL
            ' The Pay table holds one row per project with retainer payments. The loop reads
            ' RetPayAmt from it.
            dsDataAdapter.Fill(dsRetrieveBills, "Pay")

            'Get Retainer Amount Applied 
            strSQL = "SELECT TransactionTable.ProjectID, Sum(TransactionTable.InvRetainerAmtApplied) AS RetAmtApplied "
            ' Transac sums retainer amounts already applied on invoices, per project.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN TransactionTable ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                strSQL = strSQL & " FROM TransactionTable "
            End If
            ' Rows with no retainer applied are excluded, which leaves them out of the sum.
            strSQL = strSQL + " Where (TransactionTable.InvRetainerAmtApplied <> 0) "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL + " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') "
            End If
            strSQL = strSQL & " GROUP BY TransactionTable.ProjectID "
            strSQL = strSQL & " ORDER BY TransactionTable.ProjectID; "
            dsDataAdapter.SelectCommand.CommandText = strSQL
            ' In the loop, RetAmtApplied from Transac becomes RetApply, and RetAvail = RetPaid −
            ' RetApply.
            dsDataAdapter.Fill(dsRetrieveBills, "Transac")


            'Client Retainer Amount Applied 
            strSQL = "SELECT TransactionTable.ClientID, Sum(TransactionTable.CRA) AS ClientRetAmtApplied "
            ' Transac2 sums CRA per client over transactions that applied a retainer. It has no
            ' date range and no employee-control restriction.
            strSQL = strSQL & "FROM TransactionTable WHERE (TransactionTable.InvRetainerAmtApplied <> 0) "
            strSQL = strSQL & "GROUP BY TransactionTable.ClientID "
            strSQL = strSQL & "ORDER BY TransactionTable.ClientID; "
            dsDataAdapter.SelectCommand.CommandText = strSQL
            ' Transac2 is cleared before refilling so that earlier per-client totals do not
            ' linger.
            If Not dsRetrieveBills.Tables.Item("Transac2") Is Nothing Then dsRetrieveBills.Tables.Item("Transac2").Clear()
            dsDataAdapter.Fill(dsRetrieveBills, "Transac2")

            'Client Retainer Paid

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' The same payment query is repeated here for client-level retainers. It keeps
                    ' only transactions whose ProjectID is the literal '{CLIENT RETAINER}'.
                    strSQL = "SELECT Max(CONVERT(VARCHAR(40),Payment.PayID)) AS MaxOfPayID, Max(Payment.ClientID) "
                Case Else
                    strSQL = "SELECT Max(Payment.PayID) AS MaxOfPayID, Max(Payment.ClientID) "
            End Select
            strSQL = strSQL & "AS MaxOfClientID, Sum(Payment.PayAmt) AS ClientRetPayAmt "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN (Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID)"
                strSQL = strSQL & " ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                strSQL = strSQL & " FROM Payment LEFT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            End If
            ' Grouping is by TransactionTable.ClientID, but the client is returned as
            ' MaxOfClientID. The loop matches clients on MaxOfClientID.
            strSQL = strSQL & "WHERE (((Payment.PayRetainer) = -1) AND TransactionTable.ProjectID = '{CLIENT RETAINER}') "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL + " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') "
            End If
            strSQL = strSQL & " GROUP BY TransactionTable.ClientID "
            strSQL = strSQL & " ORDER BY TransactionTable.ClientID;"
            dsDataAdapter.SelectCommand.CommandText = strSQL
            If Not dsRetrieveBills.Tables.Item("ClientRetPaid") Is Nothing Then dsRetrieveBills.Tables.Item("ClientRetPaid").Clear()
            ' ClientRetPaid is cleared and filled last. All eight source tables are now loaded
            ' before any grid row is built.
            dsDataAdapter.Fill(dsRetrieveBills, "ClientRetPaid")


            ' i indexes PTran rows. iRowID starts at -1 and is advanced at several points below,
            ' so the first row written gets a Row value of at least 0.
            Dim i As Short
            Dim iRowID As Short = -1
            ' The count is taken once, after PTran is filled. Rows added to PTran later would not
            ' be visited.
            Dim lngProjTbRows As Integer = dsRetrieveBills.Tables("PTran").Rows.Count
            Dim blnUseExpenses As Boolean = False
            Dim blnUseVendExpenses As Boolean = False
            Dim bAlwaysInBR As Boolean

            ' cnBR is the same session connection used by the adapter. Here it feeds
            ' gf_GetDataTable.
            Dim cnBR As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
            Dim dtProject As DataTable

            ' The whole Project table is loaded once. Each loop pass looks up its project in
            ' memory with DataTable.Select instead of querying per row.
            dtProject = gf_GetDataTable(cnBR, "SELECT * FROM Project;", 0, 10, 0, True)

            ' The label starts empty. The first project in PTran order that uses a custom invoice
            ' number fills it, and Finally falls back to LastInvNum if none does.
            lblInvNum.Text = ""

            ' Each pass builds one candidate row. Continue For drops projects with no activity,
            ' and the minimum-amount test at the end can also drop rows.
            For i = 0 To (lngProjTbRows - 1)
                bAlwaysInBR = False
                ' Instantiate Data Row
                Dim drDataRow As DataRow = _billReviewTable.NewRow
                ' Numeric columns are pre-set to zero. This lets the CDec and CDbl arithmetic
                ' later work even when a project has no matching time, expense or payment rows.
                drDataRow("AmtBilled") = 0
                drDataRow("Hrs") = 0
                drDataRow("Exp") = 0
                drDataRow("ServiceAmt") = 0
                drDataRow("ServiceTaxAmt") = 0
                drDataRow("ExpAmt") = 0
                drDataRow("ExpTaxAmt") = 0
                drDataRow("RetPaid") = 0
                drDataRow("RetApply") = 0
                drDataRow("AmtBillable") = 0
                drDataRow("Bill") = 0
                drDataRow("BillSched") = False
                drDataRow("ServiceAmtBilledtoDate") = 0
                drDataRow("VenServiceAmt") = 0
                drDataRow("VenServiceTaxAmt") = 0
                drDataRow("VenExpAmt") = 0
                drDataRow("VenExpTaxAmt") = 0
                drDataRow("ActualServiceAmt") = 0
                drDataRow("FixedFee") = 0
                drDataRow("Retainage") = 0
                ' ExpensePartOfContract starts as the text "0" and is replaced by the project's
                ' ExpPartofContract when the project row is found.
                drDataRow("ExpensePartOfContract") = "0"
                drDataRow("MSTExcludeItemTax") = 0
                drDataRow("METExcludeItemTax") = 0

                Dim intProjSelectionFlag As Integer

                ' Inside this block, .Rows(i) refers to the current PTran row.
                With dsRetrieveBills.Tables("PTran")
                    ' Appending "" turns a DBNull ProjID or ClientID into an empty string instead
                    ' of raising an error.
                    Dim strProjTbProjectID As String = .Rows(i)("ProjID") & ""
                    Dim strProjClientID As String = .Rows(i)("ClientID") & ""
                    If Not IsDBNull(.Rows(i)("SelectionFlag")) Then
                        ' The value goes through text and is converted back to Integer under
                        ' Option Strict Off. A SelectionFlag of -1 later exempts the project from
                        ' the minimum-bill test.
                        intProjSelectionFlag = .Rows(i)("SelectionFlag") & ""
                    Else
                        intProjSelectionFlag = 0
                    End If

                    Dim drProjectInfo As DataRow = Nothing
                    Dim foundRowsProj() As DataRow

                    ' Single quotes in the ID are doubled so the Select filter stays well formed.
                    ' The ID is trimmed for this lookup only.
                    foundRowsProj = dtProject.Select("ProjectID = '" & strProjTbProjectID.Trim.Replace("'", "''") & "'")

                    ' Select returns an empty array when nothing matches. In that case
                    ' drProjectInfo stays Nothing and the project-specific settings below are
                    ' skipped.
                    If Not foundRowsProj Is Nothing Then
                        If foundRowsProj.Length > 0 Then
                            drProjectInfo = foundRowsProj(0)
                        End If
                    End If

                    ' Once the label holds a number, later projects no longer call
                    ' f_funGetNextInvNo.
                    If lblInvNum.Text.Trim = "" Then
                        If Not drProjectInfo Is Nothing Then
                            ' UseCustomInvNum must be non-blank and equal to -1. The blank check
                            ' runs first, and AndAlso stops a DBNull value from reaching the
                            ' numeric comparison.
                            If (Not drProjectInfo("UseCustomInvNum").ToString.Trim = "") AndAlso drProjectInfo("UseCustomInvNum") = -1 Then
                                ' Any braces in the returned invoice number are removed before it
                                ' is displayed.
                                lblInvNum.Text = f_funGetNextInvNo(strProjTbProjectID.Trim).Replace("{", "").Replace("}", "").Trim
                            End If
                        End If
                    End If

                    ' ExpensePartOfContract and ContractType are taken from the Project table
                    ' here. ContractType is overwritten later with PTran's ConType, which comes
                    ' from the same Project column.
                    If Not drProjectInfo Is Nothing Then
                        drDataRow("ExpensePartOfContract") = drProjectInfo("ExpPartofContract")
                        drDataRow("ContractType") = drProjectInfo("ProjectConType")
                        ' ProjectFixedFee holds an amount for "COST + FIXED FEE" and a percentage
                        ' for "COST + PERCENTAGE". Other contract types leave it unset.
                        If drProjectInfo("ProjectConType").ToString.Trim.ToUpper = "COST + FIXED FEE" Then
                            drDataRow("ProjectFixedFee") = drProjectInfo("FixedFee")
                        ElseIf drProjectInfo("ProjectConType").ToString.Trim.ToUpper = "COST + PERCENTAGE" Then
                            drDataRow("ProjectFixedFee") = drProjectInfo("FixedFeePercentage")
                        End If
                        ' Projects whose AlwaysInBR flag is -1 stay in the grid even without time
                        ' or expenses in the range, unless the billing-schedule check below
                        ' excludes them.
                        If drProjectInfo("AlwaysInBR").ToString = "-1" Then
                            bAlwaysInBR = True
                        End If
                    End If
                    ' Check the Tax Exclusions
                    blnUseVendExpenses = False
                    ' Both tax-exclusion flags are reset on every pass, so the previous project's
                    ' settings do not carry over.
                    blnUseExpenses = False
                    ' When MSTNoItemTax is -1, the main service tax is later computed on
                    ' ServiceAmt alone instead of ServiceAmt + ServiceTaxAmt. The row also records
                    ' the exclusion.
                    If Not drProjectInfo Is Nothing AndAlso drProjectInfo("MSTNoItemTax") = -1 Then
                        blnUseVendExpenses = True
                        drDataRow("MSTExcludeItemTax") = -1
                    End If
                    ' METNoItemTax works the same way for the main expense tax: the base becomes
                    ' ExpAmt without ExpTaxAmt.
                    If Not drProjectInfo Is Nothing AndAlso drProjectInfo("METNoItemTax") = -1 Then
                        blnUseExpenses = True
                        drDataRow("METExcludeItemTax") = -1
                    End If

                    ' The Select is skipped entirely when PTE is empty.
                    If dsRetrieveBills.Tables("PTE").Rows.Count > 0 Then
                        Dim drTimeInfo() As DataRow

                        ' PTE holds at most one row per project because of the GROUP BY, so index
                        ' 0 is the only match.
                        drTimeInfo = dsRetrieveBills.Tables("PTE").Select("ProjectID = '" & strProjTbProjectID.Replace("'", "''") & "'")
                        If drTimeInfo.Length > 0 Then

                            ' Billable time in the range makes the project eligible by itself,
                            ' whatever AlwaysInBR says.
                            bAlwaysInBR = True

                            ' This increment happens once per project that has time. The expense
                            ' block below adds another only when nothing has yet marked the
                            ' project eligible.
                            iRowID = iRowID + 1

                            ' Null sums become 0 so that the tax subtraction further down can
                            ' convert both operands.
                            If Not IsDBNull(drTimeInfo(0)("AmtBillable")) Then
                                drDataRow("AmtBillable") = drTimeInfo(0)("AmtBillable")
                            Else
                                drDataRow("AmtBillable") = 0
                            End If
                            If Not IsDBNull(drTimeInfo(0)("Hrs")) Then
                                drDataRow("Hrs") = drTimeInfo(0)("Hrs")

                            End If
                            ' ActualServiceAmt keeps the time-based service amount. Recurring,
                            ' schedule and percent-complete logic may overwrite ServiceAmt, and
                            ' WUD is then recomputed as ServiceAmt / ActualServiceAmt.
                            If Not IsDBNull(drTimeInfo(0)("ServiceAmt")) Then
                                drDataRow("ServiceAmt") = drTimeInfo(0)("ServiceAmt")
                                drDataRow("ActualServiceAmt") = drTimeInfo(0)("ServiceAmt")
                            Else
                                drDataRow("ServiceAmt") = 0
                                drDataRow("ActualServiceAmt") = 0
                            End If
                            ' WUD starts at "1". It changes only when a later rule replaces
                            ' ServiceAmt.
                            drDataRow("WUD") = "1"
                            ' The service tax is the difference between the taxed and untaxed
                            ' totals. With the 1080 and 1000 traced above, ServiceTaxAmt is 80,
                            ' stored as text.
                            drDataRow("ServiceTaxAmt") = CStr(CDec(drDataRow("AmtBillable")) - CDec(drDataRow("ServiceAmt")))

                            ' AvgofWUD becomes the text flag "-1" when the average differs from 1,
                            ' and "0" when the average is exactly 1 or null.
                            If Not IsDBNull(drTimeInfo(0)("AvgofWUD")) Then
                                If drTimeInfo(0)("AvgofWUD") <> 1 Then
                                    drDataRow("AvgofWUD") = "-1"
                                Else
                                    drDataRow("AvgofWUD") = "0"
                                End If
                            Else
                                drDataRow("AvgofWUD") = "0"
                            End If
                            ' ExtraAmount and ExtraTaxAmount are set only for projects with PTE
                            ' rows. The percent-complete branch later reads ExtraAmount.
                            If Not IsDBNull(drTimeInfo(0)("ExtraAmount")) Then
                                drDataRow("ExtraAmount") = drTimeInfo(0)("ExtraAmount")

                            Else
                                drDataRow("ExtraAmount") = 0
                            End If
                            If Not IsDBNull(drTimeInfo(0)("ExtraTaxAmount")) Then
                                drDataRow("ExtraTaxAmount") = drTimeInfo(0)("ExtraTaxAmount")

                            Else
                                drDataRow("ExtraTaxAmount") = "0"
                            End If
                        End If
                    End If

                    ' Expense matches also make the project eligible.
                    If dsRetrieveBills.Tables("PEL").Rows.Count <> 0 Then
                        Dim drTimeInfo() As DataRow

                        drTimeInfo = dsRetrieveBills.Tables("PEL").Select("ProjectID = '" & strProjTbProjectID.Replace("'", "''") & "'")
                        If drTimeInfo.Length > 0 Then
                            ' iRowID advances here only when no earlier step has already marked
                            ' the project eligible.
                            If Not bAlwaysInBR Then
                                iRowID = iRowID + 1
                            End If
                            bAlwaysInBR = True
                            If Not IsDBNull(drTimeInfo(0)("Exp")) Then
                                drDataRow("Exp") = drTimeInfo(0)("Exp")

                            End If
                            If Not IsDBNull(drTimeInfo(0)("ExpAmt")) Then
                                drDataRow("ExpAmt") = drTimeInfo(0)("ExpAmt")

                            End If
                            If Not IsDBNull(drTimeInfo(0)("ExtraExpAmount")) Then
                                drDataRow("ExtraExpAmount") = drTimeInfo(0)("ExtraExpAmount")
                            Else
                                drDataRow("ExtraExpAmount") = "0"
                            End If
                            If Not IsDBNull(drTimeInfo(0)("ExtraExpTaxAmount")) Then
                                drDataRow("ExtraExpTaxAmount") = drTimeInfo(0)("ExtraExpTaxAmount")
                            Else
                                drDataRow("ExtraExpTaxAmount") = "0"
                            End If
                            ' This uses the tax-inclusive and pre-tax sums traced in the PEL
                            ' query: 108 − 100 gives ExpTaxAmt 8.
                            drDataRow("ExpTaxAmt") = CStr(CDec(drDataRow("Exp")) - CDec(drDataRow("ExpAmt")))
                        End If
                    End If

                    ' The vendor amounts are recorded but do not affect eligibility or iRowID.
                    If dsRetrieveBills.Tables("VTE").Rows.Count > 0 Then
                        Dim drTimeInfo() As DataRow

                        drTimeInfo = dsRetrieveBills.Tables("VTE").Select("ProjectID = '" & strProjTbProjectID.Replace("'", "''") & "'")
                        If drTimeInfo.Length > 0 Then

                            If Not IsDBNull(drTimeInfo(0)("VenAmtBillable")) Then

                                If Not IsDBNull(drTimeInfo(0)("VenServiceAmt")) Then
                                    drDataRow("VenServiceAmt") = drTimeInfo(0)("VenServiceAmt")
                                    ' VenServiceTaxAmt is the taxed vendor total minus the untaxed
                                    ' one. If either is null, both columns fall back to 0.
                                    drDataRow("VenServiceTaxAmt") = CStr(CDec(drTimeInfo(0)("VenAmtBillable")) - CDec(drTimeInfo(0)("VenServiceAmt")))
                                Else
                                    drDataRow("VenServiceAmt") = 0
                                    drDataRow("VenServiceTaxAmt") = 0
                                End If
                            Else
                                drDataRow("VenServiceAmt") = 0
                                drDataRow("VenServiceTaxAmt") = 0
                            End If
                        End If
                    End If

                    ' The VEL lookup follows the same pattern: both vendor expense columns become
                    ' 0 when either sum is null.
                    If dsRetrieveBills.Tables("VEL").Rows.Count <> 0 Then
                        Dim drTimeInfo() As DataRow

                        drTimeInfo = dsRetrieveBills.Tables("VEL").Select("ProjectID = '" & strProjTbProjectID.Replace("'", "''") & "'")
                        If drTimeInfo.Length > 0 Then
                            If Not IsDBNull(drTimeInfo(0)("VenExp")) Then
                                If Not IsDBNull(drTimeInfo(0)("VenExpAmt")) Then
                                    drDataRow("VenExpAmt") = drTimeInfo(0)("VenExpAmt")
                                    ' This subtraction is late-bound under Option Strict Off. The
                                    ' same tax-inclusive minus pre-tax difference as the PEL step
                                    ' gives the vendor expense tax.
                                    drDataRow("VenExpTaxAmt") = drTimeInfo(0)("VenExp") - drTimeInfo(0)("VenExpAmt")
                                Else
                                    drDataRow("VenExpAmt") = 0
                                    drDataRow("VenExpTaxAmt") = 0
                                End If
                            Else
                                drDataRow("VenExpAmt") = 0
                                drDataRow("VenExpTaxAmt") = 0
                            End If
                        End If
                    End If

                    ' This counts billing-schedule entries with status null, 'N' or 'L' for the
                    ' project, whatever their dates.
                    strSQL = "SELECT COUNT(*) FROM BillingScheduleDetail "
                    strSQL = strSQL & "WHERE ((BSDStatus Is Null) OR (BSDStatus ='N') OR (BSDStatus ='L')) AND "
                    strSQL = strSQL & "(ProjectID='" & strProjTbProjectID.Replace("'", "''") & "')"

                    ' The scalar comes back as a string. Blank or "0" means the project has no
                    ' open schedule entries, and then the due-date check is skipped entirely.
                    Dim iCount As String = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))

                    'Check for open billing schedule entries that are due
                    If iCount.Trim <> "" AndAlso iCount.Trim <> "0" Then
                        ' The second count looks only at open entries dated on or before today,
                        ' formatted through MakeUSDATE.
                        strSQL = "SELECT Count(*) FROM BillingScheduleDetail "
                        strSQL = strSQL & "WHERE ((BSDStatus Is Null) OR (BSDStatus ='N') OR (BSDStatus ='L')) AND "
                        strSQL = strSQL & "(ProjectID='" & strProjTbProjectID.Replace("'", "''") & "') AND "
                        Select Case CStr(Session("gs_DataProvider")).ToUpper
                            Case "SQL"
                                ' The SQL literal includes a space inside each quote around the
                                ' formatted date.
                                strSQL = strSQL & "(BSDDate <= ' " & MakeUSDATE(Today, False) & " ')"
                            Case Else
                                strSQL = strSQL & "(BSDDate <= #" & MakeUSDATE(Today, False) & "#)"
                        End Select

                        Dim billingschedule As String = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))

                        ' A due schedule entry makes the project eligible even without activity.
                        ' iRowID advances only when no earlier step has done so.
                        If billingschedule <> "" And billingschedule <> "0" Then
                            ' Once an earlier step has set bAlwaysInBR, nothing here changes it.
                            If Not bAlwaysInBR Then
                                iRowID = iRowID + 1
                                bAlwaysInBR = True
                            End If

                        Else
                            ' The project has open entries but none due yet. When the
                            ' reminder-date box is ticked, the project is dropped even if it had
                            ' time or expenses in the range.
                            If chkUseBillingScheduleReminderDate.Checked Then
                                bAlwaysInBR = False
                            End If

                        End If


                    End If

                    'Do Not add a project if no activity was present also the billing schedule was not around...
                    If Not bAlwaysInBR Then
                        ' Skipped projects add no row and leave fiGridRowCount unchanged. They
                        ' still may have set lblInvNum above.
                        Continue For
                    End If



                    ' HasRules becomes "-1" when a recurring amount or billing-schedule entry
                    ' drives the amount. Such rows skip percent-complete billing and the
                    ' minimum-amount test.
                    drDataRow("HasRules") = "0"
                    drDataRow("WUD") = "1"
                    ' ClientRetAvail defaults to 0. It is replaced only when ClientRetPaid has
                    ' rows.
                    drDataRow("ClientRetAvail") = 0
                    If dsRetrieveBills.Tables("Pay").Rows.Count <> 0 Then
                        Dim drTimeInfo() As DataRow

                        ' RetPaid keeps its default of 0 when the project has no retainer
                        ' payments.
                        drTimeInfo = dsRetrieveBills.Tables("Pay").Select("ProjectID = '" & strProjTbProjectID.Replace("'", "''") & "'")
                        If drTimeInfo.Length > 0 Then
                            If Not IsDBNull(drTimeInfo(0)("RetPayAmt")) Then
                                drDataRow("RetPaid") = drTimeInfo(0)("RetPayAmt")

                            End If
                        End If
                    End If

                    If dsRetrieveBills.Tables("Transac").Rows.Count <> 0 Then
                        Dim drTimeInfo() As DataRow

                        drTimeInfo = dsRetrieveBills.Tables("Transac").Select("ProjectID = '" & strProjTbProjectID.Replace("'", "''") & "'")
                        If drTimeInfo.Length > 0 Then
                            If Not IsDBNull(drTimeInfo(0)("RetAmtApplied")) Then
                                drDataRow("RetApply") = drTimeInfo(0)("RetAmtApplied")
                            End If
                        End If
                    End If

                    If dsRetrieveBills.Tables("Transac2").Rows.Count <> 0 Then
                        Dim drTimeInfo() As DataRow

                        ' Client-level totals are matched on the project's ClientID. When Transac2
                        ' has rows but none for this client, ClientRetApplied is set to 0.
                        drTimeInfo = dsRetrieveBills.Tables("Transac2").Select("ClientID = '" & strProjClientID & "'")
                        If drTimeInfo.Length > 0 Then
                            If Not IsDBNull(drTimeInfo(0)("ClientRetAmtApplied")) Then
                                drDataRow("ClientRetApplied") = drTimeInfo(0)("ClientRetAmtApplied")
                            Else
                                drDataRow("ClientRetApplied") = 0
                            End If
                        Else
                            drDataRow("ClientRetApplied") = 0
                        End If
                    End If

                    If dsRetrieveBills.Tables("ClientRetPaid").Rows.Count <> 0 Then
                        Dim drTimeInfo() As DataRow

                        ' ClientRetPaid exposes the client as MaxOfClientID, so the filter uses
                        ' that column name.
                        drTimeInfo = dsRetrieveBills.Tables("ClientRetPaid").Select("MaxOfClientID = '" & strProjClientID & "'")
                        If drTimeInfo.Length > 0 Then
                            If Not IsDBNull(drTimeInfo(0)("ClientRetPayAmt")) Then
                                ' The client retainer available is paid minus applied. For
                                ' example, 500 paid and 200 applied leave 300.
                                drDataRow("ClientRetAvail") = CStr(drTimeInfo(0)("ClientRetPayAmt") - CDec(drDataRow("ClientRetApplied")))
                            Else
                                drDataRow("ClientRetAvail") = 0
                            End If
                        Else
                            drDataRow("ClientRetAvail") = 0
                        End If
                    End If


                    ' From here on, the row takes its identity and history columns from the PTran
                    ' row.
                    drDataRow("ProjectID") = .Rows(i)("ProjID") & ""
                    drDataRow("Description") = .Rows(i)("Description") & ""
                    ' This replaces the ContractType set from drProjectInfo. It comes from the
                    ' same Project column through PTran.
                    drDataRow("ContractType") = .Rows(i)("ConType") & ""
                    If Not IsDBNull(.Rows(i)("TermID")) Then
                        drDataRow("TermID") = .Rows(i)("TermID").ToString()
                    End If
                    If Not IsDBNull(.Rows(i)("CurrencyID")) Then
                        drDataRow("CurrencyID") = .Rows(i)("CurrencyID").ToString()
                    End If

                    drDataRow("PO#") = .Rows(i)("ProjectPONum") & ""

                    If Not IsDBNull(.Rows(i)("DueDate")) Then
                        ' DueDate is stored as short-date text in the current culture.
                        drDataRow("DueDate") = Format(.Rows(i)("DueDate"), "Short Date")
                    End If

                    ' Joint_Invoice is copied as is. A null value passes through as DBNull.
                    drDataRow("ProjJointFlag") = .Rows(i)("Joint_Invoice")

                    drDataRow("PercentComplete") = .Rows(i)("PercentComplete") & ""
                    ' A null PercentComplete became "" through the concatenation, and is turned
                    ' into 0 here.
                    If drDataRow("PercentComplete") = "" Then
                        drDataRow("PercentComplete") = 0
                    End If

                    ' .Trim binds to the literal "", so this tests whether the value concatenated
                    ' with "" is non-empty. A DBNull tax therefore falls to 0.
                    If .Rows(i)("MainServiceTax") & "".Trim <> "" Then
                        drDataRow("MainServiceTax") = .Rows(i)("MainServiceTax")
                    Else
                        drDataRow("MainServiceTax") = 0
                    End If

                    ' The main expense tax uses the same null-to-zero test as the line above.
                    If .Rows(i)("MainExpenseTax") & "".Trim <> "" Then
                        drDataRow("MainExpenseTax") = .Rows(i)("MainExpenseTax")
                    Else
                        drDataRow("MainExpenseTax") = 0
                    End If

                    ' Get the Contract Amount, used for percent complete billing.
                    If Not IsDBNull(.Rows(i)("ConAmt")) Then
                        ' ContractAmount feeds the percent-complete formula. A null contract
                        ' amount makes that target 0.
                        drDataRow("ContractAmount") = .Rows(i)("ConAmt")
                    Else
                        drDataRow("ContractAmount") = 0
                    End If

                    If Not IsDBNull(.Rows(i)("AmtBilled")) Then
                        drDataRow("AmtBilled") = CDec(.Rows(i)("AmtBilled"))
                    Else
                        drDataRow("AmtBilled") = 0
                    End If

                    If Not IsDBNull(.Rows(i)("AmtPaid")) Then
                        drDataRow("AmtPaid") = CDec(.Rows(i)("AmtPaid"))
                    Else
                        drDataRow("AmtPaid") = 0
                    End If

                    ' A stored balance smaller than 0.01 in magnitude is treated as 0, so rounding
                    ' remnants do not show as amounts owed.
                    If Not IsDBNull(.Rows(i)("AmtOwed")) Then
                        ' The magnitude is taken with Math.Abs, so small negative balances are
                        ' also cleared.
                        If Math.Abs(CDbl(.Rows(i)("AmtOwed"))) < 0.01 Then
                            drDataRow("AmtOwed") = 0
                        Else
                            drDataRow("AmtOwed") = CDec(.Rows(i)("AmtOwed"))
                        End If
                    Else
                        ' With no transactions the sum is null, so the balance is recomputed from
                        ' AmtBilled and AmtPaid. Both were just set to 0 in that case, which gives
                        ' 0.
                        drDataRow("AmtOwed") = CDec(drDataRow("AmtBilled")) - CDec(drDataRow("AmtPaid"))
                        If Math.Abs(CDbl(drDataRow("AmtOwed"))) < 0.01 Then
                            drDataRow("AmtOwed") = 0
                        End If
                    End If

                    ' The billed-to-date figures are stored as text of their decimal value, with 0
                    ' when there is no history.
                    If Not IsDBNull(.Rows(i)("ServiceAmtBilledtoDate")) Then
                        drDataRow("ServiceAmtBilledtoDate") = CStr(CDec(.Rows(i)("ServiceAmtBilledtoDate")))
                    Else
                        drDataRow("ServiceAmtBilledtoDate") = 0
                    End If

                    If Not IsDBNull(.Rows(i)("ExpAmtBilledtoDate")) Then
                        drDataRow("ExpAmtBilledtoDate") = CStr(CDec(.Rows(i)("ExpAmtBilledtoDate")))
                    Else
                        drDataRow("ExpAmtBilledtoDate") = 0
                    End If

                    If Not IsDBNull(.Rows(i)("ExtraAmountBilledtoDate")) Then
                        drDataRow("ExtraAmountBilledtoDate") = CStr(CDec(.Rows(i)("ExtraAmountBilledtoDate")))
                    Else
                        drDataRow("ExtraAmountBilledtoDate") = 0
                    End If

                    If Not IsDBNull(.Rows(i)("ExtraTaxAmtBilledtoDate")) Then
                        ' The three extra-related totals go into calc* columns, with the text "0"
                        ' when null.
                        drDataRow("calcExtraTaxAmtBilledToDate") = CStr(CDec(.Rows(i)("ExtraTaxAmtBilledtoDate")))
                    Else
                        drDataRow("calcExtraTaxAmtBilledToDate") = "0"
                    End If

                    If Not IsDBNull(.Rows(i)("ExtraExpAmountBilledtoDate")) Then
                        drDataRow("calcExtraExpAmountBilledToDate") = CStr(CDec(.Rows(i)("ExtraExpAmountBilledtoDate")))
                    Else
                        drDataRow("calcExtraExpAmountBilledToDate") = "0"
                    End If

                    If Not IsDBNull(.Rows(i)("ExtraExpTaxAmtBilledtoDate")) Then
                        drDataRow("calcExtraExpTaxAmtBilledToDate") = CStr(CDec(.Rows(i)("ExtraExpTaxAmtBilledtoDate")))
                    Else
                        drDataRow("calcExtraExpTaxAmtBilledToDate") = "0"
                    End If

                    ' The tax-to-date columns are zeroed first and overwritten only when PTran has
                    ' a non-null sum.
                    drDataRow("ServiceTaxAmtBilledtoDate") = 0
                    drDataRow("ExpTaxAmtBilledToDate") = 0
                    drDataRow("MSTBilledToDate") = 0
                    drDataRow("METBilledToDate") = 0

                    If Not IsDBNull(.Rows(i)("ServiceTaxAmtBilledtoDate")) Then
                        drDataRow("ServiceTaxAmtBilledtoDate") = CStr(CDec(.Rows(i)("ServiceTaxAmtBilledtoDate")))
                    End If

                    If Not IsDBNull(.Rows(i)("ExpTaxAmtBilledToDate")) Then
                        drDataRow("ExpTaxAmtBilledToDate") = CStr(CDec(.Rows(i)("ExpTaxAmtBilledToDate")))
                    End If

                    'MAIN SERVICE/EXPENSE TAX BILLED TO DATE
                    If Not IsDBNull(.Rows(i)("MSTBilledToDate")) Then
                        drDataRow("MSTBilledToDate") = CStr(CDec(.Rows(i)("MSTBilledToDate")))
                    End If
                    If Not IsDBNull(.Rows(i)("METBilledToDate")) Then
                        drDataRow("METBilledToDate") = CStr(CDec(.Rows(i)("METBilledToDate")))
                    End If

                    ' Retainer and Discount start at 0. Only the billing-schedule step sets
                    ' Retainer, and Discount is used only in the percent-complete arithmetic.
                    drDataRow("Retainer") = 0
                    drDataRow("Discount") = 0
                    drDataRow("BillSched") = 0
                    drDataRow("ClientID") = .Rows(i)("ClientID") & ""
                    drDataRow("CliConID") = .Rows(i)("CliConID") & ""
                    drDataRow("ProjMgr") = .Rows(i)("ProjMgr") & ""

                    ' Every row that gets past the skip advances iRowID here as well. A project
                    ' with time entries therefore moves it twice; for the first such project, -1
                    ' becomes 0 and then 1.
                    iRowID = iRowID + 1
                    drDataRow("Row") = iRowID

                    ' RetAvail cannot go below 0. If 1000 was paid and 1200 applied, RetAvail is
                    ' 0; if 1000 was paid and 400 applied, it is 600.
                    If CDbl(drDataRow("RetPaid")) - CDbl(drDataRow("RetApply")) < 0 Then
                        drDataRow("RetAvail") = 0
                    Else
                        drDataRow("RetAvail") = CDbl(drDataRow("RetPaid")) - CDbl(drDataRow("RetApply"))
                    End If
                    ' Retainer payments are taken out of AmtPaid and the balance is recomputed.
                    ' With 1500 paid including a 1000 retainer and 2000 billed, AmtPaid becomes
                    ' 500 and AmtOwed becomes 1500.
                    If drDataRow("RetPaid") <> 0 Then
                        drDataRow("AmtPaid") = CDbl(drDataRow("AmtPaid")) - CDbl(drDataRow("RetPaid"))
                        drDataRow("AmtOwed") = CDbl(drDataRow("AmtBilled")) - CDbl(drDataRow("AmtPaid"))
                    End If

                    ' The starting next-due amount is taxed time plus tax-inclusive expenses.
                    ' Using the traced figures, 1080 + 108 gives 1188, before main taxes.
                    drDataRow("AmtNextDue") = CDbl(drDataRow("AmtBillable")) + CDbl(drDataRow("Exp"))


                    ' An empty contract type skips the recurring logic.
                    If drDataRow("ContractType") <> "" Then

                        ' Only the three recurring contract types replace the time-based amount
                        ' with the project's recurring amount.
                        Select Case CStr(drDataRow("ContractType")).ToUpper
                            Case "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE"
                                Dim dblAmt As Double
                                Dim strProjBillSchedFreq As String

                                ' This reads drProjectInfo without a null check, so a recurring
                                ' project must have its row in dtProject. A blank frequency is
                                ' treated as "Monthly".
                                strProjBillSchedFreq = IIf(drProjectInfo("ProjectBillSchedFreq").ToString.Trim = "", "Monthly", drProjectInfo("ProjectBillSchedFreq").ToString.Trim)

                                ' TDate is the last invoice date in PTran. Projects that have
                                ' never been invoiced skip this check.
                                If Not IsDBNull(dsRetrieveBills.Tables("PTran").Rows(i)("TDate")) Then
                                    ' When SkipAddingProject returns True, GoTo jumps past the
                                    ' recurring recomputation to the label. The project is still
                                    ' processed and may still be added.
                                    If SkipAddingProject(CDate(dsRetrieveBills.Tables("PTran").Rows(i)("TDate").ToString), drDataRow, strProjBillSchedFreq) Then
                                        GoTo ProjectSkiped
                                    End If
                                End If

                                ' A non-null recurring amount marks the row as rule-driven, even
                                ' if that amount is 0.
                                If Not IsDBNull(.Rows(i)("RecurrAmt")) Then
                                    dblAmt = .Rows(i)("RecurrAmt")
                                    drDataRow("HasRules") = "-1"
                                Else
                                    dblAmt = 0
                                End If

                                ' A recurring amount of 0 keeps the time-based figures.
                                If dblAmt <> 0 Then

                                    Dim dblTaxPct As Decimal

                                    ' Recompute Service Amount and Tax amount
                                    If CDec(drDataRow("ServiceAmt")) = 0 Then
                                        ' With no service amount there is no rate to split by, so
                                        ' the whole recurring amount is treated as untaxed.
                                        dblTaxPct = 0
                                    Else
                                        ' The item tax rate is recovered from the earlier split.
                                        ' 80 / 1000 gives 0.08.
                                        dblTaxPct = CDec(drDataRow("ServiceTaxAmt")) / CDec(drDataRow("ServiceAmt"))
                                    End If

                                    ' The recurring amount is treated as tax-inclusive. 540 at
                                    ' 0.08 gives ServiceAmt 500 and ServiceTaxAmt 40.
                                    drDataRow("ServiceAmt") = CStr(dblAmt / CDbl(1 + dblTaxPct))
                                    drDataRow("ServiceTaxAmt") = CStr(dblAmt - CDec(drDataRow("ServiceAmt")))

                                    ' For "RECURRING + EXPENSE", expenses are billed on top of the
                                    ' recurring amount. For the other two types, the recurring
                                    ' amount already covers them.
                                    If UCase(drDataRow("ContractType")) = "RECURRING + EXPENSE" Then
                                        drDataRow("AmtNextDue") = dblAmt + CDbl(drDataRow("Exp"))
                                    Else
                                        drDataRow("AmtNextDue") = dblAmt

                                        ' The expenses are carved out of the recurring amount and
                                        ' the remainder is split again. 540 − 108 = 432 gives
                                        ' ServiceAmt 400 and tax 32.
                                        dblAmt = CStr(dblAmt - CDbl(drDataRow("Exp")))

                                        drDataRow("ServiceAmt") = CStr(dblAmt / CDbl(1 + dblTaxPct))
                                        drDataRow("ServiceTaxAmt") = CStr(dblAmt - CDec(drDataRow("ServiceAmt")))
                                    End If

                                    ' A negative tax means the recurring amount was smaller than
                                    ' the expenses. In that case the tax is zeroed and ServiceAmt
                                    ' takes the net amount; for example, 100 − 108 gives −8.
                                    If CDec(drDataRow("ServiceTaxAmt")) < 0 Then
                                        drDataRow("ServiceTaxAmt") = "0"
                                        drDataRow("ServiceAmt") = dblAmt
                                    End If

                                    Try
                                        ' WUD becomes ServiceAmt over the time-based amount,
                                        ' rounded to No_Decimals. 400 / 1000 gives 0.40 at two
                                        ' decimals.
                                        If Decimal.Parse(CStr(drDataRow("ActualServiceAmt")), NumberStyles.Currency) > 0 Then
                                            drDataRow("WUD") = FormatNumber(Decimal.Parse(CStr(drDataRow("ServiceAmt")), NumberStyles.Currency) / Decimal.Parse(CStr(drDataRow("ActualServiceAmt")), NumberStyles.Currency), Session("No_Decimals"))
                                        Else
                                            drDataRow("WUD") = "1"
                                        End If
                                    Catch ex As Exception
                                        ' Any parse failure in the WUD computation leaves WUD at
                                        ' "1".
                                        drDataRow("WUD") = "1"
                                    End Try
                                End If
' This label is the GoTo target, so it sits at the end of the recurring case.
ProjectSkiped:
                        End Select
                    End If
                End With

                ' These are the bases on which the main service and main expense tax percentages
                ' are applied.
                Dim decsvctax As Decimal
                Dim decexptax As Decimal


                ' With the exclusion flag set, the base is ServiceAmt alone. Otherwise item tax is
                ' included: 1000 + 80 = 1080, which at a MainServiceTax of 5 gives 54.
                If blnUseVendExpenses Then
                    decsvctax = drDataRow("ServiceAmt")
                Else
                    decsvctax = CDec(drDataRow("ServiceAmt")) + CDec(drDataRow("ServiceTaxAmt"))
                End If

                ' The expense base follows the same rule. 100 + 8 = 108 at 5% gives 5.40, while
                ' 100 alone gives 5.
                If blnUseExpenses Then
                    decexptax = drDataRow("ExpAmt")
                Else
                    decexptax = CDec(drDataRow("ExpAmt")) + CDec(drDataRow("ExpTaxAmt"))
                End If

                'Main Service/Expense Tax computation
                Dim decMSTAmt As String = CDec(CDbl(drDataRow("MainServiceTax")) / 100 * decsvctax)
                ' Both tax amounts are held as text. Values under 0.01 in magnitude are set to "0"
                ' before rounding.
                Dim decMETAmt As String = CDec(CDbl(drDataRow("MainExpenseTax")) / 100 * decexptax)
                ' Dropping sub-cent results keeps a tiny tax from being added to AmtNextDue.
                If Math.Abs(CDbl(decMSTAmt)) < 0.01 Then
                    decMSTAmt = "0"
                End If
                If Math.Abs(CDbl(decMETAmt)) < 0.01 Then
                    decMETAmt = "0"
                End If
                ' FormatCurrency rounds to No_Decimals, and CDbl parses the formatted text back in
                ' the current culture.
                decMSTAmt = CDbl(FormatCurrency(decMSTAmt, Session("No_Decimals")))
                decMETAmt = CDbl(FormatCurrency(decMETAmt, Session("No_Decimals")))

                'AmountNextDue = AmountNextDue + MainServiceTaxAmt + MainExpenseTaxAmt
                drDataRow("AmtNextDue") = CDec(drDataRow("AmtNextDue")) + CDec(decMSTAmt) + CDec(decMETAmt)
                ' Both main tax amounts are added to the next-due amount and stored. With the
                ' figures above, 1188 + 54 + 5.40 gives 1247.40.
                drDataRow("MainServiceTaxAmt") = CDbl(FormatCurrency(decMSTAmt, Session("No_Decimals")))
                drDataRow("MainExpenseTaxAmt") = CDbl(FormatCurrency(decMETAmt, Session("No_Decimals")))

                ' No Billing Schedule

                drDataRow("BillSched") = 0
                ' The billing-schedule arrays live in session and are parallel. Index k in each
                ' array describes the same schedule entry, and fi_BillSchedCount gives how many
                ' entries to scan.
                If fi_BillSchedCount > 0 Then
                    Dim iCountbs As Short

                    ' The six arrays are cast from session on each pass. All must hold at least
                    ' fi_BillSchedCount elements.
                    Dim BSDInclExp() As Short = CType(Session("BR_BSDInclExp"), Short())
                    Dim BillSchedProjectIDArr() As String = CType(Session("BR_BillSchedProjects"), String())
                    Dim BSRetainer() As String = CType(Session("BR_BSRetainer"), String())
                    Dim BSAmount() As String = CType(Session("BR_BillSchedAmount"), String())
                    Dim BSDCounterReal() As Guid = CType(Session("BR_BSDCounterReal"), Guid())
                    Dim BSDInclExtra() As Short = CType(Session("BR_BSDInclExtra"), Short())

                    ' Only the first entry matching the project is used, because Exit For ends the
                    ' scan.
                    For iCountbs = 0 To fi_BillSchedCount - 1

                        ' The comparison uses the ProjectID already stored in the row.
                        If BillSchedProjectIDArr(iCountbs) = drDataRow("ProjectID") Then


                            ' A matching schedule entry makes the row rule-driven, which exempts
                            ' it from percent-complete billing and the minimum-amount test.
                            drDataRow("HasRules") = "-1"
                            drDataRow("BillSched") = True

                            ' The retainer requested by the schedule is compared with what is
                            ' available at project and client level together.
                            If Convert.ToDecimal(BSRetainer(iCountbs)) > (Convert.ToDecimal(drDataRow("RetAvail")) + Convert.ToDecimal(drDataRow("ClientRetAvail"))) Then
                                ' Only the available retainer is applied. For example, if 500 is
                                ' requested but only 200 + 100 is available, Retainer becomes 300.
                                drDataRow("Retainer") = CDbl(Convert.ToDecimal(drDataRow("RetAvail"))) + (CDbl(Convert.ToDecimal(drDataRow("ClientRetAvail")).ToString))
                                ' The shortfall is billed on top of the scheduled amount. With a
                                ' scheduled 1000 and a 200 shortfall, AmtNextDue becomes 1200,
                                ' replacing the earlier figure together with its main taxes.
                                drDataRow("AmtNextDue") = Convert.ToString(Convert.ToDecimal(BSAmount(iCountbs)) + (Convert.ToDecimal(BSRetainer(iCountbs)) - Convert.ToDecimal(drDataRow("Retainer"))))

                            Else
                                ' When enough retainer is available, the requested retainer is
                                ' used as is and AmtNextDue is the scheduled amount.
                                drDataRow("Retainer") = BSRetainer(iCountbs)
                                drDataRow("AmtNextDue") = CDec(BSAmount(iCountbs))
                            End If
                            ' The matched entry's GUID is stored on the row.
                            drDataRow("BSDCounter") = BSDCounterReal(iCountbs)

                            ' A value of -1 means the scheduled amount already includes expenses.
                            ' Any other value adds the tax-inclusive Exp.
                            If BSDInclExp(iCountbs) = -1 Then
                                'do nothing
                            Else
                                ' For example, 1200 plus an Exp of 108 gives 1308.
                                drDataRow("AmtNextDue") = CDbl(drDataRow("AmtNextDue")) + CDbl(drDataRow("Exp"))
                            End If


                            If BSDInclExtra(iCountbs) = -1 Then
                                'do nothing
                            Else
                                ' not included in the Billing Schedule, so If there is any extra time add to the next amount due.
                                strSQL = "SELECT SUM((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                                ' When the schedule excludes extra work, the taxed extra time for
                                ' this project in the date range is looked up separately. This
                                ' query is not limited by strFilter or employee control.
                                strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))) AS AmtXtraBillable "
                                strSQL = strSQL & "FROM TimeEntry "
                                ' As in the main time query, the provider affects only the date
                                ' literal.
                                Select Case CStr(Session("gs_DataProvider")).ToUpper

                                    Case "SQL"
                                        strSQL = strSQL & "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.TEBill)=-1)  AND ((TimeEntry.TEXtraWork)=-1) AND "
                                    Case Else
                                        strSQL = strSQL & "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.TEBill)=-1)  AND ((TimeEntry.TEXtraWork)=-1) AND "
                                End Select

                                Select Case CStr(Session("gs_DataProvider")).ToUpper

                                    Case "SQL"
                                        strSQL = strSQL & "((TimeEntry.TEDate) Between '" & strFromDate & "' And '" & strToDate & "') AND "
                                    Case Else
                                        strSQL = strSQL & "((TimeEntry.TEDate) Between #" & strFromDate & "# And #" & strToDate & "#) AND "
                                End Select

                                ' The project ID is taken from the row, with its quotes doubled.
                                strSQL = strSQL & " TimeEntry.ProjectID = '" & drDataRow("ProjectID").ToString.Replace("'", "''") & "' "

                                Select Case CStr(Session("gs_DataProvider")).ToUpper
                                    Case "SQL"
                                        strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
                                    Case Else
                                        strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
                                End Select

                                Dim dbAmtXtra As String = "0"

                                ' The query runs once for each scheduled project that excludes
                                ' extra work.
                                dbAmtXtra = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                                ' A null sum comes back as blank text and is treated as 0.
                                If dbAmtXtra = "" Then dbAmtXtra = "0"

                                ' Only a positive extra amount is added to AmtNextDue.
                                If CDbl(dbAmtXtra) > 0 Then
                                    drDataRow("AmtNextDue") = CDbl(drDataRow("AmtNextDue")) + CDbl(dbAmtXtra)
                                End If

                            End If

                            ' The service split below uses the rate implied by the current
                            ' ServiceAmt and ServiceTaxAmt.
                            Dim dblTaxPct As Double

                            ' Recompute Service Amount and Tax amount
                            Dim amtNextWoExp As Double = CDbl(drDataRow("AmtNextDue")) - CDbl(drDataRow("Exp")) + CDbl(drDataRow("Retainer"))
                            ' Expenses are removed and the applied retainer is added back, so the
                            ' split covers the gross service portion. For example, 1308 − 108 +
                            ' 300 gives 1500.
                            If CDbl(drDataRow("ServiceAmt")) <> 0 Then
                                dblTaxPct = CDbl(drDataRow("ServiceTaxAmt")) / CDbl(drDataRow("ServiceAmt"))
                            Else
                                dblTaxPct = 0.0
                            End If

                            ' The portion is treated as tax-inclusive. 1500 at 0.08 gives a tax of
                            ' 1500 − 1388.89 = 111.11.
                            drDataRow("ServiceTaxAmt") = CStr(amtNextWoExp - (amtNextWoExp / (1 + dblTaxPct)))
                            ' ServiceAmt is the remainder, 1388.89 in that example.
                            drDataRow("ServiceAmt") = CStr(amtNextWoExp - CDbl(drDataRow("ServiceTaxAmt")))
                            ' A null ActualServiceAmt would make the Decimal.Parse below fail, so
                            ' it is set to 0.
                            If IsDBNull(drDataRow("ActualServiceAmt")) Then
                                drDataRow("ActualServiceAmt") = 0
                            End If
                            ' WUD is recomputed against the time-based amount, or reset to "1"
                            ' when there was no time.
                            If Decimal.Parse(CStr(drDataRow("ActualServiceAmt")), NumberStyles.Currency) > 0 Then
                                drDataRow("WUD") = FormatNumber(Decimal.Parse(CStr(drDataRow("ServiceAmt")), NumberStyles.Currency) / Decimal.Parse(CStr(drDataRow("ActualServiceAmt")), NumberStyles.Currency), Session("No_Decimals"))
                            Else
                                drDataRow("WUD") = "1"
                            End If

                            ' The main service tax is recomputed on the new service total. 1500 at
                            ' 5% gives 75.
                            drDataRow("MainServiceTaxAmt") = CStr((CDbl(drDataRow("ServiceTaxAmt")) + CDbl(drDataRow("ServiceAmt"))) * (CDbl(drDataRow("MainServiceTax")) / 100))
                            drDataRow("MainServiceTaxAmt") = CDbl(FormatCurrency(drDataRow("MainServiceTaxAmt"), Session("No_Decimals")))
                            ' The main expense tax amount is kept from before and only rounded
                            ' again.
                            drDataRow("MainExpenseTaxAmt") = CDbl(FormatCurrency(drDataRow("MainExpenseTaxAmt"), Session("No_Decimals")))
                            'add two taxes above to AMT next Due
                            drDataRow("AmtNextDue") = CDbl(drDataRow("AmtNextDue")) + CDbl(drDataRow("MainServiceTaxAmt")) + CDbl(drDataRow("MainExpenseTaxAmt"))
                            ' Both main taxes are now added to the scheduled amount.
                            Exit For
                        End If

                    Next
                End If

                ' Sub-cent service and expense amounts and taxes are zeroed so that the later
                ' arithmetic and display show no fractional remainders.
                If Math.Abs(CDbl(drDataRow("ServiceAmt"))) < 0.01 Then
                    drDataRow("ServiceAmt") = 0
                End If
                If Math.Abs(CDbl(drDataRow("ExpAmt"))) < 0.01 Then
                    drDataRow("ExpAmt") = 0
                End If
                If Math.Abs(CDbl(drDataRow("ServiceTaxAmt"))) < 0.01 Then
                    drDataRow("ServiceTaxAmt") = 0

                End If
                If Math.Abs(CDbl(drDataRow("ExpTaxAmt"))) < 0.01 Then
                    drDataRow("ExpTaxAmt") = 0
                End If
                ' The invoice date is today's date as short-date text.
                drDataRow("InvDate") = Format(Now, "Short Date")


                ' Limit the main service and expense taxes to their ceilings
                Dim dblMSTCeil As Double = 0
                ' A blank ceiling box leaves its ceiling at 0, and a ceiling of 0 means no limit.
                Dim dblMETCeil As Double = 0

                ' The box text is converted by gf_ConvertUSNumToGlobalDecimal before use as a
                ' number.
                If txtMSTCeil.Text <> "" Then
                    dblMSTCeil = gf_ConvertUSNumToGlobalDecimal(txtMSTCeil.Text)
                End If

                If txtMETCeil.Text <> "" Then
                    dblMETCeil = gf_ConvertUSNumToGlobalDecimal(txtMETCeil.Text)
                End If

                ' The ceiling is applied only when it is positive.
                If CDec(dblMSTCeil) > 0 Then
                    ' Any excess over the ceiling is taken off AmtNextDue. A tax of 54 with a
                    ' ceiling of 40 lowers AmtNextDue by 14 and stores a tax of 40.
                    If Convert.ToDecimal(drDataRow("MainServiceTaxAmt")) > CDec(dblMSTCeil) Then
                        drDataRow("AmtNextDue") = (Convert.ToDecimal(drDataRow("AmtNextDue")) - Convert.ToDecimal(drDataRow("MainServiceTaxAmt")) + CDec(dblMSTCeil)).ToString
                        drDataRow("MainServiceTaxAmt") = dblMSTCeil
                    End If
                End If


                ' The expense ceiling caps MainExpenseTaxAmt and lowers AmtNextDue in the same
                ' way.
                If CDec(dblMETCeil) > 0 Then
                    If Convert.ToDecimal(drDataRow("MainExpenseTaxAmt")) > CDec(dblMETCeil) Then
                        drDataRow("AmtNextDue") = (Convert.ToDecimal(drDataRow("AmtNextDue")) - Convert.ToDecimal(drDataRow("MainExpenseTaxAmt")) + CDec(dblMETCeil)).ToString
                        drDataRow("MainExpenseTaxAmt") = dblMETCeil
                    End If
                End If

                ' Fixed fee and retainage

                Try

                    ' The project row is looked up again, this time by the ProjectID now stored in
                    ' the row.
                    Dim drProjectInfo As DataRow = Nothing
                    Dim foundRowsProj() As DataRow
                    ' A missing project row leaves FixedFee at its initial 0. The main-tax and
                    ' retainage steps that follow still run.
                    foundRowsProj = dtProject.Select("ProjectID='" & drDataRow("ProjectID").ToString.Replace("'", "''") & "'")
                    If Not foundRowsProj Is Nothing Then
                        If foundRowsProj.Length > 0 Then
                            drProjectInfo = foundRowsProj(0)
                        End If
                    End If

                    If Not drProjectInfo Is Nothing Then
                        ' FixedFee is recomputed on each pass and stays "0" when ProjectConAmt is
                        ' blank or the contract type is neither cost-plus type.
                        drDataRow("FixedFee") = "0"

                        ' A blank contract amount skips the fixed-fee calculation.
                        If drProjectInfo("ProjectConAmt").ToString.Trim <> "" Then
                            ' The fee rate is carried as text and parsed back with
                            ' NumberStyles.Currency below.
                            Dim dblFixedFeePercentage As String = "0"

                            ' Determine How much to bill out as the FixedFee 
                            If drProjectInfo("ProjectConType").ToString.Trim.ToUpper = "COST + FIXED FEE" AndAlso Decimal.Parse(CStr(drProjectInfo("ProjectConAmt")), NumberStyles.Currency) <> 0 Then
                                ' For cost plus fixed fee, the rate is the fee over the contract
                                ' amount. A fee of 5000 on 50000 gives 0.1. A contract amount of 0
                                ' is excluded to avoid division by zero.
                                dblFixedFeePercentage = Decimal.Parse(CStr(drProjectInfo("FixedFee")), NumberStyles.Currency) / Decimal.Parse(CStr(drProjectInfo("ProjectConAmt")), NumberStyles.Currency)
                            ElseIf (drProjectInfo("ProjectConType").ToString.Trim.ToUpper = "COST + PERCENTAGE") AndAlso (drProjectInfo("FixedFeePercentage").ToString.Trim <> "") Then
                                ' For cost plus percentage, the stored percentage is divided by
                                ' 100, so 12 becomes 0.12. The fee then applies the rate to
                                ' service plus service tax, and also to expense plus expense tax
                                ' when ExpPartofContract is -1: 1188 × 0.1 gives 118.80, versus
                                ' 1080 × 0.1 = 108 without expenses.
                                dblFixedFeePercentage = (Decimal.Parse(drProjectInfo("FixedFeePercentage").ToString, NumberStyles.Currency) / 100)
                            End If

                            ' Determine what to bill for fixed fee (i.e. Fixed Fee$, Cost + (%*Hr+ServTax+ExpTax) ...)
                            If drProjectInfo("ExpPartofContract") = "-1" Then
                                'Service Amount and Tax + Expense Amount and Tax
                                drDataRow("FixedFee") = (Decimal.Parse(CStr(drDataRow("ServiceAmt")), NumberStyles.Currency) + Decimal.Parse(CStr(drDataRow("ServiceTaxAmt")), NumberStyles.Currency) + Decimal.Parse(CStr(drDataRow("ExpAmt")), NumberStyles.Currency) + Decimal.Parse(CStr(drDataRow("ExpTaxAmt")), NumberStyles.Currency)) * Decimal.Parse(dblFixedFeePercentage, NumberStyles.Currency)
                            Else
                                'Service Amount and Tax 
                                drDataRow("FixedFee") = (Decimal.Parse(CStr(drDataRow("ServiceAmt")), NumberStyles.Currency) + Decimal.Parse(CStr(drDataRow("ServiceTaxAmt")), NumberStyles.Currency)) * Decimal.Parse(dblFixedFeePercentage, NumberStyles.Currency)
                            End If

                            ' A Cost + Fixed Fee project never bills more than its fixed fee
                            If drProjectInfo("ProjectConType").ToString.Trim.ToUpper = "COST + FIXED FEE" AndAlso (Decimal.Parse(CStr(drDataRow("FixedFee")), NumberStyles.Currency) > Decimal.Parse(CStr(drProjectInfo("FixedFee")), NumberStyles.Currency)) Then
                                ' For example, a computed 118.80 against a project fixed fee of
                                ' 100 is cut to 100.
                                drDataRow("FixedFee") = drProjectInfo("FixedFee")
                            End If
                        End If
                    End If
                    'Main service tax on the fixed fee
                    decMSTAmt = CStr(CDec(CDbl(drDataRow("MainServiceTax")) / 100 * CDbl(Decimal.Parse(drDataRow("FixedFee").ToString, NumberStyles.Currency))))
                    ' The main service tax on the fee is added to the stored tax and to
                    ' AmtNextDue, together with the fee. A fee of 108 at 5% adds 5.40 of tax.
                    drDataRow("MainServiceTaxAmt") = Double.Parse(CStr(drDataRow("MainServiceTaxAmt"))) + CDbl(decMSTAmt)
                    'AmountNextDue = AmountNextDue + FixedFee + main service tax on the fixed fee
                    drDataRow("AmtNextDue") = CDbl(Decimal.Parse(drDataRow("AmtNextDue").ToString, NumberStyles.Currency) + Decimal.Parse(drDataRow("FixedFee").ToString, NumberStyles.Currency)) + CDbl(decMSTAmt)

                    'Retainage, limited by the maximum retainage amount
                    Dim sMaxRet As String = If(drProjectInfo Is Nothing, "", drProjectInfo("MaxRetainageAmt").ToString)
                    ' This is the retainage already billed for the project, taken from the current
                    ' PTran row. A null value becomes blank text and is then treated as "0".
                    Dim sRetBilled As String = dsRetrieveBills.Tables("PTran").Rows(i)("RetainageAmountToDate").ToString

                    ' A blank maximum retainage becomes 0, which the test below treats as
                    ' unlimited.
                    If sMaxRet.Trim = "" Then sMaxRet = "0"
                    If sRetBilled.Trim = "" Then sRetBilled = "0"

                    ' A missing project row or a blank retainage percentage gives 0% retainage.
                    Dim sRetPct As String = If(drProjectInfo Is Nothing, "", drProjectInfo("RetainagePercent").ToString)
                    If sRetPct.Trim = "" Then
                        sRetPct = "0"
                    End If

                    ' Retainage is the percentage of the current AmtNextDue. 10% of 2000 gives
                    ' 200.
                    Dim decRet As Decimal = Decimal.Parse(CStr((Decimal.Parse(sRetPct, NumberStyles.Currency) / 100) * drDataRow("AmtNextDue")), NumberStyles.Currency)

                    ' Full retainage is kept when there is no maximum, or when adding it keeps the
                    ' billed total within the maximum.
                    If Decimal.Parse(sMaxRet, NumberStyles.Currency) = 0 OrElse _
                        (decRet + Decimal.Parse(sRetBilled, NumberStyles.Currency) <= Decimal.Parse(sMaxRet, NumberStyles.Currency)) Then
                        ' For example, 200 fits when the maximum is 1000 and 700 has already been
                        ' billed.
                        drDataRow("Retainage") = decRet
                    Else
                        ' Otherwise only the remaining room is used. With a maximum of 1000 and
                        ' 900 already billed, Retainage is 100.
                        drDataRow("Retainage") = CDbl(sMaxRet) - CDbl(Decimal.Parse(sRetBilled, NumberStyles.Currency))
                    End If
                    ' RetainageAmount records the amount billed to date, not the new retainage.
                    drDataRow("RetainageAmount") = sRetBilled
                    drProjectInfo = Nothing

                Catch ex As Exception

                End Try

                ' AmtNextDue and ExpAmt are rounded to No_Decimals before the fee is merged and
                ' the percent-complete rule runs.
                drDataRow("AmtNextDue") = Math.Round(CDbl(drDataRow("AmtNextDue")), Session("No_Decimals"))
                drDataRow("ExpAmt") = Math.Round(CDbl(drDataRow("ExpAmt")), Session("No_Decimals"))

                If drDataRow("ServiceAmt").ToString <> "" Then
                    ' The fixed fee is folded into ServiceAmt. A blank fee counts as 0.
                    drDataRow("ServiceAmt") = Decimal.Parse(CStr(drDataRow("ServiceAmt")), NumberStyles.Currency) + Decimal.Parse(CStr(IIf(drDataRow("FixedFee").ToString = "", 0, drDataRow("FixedFee").ToString)), NumberStyles.Currency)
                End If

                ' Percent-complete billing applies only when the box is ticked and the row is not
                ' rule-driven. A HasRules of "-1" converts to True, which excludes the row.
                If chkUsePercent.Checked And Not Convert.ToBoolean(Convert.ToInt32(drDataRow("HasRules"))) Then
                    Dim iPerc As Integer
                    Dim decPercAmt As Decimal

                    Try
                        ' CInt rounds the stored percentage to a whole number. Text that cannot be
                        ' converted jumps to the empty Catch, leaving the row as it is.
                        iPerc = CInt(drDataRow("PercentComplete"))

                        'Do not include extra when calculating percent complete
                        decPercAmt = (iPerc / 100) * CDbl(Convert.ToDecimal(drDataRow("ContractAmount"))) - _
                                    CDbl(Convert.ToDecimal(drDataRow("ServiceAmtBilledtoDate")) - _
                                    Convert.ToDecimal(drDataRow("Exp")) - _
                                    Convert.ToDecimal(drDataRow("ExtraAmount")))

                        ' The amount due is the completed share of the contract minus service
                        ' billed to date, net of Exp and ExtraAmount. For example, 40% of 50000 =
                        ' 20000, less 15000 − 108 − 0, gives 5108. A result of zero or less leaves
                        ' the row unchanged.
                        If decPercAmt > 0 Then

                            ' This value is captured but not read later in this block.
                            Dim decActualServiceAmt As Decimal = Decimal.Parse(CStr(drDataRow("ServiceAmt")), NumberStyles.Currency)

                            ' When the session setting is True, the percent-complete amount is
                            ' treated as already including the main taxes. The taxes are then
                            ' split out of it rather than added on top.
                            If Session("BR_INCLUDE_TAX_ON_INVOICE") = True Then
                                ' AmtNextDue becomes the percent-complete amount itself. The main
                                ' taxes below only split it into parts.
                                drDataRow("AmtNextDue") = decPercAmt

                                'Compute post tax amount (AmtNextDue)	
                                Dim decPreTaxAmt As Decimal = decPercAmt + Convert.ToDecimal(drDataRow("Retainer")) _
                                    + Convert.ToDecimal(drDataRow("Discount"))

                                'Compute expense components 
                                Dim decPreExpAmt As Decimal = Convert.ToDecimal(drDataRow("ExpAmt")) + _
                                    Convert.ToDecimal(drDataRow("ExpTaxAmt"))
                                ' Expenses keep their item tax and get the main expense tax on
                                ' top. 108 at 5% gives 113.40, an expense tax of 5.40.
                                Dim decPostExpAmt As Decimal = decPreExpAmt + (decPreExpAmt * _
                                    (Convert.ToDecimal(drDataRow("MainExpenseTax")) / 100))

                                ' When a positive ceiling is exceeded, the expense tax is cut to
                                ' the ceiling and the taxed expense total is reduced to match.
                                Dim decExpenseTax As Decimal = decPostExpAmt - decPreExpAmt
                                If CDec(dblMETCeil) > 0 Then
                                    If decExpenseTax > CDec(dblMETCeil) Then
                                        decPostExpAmt = decPostExpAmt - decExpenseTax + CDec(dblMETCeil)
                                        decExpenseTax = CDec(dblMETCeil)
                                    End If
                                End If

                                'Compute service components 
                                Dim decPreSvcAmt As Decimal = decPreTaxAmt - decPostExpAmt
                                ' The service share is what remains after expenses, with the main
                                ' service tax backed out. 5108 − 113.40 = 4994.60, and 4994.60 /
                                ' 1.05 gives 4756.76.
                                Dim decPostSvcAmt As Decimal = decPreSvcAmt / (1 + Convert.ToDecimal(drDataRow("MainServiceTax")) / 100)

                                ' The backed-out tax is the difference, 237.84 in this example.
                                Dim decMainServiceTax As Decimal = decPreSvcAmt - decPostSvcAmt

                                If CDec(dblMSTCeil) > 0 Then
                                    If decMainServiceTax > CDec(dblMSTCeil) Then
                                        ' When the tax exceeds a positive ceiling, the excess
                                        ' moves into the service amount, so the total stays fixed.
                                        decPostSvcAmt = decPostSvcAmt + (decMainServiceTax - CDec(dblMSTCeil))
                                        decMainServiceTax = CDec(dblMSTCeil)
                                    End If
                                End If


                                ' Assign Main Expenseand Main Service Tax Amts to the datarow
                                drDataRow("MainExpenseTaxAmt") = decExpenseTax.ToString
                                ' Both main taxes are stored as plain decimal text, then formatted
                                ' after the service split.
                                drDataRow("MainServiceTaxAmt") = decMainServiceTax.ToString

                                Dim decSSTPct As Double

                                If CDbl(drDataRow("ServiceAmt")) < 0.01 Then
                                    'Service tax might not exist.
                                    decSSTPct = 1
                                Else
                                    ' The ratio of taxed to untaxed service is 1080 / 1000 = 1.08.
                                    ' When ServiceAmt is under 0.01, a ratio of 1 is used instead.
                                    decSSTPct = (Convert.ToDecimal(drDataRow("ServiceAmt")) + Convert.ToDecimal(drDataRow("ServiceTaxAmt"))) / Convert.ToDecimal(drDataRow("ServiceAmt"))
                                End If
                                'Compute Service amount and taxes excluding Main ST and ET
                                Dim decSvcTotal As Decimal = decPreTaxAmt - (Convert.ToDecimal(drDataRow("ExpAmt")) + _
                                        Convert.ToDecimal(drDataRow("ExpTaxAmt")) + Convert.ToDecimal(drDataRow("MainServiceTaxAmt")) + _
                                        Convert.ToDecimal(drDataRow("MainExpenseTaxAmt")))

                                ' The service total is the gross amount less expenses, expense tax
                                ' and both main taxes. Dividing by the ratio separates the item
                                ' tax.
                                drDataRow("ServiceAmt") = Convert.ToString(CDbl(decSvcTotal) / decSSTPct)
                                ' The service tax is the remainder of that total after ServiceAmt.
                                drDataRow("ServiceTaxAmt") = Convert.ToString(decSvcTotal - Convert.ToDecimal(drDataRow("ServiceAmt")))


                                ' FormatNumber rounds both main taxes to No_Decimals and stores
                                ' them as formatted text.
                                drDataRow("MainExpenseTaxAmt") = FormatNumber((drDataRow("MainExpenseTaxAmt")), Session("No_Decimals"))
                                drDataRow("MainServiceTaxAmt") = FormatNumber((drDataRow("MainServiceTaxAmt")), Session("No_Decimals"))
                            Else
                                'Compute post tax amount (AmtNextDue)	
                                Dim decPreTaxAmt As Decimal = decPercAmt + Convert.ToDecimal(drDataRow("Retainer")) _
                                    + Convert.ToDecimal(drDataRow("Discount"))

                                'Compute expense components 
                                Dim decPreExpAmt As Decimal = Convert.ToDecimal(drDataRow("ExpAmt")) + _
                                    Convert.ToDecimal(drDataRow("ExpTaxAmt"))
                                ' In this branch the main taxes are added on top of the
                                ' percent-complete amount. The expense tax is 5% of 108, which is
                                ' 5.40.
                                Dim decPostExpAmt As Decimal = decPreExpAmt + (decPreExpAmt * _
                                    (Convert.ToDecimal(drDataRow("MainExpenseTax")) / 100))
                                Dim decExpenseTax As Decimal = decPostExpAmt - decPreExpAmt

                                'Compute service components 
                                Dim decPreSvcAmt As Decimal = decPreTaxAmt - decPreExpAmt
                                ' The service part is the amount less untaxed-by-main expenses.
                                ' 5108 − 108 = 5000, and 5% gives a main service tax of 250.
                                Dim decPostSvcAmt As Decimal = decPreSvcAmt + (decPreSvcAmt * _
                                    (Convert.ToDecimal(drDataRow("MainServiceTax")) / 100))
                                Dim decMainServiceTax As Decimal = decPostSvcAmt - decPreSvcAmt

                                ' Here the ceilings only cap each tax. The service and expense
                                ' parts are not adjusted.
                                If CDec(dblMSTCeil) > 0 Then
                                    If decMainServiceTax > CDec(dblMSTCeil) Then _
                                           decMainServiceTax = CDec(dblMSTCeil)
                                End If

                                If CDec(dblMETCeil) > 0 Then
                                    If decExpenseTax > CDec(dblMETCeil) Then _
                                           decExpenseTax = CDec(dblMETCeil)
                                End If
                                ' Both tax amounts are stored as text formatted to No_Decimals.
                                drDataRow("MainExpenseTaxAmt") = FormatNumber(decExpenseTax, Session("No_Decimals"))
                                drDataRow("MainServiceTaxAmt") = FormatNumber(decMainServiceTax, Session("No_Decimals"))

                                ' The next-due amount is the percent-complete amount plus both
                                ' main taxes. With the figures above, 5108 + 5.40 + 250 gives
                                ' 5363.40.
                                drDataRow("AmtNextDue") = FormatNumber(decPercAmt + decExpenseTax + decMainServiceTax, Session("No_Decimals"))

                                Dim decSSTPct As Double

                                ' The ratio is computed as in the other branch: 1 when ServiceAmt
                                ' is under 0.01.
                                If CDbl(drDataRow("ServiceAmt")) < 0.01 Then
                                    'Service tax might not exist.
                                    decSSTPct = 1

                                Else
                                    decSSTPct = (Convert.ToDecimal(drDataRow("ServiceAmt")) + Convert.ToDecimal(drDataRow("ServiceTaxAmt"))) / Convert.ToDecimal(drDataRow("ServiceAmt"))
                                End If

                                ' The service part is split by the ratio. 5000 / 1.08 gives
                                ' 4629.63, and the remaining 370.37 is service tax.
                                drDataRow("ServiceAmt") = Convert.ToString(CDbl(decPreSvcAmt) / decSSTPct)
                                drDataRow("ServiceTaxAmt") = Convert.ToString(decPreSvcAmt - Convert.ToDecimal(drDataRow("ServiceAmt")))

                            End If

                            ' WUD is recomputed against the time-based service amount after the
                            ' percent-complete split.
                            If Decimal.Parse(CStr(drDataRow("ActualServiceAmt")), NumberStyles.Currency) > 0 Then
                                drDataRow("WUD") = FormatNumber(Decimal.Parse(CStr(drDataRow("ServiceAmt")), NumberStyles.Currency) / Decimal.Parse(CStr(drDataRow("ActualServiceAmt")), NumberStyles.Currency), Session("No_Decimals"))
                            Else
                                drDataRow("WUD") = "1"
                            End If

                        End If
                    Catch
                    End Try
                End If

                ' ServiceAmt is rounded last, after the fee and percent-complete steps that may
                ' have changed it.
                drDataRow("ServiceAmt") = Math.Round(CDbl(drDataRow("ServiceAmt")), Session("No_Decimals"))
                ' TaxAmt is the sum of the two main taxes. Item taxes are not included.
                drDataRow("TaxAmt") = Double.Parse(CStr(drDataRow("MainServiceTaxAmt"))) + Double.Parse(CStr(drDataRow("MainExpenseTaxAmt")))

                ' Set the minimum amount to bill

                If txtminBillAmt.Text.Trim = "" Then
                    ' A blank minimum is written back to the box as "0", so later passes read a
                    ' number.
                    txtminBillAmt.Text = "0"
                End If
                'this is the new amount that you will skip for, because the billing schedule is not setup.

                If (Convert.ToDecimal(drDataRow("AmtNextDue")) < Decimal.Parse(gf_ConvertUSNumToGlobalDecimal(txtminBillAmt.Text.Trim), NumberStyles.Currency)) _
                And (drDataRow("HasRules").Trim <> "-1") And _
                intProjSelectionFlag <> -1 Then

                Else
                    ' Rows are added unless all three conditions hold: AmtNextDue is below the
                    ' minimum, the row is not rule-driven, and SelectionFlag is not -1. For
                    ' example, with a minimum of 100 and an amount of 50, a project with flag 0 is
                    ' dropped and one with flag -1 is kept. Added rows are completed by
                    ' fp_GetOtherValues.
                    fiGridRowCount = fiGridRowCount + 1
                    ' Add remaining values to the Project data table row.
                    fp_GetOtherValues(drDataRow, drDataRow("ProjectID").ToString)

                    ' Add the project data table row to the Project data table.
                    _billReviewTable.Rows.Add(drDataRow)
                End If
            Next

        Catch ex As Exception
            ' An exception ends the loop. Rows already added stay in _billReviewTable, and the
            ' error goes to fp_ExceptionHandler.
            fp_ExceptionHandler(ex)
        Finally
            ' When no project produced a custom invoice number, the label shows the session's
            ' LastInvNum.
            If lblInvNum.Text.Trim = "" Then
                lblInvNum.Text = Session.Item("LastInvNum").ToString
            End If
            ' The command, the adapter and the fetch DataSet are disposed after every call,
            ' whether it succeeded or failed.
            cmdCommand.Dispose()
            dsDataAdapter.Dispose()
            dsRetrieveBills.Dispose()
        End Try
    End Sub

#End Region

End Class
