Imports WebSuite.mdlGProc

Partial Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Web Form Designer Generated Code "

#End Region

    ''' <summary>
    ''' Rebuilds the week grid for the ID in txtEmpProj and for the week that holds the date in the
    ''' three dropdowns. It sets the day headers, loads that week's ExpenseLog rows into dtNew, adds
    ''' auto-fill or blank rows, binds the grid and recomputes the unit totals. Page_Load calls it
    ''' on first load when an ID is entered, and so do cmdRefresh_Click and fp_PreviousWeek.
    ''' </summary>
    Private Sub fp_Refresh()
        ' Page_Load stores "10" when the user setting is empty, and CShort throws here on
        ' non-numeric text before anything is loaded.
        Dim li_counter As Short = CShort(Session("AUTOFILL_SIMPLE_ROWCOUNT"))
        Dim psERFilter As String = txtEmpProj.Text
        Dim strELEDate As String = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        Dim strBeginDate As String = ""
        Dim strEndDate As String = ""
        ' GetDateFilter moves the dropdown date back to the first day of its week and returns the
        ' ELDate BETWEEN clause for seven days. Through ByRef it also fills strBeginDate and
        ' strEndDate with the plain start and end date strings.
        Dim strDateFilter As String = GetDateFilter(psERFilter, strELEDate, False, strBeginDate, strEndDate)
        Dim startDate As Date
        Dim li_Cnt As Integer
        Dim li_DayCount As Short

        'set table header
        Try

            ' Each day owns two adjacent grid columns, so li_DayCount steps 0, 2 ... 12 while
            ' li_Cnt counts day offsets 0 to 6. Offset 2 labels columns 7 and 8 with text such as
            ' Wed<BR>15. The empty Catch swallows any error while labelling, and loading still
            ' goes on.
            If strBeginDate <> "" Then
                startDate = CDate(strBeginDate)
                li_Cnt = 0
                For li_DayCount = 0 To 12 Step 2

                    ''Setup Table header
                    Dim EndDate As Date = DateAdd(DateInterval.Day, li_Cnt, startDate)
                    gridELSimple.Columns(li_DayCount + 3).HeaderText = Format(EndDate, "ddd") & "<BR>" & DateAdd(DateInterval.Day, li_Cnt, startDate).Day
                    gridELSimple.Columns(li_DayCount + 4).HeaderText = gridELSimple.Columns(li_DayCount + 3).HeaderText

                    ''Setup Table column Color
                    If EndDate.DayOfWeek = DayOfWeek.Saturday Or EndDate.DayOfWeek = DayOfWeek.Sunday Then
                        ' Weekend headers turn firebrick. Assigning Nothing gives an empty Color,
                        ' which puts weekday headers back to the default colour when the week
                        ' shifts.
                        gridELSimple.Columns(li_DayCount + 3).HeaderStyle.ForeColor = System.Drawing.Color.Firebrick
                        gridELSimple.Columns(li_DayCount + 4).HeaderStyle.ForeColor = System.Drawing.Color.Firebrick
                    Else
                        gridELSimple.Columns(li_DayCount + 3).HeaderStyle.ForeColor = Nothing
                        gridELSimple.Columns(li_DayCount + 4).HeaderStyle.ForeColor = Nothing
                    End If
                    li_Cnt += 1
                Next li_DayCount
            End If
        Catch excp As Exception

        End Try

        Dim ls_SQL As String = ""
        ' GrpFld joins project, expense and description into one key. Ordering by it and then by
        ' date keeps each group's records together in date order, which the row-merging loop below
        ' depends on.
        ls_SQL = "SELECT ProjectID + ExpID + ELDescription AS GrpFld, ExpenseLog.ELDate, "
        ls_SQL &= "ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, "
        ls_SQL &= "ExpenseLog.ELID, ExpenseLog.ELUnits, ExpenseLog.ELCost, ExpenseLog.ELBillable, "
        ls_SQL &= "ExpenseLog.ELBilled, ExpenseLog.ELPosted, ExpenseLog.ELMemo "
        ls_SQL &= "FROM ExpenseLog "
        ls_SQL &= "WHERE " & strDateFilter & " "
        ls_SQL &= "AND (EmployeeID = '" & Replace(txtEmpProj.Text, "'", "''") & "') "
        ls_SQL &= "ORDER BY ProjectID + ExpID + ELDescription,ExpenseLog.ELDate;"

        ' The same date and employee condition is kept so that the sum queries at the end of this
        ' method count the records loaded here, narrowed further by gs_EmpFilter.
        Session("ELST_Where") = "WHERE " & strDateFilter & " AND (EmployeeID = '" & Replace(txtEmpProj.Text, "'", "''") & "') "
        Session("ItemID") = txtEmpProj.Text

        Dim dt As New System.Data.DataTable
        dt.BeginLoadData()
        ' gf_GetDataTable returns its own table, which replaces the empty one created above.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_SQL, 0, 1000, Session("MaximumRecords"), True)
        dt.EndLoadData()

        ' The empty previous group makes the first record start a new grid row whenever its group
        ' text is not empty.
        Dim ls_PrevDate As String = "01/01/1920"
        Dim ls_PrevRecordForm As String = ""
        Dim ls_CurrELDate As String = ""
        Dim ls_CurrRecordForm As String = ""
        Dim iColumnIndex As Integer
        Dim ldr_row As DataRow = Nothing
        Dim ls_ColumnCount As String = ""


        'Arrays used to setup the footers
        Dim af_DayTotalUnits(6) As Double
        Dim af_DayTotalCost(6) As Double

        'Created a new data table to hold the records
        Dim dtAutoFill As New System.Data.DataTable
        ' Clear removes the rows but keeps the 54 columns from DefineDataTable, so the same table,
        ' which on postback is the one read from ViewState, is refilled.
        If Not dtNew Is Nothing Then
            If dtNew.Rows.Count > 0 Then dtNew.Clear()
        End If

        If Not dt Is Nothing Then

            For i As Integer = 0 To dt.Rows.Count - 1
                ls_CurrELDate = dt.Rows(i).Item("ELDate") & ""
                ls_CurrRecordForm = dt.Rows(i).Item("GrpFld") & ""

                ' A record joins the current grid row only when it has the same group and a
                ' strictly later date. Two records of one group on the same day therefore go into
                ' two separate rows: Monday 2 units and Monday 3 units give two rows, not one row
                ' with 5.
                If ls_CurrRecordForm = ls_PrevRecordForm And CDate(ls_CurrELDate) > CDate(ls_PrevDate) Then
                    'Add Total Units to the last column
                    ldr_row("RowTotal") = CDec(ldr_row("RowTotal")) + dt.Rows(i).Item("ELUnits")  'Total Units
                    ldr_row("RowTotalCost") = CDec(ldr_row("RowTotalCost")) + dt.Rows(i).Item("ELCost")  'Total Cost

                    ' DayOfWeek counts Sunday as 0, while FirstDayOfWeek counts Sunday as 1, so
                    ' the +1 lines the two up. With FirstDayOfWeek 2, a Wednesday (3) gives slot 2
                    ' and a Sunday (0) gives -1, which the wrap below turns into 6. For
                    ' FirstDayOfWeek 1 to 7 the result is always 0 to 6.
                    iColumnIndex = CDate(dt.Rows(i).Item("ELDate")).DayOfWeek
                    ls_ColumnCount = CStr(iColumnIndex - CInt(Session("FirstDayOfWeek")) + 1)

                    If CDbl(ls_ColumnCount) < 0 Then
                        ls_ColumnCount = CDbl(ls_ColumnCount) + 7
                    End If
                    ' The suffix picks one of the seven per-day groups built by DefineDataTable,
                    ' so H2, A2, ELID2 and the rest of that group all belong to the third day of
                    ' the week.
                    ldr_row("H" & ls_ColumnCount) = dt.Rows(i).Item("ELUnits")
                    ldr_row("A" & ls_ColumnCount) = dt.Rows(i).Item("ELCost")
                    ldr_row("ELID" & ls_ColumnCount) = dt.Rows(i).Item("ELID")
                    ldr_row("ELBillable" & ls_ColumnCount) = dt.Rows(i).Item("ELBillable")
                    ldr_row("ELBilled" & ls_ColumnCount) = dt.Rows(i).Item("ELBilled")
                    ldr_row("ELPosted" & ls_ColumnCount) = dt.Rows(i).Item("ELPosted")

                    If Not IsDBNull(dt.Rows(i).Item("ELMemo")) Then
                        ' Memo text goes through CRTF2Text before it is shown, and a null memo
                        ' becomes an empty string.
                        ldr_row("ELMemo" & ls_ColumnCount) = CRTF2Text(CStr(dt.Rows(i).Item("ELMemo")))
                    Else
                        ldr_row("ELMemo" & ls_ColumnCount) = ""
                    End If

                    ls_PrevDate = dt.Rows(i).Item("ELDate") & ""
                    ls_PrevRecordForm = dt.Rows(i).Item("GrpFld") & ""

                    ' The slot string is converted to an index implicitly, so "2" adds to
                    ' af_DayTotalUnits(2).
                    af_DayTotalUnits(ls_ColumnCount) += dt.Rows(i).Item("ELUnits")
                    af_DayTotalCost(ls_ColumnCount) += dt.Rows(i).Item("ELCost")
                    ' add the last row to the dataset
                    If i = dt.Rows.Count - 1 Then
                        'Add the row that contains the total to the dataset
                        dtNew.Rows.Add(ldr_row)
                    End If
                Else
                    ' A new group, or a date that is not later than the previous one, closes the
                    ' row under construction. Rows reach dtNew only when the next row starts or at
                    ' the last record, so the final row is still added.
                    If Not ldr_row Is Nothing Then dtNew.Rows.Add(ldr_row)

                    ldr_row = dtNew.NewRow

                    ls_PrevDate = dt.Rows(i).Item("ELDate") & ""
                    ls_PrevRecordForm = dt.Rows(i).Item("GrpFld") & ""

                    ldr_row("ProjectID") = dt.Rows(i).Item("ProjectID") & ""
                    ldr_row("ExpID") = dt.Rows(i).Item("ExpID") & ""
                    ldr_row("ELDescription") = dt.Rows(i).Item("ELDescription") & ""

                    ' The first record's units and cost are stored as text by the & ""
                    ' concatenation.
                    ldr_row("RowTotal") = dt.Rows(i).Item("ELUnits") & "" 'Total Units
                    ldr_row("RowTotalCost") = dt.Rows(i).Item("ELCost") & "" 'Total Cost

                    iColumnIndex = CDate(dt.Rows(i).Item("ELDate")).DayOfWeek
                    ls_ColumnCount = CStr(iColumnIndex - CInt(Session("FirstDayOfWeek")) + 1)

                    If CDbl(ls_ColumnCount) < 0 Then
                        ls_ColumnCount = CDbl(ls_ColumnCount) + 7
                    End If
                    ldr_row("H" & ls_ColumnCount) = dt.Rows(i).Item("ELUnits")
                    ldr_row("A" & ls_ColumnCount) = dt.Rows(i).Item("ELCost")
                    ldr_row("ELID" & ls_ColumnCount) = dt.Rows(i).Item("ELID")
                    ldr_row("ELBillable" & ls_ColumnCount) = dt.Rows(i).Item("ELBillable")
                    ldr_row("ELBilled" & ls_ColumnCount) = dt.Rows(i).Item("ELBilled")
                    ldr_row("ELPosted" & ls_ColumnCount) = dt.Rows(i).Item("ELPosted")

                    If Not IsDBNull(dt.Rows(i).Item("ELMemo")) Then
                        ldr_row("ELMemo" & ls_ColumnCount) = CRTF2Text(CStr(dt.Rows(i).Item("ELMemo")))
                    Else
                        ldr_row("ELMemo" & ls_ColumnCount) = ""
                    End If

                    af_DayTotalUnits(ls_ColumnCount) += dt.Rows(i).Item("ELUnits")
                    af_DayTotalCost(ls_ColumnCount) += dt.Rows(i).Item("ELCost")
                    ' Same end-of-data check as in the merge branch, so a result with one record
                    ' adds its row here.
                    If i = dt.Rows.Count - 1 Then
                        'add the last row to the dataset
                        dtNew.Rows.Add(ldr_row)
                    End If
                End If
            Next

            Dim ColCounter As Integer = 0
            Dim ld_TotalUnits As Double
            Dim ld_TotalCost As Double
            ' Footers use the same two-columns-per-day layout as the headers. "###0.##" drops
            ' trailing zeros, so 7.50 shows as 7.5 and 0 shows as 0.
            For j As Integer = 0 To 12 Step 2
                gridELSimple.Columns(j + 3).FooterText = Format(af_DayTotalUnits(ColCounter), "###0.##")
                gridELSimple.Columns(j + 4).FooterText = Format(af_DayTotalCost(ColCounter), "###0.##")
                ld_TotalUnits += af_DayTotalUnits(ColCounter)
                ld_TotalCost += af_DayTotalCost(ColCounter)
                ColCounter += 1
            Next
            ' Column 17 shows the week total of units or of cost, depending on optUnits, always
            ' with two decimals, so 12.5 becomes 12.50.
            If optUnits.Checked = True Then
                gridELSimple.Columns(17).FooterText = Format(ld_TotalUnits, "###0.00")
            Else
                gridELSimple.Columns(17).FooterText = Format(ld_TotalCost, "###0.00")
            End If

            'Auto Fill
            Dim li_TempCnt As Integer
            Dim li_RC As Integer
            Dim ldrArray() As DataRow
            ' li_cnt is the same variable as li_Cnt above, because VB names ignore case. It now
            ' holds the number of rows built from the week's records, since dt is never Nothing
            ' inside this block.
            If dt Is Nothing Then
                li_cnt = 0
            Else
                li_cnt = dtNew.Rows.Count
            End If
            ' Auto-fill and blank padding apply only when the week produced fewer than five rows.
            If li_cnt < 5 Then
                If li_cnt > 0 Then
                    ' With some rows already present, recent groups come from the employee's
                    ' history. TOP takes the row-count setting pasted into the SQL, the joins keep
                    ' only active expenses and active projects, and the newest groups come first.
                    If Session("AUTOFILL_SIMPLE_TC") = True Then
                        ls_SQL = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription) AS GrpFld, Max(ExpenseLog.ProjectID) as MaxofProjectID, "
                        ls_SQL &= " Max(ExpenseLog.ExpID)  as MaxofExpID , Max(ExpenseLog.ELDescription) as MaxofELDescription , MAX(ExpenseLog.ELDate) AS MaxOfELDate"
                        ls_SQL &= " FROM (ExpenseLog"
                        ls_SQL &= " INNER JOIN Expense ON ExpenseLog.ExpID = Expense.ExpID)"
                        ls_SQL &= " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"
                        ls_SQL &= " WHERE ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' "
                        ls_SQL &= " AND (Expense.IsInActive IS NULL OR Expense.IsInActive = 0) AND (Project.ProjectStatus = 'Active')"
                        ls_SQL &= " GROUP BY ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription "
                        ls_SQL &= " ORDER BY MAX(ExpenseLog.ELDate) DESC;"
                        Session("ItemID") = txtEmpProj.Text
                        ' From here on, dt holds this history result, not the week's records.
                        dt.BeginLoadData()
                        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_SQL, 0, 1000, Session("MaximumRecords"), True)
                        dt.EndLoadData()

                        If Not dt Is Nothing Then
                            If dt.Rows.Count > 0 Then
                                li_counter = CShort(li_counter - dt.Rows.Count - 1)
                                For li_RC = 0 To dt.Rows.Count - 1
                                    ldr_row = dtNew.NewRow
                                    ldr_row("ProjectID") = dt.Rows(li_RC).Item("MaxofProjectID") & ""
                                    ldr_row("ExpID") = dt.Rows(li_RC).Item("MaxofExpID") & ""
                                    ldr_row("ELDescription") = dt.Rows(li_RC).Item("MaxofELDescription") & ""
                                    ' A history group is appended only if no row in dtNew has the
                                    ' same project, expense and description. Quotes in the two IDs
                                    ' are doubled, and the description goes through gf_CleanString
                                    ' before it is placed in the filter.
                                    ldrArray = dtNew.Select("ProjectID = '" & Replace(CStr(ldr_row("ProjectID")), "'", "''") & "' AND ExpID = '" & Replace(CStr(ldr_row("ExpID")), "'", "''") & "' AND ELDescription = '" & gf_CleanString(CStr(ldr_row("ELDescription"))) & "'")
                                    If ldrArray.Length = 0 Then
                                        dtNew.Rows.Add(ldr_row)
                                        li_counter = CShort(li_counter - dt.Rows.Count - 1)
                                    End If
                                Next
                            Else
                                ' When the history is empty, li_counter blank rows are added. VB
                                ' evaluates the For bound once, so decrementing li_counter inside
                                ' the loop does not shorten it. With the default of 10, ten blank
                                ' rows are added.
                                For li_cnt = 1 To li_counter
                                    Dim ldr_Blank As DataRow = dtNew.NewRow
                                    dtNew.Rows.Add(ldr_Blank)
                                    li_counter = CShort(li_counter - 1)
                                Next
                            End If
                        End If
                    Else
                        ' With auto-fill off, blank rows bring the count up to five. Two existing
                        ' rows gain blanks at positions 3, 4 and 5.
                        For li_TempCnt = li_cnt + 1 To 5
                            Dim ldr_Blank As DataRow = Nothing
                            ldr_Blank = dtNew.NewRow
                            dtNew.Rows.Add(ldr_Blank)
                        Next li_TempCnt
                    End If
                Else
                    ' With no rows from this week, history groups are added directly with no
                    ' duplicate check, since dtNew is empty at this point.
                    If Session("AUTOFILL_SIMPLE_TC") = True Then
                        ls_SQL = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription) AS GrpFld, Max(ExpenseLog.ProjectID) as MaxofProjectID, "
                        ls_SQL &= " Max(ExpenseLog.ExpID)  as MaxofExpID , Max(ExpenseLog.ELDescription) as MaxofELDescription , MAX(ExpenseLog.ELDate) AS MaxOfELDate"
                        ls_SQL &= " FROM (ExpenseLog"
                        ls_SQL &= " INNER JOIN Expense ON ExpenseLog.ExpID = Expense.ExpID)"
                        ls_SQL &= " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"
                        ls_SQL &= " WHERE ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' "
                        ls_SQL &= " AND (Expense.IsInActive IS NULL OR Expense.IsInActive = 0) AND (Project.ProjectStatus = 'Active')"
                        ls_SQL &= " GROUP BY ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription "
                        ls_SQL &= " ORDER BY MAX(ExpenseLog.ELDate) DESC;"

                        Session("ItemID") = txtEmpProj.Text
                        dtAutoFill.BeginLoadData()
                        dtAutoFill = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_SQL, 0, 1000, Session("MaximumRecords"), True)
                        dtAutoFill.EndLoadData()

                        For li_TempCnt = 0 To dtAutoFill.Rows.Count - 1
                            ldr_row = dtNew.NewRow
                            ldr_row("ProjectID") = dtAutoFill.Rows(li_TempCnt).Item("MaxofProjectID") & ""
                            ldr_row("ExpID") = dtAutoFill.Rows(li_TempCnt).Item("MaxofExpID") & ""
                            ldr_row("ELDescription") = dtAutoFill.Rows(li_TempCnt).Item("MaxofELDescription") & ""
                            dtNew.Rows.Add(ldr_row)
                        Next
                    End If
                End If
            End If

            ' Applies after every branch above, so the grid shows at least five rows. Three rows,
            ' for example, gain two blanks.
            If dtNew.Rows.Count < 5 Then
                For iCounter As Integer = dtNew.Rows.Count + 1 To 5
                    Dim dr_blank As DataRow = dtNew.NewRow()
                    dtNew.Rows.Add(dr_blank)
                Next

            End If

            gridELSimple.DataSource = dtNew
            gridELSimple.DataBind()

        End If

        dt = Nothing

        fp_SaveDisplaySettings()

        fs_InsertedGUIDArray = ""
        fs_deletedGUIDArray = ""
        fs_notdeletedGUIDArray = ""
        fs_updatedGUIDArray = ""
        fs_notupdatedGUIDArray = ""

        'Set the select statement for the total shown in the entry screen
        Dim ls_Total As String = gf_ExecuteQueryScalar("SELECT SUM(ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & ";", CType(Session("cnGlobal"), OleDb.OleDbConnection))

        ' An empty scalar result, as when no records match, counts as zero.
        If ls_Total = "" Then ls_Total = "0"

        lblTotalUnits.Visible = True
        ' FormatNumber uses the Session("No_Decimals") digit count, the same value Page_Load puts
        ' in txtDecPlaces.
        lblTotalUnits.Text = "Total Units = " & FormatNumber(ls_Total, Session("No_Decimals"))

        'Calcuate total Billable Percentage
        ls_SQL = "SELECT SUM(ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & " "
        ' Billable means ELBillable stored as -1, and the non-billable sum below uses 0. Any other
        ' stored value counts only in the total.
        ls_SQL &= "AND (ELBillable = -1);"

        Dim ls_BillableTotal As String = gf_ExecuteQueryScalar(ls_SQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        If ls_BillableTotal = "" Then ls_BillableTotal = "0"

        lblTotalUnits.Visible = True
        lblTotalBillablePerc.Visible = True
        lblBillableUnits.Visible = True
        lblNonBillableUnits.Visible = True
        ' The zero check avoids a division by zero. Otherwise 30 billable units out of 40 give 75,
        ' shown as 75.00% with two decimals.
        If ls_Total = "0" Then
            lblTotalBillablePerc.Text = "Billable% = 0"
            lblBillableUnits.Text = "Billable Units = 0"
        Else
            lblTotalBillablePerc.Text = "Billable% = " & FormatNumber(100 * CDbl(ls_BillableTotal) / CDbl(ls_Total), Session("No_Decimals")) & "%"
            lblBillableUnits.Text = "Billable Units = " & ls_BillableTotal
        End If

        ls_SQL = "SELECT SUM(ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & " "
        ls_SQL &= "AND (ELBillable = 0);"
        ls_BillableTotal = gf_ExecuteQueryScalar(ls_SQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        If ls_BillableTotal = "0" Or ls_BillableTotal = "" Then
            lblNonBillableUnits.Text = "Non Billable Units = 0"
        Else
            lblNonBillableUnits.Text = "Non Billable Units = " & ls_BillableTotal
        End If

        ' All four labels end this method hidden, even though their text has just been updated.
        lblTotalUnits.Visible = False
        lblTotalBillablePerc.Visible = False
        lblBillableUnits.Visible = False
        lblNonBillableUnits.Visible = False

        ' Points the attach-files link at the client function openFileAttachment with the argument
        ' 1.
        lnkAttachFiles.Attributes.Add("href", "javascript:openFileAttachment(1)")
    End Sub

    ''' <summary>
    ''' Checks an entry date against the number of days allowed before and after today, and returns
    ''' True when the entry may be recorded.
    ''' </summary>
    Private Function ff_AdjustDateBeyondSystemSettings(ByVal pELEntrydate As String) As Boolean
        Dim ls_Message As String = ""
        Dim intNumofDays As Integer

        ' Day count from the entry date to today, using date parts only. An entry three days ago
        ' gives 3, and one two days ahead gives -2.
        intNumofDays = DateDiff(DateInterval.Day, CDate(pELEntrydate), (CDate(Now().ToShortDateString())))
        'differnce between entered Data and current day

        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            ' An unset giTEAdjustDateBeyondSystemSettings also takes this branch. CInt of a
            ' missing limit gives 0, which allows only today in that direction.
            Dim intOlderDays As Integer = CInt(Session("DATE_ENT_OLDER_EXP"))
            Dim intGreaterDays As Integer = CInt(Session("DATE_ENT_GREATER_EXP"))
            Select Case intNumofDays
                ' An entry dated today is always allowed.
                Case Is = 0
                    Return True
                ' Past dates pass up to the older limit, inclusive. With a limit of 30, an entry
                ' 30 days old is allowed and one 31 days old is refused.
                Case Is > 0
                    'Checks toensure entered date is less than or equar to allowable expenses days older 
                    If intNumofDays <= intOlderDays Then
                        Return True
                    Else
                        ls_Message = "Your security settings restrict you from recording a expense entry \n"
                        ls_Message &= "that is more than " & intOlderDays & " days old."
                        Return False
                    End If
                ' Future dates are compared by size. With a limit of 7, seven days ahead passes
                ' and eight days ahead is refused.
                Case Is < 0
                    'find the difference between allowable and entered date
                    'checks to ensure entered date is no more than date_ent_greater_exp in the future
                    If -intNumofDays <= intGreaterDays Then
                        Return True
                    Else
                        ls_Message = "Your security settings restrict you from recording a expense entry \n"
                        ls_Message &= "that is more than " & intGreaterDays & " days in advance."
                        Return False
                    End If
            End Select
        End If
        ' With the permission set, every date is accepted.
        Return True
    End Function

End Class
