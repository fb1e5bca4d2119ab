' Lets a user pick posted, unbilled expense-log and time-entry records and either send them to the
' submit form or attach them to the current vendor bill. fp_SubmitAll passes the checked grid rows
' to another page through session keys. The popup handlers fill grdFrmTE through fp_fillTEGrid,
' and the OK handlers turn its checked rows into a GUID list for fp_fillItemReceivedFrmUnbilledTE.
' That method stamps each record with the bill's VendorBillID and then refreshes the bill grid.
' fp_getRatesfromSFS finds bill and cost rates, first from an active fee schedule and then from
' the activity itself.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Splits the checked rows of gridVendorBills into time-entry IDs and expense IDs and hands
    ''' both lists to the submit form through the session. If nothing is checked, it shows an alert
    ''' and resets the current bill keys instead.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Dim chk As CheckBox
        Dim arSelectedTEIDs() As String
        Dim arSelectedELIDs() As String
        Dim intTECount As Int32 = 0
        Dim intELCount As Int32 = 0

        MaintainScrollPositionOnPostBack = False

        ' With no rows there is nothing to submit, so the session keys from an earlier submit are
        ' left as they were.
        If gridVendorBills.Items.Count = 0 Then
            Exit Sub
        End If

        'Remove old selected records from session variables.
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing
        Session("SubmitELIDs") = Nothing

        ' Both arrays start at the grid's row count, the most that could be selected, and are
        ' trimmed after the loop.
        intTECount = 0
        intELCount = 0
        ReDim arSelectedTEIDs(gridVendorBills.Items.Count - 1)
        ReDim arSelectedELIDs(gridVendorBills.Items.Count - 1)

        For Each dgItem As DataGridItem In gridVendorBills.Items

            ' The row's selection checkbox is the second control in cell 1, and cell 10 holds the
            ' record's ID.
            chk = CType(dgItem.Cells(1).Controls(1), CheckBox)
            'Check whether the checkbox is checked and create lists of time entry and expense IDs.
            If chk.Checked = True Then
                ' chkService marks a row as a time entry; any other checked row counts as an
                ' expense.
                If CType(dgItem.FindControl("chkService"), CheckBox).Checked Then
                    arSelectedTEIDs(intTECount) = (dgItem.Cells(10).Text)
                    intTECount = intTECount + 1
                Else
                    arSelectedELIDs(intELCount) = (dgItem.Cells(10).Text)
                    intELCount = intELCount + 1
                End If

            End If
        Next
        ' With a count of zero this becomes ReDim x(-1), which gives an empty array, so the Length
        ' check below works even when one list has no entries.
        ReDim Preserve arSelectedTEIDs(intTECount - 1)
        ReDim Preserve arSelectedELIDs(intELCount - 1)

        ' Only when both lists are empty is the user warned; one time entry and no expenses still
        ' goes to the submit form.
        If arSelectedTEIDs.Length < 1 And arSelectedELIDs.Length < 1 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('None of the time or expense records have been selected.'); </script>")
            Session("CurrentVbID") = ""
            Session("TEVB") = False
        Else
            Session.Add("SubmitTEIDs", arSelectedTEIDs)
            Session.Add("SubmitELIDs", arSelectedELIDs)
            Session.Add("SubmitFilterOn", True)
            MaintainScrollPositionOnPostBack = False

            ' Redirect ends this response, so nothing after it runs on this request.
            Response.Redirect("..\TimeExpense\SubmitForm.aspx" & "?PSubmit=FrmVendorBill")
        End If
    End Sub


