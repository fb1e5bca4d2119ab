Option Explicit On
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb

Partial Public Class wbfrmPrintEL2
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
    ''' Page_Load builds the whole report only on the first request. It fills the company header
    ''' from session values and chooses the view mode by comparing Session("ViewBy") with the custom
    ''' labels. It then builds a detail query and two total queries, appends a totals row and binds
    ''' gridELPrint. Re-sorting is handled by gridELPrint_SortCommand, which repeats the query work
    ''' with its own ORDER BY.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim sSqlStmtELViewBy As String = Session("ViewBy")
        ' These custom labels are used both as display captions and as the values that
        ' Session("ViewBy") is compared against to choose the Employee, Vendor or Project layout.
        Dim sEmployeeLabel As String = Session("gs_Employee_CusLabels_0")
        Dim sProjectLabel As String = Session("gs_Project_CusLabels_0")
        Dim sVendorLabel As String = Session("VNDRCustonLabel")
        Dim sEmpFilter As String = ""
        Dim sSql As String
        Dim sTmp As String
        Dim oDataRow As DataRow
        Dim sTotalSql As String
        ' Commas in the number format become periods before being placed inside the Access
        ' FORMAT() calls, so a format of "0,00" is sent as "0.00".
        Dim sNumFormat As String = gs_NumberFormat.Replace(",", ".")

        If Not Page.IsPostBack Then
            Try
                ' When opened from the simple screen, that screen's filter replaces EL_Where, so
                ' every query below uses it.
                If Request.QueryString.Item("Source") = "SimpleEL" Then
                    Session("EL_Where") = Session("ELST_Where")
                End If

                lblCoName.Text = CType(Session("gs_CoName"), String)
                lblAddress.Text = CType(Session("gs_CoAddress"), String)
                lblCity.Text = CType(Session("gs_CoCity") & ", " & Session("gs_CoState") & " " & Session("gs_CoZip"), String)
                If Trim(Session("gs_CoPhone") & "") <> "" Then
                    ' The phone value must convert with CDbl, and then the pattern groups its
                    ' digits, so 5551234567 prints as (555)-123-4567. A non-numeric value throws
                    ' and lands in the outer Catch, which leaves the grid unbound.
                    lblPhone.Text = "Tel: " & Format(CDbl(Session("gs_CoPhone")), "(###)-###-####")
                End If
                If Trim(Session("gs_CoFax") & "") <> "" Then
                    lblFax.Text = "Fax " & Format(CDbl(Session("gs_CoFax")), "(###)-###-####")
                End If
                lblPrintedOn.Text = "Printed on: " & CType(Today, String)

                lblID.Text = CType(Session("ItemID"), String)

                ' Employee and Vendor views both treat the item ID as an EmployeeID and look up
                ' the full name in the Employee table. The ID has its single quotes doubled so it
                ' can sit inside a SQL string literal.
                If sSqlStmtELViewBy = sEmployeeLabel Or sSqlStmtELViewBy = sVendorLabel Then
                    sSql = "SELECT EmpFName + ' ' + EmpLName as ID FROM Employee WHERE EmployeeID='" & lblID.Text.Replace("'", "''") & "'"
                    sTmp = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
                    ' The label becomes the raw ID followed by the looked-up name. If the lookup
                    ' finds nothing, only the ID and a trailing space show.
                    lblID.Text = Session("ItemID") & " " & sTmp
                    If sSqlStmtELViewBy = sVendorLabel Then
                        lblEmpProj.Text = sVendorLabel
                        lblReportTitle.Text = sVendorLabel & " Expense Records"
                    Else
                        lblEmpProj.Text = sEmployeeLabel
                        lblReportTitle.Text = sEmployeeLabel & " Expense Records"
                    End If
                Else
                    ' Any other ViewBy value is treated as the Project view, which shows the extra
                    ' project-name labels.
                    lblProjName.Visible = True
                    lblProjName.Text = sProjectLabel & " Name"
                    lblProjNameText.Visible = True
                    lblEmpProj.Text = sProjectLabel
                    lblReportTitle.Text = sProjectLabel & " Expense Records"
                    ' The empty Catch means a failed name lookup leaves lblProjNameText blank
                    ' while the report still builds.
                    Try
                        'Get Project Name
                        sSql = "SELECT ProjectName FROM Project WHERE ProjectID='" & lblID.Text.Replace("'", "''") & "'"
                        lblProjNameText.Text = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
                    Catch
                    End Try
                End If

                'IF PROVIDER IS SQL, WE NEED TO REMOVE THE SORTEXPRESSION ON THE HEADER OF
                'NOTE FIELD
                'DataGrid Column Index 9 WHERE THE NOTE IS DISPLAYED
                Try
                    If Session("gs_DataProvider") = "SQL" Then
                        gridELPrint.Columns(9).SortExpression = ""
                    End If
                Catch
                End Try

                ' Unless the user may read all employees' data, rows are limited to their own
                ' EmployeeID. The filter begins with AND, so EL_Where has to already contain a
                ' WHERE clause for the SQL to be valid.
                If Session("giELReadAllEmpData") = False Then
                    Session("gs_EmpFilter") = "AND (EmployeeID = '" & Session("gs_UserID") & "') "
                Else
                    Session("gs_EmpFilter") = ""
                End If
                sEmpFilter = CType(Session("gs_EmpFilter"), String)

                Dim sTotalSQLCommon As String
                ' The detail query gets the saved order-by clause. The total queries below use
                ' only EL_Where and the employee filter, because a SUM needs no ordering.
                sTotalSQLCommon = Session("EL_Where") & " " & sEmpFilter & " " & Session("EL_OrderByEL")

                'Get Grid Contents
                If sSqlStmtELViewBy = sEmployeeLabel Or sSqlStmtELViewBy = sVendorLabel Then
                    ' Employee and Vendor views show the ProjectID in the ID column, and the
                    ' Project view shows the EmployeeID. Both are aliased as ID so one grid column
                    ' binds either way.
                    sSql = "SELECT ELDate, ProjectID as ID, ExpID, ELDescription, ELUnits, ELCost, "

                    If CType(Session("gs_DataProvider"), String).ToUpper() = "SQL" Then
                        ' Take a row with Reimbursable -1, ELUnits 2, ELCost 10 and ELPaid 0:
                        ' -1*-1*2*10*ABS(1-0) gives 20. With ELPaid of 1 or -1, ABS(1-1) gives 0,
                        ' so the amount is 0. The result is cast to DECIMAL(14,4) and then rounded
                        ' to No_Decimals places.
                        sSql += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                        sSql += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt , ELMemo FROM ExpenseLog " & sTotalSQLCommon

                    Else

                        ' We assume MS Access
                        sSql = sSql + " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & sNumFormat & "') as ELReimbAmt, ELMarkUp, "
                        ' On this provider FORMAT returns text, so these amount columns arrive
                        ' already formatted rather than numeric.
                        sSql = sSql + " FORMAT(ExpenseLog.ELchgAmt,'" & sNumFormat & "') as ElchgAmt , ELMemo FROM ExpenseLog " & sTotalSQLCommon

                    End If

                Else
                    sSql = "SELECT ELDate, EmployeeID as ID,  ExpID, ELDescription, ELUnits, ELCost, "

                    If CType(Session("gs_DataProvider"), String).ToUpper() = "SQL" Then
                        sSql += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                        sSql += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt , ELMemo  FROM ExpenseLog " & sTotalSQLCommon
                    Else
                        ' We assume MS Access
                        sSql = sSql + " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & sNumFormat & "') as ELReimbAmt, ELMarkUp, "
                        sSql = sSql + " FORMAT(ExpenseLog.ELchgAmt,'" & sNumFormat & "') as ElchgAmt , ELMemo  FROM ExpenseLog " & sTotalSQLCommon
                    End If
                End If

                sSql += ";"
                Dim rData As New DataTable
                ' The result table is what the grid binds to, and the totals row is appended to it
                ' next.
                rData = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 0, 10, Session("MaximumRecords"), True)

                If CType(Session("gs_DataProvider"), String).ToUpper() = "SQL" Then
                    sTotalSql = "SELECT SUM(ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ")) FROM ExpenseLog " & Session("EL_Where") & sEmpFilter & ";"
                Else
                    ' The Access total sums the FORMAT() output of each row instead of a rounded
                    ' decimal.
                    sTotalSql = "SELECT SUM(FORMAT(ExpenseLog.ELchgAmt,'" & sNumFormat & "')) FROM ExpenseLog " & Session("EL_Where") & sEmpFilter & ";"
                End If

                Dim sSqlLabel As String = gf_ExecuteQueryScalar(sTotalSql, Session("cnGlobal"))
                ' A blank row from the same schema becomes the totals line. Any column not
                ' assigned below stays null and renders empty.
                oDataRow = rData.NewRow()
                'totals line 'total(s)'

                If sSqlLabel <> "" Then
                    ' An empty scalar result skips this step and leaves the cell blank. Otherwise
                    ' FormatNumber applies No_Decimals places, so 1234.5 with 2 decimals becomes
                    ' 1,234.50 under a culture that groups with commas.
                    sSqlLabel = FormatNumber(sSqlLabel, CType(Session("No_Decimals"), Integer))
                    ' DataTable column lookup by name ignores case when names are unique, so
                    ' "ELchgAmt" reaches the column aliased ElchgAmt.
                    oDataRow.Item("ELchgAmt") = sSqlLabel
                End If

                If CType(Session("gs_DataProvider"), String).ToUpper() = "SQL" Then
                    sTotalSql = "SELECT SUM(ROUND(CAST(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)) AS DECIMAL(14,4))," & Session("No_Decimals") & ")) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & sEmpFilter & ";"
                Else
                    sTotalSql = "SELECT SUM(FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & sNumFormat & "')) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & sEmpFilter & ";"
                End If

                sSqlLabel = gf_ExecuteQueryScalar(sTotalSql, Session("cnGlobal"))
                If sSqlLabel <> "" Then
                    sSqlLabel = FormatNumber(sSqlLabel, CType(Session("No_Decimals"), Integer))
                    oDataRow.Item("ELReimbAmt") = sSqlLabel
                End If

                ' The description cell carries HTML so the caption renders bold and right-aligned
                ' next to the amount columns.
                oDataRow.Item("ELDescription") = "<B><p align=""right"">Total(s) :</B>"
                ' The totals row is added after the data rows, so it binds last. It binds as an
                ' ordinary item, so ItemDataBound processes it as well.
                rData.Rows.Add(oDataRow)

                gridELPrint.DataSource = rData
                gridELPrint.DataBind()


            Catch ex As Exception
                ' The error text is written straight into the response, and the grid is left
                ' without data.
                Response.Write("An error occured while intializing report. Error: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only data rows (Item and AlternatingItem) pass through CRTF2Text; header and footer cells
    ''' are untouched. Cell 9 lines up with Columns(9), the note column.
    ''' </summary>
    Private Sub gridELPrint_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridELPrint.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            e.Item.Cells(9).Text = CRTF2Text(e.Item.Cells(9).Text)
        End If
    End Sub

    ''' <summary>
    ''' Sorting rebuilds the same detail and totals data, but uses an ORDER BY chosen from the
    ''' clicked header instead of EL_OrderByEL. It does not reapply the SimpleEL substitution or the
    ''' header labels; it relies on the EL_Where already in session and the labels kept from the
    ''' first load.
    ''' </summary>
    Protected Sub gridELPrint_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridELPrint.SortCommand

        Dim sSqlStmtELViewBy As String = Session("ViewBy")
        Dim sEmployeeLabel As String = Session("gs_Employee_CusLabels_0")
        Dim sProjectLabel As String = Session("gs_Project_CusLabels_0")
        Dim sVendorLabel As String = Session("VNDRCustonLabel")
        Dim sNumFormat As String = gs_NumberFormat.Replace(",", ".")
        Dim sortExpr As String
        Dim orderExpr As String
        Dim sSql As String

        sortExpr = e.SortExpression.ToString()

        'IF PROVIDER IS SQL, WE NEED TO REMOVE THE SORTEXPRESSION ON THE HEADER OF
        'NOTE FIELD
        'DataGrid Column Index 9 WHERE THE NOTE IS DISPLAYED
        Try
            If Session("gs_DataProvider") = "SQL" Then
                gridELPrint.Columns(9).SortExpression = ""
            End If
        Catch
        End Try

        ' ELReimbAmt is only a SELECT alias, so the full expression is substituted. That way ORDER
        ' BY sorts the computed value even where the displayed column is formatted text.
        If sortExpr = "ELReimbAmt" Then sortExpr = "(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)))"

        'Sometimes when opening from the EL maintenance screen,
        'the first hyperlink request is ID.  We need to fix it
        'and add whether we need EmployeeID or ProjectID.

        If sortExpr = "ID" Then
            ' The generic ID alias is mapped back to the real column for the current view:
            ' ProjectID for Employee and Vendor, EmployeeID for Project.
            If sSqlStmtELViewBy = sEmployeeLabel Or sSqlStmtELViewBy = sVendorLabel Then
                sortExpr = "ProjectID"
            Else
                sortExpr = "EmployeeID"
            End If
        End If

        ' Clicking the same field again flips the direction, and a new field always starts
        ' ascending. For example, ELDate gives "ELDate ASC", ELDate again gives "ELDate DESC", and
        ' ELCost then gives "ELCost ASC". The comparison uses the name after the ID and ELReimbAmt
        ' mapping, because that mapped name is what gets stored.
        If Session("fs_LastSortField") = sortExpr Then
            If Session("fs_LastSortOrder") = "ASC" Then
                orderExpr = sortExpr & " DESC"
                Session("fs_LastSortOrder") = "DESC"
            Else
                orderExpr = sortExpr & " ASC"
                Session("fs_LastSortOrder") = "ASC"
            End If
        Else
            orderExpr = sortExpr & " ASC"
            Session("fs_LastSortOrder") = "ASC"
        End If

        Session("fs_LastSortField") = sortExpr

        ' The filter is recomputed here rather than reused, so a change to giELReadAllEmpData
        ' since the first load takes effect on the next sort.
        If Session("giELReadAllEmpData") = False Then
            Session("gs_EmpFilter") = "AND (EmployeeID = '" & Session("gs_UserID") & "') "
        Else
            Session("gs_EmpFilter") = ""
        End If

        'Get Grid Contents
        If sSqlStmtELViewBy = sEmployeeLabel Or sSqlStmtELViewBy = sVendorLabel Then
            sSql = "SELECT ELDate, ProjectID as ID, ExpID, ELDescription, ELUnits, ELCost, "

            If CType(Session("gs_DataProvider"), String).ToUpper() = "SQL" Then
                sSql += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                sSql += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt , ELMemo FROM ExpenseLog "

            Else

                sSql = sSql + " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & sNumFormat & "') as ELReimbAmt, ELMarkUp, "
                sSql = sSql + " FORMAT(ExpenseLog.ELchgAmt,'" & sNumFormat & "') as ElchgAmt , ELMemo FROM ExpenseLog "

            End If

            ' The WHERE, the employee filter and the chosen ORDER BY are appended in that order,
            ' and the statement ends with a semicolon as in Page_Load.
            sSql += Session("EL_Where") & " " & Session("gs_EmpFilter") & " ORDER BY " & orderExpr & ";"
            ' Setting the ID column's sort expression to the real column name means later clicks
            ' on that header send ProjectID directly instead of ID.
            gridELPrint.Columns(1).SortExpression = "ProjectID"

        Else
            sSql = "SELECT ELDate, EmployeeID as ID,  ExpID, ELDescription, ELUnits, ELCost, "

            If CType(Session("gs_DataProvider"), String).ToUpper() = "SQL" Then
                sSql += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                sSql += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt , ELMemo  FROM ExpenseLog "
            Else
                ' We assume MS Access
                sSql = sSql + " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & sNumFormat & "') as ELReimbAmt, ELMarkUp, "
                sSql = sSql + " FORMAT(ExpenseLog.ELchgAmt,'" & sNumFormat & "') as ElchgAmt , ELMemo  FROM ExpenseLog "
            End If

            sSql += Session("EL_Where") & " " & Session("gs_EmpFilter") & " ORDER BY " & orderExpr & ";"
            ' Same as the other branch: the ID column will send EmployeeID on later clicks.
            gridELPrint.Columns(1).SortExpression = "EmployeeID"

        End If

        Dim rData As New DataTable
        rData = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 0, 10, Session("MaximumRecords"), True)

        If CType(Session("gs_DataProvider"), String).ToUpper() = "SQL" Then
            ' Totals ignore the sort, so they match what Page_Load computed for the same filters.
            sSql = "SELECT SUM(ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ")) FROM ExpenseLog " & Session("EL_Where") & " " & Session("gs_EmpFilter") & ";"
        Else
            sSql = "SELECT SUM(FORMAT(ExpenseLog.ELchgAmt,'" & sNumFormat & "')) FROM ExpenseLog " & Session("EL_Where") & " " & Session("gs_EmpFilter") & ";"
        End If

        Dim sSqlLabel As String = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

        Dim oDataRow As DataRow
        oDataRow = rData.NewRow()

        'totals line 'total(s)'
        If sSqlLabel <> "" Then
            sSqlLabel = FormatNumber(sSqlLabel, CType(Session("No_Decimals"), Integer))
            oDataRow.Item("ELchgAmt") = sSqlLabel
        End If

        If CType(Session("gs_DataProvider"), String).ToUpper() = "SQL" Then
            sSql = "SELECT SUM(ROUND(CAST(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)) AS DECIMAL(14,4))," & Session("No_Decimals") & ")) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & " " & Session("gs_EmpFilter") & ";"
        Else
            sSql = "SELECT SUM(FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & sNumFormat & "')) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & " " & Session("gs_EmpFilter") & ";"
        End If

        sSqlLabel = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
        If sSqlLabel <> "" Then
            sSqlLabel = FormatNumber(sSqlLabel, CType(Session("No_Decimals"), Integer))
            oDataRow.Item("ELReimbAmt") = sSqlLabel
        End If

        ' The same bold Total(s) row is appended last so it stays at the bottom whatever order the
        ' detail rows take.
        oDataRow.Item("ELDescription") = "<B><p align=""right"">Total(s) :</B>"
        rData.Rows.Add(oDataRow)
        gridELPrint.DataSource = rData
        gridELPrint.DataBind()

    End Sub

End Class
