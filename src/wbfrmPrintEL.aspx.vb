Imports System.Web.UI
Imports System.Data.OleDb
Imports WebSuite.GeneralProcedures

''' <summary>
''' Page that prints the expense-log report for one employee, vendor or project. Page_Load builds
''' the header and the first grid on the first request, and gridELPrint_SortCommand rebuilds the
''' same grid in a new order. Both read their filter, sort and format settings from Session, and
''' both add a totals row after the data rows.
''' </summary>
Public Class wbfrmPrintEL
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs only on the first request; a postback leaves the grid as the sort handler or view state
    ''' left it. The company header, the ID label, the grid rows and the two totals are all built
    ''' from Session values.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strViewBy As String = Session("ViewBy")
        Dim strESCustonLabel As String = Session("gs_Employee_CusLabels_0")
        Dim strPSCustonLabel As String = Session("gs_Project_CusLabels_0")
        Dim VNDRCustonLabel As String = Session("VNDRCustonLabel")
        Dim ls_EmpFilter As String = ""

        ' Each comma in the shared number format becomes a period before the format is put inside
        ' the non-SQL FORMAT() calls below.
        Dim ls_GlobalNumericFormat As String = gs_NumberFormat.Replace(",", ".")

        If Not Page.IsPostBack Then
            Try
                Dim strSource As String = Request.QueryString("Source")
                ' A request from the simple list copies that list's filter into EL_Where, so the
                ' rows, both totals and any later sort use the same filter.
                If strSource = "SimpleEL" Then
                    Session("EL_Where") = Session("ELST_Where")
                End If
                ' The source is passed through EncodeJsString so that any character except an
                ' ASCII letter or digit cannot end the quoted JavaScript argument in the link's
                ' href.
                Me.lnkShowMemos.Attributes.Add("href", "javascript:PrintELReport('" + EncodeJsString(strSource) + "')")
                lblCoName.Text = Session("gs_CoName")
                lblAddress.Text = Session("gs_CoAddress")
                lblCity.Text = Session("gs_CoCity") & ", " & Session("gs_CoState") & " " & Session("gs_CoZip")
                ' Appending "" turns a missing phone value into an empty string, so the line is
                ' left out. Otherwise the digits are formatted by the pattern, for example
                ' 1234567890 becomes "(123)-456-7890".
                If Trim(Session("gs_CoPhone") & "") <> "" Then
                    lblPhone.Text = "Tel: " & Format(CType(Session("gs_CoPhone"), Double), "(###)-###-####")
                End If
                If Trim(Session("gs_CoFax") & "") <> "" Then
                    lblFax.Text = "Fax " & Format(CType(Session("gs_CoFax"), Double), "(###)-###-####")
                End If

                lblPrintedOn.Text = "Printed on: " & Today()

                lblID.Text = Session("ItemID")
                Dim strSQLstring As String
                Dim strSQLstring2 As String
                ' When the view is by employee or vendor, the report is keyed by that person, so
                ' the header shows the employee's name next to the ID and the grid's ID column
                ' lists projects. Any other view is treated as a project view.
                If strViewBy = strESCustonLabel Or strViewBy = VNDRCustonLabel Then
                    strSQLstring = "SELECT EmpFName + ' ' + EmpLName as ID FROM Employee WHERE EmployeeID='" & Replace(lblID.Text, "'", "''") & "'"
                    strSQLstring2 = gf_ExecuteQueryScalar(strSQLstring, Session("cnGlobal"))
                    lblID.Text = Session("ItemID") & " " & strSQLstring2
                    If strViewBy = VNDRCustonLabel Then
                        lblEmpProj.Text = VNDRCustonLabel
                        lblReportTitle.Text = VNDRCustonLabel & " Expense Records"
                    Else
                        lblEmpProj.Text = strESCustonLabel
                        lblReportTitle.Text = strESCustonLabel & " Expense Records"
                    End If
                Else
                    lblProjName.Visible = True
                    lblProjName.Text = strPSCustonLabel & " Name"
                    lblProjNameText.Visible = True
                    lblEmpProj.Text = strPSCustonLabel
                    lblReportTitle.Text = strPSCustonLabel & " Expense Records"
                    ' If the project-name lookup fails, the error is ignored and the name label
                    ' stays blank while the report still loads.
                    Try
                        strSQLstring = "SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(lblID.Text, "'", "''") & "'"
                        lblProjNameText.Text = gf_ExecuteQueryScalar(strSQLstring, Session("cnGlobal"))
                    Catch
                    End Try
                End If

                Dim l_WhereString As String = Session("EL_Where")

                If strViewBy = strESCustonLabel Or strViewBy = VNDRCustonLabel Then
                    ' The reimbursable amount is
                    ' -1*Reimbursable*ELunits*ELcost*ABS(1-ABS(ELPaid)). The last factor is 1 when
                    ' ELPaid is 0, and 0 when ELPaid is 1 or -1. For example, Reimbursable=-1,
                    ' units 2, cost 10 and ELPaid 0 gives 20, but ELPaid -1 gives 0. The SQL
                    ' branch rounds to No_Decimals and the other branch formats the value as text.
                    strSQLstring = "SELECT ELDate, ProjectID as ID, ExpID, ELDescription, ELUnits, ELCost, "
                    If CType(Session("gs_DataProvider"), String).ToUpper = "SQL" Then
                        strSQLstring += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                        strSQLstring += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt FROM ExpenseLog " & l_WhereString
                    Else
                        strSQLstring += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & ls_GlobalNumericFormat & "') as ELReimbAmt, ELMarkUp, "
                        strSQLstring += " FORMAT(ExpenseLog.ELchgAmt,'" & ls_GlobalNumericFormat & "') as ElchgAmt FROM ExpenseLog " & l_WhereString
                    End If
                Else
                    strSQLstring = "SELECT ELDate, EmployeeID as ID,  ExpID, ELDescription, ELUnits, ELCost, "
                    If CType(Session("gs_DataProvider"), String).ToUpper = "SQL" Then
                        strSQLstring += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                        strSQLstring += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt FROM ExpenseLog " & l_WhereString
                    Else
                        strSQLstring += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & ls_GlobalNumericFormat & "') as ELReimbAmt, ELMarkUp, "
                        strSQLstring += " FORMAT(ExpenseLog.ELchgAmt,'" & ls_GlobalNumericFormat & "') as ElchgAmt FROM ExpenseLog " & l_WhereString
                    End If
                End If

                ' Users without the read-all right see only their own rows. The filter starts with
                ' AND, so EL_Where must already hold a WHERE condition for it to join. The filter
                ' is stored in Session where other code can read it.
                If Session("giELReadAllEmpData") = False Then
                    Session("gs_EmpFilter") = "AND (EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                Else
                    Session("gs_EmpFilter") = ""
                End If
                ls_EmpFilter = Session("gs_EmpFilter")
                ' The stored default order comes after the filter, so that the filter stays inside
                ' the WHERE clause and ahead of any ORDER BY.
                strSQLstring += Session("gs_EmpFilter") & Session("EL_OrderByEL") & ";"

                Dim dtCurrent As New DataTable
                dtCurrent = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLstring, 0, 10, Session("MaximumRecords"), True)

                ' The charge total is a separate scalar query on the same filter as the rows, so
                ' it covers every matching record and not only the rows that were returned.
                If CType(Session("gs_DataProvider"), String).ToUpper = "SQL" Then
                    strSQLstring = "SELECT SUM(ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ")) FROM ExpenseLog " & Session("EL_Where") & ls_EmpFilter & ";"
                Else
                    strSQLstring = "SELECT SUM(FORMAT(ExpenseLog.ELchgAmt,'" & ls_GlobalNumericFormat & "')) FROM ExpenseLog " & Session("EL_Where") & ls_EmpFilter & ";"
                End If
                strSQLstring2 = gf_ExecuteQueryScalar(strSQLstring, Session("cnGlobal"))
                Dim newRow As DataRow
                ' A blank row is created from the table's schema and used as the totals line. Only
                ' the two amount columns and the description are filled in.
                newRow = dtCurrent.NewRow
                ' An empty result leaves the cell blank. Otherwise FormatNumber shows No_Decimals
                ' places with the regional settings, so "1234.5" with 2 places shows as "1,234.50"
                ' under U.S. settings.
                If strSQLstring2 <> "" Then
                    strSQLstring2 = FormatNumber(strSQLstring2, Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    newRow("ELchgAmt") = strSQLstring2
                End If

                If CType(Session("gs_DataProvider"), String).ToUpper = "SQL" Then
                    strSQLstring = "SELECT SUM(ROUND(CAST(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)) AS DECIMAL(14,4))," & Session("No_Decimals") & ")) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & ls_EmpFilter & ";"
                Else
                    strSQLstring = "SELECT SUM(FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & ls_GlobalNumericFormat & "')) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & ls_EmpFilter & ";"
                End If
                strSQLstring2 = gf_ExecuteQueryScalar(strSQLstring, Session("cnGlobal"))
                If strSQLstring2 <> "" Then
                    strSQLstring2 = FormatNumber(strSQLstring2, Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    newRow("ELReimbAmt") = strSQLstring2
                End If
                ' The description cell holds HTML markup, which makes the totals label bold and
                ' right-aligned when it is rendered.
                newRow("ELDescription") = "<B><p align=""right"">Total(s) :</B>"
                ' The totals row is added after the data rows, so it appears last in the grid.
                dtCurrent.Rows.Add(newRow)
                gridELPrint.DataSource = dtCurrent
                gridELPrint.DataBind()

            Catch ex As Exception
                ' Any failure is written to the response with its message, and the rest of the
                ' page still renders.
                Response.Write("An error occured while intializing report. Error: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the same report with an ORDER BY from the clicked column. It uses the EL_Where that
    ''' Page_Load left in Session, and it uses the chosen sort in place of EL_OrderByEL.
    ''' </summary>
    Protected Sub gridELPrint_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridELPrint.SortCommand
        Dim strViewBy As String = Session("ViewBy")
        Dim strESCustonLabel As String = Session("gs_Employee_CusLabels_0")
        Dim strPSCustonLabel As String = Session("gs_Project_CusLabels_0")
        Dim VNDRCustonLabel As String = Session("VNDRCustonLabel")

        Dim ls_GlobalNumericFormat As String = gs_NumberFormat.Replace(",", ".")

        Dim strRawSortExpr As String = e.SortExpression.ToString
        ' The reimbursable alias is replaced by its formula, so the order follows the number and
        ' not the formatted text. "ID" is mapped to the real column for the current view.
        If strRawSortExpr = "ELReimbAmt" Then strRawSortExpr = "(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)))"
        If strRawSortExpr = "ID" Then
            If strViewBy = strESCustonLabel Or strViewBy = VNDRCustonLabel Then
                strRawSortExpr = "ProjectID"
            Else
                strRawSortExpr = "EmployeeID"
            End If
        End If
        Dim strSortExpr As String
        ' Clicking the same field again flips the order; a new field starts ascending. For
        ' example, ELDate gives ASC, then DESC, then ASC again, and clicking ELCost after that
        ' gives ASC.
        If Session("fs_LastSortField") = strRawSortExpr Then
            If Session("fs_LastSortOrder") = "ASC" Then
                strSortExpr = strRawSortExpr & " DESC"
                Session("fs_LastSortOrder") = "DESC"
            Else
                strSortExpr = strRawSortExpr & " ASC"
                Session("fs_LastSortOrder") = "ASC"
            End If
        Else
            strSortExpr = strRawSortExpr & " ASC"
            Session("fs_LastSortOrder") = "ASC"
        End If
        Session("fs_LastSortField") = strRawSortExpr

        ' The user filter is worked out again here in the same way as in Page_Load.
        If Session("giELReadAllEmpData") = False Then
            Session("gs_EmpFilter") = "AND (EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
        Else
            Session("gs_EmpFilter") = ""
        End If
        Dim strSQLstring As String
        If strViewBy = strESCustonLabel Or strViewBy = VNDRCustonLabel Then
            strSQLstring = "SELECT ELDate, ProjectID as ID, ExpID, ELDescription, ELUnits, ELCost, "
            If CType(Session("gs_DataProvider"), String).ToUpper = "SQL" Then
                strSQLstring += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                strSQLstring += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt FROM ExpenseLog "
            Else
                strSQLstring += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & ls_GlobalNumericFormat & "') as ELReimbAmt, ELMarkUp, "
                strSQLstring += " FORMAT(ExpenseLog.ELchgAmt,'" & ls_GlobalNumericFormat & "') as ElchgAmt FROM ExpenseLog "
            End If
            ' The filter and the ORDER BY come right after the FROM clause, so the query has the
            ' same shape as in Page_Load, with only the order changed.
            strSQLstring += Session("EL_Where") & " " & Session("gs_EmpFilter") & " ORDER BY " & strSortExpr & ";"
            ' After the first sort, the ID column sends the real column name, and later clicks
            ' skip the "ID" mapping above.
            gridELPrint.Columns(1).SortExpression = "ProjectID"
        Else
            strSQLstring = "SELECT ELDate, EmployeeID as ID,  ExpID, ELDescription, ELUnits, ELCost, "
            If CType(Session("gs_DataProvider"), String).ToUpper = "SQL" Then
                strSQLstring += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                strSQLstring += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt FROM ExpenseLog "
            Else
                strSQLstring += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & ls_GlobalNumericFormat & "') as ELReimbAmt, ELMarkUp, "
                strSQLstring += " FORMAT(ExpenseLog.ELchgAmt,'" & ls_GlobalNumericFormat & "') as ElchgAmt FROM ExpenseLog "
            End If
            strSQLstring += Session("EL_Where") & " " & Session("gs_EmpFilter") & " ORDER BY " & strSortExpr & ";"
            gridELPrint.Columns(1).SortExpression = "EmployeeID"
        End If
        Dim dtCurrent As New DataTable
        dtCurrent = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLstring, 0, 10, Session("MaximumRecords"), True)

        ' The totals do not depend on the order, so they repeat the two sum queries from Page_Load
        ' with the same filter.
        If CType(Session("gs_DataProvider"), String).ToUpper = "SQL" Then
            strSQLstring = "SELECT SUM(ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ")) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        Else
            strSQLstring = "SELECT SUM(FORMAT(ExpenseLog.ELchgAmt,'" & ls_GlobalNumericFormat & "')) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        End If
        Dim strSQLstring2 As String = gf_ExecuteQueryScalar(strSQLstring, Session("cnGlobal"))
        Dim newRow As DataRow
        newRow = dtCurrent.NewRow
        If strSQLstring2 <> "" Then
            strSQLstring2 = FormatNumber(strSQLstring2, Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            newRow("ELchgAmt") = strSQLstring2
        End If

        If CType(Session("gs_DataProvider"), String).ToUpper = "SQL" Then
            strSQLstring = "SELECT SUM(ROUND(CAST(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)) AS DECIMAL(14,4))," & Session("No_Decimals") & ")) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        Else
            strSQLstring = "SELECT SUM(FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & ls_GlobalNumericFormat & "')) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        End If
        strSQLstring2 = gf_ExecuteQueryScalar(strSQLstring, Session("cnGlobal"))
        If strSQLstring2 <> "" Then
            strSQLstring2 = FormatNumber(strSQLstring2, Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            newRow("ELReimbAmt") = strSQLstring2
        End If
        ' The totals row is added last again, so it stays at the bottom whichever way the rows are
        ' sorted.
        newRow("ELDescription") = "<B><p align=""right"">Total(s) :</B>"
        dtCurrent.Rows.Add(newRow)
        gridELPrint.DataSource = dtCurrent
        gridELPrint.DataBind()
    End Sub

    Private Shared Function EncodeJsString(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        If value IsNot Nothing Then
            For Each c As Char In value
                If AscW(c) < 128 AndAlso Char.IsLetterOrDigit(c) Then
                    sb.Append(c)
                Else
                    sb.Append("\u" & AscW(c).ToString("x4"))
                End If
            Next
        End If
        Return sb.ToString()
    End Function

End Class
