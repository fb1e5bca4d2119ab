Imports System.Configuration
Imports System.Data.OleDb

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

#Region "Page Variables"

#End Region

    ''' <summary>
    ''' Looks up expense rates for a project, vendor and expense item. It first looks for the
    ''' project's active expense fee schedule. A detail row matches when the expense ID fits
    ''' directly or through its expense group, and the employee fits directly or through its
    ''' employee group. The first matching row fills every ByRef output and returns True. Otherwise
    ''' cost, markup and taxes come from the Expense table and the result is False. In that case
    ''' billRate and Reimbur are left as the caller passed them.
    ''' </summary>
    Private Function fp_getRatesfromEFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ExpenseId As String, ByRef billRate As Double, ByRef CostRate As Double, ByRef MU As Double, ByRef TAx1 As Double, ByRef tax2 As Double, ByRef tax3 As Double, ByRef Reimbur As Integer) As Boolean
        Dim rsTemp As OleDbDataReader = Nothing
        Try
            Dim strSQL As String = ""
            Dim cmd As OleDbCommand

            ' The status test sits inside the join condition, so a project whose fee schedule is
            ' inactive yields no ID and skips straight to the Expense fallback.
            strSQL = " SELECT Project.FSExpID FROM Project INNER JOIN FeeScheduleExp "
            strSQL = strSQL & " ON (Project.FSExpID = FeeScheduleExp.FSExpID and FeeScheduleExp.status<>'inactive' "
            strSQL = strSQL & " and Project.ProjectID='" & Replace(sProjectID, "'", "''") & "') "
            Dim fsExpID As Object = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            ' The schedule detail query runs only when a fee schedule ID came back.
            If fsExpID <> "" Then
                strSQL = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                strSQL = strSQL & "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
                strSQL = strSQL & "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                strSQL = strSQL & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                strSQL = strSQL & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                strSQL = strSQL & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                strSQL = strSQL & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                strSQL = strSQL & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                strSQL = strSQL & " WHERE ((FSExpID = '" & Replace(fsExpID.ToString, "'", "''") & "') "
                strSQL = strSQL & " AND ((fsd.ExpID = '" & Replace(Trim(ExpenseId), "'", "''") & "' OR "
                strSQL = strSQL & "ExpenseGroupDetail.ExpID = '" & Replace(Trim(ExpenseId), "'", "''") & "') AND "
                strSQL = strSQL & "(fsd.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "' OR "
                strSQL = strSQL & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "')));"
                cmd = New OleDbCommand(strSQL, Session("cnGlobal"))
                rsTemp = cmd.ExecuteReader
                ' The loop body returns on the first row, so with several matching detail rows
                ' only the first one read is used.
                While rsTemp.Read
                    billRate = CDbl(rsTemp.Item("Amount"))
                    CostRate = CDbl(rsTemp.Item("ExpCost"))
                    MU = CDbl(rsTemp.Item("FSExpMarkup"))
                    TAx1 = CDbl(rsTemp.Item("Tax1_Rate"))
                    tax2 = CDbl(rsTemp.Item("Tax2_Rate"))
                    tax3 = CDbl(rsTemp.Item("Tax3_Rate"))
                    Reimbur = CInt(rsTemp.Item("Reimbursable"))
                    rsTemp.Close()
                    Return True
                End While
                rsTemp.Close()
            End If

            ' Fallback: the Expense table's own rates. If no Expense row matches, the outputs keep
            ' the caller's starting values, which are 0 in fp_HandleSFS_EFSRates.
            strSQL = "Select ExpCost, ExpMarkup, Tax1_Rate, Tax2_Rate, Tax3_Rate from Expense where ExpID='" & Replace(ExpenseId, "'", "''") & "'"
            cmd = New OleDbCommand(strSQL, Session("cnGlobal"))
            rsTemp = cmd.ExecuteReader
            While rsTemp.Read
                CostRate = CDbl(rsTemp.Item("ExpCost"))
                MU = CDbl(rsTemp.Item("ExpMarkup"))
                TAx1 = CDbl(rsTemp.Item("Tax1_Rate"))
                tax2 = CDbl(rsTemp.Item("Tax2_Rate"))
                tax3 = CDbl(rsTemp.Item("Tax3_Rate"))
            End While
            rsTemp.Close()

            Return False
        Catch ex As Exception
            ' The reader is closed here as well, so a failed read does not leave it open on the
            ' shared session connection. The function then returns its default False.
            If rsTemp IsNot Nothing AndAlso Not rsTemp.IsClosed Then rsTemp.Close()
        End Try

    End Function

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ' The bill number is passed to the report through Session. It is blanked only while the
        ' link reads "View Previous Bills".
        If ViewVendorBillLink.Text <> "View Previous Bills" Then
            Session("BillNumber") = txtBillNo.Text.Trim
        Else
            Session("BillNumber") = ""
        End If
        gp_OpenReport("VendorBills", Session, Me.Page, True, False)
    End Sub

    ''' <summary>
    ''' Recomputes the extra-charge checkbox and the rate once both project and activity are filled
    ''' in. When chkdServiceOrExp is checked, chkXtra is only enabled. Otherwise it is preset from
    ''' the project and expense settings.
    ''' </summary>
    Protected Sub txtProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProj.TextChanged
        If txtProj.Text.Trim <> "" And txtActivity.Text.Trim <> "" Then
            If chkdServiceOrExp.Checked = True Then
                chkXtra.Enabled = True
            ElseIf chkdServiceOrExp.Checked = False Then
                chkXtra.Enabled = True
                Dim strSQL As String
                Dim sProjID As String = txtProj.Text
                ' Lookup entries are built in fp_FillList as "ID |. Name", so only the part before
                ' the separator is the project ID. A separator at position 0 leaves the text
                ' whole.
                If sProjID.IndexOf(" |. ") > 0 Then sProjID = sProjID.Substring(0, sProjID.IndexOf(" |. "))
                strSQL = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID= '" & Replace(sProjID, "'", "''") & "'"
                Dim PocStatus As String
                PocStatus = gf_ExecuteQueryScalar(strSQL, Session("CnGlobal"))
                ' A project flag of -1 in ExpPartofContract always clears chkXtra. Only when that
                ' flag is not -1 does the expense's ExpBillable value of -1 check it.
                If PocStatus = "-1" Then
                    chkXtra.Checked = False
                Else
                    Dim ExpenseBillinStatus As String
                    ExpenseBillinStatus = fp_getBillableStatus("ExpBillable", "Expense", "ExpID", txtActivity.Text)
                    If ExpenseBillinStatus = "-1" Then
                        chkXtra.Checked = True
                    Else
                        chkXtra.Checked = False
                    End If
                End If
            End If
        End If


        ' With only the project filled, focus moves to the activity box without a rate lookup.
        If txtActivity.Text.Trim <> "" And txtProj.Text.Trim <> "" Then
            fp_HandleSFS_EFSRates()
            txtActivity.Focus()
        ElseIf txtProj.Text.Trim <> "" Then
            txtActivity.Focus()
        End If


    End Sub

    ''' <summary>
    ''' Fills txtrate and txtAmount from the fee schedules. A checked chkdServiceOrExp uses
    ''' fp_getRatesfromSFS, otherwise fp_getRatesfromEFS. Both branches show CostRate whether or not
    ''' a schedule row was found. For expenses, a miss means the Expense table's cost or 0.
    ''' </summary>
    Private Sub fp_HandleSFS_EFSRates()
        Dim bServiceRateFound As Boolean = False
        Dim bExpeseRateFound As Boolean = False
        Dim ProjectID As String = ""
        ' Strips the " |. Name" suffix of a lookup entry, as in txtProj_TextChanged.
        If txtProj.Text.IndexOf(" |. ") > 0 Then
            ProjectID = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
        Else
            ProjectID = txtProj.Text
        End If
        If ProjectID.Length > 0 And ProjectID <> "" Then
            If chkdServiceOrExp.Checked Then ' Service 
                Dim billRate As Double = 0
                Dim CostRate As Double = 0
                Dim MarkUp As Double = 0
                bServiceRateFound = fp_getRatesfromSFS(ProjectID, txtVendorID.Text, txtActivity.Text, billRate, CostRate)

                ' The found and not-found cases currently set the same value. The flag only
                ' records which path supplied CostRate.
                If bServiceRateFound Then
                    txtrate.Text = CostRate

                Else
                    txtrate.Text = CostRate

                End If
            Else
                Dim billRate As Double = 0
                Dim CostRate As Double = 0
                Dim MarkUp As Double = 0
                Dim Tax1 As Double = 0
                Dim tax2 As Double = 0
                Dim tax3 As Double = 0
                Dim Reimbur As Integer = 0
                bExpeseRateFound = fp_getRatesfromEFS(ProjectID, txtVendorID.Text, txtActivity.Text, billRate, CostRate, MarkUp, Tax1, tax2, tax3, Reimbur)
                If bExpeseRateFound Then
                    txtrate.Text = CostRate

                Else
                    txtrate.Text = CostRate

                End If
            End If
        End If

        ' Val reads the leading number and gives 0 for text. Example: units 3 and rate 12.5 give
        ' 37.5, while a blank units box gives 0.
        txtAmount.Text = Val(txtUnits.Text) * Val(txtrate.Text)
    End Sub


    ''' <summary>
    ''' fp_FillList reads chkFilters.Checked, so the lookup lists are rebuilt each time the box is
    ''' toggled.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        Call fp_FillList()
        Call fp_FillActExpItems()
    End Sub

    ''' <summary>
    ''' Hides the message panels and shows pnlfrmTE at a fixed position. The main panels are
    ''' disabled while it is open, then cmdTD_Click runs as if its button were pressed.
    ''' </summary>
    Protected Sub BtnOkPnlMsgOnbilled_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOkPnlMsgOnbilled.Click
        Panel3.Visible = False
        PnlUnbilledTes.Visible = False
        pnlfrmTE.Style.Add("top", "150px")
        pnlfrmTE.Style.Add("left", "200px")
        pnlfrmTE.Visible = True
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False
        cmdTD_Click(Nothing, Nothing)
    End Sub

    Protected Sub BtnCancelPnlMsgOnbilled_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCancelPnlMsgOnbilled.Click
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        PnlUnbilledTes.Visible = False
        ' These hidden field values go back with the next postback, marking that the message was
        ' dismissed with Cancel.
        hdnCancel2.Value = 1
        hdnCancel.Value = 0
        txtVendorID.Focus()

    End Sub

    ''' <summary>
    ''' Loads the time entry permission flags into Session. Both flags start True. A SUPERVISOR user
    ''' returns at once and keeps them, and with security off they are never cleared.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)

        Dim arrSecurity(23) As Byte
        Dim sSecuritySettings As String
        Dim iCtr As Short
        'Set all bitwise values to "allow" if user is SUPERVISOR
        'This setting cannot be changed & SUPERVISOR cannot be restricted
        Session("giAllowToApproveTEs") = True
        Session("gi_TEAllowApproveOwnTime") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Sub
        ' Every flag defaults to 1, so any position the stored string does not cover stays
        ' allowed.
        For iCtr = 0 To arrSecurity.Length - 1
            arrSecurity(iCtr) = "1"
        Next

        sSecuritySettings = gf_GetSecuritySettings(CInt(S_USertraittype.EnterTimePeriods), UID, Session("cnGlobal"), True)

        'Some accounts may not have been updated so populate with 1's
        sSecuritySettings = sSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' After each empty slot "||" becomes "|1|", a leading pipe is removed together with the
        ' last character. Example: "|1||0|" becomes "|1|1|0|" and then "1|1|0", so the characters
        ' at positions 0, 2 and 4 are the flags.
        If Left(sSecuritySettings, 1) = "|" Then
            sSecuritySettings = Mid(sSecuritySettings, 2, sSecuritySettings.Length - 2)
        End If

        Dim iNumeric As Short
        ' Reads every second character, skipping the separators, into consecutive array slots. An
        ' index past slot 23 throws and is caught, so extra flags are ignored.
        For iCtr = 0 To Len(Trim(sSecuritySettings)) - 1 Step 2
            Try
                ' The slot is first set to 1. If the next character cannot be stored as a byte,
                ' the catch keeps this 1.
                arrSecurity(iNumeric) = "1"
            Catch ex As Exception

            End Try
            Try
                arrSecurity(iNumeric) = sSecuritySettings.Substring(iCtr, 1)
            Catch ex As Exception

            End Try
            iNumeric += 1
        Next

        ' Slot 6 controls giAllowToApproveTEs and slot 21 controls gi_TEAllowApproveOwnTime. Only
        ' an explicit "0" clears them.
        If Session("gb_SecurityOn") = True Then
            If arrSecurity(6) = "0" Then Session("giAllowToApproveTEs") = False   'Assign bitwise value
            If arrSecurity(21) = "0" Then Session("gi_TEAllowApproveOwnTime") = False   'Assign bitwise value
        End If

    End Sub

    ''' <summary>
    ''' Follows the same scheme as fp_GetTimeCardUserSecurity for expense log flags, but it reads
    ''' the EnterExpenses settings and does not strip a leading pipe. No return value is assigned.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean

        Dim arrSecurity(23) As Byte
        Dim sSecuritySettings As String
        Dim iCtr As Short
        'Set all bitwise values to "allow" if user is SUPERVISOR
        'This setting cannot be changed & SUPERVISOR cannot be restricted
        Session("giELAllowPost") = True
        Session("gi_ELAllowApproveOwnTime") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Function
        For iCtr = 0 To arrSecurity.Length - 1
            arrSecurity(iCtr) = "1"
        Next

        sSecuritySettings = gf_GetSecuritySettings(CInt(S_USertraittype.EnterExpenses), UID, Session("cnGlobal"), True)

        'Some accounts may not have been updated so populate with 1's
        sSecuritySettings = sSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        Dim iNumeric As Short
        For iCtr = 0 To Len(Trim(sSecuritySettings)) - 1 Step 2
            Try
                arrSecurity(iNumeric) = "1"
            Catch ex As Exception

            End Try
            Try
                arrSecurity(iNumeric) = sSecuritySettings.Substring(iCtr, 1)
            Catch ex As Exception

            End Try
            iNumeric += 1
        Next

        ' Slot 6 maps to giELAllowPost and slot 21 to gi_ELAllowApproveOwnTime.
        If Session("gb_SecurityOn") = True Then
            If arrSecurity(6) = "0" Then Session("giELAllowPost") = False   'Assign bitwise value
            If arrSecurity(21) = "0" Then Session("gi_ELAllowApproveOwnTime") = False   'Assign bitwise value
        End If

    End Function

    ''' <summary>
    ''' ReturnURL is cleared before the filter window opens. The window is told which text box the
    ''' picked value belongs to.
    ''' </summary>
    Protected Sub FilterEmpVen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FilterEmpVen.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "txtVendorID")
    End Sub

    Protected Sub FilterProject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FilterProject.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Me.Page, "txtProj")
    End Sub


    ''' <summary>
    ''' Activity and expense filters both target txtActivity, because that one box holds either kind
    ''' depending on chkdServiceOrExp.
    ''' </summary>
    Protected Sub FilterAct_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FilterAct.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Activity", Me.Page, "txtActivity")
    End Sub

    Protected Sub FilterExp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FilterExp.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Expense", Me.Page, "txtActivity")
    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAttachFiles.Click
        Dim sID As String = txtBillNo.Text
        ' The bill number is URL-encoded for the query string and then escaped for the
        ' single-quoted JavaScript string it is placed in.
        Dim strScript As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(sID))
        strScript = strScript & "&Type=" & S_FileAttachment.VendorBill & "'"
        ' No attachment window is opened until a bill number has been entered.
        If sID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "MyWin", strScript & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If

    End Sub

End Class
