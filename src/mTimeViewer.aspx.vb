' Shows the signed-in user's time entries for a chosen period in a paged, sortable grid on a
' mobile page. Each load or postback builds a date-range WHERE clause from the period dropdown.
' fp_GetTimeEntries then counts the matching rows for the pager and fetches one page of rows. The
' chosen period is kept in Session so it survives later visits. The active sort clause is kept in
' ViewState so that page changes reuse it. Edit and delete commands leave the page by redirecting
' to other pages.
Imports WebSuite.mdlGProc
Imports WebSuite.mdlReports
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI

Partial Class Mobile_mTimeViewer
    Inherits Page
    ' *******************************************************************
    ' Name: mTimeViewer.aspx
    ' 
    ' Date Written: August 31, 2009
    '
    Private iweek As Integer = 1

    ''' <summary>
    ''' Runs its setup only on the first request, because postbacks are handled by the event
    ''' handlers below.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            ' Restores the period remembered in Session, or stores the dropdown's default on the
            ' first visit, so the filter matches the visible selection.
            If Session("mPeriod") Is Nothing Then
                Session("mPeriod") = ddPeriod.SelectedValue
            Else
                ddPeriod.SelectedValue = Session("mPeriod")
            End If
            ' Looks up the WEEK_WEEKBEGINDAY setting, defaulting to the current culture's name for
            ' Sunday (DayNames index 0), and stores it as a weekday number for other code to use.
            Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
            ' The first fetch asks for page 0 with up to 1000 rows and the default TEDate order.
            fp_GetTimeEntries(0, 1000, "")
        End If
    End Sub

    ''' <summary>
    ''' Only pPeriod is used: its range comes from gp_selStaticDate, and the clause is built with
    ''' date literals in the form the data provider expects.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, _
                                   Optional ByVal RptPrint As Boolean = False, _
                                   Optional ByRef fromDate As String = "", _
                                   Optional ByRef toDate As String = "") As String
        Dim pToday As Date, pEndDate As Date

        ' The period is upper-cased first, so lookups against it ignore case.
        Call gp_selStaticDate(pPeriod.ToUpper, pToday, pEndDate)
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' SQL Server takes quoted ISO date strings; the other branch uses the #...# date
            ' literal form with US-ordered dates.
            Return "TEDate BETWEEN '" & gf_ConvertDateToISOFormat(pToday) & "' AND '" & gf_ConvertDateToISOFormat(pEndDate) & "'"
        Else
            Return "TEDate BETWEEN #" & MakeUSDATE(pToday, False) & "# AND #" & MakeUSDATE(pEndDate, False) & "#"
        End If
    End Function

    ''' <summary>
    ''' strSort must be either empty or a complete "ORDER BY ...;" clause, because it is appended
    ''' directly after the WHERE clause.
    ''' </summary>
    Private Sub fp_GetTimeEntries(ByVal iPage As Integer, ByVal iRecords As Integer, ByVal strSort As String)
        Dim strSQL As String, intTotalCount As Integer, pdate As String, strDateFilter As String

        pdate = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
        strDateFilter = GetDateFilter(ddPeriod.SelectedValue, pdate)
        '*******************************************************************************************************
        '*** Get the total number of pages for paging... 
        '*******************************************************************************************************
        strSQL = "SELECT COUNT(*)FROM TimeEntry "
        ' Single quotes in the user ID are doubled so the value stays inside its SQL string
        ' literal; for example ab'c becomes ab''c.
        strSQL &= "WHERE " & strDateFilter & " AND (EmployeeID = '" & Replace(DirectCast(Session("gs_UserID"), String), "'", "''") & "');"
        intTotalCount = CInt(gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection)))

        ' The grid needs the full row count for its pager, because the data source holds only one
        ' page.
        gridTE.VirtualItemCount = intTotalCount

        '*******************************************************************************************************
        '*** Fill the dataset...
        '*******************************************************************************************************
        strSQL = "SELECT TimeEntry.TEDate,TimeEntry.ProjectID, TimeEntry.ActivityID, TimeEntry.TEDescription, "
        strSQL &= "TimeEntry.TEID, TimeEntry.aHours, TimeEntry.TEBill, TimeEntry.TEBillStatus, TimeEntry.TEPosted, TimeEntry.TEMemo "
        strSQL &= "FROM TimeEntry "
        strSQL &= "WHERE " & strDateFilter & " AND (EmployeeID = '" & Replace(DirectCast(Session("gs_UserID"), String), "'", "''") & "') "

        If strSort.Equals(String.Empty) Then
            strSQL &= "ORDER BY TimeEntry.TEDate;"
        Else
            strSQL &= strSort
        End If

        Dim dt As New DataTable
        dt.BeginLoadData()
        ' gf_GetDataTable is given the page index, page size and the MaximumRecords session value,
        ' so it returns just the rows for the requested page.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, iPage, iRecords, Session("MaximumRecords"), False)
        dt.EndLoadData()

        gridTE.DataSource = Nothing
        gridTE.DataSource = dt
        gridTE.DataBind()
        dt = Nothing
    End Sub

    Protected Sub gridTE_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridTE.PageIndexChanged
        gridTE.CurrentPageIndex = e.NewPageIndex
        ' The stored sort clause is reused, so paging keeps the order the user chose;
        ' Convert.ToString turns a missing entry into an empty string.
        fp_GetTimeEntries(e.NewPageIndex, gridTE.PageSize, Convert.ToString(ViewState("TESortClause")))
        gridTE.SelectedIndex = -1
    End Sub

    Protected Sub gridTE_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTE.ItemCommand
        Dim iTEid As Object
        ' CommandArgument carries the row's TEID, which is passed on in the redirect query string.
        iTEid = e.CommandArgument.ToString

        ' The command name is compared in lower case, so "Edit" and "EDIT" also match; any other
        ' command is ignored.
        If e.CommandName.ToLower.Equals("edit") Then
            Response.Redirect("mAddEditTE.aspx?TEID=" & iTEid, True)
        ElseIf e.CommandName.ToLower.Equals("delete") Then
            Response.Redirect("mDelete.aspx?Type=TIME&ID=" & iTEid, True)
        End If
    End Sub

    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddPeriod.SelectedIndexChanged
        ' Saving the period to Session lets Page_Load restore it on a later visit.
        Session("mPeriod") = ddPeriod.SelectedValue
        ' The page resets to 0 because a new period can have fewer pages than the current index.
        gridTE.CurrentPageIndex = 0
        fp_GetTimeEntries(gridTE.CurrentPageIndex, gridTE.PageSize, "")
    End Sub

    Protected Sub gridTE_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridTE.SortCommand
        Dim strSort As String
        '*******************************************************************************************************
        '*** Determine if last sorted expressioin was the same.  If so, sort in the reverse order...
        '*******************************************************************************************************
        If Session("TCSV_LastSortField") = e.SortExpression.ToString Then
            ' Clicking the same column again flips the direction: TEDate gives "ORDER BY TEDate
            ' ASC;", and a second click gives "ORDER BY TEDate DESC;".
            If Session("TCSV_LastSortOrder") = "ASC" Then
                strSort = e.SortExpression.ToString & " DESC"
                Session("TCSV_LastSortOrder") = "DESC"
            Else
                strSort = e.SortExpression.ToString & " ASC"
                Session("TCSV_LastSortOrder") = "ASC"
            End If
        Else
            strSort = e.SortExpression.ToString & " ASC"
            Session("TCSV_LastSortOrder") = "ASC"
        End If

        strSort = "ORDER BY " & strSort & ";"
        ' Kept in ViewState so gridTE_PageIndexChanged applies the same order.
        ViewState("TESortClause") = strSort

        '*******************************************************************************************************
        '*** Retrieve Transaction Table records...
        '*******************************************************************************************************
        fp_GetTimeEntries(gridTE.CurrentPageIndex, gridTE.PageSize, strSort)

        '*******************************************************************************************************
        '*** Update the last sort field...
        '*******************************************************************************************************
        Session("TCSV_LastSortField") = e.SortExpression.ToString
        gridTE.SelectedIndex = -1
    End Sub

    Protected Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
        ' A refresh reruns the period handler, which refetches page 0 in the default date order.
        ddPeriod_SelectedIndexChanged(ddPeriod, EventArgs.Empty)

    End Sub
End Class
