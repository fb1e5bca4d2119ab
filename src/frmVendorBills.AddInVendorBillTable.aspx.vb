Imports System.Data.OleDb

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '************************************************************************************************
    'Function:  fp_AddinVendorBillTable
    'Description: adds new record in database
    '************************************************************************************************
    Private Sub fp_AddinVendorBillTable()
        Dim ls_DateTime As DateTime = Now
        Dim ls_SQL As String
        Dim lcmdUpdate As OleDbCommand
        Dim ln_affected As Integer

        Try
            '' Generates a new guid for the vendor bill id
            VendorGuid = System.Guid.NewGuid()
            ls_VBdate = VBill_Date()

            If gridVendorBills.Items.Count > 0 Then
                ' With rows already in the grid, the check reads the bill date kept in
                ' Session("ls_VBdate") from the last save, not the date just computed. A date
                ' equal to the closing date is rejected too. For example, with a closing date of
                ' 31 March, a bill dated 31 March is refused.
                If CDate(Session("ls_VBdate")) <= Session("gs_ClosingDate") Then
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Vendor Bill date cannot be older than the closing date.'); </script>")
                    ' blnIsClosed tells the rest of the page that the save was blocked. The method
                    ' leaves before any query runs, so nothing is written.
                    blnIsClosed = True
                    Exit Sub
                Else
                    blnIsClosed = False
                End If
            ElseIf gridVendorBills.Items.Count = 0 And CDate(ls_VBdate.Replace("'", "").Replace(",", "")) <= CDate(Session("gs_ClosingDate")) Then
                Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Vendor Bill date cannot be older than the closing date.'); </script>")
                blnIsClosed = True
                Exit Sub
            Else
                blnIsClosed = False
            End If
            ' A placeholder left in any one of the three due-date lists means there is no due
            ' date. The text "NULL" is kept as a marker and later becomes the SQL NULL literal.
            If ddDuemonth.SelectedValue = "MM" Or ddDueDay.SelectedValue = "DD" Or ddDueYear.SelectedValue = "YYYY" Then
                ls_VBduedate = "NULL"
            Else
                ' gf_ConvertDateToString takes its arguments in the order day, month, year.
                ls_VBduedate = gf_ConvertDateToString(ddDueDay.SelectedValue, ddDuemonth.SelectedValue, ddDueYear.SelectedValue)
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' Jet needs #...# date literals and other providers need quoted ones. This
                    ' form is rebuilt from scratch further down once the bill number has been
                    ' looked up.
                    ls_VBduedate = " #" & CDate(ls_VBduedate) & "#, "
                Else
                    ls_VBduedate = " '" & CDate(ls_VBduedate) & "',"
                End If
            End If

            'check if its updating or adding new
            ls_SQL = "SELECT COUNT(*) FROM VendorBill where BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';"
            Dim lsCount As String = ""

            ' The count of existing bills with this number decides between UPDATE and INSERT. An
            ' empty result skips the whole save and shows no message.
            lsCount = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))

            If lsCount <> "" Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' The bill date is rebuilt from its stripped value as a provider-specific
                    ' literal with a trailing comma. That lets the SET and VALUES strings append
                    ' the next item straight after it.
                    ls_VBdate = "#" & MakeUSDATE(CDate(ls_VBdate.Replace("'", "").Replace(",", "")), False) & "#,"
                    ' The Jet due date built earlier already contains # signs, so they are removed
                    ' here before CDate. The non-Jet branch only has quotes and commas to strip.
                    If ls_VBduedate <> "NULL" Then ls_VBduedate = "#" & MakeUSDATE(CDate(ls_VBduedate.Replace("'", "").Replace(",", "").Replace("#", "")), False) & "#,"
                Else
                    ls_VBdate = "'" & MakeUSDATE(CDate(ls_VBdate.Replace("'", "").Replace(",", "")), False) & "',"
                    If ls_VBduedate <> "NULL" Then ls_VBduedate = "'" & MakeUSDATE(CDate(ls_VBduedate.Replace("'", "").Replace(",", "")), False) & "',"
                End If
                ' The NULL marker gets the same trailing comma as a real date, so the
                ' concatenation below works the same way in both cases.
                If ls_VBduedate = "NULL" Then ls_VBduedate = "NULL,"

                ' A count above zero updates the existing bill; a count of zero inserts a new one.
                If CInt(lsCount) > 0 Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_SQL = "UPDATE VendorBill SET "
                        ' ls_VBdate already ends with a comma, so no separator is added before
                        ' VendorID.
                        ls_SQL = ls_SQL & "BillDate= " & ls_VBdate & ""
                        ls_SQL = ls_SQL & "VendorID = '" & gf_CleanString(txtVendorID.Text) & "', "
                        ls_SQL = ls_SQL & "BillMemo = '" & gf_CleanString(txtMemo.Text) & "', "
                        ls_SQL = ls_SQL & "BillRef = '" & gf_CleanString(txtReference.Text) & "', "
                        ls_SQL = ls_SQL & "BillDueDate =" & ls_VBduedate & ""
                        ' LastUpdated is stored in UTC, converted from the server's local time.
                        ls_SQL = ls_SQL & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
                        ls_SQL = ls_SQL & " WHERE BillNumber = '" & txtBillNo.Text.Trim.Replace("'", "''") & "';"
                    Else
                        ls_SQL = "UPDATE VendorBill SET "
                        ls_SQL = ls_SQL & "BillDate= " & ls_VBdate & ""
                        ls_SQL = ls_SQL & "VendorID = '" & gf_CleanString(txtVendorID.Text) & "', "
                        ls_SQL = ls_SQL & "BillMemo = '" & gf_CleanString(txtMemo.Text) & "', "
                        ls_SQL = ls_SQL & "BillRef = '" & gf_CleanString(txtReference.Text) & "', "
                        ls_SQL = ls_SQL & "BillDueDate =" & ls_VBduedate & ""
                        ls_SQL = ls_SQL & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                        ls_SQL = ls_SQL & " WHERE BillNumber = '" & txtBillNo.Text.Trim.Replace("'", "''") & "';"
                    End If
                    ' The UPDATE text is built before the permission check, but it only runs when
                    ' updates are allowed. On denial the memo box is also cleared.
                    If Session("giVB_AllowUpdate") = False Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permissions to Update Record, Please contact your System Administrator.'); </script>")
                        txtMemo.Text = ""
                        Exit Sub
                    Else
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQL)
                        WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor Bills", "Modify", txtBillNo.Text)
                        ' The stored date comes from the bill date lists. The closing-date check
                        ' reads it on the next save once the grid has rows.
                        Session("ls_VBdate") = gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

                    End If
                Else
                    ' If ff_IsDuplicateVBID reports the number, the method leaves without
                    ' inserting and shows no message here.
                    If ff_IsDuplicateVBID(txtBillNo.Text) Then
                        Exit Sub
                    End If
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_SQL = "INSERT INTO VendorBill(VendorBillID,BillNumber,BillDate, "
                        ls_SQL = ls_SQL & "VendorID,BillMemo,BillDueDate,BillRef,LastUpdated)"
                        ' Jet stores the GUID wrapped in braces. The values follow the column list
                        ' in order, and ls_VBdate's trailing comma plus the opening quote starts
                        ' the VendorID value.
                        ls_SQL = ls_SQL & " VALUES ('{" & VendorGuid.ToString & "}','" & txtBillNo.Text.Trim().Replace("'", "''") & "'," & ls_VBdate & "'"
                        ls_SQL = ls_SQL & txtVendorID.Text.Trim().Replace("'", "''") & "','" & txtMemo.Text.Trim().Replace("'", "''") & "'," & ls_VBduedate & "'"
                        ls_SQL = ls_SQL & txtReference.Text.Trim().Replace("'", "''") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#);"
                    Else
                        ls_SQL = "INSERT INTO VendorBill(VendorBillID,BillNumber,BillDate, "
                        ls_SQL = ls_SQL & "VendorID,BillMemo,BillDueDate,BillRef,LastUpdated)"
                        ls_SQL = ls_SQL & " VALUES ( '" & VendorGuid.ToString & "','" & txtBillNo.Text.Trim().Replace("'", "''") & "'," & ls_VBdate & "'"
                        ls_SQL = ls_SQL & txtVendorID.Text.Trim().Replace("'", "''") & "','" & txtMemo.Text.Trim().Replace("'", "''") & "'," & ls_VBduedate & "'"
                        ls_SQL = ls_SQL & txtReference.Text.Trim().Replace("'", "''") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "');"
                    End If
                    If Session("giVB_AllowAddNew") = False Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have  permissions to Add New record, Please contact your System Administrator.'); </script>")
                        Exit Sub
                    Else
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQL)
                        ' The saved number is written under the VB_LASTVBNUM setting key, but only
                        ' after a successful insert.
                        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", txtBillNo.Text, False, "")
                        WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor Bills", "New", txtBillNo.Text)
                        Session("ls_VBdate") = gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception in the steps above ends here with one generic alert. blnIsClosed keeps
            ' whatever value it already had.
            Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Error Message", "<script language=Javascript> alert('Vendor Bill could not be saved.'); </script>")
        End Try
    End Sub
    '************************************************************************************************
    'Procedure:  fp_ClearControls
    'Description: clear all controls on the form
    'Parameters: none
    'Created: 08/04/2006
    '************************************************************************************************
    Public Sub fp_ClearControls()

        ' Empties every entry field and checkbox of the bill and its line, then refills the grid
        ' with an empty argument.
        txtVendorID.Text = ""
        txtReference.Text = ""
        txtMemo.Text = ""
        txtReference.Text = ""
        txtProj.Text = ""
        txtActivity.Text = ""
        TxtDescription.Text = ""
        txtUnits.Text = ""
        txtrate.Text = ""
        txtAmount.Text = ""
        txtNewMemo.Text = ""
        chkdServiceOrExp.Checked = False
        txtBillNo.Text = ""
        chkXtra.Checked = False

        fp_fillGrid(String.Empty)
    End Sub
    '************************************************************************************************
    'Procedure:  fp_FillActExpItems
    'Description: Fill datatable with acitivities and expenses
    'Parameters: none
    '************************************************************************************************
    Private Sub fp_FillActExpItems()
        ' Builds one query that joins active activities and expenses with UNION into a single ID
        ' column, and caches the result in the session for the line pickers.
        Dim ldt_Table As New DataTable
        Dim ls_SQL As String
        Dim ls_ActivityFilters As String
        Dim ls_ExpenseFilters As String

        ls_ActivityFilters = ""
        ls_ExpenseFilters = ""

        ' Each row has the form "id |. description |. Service |. rate", and a null rate becomes 0.
        ' For example, activity A1 "Design" with no cost rate gives "A1 |. Design |. Service |.
        ' 0". Jet joins the parts with & and iif, other providers with + and CONVERT.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            'New sql- changed to concatenate activity & expense costrate and filed
            ls_SQL = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & 'Service'  & ' |. ' & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) as ID FROM Activity "
        Else
            'New sql- changed to concatenate activity & expense costrate and filed
            ls_SQL = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + 'Service' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) as ID FROM Activity  "

        End If
        ' Items are limited to those assigned to the user only when the skip flag is off, security
        ' is on and the user is not SUPERVISOR, compared in upper case. Activities use ControlType
        ' 2 and expenses ControlType 3.
        If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            ls_SQL = ls_SQL & " INNER JOIN EmployeeControl ON Activity.ActivityID= EmployeeControl.ControlID "
            ls_SQL = ls_SQL + (" WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=2) ")
            ' Rows whose IsInActive equals -1 are left out in both branches.
            ls_SQL = ls_SQL + "AND (Activity.IsInActive<>-1)"
        Else
            ls_SQL = ls_SQL + "WHERE (Activity.IsInActive<>-1) "
        End If
        ' The per-user filter setting is inserted into IN (...) exactly as stored, so it has to
        ' already be a quoted, comma-separated ID list.
        ls_ActivityFilters = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))

        ' Filters apply only when the checkbox is ticked and the setting is not empty. Otherwise
        ' every permitted item is listed.
        If chkFilters.Checked = True Then
            If ls_ActivityFilters <> "" Then
                ls_SQL = ls_SQL & " AND Activity.ActivityID IN (" & ls_ActivityFilters & ") "
            End If
        End If

        ' UNION also removes rows that are identical across the two halves.
        ls_SQL = ls_SQL & " UNION "

        If UCase(Session("gs_DataProvider")) = "JET" Then
            'New sql- changed to concatenate activity & expense costrate and filed
            ls_SQL = ls_SQL & "SELECT Expense.ExpID & ' |. ' & Expense.ExpDescription & ' |. ' & 'Expense' & ' |. ' & iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS ID FROM Expense "
        Else
            'New sql- changed to concatenate activity & expense costrate and filed
            ls_SQL = ls_SQL & "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + 'Expense' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS ID FROM Expense "

        End If
        If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            ls_SQL = ls_SQL & " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
            ls_SQL = ls_SQL + (" WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3) ")
            ls_SQL = ls_SQL + "AND  (Expense.IsInActive<>-1) "
        Else
            ls_SQL = ls_SQL + "WHERE (Expense.IsInActive<>-1)"
        End If

        ls_ExpenseFilters = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))

        If chkFilters.Checked = True Then
            If ls_ExpenseFilters <> "" Then
                ls_SQL = ls_SQL & " AND Expense.ExpID IN (" & ls_ExpenseFilters & ") "
            End If
        End If
        ldt_Table = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQL, 1, 50, 1000, True)
        ' Other members read the cached table under the key VBActivityExpense.
        Session("VBActivityExpense") = ldt_Table
    End Sub
End Class
