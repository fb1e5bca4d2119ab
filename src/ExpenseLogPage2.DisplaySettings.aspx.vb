' Saves and restores each user's expense log display choices, resets paging when the row count
' changes, clears expense log session flags on close, and checks whether an employee is named in a
' project's budget. Settings are stored as one string under "EL_DisplaySettings" for the
' upper-cased user ID. fp_SaveDisplaySettings joins the values with " .| ", and fp_GetLastUserInfo
' splits on that separator and reads them back by position, so the two must change together. Both
' close handlers go through fp_NavigateToHome, which saves the settings before it registers the
' logout script.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page

    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' Paging returns to the first page before the size changes, so an old page index past the
        ' new page count is not kept.
        gridEL.CurrentPageIndex = 0 '002
        gridEL.PageSize = ddRows.SelectedValue
        ' The saved query from session is reloaded with the chosen row count, so the grid and its
        ' data agree on page size.
        _dataTable = gf_GetDataTable(Session("cnGlobal"), Session("EL_sSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)
        BindGrid(gridEL, _dataTable)
        fp_Refresh(0)
    End Sub

    Private Sub fp_SaveDisplaySettings()
        Try
            ' Upper-casing matches the UCase used when reading, so both methods use the same key.
            ' If there is no user ID, the call throws and the empty Catch skips the save.
            Dim sUser As String = Session("gs_UserID").ToUpper
            Dim sSetting As String
            ' The fields are stored in this order: view, employee/project text, period, month,
            ' day, year, rows, filters, match-by-name. fp_GetLastUserInfo reads positions 0 to 7
            ' and ignores the ninth.
            sSetting = cmbViewBy.SelectedIndex
            sSetting = sSetting & " .| " & txtEmpProj.Text.Trim
            sSetting = sSetting & " .| " & cmbPeriod.SelectedIndex
            sSetting = sSetting & " .| " & ddMonth.SelectedIndex
            sSetting = sSetting & " .| " & ddDay.SelectedIndex
            sSetting = sSetting & " .| " & ddYear.SelectedIndex
            sSetting = sSetting & " .| " & ddRows.SelectedIndex
            ' CInt of a Boolean gives -1 for True and 0 for False, and CBool turns any nonzero
            ' value back into True when it is read.
            sSetting = sSetting & " .| " & CInt(chkFilters.Checked)
            sSetting = sSetting & " .| " & CInt(chkMatchByName.Checked)
            gf_WriteSettings(Session("cnGlobal"), "EL_DisplaySettings", sSetting, True, sUser)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_NavigateToHome()
        ' Resume Next lets every later step run even if one fails, so the settings are still saved
        ' and the logout script is still registered.
        On Error Resume Next
        _dataTable = Nothing
        _employeeTable = Nothing
        dt_Proj = Nothing
        dt_Expense = Nothing

        Session.Remove("giELAllowUpdate")
        Session.Remove("giELAllowDelete")
        Session.Remove("giELReadAllEmpData")
        Session.Remove("giELAccesTopEval")
        Session.Remove("giELAllowPrint")
        Session.Remove("giELAccesBillCol")
        Session.Remove("giELAllowRemb")
        Session.Remove("giELAllowMarkPaid")
        Session.Remove("giELAllowPost")
        Session.Remove("giELAllowMemo")
        Session.Remove("gi_ELAllowBilledEdit")
        Session.Remove("gi_ELAllowPostedEdit")
        Session.Remove("giELAllowAddNew")
        Session.Remove("giELPostWhenEmpIsMgr")
        Session.Remove("gi_ELAllowDescriptionEdit")
        Session.Remove("HideTaxFieldforExpE")
        Session.Remove("gs_ELFocusID")

        ' The settings are saved while the controls still hold the user's current choices.
        fp_SaveDisplaySettings()

        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Private Sub fp_GetLastUserInfo()


        ' With no stored row, the default "0" has no separator and splits into one element, so the
        ' Else branch below sets today's date.
        Dim sResult As String = gf_GetSettings(Session("cnGlobal"), "EL_DisplaySettings", "0", True, UCase(Session("gs_UserID")))
        Dim asSplit() As String = Split(sResult, " .| ")

        ' Four fields (indexes 0 to 3) are enough to enter this branch. A later index past the end
        ' of the array throws inside its own Try and is skipped.
        If UBound(asSplit) >= 3 Then
            ' This assignment has no Try, so a non-numeric or out-of-range saved value throws out
            ' of the method.
            cmbViewBy.SelectedIndex = CInt(asSplit(0))
            ' Users who cannot read all employee data skip the saved text here, and the block
            ' below decides what they see.
            If Session("giELReadAllEmpData") = False Then
            Else
                Try
                    txtEmpProj.Text = asSplit(1)
                Catch ex As Exception
                End Try
            End If
            ' For users other than SUPERVISOR who lack read-all rights and the manager flag, views
            ' 0 and 2 lock txtEmpProj to their own ID. Other views restore the saved text and lock
            ' txtEmpProj2. With the manager flag set, the text is left as it is.
            If Session("gs_UserID") <> "" And Not (Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR") Then
                If Session("giELReadAllEmpData") = False Then
                    If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    ElseIf cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                        txtEmpProj.Text = Session("gs_UserID")
                        txtEmpProj.ReadOnly = True
                        txtEmpProj2.ReadOnly = False
                    Else
                        txtEmpProj.Text = asSplit(1)
                        txtEmpProj2.ReadOnly = True
                        txtEmpProj.ReadOnly = False
                    End If
                Else
                    txtEmpProj.Text = asSplit(1)
                End If
            End If
            Try
                cmbPeriod.SelectedIndex = CInt(asSplit(2))
            Catch ex As Exception
            End Try
            Try
                ddMonth.SelectedIndex = CInt(asSplit(3))
            Catch ex As Exception
            End Try
            Try
                ddDay.SelectedIndex = CInt(asSplit(4))
            Catch
            End Try
            Try
                ddYear.SelectedIndex = CInt(asSplit(5))
            Catch
            End Try
            Try
                ddRows.SelectedIndex = CInt(asSplit(6))
            Catch
            End Try
            Try
                chkFilters.Checked = CBool(asSplit(7))
            Catch ex As Exception
            End Try
        Else
            Try

                ' Month and day indexes are zero-based: 15 March gives month index 2 and day index
                ' 14. The year is chosen by value, and any failure is ignored.
                ddMonth.SelectedIndex = Date.Now.Month - 1
                ddDay.SelectedIndex = Date.Now.Day - 1
                ddYear.SelectedValue = Date.Now.Year
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub

    ''' <summary>
    ''' Returns True unless view 0 or 2 is selected, the project restricts to budget, and no match
    ''' is found. A project that does not exist is refused with its own message.
    ''' </summary>
    Private Function ff_CheckBudgetedEmpsOnly(ByVal pProjectID As String, ByVal pEmployeeID As String) As Boolean
        '******************************************************************* 
        ' Purpose: 
        '     This function checks to see if the Expense Tracking filter
        '         - Project List: 'Show list of Projects for selected Employee'
        '     and project-specific setting -
        '         - Access Configuration: 
        '              'Show Employees specified in Budget only' from the Employees tab
        '     are met.  If both are True, then the project Budget is checked
        '     to determine whether the selected Employee provided in Access Control
        '     is also specified in the project Budget.
        '
        ' Inputs:
        '     pProjectID - ProjectID of the Employee/Project being evaluated
        '     pEmployeeID - EmployeeID of the Employee being evaluated
        ' Returns:
        '     A boolean value.  False if the Employee is not found in the Budget.
        '*******************************************************************
        If (cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2) Then
            Dim sBudgetID As String = String.Empty
            Dim iEmpInBudgetOnly As Short


            Dim sSQLBud As String = "SELECT BudgetID,Use_EmpfromBudgetOnly FROM Project WHERE ProjectID='" & Replace(pProjectID & "", "'", "''") & "'"
            ' The caller's budget alert has the same key, so only this message is shown.
            Dim dtBud As DataTable = gf_GetDataTable(Session("cnGlobal"), sSQLBud, 1, 10, 10, True)
            ' An unknown project shows an alert that uses the custom project label and returns
            ' False.
            If dtBud.Rows.Count = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "BudgetMessage", "<script language=Javascript>alert('The " & Session("gs_Project_CusLabels_0") & " does not exist in the system. Please enter the approporiate value.') </script>")
                Return False
            End If
            Dim dr As DataRow = dtBud.Rows(0)
            sBudgetID = dr("BudgetID") & ""
            ' A null flag is treated as 0. Only -1, the stored True value, enables the budget
            ' check below.
            iEmpInBudgetOnly = CShort(IIf(IsDBNull(dr("Use_EmpfromBudgetOnly")), 0, dr("Use_EmpfromBudgetOnly") & ""))
            dr = Nothing

            ' The membership check runs only when the flag is -1 and a budget ID exists. In every
            ' other case the function returns True.
            If iEmpInBudgetOnly = -1 And sBudgetID <> "" Then

                sSQLBud = "SELECT EmployeeID FROM BudgetExpense WHERE "
                sSQLBud = sSQLBud & "BudgetID = ? AND "
                sSQLBud = sSQLBud & "EmployeeID = ?;"
                Dim cmd As New OleDb.OleDbCommand(sSQLBud, Session("cnGlobal"))
                cmd.Parameters.AddWithValue("BudgetID", sBudgetID)
                cmd.Parameters.AddWithValue("EmployeeID", pEmployeeID & "")
                Dim dr2 As OleDb.OleDbDataReader = cmd.ExecuteReader
                ' The first query looks for a direct BudgetExpense row for the employee. If none
                ' is found, the second query looks for membership through an employee group joined
                ' on EGID.
                If Not dr2.Read Then
                    ' The first reader is closed before the command runs again, because an open
                    ' reader on the connection blocks a second command.
                    dr2.Close()
                    sSQLBud = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail "
                    sSQLBud = sSQLBud & "ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE "
                    sSQLBud = sSQLBud & "((BudgetExpense.BudgetID = ?) AND (EmployeeGroupDetail.EmployeeID = ?));"
                    cmd.CommandText = sSQLBud
                    ' OleDb binds ? markers by position, so the parameters are cleared and added
                    ' again with BudgetID first and EmployeeID second.
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("BudgetID", sBudgetID)
                    cmd.Parameters.AddWithValue("EmployeeID", pEmployeeID & "")
                    dr2 = cmd.ExecuteReader
                    If Not dr2.Read Then
                        If Not dr2.IsClosed Then dr2.Close()
                        dr2 = Nothing
                        cmd = Nothing
                        Return False
                    Else
                        dr2.Close()
                    End If
                End If
                ' This point is reached when either query found a row, and it closes whichever
                ' reader is still open.
                If Not dr2.IsClosed Then dr2.Close()
                dr2 = Nothing
                cmd = Nothing
            End If
        End If
        Return True
    End Function
End Class
