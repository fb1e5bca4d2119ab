' Builds the SQL that fills the choice list of one report filter field, plus the facts the caller
' needs to read that list. fp_SetSQL picks a query with a Select Case on the field caption. It
' reads the data provider and the security settings from Session: the JET provider gets
' Access-dialect expressions (IIF, Switch, NOT ISNULL) and other providers get CASE expressions.
' Every query ends with the same four columns, Sel, ComboOrder, CustomValues and IsNumericValue,
' so each list has the same trailing shape whatever the field. The SQL text, a source table name
' and two flag values come back together in a string array; no query is run here.
Imports System.Data.OleDb
Imports System.Web.HttpServerUtility

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns a string array for the caption in pCombo: slot 0 holds the SQL, slot 1 holds a table
    ''' name (only set by the Activity, Client, Employee, Expense and Project families), and slots 2
    ''' and 3 hold the CustomValues and IsNumericValue flags as text. pCombo must match one of the
    ''' Case captions. A caption that matches none leaves slots 0 and 1 as Nothing and slots 2 and 3
    ''' as "0". pComboOrder is pasted into each SELECT list as a bare expression, so it must already
    ''' be valid SQL, such as a number.
    ''' </summary>
    Private Function fp_SetSQL(ByVal pCombo As String, Optional ByVal pComboOrder As String = "") As String()

        ' Chooses the SQL dialect for every two-branch case below: True means the Access forms
        ' IIF, Switch and NOT ISNULL(...), False means CASE ... END and IS NOT NULL.
        Dim lb_UseParenthesisForJoins As Boolean
        ' The two Integer flags start at 0 by VB default. A case raises one or both to -1 before
        ' building its SQL, because their current value is written into the SELECT list as a
        ' literal at the moment of concatenation.
        Dim ls_SQL As String, ls_tableName As String, li_CustomValueNeeded As Integer, li_UseNumericComboValue As Integer
        Dim larrValues As String()
        ' ReDim(4) gives five slots, indexes 0 to 4. Only 0 to 3 are filled before the return.
        ReDim larrValues(4)


        ' Changed to handle joins between Access and SQL Server Linked Tables
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            ' This check runs before the Try block, so a missing gs_DataProvider session entry
            ' throws on ToString and reaches the caller instead of being swallowed by the Catch
            ' below. The comparison ignores case, so "jet" and "Jet" both select the Access
            ' dialect.
            lb_UseParenthesisForJoins = True
        End If

        ' Any exception inside this block goes to the empty Catch. The function then ends without
        ' a Return, and the caller gets Nothing instead of an array.
        Try

            ' ********************************************************************************************************************
            ' Field 1 Combo Values - Time/Exp Menu
            ' ********************************************************************************************************************
            Select Case pCombo

                ' Lists activities and expenses together in one list, using a UNION of the
                ' Activity and Expense tables renamed to a common ActivityID/Description/InActive
                ' shape under the alias TimeExpenseID.
                Case "Time Expense Item"
                    ' Narrows the list to items assigned to the logged-in user only when employee
                    ' control is not skipped, security is on and the user is not SUPERVISOR
                    ' (compared in upper case). If any of the three fails, the unrestricted Else
                    ' branch runs. The same three-part test guards the Activity, Expense and
                    ' Project families below.
                    If Session("fb_SkipEmployeeControl") = False And _
                            Session("gb_SecurityOn") = True And _
                            Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then

                        ' DISTINCT collapses an item that appears more than once after the join
                        ' and union into one row of ID and Description.
                        ls_SQL = "SELECT DISTINCT TimeExpenseID.ActivityID AS ID "
                        ls_SQL = ls_SQL & ",TimeExpenseID.Description "
                        ' The four trailing columns are constants, not table data. For example,
                        ' with pComboOrder "3" and both flags still 0, the text is ",0 As Sel, 3
                        ' as ComboOrder, 0 as CustomValues, 0 as IsNumericValue", so every row of
                        ' this list carries those same four values.
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "

                        ' Each half of the union joins its table to EmployeeControl on ControlID,
                        ' carrying EmployeeID and ControlType out as EctrID and EctrType so the
                        ' outer WHERE can filter on them after the union.
                        ls_SQL = ls_SQL & " FROM (Select Activity.ActivityID AS ActivityID,ActivityDescription AS Description,Isinactive as InActive,EmployeeControl.EmployeeID AS EctrID,EmployeeControl.ControlType AS EctrType FROM Activity "
                        ls_SQL = ls_SQL & " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                        ls_SQL = ls_SQL & " UNION Select ExpID as ActivityID,ExpDescription as Description,IsInactive as InActive,EmployeeControl.EmployeeID AS EctrID,EmployeeControl.ControlType AS EctrType FROM Expense "
                        ls_SQL = ls_SQL & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID) "
                        ' Single quotes in the user ID are doubled so the value stays inside its
                        ' SQL string literal; O'Neil becomes 'O''Neil'. ControlType 2 is the code
                        ' used with Activity rows and 3 with Expense rows in the other branches,
                        ' so this accepts assignments of either kind.
                        ls_SQL = ls_SQL & " TimeExpenseID WHERE Inactive=0 AND EctrID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' AND (EctrType=2 OR EctrType=3 )"

                    Else

                        ' The unrestricted version of the same list, which unions every activity
                        ' and expense without consulting EmployeeControl.
                        ls_SQL = "SELECT DISTINCT TimeExpenseID.ActivityID AS ID "
                        ls_SQL = ls_SQL & ",TimeExpenseID.Description"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "

                        ls_SQL = ls_SQL & "FROM (Select Activity.ActivityID AS ActivityID,ActivityDescription AS Description,Isinactive as InActive FROM Activity "
                        ls_SQL = ls_SQL & "UNION Select ExpID as ActivityID,ExpDescription as Description,IsInactive as InActive FROM Expense) TimeExpenseID "
                        ' Inactive=0 drops rows whose IsInactive is NULL as well as those that are
                        ' set, because a NULL comparison is not true. The Activity ID lists below
                        ' instead add an explicit IS NULL test.
                        ls_SQL = ls_SQL & "WHERE Inactive=0 "

                    End If


                ' Both captions share one activity list, and ls_tableName records Activity as its
                ' source table for slot 1 of the result.
                Case "Activity ID", "Time Entry Activity ID"

                    ls_tableName = "Activity"
                    If Session("fb_SkipEmployeeControl") = False And _
                            Session("gb_SecurityOn") = True And _
                            Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then

                        ' The restricted list shows only activities that EmployeeControl links to
                        ' the current user with ControlType 2.
                        ls_SQL = "SELECT ActivityID, ActivityDescription"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & "FROM Activity "
                        ls_SQL = ls_SQL & " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                        ' Doubling single quotes keeps the user ID inside the quoted literal, as
                        ' in the Time Expense Item case.
                        ls_SQL = ls_SQL & " WHERE ((EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "') AND (EmployeeControl.ControlType=2)) "
                        ' A NULL isInActive counts as active, here and in the unrestricted list below.
                        ls_SQL = ls_SQL & " AND (isInActive = 0 OR isInActive IS NULL) "
                        ls_SQL = ls_SQL & " ORDER BY ActivityID "

                    Else

                        ls_SQL = "SELECT ActivityID, ActivityDescription"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ' The unrestricted list includes every activity whose flag is 0 or NULL,
                        ' ordered by ActivityID.
                        ls_SQL = ls_SQL & "FROM Activity WHERE (isInActive=0 OR isInActive IS NULL) ORDER BY ActivityID;"

                    End If

                ' Yes/No filters such as this one return the display text in the first column and
                ' the stored -1/0 value in the second. Both flags are set to -1, so the caller is
                ' told the list holds custom labels backed by a numeric value.
                Case "Activity Billable"

                    ' These assignments must come before the SQL is built, since the concatenation
                    ' below copies the flags' current values into the query text. Moving them
                    ' later would embed 0 in the SQL while still returning -1 in the array.
                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    ' The same result is written once per dialect. A change to the labels, filters
                    ' or ordering has to be made in both branches to keep JET and non-JET lists
                    ' identical.
                    If lb_UseParenthesisForJoins = True Then

                        ' IIF maps -1 to the Yes label and any other value, including NULL, to the
                        ' No label. DISTINCT works on the label and the raw value together, so
                        ' stored values 0 and -1 give two rows; a NULL would add a second No row
                        ' whose value column is NULL.
                        ls_SQL = "SELECT DISTINCT IIF(ActivityBillable=-1,'Yes (Billable Activities Only)','No (Non-Billable Activities Only)') AS [Activity Is Billable],ActivityBillable"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ' Only active activities contribute billable values, so a value found only
                        ' on inactive activities never appears as a choice.
                        ls_SQL = ls_SQL & "FROM Activity WHERE isInActive=0 ORDER BY ActivityBillable;"

                    Else

                        ' CASE with no WHEN match falls to ELSE, so NULL and every non -1 value
                        ' get the No label, the same as the IIF branch. Ordering by the raw value
                        ' puts -1 (Yes) before 0 (No).
                        ls_SQL = "SELECT DISTINCT CASE ActivityBillable WHEN -1 THEN 'Yes (Billable Activities Only)' ELSE 'No (Non-Billable Activities Only)' END AS [Activity Is Billable],ActivityBillable"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & "FROM Activity WHERE isInActive=0 ORDER BY ActivityBillable;"

                    End If

                ' Group lists return the group ID and its descriptive column with both flags left
                ' at 0.
                Case "Activity Group"

                    ls_SQL = "SELECT AGID, AGDesc"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM ActivityGroup ORDER BY AGID;"

                ' Both budget captions share one query over the Budget table, ordered by ID.
                Case "Budget ID", "Project Budget ID"

                    ls_SQL = "SELECT BudgetID, BudgetGroupDesc"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM Budget ORDER BY BudgetID;"

                ' All three client captions share one list, and ls_tableName reports Client as the
                ' source table.
                Case "Client ID", "Payment Client ID", "Project Client ID"

                    ls_tableName = "Client"
                    ls_SQL = "SELECT ClientID, ClientCompany"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM Client ORDER BY ClientID;"


                ' Both NULL and empty-string zip codes are excluded, so blank addresses add no
                ' empty choice. DISTINCT leaves one row per zip code.
                Case "Client Zip Code"

                    ls_SQL = "SELECT DISTINCT ClientZip"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM Client WHERE ClientZip IS NOT NULL AND ClientZip <> '' ORDER BY ClientZip;"


                ' Lists client groups by ID and name.
                Case "Client Group"

                    ls_SQL = "SELECT CGID, CGName"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM ClientGroup ORDER BY CGID;"


                ' Five captions share one employee list keyed by EmployeeID with the last name as
                ' its second column, and ls_tableName reports Employee.
                Case "Employee ID", "Exp Log Employee ID", "Project Manager", "Time Entry Employee ID", "Time Expense Employee ID"

                    ls_tableName = "Employee"
                    ls_SQL = "SELECT EmployeeID, EmpLName"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM Employee ORDER BY EmployeeID;"

                ' Returns distinct non-NULL departments, renamed to a bracketed caption with a
                ' space in it.
                Case "Employee Department"

                    ' Here the flag columns are written as literal zeros instead of the variables;
                    ' they hold 0 at this point anyway, so the resulting text matches the other
                    ' cases.
                    ls_SQL = "SELECT DISTINCT EmpDepartment AS [Employee Department],0 As Sel, " & pComboOrder & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM Employee "
                    ls_SQL = ls_SQL & "WHERE EmpDepartment IS NOT NULL ORDER BY EmpDepartment;"

                ' Returns distinct non-NULL titles. Unlike the department list there is no second
                ' descriptive column, so each row's value also serves as its label.
                Case "Employee Title"

                    ls_SQL = "SELECT DISTINCT EmpTitle"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM Employee EmpTitle WHERE EmpTitle IS NOT NULL ORDER BY EmpTitle"

                ' Lists employee groups by ID and name.
                Case "Employee Group"

                    ls_SQL = "SELECT EGID, EGName"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM EmployeeGroup ORDER BY EGID;"


                ' The Expense ID list follows the same restricted/unrestricted split as the
                ' activity list, but leaves ls_tableName unset, so slot 1 of the result is Nothing
                ' for this caption.
                Case "Expense ID"

                    ' Same three-part security test as the activity and project lists.
                    If Session("fb_SkipEmployeeControl") = False And _
                            Session("gb_SecurityOn") = True And _
                            Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then

                        ls_SQL = "SELECT ExpID, ExpDescription"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Expense "
                        ls_SQL = ls_SQL & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                        ' ControlType 3 selects expense assignments for the current user, with
                        ' single quotes in the ID doubled.
                        ls_SQL = ls_SQL & " WHERE ((EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                        ' The NULL-or-zero test keeps expenses whose inactive flag was never set.
                        ls_SQL = ls_SQL & " AND (isInActive = 0 OR isInActive IS NULL) "
                        ls_SQL = ls_SQL & " ORDER BY ExpID "

                    Else
                        ' The unrestricted branch has no inactive filter, so inactive expenses are
                        ' listed here but not in the restricted branch.
                        ls_SQL = "SELECT ExpID, ExpDescription"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Expense ORDER BY ExpID;"

                    End If

                ' Lists expense groups by ID and name.
                Case "Expense Group"

                    ls_SQL = "SELECT XGID, XGName"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM ExpenseGroup ORDER BY XGID;"

                ' Reads billable values from the expense log (ELBillable) rather than the Expense
                ' master table. There is no NULL filter, so a NULL value yields a No row as well.
                Case "Exp Log Billable"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(ELBillable=-1,'Yes (Billable Expenses Only)','No (Non-Billable Expenses Only)') AS [Expense Is Billable],ELBillable"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog ORDER BY ELBillable;"
                    Else
                        ls_SQL = "SELECT DISTINCT CASE ELBillable WHEN -1 THEN 'Yes (Billable Expenses Only)' ELSE 'No (Non-Billable Expenses Only)' END AS [Expense Is Billable],ELBillable"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog ORDER BY ELBillable;"
                    End If


                ' ELBilled holds a text code, not -1/0, so only CustomValueNeeded is raised and
                ' IsNumericValue stays 0. The caller is told the values are labeled but not
                ' numeric.
                Case "Exp Log Billed"

                    ' Leaving li_UseNumericComboValue at 0 is what marks this list as text-valued
                    ' in slot 3 and in the IsNumericValue column.
                    li_CustomValueNeeded = -1
                    If lb_UseParenthesisForJoins = True Then

                        ' 'P' maps to the Billed label and every other non-NULL code to Un-Billed.
                        ' DISTINCT keeps one row per stored code, so if ELBilled holds 'P' and two
                        ' other codes, three rows come back and two of them share the Un-Billed
                        ' label.
                        ls_SQL = "SELECT DISTINCT IIF(ELBilled='P','Yes (Billed Expenses Only)','No (Un-Billed Expenses Only)') AS [Expense Items Billed],ELBilled"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog WHERE NOT ISNULL(ELBilled) ORDER BY ELBilled Desc;"

                    Else

                        ' The non-JET label is aliased [Expense Items_Billed] with an underscore,
                        ' while the JET branch uses [Expense Items Billed]. Code that reads this
                        ' column by name sees different names per provider.
                        ls_SQL = "SELECT DISTINCT CASE ELBilled WHEN 'P' THEN 'Yes (Billed Expenses Only)' ELSE 'No (Un-Billed Expenses Only)' END AS [Expense Items_Billed],ELBilled"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog WHERE ELBilled IS NOT NULL ORDER BY ELBilled Desc;"

                    End If

                ' Same query shape as Expense ID, but this caption also sets ls_tableName to
                ' Expense.
                Case "Exp Log Expense ID"

                    ' Slot 1 of the result carries this table name back to the caller.
                    ls_tableName = "Expense"
                    If Session("fb_SkipEmployeeControl") = False And _
                            Session("gb_SecurityOn") = True And _
                            Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then

                        ls_SQL = "SELECT ExpID, ExpDescription"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & "FROM Expense "
                        ls_SQL = ls_SQL & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                        ls_SQL = ls_SQL & " WHERE ((EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                        ls_SQL = ls_SQL & " AND (isInActive = 0 OR isInActive IS NULL) "
                        ls_SQL = ls_SQL & " ORDER BY ExpID "

                    Else
                        ls_SQL = "SELECT ExpID, ExpDescription"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & "FROM Expense ORDER BY ExpID;"

                    End If

                ' Flag columns are returned as raw distinct values with no label column. Only the
                ' numeric flag is raised, so the caller treats the value itself as a number.
                Case "Exp Log Flag 1"

                    ' CustomValueNeeded stays 0 because no display text is generated for flags.
                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT ELFlag1"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM ExpenseLog WHERE ELFlag1 IS NOT NULL;"


                ' Same as Flag 1 but for ELFlag2; NULL values are skipped and no ORDER BY is
                ' applied.
                Case "Exp Log Flag 2"

                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT ELFlag2"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM ExpenseLog WHERE ELFlag2 IS NOT NULL;"

                ' Same as Flag 1 but for ELFlag3.
                Case "Exp Log Flag 3"

                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT ELFlag3"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM ExpenseLog WHERE ELFlag3 IS NOT NULL;"

                ' Posted status of expense log rows, labeled Yes for -1 and No for anything else,
                ' with the numeric value in the second column.
                Case "Exp Log Posted"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(ELPosted=-1,'Yes (Posted Expenses Only)','No (Un-Posted Expenses Only)') AS [Expense Is Posted],ELPosted"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog ORDER BY ELPosted;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE ELPosted WHEN -1 THEN 'Yes (Posted Expenses Only)' ELSE 'No (Un-Posted Expenses Only)' END AS [Expense Is Posted],ELPosted"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog ORDER BY ELPosted;"

                    End If

                ' Six captions share the project list, and ls_tableName reports Project as its
                ' source table.
                Case "Exp Log Project ID", "Project ID", "Time Entry Project ID", "Transaction Project ID", "Project ID (PC)", "Time Expense Project ID"

                    ls_tableName = "Project"
                    ' Same three-part security test as the activity and expense lists.
                    If Session("fb_SkipEmployeeControl") = False And _
                            Session("gb_SecurityOn") = True And _
                            Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then

                        ls_SQL = "SELECT ProjectID, ProjectName "
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ' ControlType 1 is the code this branch matches for project assignments to
                        ' the current user. Unlike the activity and expense lists, no inactive
                        ' filter is applied.
                        ls_SQL = ls_SQL & "FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID "
                        ls_SQL = ls_SQL & " WHERE (EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "')"
                        ls_SQL = ls_SQL & " AND (EmployeeControl.ControlType=1) "

                    Else

                        ' The unrestricted branch lists every project ordered by ProjectID.
                        ls_SQL = "SELECT ProjectID, ProjectName"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Project ORDER BY ProjectID;"

                    End If

                ' Lists the projects that have at least one child project, labeling each parent
                ' with its own name.
                Case "Parent Project ID"

                    ' Q.ProjectName comes from the self-join, so the name shown is the parent's,
                    ' not the child row's.
                    ls_SQL = "Select DISTINCT ParentProjectID,Q.ProjectName"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ' The derived table Q is a second copy of Project that resolves
                    ' ParentProjectID to a name. Only rows that are not phases (ProjectIsPhase
                    ' NULL or 0) contribute, and DISTINCT collapses a parent with several children
                    ' into one row; a parent with children 101 and 102 appears once.
                    ls_SQL = ls_SQL & " FROM Project INNER JOIN (Select ProjectID,ProjectName FROM Project ) AS Q ON Project.ParentProjectID=Q.ProjectID WHERE ProjectIsPhase IS NULL OR ProjectIsPhase = 0 ;"

                ' Both fee-schedule captions share one list.
                Case "Fee Schedule ID", "Project Fee Schedule"

                    ls_SQL = "SELECT FSID, FSName"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ' Schedules with a NULL status are treated as active, and any status other
                    ' than 'Active' is excluded.
                    ls_SQL = ls_SQL & " FROM FeeSchedule  WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"

                Case "Payment ID"

                    ' The second column is ClientID, not a description, so each payment is shown
                    ' alongside the client it belongs to.
                    ls_SQL = "SELECT PayID, ClientID"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM Payment ORDER BY PayID;"

                ' Labels retainer payments Yes when PayRetainer is -1 and No otherwise, with the
                ' numeric value in the second column.
                Case "Payment Retainer"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(PayRetainer=-1,'Yes (Retainer Payments Only)','No (Non-Retainer Payments Only)') AS [Payment Is Retainer],PayRetainer"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Payment ORDER BY PayRetainer;"
                    Else

                        ls_SQL = "SELECT DISTINCT CASE PayRetainer WHEN -1 THEN 'Yes (Retainer Payments Only)' ELSE 'No (Non-Retainer Payments Only)' END AS [Payment Is Retainer],PayRetainer"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Payment ORDER BY PayRetainer;"
                    End If


                ' Returns distinct non-NULL contract types as both value and label.
                Case "Project Contract Type"

                    ls_SQL = "SELECT DISTINCT ProjectConType"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM Project WHERE ProjectConType IS NOT NULL ORDER BY ProjectConType;"

                ' Returns distinct non-NULL project status values, sorted alphabetically.
                Case "Project Status"

                    ls_SQL = "SELECT DISTINCT ProjectStatus"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM Project WHERE ProjectStatus IS NOT NULL ORDER BY ProjectStatus;"

                ' Lists project groups by ID and name.
                Case "Project Group"

                    ls_SQL = "SELECT PGID, PGName"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM ProjectGroup ORDER BY PGID;"

                ' Reimbursable comes from the expense log, with the same -1 Yes / otherwise No
                ' labeling as the other boolean lists.
                Case "Time Expense Reimbursable"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(Reimbursable=-1,'Yes (Reimbursable Expenses Only)','No (Non-Reimbursable Expenses Only)') AS [Expense Is Reimbursable],Reimbursable"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog ORDER BY Reimbursable;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE Reimbursable WHEN -1 THEN 'Yes (Reimbursable Expenses Only)' ELSE 'No (Non-Reimbursable Expenses Only)' END AS [Expense Is Reimbursable],Reimbursable"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog ORDER BY Reimbursable;"

                    End If


                ' Time Entry billable flag (TEBill) from the TimeEntry table; there is no NULL
                ' filter, so a NULL value would add a No row.
                Case "Time Entry Bill"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(TEBill=-1,'Yes (Billable Time Entries Only)','No (Non-Billable Time Entries Only)') AS [TimeEntries Billable],TEBill"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeEntry ORDER BY TEBill;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEBill WHEN -1 THEN 'Yes (Billable Time Entries Only)' ELSE 'No (Non-Billable Time Entries Only)' END AS [TimeEntries Billable],TEBill"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeEntry ORDER BY TEBill;"

                    End If

                ' Same TEBill labeling as the time entry list, but read from the TimeExpense table
                ' and aliased [TimeExpense Billable].
                Case "Time Expense Billable"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(TEBill=-1,'Yes (Billable Time Expense Only)','No (Non-Billable Time Expense Only)') AS [TimeExpense Billable],TEBill"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense ORDER BY TEBill;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEBill WHEN -1 THEN 'Yes (Billable Time Expense Only)' ELSE 'No (Non-Billable Time Expense Only)' END AS [TimeExpense Billable],TEBill"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense ORDER BY TEBill;"

                    End If

                ' Labels expense log rows by ELPaid: -1 as paid and everything else as not paid.
                Case "Expense Paid to Employee"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(ELPaid=-1,'Yes (Expenses Paid)','No (Expenses Not Paid)') AS [Expense Paid],ELPaid"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog ORDER BY ELPaid;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE ELPaid WHEN -1 THEN 'Yes (Expenses Paid)' ELSE 'No (Expenses Not Paid)' END AS [Expense Paid],ELPaid"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog ORDER BY ELPaid;"

                    End If

                ' Rows with a NULL IsProduct are filtered out, so only stored values produce
                ' Yes/No choices. The JET branch has no trailing semicolon, unlike most queries
                ' here.
                Case "Expense is Product"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then
                        ls_SQL = "SELECT DISTINCT IIF(IsProduct=-1,'Yes','No') AS [Expense Is Product],IsProduct"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog WHERE NOT ISNULL(IsProduct) ORDER BY IsProduct"
                    Else
                        ls_SQL = "SELECT DISTINCT CASE IsProduct WHEN -1 THEN 'Yes' ELSE 'No' END AS [Expense Is Product],IsProduct"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM ExpenseLog WHERE IsProduct IS NOT NULL ORDER BY IsProduct"
                    End If


                ' Uses the ExpBillable flag on the Expense master table and only active expenses,
                ' unlike the Exp Log Billable list, which reads every expense log row.
                Case "Expense Billable"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(ExpBillable=-1,'Yes (Billable Expenses Only)','No (Non-Billable Expenses Only)') AS [Expense Is Billable],ExpBillable"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Expense WHERE isInActive=0 ORDER BY ExpBillable;"
                    Else

                        ls_SQL = "SELECT DISTINCT CASE ExpBillable WHEN -1 THEN 'Yes (Billable Expenses Only)' ELSE 'No (Non-Billable Expenses Only)' END AS [Expense Is Billable],ExpBillable"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Expense WHERE isInActive=0 ORDER BY ExpBillable;"

                    End If


                ' TEBillStatus is a text code, so only the custom-values flag is raised and
                ' IsNumericValue stays 0, as with Exp Log Billed.
                Case "Time Entry Bill Status"

                    li_CustomValueNeeded = -1
                    If lb_UseParenthesisForJoins = True Then
                        ls_SQL = "SELECT DISTINCT IIF(TEBillStatus='P','Billed Time Entries Only','Un-Billed Time Entries Only') AS [TimeEntries Bill Status],TEBillStatus"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "

                        ls_SQL = ls_SQL & " FROM TimeEntry WHERE NOT ISNULL(TEBillStatus) ORDER BY TEBillStatus DESC;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEBillStatus WHEN 'P' THEN 'Billed Time Entries Only' ELSE 'Un-Billed Time Entries Only' END AS [TimeEntries Bill Status],TEBillStatus"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeEntry WHERE TEBillStatus IS NOT NULL ORDER BY TEBillStatus DESC;"

                    End If


                ' Same 'P' versus other-code labeling as Time Entry Bill Status, read from
                ' TimeExpense. Each distinct code gives its own row, so several unbilled codes
                ' repeat the Un-Billed label.
                Case "Time Expense Bill Status"

                    li_CustomValueNeeded = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(TEBillStatus='P','Billed Time&Expense Only','Un-Billed Time&Expense Only') AS [TimeExpense Bill Status],TEBillStatus"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense WHERE NOT ISNULL(TEBillStatus) ORDER BY TEBillStatus DESC;"
                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEBillStatus WHEN 'P' THEN 'Billed Time&Expense Only' ELSE 'Un-Billed Time&Expense Only' END AS [TimeExpense Bill Status],TEBillStatus"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense WHERE TEBillStatus IS NOT NULL ORDER BY TEBillStatus DESC;"
                    End If

                ' TEXtraWork -1 is labeled as extra time and any other non-NULL value as regular
                ' time; NULLs are excluded in both dialects.
                Case "Time Entry Extra Work"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(TEXtraWork=-1,'Yes (Time Entry Extra Time Only)','No (Time Entry Regular Time Only)') AS [Time Entry Type],TExtraWork"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeEntry WHERE NOT ISNULL(TEXtraWork) ORDER BY TExtrawork;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEXtraWork WHEN -1 THEN 'Yes (Time Entry Extra Time Only)' ELSE 'No (Time Entry Regular Time Only)' END AS [Time Entry Type],TExtraWork"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeEntry WHERE TEXtraWork IS NOT NULL ORDER BY TExtrawork;"

                    End If


                ' IsSub -1 is labeled as vendor entries and other values as employee entries;
                ' NULLs are excluded.
                Case "Time Expense is Vendor"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(IsSub=-1,'Yes (Vendor Entries Only)','No (Employee Entries Only)') AS [TimeExpense Type],IsSub"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense WHERE NOT ISNULL(IsSub) ORDER BY IsSub;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE IsSub WHEN -1 THEN 'Yes (Vendor Entries Only)' ELSE 'No (Employee Entries Only)' END AS [TimeExpense Type],IsSub"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense WHERE IsSub IS NOT NULL ORDER BY IsSub;"

                    End If


                ' Same extra-work labeling as the time entry list but over TimeExpense, with
                ' shorter labels and the alias [Time Expense Type].
                Case "Time Expense Extra"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(TEXtraWork=-1,'Yes (Extra Time Only)','No (Regular Time Only)') AS [Time Expense Type],TExtraWork"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense WHERE NOT ISNULL(TEXtraWork) ORDER BY TExtrawork;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEXtraWork WHEN -1 THEN 'Yes (Extra Time Only)' ELSE 'No (Regular Time Only)' END AS [Time Expense Type],TExtraWork"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense WHERE TEXtraWork IS NOT NULL ORDER BY TExtrawork;"

                    End If

                ' Despite the Time Expense caption, this list reads TEMemoExists from the
                ' TimeEntry table. Yes means -1 and No any other non-NULL value.
                Case "Time Expense Memo Exists"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(TEMemoExists=-1,'Yes (Entries with memo Only)','No (Entries without memo Only)') AS [TimeEntry Memo],TEMemoExists"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeEntry WHERE NOT ISNULL(TEMemoExists) ORDER BY TEMemoExists;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEMemoExists WHEN -1 THEN 'Yes (Entries with memo Only)' ELSE 'No (Entries without memo Only)' END  AS [TimeEntry Memo],TEMemoExists"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeEntry WHERE TEMemoExists IS NOT NULL ORDER BY TEMemoExists;"

                    End If

                ' Lets the user filter on inactive status itself; -1 is labeled inactive and other
                ' values active, with NULLs excluded.
                Case "Expense Is Inactive"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Expenses Only)','No (Active Expenses Only)') AS [Expense Status],IsInActive"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Expense WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE IsInActive WHEN -1 THEN 'Yes (Inactive Expenses Only)' ELSE 'No (Active Expenses Only)' END AS [Expense Status],IsInActive"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Expense WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"

                    End If

                ' Same inactive-status list as for expenses, but over the Activity table.
                Case "Activity Is Inactive"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Activities Only)','No (Active Activities Only)') AS [Activity Status],IsInActive"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Activity WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"

                    Else

                        ls_SQL = "SELECT DISTINCT  CASE IsInActive WHEN -1 THEN 'Yes (Inactive Activities Only)' ELSE 'No (Active Activities Only)' END AS [Activity Status],IsInActive"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM Activity WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"

                    End If

                ' Time entry flags return raw distinct non-NULL values with only the numeric flag
                ' raised, matching the expense log flag lists.
                Case "Time Entry Flag 1"

                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT TEFlag1"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM TimeEntry WHERE TEFlag1 IS NOT NULL;"

                Case "Time Entry Flag 2"

                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT TEFlag2"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM TimeEntry WHERE TEFlag2 IS NOT NULL;"

                Case "Time Entry Flag 3"

                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT TEFlag3"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM TimeEntry WHERE TEFlag3 IS NOT NULL;"


                ' These three cases repeat the Time Entry flag queries against the TimeExpense
                ' table.
                Case "Time Expense Flag 1"

                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT TEFlag1"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM TimeExpense WHERE TEFlag1 IS NOT NULL;"


                Case "Time Expense Flag 2"

                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT TEFlag2"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM TimeExpense WHERE TEFlag2 IS NOT NULL;"


                Case "Time Expense Flag 3"

                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT TEFlag3"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM TimeExpense WHERE TEFlag3 IS NOT NULL;"

                ' Maps ApprovalStatus codes 0 to 4 to display labels. Both flags are raised
                ' because the stored value is numeric.
                Case "Time Expense Approval Status"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ' Switch returns the result paired with the first true condition. A status
                        ' outside 0 to 4 matches none and yields NULL, so such a row would appear
                        ' with an empty label.
                        ls_SQL = "SELECT DISTINCT Switch(ApprovalStatus=0,'No Status',ApprovalStatus=1,'Submitted',ApprovalStatus=2,'Approved',ApprovalStatus=3,'Forwaded',ApprovalStatus=4,'Rejected')"
                        ls_SQL = ls_SQL & " AS [TimeExpense Approval Status],ApprovalStatus"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense WHERE (ApprovalStatus Is Not NULL) "
                        ls_SQL = ls_SQL & "ORDER BY ApprovalStatus;"

                    Else

                        ' CASE ApprovalStatus with no ELSE also yields NULL for codes outside 0 to
                        ' 4, matching the Switch branch. This branch has no ORDER BY, while the
                        ' JET branch orders by ApprovalStatus.
                        ls_SQL = "Select DISTINCT CASE ApprovalStatus "
                        ls_SQL = ls_SQL & "WHEN 0 THEN 'No Status' "
                        ls_SQL = ls_SQL & "WHEN 1 THEN 'Submitted' "
                        ls_SQL = ls_SQL & "WHEN 2 THEN 'Approved' "
                        ls_SQL = ls_SQL & "WHEN 3 THEN 'Forwaded' "
                        ls_SQL = ls_SQL & "WHEN 4 THEN 'Rejected' "
                        ls_SQL = ls_SQL & "END "
                        ls_SQL = ls_SQL & "AS [TimeExpense Approval Status],ApprovalStatus"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense WHERE (ApprovalStatus Is Not NULL)"

                    End If


                ' TEOT -1 is labeled overtime and other non-NULL values regular time, for the
                ' TimeEntry table.
                Case "Time Entry OT"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(TEOT=-1,'Yes (Over Time Only)','No (Regular Time Only)') AS [TimeEntry Type],TEOT"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeEntry WHERE NOT ISNULL(TEOT) ORDER BY TEOT;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEOT WHEN -1 THEN 'Yes (Over Time Only)' ELSE 'No (Regular Time Only)' END AS [TimeEntry Type],TEOT"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeEntry WHERE TEOT IS NOT NULL ORDER BY TEOT;"

                    End If


                ' Same overtime labeling as Time Entry OT, read from TimeExpense and aliased
                ' [TimeExpense Type].
                Case "Time Expense Overtime"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then

                        ls_SQL = "SELECT DISTINCT IIF(TEOT=-1,'Yes (Over Time Only)','No (Regular Time Only)') AS [TimeExpense Type],TEOT"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense WHERE NOT ISNULL(TEOT) ORDER BY TEOT;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEOT WHEN -1 THEN 'Yes (Over Time Only)' ELSE 'No (Regular Time Only)' END AS [TimeExpense Type],TEOT"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & " FROM TimeExpense WHERE TEOT IS NOT NULL ORDER BY TEOT;"

                    End If


                ' IS NOT NULL is used in both branches here, since the JET branch writes the
                ' filter the same way as the CASE branch.
                Case "Time Entry Posted"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then
                        ls_SQL = "SELECT DISTINCT IIF(TEPosted=-1,'Yes (Posted Time Entries Only)','No (Un-Posted Time Entries Only)') AS [Time Entries Posted Status],TEPosted"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ' Ordering by the raw value puts -1 (posted) before 0 (un-posted).
                        ls_SQL = ls_SQL & "  FROM TimeEntry WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEPosted WHEN -1 THEN 'Yes (Posted Time Entries Only)' ELSE 'No (Un-Posted Time Entries Only)' END AS [Time Entries Posted Status],TEPosted"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & "  FROM TimeEntry WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"

                    End If

                ' The approval list reads the TEPosted column of TimeExpense and labels -1 as
                ' approved and other values as un-approved.
                Case "Time Expense Approved"

                    li_CustomValueNeeded = -1
                    li_UseNumericComboValue = -1
                    If lb_UseParenthesisForJoins = True Then
                        ls_SQL = "SELECT DISTINCT IIF(TEPosted=-1,'Yes (Approved Time & Expense Only)','No (Un-Approved Time & Expense Only)') AS [TimeExpense Approved Status],TEPosted"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & "  FROM TimeExpense WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"

                    Else

                        ls_SQL = "SELECT DISTINCT CASE TEPosted WHEN -1 THEN 'Yes (Approved Time & Expense Only)' ELSE 'No (Un-Approved Time & Expense Only)' END AS [TimeExpense Approved Status],TEPosted"
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & "  FROM TimeExpense WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"

                    End If

                ' Returns distinct non-NULL invoice numbers from TransactionTable as both value
                ' and label.
                Case "Transaction Inv Num"

                    ls_SQL = "SELECT DISTINCT TransactionInvNum"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM TransactionTable WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"

                ' Returns distinct non-NULL payment IDs that appear in TransactionTable, so only
                ' payments with at least one transaction are offered.
                Case "Transaction Pay ID"

                    ls_SQL = "SELECT DISTINCT PayID"
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM TransactionTable WHERE PayID IS NOT NULL "
                    ls_SQL = ls_SQL & "ORDER BY PayID;"

                ' Five captions map to five numbered employee custom columns built from the
                ' caption's last character.
                Case "Employee Other1", "Employee Other2", "Employee Other3", "Employee Other4", "Employee Other5"

                    ' Substring(Length - 1, 1) takes the final character of the caption; "Employee
                    ' Other3" gives "3" and the column EmpOther3. Only the captions listed in this
                    ' Case reach it, so the digit is always 1 to 5.
                    Dim ls_CustomField As String = "EmpOther" & pCombo.Substring(pCombo.Length - 1, 1)

                    ls_SQL = "SELECT DISTINCT " & ls_CustomField & " "
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM Employee "
                    ls_SQL = ls_SQL & "WHERE (" & ls_CustomField & " IS NOT NULL) "
                    ' Both NULL and empty-string values are excluded so blank custom fields add no
                    ' empty choice. No ORDER BY is applied.
                    ls_SQL = ls_SQL & "AND (" & ls_CustomField & " <> '');"


                ' Client custom columns use the same last-character rule, producing ClientOther1
                ' to ClientOther5.
                Case "Client Other1", "Client Other2", "Client Other3", "Client Other4", "Client Other5"

                    ' For "Client Other5" this yields ClientOther5.
                    Dim ls_CustomField As String = "ClientOther" & pCombo.Substring(pCombo.Length - 1, 1)

                    ls_SQL = "SELECT DISTINCT " & ls_CustomField & ""
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & " FROM Client "
                    ls_SQL = ls_SQL & "WHERE (" & ls_CustomField & " IS NOT NULL) "
                    ls_SQL = ls_SQL & "AND (" & ls_CustomField & " <> '');"


                ' Project custom fields go up to seven, and the single trailing character gives
                ' ProjectOther1 to ProjectOther7.
                Case "Project Other1", "Project Other2", "Project Other3", "Project Other4", "Project Other5", "Project Other6", "Project Other7"

                    ' Substring reads only one character, which suffices because every listed
                    ' caption ends in a single digit; "Project Other7" gives ProjectOther7.
                    Dim ls_CustomField As String = "ProjectOther" & pCombo.Substring(pCombo.Length - 1, 1)

                    ls_SQL = "SELECT DISTINCT " & ls_CustomField & " "
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM Project "
                    ls_SQL = ls_SQL & "WHERE (" & ls_CustomField & " IS NOT NULL) "
                    ls_SQL = ls_SQL & "AND (" & ls_CustomField & " <> '');"

                ' PayMethod is a one-character text code, so the list gets labels
                ' (CustomValueNeeded -1) but IsNumericValue stays 0.
                Case "Payment Method"

                    ' Only the custom-values flag is raised; the numeric flag keeps its default 0.
                    li_CustomValueNeeded = -1
                    If lb_UseParenthesisForJoins = True Then

                        ' Switch maps codes '1' to '9' and 'A' to labels and returns NULL for any
                        ' other code. The JET label for '3' carries a trailing space ('Credit '),
                        ' so the two dialects differ in that text.
                        ls_SQL = "Select DISTINCT SWITCH(PayMethod='1','Check',PayMethod='2','Cash',PayMethod='3','Credit ',PayMethod='4','Write-Off',PayMethod='5','Other',"
                        ls_SQL = ls_SQL & "PayMethod='6','Debit',PayMethod='7','Credit-Card',PayMethod='8','EFT',PayMethod='9','Money-Order',PayMethod='A','Used-Retainer') As  PaymentMethod,PayMethod "
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & "FROM Payment "

                    Else

                        ' CASE has no ELSE, so an unlisted PayMethod code gives a NULL label, as
                        ' in the Switch branch. Neither branch has an ORDER BY.
                        ls_SQL = "Select DISTINCT CASE PayMethod "
                        ls_SQL = ls_SQL & "WHEN '1' THEN 'Check' "
                        ls_SQL = ls_SQL & "WHEN '2' THEN 'Cash' "
                        ls_SQL = ls_SQL & "WHEN '3' THEN 'Credit' "
                        ls_SQL = ls_SQL & "WHEN '4' THEN 'Write-Off' "
                        ls_SQL = ls_SQL & "WHEN '5' THEN 'Other' "
                        ls_SQL = ls_SQL & "WHEN '6' THEN 'Debit' "
                        ls_SQL = ls_SQL & "WHEN '7' THEN 'Credit-Card' "
                        ls_SQL = ls_SQL & "WHEN '8' THEN 'EFT' "
                        ls_SQL = ls_SQL & "WHEN '9' THEN 'Money-Order' "
                        ls_SQL = ls_SQL & "WHEN 'A' THEN 'Used-Retainer' "
                        ls_SQL = ls_SQL & "END "
                        ls_SQL = ls_SQL & "As  PaymentMethod,PayMethod "
                        ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                        ls_SQL = ls_SQL & "FROM Payment"

                    End If


                ' Bill rates are returned as raw distinct non-NULL numbers in ascending order,
                ' with only the numeric flag raised.
                Case "Time Expense Bill Rate"

                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT TEBillRate "
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY TEBillRate;"

                ' Same as the bill-rate list but for TECostRate.
                Case "Time Expense Cost Rate"

                    li_UseNumericComboValue = -1
                    ls_SQL = "SELECT DISTINCT TECostRate "
                    ls_SQL = ls_SQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValueNeeded & " as CustomValues, " & li_UseNumericComboValue & " as IsNumericValue "
                    ls_SQL = ls_SQL & "FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY TECostRate;"


            End Select

            ' Slot 0 is Nothing when pCombo matched no case, since ls_SQL is never assigned.
            larrValues(0) = ls_SQL
            larrValues(1) = ls_tableName

            ' The integer flags are stored in the String array as text, so the caller receives
            ' "-1" or "0" in slots 2 and 3.
            larrValues(2) = li_CustomValueNeeded
            larrValues(3) = li_UseNumericComboValue

            ' The returned array is always the one allocated by the ReDim above; on any exception
            ' inside the Try block this line is skipped and the function returns Nothing.
            Return larrValues

        Catch

        End Try

    End Function

End Class
