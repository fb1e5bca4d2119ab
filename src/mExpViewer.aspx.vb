' Shows the signed-in user's expense log entries for a chosen period in a paged, sortable grid on
' a mobile page. Page load restores the period from session, and then every event handler funnels
' into fp_GetExpenseEntries. That method builds a date filter via GetDateFilter, counts matches to
' set the grid's virtual item count, and binds one page of rows. Sorting keeps its ORDER BY clause
' in view state so paging can reuse it, while the last sort field and direction live in session.
' Edit and delete commands leave the page by redirect, carrying the row's ID.
Partial Class Mobile_mExpViewer
    Inherits System.Web.UI.Page
    Dim iweek As Integer = 1

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then

            ' The period choice survives across requests through session; the first visit seeds it
            ' from the dropdown's default value.
            If Session("mPeriod") Is Nothing Then
                Session("mPeriod") = ddPeriod.SelectedValue
            Else
                ddPeriod.SelectedValue = Session("mPeriod")
            End If

            'Gets the first day of the week for date filter from setup
            Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0)))

            ' First load asks for page zero with up to 1000 rows, whereas later events pass the
            ' grid's page size.
            fp_GetExpenseEntries(0, 1000)
        End If

    End Sub

    Private Function GetDateFilter(ByVal pPeriod As String, _
                            ByVal pDate As Date, _
                            Optional ByVal RptPrint As Boolean = False, _
                            Optional ByRef fromDate As String = "", _
                            Optional ByRef toDate As String = "") As String
        Dim RptfromDate As Date
        Dim RpttoDate As Date

        ' The upper-cased period name is resolved into a start and end date through the ByRef
        ' arguments.
        gp_selStaticDate(pPeriod.ToUpper, RptfromDate, RpttoDate)

        ' SQL providers get quoted ISO dates; any other provider gets #-delimited US-format
        ' literals, so the clause matches the session's database dialect.
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                Return "ELDate BETWEEN '" & gf_ConvertDateToISOFormat(RptfromDate) & "' AND '" & gf_ConvertDateToISOFormat(RpttoDate) & "'"
            Case Else
                Return "ELDate BETWEEN #" & MakeUSDATE(RptfromDate) & "# AND #" & MakeUSDATE(RpttoDate) & "#"
        End Select

    End Function


    Private Sub fp_GetExpenseEntries(ByVal iPage As Integer, ByVal iRecords As Integer, Optional ByVal strSort As String = "")
        Dim strSQLQuery As String
        Dim strPeriod As String
        Dim strFilter As String
        Dim strDateFilter As String
        Dim strFromDate As String
        Dim strTodate As String
        Dim dtTimeEntries As DataTable
        Dim intTotalRecords As Integer
        Dim dtToday As DateTime


        dtToday = System.DateTime.Today

        strDateFilter = gf_ConvertDateToString(dtToday.Day, dtToday.Month, dtToday.Year)

        strFromDate = ""

        strToDate = ""

        strPeriod = ddPeriod.SelectedValue


        ' The date string built from today's day, month and year is converted back to a Date
        ' before being passed in.
        strFilter = GetDateFilter(strPeriod, CDate(strDateFilter), False, strFromDate, strToDate)


        ' First query will get the total number of matched records...
        strSQLQuery = "SELECT COUNT(*)" & _
                      "FROM ExpenseLog " & _
                      "WHERE " & strFilter & _
                      " AND (EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "');"

        ' The count uses the same filter and employee condition as the data query, so the grid's
        ' virtual item count matches the rows it can page through.
        intTotalRecords = gf_ExecuteQueryScalar(strSQLQuery, Session("cnGlobal"))

        ' Display total records...
        gridEL.VirtualItemCount = intTotalRecords

        ' Second query will get paginated data...
        strSQLQuery = "SELECT ExpenseLog.ELDate,ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, " & _
                      "ExpenseLog.ELID, ExpenseLog.ELChgAmt as ELCost, ExpenseLog.ELBillable, ExpenseLog.ELBilled, ExpenseLog.ELPosted, ExpenseLog.ELMemo " & _
                      "FROM ExpenseLog " & _
                      "WHERE " & strFilter & " AND (EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "

        ' Without a sort clause, rows come ordered by date; otherwise the caller's full ORDER BY
        ' text, built in gridEL_SortCommand, is appended as is.
        If strSort.Equals(String.Empty) Then
            strSQLQuery += "ORDER BY ExpenseLog.ELDate;"
        Else
            strSQLQuery += strSort
        End If

        dtTimeEntries = New DataTable
        dtTimeEntries.BeginLoadData()
        ' The table created above is replaced by the one returned here, so EndLoadData runs on the
        ' returned table.
        dtTimeEntries = gf_GetDataTable(Session("cnGlobal"), strSQLQuery, iPage, iRecords, Session("MaximumRecords"))
        dtTimeEntries.EndLoadData()

        ' Display...
        gridEL.DataSource = Nothing
        gridEL.DataSource = dtTimeEntries
        gridEL.DataBind()

        dtTimeEntries = Nothing
    End Sub

    Protected Sub gridEL_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridEL.PageIndexChanged
        gridEL.CurrentPageIndex = e.NewPageIndex
        ' The stored sort clause is reapplied so changing page keeps the current order;
        ' Convert.ToString turns a missing entry into an empty string, which falls back to date
        ' order.
        fp_GetExpenseEntries(e.NewPageIndex, gridEL.PageSize, Convert.ToString(ViewState("ELSortClause")))
        gridEL.SelectedIndex = -1
    End Sub

    Protected Sub gridEL_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridEL.ItemCommand
        Dim strItemID As String
        strItemID = e.CommandArgument.ToString

        ' Command names are compared in lower case, and the command argument carries the entry ID
        ' into the query string; passing True ends the response immediately.
        If e.CommandName.ToLower.Equals("edit") Then
            Response.Redirect("mAddEditEL.aspx?ELID=" & strItemID, True)
        ElseIf e.CommandName.ToLower.Equals("delete") Then
            Response.Redirect("mDelete.aspx?Type=EXP&ID=" & strItemID, True)

        End If
    End Sub

    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPeriod.SelectedIndexChanged
        Session("mPeriod") = ddPeriod.SelectedValue
        ' Returns to the first page because the new period may have fewer pages than the current
        ' index.
        gridEL.CurrentPageIndex = 0
        fp_GetExpenseEntries(gridEL.CurrentPageIndex, gridEL.PageSize)
    End Sub

    Protected Sub gridEL_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEL.SortCommand

        Dim strSortLevel As String

        ' Clicking the same column again flips ASC to DESC and back, while a new column starts
        ' ascending. For example, two clicks on ELDate give ELDate ASC, then ELDate DESC.
        If Session("TCSV_LastSortField") = e.SortExpression.ToString Then
            If Session("TCSV_LastSortOrder") = "ASC" Then
                strSortLevel = e.SortExpression.ToString & " DESC"
                Session("TCSV_LastSortOrder") = "DESC"
            Else
                strSortLevel = e.SortExpression.ToString & " ASC"
                Session("TCSV_LastSortOrder") = "ASC"
            End If

        Else

            strSortLevel = e.SortExpression.ToString & " ASC"

            Session("TCSV_LastSortOrder") = "ASC"

        End If

        strSortLevel = "ORDER BY " & strSortLevel & ";"
        ViewState("ELSortClause") = strSortLevel
        fp_GetExpenseEntries(gridEL.CurrentPageIndex, gridEL.PageSize, strSortLevel)
        ' The field is recorded after the query so that the comparison above sees the previous
        ' click's field.
        Session("TCSV_LastSortField") = e.SortExpression.ToString
        gridEL.SelectedIndex = -1

    End Sub


    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        ' Refresh reuses the period-change handler, which also resets the grid to page zero.
        Call ddPeriod_SelectedIndexChanged(ddPeriod, System.EventArgs.Empty)
    End Sub


End Class
