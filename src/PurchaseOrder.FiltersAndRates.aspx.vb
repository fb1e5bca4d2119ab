' Handles the purchase order page's filter, print, file-attach, close and detail-entry events, and
' provides two rate lookups for a project's activity or expense. Each rate lookup first finds an
' active fee schedule linked to the project, then looks for a detail row that matches both the
' item and the employee, either directly or through an activity, expense or employee group. If no
' such row is found, it reads the item's standard rates instead. Handlers share state through
' Session: the PO number read by the report, ReturnURL cleared before a filter window opens, and
' the connection in Session("cnGlobal"). The caption of LnkBtnViewPO decides which text box holds
' the current PO number.
Option Explicit On

Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page



    Protected Sub chkFilters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        Session("SetShipToAddrs_AjxAttribs") = True ' just to reset the Ajax flag to True.
        fp_FillAjaxControls()
        fp_FillActExpItems()
        ' The ship-to type decides what is passed as the project filter. Index 0 passes the
        ' ship-to text unchanged. Index 1 treats the text as a client contact ID and passes the
        ' clientid found for it. Any other index, or an empty ship-to text, passes a single space.
        If (cmbShipTo.SelectedIndex = 0 And txtShipToAjx.Text.Trim <> "") Then
            fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim)
        ElseIf (cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim <> "") Then
            ' If no ClientContact row matches, the scalar result goes to
            ' fp_FillProjectsForPoDetails as it is.
            fp_FillProjectsForPoDetails(gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "'", Session("cnGlobal")))
        Else
            fp_FillProjectsForPoDetails(" ")
        End If
    End Sub

    Protected Sub txtProjectIDajxForPoDet_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectIDajxForPoDet.TextChanged

        ' Rates are looked up only when both the project and the item are filled in. Focus moves
        ' to the item box whenever a project is present, whether or not a lookup ran.
        If Not txtItemIDajxForPoDet.Text.Trim = "" And Not txtProjectIDajxForPoDet.Text.Trim = "" Then
            fp_HandleSFS_EFSRates()
            txtItemIDajxForPoDet.Focus()
        ElseIf txtProjectIDajxForPoDet.Text.Trim <> "" Then
            txtItemIDajxForPoDet.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a detail row of the project's active fee schedule matches. In that
    ''' case billRate and CostRate come from FSBillRate and FSCostRate. Otherwise the ByRef rates
    ''' receive the activity's standard AC_BillRate and AC_CostRate, with nulls read as 0, and the
    ''' result is False. If the Activity row is missing, the ByRef values keep what the caller
    ''' passed. An exception ends in the empty Catch, so the function returns the Boolean default,
    ''' False, and leaves any rates already assigned.
    ''' </summary>
    Private Function fp_getRatesfromSFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef billRate As Double, ByRef CostRate As Double) As Boolean
        Dim sSql As String
        Dim sFSID As Object
        Try
            'First Find if the Project has any SFS attached,
            '1. if there is a SFS, check the rates for the Activity
            'if there is no SFS, get the Standard Rates for that activity.

            sSql = " SELECT Project.FSID FROM Project INNER JOIN FeeSchedule "
            ' The status test sits inside the join condition, so a project whose schedule is
            ' 'InActive' yields no row. That sends the lookup straight to the standard rates.
            sSql = sSql & " ON (Project.FSID = FeeSchedule.FSID and FeeSchedule.status <> 'InActive' "
            sSql = sSql & " and Project.ProjectID='" & Replace(sProjectID, "'", "''") & "') "

            sFSID = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            If sFSID <> "" Then

                sSql = " SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate , fsd.FSCostRate, fsd.FSOTMulti, "
                sSql = sSql & "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours, fsd.FSMemo,"

                sSql = sSql & "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
                ' Of these selected columns, only FSBillRate and FSCostRate are read below.
                sSql = sSql & "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
                sSql = sSql & "Employee.EmpOTBillRate, Employee_1.EmpBillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "

                ' The nested joins let a detail row match through its own ActivityID and
                ' EmployeeID or through the members of its activity group (AGID) and employee
                ' group (EGID).
                sSql = sSql & " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                sSql = sSql & "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                sSql = sSql & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                sSql = sSql & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                sSql = sSql & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "

                sSql = sSql & " WHERE ((FSID = '" & Replace(sFSID.ToString, "'", "''") & "') "
                ' Both conditions must hold. For example, a row for activity A1 and employee group
                ' G matches employee E7 on A1 only when E7 is listed in group G's
                ' EmployeeGroupDetail.
                sSql = sSql & " AND ((fsd.ActivityID = '" & Replace(Trim(ActivityId), "'", "''") & "' OR "
                sSql = sSql & "ActivityGroupDetail.ActivityID = '" & Replace(Trim(ActivityId), "'", "''") & "') AND "
                sSql = sSql & "(fsd.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "' OR "
                sSql = sSql & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "')));"

                Dim cmdGetR1 As OleDbCommand
                Dim drGetR1 As OleDbDataReader
                cmdGetR1 = New OleDbCommand(sSql, Session("cnGlobal"))
                drGetR1 = cmdGetR1.ExecuteReader()
                Using drGetR1
                ' Only the first matching row is used. It returns immediately, so row order
                ' decides which rate wins when several rows match.
                While drGetR1.Read()
                    billRate = drGetR1.Item("FSBillRate")
                    CostRate = drGetR1.Item("FSCostRate")
                    Return True
                End While
                End Using

            End If
            sSql = "Select AC_CostRate, AC_BillRate from Activity where ActivityID='" & Replace(ActivityId, "'", "''") & "'"
            Dim cmdGetR As OleDbCommand
            Dim drGetR As OleDbDataReader
            cmdGetR = New OleDbCommand(sSql, Session("cnGlobal"))
            drGetR = cmdGetR.ExecuteReader()
            Using drGetR
            ' If several Activity rows are returned, the last one read supplies the rates.
            While drGetR.Read()
                billRate = IIf(IsDBNull(drGetR.Item("AC_BillRate")), 0, drGetR.Item("AC_BillRate"))
                CostRate = IIf(IsDBNull(drGetR.Item("AC_CostRate")), 0, drGetR.Item("AC_CostRate"))
            End While
            End Using

            Return False

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Follows the same pattern as fp_getRatesfromSFS, but for the project's expense fee schedule.
    ''' On a match it returns True and fills bill rate (Amount), cost (ExpCost), markup, the three
    ''' tax rates and Reimbursable. On the fallback to the Expense table, it sets cost, markup and
    ''' tax rates, leaves billRate and Reimbur as passed in, and returns False.
    ''' </summary>
    Private Function fp_getRatesfromEFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ExpenseId As String, ByRef billRate As Double, ByRef CostRate As Double, ByRef MU As Double, ByRef TAx1 As Double, ByRef tax2 As Double, ByRef tax3 As Double, ByRef Reimbur As Integer) As Boolean
        Dim sSql As String
        Dim sFSExpID As Object
        Try
            'First Find if the Project has any EFS attached,
            '1. if there is an EFS, check the rates for the Expense
            'if there is no EFS, get the Standard Rates for that expense.

            sSql = " SELECT Project.FSExpID FROM Project INNER JOIN FeeScheduleExp "
            sSql = sSql & " ON (Project.FSExpID = FeeScheduleExp.FSExpID and FeeScheduleExp.status<>'InActive' "
            sSql = sSql & " and Project.ProjectID='" & Replace(sProjectID, "'", "''") & "') "

            sFSExpID = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            ' An empty scalar result means the project has no active expense schedule. The detail
            ' query is then skipped.
            If sFSExpID <> "" Then

                sSql = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "

                sSql = sSql & "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "

                sSql = sSql & "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "

                sSql = sSql & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                sSql = sSql & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                sSql = sSql & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                sSql = sSql & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                sSql = sSql & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "

                sSql = sSql & " WHERE ((FSExpID = '" & Replace(sFSExpID.ToString, "'", "''") & "') "
                sSql = sSql & " AND ((fsd.ExpID = '" & Replace(Trim(ExpenseId), "'", "''") & "' OR "
                sSql = sSql & "ExpenseGroupDetail.ExpID = '" & Replace(Trim(ExpenseId), "'", "''") & "') AND "
                sSql = sSql & "(fsd.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "' OR "
                sSql = sSql & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "')));"

                Dim cmdGetR1 As OleDbCommand
                Dim drGetR1 As OleDbDataReader
                cmdGetR1 = New OleDbCommand(sSql, Session("cnGlobal"))
                drGetR1 = cmdGetR1.ExecuteReader()
                Using drGetR1
                While drGetR1.Read()
                    ' These reads have no null check, unlike the fallback below.
                    billRate = drGetR1.Item("Amount")
                    CostRate = drGetR1.Item("ExpCost")
                    MU = drGetR1.Item("FSExpMarkup")
                    TAx1 = drGetR1.Item("Tax1_Rate")
                    tax2 = drGetR1.Item("Tax2_Rate")
                    tax3 = drGetR1.Item("Tax3_Rate")
                    Reimbur = drGetR1.Item("Reimbursable")
                    Return True
                End While
                End Using
            End If

            sSql = "Select ExpCost, ExpMarkup, Tax1_Rate, Tax2_Rate, Tax3_Rate from Expense where ExpID='" & Replace(ExpenseId, "'", "''") & "'"
            Dim cmdGetR As OleDbCommand
            Dim drGetR As OleDbDataReader
            cmdGetR = New OleDbCommand(sSql, Session("cnGlobal"))
            drGetR = cmdGetR.ExecuteReader()
            ' Like ExpCost, null markup and tax rates become 0 rather than raising inside the Try.
            Using drGetR
            While drGetR.Read()
                CostRate = IIf(IsDBNull(drGetR.Item("ExpCost")), 0, drGetR.Item("ExpCost"))
                MU = IIf(IsDBNull(drGetR.Item("ExpMarkup")), 0, drGetR.Item("ExpMarkup"))
                TAx1 = IIf(IsDBNull(drGetR.Item("Tax1_Rate")), 0, drGetR.Item("Tax1_Rate"))
                tax2 = IIf(IsDBNull(drGetR.Item("Tax2_Rate")), 0, drGetR.Item("Tax2_Rate"))
                tax3 = IIf(IsDBNull(drGetR.Item("Tax3_Rate")), 0, drGetR.Item("Tax3_Rate"))
            End While
            End Using

            Return False

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Changing the vendor may enable or disable detail entry.
    ''' </summary>
    Protected Sub TxtAjxVendor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtAjxVendor.TextChanged
        FP_SET_DETAILSPANEL()
    End Sub

    Private Sub FP_SET_DETAILSPANEL()
        ' Detail entry needs a vendor plus either a ship-to value or ship-to type 3. For example,
        ' vendor "V1" with an empty ship-to box and type 3 enables the panel, while the same
        ' vendor with type 1 and an empty box disables it.
        If TxtAjxVendor.Text.Trim <> "" And (txtShipToAjx.Text.Trim <> "" Or cmbShipTo.SelectedValue = 3) Then
            PanelEditPOdetail.Enabled = True
            ImgListprojectForPoDet.Visible = True
            ImgListItemForPoDet.Visible = True
        Else
            ImgListprojectForPoDet.Visible = False
            ImgListItemForPoDet.Visible = False
            PanelEditPOdetail.Enabled = False
        End If
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click

        ' While the link reads "View Previous POs", the report gets an empty PO number. Otherwise
        ' it gets the number in the PO list box.
        If LnkBtnViewPO.Text <> "View Previous POs" Then
            Session("PONumber") = TxtBxAjxListPON.Text.Trim
        Else
            Session("PONumber") = ""
        End If
        gp_OpenReport("Purchase Order List", Session, Page, True, False)
    End Sub

    Protected Sub FilterAct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterAct.Click
        ' ReturnURL is cleared before each filter window opens. The third argument names the text
        ' box on this page that the window is opened for.
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Activity", Me.Page, "txtItemIDajxForPoDet")
    End Sub

    Protected Sub FilterEmpVen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterEmpVen.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "TxtAjxVendor")

    End Sub

    Protected Sub FilterExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterExp.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Expense", Me.Page, "txtItemIDajxForPoDet")
    End Sub

    Protected Sub FilterProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterProject.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Me.Page, "txtProjectIDajxForPoDet")

    End Sub

    Protected Sub FilterClient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterClient.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Client", Me.Page, "txtShipToAjx")
    End Sub

    Protected Sub FilterProjAddrs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterProjAddrs.Click
        Session("ReturnURL") = ""
        ' Opens the same Project filter as FilterProject_Click, but for the ship-to box instead of
        ' the detail project box.
        gp_OpenFilterWindow("Project", Me.Page, "txtShipToAjx")

    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        'base filename on the selected record

        Dim sSupportDoc_num As String
        With Me
            ' A "Create New PO" caption means the list box holds the current PO number. Any other
            ' caption means the editable PO number box does.
            sSupportDoc_num = IIf(.LnkBtnViewPO.Text = "Create New PO", .TxtBxAjxListPON.Text, .TxtPONOAjx.Text)
        End With


        Dim s As String
        ' The number is URL-encoded for the query string, then JavaScript-string-encoded because
        ' it sits inside a single-quoted script literal.
        s = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(sSupportDoc_num))
        s = s & "&Type=" & appEnum.FileAttachType.PO & "'"
        ' With no PO number, no script is registered, so no attachment window opens.
        If sSupportDoc_num <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "MyWin", s & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ' Passing Nothing works because cmdPrint_Click reads neither of its arguments.
        cmdPrint_Click(Nothing, Nothing)
    End Sub


    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Errors in the following steps are skipped, so the handler always completes.
        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False
        ' LogoutNavigator is a client-side function the page is expected to define. The key "Close
        ' Window" registers this block at most once per response.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub

    Protected Sub CmdClone_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles CmdClone.Click
    End Sub

    Protected Sub LnlClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnlClose.Click
        ' Matches cmdClose_Click and uses the same script key, so triggering both in one postback
        ' still registers only one block.
        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")


    End Sub
End Class
