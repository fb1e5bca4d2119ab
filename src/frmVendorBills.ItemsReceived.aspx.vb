' Code-behind for a vendor bill page that turns received but unbilled purchase order lines into
' bill entries. cmdPnlOk_Click opens a picker that fp_displayRecivedItems fills with the vendor's
' purchase orders that have unbilled received units. cmdOk_Click or lnkOk_Click then turns the
' checked rows into an ID list and passes it to fp_fillItemReceivedWithoutBill. That method
' creates the bill, loads each line into the form's text boxes, posts it as an expense or time
' entry, and stamps the receipts with the bill's ID. The steps share the session connection, the
' Session("gs_DataProvider") setting, the blnIsClosed flag and the form fields, which act as a
' staging area, so the order of calls matters.
Option Strict Off
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' POIDsSelected must already be a comma-separated list formatted for the provider, as the OK
    ''' handlers build it. It is placed inside IN ( ) as is, so an empty list gives invalid SQL; the
    ''' callers only call with a non-empty list.
    ''' </summary>
    Private Sub fp_fillItemReceivedWithoutBill(ByVal POIDsSelected As String)
        Try
            Dim strSQL As String = ""
            Dim strMsg As String = ""

            strMsg = "SELECT "
            strMsg = strMsg & "[PurchaseOrderDetail].[PODetailID],'NULL' AS gID, "
            strMsg = strMsg & "[PurchaseOrderDetail].[ItemID] AS ItemID, "
            strMsg = strMsg & "[PurchaseOrderDetail].[ProjectID], "
            strMsg = strMsg & "[PurchaseOrderDetail].[Description], "
            strMsg = strMsg & "[PurchaseOrderDetail].[Rate] AS cost, "
            strMsg = strMsg & "'' AS dDate, "
            strMsg = strMsg & "myPurchaseOrderReceivedTable.RecievedUnits AS Units, "
            strMsg = strMsg & "'0' AS BillNumber, "
            strMsg = strMsg & "'NULL' AS VendorBillID, "
            strMsg = strMsg & "'' AS bMemo ,"
            strMsg = strMsg & "'' as IsService,"
            strMsg = strMsg & "0 AS Xtra, "
            strMsg = strMsg & "ItemType as Type, "
            strMsg = strMsg & "1 as ApprovalStatus,"
            strMsg = strMsg & "'' as BillStatus,"
            strMsg = strMsg & "'' as ApprovedBy, "
            strMsg = strMsg & "'' as approved,"
            strMsg = strMsg & "'' as EmployeeID "
            ' Receipts are summed per detail line, counting only rows whose VendorBillID is still
            ' NULL. The WHERE clause below then drops lines with no such receipts, even though the
            ' join is a LEFT JOIN.
            strMsg = strMsg & "FROM PurchaseOrderDetail LEFT JOIN (SELECT Sum(UnitsReceived) as RecievedUnits, PODetailID, VendorBillID FROM PurchaseOrderReceived where PurchaseOrderReceived.VendorBillID is NULL GROUP BY PODetailID,VendorBillID) AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID "
            strMsg = strMsg & "where PurchaseOrderDetail.POID in (" & POIDsSelected & ") AND RecievedUnits > 0 "

            Dim tblLines As DataTable
            tblLines = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strMsg, 1, 10, Session("MaximumRecords"), True)
            Dim myDataColumn As DataColumn
            Dim strTemp As String = "Units*Cost"
            ' Amount is an expression column, so it is worked out for each row from Units and
            ' cost. For example, 4 units at a cost of 12.5 give 50. It also updates when Units is
            ' set to 0 further down.
            myDataColumn = New DataColumn("Amount", Type.GetType("System.Double"), strTemp)

            tblLines.Columns.Add(myDataColumn)

            Dim intCounter As Integer
            Dim TypeOf_Activity As Integer

            'AddNew to Vendor Bill...
            fp_AddinVendorBillTable()
            If blnIsClosed = True Then Exit Sub

            For intCounter = 0 To tblLines.Rows.Count - 1
                ' The Type value picks where a line goes: 0 goes to the expense log, 1 goes to the
                ' time entry log. Any other value only sets IsService, so that line is not posted
                ' or stamped.
                TypeOf_Activity = CInt(tblLines.Rows(intCounter).Item("Type"))
                tblLines.Rows(intCounter).Item("IsService") = TypeOf_Activity
                'AddNew to Expense log
                If TypeOf_Activity = 0 Then

                    ' fp_AddNew2EL reads the line from these text boxes, so every field must be
                    ' set before it is called.
                    Me.txtActivity.Text = tblLines.Rows(intCounter).Item("ItemID")
                    Me.TxtDescription.Text = tblLines.Rows(intCounter).Item("Description")
                    Me.txtrate.Text = tblLines.Rows(intCounter).Item("cost")
                    ' A line with no unbilled receipts gives DBNull units. Setting it to 0 lets
                    ' the text box assignment below work.
                    If tblLines.Rows(intCounter).Item("Units") Is System.DBNull.Value Then
                        tblLines.Rows(intCounter).Item("Units") = 0
                    End If
                    Me.txtUnits.Text = tblLines.Rows(intCounter).Item("Units")
                    Me.txtProj.Text = tblLines.Rows(intCounter).Item("ProjectID")
                    'Check if Expense Preformed.
                    Dim SQLforXtra As String
                    SQLforXtra = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID='" & Replace(Me.txtProj.Text, "'", "''") & "'"
                    ' chkXtra is cleared when the project's ExpPartofContract value equals "-1".
                    ' Otherwise it follows the expense's ExpBillable flag.
                    If gf_ExecuteQueryScalar(SQLforXtra, CType(Session("CnGlobal"), OleDbConnection)) = "-1" Then
                        Me.chkXtra.Checked = False
                    ElseIf fp_getBillableStatus("ExpBillable", "Expense", "ExpID", Me.txtActivity.Text) = "-1" Then
                        Me.chkXtra.Checked = True
                    Else
                        Me.chkXtra.Checked = False
                    End If
                    fp_AddNew2EL()
                    strSQL = ""
                    Try
                        Dim strPODetailID As String = tblLines.Rows(intCounter).Item(0).ToString
                        ' JET takes the {guid {...}} literal form. Other providers compare against
                        ' a quoted, braced string.
                        If UCase(Session("gs_DataProvider")) = "JET" Then

                            strPODetailID = " {guid {" & strPODetailID & "}}"
                        Else
                            strPODetailID = " '{" & strPODetailID & "}'"
                        End If
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ' The bill's ID is looked up again by the number in txtBillNo. Only
                            ' receipts still marked NULL are stamped, so receipts already tied to
                            ' another bill are left alone. If this step throws, the exception is
                            ' caught and the loop goes on to the next line.
                            strSQL = "Update PurchaseOrderReceived set VendorBillID='{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(Me.txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' Where PODetailID=" & strPODetailID & " AND VendorBillID is NULL"
                        Else
                            strSQL = "Update PurchaseOrderReceived set VendorBillID='{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(Me.txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' Where PODetailID=" & strPODetailID & " AND VendorBillID is NULL"
                        End If

                        Call gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), strSQL)

                    Catch ex As Exception
                    Finally
                    End Try

                    'AddNew to TimeEntry log
                ElseIf TypeOf_Activity = 1 Then

                    Me.txtActivity.Text = tblLines.Rows(intCounter).Item("ItemID")
                    Me.TxtDescription.Text = tblLines.Rows(intCounter).Item("Description")
                    Me.txtrate.Text = tblLines.Rows(intCounter).Item("cost")

                    If tblLines.Rows(intCounter).Item("Units") Is System.DBNull.Value Then
                        tblLines.Rows(intCounter).Item("Units") = 0
                    End If
                    Me.txtUnits.Text = tblLines.Rows(intCounter).Item("Units")

                    Me.txtProj.Text = tblLines.Rows(intCounter).Item("ProjectID")

                    ' Time entry lines always post with chkXtra cleared. The project check used
                    ' for expense lines is not done here.
                    Me.chkXtra.Checked = False

                    fp_AddNew2TE()

                    strSQL = ""
                    Try

                        Dim strPODetailID As String = tblLines.Rows(intCounter).Item(0).ToString
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            strPODetailID = " {guid {" & strPODetailID & "}}"
                        Else
                            strPODetailID = " '{" & strPODetailID & "}'"
                        End If
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            strSQL = "Update PurchaseOrderReceived set VendorBillID='{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(Me.txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' Where PODetailID=" & strPODetailID & " AND VendorBillID is NULL"
                        Else
                            strSQL = "Update PurchaseOrderReceived set VendorBillID='{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(Me.txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' Where PODetailID=" & strPODetailID & " AND VendorBillID is  NULL"
                        End If

                        Call gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), strSQL)
                    Catch ex As Exception
                    Finally
                    End Try
                End If

            Next
            ' The grid is refilled for the bill now holding the new lines, found by its bill
            ' number.
            Dim strVBID As String = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(Me.txtBillNo.Text, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            Call fp_fillGrid(strVBID)
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub cmdPnlOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPnlOk.Click
        Panel3.Visible = False
        ' The picker is placed at a fixed spot. The main panels are disabled while it is open, so
        ' it has to be closed through OK or one of the close handlers, which turn them back on.
        pnlPODetails.Style.Add("top", "150px")
        pnlPODetails.Style.Add("left", "200px")
        pnlPODetails.Visible = True
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False
        fp_displayRecivedItems(Me.txtVendorID.Text)
        txtVendorID_TextChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The two updates reset time entries and expense logs from status 'L' back to 'N', but only
    ''' for posted rows without a bill. They filter on txtVendorID.Text, while the count below uses
    ''' _vendorID. The function returns True when any posted, unbilled row with a null, empty or 'N'
    ''' status remains. If an exception occurs, it returns the Boolean default, False.
    ''' </summary>
    Private Function ff_unbilledTE(ByVal _vendorID As String) As Boolean
        Try
            Dim stSQL As String = ""
            stSQL = "UPDATE TimeEntry SET TEBillStatus = 'N' WHERE "
            stSQL = stSQL & "TimeEntry.EmployeeID='" & Replace(Me.txtVendorID.Text, "'", "''") & "' AND (TimeEntry.TEBillStatus='L') "
            stSQL = stSQL & "AND TimeEntry.TEPosted<>0 AND TimeEntry.VendorBillID is null"

            Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), stSQL)

            stSQL = "UPDATE ExpenseLog SET ELBilled = 'N' WHERE "
            stSQL = stSQL & "ExpenseLog.EmployeeID ='" & Replace(Me.txtVendorID.Text, "'", "''") & "' "
            stSQL = stSQL & " AND (ExpenseLog.ELBilled='L')"
            stSQL = stSQL & " AND ExpenseLog.ELPosted<>0 "
            stSQL = stSQL & " AND ExpenseLog.VendorBillID is null ;"

            Call gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), stSQL)

            Dim myQuery As String = "SELECT COUNT(*) FROM "
            myQuery = myQuery & " (SELECT ExpenseLog.ELID as gID "
            myQuery = myQuery & "FROM ExpenseLog "
            myQuery = myQuery & "WHERE ExpenseLog.EmployeeID ='" & Replace(_vendorID, "'", "''") & "' AND (ExpenseLog.ELBilled is null OR ExpenseLog.ELBilled='' OR ExpenseLog.ELBilled='N') AND ExpenseLog.ELPosted<>0 AND ExpenseLog.VendorBillID is null "
            myQuery = myQuery & "UNION ALL "
            myQuery = myQuery & "SELECT TimeEntry.TEID as gID FROM  "
            myQuery = myQuery & "TimeEntry "
            myQuery = myQuery & "WHERE TimeEntry.EmployeeID ='" & Replace(_vendorID, "'", "''") & "' AND (TimeEntry.TEBillStatus is null OR TimeEntry.TEBillStatus='' OR TimeEntry.TEBillStatus='N') AND TimeEntry.TEPosted<>0  AND TimeEntry.VendorBillID is null) "
            myQuery = myQuery & " as temp"

            Dim cmdTmp As New OleDbCommand(myQuery, CType(Session("cnGlobal"), OleDbConnection))
            Select Case cmdTmp.ExecuteScalar()
                Case 0
                    Return False
                Case Else
                    Return True
            End Select
        Catch ex As Exception

        End Try

    End Function
    Private Function fp_ItemReceivedWithoutBill(ByVal _vendorID As String) As Boolean
        Try
            Dim sSQL As String = ""
            ' Receipts are grouped by detail line and by bill, so billed and unbilled quantities
            ' form separate groups. For example, 3 units billed to one bill and 2 unbilled give
            ' the groups (3, bill) and (2, NULL). The NULL group meets the test, so that purchase
            ' order is counted.
            sSQL = "SELECT Count(*) FROM PurchaseOrder WHERE " _
                & " PurchaseOrder.POID in " _
                & "(Select PurchaseOrderDetail.POID from PurchaseOrderDetail LEFT JOIN  " _
                & " (SELECT Sum(UnitsReceived) as RecievedUnits, PODetailID,VendorBillID  FROM PurchaseOrderReceived GROUP BY PODetailID,VendorBillID) AS myPurchaseOrderReceivedTable ON  " _
                & " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID WHERE ( " _
                & " (myPurchaseOrderReceivedTable.RecievedUnits>0)  AND (myPurchaseOrderReceivedTable.VendorBillID  is   null))) and PurchaseOrder.VendorID='" & Replace(_vendorID, "'", "''") & "';"
            Dim myCommand As New OleDbCommand(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            Select Case myCommand.ExecuteScalar
                Case 0
                    Return False
                Case Else
                    Return True

            End Select
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' The argument is compared against PurchaseOrder.VendorID; cmdPnlOk_Click passes the vendor
    ''' text box value. The purchase order test is the same one fp_ItemReceivedWithoutBill counts
    ''' with.
    ''' </summary>
    Private Sub fp_displayRecivedItems(ByVal POIDsSelected As String)
        Dim strMsg As String = "SELECT " _
       & "[PurchaseOrder].[POID]," _
       & "[PurchaseOrder].[PODate],  [PurchaseOrder].[PONumber] FROM PurchaseOrder WHERE " _
       & " PurchaseOrder.POID IN " _
       & "(SELECT PurchaseOrderDetail.POID  FROM PurchaseOrderDetail LEFT JOIN " _
       & "(SELECT Sum(UnitsReceived)  AS RecievedUnits,PODetailID,VendorBillID  FROM PurchaseOrderReceived " _
       & " GROUP BY PODetailID,VendorBillID) AS myPurchaseOrderReceivedTable  ON   " _
       & "PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID " _
       & " WHERE ( (myPurchaseOrderReceivedTable.RecievedUnits>0)  AND  (myPurchaseOrderReceivedTable.VendorBillID IS NULL))) " _
       & "AND  PurchaseOrder.VendorID='" & Replace(POIDsSelected, "'", "''") & "';"


        'Call if the user have selected any vendoer .
        Dim tblPORecv As DataTable
        tblPORecv = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strMsg, 1, 10, Session("MaximumRecords"), True)

        gridPORecv.DataSource = tblPORecv
        gridPORecv.DataBind()
        ' The first row is pre-selected and its box pre-checked, so pressing OK right away bills
        ' that purchase order.
        If gridPORecv.Items.Count > 0 Then
            gridPORecv.SelectedIndex = 0
            Dim chkBox As CheckBox
            chkBox = gridPORecv.Items(0).FindControl("chkSel")
            chkBox.Checked = True
        End If

    End Sub
    Protected Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        ' hdnCancel is set to 1 before the vendor refresh, in the same way as the picker's close
        ' handlers below.
        hdnCancel.Value = 1
        txtVendorID_TextChanged(Nothing, Nothing)
        txtVendorID.Focus()
    End Sub
    ''' <summary>
    ''' This image-button handler and lnkPORecvClose_Click do the same thing: close the picker,
    ''' re-enable the main panels and refresh the vendor.
    ''' </summary>
    Protected Sub cmdPORecvClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPORecvClose.Click
        PanelAdEditSFSdetail.Visible = True
        Panel1.Visible = True
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        pnlPODetails.Visible = False
        hdnCancel.Value = 1
        txtVendorID_TextChanged(Nothing, Nothing)
    End Sub
    Protected Sub lnkPORecvClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPORecvClose.Click
        PanelAdEditSFSdetail.Visible = True
        Panel1.Visible = True
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        pnlPODetails.Visible = False
        hdnCancel.Value = 1
        txtVendorID_TextChanged(Nothing, Nothing)
    End Sub
    Protected Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOk.Click
        ' Users without add permission get a browser alert, and nothing on the page changes.
        If Session("giVB_AllowAddNew") = False Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", _
                    "<script language=Javascript> alert('You do not have  permissions to Add New record, Please contact your System Administrator.'); </script>")
            Exit Sub
        End If
        Dim intI As Integer = 0
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        pnlPODetails.Visible = False
        PanelAdEditSFSdetail.Visible = True
        Dim PO_IDs As String = ""
        If HiddenFieldUnReceivedPOs.Value = "True" Then
            For intI = 0 To gridPORecv.Items.Count - 1
                Dim cbk As CheckBox
                Dim strPOID As String = ""
                ' Column 3 of each grid row holds the purchase order ID text. Rows whose text does
                ' not parse as a GUID are skipped even if checked.
                cbk = gridPORecv.Items(intI).Cells(0).FindControl("chkSel")
                If cbk.Checked AndAlso fp_TryGetPOID(gridPORecv.Items(intI).Cells(3).Text, strPOID) Then
                    ' For example, two checked rows on the SQL provider give '{id1}','{id2}',. On
                    ' other providers they give {id1},{id2},. The trailing comma is removed before
                    ' use.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        'Sql Server
                        PO_IDs = PO_IDs & "'{" & strPOID & "}',"
                    Else
                        'Access
                        PO_IDs = PO_IDs & "{" & strPOID & "},"
                    End If
                End If
            Next

            ' This test is true whenever at least one ID was added.
            If PO_IDs.Trim <> "" Or Not PO_IDs.Length = 0 Then
                PO_IDs = PO_IDs.Remove(PO_IDs.Length - 1, 1)
                Call fp_fillItemReceivedWithoutBill(PO_IDs)
            End If
        ElseIf HiddenFieldUnReceivedPOs.Value = "False" Then
            hdnCancel.Value = 1

        End If
        ' The vendor refresh and btnAdd_Click run only when purchase orders were selected.
        ' lnkOk_Click runs them whether or not any were selected.
        If PO_IDs.Trim <> "" Or Not PO_IDs.Length = 0 Then
            Call txtVendorID_TextChanged(Nothing, Nothing)
            Call btnAdd_Click(Nothing, Nothing)
        End If
        ' If the bill turned out to be closed, the cancel handler runs to back out of the add
        ' flow.
        If blnIsClosed = True Then
            Call BtnCancelPnlMsgOnbilled_Click(Nothing, Nothing)
        End If
    End Sub
    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click
        If Session("giVB_AllowAddNew") = False Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", _
                    "<script language=Javascript> alert('You do not have  permissions to Add New record, Please contact your System Administrator.'); </script>")
            Exit Sub
        End If
        Dim intI As Integer = 0
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        pnlPODetails.Visible = False
        PanelAdEditSFSdetail.Visible = True
        Dim PO_IDs As String = ""
        If HiddenFieldUnReceivedPOs.Value = "True" Then
            For intI = 0 To gridPORecv.Items.Count - 1
                Dim cbk As CheckBox
                Dim strPOID As String = ""
                cbk = gridPORecv.Items(intI).Cells(0).FindControl("chkSel")
                If cbk.Checked AndAlso fp_TryGetPOID(gridPORecv.Items(intI).Cells(3).Text, strPOID) Then
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        'Sql Server
                        PO_IDs = PO_IDs & "'{" & strPOID & "}',"
                    Else
                        'Access
                        PO_IDs = PO_IDs & "{" & strPOID & "},"
                    End If
                End If
            Next
            ' The IN list is built the same way as in cmdOk_Click. After that, the refresh and
            ' btnAdd_Click always run.
            If PO_IDs.Length > 0 Then
                PO_IDs = PO_IDs.Remove(PO_IDs.Length - 1, 1)
                Call fp_fillItemReceivedWithoutBill(PO_IDs)
            End If
        ElseIf HiddenFieldUnReceivedPOs.Value = "False" Then
            hdnCancel.Value = 1
        End If
        Call txtVendorID_TextChanged(Nothing, Nothing)
        Call btnAdd_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Any format the Guid constructor accepts is normalised to the hyphenated "D" form without
    ''' braces, so the callers can add their own braces. Text that does not parse, such as a blank
    ''' cell, gives "" and False.
    ''' </summary>
    Private Function fp_TryGetPOID(ByVal cellText As String, ByRef poID As String) As Boolean
        Try
            poID = New Guid(cellText.Trim()).ToString("D")
            Return True
        Catch ex As Exception
            poID = ""
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns 0 if the ID exists in Expense, 1 if it exists in Activity, and -1 if it is in
    ''' neither. Expense is checked first, so an ID found in both tables returns 0. The counts are
    ''' compared through late binding as Object values.
    ''' </summary>
    Private Function fp_ExpenseOrService(ByVal sID As String) As Integer
        Try
            Dim stSQL As String = ""
            Dim intResult As Integer = -1
            'First check if it is an expense:
            stSQL = "Select count(expID) from Expense where ExpID='" & Replace(sID, "'", "''") & "'"
            Dim blnEvent As Object
            blnEvent = gf_ExecuteQueryScalar(stSQL, CType(Session("CnGlobal"), OleDbConnection))
            If blnEvent > 0 Then
                intResult = 0
                Return intResult
            End If
            'Next check if it is a service:
            stSQL = "Select count(ActivityID) from Activity where ActivityID='" & Replace(sID, "'", "''") & "'"
            Dim blnService As Object
            blnService = gf_ExecuteQueryScalar(stSQL, CType(Session("CnGlobal"), OleDbConnection))
            If blnService > 0 Then
                intResult = 1
                Return intResult
            End If
            Return intResult
        Catch ex As Exception

        End Try

    End Function
    Protected Sub txtActivity_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivity.TextChanged
        ' The box is checked only for services. An expense, or an ID that is in neither table,
        ' leaves it unchecked.
        Me.chkdServiceOrExp.Checked = (fp_ExpenseOrService(Me.txtActivity.Text.Trim) = 1)
        If Not Me.txtProj.Text.Trim = "" And Not Me.txtActivity.Text.Trim = "" Then
            If Me.chkdServiceOrExp.Checked Then
                Me.chkXtra.Enabled = True

            ElseIf Me.chkdServiceOrExp.Checked = False Then
                Me.chkXtra.Enabled = True
                Dim SQLforXtra As String
                Dim sProjID As String = Me.txtProj.Text
                ' Project text may carry a label after the " |. " separator. For example, "P100 |.
                ' Main" becomes "P100" before the lookup. A separator at position 0 is not
                ' stripped, because the test is > 0.
                If sProjID.IndexOf(" |. ") > 0 Then sProjID = sProjID.Substring(0, sProjID.IndexOf(" |. "))
                SQLforXtra = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID='" & Replace(sProjID, "'", "''") & "'"
                If gf_ExecuteQueryScalar(SQLforXtra, CType(Session("CnGlobal"), OleDbConnection)) = "-1" Then
                    Me.chkXtra.Checked = False
                ElseIf fp_getBillableStatus("ExpBillable", "Expense", "ExpID", Me.txtActivity.Text) = "-1" Then
                    Me.chkXtra.Checked = True
                Else
                    Me.chkXtra.Checked = False
                End If
            End If
        End If
        ' Rates are applied only when both the project and the activity are filled in, whatever
        ' the outcome of the checks above.
        If Not Me.txtProj.Text.Trim = "" And Not Me.txtActivity.Text.Trim = "" Then
            fp_HandleSFS_EFSRates()
            Me.TxtDescription.Focus()
        End If
    End Sub

    Protected Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        ' The bill number and the TEVB flag go into the session before fp_SubmitAll runs.
        ' lnkSubmit_Click does the same for the link.
        Session("CurrentVbID") = txtBillNo.Text
        Session("TEVB") = True
        fp_SubmitAll()
    End Sub
    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        Session("CurrentVbID") = txtBillNo.Text
        Session("TEVB") = True
        fp_SubmitAll()
    End Sub
End Class
