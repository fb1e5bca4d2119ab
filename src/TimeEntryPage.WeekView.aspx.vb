' Builds and drives a week-at-a-glance time entry grid. fp_FillWeekView pivots a table of time
' entries, one row per entry, into grid lines with seven day slots, each holding a TEID, an
' activity and hours, and adds line totals and per-day footer totals. Clicking a day cell either
' prepares a new entry for that day when the cell is empty, or highlights the cell and loads the
' existing entry by its TEID. The previous and next week buttons and links shift the date
' dropdowns by seven days and refresh the view. Session values carry the user's first weekday, the
' weekend display choice, the sort order and the last highlighted cell between postbacks.
Partial Public Class TimeEntryPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled when an empty day is clicked: it receives the ID from cell 0 of the clicked row, and
    ''' txtProjectName gets the matching project name in the project views.
    ''' </summary>
    Protected WithEvents txtEmpProj2 As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' These three dropdowns receive the year, day and month of the clicked day when a new entry is
    ''' being set up.
    ''' </summary>
    Protected WithEvents ddYear2 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddDay2 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddMonth2 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtProjectName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Receives the TEID of the clicked cell before FillTimeEntryDetails is called.
    ''' </summary>
    Protected WithEvents txtTEID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents gridTE As Global.System.Web.UI.WebControls.DataGrid

    '*****************************************************************************
    'Event: gridTE_ItemCommand
    '
    'Description: the gridTE item command event, used to get the clicked row.
    '*****************************************************************************
    Private Sub gridTE_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTE.ItemCommand
        ' gets the right date, depending on what grid index is clicked.
        Dim lsDate As String = String.Empty
        ' ItemIndex is -1 for header and footer items, which have no time entries behind them.
        If e.Item.ItemIndex = -1 Then
            Exit Sub
        End If
        Dim lsCommandName As String
        lsCommandName = e.CommandName()
        Dim lgCol As Short
        Dim lgOffset As Short
        ' Each command e1 to e7 stands for one day of the shown week: lgCol is that day's TEID
        ' cell, 2 + 4 × (day − 1), and lgOffset is the day number, so e3 gives cell 10 and day 3.
        Select Case lsCommandName
            Case "e1"
                lgCol = 2
                lgOffset = 1
            Case "e2"
                lgCol = 6
                lgOffset = 2
            Case "e3"
                lgCol = 10
                lgOffset = 3
            Case "e4"
                lgCol = 14
                lgOffset = 4
            Case "e5"
                lgCol = 18
                lgOffset = 5
            Case "e6"
                lgCol = 22
                lgOffset = 6
            Case "e7"
                lgCol = 26
                lgOffset = 7
        End Select
        Dim dt As New DataTable
        Dim lgRow As Short = e.Item.ItemIndex
        Dim strTEId As String = ""
        strTEId = gridTE.Items(lgRow).Cells(lgCol).Text()

        ' DataGrid renders an empty cell as "&nbsp;", so this marks a day with no entry.
        If strTEId = "&nbsp;" Then
            'This applies when day is blank.
            'Call New TE routine (to set up a new TE)

            fp_NewTE()

            On Error GoTo 0


            ' The date selected in the main dropdowns is the reference from which the start of the
            ' shown week is found.
            lsDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

            'Set the weekended day based on the Setting for this User
            Dim lgFirstDayOfWeek As Int16
            Dim ldDay As Date

            lgFirstDayOfWeek = CInt(Session("FirstDayOfWeek"))

            ' Moves to the user's first weekday: the date minus its Weekday (Sunday = 1) plus the
            ' setting. For a Wednesday (4) with Monday (2) as first day this goes back two days to
            ' Monday; with Friday (6) it lands on the next Friday, which the check below pulls
            ' back seven days.
            ldDay = DateAdd(DateInterval.Day, -Weekday(CDate(lsDate)) + lgFirstDayOfWeek, CDate(lsDate))
            ' A result later than the selected date means the week began in the previous calendar
            ' week.
            If ldDay > CDate(lsDate) Then
                ldDay = DateAdd(DateInterval.Day, -7, ldDay)
            End If

            ' The clicked day's offset is added, so e1 keeps the first day and e7 adds six days.
            ldDay = DateAdd(DateInterval.Day, lgOffset - 1, ldDay)


            ' SelectedValue must match a listed item, so the month, day and year are set as
            ' separate values.
            ddMonth2.SelectedValue = Month(ldDay)
            ddDay2.SelectedValue = Microsoft.VisualBasic.DateAndTime.Day(ldDay)
            ddYear2.SelectedValue = Year(ldDay)

            'When a new TE is made with a project code entered,
            ' populate the project name as well
            Dim lgCurRow As Short
            lgCurRow = e.Item.ItemIndex
            Dim lsCurEmpProjID As String
            ' Cell 0 holds the row's ID; in views 0 and 2 it is looked up as a ProjectID, in view
            ' 1 it is only copied.
            lsCurEmpProjID = gridTE.Items(lgCurRow).Cells(0).Text()
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                If lsCurEmpProjID <> "" Then
                    Dim lsProjectName As String
                    ' The project name is read with one scalar query on the session connection;
                    ' single quotes in the ID are doubled for the SQL literal.
                    lsProjectName = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID = '" & lsCurEmpProjID.Replace("'", "''") & "';", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
                    txtEmpProj2.Text = lsCurEmpProjID
                    txtProjectName.Text = lsProjectName
                End If

            ElseIf cmbViewBy.SelectedIndex = 1 Then
                'this is Employee view
                If lsCurEmpProjID <> "" Then
                    txtEmpProj2.Text = lsCurEmpProjID
                End If
            End If

            ' An empty cell ends here, so no highlight is set and no entry details are loaded.
            Exit Sub
        End If


        'Highlight cell clicked and remove highlight when another cell is clicked
        ImgCover.Visible = False
        Dim li_PreviousTEIDCol As Short
        Dim li_PreviousRow As Short
        Dim li_BackColor As System.Drawing.Color
        ' The earlier highlight is restored whenever a previous click was stored and its row is
        ' still in the grid. The three colored cells skip the TEID cell itself.
        If Session("PreviousTEIDCol") <> 0 And Session("PreviousRow") < gridTE.Items.Count Then
            ' The session keeps the last highlighted TEID column, row and original colour across
            ' postbacks; a stored row at or past Items.Count is skipped because the grid may now
            ' hold fewer rows.
            li_PreviousTEIDCol = CShort(Session("PreviousTEIDCol"))
            li_PreviousRow = CShort(Session("PreviousRow"))
            gridTE.Items(li_PreviousRow).Cells(li_PreviousTEIDCol - 1).BackColor = Session("PreviousCellColor")
            gridTE.Items(li_PreviousRow).Cells(li_PreviousTEIDCol + 1).BackColor = Session("PreviousCellColor")
            gridTE.Items(li_PreviousRow).Cells(li_PreviousTEIDCol + 2).BackColor = Session("PreviousCellColor")
        End If

        ' The new cell is recorded before it is recoloured, so the stored colour is the original
        ' one from the cell left of the TEID and the next click can restore it.
        Session("PreviousTEIDCol") = lgCol
        Session("PreviousRow") = lgRow
        Session("PreviousCellColor") = gridTE.Items(lgRow).Cells(lgCol - 1).BackColor

        ' The same light yellow covers the cells at lgCol − 1, lgCol + 1 and lgCol + 2, leaving
        ' the TEID cell itself uncoloured.
        gridTE.Items(lgRow).Cells(lgCol - 1).BackColor = System.Drawing.Color.FromArgb(254, 230, 140)
        gridTE.Items(lgRow).Cells(lgCol + 1).BackColor = System.Drawing.Color.FromArgb(254, 230, 140)
        gridTE.Items(lgRow).Cells(lgCol + 2).BackColor = System.Drawing.Color.FromArgb(254, 230, 140)

        'Display time entry details.
        txtTEID.Text = strTEId
        ' txtTEID is set above before this call; saving is then disabled while an existing entry
        ' is shown.
        FillTimeEntryDetails()
        cmdSave.Enabled = False
        lnkSave.Enabled = False

    End Sub
    '*****************************************************************************
    'Sub: fp_FillWeekView
    '
    'Description: Adds data to dt_WeekView
    '*****************************************************************************
    Private Sub fp_FillWeekView(ByRef dt As DataTable, ByVal li_WVViewBy As Short, ByVal pTempDateFrom As Date)

        ' With no rows the grid is hidden and txtMsg is shown; the early exit also means l_Row is
        ' never Nothing at the final add after the loop.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then

            gridTE.Visible = False
            txtMsg.Visible = True
            Exit Sub
        End If

        gridTE.Visible = True
        txtMsg.Visible = False

        Dim ls_WVcode As String = String.Empty
        Dim ls_WVEmp As String = String.Empty
        Dim b_NewLine As Boolean = True
        Dim li_count As Integer = 1
        Dim l_Row As DataRow = Nothing
        Dim l_CurRow As DataRow = Nothing
        Dim ldblLineTotal As Decimal = 0
        ' l_dtTemp is the pivoted table bound to the grid: an ID column, then a TEID, activity and
        ' hours column for each day slot 1 to 7, then LineTotal.
        Dim l_dtTemp As New DataTable
        ' Indexes 1 to 7 hold the hours for each day slot; index 0 is not used.
        Dim ldblTotals(7) As Decimal

        'Columns of Employee side
        l_dtTemp.Columns.Add("ID")
        l_dtTemp.Columns.Add("TEID1")
        l_dtTemp.Columns.Add("AC1")
        l_dtTemp.Columns.Add("HRS1")
        l_dtTemp.Columns.Add("TEID2")
        l_dtTemp.Columns.Add("AC2")
        l_dtTemp.Columns.Add("HRS2")
        l_dtTemp.Columns.Add("TEID3")
        l_dtTemp.Columns.Add("AC3")
        l_dtTemp.Columns.Add("HRS3")
        l_dtTemp.Columns.Add("TEID4")
        l_dtTemp.Columns.Add("AC4")
        l_dtTemp.Columns.Add("HRS4")
        l_dtTemp.Columns.Add("TEID5")
        l_dtTemp.Columns.Add("AC5")
        l_dtTemp.Columns.Add("HRS5")
        l_dtTemp.Columns.Add("TEID6")
        l_dtTemp.Columns.Add("AC6")
        l_dtTemp.Columns.Add("HRS6")
        l_dtTemp.Columns.Add("TEID7")
        l_dtTemp.Columns.Add("AC7")
        l_dtTemp.Columns.Add("HRS7")
        l_dtTemp.Columns.Add("LineTotal")

        Dim lgCurrentDay As Int16
        lgCurrentDay = Weekday(pTempDateFrom)
        ' Each day's header shows the short weekday name and day of month in the current culture,
        ' for example (Mon-5); pTempDateFrom is slot 1, so headers sit at 3 + 4 × (slot − 1).
        gridTE.Columns(3).HeaderText = "(" & pTempDateFrom.ToString("ddd", System.Globalization.CultureInfo.CurrentCulture) & "-" & pTempDateFrom.Day & ")"
        gridTE.Columns(7).HeaderText = "(" & pTempDateFrom.AddDays(1).ToString("ddd", System.Globalization.CultureInfo.CurrentCulture) & "-" & pTempDateFrom.AddDays(1).Day & ")"
        gridTE.Columns(11).HeaderText = "(" & pTempDateFrom.AddDays(2).ToString("ddd", System.Globalization.CultureInfo.CurrentCulture) & "-" & pTempDateFrom.AddDays(2).Day & ")"
        gridTE.Columns(15).HeaderText = "(" & pTempDateFrom.AddDays(3).ToString("ddd", System.Globalization.CultureInfo.CurrentCulture) & "-" & pTempDateFrom.AddDays(3).Day & ")"
        gridTE.Columns(19).HeaderText = "(" & pTempDateFrom.AddDays(4).ToString("ddd", System.Globalization.CultureInfo.CurrentCulture) & "-" & pTempDateFrom.AddDays(4).Day & ")"
        gridTE.Columns(23).HeaderText = "(" & pTempDateFrom.AddDays(5).ToString("ddd", System.Globalization.CultureInfo.CurrentCulture) & "-" & pTempDateFrom.AddDays(5).Day & ")"
        gridTE.Columns(27).HeaderText = "(" & pTempDateFrom.AddDays(6).ToString("ddd", System.Globalization.CultureInfo.CurrentCulture) & "-" & pTempDateFrom.AddDays(6).Day & ")"

        Dim lgStart As Int16
        Dim lgEnd As Int16
        'Set the weekended day based on the first day shown
        Dim ldTEDate As Date
        Dim ldOldTEDate As Date
        ' lgStart and lgEnd are the first grid columns of the Sunday and Saturday groups, 1 + 4 ×
        ' (slot − 1). With a Monday start (Weekday 2), Saturday is slot 6, column 21, and Sunday
        ' is slot 7, column 25.
        Select Case Weekday(pTempDateFrom)
            Case 1
                lgStart = 1
                lgEnd = 25
            Case 2
                lgStart = 25
                lgEnd = 21
            Case 3
                lgStart = 21
                lgEnd = 17
            Case 4
                lgStart = 17
                lgEnd = 13
            Case 5
                lgStart = 13
                lgEnd = 9
            Case 6
                lgStart = 9
                lgEnd = 5
            Case 7
                lgStart = 5
                lgEnd = 1
        End Select

        ' Only the columns at offsets 0, 2 and 3 of each weekend group are shown, hidden or
        ' coloured; offset 1 is left as it is.
        If Session("ShowWeekEnds") = True Then
            gridTE.Columns(lgEnd).Visible = True
            gridTE.Columns(lgEnd + 2).Visible = True
            gridTE.Columns(lgEnd + 3).Visible = True

            gridTE.Columns(lgStart).Visible = True
            gridTE.Columns(lgStart + 2).Visible = True
            gridTE.Columns(lgStart + 3).Visible = True

            gridTE.Columns(lgEnd).HeaderStyle.BackColor = System.Drawing.Color.Coral
            gridTE.Columns(lgEnd + 2).HeaderStyle.BackColor = System.Drawing.Color.Coral
            gridTE.Columns(lgEnd + 3).HeaderStyle.BackColor = System.Drawing.Color.Coral

            gridTE.Columns(lgStart).HeaderStyle.BackColor = System.Drawing.Color.Coral
            gridTE.Columns(lgStart + 2).HeaderStyle.BackColor = System.Drawing.Color.Coral
            gridTE.Columns(lgStart + 3).HeaderStyle.BackColor = System.Drawing.Color.Coral

            gridTE.Columns(lgEnd).ItemStyle.BackColor = System.Drawing.Color.BlanchedAlmond
            gridTE.Columns(lgEnd + 2).ItemStyle.BackColor = System.Drawing.Color.BlanchedAlmond
            gridTE.Columns(lgEnd + 3).ItemStyle.BackColor = System.Drawing.Color.BlanchedAlmond

            gridTE.Columns(lgStart).ItemStyle.BackColor = System.Drawing.Color.BlanchedAlmond
            gridTE.Columns(lgStart + 2).ItemStyle.BackColor = System.Drawing.Color.BlanchedAlmond
            gridTE.Columns(lgStart + 3).ItemStyle.BackColor = System.Drawing.Color.BlanchedAlmond
        Else
            gridTE.Columns(lgEnd).Visible = False
            gridTE.Columns(lgEnd + 2).Visible = False
            gridTE.Columns(lgEnd + 3).Visible = False
            gridTE.Columns(lgStart).Visible = False
            gridTE.Columns(lgStart + 2).Visible = False
            gridTE.Columns(lgStart + 3).Visible = False
        End If

        Dim li_WDBinder As Integer
        Dim li_WDStep As Short
        Dim lgIndex As Int16
        ' Rows are read in the order of dt and grouped into lines, where entries with the same ID
        ' on later dates fill one line, one slot per day. Lines only group this way when dt is
        ' ordered by ID and then date.
        For lgIndex = 0 To dt.Rows.Count - 1 Step 1
            ' The first row has no open line to close, so the check is skipped while li_count is
            ' 1.
            If li_count <> 1 Then
                ' switch all the New emp to same code so that if the last code and the new code equals, the keep going the new line
                ' else if the code has changed, add the current line to datatable
                Select Case li_WVViewBy
                    Case 0 'Activity View
                        ls_WVEmp = dt.Rows(lgIndex).Item("ProjectID") & ""
                    Case 1 'Employee View
                        ls_WVEmp = dt.Rows(lgIndex).Item("EmployeeID") & ""
                    Case 2 'Project View (for the employee )
                        ls_WVEmp = dt.Rows(lgIndex).Item("ProjectID") & ""
                End Select
                ldTEDate = dt.Rows(lgIndex).Item("TEDate")
                ' A new ID, or a second entry on the same date as the last one, closes the open
                ' line with its total so the entry starts a fresh line.
                If ls_WVEmp.Trim() <> ls_WVcode.Trim() Or _
                    ldTEDate = ldOldTEDate Then
                    l_Row.Item("LineTotal") = ldblLineTotal
                    ldblLineTotal = 0
                    l_dtTemp.Rows.Add(l_Row)
                    l_Row = Nothing
                    b_NewLine = True
                End If
            End If



            Do ' if there is a new line, need to loop until everything is moved to dt

                ' A new line takes its ID from the column the view uses: ProjectID for views 0 and
                ' 2, EmployeeID for view 1.
                If b_NewLine = True Then '' new line
                    l_Row = l_dtTemp.NewRow
                    l_Row.BeginEdit()
                    Select Case li_WVViewBy
                        Case 0 'Activity View
                            l_Row.Item("ID") = dt.Rows(lgIndex).Item("ProjectID") & ""
                        Case 1 'Employee View
                            l_Row.Item("ID") = dt.Rows(lgIndex).Item("EmployeeID") & ""
                        Case 2 'Project View (for the employee )
                            l_Row.Item("ID") = dt.Rows(lgIndex).Item("ProjectID") & ""
                    End Select

                    l_Row.EndEdit()

                    'Place the entry in the column of its weekday
                    li_WDBinder = Weekday(dt.Rows(lgIndex).Item("TEdate"), FirstDayOfWeek.Sunday)
                    ' Maps the entry's weekday to slot 1 to 7 relative to pTempDateFrom. With a
                    ' Monday start the step is 1: a Monday (2) gives slot 1, and a Sunday (1)
                    ' gives 7 + 1 − 1 = 7.
                    li_WDStep = Weekday(pTempDateFrom, FirstDayOfWeek.Sunday) - 1 'sun=0,mon..sat

                    If li_WDBinder > li_WDStep Then
                        li_WDBinder = li_WDBinder - li_WDStep
                    Else
                        li_WDBinder = 7 + li_WDBinder - li_WDStep
                    End If

                    l_Row.BeginEdit()
                    l_Row.Item("Hrs" & li_WDBinder) = dt.Rows(lgIndex).Item("aHours") & ""
                    l_Row.Item("AC" & li_WDBinder) = dt.Rows(lgIndex).Item("ActivityID") & ""
                    l_Row.Item("TEID" & li_WDBinder) = dt.Rows(lgIndex).Item("TEID").ToString
                    ldblLineTotal += dt.Rows(lgIndex).Item("aHours")
                    ' Hours go into both the line total and the day slot's column total.
                    ldblTotals(li_WDBinder) += dt.Rows(lgIndex).Item("aHours")

                    b_NewLine = False
                    l_Row.EndEdit()
                    Exit Do

                ElseIf ldTEDate > ldOldTEDate Then
                    li_WDBinder = Weekday(dt.Rows(lgIndex).Item("TEdate"), FirstDayOfWeek.Sunday)
                    li_WDStep = Weekday(pTempDateFrom, FirstDayOfWeek.Sunday) - 1 'sun=0,mon..sat

                    If li_WDBinder > li_WDStep Then
                        li_WDBinder = li_WDBinder - li_WDStep
                    Else
                        li_WDBinder = 7 + li_WDBinder - li_WDStep
                    End If

                    l_Row.BeginEdit()
                    l_Row.Item("Hrs" & li_WDBinder) = dt.Rows(lgIndex).Item("aHours") & ""
                    l_Row.Item("AC" & li_WDBinder) = dt.Rows(lgIndex).Item("ActivityID") & ""
                    l_Row.Item("TEID" & li_WDBinder) = dt.Rows(lgIndex).Item("TEID").ToString
                    ldblLineTotal += dt.Rows(lgIndex).Item("aHours")
                    ldblTotals(li_WDBinder) += dt.Rows(lgIndex).Item("aHours")

                    b_NewLine = False
                    l_Row.EndEdit()
                    Exit Do

                Else
                    ' An earlier date with the same ID closes the open line; the loop then runs
                    ' again with b_NewLine set and starts a new line for this entry.
                    l_Row.Item("LineTotal") = ldblLineTotal
                    ldblLineTotal = 0
                    l_dtTemp.Rows.Add(l_Row)
                    b_NewLine = True
                End If 'end if...if row is empty
            Loop

            ' The current ID and date are kept for comparison with the next row.
            Select Case li_WVViewBy
                Case 0 'Activity View
                    ls_WVcode = dt.Rows(lgIndex).Item("ProjectID") & ""
                Case 1 'Employee View
                    ls_WVcode = dt.Rows(lgIndex).Item("EmployeeID") & ""
                Case 2 'Project View (for the employee )
                    ls_WVcode = dt.Rows(lgIndex).Item("ProjectID") & ""
            End Select

            ldOldTEDate = dt.Rows(lgIndex).Item("TEDate")

            li_count = li_count + 1
        Next

        ' The last open line is added here, since no later row closes it.
        l_Row.Item("LineTotal") = ldblLineTotal
        l_dtTemp.Rows.Add(l_Row)

        Dim decGrandTotal As Decimal
        For lgIndex = 1 To 7
            ' Day footers sit at columns 4, 8 and on up to 28, with the grand total at column 29;
            ' the day totals drop trailing zeros while the grand total keeps two decimals.
            gridTE.Columns(lgIndex * 4).FooterText = Format(ldblTotals(lgIndex), "####.##")
            decGrandTotal += ldblTotals(lgIndex)
        Next
        gridTE.Columns(29).FooterText = Format(decGrandTotal, "####.00")
        gridTE.Columns(0).FooterText = "Total"

        ' Binding comes after all header, visibility and footer settings are made.
        gridTE.DataSource = l_dtTemp
        gridTE.DataBind()

    End Sub
    ''' <summary>
    ''' The image button and the link both run the same week move.
    ''' </summary>
    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        fp_NextWeek()
    End Sub
    Private Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        fp_NextWeek()
    End Sub
    Private Sub fp_NextWeek()
        Dim ldTemp As String
        Dim ldTODAY As Date

        ldTemp = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue) 'Current Date
        ' The selected date moves forward seven days and is written back to the three dropdowns,
        ' which set the week shown after the refresh.
        ldTODAY = DateAdd(DateInterval.Day, 7, DateValue(ldTemp))
        ddDay.SelectedValue = Microsoft.VisualBasic.DateAndTime.Day(ldTODAY)
        ddMonth.SelectedValue = Month(ldTODAY)
        ddYear.SelectedValue = Year(ldTODAY)

        'Need to have the sort order
        If Session("TCWV_TC2GridSortOrder") IsNot Nothing Then
            ' Without a stored grid sort order the refresh falls back to ascending.
            fp_Refresh(0, Session("TCWV_TC2GridSortOrder"))
        Else
            fp_Refresh(0, "ASC")
        End If

    End Sub
    Private Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        fp_PreviousWeek()
    End Sub
    Private Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        fp_PreviousWeek()
    End Sub
    Private Sub fp_PreviousWeek()
        Dim ldTemp As String
        Dim ldTODAY As Date

        ' Nothing happens when the selected date is exactly 1 January 1980.
        If ddMonth.SelectedValue = "1" And ddDay.SelectedValue = "1" And ddYear.SelectedValue = "1980" Then
            Exit Sub
        End If

        ldTemp = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue) 'Current Date
        ' Same steps as fp_NextWeek, but seven days back, then a refresh with the stored sort
        ' order or ascending.
        ldTODAY = DateAdd(DateInterval.Day, -7, DateValue(ldTemp))
        ddDay.SelectedValue = Microsoft.VisualBasic.DateAndTime.Day(ldTODAY)
        ddMonth.SelectedValue = Month(ldTODAY)
        ddYear.SelectedValue = Year(ldTODAY)

        If Session("TCWV_TC2GridSortOrder") IsNot Nothing Then
            fp_Refresh(0, Session("TCWV_TC2GridSortOrder"))
        Else
            fp_Refresh(0, "ASC")
        End If

    End Sub
End Class
