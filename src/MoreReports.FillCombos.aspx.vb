' Fills the From/To filter inputs of a report page after the user picks a field in one of four
' field-selection combos. One routine maps the picked item's display text to a data source. That
' source is either a SQL query run over the shared OleDb connection kept in session, or a small
' in-memory table of fixed choices for flags, bill statuses and payment methods. It then finds the
' control set that belongs to the calling combo, resets it to range mode, and sets the input style
' from the source. Fixed tables are bound to the From and To drop-downs. Queried fields switch to
' text boxes whose list buttons open a popup, and their rows are cached in session under
' FilterComboTableAjax.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports WebSuite.mdlGProc

Partial Public Class MoreReports
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Called with one of the four field combos (IDs CMBFIELD3 to CMBFIELD6). The selected item's
    ''' text picks the source and the combo's ID picks which slot of From/To, range/discrete and
    ''' text-box controls is rewritten. The combo reference is only read and never reassigned here,
    ''' so ByRef has no effect on the caller. Session values read here are gs_DataProvider,
    ''' gb_SecurityOn, fb_SkipEmployeeControl, gs_UserID and the connection under cnGlobal.
    ''' </summary>
    Private Sub fp_FillCombos(ByRef comboname As DropDownList)

        ' With no selected value there is nothing to load, so the routine leaves every dependent
        ' control in its current state.
        If comboname.Text.Trim = "" Then Exit Sub
        ' Second guard on the selection; both checks run before the error handler is armed, so
        ' nothing here is routed to Errhand.
        If comboname.SelectedValue Is Nothing Then Exit Sub

        ' From here on any run-time error jumps to Errhand, which ends the sub with no message.
        ' Controls changed before the failing statement keep their new state, so a failed query
        ' can leave the slot reset but with no data.
        On Error GoTo Errhand

        ' Key and Value name the value and text columns. They are read further down only when a
        ' fixed in-memory table is bound to the drop-downs.
        Dim Key As String = ""
        Dim Value As String = ""
        Dim lcSrcFld As String = ""
        ' Both work tables start with no columns and no rows. Their row counts after the Select
        ' Case decide the path: rows in either one mean combo mode, while both empty means the SQL
        ' in lcSrcFld is run.
        Dim TblPayMethod As New DataTable
        Dim tblWkBk As New DataTable

        ' The display text, not the value, selects the case below. A text that matches no case
        ' leaves lcSrcFld empty and both tables empty, so the adapter later receives an empty
        ' command; Fill then throws and Errhand ends the sub after the slot's controls have
        ' already been reset.
        Dim lcTxtField As String = comboname.SelectedItem.Text
        Dim lcAuxField As String
        Dim lcAuxText As String
        Dim liSortType As Short
        Dim liAuxText As Short

        ' Each case does one of three things: it builds query text in lcSrcFld, adds fixed rows to
        ' tblWkBk, or adds the payment-method rows to TblPayMethod. When one item text appears in
        ' two case lists, Select Case runs only the first matching case.
        Select Case lcTxtField
            Case "Time Expense Item"
                ' Per-user filtering applies only when the skip flag is False, security is on, and
                ' the user ID upper-cased is not SUPERVISOR. For example, a user ID of
                ' "supervisor" in any letter case gets the unfiltered query in the Else branch.
                If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    ' Each row's ID and description are joined into one ID column with the ' |. '
                    ' separator. For example, ActivityID "A1" with description "Design" shows as
                    ' "A1 |. Design".
                    lcSrcFld = "SELECT ActivityID + ' |. ' + ActivityDescription AS ID FROM Activity "
                    lcSrcFld &= " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                    ' The join to EmployeeControl keeps only rows whose ControlID is assigned to
                    ' the current user. ControlType 2 is used for activities and 3 for expenses.
                    ' Replace doubles each single quote so the user ID stays inside the SQL
                    ' literal, e.g. O'Neil is sent as O''Neil.
                    lcSrcFld &= " WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=2)) "
                    lcSrcFld &= " AND (isInActive = 0 OR isInActive IS NULL) "
                    ' UNION merges the activity and expense lists into one and drops duplicate
                    ' rows. The ORDER BY at the end sorts the combined list by the joined ID text.
                    lcSrcFld &= " UNION "
                    lcSrcFld &= "SELECT ExpID + ' |. ' +  ExpDescription AS ID FROM Expense "
                    lcSrcFld &= " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                    lcSrcFld &= " WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                    lcSrcFld &= " AND (isInActive = 0 OR isInActive IS NULL) "
                    lcSrcFld &= " ORDER BY ID;"
                Else
                    lcSrcFld = "SELECT ActivityID +' |. ' +  ActivityDescription as ID FROM Activity WHERE (isInActive=0 OR isInActive IS NULL) "
                    lcSrcFld &= "UNION "
                    lcSrcFld &= "SELECT ExpID +' |. ' + ExpDescription as ID FROM Expense WHERE (isInActive=0 OR isInActive IS NULL) ORDER BY ID;"
                End If


                Key = "ID"
                Value = "Description"

                lcAuxField = "ID"
                lcAuxText = "Description"
                liSortType = -1

            Case "Activity ID", "Time Entry Activity ID"
                ' Same per-user rule as the Time Expense Item case, but only activities are
                ' returned, still limited to rows that are not marked inactive.
                If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lcSrcFld = "SELECT ActivityID +' |. ' + ActivityDescription AS ID FROM Activity "
                    lcSrcFld &= " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                    lcSrcFld &= " WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=2)) "
                    lcSrcFld &= " AND (isInActive = 0 OR isInActive IS NULL) "
                    lcSrcFld &= " ORDER BY ActivityID "
                Else
                    ' Without employee control every active activity is listed, where an
                    ' isInActive value of 0 or NULL counts as active.
                    lcSrcFld = "SELECT ActivityID +' |. ' + ActivityDescription AS ID FROM Activity WHERE (isInActive=0 OR isInActive IS NULL) ORDER BY ActivityID;"
                End If

                Key = "ActivityID"
                Value = "ActivityDescription"

                lcAuxField = "Activity ID"
                lcAuxText = "Activity Description"
                liSortType = -1

            Case "Activity Billable"
                ' Columns added without a type are String columns, so the stored codes below are
                ' the text "-1" and "0". They become the drop-down values through Key, while
                ' BoolText supplies what the user sees.
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Billable"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Activity Group"
                ' The provider string is compared upper-cased, so "Jet" and "jet" both pick the
                ' Access-style syntax. Any other provider gets the SQL Server form.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' String + NULL gives NULL in both dialects, so the missing name is swapped
                    ' for '' first: Jet uses IIF(ISNULL(x),'',x) and SQL Server uses ISNULL(x,'').
                    ' For example, group "G1" with no description still appears as "G1 |. "
                    ' instead of a null row.
                    lcSrcFld = "SELECT AGID +' |. ' + IIF(ISNULL(AGDesc),'',AGDesc) AS ID FROM ActivityGroup ORDER BY AGID;"
                Else
                    lcSrcFld = "SELECT AGID +' |. ' + ISNULL(AGDesc,'') AS ID FROM ActivityGroup ORDER BY AGID;"
                End If
                Key = "AGID"
                Value = "AGDesc"
                lcAuxField = "ID"
                lcAuxText = "Name"
                liSortType = -1


            Case "Budget ID", "Project Budget ID"
                lcSrcFld = "SELECT BudgetID +' |. ' + BudgetGroupDesc AS ID FROM Budget ORDER BY BudgetID;"
                Key = "BudgetID"
                Value = "BudgetGroupDesc"
                lcAuxField = "ID"
                lcAuxText = "Desc"
                liSortType = -1

            ' The same client list serves three report fields. A client with no company name still
            ' appears because of the null guard below.
            Case "Client ID", "Payment Client ID", "Project Client ID"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lcSrcFld = "SELECT ClientID + ' |. ' +  IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client ORDER BY ClientID;"
                Else
                    lcSrcFld = "SELECT ClientID + ' |. ' +  ISNULL(ClientCompany,'') AS ID FROM Client ORDER BY ClientID;"
                End If
                Key = "ClientID"
                Value = "ClientCompany"
                lcAuxField = "ID"
                lcAuxText = "Company"
                liSortType = -1

            Case "Client Zip Code"
                ' DISTINCT gives each zip code once. Both null and empty zips are excluded, and
                ' the single column is not joined with a description.
                lcSrcFld = "SELECT DISTINCT ClientZip AS ID FROM Client " & _
                           "WHERE ClientZip IS NOT NULL AND ClientZip <> '' " & _
                           "ORDER BY ClientZip;"

                Key = "ClientZip"
                lcAuxField = "Zip Code"
                liAuxText = 0
                liSortType = 0 'windows sort


            Case "Client Group"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lcSrcFld = "SELECT CGID + ' |. ' +  IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup ORDER BY CGID;"
                Else
                    lcSrcFld = "SELECT CGID + ' |. ' +  ISNULL(CGName,'') AS ID FROM ClientGroup ORDER BY CGID;"
                End If
                Key = "CGID"
                Value = "CGName"
                lcAuxField = "ID"
                lcAuxText = "Name"
                liSortType = -1


            ' Five different report fields all list employees as ID plus last name. The security
            ' flags are not checked here, so every employee is listed.
            Case "Employee ID", "Exp Log Employee ID", "Project Manager", "Time Entry Employee ID", "Time Expense Employee ID"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lcSrcFld = "SELECT EmployeeID + ' |. ' +  IIF(ISNULL(EmpLName),'',EmpLName) AS ID FROM Employee ORDER BY EmployeeID;"
                Else
                    lcSrcFld = "SELECT EmployeeID + ' |. ' +  ISNULL(EmpLName,'') AS ID FROM Employee ORDER BY EmployeeID;"
                End If
                Key = "EmployeeID"
                Value = "EmpLName"
                lcAuxField = "ID"
                lcAuxText = "Last Name"
                liSortType = -1


            Case "Employee Department"
                ' Only nulls are filtered for departments, so an empty-string department can still
                ' come back as one blank entry.
                lcSrcFld = "SELECT DISTINCT EmpDepartment AS ID FROM Employee " & _
                           "WHERE EmpDepartment IS NOT NULL " & _
                           "ORDER BY EmpDepartment;"

                Key = "EmpDepartment"
                lcAuxField = "Department"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Employee Title"
                ' The table is given the alias EmpTitle, the same name as its column; the column
                ' reference still resolves to Employee.EmpTitle.
                lcSrcFld = "SELECT DISTINCT EmpTitle AS ID FROM Employee EmpTitle " & _
                           "WHERE EmpTitle IS NOT NULL " & _
                           "ORDER BY EmpTitle"

                Key = "EmpTitle"
                lcAuxField = "Title"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Employee Group"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lcSrcFld = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS ID FROM EmployeeGroup ORDER BY EGID;"
                Else
                    lcSrcFld = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID FROM EmployeeGroup ORDER BY EGID;"
                End If
                Key = "EGID"
                Value = "EGName"
                lcAuxField = "ID"
                lcAuxText = "Name"
                liSortType = -1

            Case "Expense ID", "Exp Log Expense ID"
                ' Expense rows are limited to ControlType 3 assignments for the current user when
                ' employee control applies.
                If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lcSrcFld = "SELECT ExpID + ' |. ' + ExpDescription AS ID FROM Expense "
                    lcSrcFld &= " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                    lcSrcFld &= " WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                    lcSrcFld &= " ORDER BY ExpID "
                Else
                    lcSrcFld = "SELECT ExpID + ' |. ' + ExpDescription AS ID FROM Expense ORDER BY ExpID;"
                End If
                Key = "ExpID"
                Value = "ExpDescription"
                lcAuxField = "ID"
                lcAuxText = "Description"
                liSortType = -1

            Case "Expense Group"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lcSrcFld = "SELECT XGID + ' |. ' + IIF(ISNULL(XGName),'',XGName) AS ID FROM ExpenseGroup ORDER BY XGID;"
                Else
                    lcSrcFld = "SELECT XGID + ' |. ' + ISNULL(XGName,'') AS ID FROM ExpenseGroup ORDER BY XGID;"
                End If
                Key = "XGID"
                Value = "XGName"
                lcAuxField = "ID"
                lcAuxText = "Name"
                liSortType = -1


            Case "Exp Log Billable"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Billable"
                liAuxText = 0
                liSortType = 0

            Case "Exp Log Billed"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                ' This field stores the billed state as the letters P and N rather than -1/0, so
                ' the drop-down values are "P" and "N".
                r("BoolDBvalue") = "P"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "N"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Billed"
                liAuxText = 0
                liSortType = 0

            Case "Exp Log Expense ID"

                lcSrcFld = "SELECT ExpID + ' |. ' +  ExpDescription AS ID FROM Expense ORDER BY ExpID;"
                Key = "ExpID"
                Value = "ExpDescription"
                lcAuxField = "ID"
                lcAuxText = "Description"
                liSortType = -1

            Case "Exp Log Flag 1"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Flag"
                liAuxText = 0
                liSortType = 0

            Case "Exp Log Flag 2"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Flag"
                liAuxText = 0
                liSortType = 0

            Case "Exp Log Flag 3"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Flag"
                liAuxText = 0
                liSortType = 0

            Case "Exp Log Posted"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Posted"
                liAuxText = 0
                liSortType = 0


            Case "Exp Log Project ID", "Project ID", "Time Entry Project ID", "Transaction Project ID", "Project ID (PC)", "Time Expense Project ID"
                ' Projects are limited to ControlType 1 assignments for the current user; this
                ' filtered query carries no ORDER BY, so row order is left to the database.
                If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lcSrcFld = "SELECT ProjectID  + ' |. ' + ProjectName AS ID "
                    lcSrcFld &= "FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID "
                    lcSrcFld &= " WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') " & _
                                "AND (EmployeeControl.ControlType=1) "


                Else
                    lcSrcFld = "SELECT ProjectID + ' |. ' + ProjectName AS ID FROM Project ORDER BY ProjectID;"
                End If
                Key = "ProjectID"
                Value = "ProjectName"
                lcAuxField = "ID"
                lcAuxText = "Name"
                liSortType = -1

            Case "Parent Project ID"
                ' Only projects that are not phases are offered, where ProjectIsPhase 0 or NULL
                ' both count as non-phase.
                lcSrcFld = "SELECT ProjectID  + ' |. ' +  ProjectName AS ID " & _
                           "FROM Project WHERE (ProjectIsPhase = 0 OR ProjectIsPhase IS NULL) " & _
                           "ORDER BY ProjectID;"

                Key = "ProjectID"
                Value = "ProjectName"

                lcAuxField = "ID"
                lcAuxText = "Name"
                liSortType = -1

            Case "Fee Schedule ID", "Project Fee Schedule"
                lcSrcFld = "SELECT FSID, FSName FROM FeeSchedule  WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
                ' Only this second assignment reaches the query, so the result is one joined ID
                ' column. Schedules whose status is NULL or 'Active' are listed.
                lcSrcFld = "SELECT FSID + ' |. ' + FSName AS ID FROM FeeSchedule  WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
                Key = "FSID"
                Value = "FSName"
                lcAuxField = "ID"
                lcAuxText = "Name"
                liSortType = -1

            Case "Payment ID"
                ' Payments are shown as PayID joined to their ClientID rather than to a
                ' description.
                lcSrcFld = "SELECT PayID + ' |. ' + ClientID AS ID FROM Payment ORDER BY PayID;"
                Key = "PayID"
                Value = "ClientID"

                lcAuxField = "ID"
                lcAuxText = "Client ID"
                liSortType = -1

            Case "Payment Retainer"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Payment Is Retainer"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Project Contract Type"
                ' Contract types come from distinct values already stored on projects, so a type
                ' that no project uses is not offered.
                lcSrcFld = "SELECT DISTINCT ProjectConType AS ID FROM Project WHERE ProjectConType IS NOT NULL ORDER BY ProjectConType;"
                Key = "ProjectConType"
                lcAuxField = "Contract Type"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Project Status"
                lcSrcFld = "SELECT DISTINCT ProjectStatus AS ID FROM Project WHERE ProjectStatus IS NOT NULL ORDER BY ProjectStatus;"
                Key = "ProjectStatus"
                lcAuxField = "Status"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Project Group"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lcSrcFld = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup ORDER BY PGID;"
                Else
                    lcSrcFld = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup ORDER BY PGID;"
                End If
                Key = "PGID"
                Value = "PGName"
                lcAuxField = "ID"
                lcAuxText = "Name"
                liSortType = -1


            Case "Time Expense Reimbursable"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Reimbursable"
                liAuxText = 0
                liSortType = 0 'windows sort


            Case "Time Entry Bill", "Time Expense Billable", "Expense Paid to Employee", "Expense is Product", "Expense Billable"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Billable"
                liAuxText = 0
                liSortType = 0 'windows sort

            ' Display text here is Billed/UnBilled, but the values are the same P/N codes that the
            ' Exp Log Billed field uses.
            Case "Time Entry Bill Status", "Time Expense Bill Status"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Billed"
                r("BoolDBvalue") = "P"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "UnBilled"
                r("BoolDBvalue") = "N"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Status"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Time Entry Extra Work", "Time Expense is Vendor", "Time Expense Extra", "Time Expense Memo Exists", "Activity Is Inactive", "Expense Billable", "Expense Is Inactive"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Extra Work"
                liAuxText = 0
                liSortType = 0 'windows sort


            Case "Time Entry Flag 1", "Time Expense Flag 1"

                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Flag"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Time Entry Flag 2", "Time Expense Flag 2"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Flag"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Time Entry Flag 3", "Time Expense Flag 3"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Flag"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Time Expense Approval Status"
                ' This query has no ORDER BY, so the order of the approval statuses is whatever
                ' the database returns.
                lcSrcFld = "SELECT DISTINCT TimeExpense.ApprovalStatus AS ID FROM TimeExpense WHERE TimeExpense.ApprovalStatus IS NOT NULL;"
                Key = "ApprovalStatus"
                lcAuxField = "Approval Status"

                liAuxText = 2
                liSortType = 0 'windows sort

            Case "Time Entry OT", "Time Expense Overtime"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Over Time"
                liAuxText = 0
                liSortType = 0 'windows sort


            Case "Time Entry Posted", "Time Expense Approved"
                tblWkBk.Columns.Add("BoolText")
                tblWkBk.Columns.Add("BoolDBvalue")

                Dim r As DataRow

                r = tblWkBk.NewRow()
                r("BoolText") = "Yes"
                r("BoolDBvalue") = "-1"
                tblWkBk.Rows.Add(r)

                r = tblWkBk.NewRow()
                r("BoolText") = "No"
                r("BoolDBvalue") = "0"
                tblWkBk.Rows.Add(r)

                Key = "BoolDBvalue"
                Value = "BoolText"
                lcAuxField = "Posted"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Transaction Inv Num"
                lcSrcFld = "SELECT DISTINCT TransactionInvNum AS ID FROM TransactionTable WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
                Key = "TransactionInvNum"
                lcAuxField = "Inv #"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Transaction Pay ID"
                lcSrcFld = "SELECT DISTINCT PayID AS ID FROM TransactionTable WHERE PayID IS NOT NULL ORDER BY PayID;"
                Key = "PayID"
                lcAuxField = "ID"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Employee Other1", "Employee Other2", "Employee Other3", "Employee Other4", "Employee Other5"
                ' The column name is "EmpOther" plus one character, taken second from the end of
                ' the combo's Text (its selected value, not the display text used by Select Case).
                ' The other Client and Project fields below build their column names the same way.
                Dim lcEmpOtherFld As String = "EmpOther" & comboname.Text.Substring(comboname.Text.Length - 2, 1)

                ' The built column name is placed directly into the SELECT, WHERE and key, so it
                ' must match a real Employee column or the query fails and Errhand ends the sub.
                lcSrcFld = "SELECT DISTINCT " & lcEmpOtherFld & " AS ID FROM Employee "
                lcSrcFld &= "WHERE (" & lcEmpOtherFld & " IS NOT NULL) "
                lcSrcFld &= "AND (" & lcEmpOtherFld & " <> '');"

                Key = lcEmpOtherFld
                lcAuxField = "Value"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Client Other1", "Client Other2", "Client Other3", "Client Other4", "Client Other5"
                Dim lcClientOtherFld As String = "ClientOther" & comboname.Text.Substring(comboname.Text.Length - 2, 1)

                lcSrcFld = "SELECT DISTINCT " & lcClientOtherFld & " AS ID FROM Client "
                lcSrcFld &= "WHERE (" & lcClientOtherFld & " IS NOT NULL) "
                lcSrcFld &= "AND (" & lcClientOtherFld & " <> '');"

                Key = lcClientOtherFld
                lcAuxField = "Value"
                liAuxText = 0
                liSortType = 0 'windows sort


            Case "Project Other1", "Project Other2", "Project Other3", "Project Other4", "Project Other5", "Project Other6", "Project Other7"
                Dim lcProjectOtherFld As String = "ProjectOther" & comboname.Text.Substring(comboname.Text.Length - 2, 1)

                lcSrcFld = "SELECT DISTINCT " & lcProjectOtherFld & " AS ID FROM Project "
                lcSrcFld &= "WHERE (" & lcProjectOtherFld & " IS NOT NULL) "
                lcSrcFld &= "AND (" & lcProjectOtherFld & " <> '');"

                Key = lcProjectOtherFld
                lcAuxField = "Value"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Payment Method"
                ' Payment methods use their own table rather than tblWkBk. It is checked first
                ' when choosing the data source, so its rows always win.
                With TblPayMethod

                    .Columns.Add("PayMethodText")
                    .Columns.Add("PayMethodValue")

                    Dim r As DataRow

                    r = .NewRow()
                    r("PayMethodText") = "Check"
                    ' Codes run "1" to "9" and then "A" for User Retainer, ten rows in all. They
                    ' are stored as text and become the drop-down values.
                    r("PayMethodValue") = "1"
                    .Rows.Add(r)

                    r = .NewRow()
                    r("PayMethodText") = "Cash"
                    r("PayMethodValue") = "2"
                    .Rows.Add(r)

                    r = .NewRow()
                    r("PayMethodText") = "Credit"
                    r("PayMethodValue") = "3"
                    .Rows.Add(r)

                    r = .NewRow()
                    r("PayMethodText") = "Write Off"
                    r("PayMethodValue") = "4"
                    .Rows.Add(r)

                    r = .NewRow()
                    r("PayMethodText") = "Other"
                    r("PayMethodValue") = "5"
                    .Rows.Add(r)

                    r = .NewRow()
                    r("PayMethodText") = "Debit"
                    r("PayMethodValue") = "6"
                    .Rows.Add(r)

                    r = .NewRow()
                    r("PayMethodText") = "Credit Card"
                    r("PayMethodValue") = "7"
                    .Rows.Add(r)

                    r = .NewRow()
                    r("PayMethodText") = "EFT"
                    r("PayMethodValue") = "8"
                    .Rows.Add(r)

                    r = .NewRow()
                    r("PayMethodText") = "Money Order"
                    r("PayMethodValue") = "9"
                    .Rows.Add(r)

                    r = .NewRow()
                    r("PayMethodText") = "User Retainer"
                    r("PayMethodValue") = "A"
                    .Rows.Add(r)

                    Key = "PayMethodValue"
                    Value = "PayMethodText"
                    lcAuxField = "Payment Method"
                    liAuxText = 0
                    liSortType = 0 'windows sort
                End With

            Case "Time Expense Bill Rate"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    ' Rates are turned into text, with CStr for Jet and CAST AS Varchar for SQL
                    ' Server, and sorted as text. Because of that, ordering is by characters, e.g.
                    ' "10" sorts before "9".
                    lcSrcFld = "SELECT DISTINCT Cstr(TEBillRate) AS ID FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY Cstr(TEBillRate);"
                Else
                    lcSrcFld = "SELECT DISTINCT CAST(TEBillRate AS Varchar) AS ID FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY CAST(TEBillRate AS Varchar);"
                End If
                Key = "TEBillRate"
                lcAuxField = "TimeExpenseBillRate"
                liAuxText = 0
                liSortType = 0 'windows sort

            Case "Time Expense Cost Rate"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lcSrcFld = "SELECT DISTINCT Cstr(TECostRate) AS ID " & _
                               " FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY Cstr(TECostRate);"
                Else
                    lcSrcFld = "SELECT DISTINCT CAST(TECostRate AS Varchar) AS ID FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY CAST(TECostRate AS Varchar);"
                End If
                Key = "TECostRate"
                lcAuxField = "TimeExpenseCostRate"
                liAuxText = 0
                liSortType = 0 'windows sort

        End Select

        ' These locals point at the From/To drop-downs, range/discrete radio buttons, discrete
        ' text box and button, check box, From/To text boxes and list images of one filter slot.
        ' They are filled by the next Select Case.
        Dim cmbFrom As DropDownList, cmbTo As DropDownList, optRng As RadioButton, optDisc As RadioButton, _
        txtDisc As TextBox, btnDisc As ImageButton, chk As CheckBox, TxtFrom As TextBox, TxtTo As TextBox, _
        ImgListFrom As Image, ImgListTo As Image

        ' The ID is upper-cased, so letter case in the control ID does not matter. An ID outside
        ' these four cases leaves every local as Nothing, so the first assignment below throws and
        ' Errhand ends the sub.
        Select Case comboname.ID.ToUpper
            Case "CMBFIELD3"
                cmbFrom = cmbFrom3
                cmbTo = cmbTo3
                optRng = OptRange1
                optDisc = OptDiscrete1
                txtDisc = txtDiscrete1
                btnDisc = btnSelectItems1
                chk = chk3
                ' Slot numbers 1 to 4 line up with CMBFIELD3 to CMBFIELD6; the same number is
                ' passed to fp_RemoveDataTbl and used in the control names.
                Call fp_RemoveDataTbl("1")
                TxtFrom = TxtFrom1
                TxtTo = TxtTo1
                ImgListFrom = ImgListFrom1
                ImgListTo = ImgListTo1
            Case "CMBFIELD4"
                cmbFrom = cmbFrom4
                cmbTo = cmbTo4
                optRng = OptRange2
                optDisc = OptDiscrete2
                txtDisc = txtDiscrete2
                btnDisc = btnSelectItems2
                chk = chk4
                Call fp_RemoveDataTbl("2")
                TxtFrom = TxtFrom2
                TxtTo = TxtTo2
                ImgListFrom = ImgListFrom2
                ImgListTo = ImgListTo2
            Case "CMBFIELD5"
                cmbFrom = cmbFrom5
                cmbTo = cmbTo5
                optRng = OptRange3
                optDisc = OptDiscrete3
                txtDisc = txtDiscrete3
                btnDisc = btnSelectItems3
                chk = chk5
                Call fp_RemoveDataTbl("3")
                TxtFrom = TxtFrom3
                TxtTo = TxtTo3
                ImgListFrom = ImgListFrom3
                ImgListTo = ImgListTo3
            Case "CMBFIELD6"
                cmbFrom = cmbFrom6
                cmbTo = cmbTo6
                optRng = OptRange4
                optDisc = OptDiscrete4
                txtDisc = txtDiscrete4
                btnDisc = btnSelectItems4
                chk = chk6
                Call fp_RemoveDataTbl("4")
                TxtFrom = TxtFrom4
                TxtTo = TxtTo4
                ImgListFrom = ImgListFrom4
                ImgListTo = ImgListTo4
        End Select

        ' Each field change resets the slot to range mode before any data is loaded: From/To
        ' enabled, range chosen, discrete off, check box ticked.
        cmbFrom.Enabled = True
        cmbTo.Enabled = True
        optRng.Checked = True
        optDisc.Checked = False
        ' The discrete text box gets back its placeholder text and, like its select button, stays
        ' disabled until discrete mode is chosen again.
        txtDisc.Text = "Select Items"
        txtDisc.Enabled = False
        btnDisc.Enabled = False
        chk.Checked = True
        ' Earlier From/To text is cleared so a value typed for the previous field is not applied
        ' to the new one.
        TxtFrom.Text = vbNullString
        TxtTo.Text = vbNullString
        ' The results grid panel is hidden on every field change, whatever slot the change came
        ' from.
        pnlgrid.Visible = False


        'Fill Either combos or Textboxes depending upon the field type
        Dim tmpTable As New DataTable
        Dim tmpAdapter As OleDbDataAdapter
        ' Source order is payment-method table, then tblWkBk, then the SQL. Only one case fills a
        ' table, so at most one of the first two branches can hold rows.
        If TblPayMethod.Rows.Count > 0 Then
            tmpTable = TblPayMethod
        ElseIf tblWkBk.Rows.Count > 0 Then
            tmpTable = tblWkBk
        Else
            ' The adapter uses the connection kept in session. Fill opens a closed connection for
            ' the call and closes it again, and leaves an already open connection open.
            tmpAdapter = New OleDbDataAdapter(lcSrcFld, CType(Session("cnGlobal"), OleDbConnection))
            tmpAdapter.Fill(tmpTable)
            tmpAdapter.Dispose()
        End If

        ' Data sources and selection are cleared before any rebinding so items and the selected
        ' value from the previous field do not carry over.
        cmbFrom.DataSource = Nothing
        cmbTo.DataSource = Nothing
        cmbFrom.SelectedValue = Nothing
        cmbTo.SelectedValue = Nothing


        Dim lblComboVisible As Boolean
        ' Combo mode is chosen only when a fixed table has rows. Fields backed by a query instead
        ' use the From/To text boxes and the list images, so the user types or picks values from
        ' the popup.
        If TblPayMethod.Rows.Count > 0 Or tblWkBk.Rows.Count > 0 Then
            ' Text comes from Value and the stored value from Key; for a Yes/No field the user
            ' sees "Yes" while the bound value is "-1".
            cmbFrom.DataTextField = Value
            cmbFrom.DataValueField = Key
            cmbTo.DataTextField = Value
            cmbTo.DataValueField = Key
            TxtFrom.Visible = False
            TxtTo.Visible = False

            cmbFrom.Visible = True
            cmbTo.Visible = True
            ImgListFrom.Visible = False
            ImgListTo.Visible = False
            lblComboVisible = True
        Else
            ' Text-box mode hides both drop-downs and explicitly enables the boxes and list
            ' images, since an earlier state could have left them disabled.
            cmbFrom.Visible = False
            cmbTo.Visible = False
            TxtFrom.Visible = True
            TxtTo.Visible = True
            ImgListFrom.Visible = True
            ImgListTo.Visible = True
            lblComboVisible = False
            ImgListFrom.Enabled = True
            ImgListTo.Enabled = True
            TxtFrom.Enabled = True
            TxtTo.Enabled = True
        End If

        'assign populated datatable to two drop down combos
        If lblComboVisible = True Then
            ' Both drop-downs bind to the same table, so From and To always list the same choices
            ' in the same order.
            cmbFrom.DataSource = tmpTable
            cmbFrom.DataBind()
            cmbTo.DataSource = tmpTable
            cmbTo.DataBind()
        End If

        If lblComboVisible = False Then
            ' The cache is cleared before the reload so that, if the load fails and Errhand ends
            ' the sub, the popup does not find the previous field's rows.
            Session("FilterComboTableAjax") = Nothing

            ' Session keys are case-insensitive, so "CnGlobal" reads the same connection stored
            ' under "cnGlobal" above.
            Dim cnAjax As OleDbConnection = CType(Session("CnGlobal"), OleDbConnection)
            ' The same query text used above is handed to gf_GetDataTable, and its result is
            ' stored in session for the list popup to read.
            Dim tAjax As DataTable = gf_GetDataTable(cnAjax, lcSrcFld, 1, 50, 1000, True)
            Session("FilterComboTableAjax") = tAjax

            ' Each image opens frmList.aspx in a window named List_Form. The URL passes the skip
            ' flag, the selected item text as ReqObj and the target text box ID, so the popup
            ' knows which box to fill. Both images use the same window name and therefore share
            ' one popup window.
            ImgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=Reports&SkipEmployeeControl=" & Session("fb_SkipEmployeeControl") & "&ReqObj=" & comboname.SelectedItem.Text & "&reqtextbxName=" & TxtFrom.ID & "&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")
            ImgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=Reports&SkipEmployeeControl=" & Session("fb_SkipEmployeeControl") & "&ReqObj=" & comboname.SelectedItem.Text & "&reqtextbxName=" & TxtTo.ID & "&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")

            ' Attributes.Add sets the attribute value, so each field change replaces these
            ' handlers instead of adding copies. The hover handlers swap the list image between
            ' its glowing and plain versions.
            ImgListFrom.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgListFrom.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            ImgListTo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgListTo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        End If

        ' Normal path ends here so execution does not run on into the handler label.
        Exit Sub
' The handler has no statements, so any error after On Error ends the sub quietly with no message
' to the user.
Errhand:

    End Sub

End Class