#Region " Form Menu Toolbar Icon Actions "
#Region "OnDemand Item Charge Code"

    ''' <summary>
    ''' Opens the unbilled time and expense popup. It fills the grid first, places the panel at a
    ''' fixed position and disables the three background panels so that only the popup accepts
    ''' input.
    ''' </summary>
    Protected Sub cmdTD_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTD.Click
        fp_fillTEGrid()
        pnlfrmTE.Visible = True
        pnlfrmTE.Style.Add("top", "150px")
        pnlfrmTE.Style.Add("left", "200px")
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False
    End Sub

    ''' <summary>
    ''' Link version of cmdTD_Click with the same steps.
    ''' </summary>
    Protected Sub lnkTD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkTD.Click
        fp_fillTEGrid()
        pnlfrmTE.Visible = True
        pnlfrmTE.Style.Add("top", "150px")
        pnlfrmTE.Style.Add("left", "200px")
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False
    End Sub
    ''' <summary>
    ''' Closes the popup without attaching anything and re-enables the panels that the open handlers
    ''' disabled.
    ''' </summary>
    Protected Sub btnCloseTE_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCloseTE.Click
        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
    End Sub

    ''' <summary>
    ''' Link version of btnCloseTE_Click.
    ''' </summary>
    Protected Sub lnkCloseTE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCloseTE.Click
        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns False instead of throwing. A malformed string makes the Guid constructor throw, and
    ''' a Nothing input makes Trim throw; both are caught here.
    ''' </summary>
    Private Function fp_TryParseGuid(ByVal sValue As String, ByRef gValue As Guid) As Boolean
        Try
            gValue = New Guid(sValue.Trim())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Attaches the checked popup rows to the current bill, then closes the popup and runs the add
    ''' action as if btnAdd had been clicked.
    ''' </summary>
    Protected Sub btnOkTE_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnOkTE.Click
        If Session("giVB_AllowAddNew") = False Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have  permissions to Add New record, Please contact your System Administrator.'); </script>")
            Exit Sub
        End If

        Dim ls_selectedGuids As String = ""
        ' Selections are processed only when the hidden field holds "True"; otherwise the popup
        ' just closes and the add action still runs.
        If HiddenFieldUnbilledTE.Value = "True" Then
            Try

                Dim intQ As Int16
                For intQ = 0 To grdFrmTE.Items.Count - 1
                    Dim chkboxes As CheckBox
                    chkboxes = grdFrmTE.Items(intQ).Cells(0).FindControl("chkSel")
                    Dim gSel As Guid
                    ' Rows whose cell 6 does not parse as a GUID are skipped, even when they are
                    ' checked.
                    If chkboxes.Checked = True AndAlso fp_TryParseGuid(grdFrmTE.Items(intQ).Cells(6).Text, gSel) Then 'Save this exp item.
                        ' SQL Server gets quoted, braced GUIDs and other providers get braced ones
                        ' only. For example, two rows under SQL give "'{a}','{b}'," before the
                        ' trailing comma is cut.
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_selectedGuids = ls_selectedGuids & "'{" & gSel.ToString("D") & "}',"
                        Else
                            ls_selectedGuids = ls_selectedGuids & "{" & gSel.ToString("D") & "},"
                        End If

                    End If
                Next

                ' Either test comes down to the string being non-empty, so Remove below always has
                ' a trailing comma to drop.
                If ls_selectedGuids.Trim() <> "" Or ls_selectedGuids.Length <> 0 Then
                    ls_selectedGuids = ls_selectedGuids.Remove(ls_selectedGuids.Length - 1, 1)
                    fp_fillItemReceivedFrmUnbilledTE(ls_selectedGuids)
                End If

            Catch ex As Exception

            End Try
        End If

        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        btnAdd_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Link version of btnOkTE_Click. It has no non-empty check before Remove, so with nothing
    ''' selected Remove raises, the empty Catch skips the fill, and the popup still closes.
    ''' </summary>
    Protected Sub lnkOkTE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOkTE.Click
        If Session("giVB_AllowAddNew") = False Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permissions to Add New record, Please contact your System Administrator.'); </script>")
            Exit Sub
        End If

        Dim ls_selectedGuids As String = ""
        If HiddenFieldUnbilledTE.Value = "True" Then
            Try

                Dim intQ As Int16
                For intQ = 0 To grdFrmTE.Items.Count - 1
                    Dim chkboxes As CheckBox
                    chkboxes = grdFrmTE.Items(intQ).Cells(0).FindControl("chkSel")
                    Dim gSel As Guid
                    If chkboxes.Checked = True AndAlso fp_TryParseGuid(grdFrmTE.Items(intQ).Cells(6).Text, gSel) Then 'Save this exp item.
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_selectedGuids = ls_selectedGuids & "'{" & gSel.ToString("D") & "}',"
                        Else
                            ls_selectedGuids = ls_selectedGuids & "{" & gSel.ToString("D") & "},"
                        End If

                    End If
                Next
                ls_selectedGuids = ls_selectedGuids.Remove(ls_selectedGuids.Length - 1, 1)
                fp_fillItemReceivedFrmUnbilledTE(ls_selectedGuids)

            Catch ex As Exception

            End Try
        End If
        pnlfrmTE.Visible = False

        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        btnAdd_Click(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Loads every expense-log and time-entry row whose EmployeeID equals the vendor ID text. The
    ''' rows must be posted (flag not 0), unbilled (status null, empty or 'N') and not yet on any
    ''' vendor bill. Type '0' marks expenses and '1' marks time entries in the combined result.
    ''' </summary>
    Private Sub fp_fillTEGrid()
        Try
            Dim ls_Str As String = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID as ItemID, ExpenseLog.ProjectID as ProjectID, "
            ls_Str = ls_Str & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            ls_Str = ls_Str & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            ls_Str = ls_Str & "'0' AS Type,ExpenseLog.ELXtra as Xtra "
            ls_Str = ls_Str & "FROM ExpenseLog "
            ' The vendor ID is embedded with its single quotes doubled, so a quote in the text
            ' does not end the literal.
            ls_Str = ls_Str & "WHERE ExpenseLog.EmployeeID ='" & Replace(Me.txtVendorID.Text, "'", "''") & "' AND  (ExpenseLog.ELBilled is null OR ExpenseLog.ELBilled='' OR ExpenseLog.ELBilled='N') AND ExpenseLog.ELPosted<>0 AND ExpenseLog.VendorBillID is null "
            ls_Str = ls_Str & "UNION ALL "
            ls_Str = ls_Str & "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID as ItemID,TimeEntry.ProjectID as "
            ls_Str = ls_Str & "ProjectID, TimeEntry.TEDescription as Description,  "
            ls_Str = ls_Str & "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, "
            ls_Str = ls_Str & "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, "
            ls_Str = ls_Str & " '1' AS Type,TimeEntry.TEXtraWork as Xtra FROM  "
            ls_Str = ls_Str & "TimeEntry "
            ls_Str = ls_Str & "WHERE TimeEntry.EmployeeID ='" & Replace(Me.txtVendorID.Text, "'", "''") & "' AND (TimeEntry.TEBillStatus is null OR TimeEntry.TEBillStatus='' OR TimeEntry.TEBillStatus='N') AND TimeEntry.TEPosted<>0  AND TimeEntry.VendorBillID is null"

            Dim ldt_WorkList As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_Str, 0, 10, 1000, True)

            grdFrmTE.DataSource = ldt_WorkList
            grdFrmTE.DataBind()
            ' The first row comes pre-selected and pre-checked, so pressing OK right away attaches
            ' at least that row.
            If grdFrmTE.Items.Count > 0 Then
                grdFrmTE.SelectedIndex = 0
                CType(grdFrmTE.Items(0).FindControl("chkSel"), CheckBox).Checked = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Takes the comma-separated, provider-formatted GUID list from the OK handlers and reloads
    ''' those records. It sets their VendorBillID to the bill matching txtBillNo and then refreshes
    ''' the bill's item grid. An empty list exits before any query runs.
    ''' </summary>
    Private Sub fp_fillItemReceivedFrmUnbilledTE(ByVal GuIDsSelected As String)
        Try
            Dim iVendorBillID As String = ""
            Dim lstrSQL As String = ""
            If GuIDsSelected = "" Then
                Exit Sub
            End If
            lstrSQL = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID as ItemID,'0' as IsService, ExpenseLog.ProjectID as ProjectID, "
            lstrSQL = lstrSQL & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            lstrSQL = lstrSQL & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            lstrSQL = lstrSQL & "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type,ExpenseLog.ELXtra AS Xtra, ApprovedBy, ApprovalStatus, ELPosted as Approved,EmployeeID  "
            lstrSQL = lstrSQL & "FROM ExpenseLog "
            ' The same GUID list filters both halves of the union, since an ID matches in only one
            ' of the two tables.
            lstrSQL = lstrSQL & "WHERE ExpenseLog.ELID  in (" & GuIDsSelected & ")"
            lstrSQL = lstrSQL & "UNION ALL "
            lstrSQL = lstrSQL & "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID as ItemID,'1' as IsService,TimeEntry.ProjectID as "
            lstrSQL = lstrSQL & "ProjectID, TimeEntry.TEDescription as Description,  "
            lstrSQL = lstrSQL & "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, "
            lstrSQL = lstrSQL & "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, "
            lstrSQL = lstrSQL & "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEXtraWork AS Xtra, ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID FROM  "
            lstrSQL = lstrSQL & "TimeEntry "
            lstrSQL = lstrSQL & "WHERE TimeEntry.TEID  in (" & GuIDsSelected & ");"

            Dim ldt_WorkList As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstrSQL, 1, 10, CInt(Session("MaximumRecords")), True)

            ' Amount is a computed DataColumn, so each row gets Units times Cost; for example, 2.5
            ' units at a cost of 40 gives 100.
            Dim ls_FinalAmount As String = "Units*Cost"
            Dim dtcolFinalAmount As DataColumn
            dtcolFinalAmount = New DataColumn("Amount", Type.GetType("System.Double"), ls_FinalAmount)
            ldt_WorkList.Columns.Add(dtcolFinalAmount)

            ' The bill record is handled before the lookup below, which finds the bill by its
            ' number; if the bill is closed, no record is changed.
            fp_AddinVendorBillTable()

            If blnIsClosed = True Then Exit Sub

            iVendorBillID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

            Dim intCNT As Int32 = 0
            For intCNT = 0 To ldt_WorkList.Rows.Count - 1
                ' IsService comes back as the literal '0' or '1', and converting it here picks the
                ' table to update: 0 for ExpenseLog and 1 for TimeEntry.
                Dim iTE As Int32 = CType(ldt_WorkList.Rows(intCNT)("IsService"), Int32)
                ldt_WorkList.Rows(intCNT)("IsService") = iTE
                If iTE = 0 Then
                    ' JET stores GUIDs as braced text, so both the bill ID and the row ID are
                    ' wrapped in braces there; other providers use the bare values.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        lstrSQL = "UPDATE ExpenseLog SET "
                        lstrSQL = lstrSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' "
                        lstrSQL = lstrSQL & " WHERE ELID ='{" & ldt_WorkList.Rows(intCNT)("gID").ToString() & "}';"
                    Else
                        lstrSQL = "UPDATE ExpenseLog SET "
                        lstrSQL = lstrSQL & "VendorBillID = '" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "' "
                        lstrSQL = lstrSQL & " WHERE ELID ='" & ldt_WorkList.Rows(intCNT)("gID").ToString() & "';"
                    End If

                    ' Each update has its own Try, so one failed row does not stop the rest of the
                    ' selection from being attached.
                    Try
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lstrSQL)
                    Catch ex As Exception

                    End Try
                ElseIf iTE = 1 Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        lstrSQL = "UPDATE TimeEntry SET "
                        lstrSQL = lstrSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' "
                        lstrSQL = lstrSQL & " WHERE TEID ='{" & ldt_WorkList.Rows(intCNT)("gID").ToString() & "}';"
                    Else
                        lstrSQL = "UPDATE TimeEntry SET "
                        lstrSQL = lstrSQL & "VendorBillID = '" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "' "
                        lstrSQL = lstrSQL & " WHERE TEID ='" & ldt_WorkList.Rows(intCNT)("gID").ToString() & "';"
                    End If

                    Try
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lstrSQL)
                    Catch ex As Exception

                    End Try
                End If
            Next

            Dim vbillID As String
            ' The bill ID is read again after the updates and passed to fp_fillGrid, so the grid
            ' shows the newly attached records.
            vbillID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            fp_fillGrid(vbillID)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Attaches every row of dt to the bill matching txtBillNo, choosing the table from what
    ''' fp_ExpenseOrService returns for the row's ItemID. Rows for which it returns anything other
    ''' than 0 or 1 are skipped.
    ''' </summary>
    Private Sub fp_SaveAndAppendToGridUnbilledTEndEX(ByRef dt As DataTable)
        Dim ls_Str As String = ""
        Dim lstrSQL As String = ""
        Dim intCNT As Int32 = 0
        For intCNT = 0 To dt.Rows.Count - 1
            Select Case fp_ExpenseOrService(dt.Rows(intCNT)("ItemID").ToString())
                Case 0
                    ' Both provider branches wrap the bill ID and the row ID in braces.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        lstrSQL = "UPDATE ExpenseLog SET "
                        lstrSQL = lstrSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' "
                        lstrSQL = lstrSQL & " WHERE ELID ='{" & dt.Rows(intCNT)("gID").ToString() & "}';"
                    Else
                        lstrSQL = "UPDATE ExpenseLog SET "
                        lstrSQL = lstrSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' "
                        lstrSQL = lstrSQL & " WHERE ELID ='{" & dt.Rows(intCNT)("gID").ToString() & "}';"
                    End If

                    Try
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lstrSQL)
                    Catch ex As Exception

                    End Try
                Case 1
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        lstrSQL = "UPDATE TimeEntry SET "
                        lstrSQL = lstrSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' "
                        lstrSQL = lstrSQL & " WHERE TEID ='{" & dt.Rows(intCNT)("gID").ToString() & "}';"
                    Else
                        lstrSQL = "UPDATE TimeEntry SET "
                        lstrSQL = lstrSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' "
                        lstrSQL = lstrSQL & " WHERE TEID ='{" & dt.Rows(intCNT)("gID").ToString() & "}';"
                    End If

                    Try
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lstrSQL)
                    Catch ex As Exception

                    End Try
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Fills billRate and CostRate for an activity and employee on a project, and returns True only
    ''' when the rates come from the project's fee schedule.
    ''' </summary>
    Private Function fp_getRatesfromSFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef billRate As Double, ByRef CostRate As Double) As Boolean
        Dim strSQL As String
        Dim cmd As OleDbCommand
        Dim objresult As Object
        Dim oledbReader As OleDbDataReader = Nothing

        Try
            ' The join condition keeps only fee schedules whose status is not 'InActive', so a
            ' project tied to an inactive schedule falls through to the activity rates.
            strSQL = " SELECT Project.FSID FROM Project INNER JOIN FeeSchedule "
            strSQL = strSQL & " ON (Project.FSID = FeeSchedule.FSID and FeeSchedule.status <> 'InActive' "
            strSQL = strSQL & " and Project.ProjectID='" & Replace(sProjectID, "'", "''") & "') "
            objresult = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            ' An empty result means the project has no active fee schedule, so the detail lookup
            ' is skipped.
            If objresult <> "" Then

                strSQL = " SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate , fsd.FSCostRate, fsd.FSOTMulti, "
                strSQL = strSQL & "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours, fsd.FSMemo,"
                strSQL = strSQL & "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
                strSQL = strSQL & "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
                strSQL = strSQL & "Employee.EmpOTBillRate, Employee_1.EmpBillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "
                strSQL = strSQL & " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                strSQL = strSQL & "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                strSQL = strSQL & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                strSQL = strSQL & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                strSQL = strSQL & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                ' A detail row matches when its activity equals ActivityId directly or through its
                ' activity group, and its employee equals sEmployeeID directly or through its
                ' employee group.
                strSQL = strSQL & " WHERE ((FSID = '" & objresult.ToString() & "') "
                strSQL = strSQL & " AND ((fsd.ActivityID = '" & Trim(Replace(ActivityId, "'", "''")) & "' OR "
                strSQL = strSQL & "ActivityGroupDetail.ActivityID = '" & Trim(Replace(ActivityId, "'", "''")) & "') AND "
                strSQL = strSQL & "(fsd.EmployeeID = '" & Trim(Replace(sEmployeeID, "'", "''")) & "' OR "
                strSQL = strSQL & "EmployeeGroupDetail.EmployeeID = '" & Trim(Replace(sEmployeeID, "'", "''")) & "')));"

                cmd = New OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                oledbReader = cmd.ExecuteReader()

                ' The first matching row wins and the method returns at once; the Finally block
                ' closes the reader that is still open.
                While (oledbReader.Read())
                    billRate = oledbReader.Item("FSBillRate")
                    CostRate = oledbReader.Item("FSCostRate")
                    Return True
                End While
                oledbReader.Close()

            End If

            ' Falls back to the rates stored on the activity. If several rows came back, the last
            ' one read would set the values, and the method reports False because no fee schedule
            ' rate was used.
            strSQL = "Select AC_CostRate, AC_BillRate from Activity where ActivityID='" & Replace(ActivityId, "'", "''") & "'"
            cmd = New OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            oledbReader = cmd.ExecuteReader()

            While (oledbReader.Read())
                billRate = oledbReader.Item("AC_BillRate")
                CostRate = oledbReader.Item("AC_CostRate")
            End While
            ' When the activity is not found either, the ByRef rates keep the values the caller
            ' passed in.
            Return False
        Catch ex As Exception

        Finally
            ' Closes whichever reader is still open, including after the early return above or an
            ' exception; after an exception the function returns its default value, False.
            If oledbReader IsNot Nothing AndAlso Not oledbReader.IsClosed Then
                oledbReader.Close()
            End If
        End Try

    End Function

#End Region
#End Region
End Class
