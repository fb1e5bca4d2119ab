' Builds and runs the filtered, paged expense log query behind the page grid, and routes the
' refresh, view-by and update controls into it. fp_Refresh reads an employee or project ID from
' txtEmpProj and a date from the day, month and year dropdowns. GetDateFilter turns the period
' chosen in cmbPeriod into an ELDate range. The SELECT, WHERE and ORDER BY pieces are kept in
' session, so a COUNT, one page of rows and an optional charge total all share the same filter.
' Session also supplies the week start, the data provider, and the approval and per-user
' visibility rules.
Imports System
Imports System.Math
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Configuration
Imports System.Convert
Imports System.Globalization
Imports System.Data.Common
Imports System.Web.Security.AntiXss
Imports System.Web.HttpServerUtility
Imports System.Web.UI.Control
Imports System.Web.UI
Imports System.Web


Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page



    ''' <summary>
    ''' Turns the cmbPeriod text and pDate into an inclusive ELDate range. When RptPrint is False it
    ''' returns a BETWEEN clause, quoting the dates for the SQL provider and wrapping them in # for
    ''' other OleDb providers. When True it returns an empty string and hands the dates back through
    ''' fromDate and toDate. The period always comes from the combo box, not from pPeriod.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String
        ' These defaults stay in force for any period text not matched below.
        Dim sFromDate As String = "01/01/1900"
        Dim sToDate As String = "01/01/2099"

        Select Case cmbPeriod.SelectedItem.Text.Trim().ToUpper()
            Case "DAY" ' run for just the selected day
                sFromDate = CStr(pDate)
                sToDate = sFromDate

            Case "WEEK"   ' run for the calendar week
                Dim dayadd As Short
                sFromDate = CStr(pDate)
                ' Weekday numbers Sunday as 1 through Saturday as 7, and session FirstDayOfWeek is
                ' compared on that scale.
                If (Weekday(CDate(sFromDate)) <> CInt(Session("FirstDayOfWeek"))) Then
                    ' Moving back by the difference reaches the week start when pDate falls on or
                    ' after it. For example, with start 2 (Monday), a Wednesday (4) gives dayadd
                    ' -2 and lands on Monday.
                    dayadd = CType(-1 * (Weekday(CDate(sFromDate)) - CInt(Session("FirstDayOfWeek"))), Short)
                    sFromDate = CStr(DateAdd(DateInterval.Day, dayadd, CDate(sFromDate)))

                    ' A positive dayadd means the shift landed in the following week. For example,
                    ' Sunday (1) with start 2 gives dayadd 1, which moves to the next Monday, and
                    ' the extra -7 brings it back to the previous Monday.
                    If dayadd > 0 Then
                        sFromDate = CStr(DateAdd(DateInterval.Day, -7, CDate(sFromDate))) 'when setting day to sunday
                    End If
                End If
                sToDate = DateAdd("d", 6, CDate(sFromDate))

            Case "BI-WEEKLY"  ' run for two calendar weeks
                Dim dayadd As Short
                sFromDate = CStr(pDate)
                If (Weekday(CDate(sFromDate)) <> CInt(Session("FirstDayOfWeek"))) Then
                    dayadd = CType(-1 * (Weekday(CDate(sFromDate)) - CInt(Session("FirstDayOfWeek"))), Short)
                    sFromDate = CStr(DateAdd(DateInterval.Day, dayadd, CDate(sFromDate)))

                    If dayadd > 0 Then
                        sFromDate = CStr(DateAdd(DateInterval.Day, -7, CDate(sFromDate))) 'when setting day to sunday
                    End If
                End If
                ' Uses the same week start as WEEK, plus 13 days, to cover 14 days inclusive.
                sToDate = DateAdd("d", 13, CDate(sFromDate))


            Case "MONTH"  ' run for calendar month
                Dim dayadd As Short
                sFromDate = CStr(pDate)
                sToDate = CStr(pDate)

                ' Subtracting the day of the month minus one reaches the first. For example, 17
                ' Feb 2024 gives dayadd 16 and a start of 1 Feb.
                dayadd = CType(Val(CStr(DatePart(DateInterval.Day, CDate(sFromDate)))) - 1, Short)
                sFromDate = CStr(DateAdd(DateInterval.Day, -1 * dayadd, CDate(sFromDate)))

                ' One month after the first, minus one day, is the last day of the month: 1 Feb
                ' 2024 gives 29 Feb 2024.
                sToDate = CStr(DateAdd(DateInterval.Month, 1, CDate(sFromDate)))
                sToDate = CStr(DateAdd(DateInterval.Day, -1, CDate(sToDate)))

            Case "BI-MONTHLY"  ' run for two calendar months (ie 60 days)
                Dim dayadd As Short
                sFromDate = CStr(pDate)
                ' BI-MONTHLY starts on the week start, as WEEK does, not on the first of the
                ' month, and spans 60 days inclusive.
                If (Weekday(CDate(sFromDate)) <> CInt(Session("FirstDayOfWeek"))) Then
                    dayadd = CType(-1 * (Weekday(CDate(sFromDate)) - CInt(Session("FirstDayOfWeek"))), Short)
                    sFromDate = CStr(DateAdd(DateInterval.Day, dayadd, CDate(sFromDate)))
                    If (dayadd > 0) Then
                        sFromDate = CStr(DateAdd(DateInterval.Day, -7, CDate(sFromDate))) 'when setting day to sunday
                    End If
                End If
                sToDate = DateAdd("d", 59, CDate(sFromDate))
            Case "SEMI-MONTHLY" ' run for half a month (15 days only)

                'first check the short date format or sys date pattern, if dd/MM/yyyy, d/MM/yyyy or d/M/yyyy then
                'build the dates day first, otherwise build them month first
                Dim dateSeperator As String = DateTimeFormatInfo.CurrentInfo.DateSeparator
                Dim ssd As String = "d" & dateSeperator & "MM" & dateSeperator & "yyyy"
                Dim sld As String = "dd" & dateSeperator & "MM" & dateSeperator & "yyyy"
                Dim shortd As String = "d" & dateSeperator & "M" & dateSeperator & "yyyy"

                sFromDate = CStr(pDate)
                sToDate = CStr(pDate)
                ' The dates are assembled by hand, so day and month must follow the order of the
                ' culture's short date pattern, or CDate below would read them reversed.
                If DateTimeFormatInfo.CurrentInfo.ShortDatePattern = ssd Or DateTimeFormatInfo.CurrentInfo.ShortDatePattern = sld Or DateTimeFormatInfo.CurrentInfo.ShortDatePattern = shortd Then
                    ' Days 1 to 15 form the first half. From the 16th, the range ends on the real
                    ' last day of the month, for example the 29th in February 2024 and the 31st in
                    ' March.
                    If (pDate.Day < 16) Then
                        sFromDate = "1" & dateSeperator & CStr(pDate.Month) & dateSeperator & CStr(Year(CDate(sFromDate)))
                        sToDate = "15" & dateSeperator & CStr(pDate.Month) & dateSeperator & CStr(Year(CDate(sFromDate)))
                    Else
                        sFromDate = "16" & dateSeperator & CStr(pDate.Month) & dateSeperator & CStr(Year(CDate(sFromDate)))
                        sToDate = CStr(DateTime.DaysInMonth(pDate.Year, pDate.Month)) & dateSeperator & CStr(pDate.Month) & dateSeperator & CStr(Year(CDate(sFromDate)))
                    End If
                Else
                    If (pDate.Day < 16) Then
                        sFromDate = CStr(pDate.Month) & dateSeperator & "1" & dateSeperator & CStr(Year(CDate(sFromDate)))
                        sToDate = CStr(pDate.Month) & dateSeperator & "15" & dateSeperator & CStr(Year(CDate(sFromDate)))
                    Else
                        sFromDate = CStr(pDate.Month) & dateSeperator & "16" & dateSeperator & CStr(Year(CDate(sFromDate)))
                        sToDate = CStr(pDate.Month) & dateSeperator & CStr(DateTime.DaysInMonth(pDate.Year, pDate.Month)) & dateSeperator & CStr(Year(CDate(sFromDate)))
                    End If
                End If

            Case "YEAR"  ' run for the calendar year
                sFromDate = CStr(pDate)
                sToDate = CStr(pDate)
                sFromDate = "Jan 01 " & CStr(Year(CDate(sFromDate)))
                sToDate = "December 31 " & CStr(Year(CDate(sFromDate)))
            Case "ALL"
                Dim whatIsTheDBType As String = CType(Session("gs_DataProvider"), String).ToUpper
                If whatIsTheDBType = "SQL" Then
                    sFromDate = "Jan 01 1900"
                    sToDate = "Jan 01 2099"
                Else
                    sFromDate = "1/1/1900"
                    sToDate = "1/1/2099"
                End If

        End Select

        ' Assigning the Date back into the String puts every branch's text into the current
        ' culture's date format before MakeUSDATE reformats it.
        sFromDate = CDate(sFromDate)
        sToDate = CDate(sToDate)
        sFromDate = GeneralProcedures.MakeUSDATE(sFromDate, False)
        sToDate = GeneralProcedures.MakeUSDATE(sToDate, False)
        If RptPrint = False Then

            ' The dates are embedded as literals, and BETWEEN includes both end dates.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                GetDateFilter = "ELDate BETWEEN '" & sFromDate & "' AND '" & sToDate & "'"
            Else
                GetDateFilter = "ELDate BETWEEN #" & [sFromDate] & "# AND #" & [sToDate] & "#"
            End If

        ElseIf RptPrint = True Then
            fromDate = sFromDate
            toDate = sToDate
            GetDateFilter = ""

        Else
            GetDateFilter = String.Empty
        End If

    End Function

    ''' <summary>
    ''' An empty ID box loads details through GetExpenseEntryDetails instead of the filtered grid.
    ''' lnkRefresh_Click repeats this for the link.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        If (txtEmpProj.Text = String.Empty) Then
            GetExpenseEntryDetails()
        Else
            fp_Refresh()
        End If
    End Sub
    Private Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        If (txtEmpProj.Text = String.Empty) Then
            GetExpenseEntryDetails()
        Else
            fp_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Clears the search boxes and relabels them from session custom labels. Index 0 views by
    ''' employee, 1 by project (with the second box for employee or vendor), and 2 by vendor, which
    ''' stores the employee label in ViewBy just as index 0 does.
    ''' </summary>
    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        txtEmpProj.Text = String.Empty
        txtEmpProj2.Text = String.Empty
        txtExpense.Text = String.Empty

        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
            lnkLastTen.Visible = True
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            txtExpense.Enabled = True
            Session("ViewBy") = Session("gs_Project_CusLabels_0")
            lnkLastTen.Visible = True
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
            lnkLastTen.Visible = True
        End If
        ' Because txtEmpProj was just cleared, this call takes fp_Refresh's early exit, which
        ' hides the grid and shows txtMsg.
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' In add-new mode the form is reset for another entry whether or not fp_updateEL saved.
    ''' Otherwise the edit panel closes, and the save controls are disabled only after a successful
    ''' save. lnkUpdate_Click mirrors this.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        If (fp_updateEL(True) = False) Then
            If (Session("RBAddNewModeEE") = True) Then
                fp_NewEL()
                Exit Sub
            End If
            ShowHideEditPanel(False)
        Else
            If (Session("RBAddNewModeEE") = True) Then
                fp_NewEL()
                Exit Sub
            End If
            ShowHideEditPanel(False)
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
    End Sub
    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        If (fp_updateEL(True) = False) Then
            If (Session("RBAddNewModeEE") = True) Then
                fp_NewEL()
                Exit Sub
            End If
            ShowHideEditPanel(False)
        Else
            If (Session("RBAddNewModeEE") = True) Then
                fp_NewEL()
                Exit Sub
            End If
            ShowHideEditPanel(False)
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' PageNumber 0 resets the grid to its first page and is also passed to the fetch below.
    ''' </summary>
    Private Sub fp_Refresh(Optional ByVal PageNumber As Integer = 0)
        If PageNumber = 0 Then
            gridEL.CurrentPageIndex = 0
        Else
            gridEL.CurrentPageIndex = PageNumber
        End If
        ' ddRows sets the page size for both the grid and gf_GetDataTable, so the two stay in
        ' step.
        gridEL.PageSize = ddRows.SelectedValue
        If (txtEmpProj.Text = String.Empty) Then
            gridEL.Visible = False
            txtMsg.Visible = True
            Exit Sub
        End If
        Dim LcDocID As String = txtEmpProj.Text
        Session("ItemID") = LcDocID
        Dim sDate = GeneralProcedures.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

        ' Without RptPrint, this returns the BETWEEN clause that is joined into the WHERE below.
        Dim sDateFilter As String = GetDateFilter(LcDocID, CDate(sDate))
        Calendar1.VisibleDate() = CDate(sDate)


        Session("EL_Select") = "SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, ELUnits, ELCost, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, ELMemoFlag,VendorBillID,CreatedOn" & " " & "FROM ExpenseLog "

        ' Indexes 0 and 2 both filter on EmployeeID, and column 4 or 5 is shown to match. Doubling
        ' single quotes keeps the ID inside its SQL literal.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            Session("EL_Where") = " WHERE EmployeeID = '" & LcDocID.Replace("'", "''") & "' AND " & sDateFilter & " "

            gridEL.Columns(4).Visible = True
            gridEL.Columns(5).Visible = False
            fp_GetCurrentIDs()
        Else
            Session("EL_Where") = " WHERE ProjectID = '" & LcDocID.Replace("'", "''") & "' AND " & sDateFilter & " "

            gridEL.Columns(4).Visible = False
            gridEL.Columns(5).Visible = True
            fp_GetCurrentIDs()
        End If

        Session("EL_Where") = Session("EL_Where") & fp_ApplyApprovalFilters() & " "
        ' ShowSubmitted is a one-shot flag: the ApprovedBy fragment is added once, then both
        ' values are cleared.
        If Session("ShowSubmitted") = True Then
            Session("EL_Where") += Session("ApprovedBy")
            Session("ShowSubmitted") = False
            Session("ApprovedBy") = ""
        End If

        '' filter data by supervisor, if the user may only see his own expense log or that of his team
        If (Session("giELReadAllEmpData") = False) Then
            ' The manager flag widens the rows to the user's own entries plus those of employees
            ' whose EmpManager is the user. Without it, only the user's own entries remain.
            If (Session("gi_ELAllow_RUD_EmpMNGR") = True) Then
                Session("EL_Where") = Session("EL_Where") & " AND ((EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                Session("EL_Where") += "OR (EmployeeID IN(SELECT EmployeeID FROM Employee WHERE Employee.EmpManager = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'))) "
            Else
                Session("EL_Where") = Session("EL_Where") & " AND  EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' "
            End If
        End If

        Session("EL_sSQL") = Session("EL_Select") & Session("EL_Where") & Session("gs_EmpFilter") & Session("EL_OrderByEL") & ";"

        ' The count drives VirtualItemCount, so the grid pages over every match while only one
        ' page is loaded. It reuses the WHERE and gs_EmpFilter but no ORDER BY. ExecuteScalar runs
        ' twice, and a DBNull result counts as one row.
        Dim cmm As New OleDbCommand("Select COUNT(*) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";", Session("cnGlobal"))
        Dim rows As Integer
        If (IsDBNull(cmm.ExecuteScalar()) = False) Then
            rows = cmm.ExecuteScalar()
        Else
            rows = 1
        End If
        cmm.Dispose()
        gridEL.VirtualItemCount = rows
        If rows > 0 Then
            gridEL.Visible = True
            txtMsg.Visible = False
        Else
            gridEL.Visible = False
            txtMsg.Visible = True
        End If

        ' Session MaximumRecords is passed along with the page number and size.
        _dataTable = GeneralProcedures.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("EL_sSQL"), CType(PageNumber, Int16), CType(ddRows.SelectedValue, Int16), Session("MaximumRecords"), False)
        GeneralProcedures.BindGrid(gridEL, _dataTable)
        fp_Bind_VendorBillImage()
        ' With no rows there is nothing to edit, so the edit panel closes and saving is disabled.
        If _dataTable.Rows.Count <= 0 Then
            ShowHideEditPanel(False)
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
        fp_ColorCoding()
        ' From here to the end of the sub, any runtime error continues at the next statement, so a
        ' failure in fp_SetSecurity or the total query does not stop the later steps.
        On Error Resume Next
        fp_SetSecurity()

        If (Session("gi_ELShowChargeAmount") = True) Then
            Dim sSql As String
            Dim sAmt As String
            sSql = "SELECT SUM (ELChgAmt) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
            sAmt = GeneralProcedures.gf_ExecuteQueryScalar(sSql, CType(Session("cnGlobal"), OleDbConnection))
            ' A zero total is formatted from the literal "0" using the culture's currency decimal
            ' digits.
            If sAmt = "0" Then
                lblTotalCostAmt.Text = "Total Cost Amt " & FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalCostAmt.Text = "Total Cost Amt " & FormatCurrency(sAmt, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If
        End If

        ' Update and delete are disabled after every refresh.
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
    End Sub


End Class
