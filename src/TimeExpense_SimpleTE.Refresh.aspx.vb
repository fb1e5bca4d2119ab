Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private Sub fp_Refresh()

        Dim iMaxRows As Short

        ' Used below only when the recent-entries query comes back empty: a blank row is then
        ' added for each of these rows.
        iMaxRows = Session("AUTOFILL_SIMPLE_ROWCOUNT")

        ' Date Filter
        ' -----------
        Dim sEmpId As String
        Dim sDate As String
        Dim sDateFilter As String
        Dim dDateFilter As String
        Dim sCritFirstDay As String

        sEmpId = txtEmpProj.Text
        ' The selected date is built from the three day, month and year dropdowns.
        sDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        dDateFilter = ""
        sCritFirstDay = ""
        ' dDateFilter is cleared before this call. The column headers below are relabelled only if
        ' it is no longer empty afterwards.
        sDateFilter = GetDateFilter(sEmpId, CDate(sDate), False, dDateFilter, sCritFirstDay)

        ' --= Set Grid Headers =--
        Dim d As Date
        Dim i As Short
        Dim dv As DateTime
        Dim cDefault As System.Drawing.Color

        ' Any failure while relabelling the headers is swallowed, and the grid keeps its previous
        ' headers.
        Try
            ' Grid columns 3 to 9 are the seven day columns. Each header shows the short weekday
            ' name, a line break and the day of the month, starting from dDateFilter. Saturdays
            ' and Sundays are shown in Firebrick. cDefault is never assigned, so it stays
            ' Color.Empty and other days get no explicit colour.
            If dDateFilter <> "" Then
                d = CDate(dDateFilter)
                For i = 0 To 6
                    dv = DateAdd(DateInterval.Day, i, d)
                    gridTESimple.Columns(i + 3).HeaderText = Format(dv, "ddd") & "<BR>" & DateAdd(DateInterval.Day, i, d).Day
                    If dv.DayOfWeek = DayOfWeek.Saturday Or dv.DayOfWeek = DayOfWeek.Sunday Then
                        gridTESimple.Columns(i + 3).HeaderStyle.ForeColor = System.Drawing.Color.Firebrick
                    Else
                        gridTESimple.Columns(i + 3).HeaderStyle.ForeColor = cDefault
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        Dim sSQL As String = ""
        ' OutFile Filter
        sSQL = "SELECT ProjectID + ActivityID + TEDescription AS GrpFld, TimeEntry.TEDate, "
        ' GrpFld joins ProjectID, ActivityID and TEDescription. Entries sharing all three fall
        ' into one grid row.
        sSQL &= "TimeEntry.ProjectID, TimeEntry.ActivityID, TimeEntry.TEDescription, "
        sSQL &= "TimeEntry.TEID, TimeEntry.aHours, TimeEntry.TEBill, TimeEntry.TEBillStatus, TimeEntry.TEPosted, TimeEntry.TEMemo "
        sSQL &= "FROM TimeEntry "

        sSQL = sSQL & "WHERE " & sDateFilter & " "
        sSQL = sSQL & "AND (EmployeeID = '" & txtEmpProj.Text.Replace("'", "''") & "') "

        ' The submitted-only filter keeps approved entries that are not yet posted. It is applied
        ' to the grid query only, not to TCST_Where.
        If chkSubmitted.Checked = True Then
            sSQL &= " AND (ApprovalStatus=1 and TEPosted=0) "
        End If
        ' The merge loop below depends on this order: group first, then date within each group.
        sSQL = sSQL & "ORDER BY ProjectID + ActivityID + TEDescription,TimeEntry.TEDate;"

        ' The same date and employee filter, without the submitted-only clause, is kept in
        ' session. The total-hours queries at the end of this method reuse it.
        Session("TCST_Where") = "WHERE " & sDateFilter & " AND (EmployeeID = '" & txtEmpProj.Text.Replace("'", "''") & "') "
        Session("ItemID") = txtEmpProj.Text

        Dim dt As New Data.DataTable
        dt.BeginLoadData()
        dt = gf_GetDataTable(Session("cnGlobal"), sSQL, 0, 1000, Session("MaximumRecords"), True)
        dt.EndLoadData()

        Dim sDate1 As String = "01/01/1920"
        Dim sGroup1 As String = ""
        Dim sDateA As String = ""
        Dim sGrpFldA As String = ""
        Dim drNew As Data.DataRow = Nothing
        Dim sDBFld As String = ""
        Dim dTotal(6) As Double

        Dim dtAF As New DataTable
        ' Clear rows from previous data (ViewState). this is old data.
        If Not dtNew Is Nothing Then
            ' Old rows are removed so the loaded entries replace, rather than extend, the rows
            ' carried over from the previous request. fp_AddNewRow later appends to this same
            ' table.
            If dtNew.Rows.Count > 0 Then
                dtNew.Clear()
            End If
        End If

        ' If the query returned Nothing, the grid is not rebound and its footers are not updated.
        ' Display settings are still saved and the GUID lists are still cleared.
        If Not dt Is Nothing Then
            ' Read rows
            For x As Integer = 0 To dt.Rows.Count - 1
                sDateA = dt.Rows(x)("TEDate") & ""
                sGrpFldA = dt.Rows(x)("GrpFld") & ""

                ' An entry joins the current grid row only if it is in the same group and dated
                ' later than the previous entry. Two entries for the same project, activity and
                ' description on the same day therefore produce two grid rows.
                If sGrpFldA = sGroup1 And (CDate(sDateA) > CDate(sDate1)) Then
                    drNew("RowTotal") = CDec(drNew("RowTotal")) + dt.Rows(x)("aHours")
                    ' The day column is the weekday number minus FirstDayOfWeek plus 1, wrapped by
                    ' adding 7 when negative. For example, Monday (1) with FirstDayOfWeek 3 gives
                    ' -1, then 6. The number is held as text and is converted back when used as a
                    ' column suffix or a dTotal index.
                    sDBFld = CDate(dt.Rows(x)("TEDate")).DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1
                    If sDBFld < 0 Then
                        sDBFld = sDBFld + 7
                    End If
                    drNew("H" & sDBFld) = dt.Rows(x)("aHours")
                    drNew("TEID" & sDBFld) = dt.Rows(x)("TEID")
                    drNew("TEBill" & sDBFld) = dt.Rows(x)("TEBill")
                    drNew("TEBillStatus" & sDBFld) = dt.Rows(x)("TEBillStatus")
                    drNew("TEPosted" & sDBFld) = dt.Rows(x)("TEPosted")
                    If Not IsDBNull(dt.Rows(x)("TEMemo")) Then
                        drNew("TEMemo" & sDBFld) = CRTF2Text(dt.Rows(x)("TEMemo"))
                    Else
                        drNew("TEMemo" & sDBFld) = ""
                    End If

                    sDate1 = dt.Rows(x)("TEDate") & ""
                    sGroup1 = dt.Rows(x)("GrpFld") & ""

                    ' dTotal keeps one running sum per day column across all grid rows, for the
                    ' footer.
                    dTotal(sDBFld) = dTotal(sDBFld) + dt.Rows(x)("aHours")
                    ' The last source row has no following row to trigger its flush, so it is
                    ' added here.
                    If x = (dt.Rows.Count - 1) Then
                        dtNew.Rows.Add(drNew)
                    End If
                Else
                    ' A change of group, or a date that does not move forward, closes the current
                    ' grid row before a new one is started.
                    If Not drNew Is Nothing Then
                        dtNew.Rows.Add(drNew)
                    End If
                    drNew = dtNew.NewRow

                    sDate1 = dt.Rows(x)("TEDate") & ""
                    sGroup1 = dt.Rows(x)("GrpFld") & ""

                    drNew("ProjectID") = dt.Rows(x)("ProjectID") & ""
                    drNew("ActivityID") = dt.Rows(x)("ActivityID") & ""
                    drNew("TEDescription") = dt.Rows(x)("TEDescription") & ""
                    ' RowTotal starts as the first entry's hours, stored as text. Later entries in
                    ' the group are added to it with CDec.
                    drNew("RowTotal") = dt.Rows(x)("aHours") & ""

                    sDBFld = CDate(dt.Rows(x)("TEDate")).DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1
                    If sDBFld < 0 Then
                        sDBFld = sDBFld + 7
                    End If
                    drNew("H" & sDBFld) = dt.Rows(x)("aHours")
                    drNew("TEID" & sDBFld) = dt.Rows(x)("TEID")
                    drNew("TEBill" & sDBFld) = dt.Rows(x)("TEBill")
                    drNew("TEBillStatus" & sDBFld) = dt.Rows(x)("TEBillStatus")
                    drNew("TEPosted" & sDBFld) = dt.Rows(x)("TEPosted")
                    If Not IsDBNull(dt.Rows(x)("TEMemo")) Then
                        drNew("TEMemo" & sDBFld) = CRTF2Text(dt.Rows(x)("TEMemo"))
                    Else
                        drNew("TEMemo" & sDBFld) = ""
                    End If

                    dTotal(sDBFld) = dTotal(sDBFld) + dt.Rows(x)("aHours")
                    If x = (dt.Rows.Count - 1) Then
                        dtNew.Rows.Add(drNew)
                    End If
                End If
            Next

            ' Totals dr and Total Column
            ' --------------------------
            Dim d1 As Double = 0
            For X As Integer = 0 To 6
                ' Day footers drop trailing zeros: 7.5 shows as "7.5". Column 10 holds the grand
                ' total with two decimals, so 40 shows as "40.00".
                gridTESimple.Columns(X + 3).FooterText = Format(dTotal(X), "###0.##")
                d1 = d1 + dTotal(X)
            Next
            gridTESimple.Columns(10).FooterText = Format(d1, "###0.00")

            Dim iFirstRowCountNum As Integer

            If Not dt Is Nothing Then
                ' This is the number of grid rows built from saved entries, counted before any
                ' autofill or blank rows are added.
                iFirstRowCountNum = dtNew.Rows.Count
            Else
                iFirstRowCountNum = 0
            End If

            ' Auto Fill Rows
            ' ----------------
            If iFirstRowCountNum < 5 Then
                ' When the grid already has some rows but fewer than 5, autofill adds recently
                ' used combinations of active projects and activities. Without autofill, blank
                ' rows bring the count up to 5.
                If iFirstRowCountNum > 0 Then
                    ' Autofill Recently Added Rows
                    If Session("AUTOFILL_SIMPLE_TC") = True Then
                        ' Returns up to AUTOFILL_SIMPLE_ROWCOUNT distinct project, activity and
                        ' description combinations for this employee, newest first. Inactive
                        ' activities and projects not marked 'Active' are left out.
                        sSQL = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription) AS GrpFld, Max(TimeEntry.ProjectID) as MaxofProjectID, "
                        sSQL &= " Max(TimeEntry.ActivityID)  as MaxofActivityID , Max(TimeEntry.TEDescription) as MaxofTEDescription , MAX(TimeEntry.TEDate) AS MaxOfTEDate "
                        sSQL &= " FROM (TimeEntry "
                        sSQL &= " INNER JOIN Activity ON TimeEntry.ActivityID = Activity.ActivityID) "
                        sSQL &= " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                        sSQL = sSQL & " WHERE TimeEntry.EmployeeID = '" & txtEmpProj.Text.Trim.Replace("'", "''") & "' "
                        sSQL &= " AND (Activity.IsInActive IS NULL OR Activity.IsInActive = 0) AND (Project.ProjectStatus = 'Active') "
                        sSQL &= " GROUP BY TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                        sSQL &= " ORDER BY MAX(TimeEntry.TEDate) DESC;"

                        Session("ItemID") = txtEmpProj.Text
                        dt.BeginLoadData()
                        dt = gf_GetDataTable(Session("cnGlobal"), sSQL, 0, 1000, Session("MaximumRecords"), True)
                        dt.EndLoadData()
                        If Not dt Is Nothing Then
                            If dt.Rows.Count > 0 Then
                                For x As Integer = 0 To dt.Rows.Count - 1
                                    drNew = dtNew.NewRow
                                    drNew("ProjectID") = dt.Rows(x)("MaxofProjectID") & ""
                                    drNew("ActivityID") = dt.Rows(x)("MaxofActivityID") & ""
                                    drNew("TEDescription") = dt.Rows(x)("MaxofTEDescription") & ""

                                    ' A suggested combination is skipped if a grid row already has
                                    ' the same project, activity and description. The description
                                    ' is compared after passing through gf_CleanString.
                                    Dim dr2 As DataRow() = dtNew.Select("ProjectID = '" & Replace(CStr(drNew("ProjectID")), "'", "''") & "' AND ActivityID = '" & Replace(CStr(drNew("ActivityID")), "'", "''") & "' AND TEDescription = '" & gf_CleanString(drNew("TEDescription")) & "'")
                                    If dr2.Length = 0 Then
                                        dtNew.Rows.Add(drNew)
                                        iMaxRows = iMaxRows - dt.Rows.Count - 1
                                    End If
                                Next
                            Else
                                ' The upper bound of a VB For loop is read once, so decrementing
                                ' iMaxRows inside the loop does not shorten it.
                                For x As Integer = 1 To iMaxRows
                                    Dim drNew1 As Data.DataRow = dtNew.NewRow
                                    dtNew.Rows.Add(drNew1)
                                    iMaxRows = iMaxRows - 1
                                Next
                            End If
                        Else

                        End If
                    Else
                        ' Add Blank Rows
                        For x As Integer = iFirstRowCountNum + 1 To 5
                            Dim drNew1 As Data.DataRow = Nothing
                            drNew1 = dtNew.NewRow
                            dtNew.Rows.Add(drNew1)
                        Next
                    End If
                Else
                    ' Autofill all rows
                    If Session("AUTOFILL_SIMPLE_TC") = True Then
                        ' With an empty grid, every returned combination is added without a
                        ' duplicate check. The query's grouping already makes each combination
                        ' distinct.
                        sSQL = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription) AS GrpFld, Max(TimeEntry.ProjectID) as MaxofProjectID, "
                        sSQL &= " Max(TimeEntry.ActivityID)  as MaxofActivityID , Max(TimeEntry.TEDescription) as MaxofTEDescription , MAX(TimeEntry.TEDate) AS MaxOfTEDate"
                        sSQL &= " FROM (TimeEntry "
                        sSQL &= " INNER JOIN Activity ON TimeEntry.ActivityID = Activity.ActivityID) "
                        sSQL &= " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                        sSQL = sSQL & " WHERE TimeEntry.EmployeeID = '" & txtEmpProj.Text.Trim.Replace("'", "''") & "' "
                        sSQL &= " AND (Activity.IsInActive IS NULL OR Activity.IsInActive = 0) AND (Project.ProjectStatus = 'Active') "
                        sSQL &= " GROUP BY TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                        sSQL &= " ORDER BY MAX(TimeEntry.TEDate) DESC;"

                        Session("ItemID") = txtEmpProj.Text
                        dtAF.BeginLoadData()
                        dtAF = gf_GetDataTable(Session("cnGlobal"), sSQL, 0, 1000, Session("MaximumRecords"), True)
                        dtAF.EndLoadData()

                        For x As Integer = 0 To dtAF.Rows.Count - 1
                            drNew = dtNew.NewRow
                            drNew("ProjectID") = dtAF.Rows(x)("MaxofProjectID") & ""
                            drNew("ActivityID") = dtAF.Rows(x)("MaxofActivityID") & ""
                            drNew("TEDescription") = dtAF.Rows(x)("MaxofTEDescription") & ""
                            dtNew.Rows.Add(drNew)
                        Next
                    End If
                End If
            End If

            ' Whatever path ran above, the grid ends with at least 5 rows. For example, 3
            ' autofilled rows get 2 blanks added.
            If dtNew.Rows.Count < 5 Then
                ' Blanket Rows dr
                For x As Integer = dtNew.Rows.Count + 1 To 5
                    Dim dr1 As Data.DataRow = Nothing
                    dr1 = dtNew.NewRow
                    dtNew.Rows.Add(dr1)
                Next
            End If

            ' Bound1 table created here
            gridTESimple.DataSource = dtNew
            gridTESimple.DataBind()
        Else
            ' dt table is nothing.
        End If

        dt = Nothing

        ' Save settings
        fp_SaveDisplaySettings()

        'B851. clear the guid listing. because, these items do not exist in the grid now
        Me.fs_InsertedGUIDArray = ""
        ' saveTimeEntry appends inserted GUIDs comma-separated and starts a new list only when
        ' fs_InsertedGUIDArray is empty. Resetting here makes the next save start a fresh list.
        Me.fs_deletedGUIDArray = ""
        Me.fs_notdeletedGUIDArray = ""
        Me.fs_updatedGUIDArray = ""
        Me.fs_notupdatedGUIDArray = ""

        ' Show Total Hours
        Dim sHours As String
        Dim sBillHours As String
        ' Totals appear only when neither the system setting nor the user setting hides them.
        ' Otherwise all four labels are hidden.
        If Session("DoNotShowTotalsSys") = False And Session("DoNotShowTotalsUser") = False Then
            ' The totals use TCST_Where plus gs_EmpFilter, so they ignore the submitted-only
            ' checkbox. A sum over no rows comes back blank and is shown as 0.
            sHours = gf_ExecuteQueryScalar("SELECT SUM(aHours) FROM TimeEntry " & Session("TCST_Where") & Session("gs_EmpFilter") & ";", Session("cnGlobal"))
            If sHours = "" Then sHours = "0"
            lblTotHrs.Visible = True
            lblTotHrs.Text = "Hrs = " & FormatNumber(sHours, Session("No_Decimals"), , , )


            sSQL = "SELECT SUM(aHours) FROM TimeEntry " & Session("TCST_Where") & Session("gs_EmpFilter") & " "
            ' Billable entries are those with TEBill = -1, the numeric value of VB True.
            sSQL &= "AND (TEBill = -1);"
            sBillHours = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If sBillHours = "" Then sBillHours = "0"
            lblTotHrs.Visible = True
            lblBillableHours.Visible = True
            lblBillablrHours.Visible = True
            lblNonBillablrHours.Visible = True
            ' Checking for "0" avoids dividing by zero. For example, 30 billable hours out of 40
            ' gives 75%.
            If sHours = "0" Then
                lblBillableHours.Text = "Billable = 0%"
                lblBillablrHours.Text = "Billable Hrs=0"
            Else
                lblBillableHours.Text = "Billable = " & FormatNumber((100 * sBillHours) / sHours, Session("No_Decimals"), , , ) & "%"
                lblBillablrHours.Text = "Billable Hrs " & sBillHours
            End If


            sSQL = "SELECT SUM(aHours) FROM TimeEntry " & Session("TCST_Where") & Session("gs_EmpFilter") & " "
            ' Non-billable hours are summed over TEBill = 0. Both a blank and a "0" result display
            ' as 0.
            sSQL &= "AND (TEBill = 0);"
            sBillHours = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If sBillHours = "0" Or sBillHours = "" Then
                lblNonBillablrHours.Text = "NoNBillable Hrs=0"
            Else
                lblNonBillablrHours.Text = "NoNBillable Hrs= " & sBillHours
            End If
        Else
            lblTotHrs.Visible = False
            lblBillableHours.Visible = False
            lblBillablrHours.Visible = False
            lblNonBillablrHours.Visible = False
        End If

        ' The attach-files link is pointed at the client-side openFileAttachment handler, with
        ' argument 2, on every refresh.
        lnkAttachFiles.Attributes.Add("href", "javascript:openFileAttachment(2)")

    End Sub

End Class
