' Code-behind for the vendor bill page. It moves the form between browsing existing bills and
' entering a new one, loads a bill's header fields and line-item grid, and deletes a whole bill or
' a single line after a closing-date check. It also prints, and opens prompt panels when a vendor
' is entered. The handlers share state through Session: the cached bill-number list, a one-time
' bill hand-off, the selected line's IDs and service flag, and the loaded bill's date. A grid row
' must be selected before a line-item delete, because selection is what stores the line ID and its
' service/expense flag.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Switches to browsing existing bills. It locks the vendor box, applies the permission flags,
    ''' clears the form, sets mode "D" and caches every bill number for the type-ahead. It then
    ''' picks the bill to show: a VendorBillID from the query string wins, then a number handed over
    ''' in Session("CurrentVbID"), then the first row of an unordered top-1 query.
    ''' </summary>
    Private Sub fp_SetPreviousMode()
        imgBillNo.Visible = True
        txtVendorID.Enabled = False : imgListVendorID.Visible = False
        ' The Session permission values are assigned straight to Enabled, so VB converts the
        ' stored object to Boolean.
        cmdDelete.Enabled = Session("giVB_AllowDelete")
        lnkDelete.Enabled = Session("giVB_AllowDelete")
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        fp_ClearControls()
        fp_isAddNewMode("D")

        ' Any failure here is swallowed. The type-ahead list is then left unrefreshed and the
        ' print buttons keep whatever state they had.
        Try
            Dim sSQLstring As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQLstring = "SELECT BillNumber  as ID"
            Else
                sSQLstring = "SELECT BillNumber as ID"
            End If
            sSQLstring = sSQLstring & " FROM VendorBill  "
            sSQLstring = sSQLstring & " ORDER BY BillNumber;"

            Dim gdstTempo As DataTable
            gdstTempo = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQLstring, 1, 10, 1000, True)
            ' The table is stored under the same key that the onkeyup script passes to GetItems,
            ' so the client lookup depends on this assignment.
            Session("VendorBillsID") = gdstTempo

            txtBillNo.Text = ""
            txtBillNo.Focus()
            lnkPrint.Enabled = Session("giVB_AllowPrint")
            cmdPrint.Enabled = Session("giVB_AllowPrint")
            cmdDelete.Enabled = Session("giVB_AllowDelete")
            lnkDelete.Enabled = Session("giVB_AllowDelete")
        Catch ex As Exception
        End Try

        ' These three attributes make the bill box a type-ahead. Key-up searches the cached list
        ' and blur hides lstMatch. LnkBtnViewVB_Click removes the same three when it enters
        ' new-bill mode.
        txtBillNo.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsID',true)")
        txtBillNo.Attributes.Add("autocomplete", "off")
        txtBillNo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtBillNo')")


        ' CurrentVbID is read once and then cleared, so the next call falls back to the top-1
        ' query.
        If Session("CurrentVbID") = "" Then
            txtBillNo.Text = gf_ExecuteQueryScalar("select top 1 BillNumber from VendorBill ", Session("cnGlobal")).ToString
        Else
            txtBillNo.Text = Session("CurrentVbID")
            Session("CurrentVbID") = ""
        End If
        ' Arriving from another screen with a bill ID overrides the number chosen just above.
        If Request.QueryString("VendorBillIDFrmOtherScreen") <> Nothing Then 'came from other screen like Time entry Expense entry
            Dim ssql As String
            Dim gOtherBillID As Guid
            ' The parsed GUID is re-emitted with ToString inside a provider-specific literal:
            ' quoted braces for SQL, {guid {...}} for every other provider.
            Guid.TryParse(Request.QueryString("VendorBillIDFrmOtherScreen"), gOtherBillID)
            ssql = "SELECT BillNumber FROM VendorBill WHERE VendorBillID= "
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ssql = ssql + "'{" & gOtherBillID.ToString & "}' " 'Get the guid from sql db connected
            Else
                ssql = ssql + "{guid {" & gOtherBillID.ToString & "}} "
            End If

            txtBillNo.Text = gf_ExecuteQueryScalar(ssql, Session("cnGlobal"))
            fp_VBDetails(txtBillNo.Text)
            ' The grid gets the raw query-string value, while the header lookup used the parsed
            ' GUID.
            fp_fillGrid(Request.QueryString("VendorBillIDFrmOtherScreen"))
        Else 'if page loaded first or when txt no is changed
            fp_VBDetails(txtBillNo.Text)
            Dim sVbID As String
            ' Single quotes in the bill number are doubled so the value stays inside the string
            ' literal. An unknown number yields an empty ID, which goes to fp_fillGrid as is.
            sVbID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            fp_fillGrid(sVbID)
        End If
    End Sub



    ''' <summary>
    ''' The link text, set by fp_isAddNewMode, doubles as the mode flag. "View Previous Bills" means
    ''' the form is in new-bill mode, so a click returns to browsing; any other text starts a new
    ''' bill.
    ''' </summary>
    Protected Sub LnkBtnViewVB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewVendorBillLink.Click
        'if we are viewing the previous 
        If ViewVendorBillLink.Text = "View Previous Bills" Then
            fp_SetPreviousMode()
        Else
            ' The type-ahead attributes are removed so that typing a new bill number no longer
            ' triggers the bill lookup script.
            txtBillNo.Attributes.Remove("onkeyup")
            txtBillNo.Attributes.Remove("autocomplete")
            txtBillNo.Attributes.Remove("onblur")
            txtVendorID.Enabled = True : imgListVendorID.Visible = True
            ' The mode is set before the controls are cleared and fp_ClickNew runs. Cancel is
            ' enabled only in this branch.
            fp_isAddNewMode("E")
            fp_ClearControls()
            fp_ClickNew()
            cmdNew.Enabled = Session("giVB_AllowAddNew")
            lnkNew.Enabled = Session("giVB_AllowAddNew")
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' "E" (new-bill entry) hides the bill-number image and the attachments link, and "D"
    ''' (browsing) shows them. Any other value leaves everything unchanged.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)

        Select Case sAction
            Case "E"
                ViewVendorBillLink.Text = "View Previous Bills"
                imgBillNo.Visible = False
                lnkAttachFiles.Visible = False

            Case "D"
                ViewVendorBillLink.Text = "Create New Bill"
                imgBillNo.Visible = True
                lnkAttachFiles.Visible = True

        End Select
    End Sub
    Protected Sub txtBillNo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBillNo.TextChanged
        Dim sVbID As String
        ' The ID is resolved before the header loads. The line-item editor is cleared afterwards
        ' so no fields from the previous bill's row remain.
        sVbID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))
        fp_VBDetails(txtBillNo.Text)
        fp_fillGrid(sVbID)
        fp_ClearLineItem()
        cmdDelete.Enabled = Session("giVB_AllowDelete")
        lnkDelete.Enabled = Session("giVB_AllowDelete")

    End Sub
    Protected Sub fp_VBDetails(ByVal sBillNo As String)
        Dim objCommand As OleDbCommand
        Dim sSQLstring As String
        ' OleDb binds "?" placeholders by position, so the "@BillNumber" name given below plays no
        ' part in matching.
        sSQLstring = "SELECT * FROM VendorBill WHERE BillNumber = ?;"
        objCommand = New OleDbCommand(sSQLstring, Session("CnGlobal"))
        objCommand.Parameters.AddWithValue("@BillNumber", txtBillNo.Text)

        Dim objReader As OleDbDataReader = Nothing
        Try
            Dim txtdate As Date
            Dim sAddress As String
            objReader = objCommand.ExecuteReader

            ' A null date leaves the control's previous value in place, while an empty memo
            ' clears the box. If several rows match, the last one wins.
            While objReader.Read
                ' Concatenating with "" turns a DBNull column into an empty string before it
                ' reaches the text box.
                txtVendorID.Text = objReader("VendorID") & ""
                sAddress = objReader("BillMemo") & ""
                If sAddress.Length > 0 Then
                    ' The memo is stored as RTF and converted to plain text only when non-empty.
                    txtMemo.Text = CRTF2Text(sAddress)
                Else
                    txtMemo.Text = ""
                End If
                txtReference.Text = objReader("BillRef") & ""
                If IsDBNull(objReader("BillDate")) = False Then
                    txtdate = objReader("BillDate")
                    ' fp_deleteLineItem reads this cached date back for the closing-date check
                    ' when only one line remains. It is written only for a non-null BillDate, so a
                    ' bill without a date keeps the previous bill's value.
                    Session("ls_VBdate") = txtdate
                    ' The dropdowns are matched on unpadded numbers: a month of 3 selects "3", not
                    ' "03". A value with no matching item throws, and the empty Catch below
                    ' ignores it.
                    ddMonth.SelectedValue = CStr(txtdate.Month)
                    ddday.SelectedValue = CStr(txtdate.Day)
                    ddYear.SelectedValue = CStr(txtdate.Year)
                End If
                If IsDBNull(objReader("BillDueDate")) = False Then
                    txtdate = objReader("BillDueDate")
                    ddDuemonth.SelectedValue = CStr(txtdate.Month)
                    ddDueDay.SelectedValue = CStr(txtdate.Day)
                    ddDueYear.SelectedValue = CStr(txtdate.Year)
                End If

            End While
            ' Closing the reader and setting it to Nothing makes the Finally a no-op on the normal
            ' path. On an exception, the Finally closes the reader and the error is otherwise
            ' ignored.
            objReader.Close()
            objReader = Nothing

        Catch ex As Exception
        Finally
            If objReader IsNot Nothing AndAlso Not objReader.IsClosed Then objReader.Close()
        End Try

    End Sub

    Protected Sub gridVendorBills_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridVendorBills.ItemCreated
    End Sub
    Protected Sub gridVendorBills_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridVendorBills.ItemDataBound
        'To check the main checkbox in the header as the child checkboxes get checked.
        If Not e.Item.FindControl("chkSelectHeader") Is Nothing Then
            Dim chkbox As CheckBox = CType(e.Item.FindControl("chkSelectHeader"), CheckBox)
            ' The header checkbox gets a client handler that receives its own client ID plus the
            ' child checkbox ID and grid name. This lets one click tick every row's chkSelected.
            chkbox.Attributes.Add("onclick", "javascript:selectAllChk('" + chkbox.ClientID + "','chkSelected','gridVendorBills',3)")
        End If

    End Sub
    Protected Sub gridVendorBills_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridVendorBills.SelectedIndexChanged

        ' The editor is filled from fixed cell positions 3 to 9, so reordering grid columns breaks
        ' this mapping.
        txtProj.Text = gridVendorBills.SelectedItem.Cells(3).Text
        txtActivity.Text = gridVendorBills.SelectedItem.Cells(4).Text
        ' chkService decides whether the line is a service (time) or an expense. Both branches
        ' enable chkXtra, so only the service checkbox differs.
        If CType(gridVendorBills.SelectedItem.FindControl("chkService"), CheckBox).Checked Then
            chkdServiceOrExp.Checked = True
            chkXtra.Enabled = True
        Else
            chkXtra.Enabled = True
            chkdServiceOrExp.Checked = False
        End If

        ' An empty bound cell renders as "&nbsp;". The description and memo cells, which may be
        ' empty, are mapped back to an empty string.
        TxtDescription.Text = IIf(gridVendorBills.SelectedItem.Cells(5).Text = "&nbsp;", "", gridVendorBills.SelectedItem.Cells(5).Text)
        txtUnits.Text = gridVendorBills.SelectedItem.Cells(6).Text
        txtrate.Text = gridVendorBills.SelectedItem.Cells(7).Text
        txtAmount.Text = gridVendorBills.SelectedItem.Cells(8).Text
        txtNewMemo.Text = IIf(gridVendorBills.SelectedItem.Cells(9).Text = "&nbsp;", "", gridVendorBills.SelectedItem.Cells(9).Text)

        ' The Boolean Checked is compared with the strings "True" and "False". VB converts them,
        ' so exactly one branch runs.
        If (CType(gridVendorBills.SelectedItem.Cells(13).FindControl("chkXtrag"), CheckBox).Checked = "True") Then
            chkXtra.Checked = True
        ElseIf (CType(gridVendorBills.SelectedItem.Cells(13).FindControl("chkXtrag"), CheckBox).Checked = "False") Then
            chkXtra.Checked = False
        End If

        cmdDelete.Enabled = Session("giVB_AllowDelete")
        lnkDelete.Enabled = Session("giVB_AllowDelete")
        ' Cell 10 is the line's own row ID. fp_deleteLineItem deletes by it as TEID or ELID, and
        ' it also serves as jLinkID for the journal link. btnAdd_Click resets cell 11's copy.
        Session("ls_GridGuid") = gridVendorBills.SelectedItem.Cells(10).Text
        Session("ls_GridVBGuid") = gridVendorBills.SelectedItem.Cells(11).Text()

        lnkPrint.Enabled = Session("giVB_AllowPrint")
        cmdPrint.Enabled = Session("giVB_AllowPrint")
        lnklistProjJournal.Enabled = True
        ' The popup URL embeds the project cell and the line ID cell. The link is then disabled
        ' again unless update permission is set.
        lnklistProjJournal.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & gridVendorBills.SelectedItem.Cells(3).Text & "&jLinkID=" & gridVendorBills.SelectedItem.Cells(10).Text & "&JType=9','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=804,height=540,scrollbars=0,resizable=0');Nwnd.focus();")
        If Session("giVB_AllowUpdate") = False Then
            lnklistProjJournal.Enabled = False
        End If
        ' fs_isService records the selected line's type for other handlers. btnAdd_Click sets it
        ' to "", which is neither True nor False.
        If (CType(gridVendorBills.SelectedItem.Cells(12).FindControl("chkService"), CheckBox).Checked = "True") Then
            Session("fs_isService") = True
        ElseIf (CType(gridVendorBills.SelectedItem.Cells(12).FindControl("chkService"), CheckBox).Checked = "False") Then
            Session("fs_isService") = False
        End If
        ' Every row's delete button is disabled first, then only the selected row's button is
        ' re-enabled with a confirm prompt. This ties grid deletes to the selected row.
        fp_DisableDeleteImages()
        CType(gridVendorBills.SelectedItem.FindControl("chkSelected"), CheckBox).Checked = True
        CType(gridVendorBills.SelectedItem.FindControl("btnDel"), ImageButton).Enabled = True
        CType(gridVendorBills.SelectedItem.FindControl("btnDel"), ImageButton).OnClientClick = "return confirm('Are you sure you want to delete the existing Vendor Bill Time or Expense data linked to this bill ');"
    End Sub
    Private Sub fp_DisableDeleteImages()
        Dim sGuid As String
        sGuid = ""
        Dim i As Integer
        ' Each grid item must contain a btnDel control; a row without one makes the cast return
        ' Nothing and setting Enabled throws.
        For i = 0 To gridVendorBills.Items.Count - 1
            CType(gridVendorBills.Items(i).FindControl("btnDel"), ImageButton).Enabled = False
        Next
    End Sub
    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click, lnkDelete.Click
        ' Quote and comma characters are stripped from VBill_Date's result before CDate. A bill
        ' dated on or before the session closing date is refused with an alert.
        If CDate(VBill_Date().Replace("'", "").Replace(",", "")) <= Session("gs_ClosingDate") Then
            Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Vendor Bill with date prior to the closing date cannot be deleted..'); </script>")
            Exit Sub
        Else
            ' fp_DeleteVb reports nothing back, so the bill is looked up again and the log entry
            ' and the clearing below run only when it is gone.
            fp_DeleteVb()
            Dim sRemainingVbID As String
            sRemainingVbID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            If sRemainingVbID <> "" Then Exit Sub
            ' The deletion is logged only after the lookup confirms the bill is gone.
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "Delete", txtBillNo.Text)
            fp_ClearControls()
            txtBillNo.Text = ""
            ' The bill-number list is rebuilt, as in fp_SetPreviousMode, so the type-ahead no
            ' longer offers the deleted number.
            Dim sSQLstring As String = ""
            Try
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sSQLstring = "SELECT BillNumber  as ID"
                Else
                    sSQLstring = "SELECT BillNumber as ID"
                End If
                sSQLstring = sSQLstring & " FROM VendorBill  "
                sSQLstring = sSQLstring & " ORDER BY BillNumber;"

                Dim gdstTempo As DataTable
                gdstTempo = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQLstring, 1, 10, 1000, True)
                Session("VendorBillsID") = gdstTempo

            Catch ex As Exception
            End Try
            ' Delete stays off until another bill is loaded or a row is selected.
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Refuses with an alert when any TimeExpense row for the bill has a TransactionID, meaning
    ''' some items were already billed. Otherwise it deletes TimeEntry and ExpenseLog rows before
    ''' the VendorBill row. The three deletes are separate statements, so an exception part-way
    ''' leaves the earlier ones done, and the Catch shows the error.
    ''' </summary>
    Protected Sub fp_DeleteVb()
        Try
            Dim sVbID As String
            sVbID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            Dim Strcmd As String
            Strcmd = "SELECT COUNT(*) FROM TimeExpense "
            Strcmd = Strcmd & "WHERE VendorBillID = "
            If Session("gs_DataProvider") = "SQL" Then
                Strcmd = Strcmd & "'{" & sVbID & "}' " 'Get the guid from sql db connected 
            Else
                Strcmd = Strcmd & "{guid {" & sVbID & "}} "
            End If
            Strcmd = Strcmd & "AND (TransactionID IS NOT NULL);"
            Dim sTransactionIDExists As String
            sTransactionIDExists = gf_ExecuteQueryScalar(Strcmd, Session("CnGlobal"))

            ' An empty result and "0" both mean no line on this bill carries a TransactionID, so
            ' deletion goes ahead.
            If sTransactionIDExists = "" Or sTransactionIDExists = "0" Then
            Else
                Dim sMessage As String
                sMessage = "You can not delete this  Bill because some of the items on \n"
                ' The "\n" lands inside the JavaScript string literal, so the alert shows a line
                ' break there.
                sMessage = sMessage & "this bill have already been billed."

                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('" & sMessage & "'); </script>")
                Exit Sub
            End If
            ' Child rows in TimeEntry and ExpenseLog are removed before the VendorBill row. The
            ' two branches differ only in the GUID literal syntax.
            If Session("gs_DataProvider") = "SQL" Then
                Strcmd = "DELETE FROM TimeEntry "
                Strcmd = Strcmd & "WHERE VendorBillID = "

                Strcmd = Strcmd & "'{" & sVbID & "}' " 'Get the guid from sql db connected 
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), Strcmd)

                Strcmd = "DELETE FROM ExpenseLog "
                Strcmd = Strcmd & "WHERE VendorBillID = "

                Strcmd = Strcmd & "'{" & sVbID & "}' " 'Get the guid from sql db connected 
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), Strcmd)

                Strcmd = "DELETE FROM VendorBill "
                Strcmd = Strcmd & "WHERE VendorBillID = "

                Strcmd = Strcmd & "'{" & sVbID & "}' " 'Get the guid from sql db connected 
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), Strcmd)
            Else
                Strcmd = "DELETE FROM TimeEntry "
                Strcmd = Strcmd & "WHERE VendorBillID = "
                Strcmd = Strcmd & "{guid {" & sVbID & "}} "
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), Strcmd)

                Strcmd = "DELETE FROM ExpenseLog "
                Strcmd = Strcmd & "WHERE VendorBillID = "
                Strcmd = Strcmd & "{guid {" & sVbID & "}} "
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), Strcmd)

                Strcmd = "DELETE FROM VendorBill "
                Strcmd = Strcmd & "WHERE VendorBillID = "
                Strcmd = Strcmd & "{guid {" & sVbID & "}} "
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), Strcmd)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub
    Protected Sub btnDel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Only the Session delete permission gates a line delete. Without it, an alert is shown
        ' and nothing changes.
        If Session("giVB_AllowDelete") = True Then
            fp_deleteLineItem()
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permissions to delete items, please contact your Administrator'); </script>")
        End If

    End Sub
    Protected Sub fp_deleteLineItem()
        Try
            ' Nothing is deleted until a row selection has stored a line ID.
            If Session("ls_GridGuid") Is Nothing Then Exit Sub

            Dim Strcmd As String
            Strcmd = ""
            Dim sVbID As String

            ' When the bill has a single line, deleting it removes the whole bill. The
            ' closing-date check then uses the bill date cached by fp_VBDetails, not the line's
            ' date.
            If gridVendorBills.Items.Count = 1 Then 'If only one line item,delete everything
                If CDate(Session("ls_VbDate")) <= Session("gs_ClosingDate") Then
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Vendor Bill with date prior to the closing date cannot be deleted..'); </script>")
                    Exit Sub
                Else
                    fp_DeleteVb()
                    ' A bill that fp_DeleteVb declined to delete is still found, and the form stays.
                    ' Otherwise the lookup finds nothing and the grid refills empty.
                    sVbID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))
                    If sVbID <> "" Then Exit Sub
                    ' Here sVbID is empty, so the grid refills with no rows before the header
                    ' boxes are cleared.
                    fp_fillGrid(sVbID)
                    fp_ClearLineItem()

                    txtBillNo.Text = ""
                    txtVendorID.Text = ""
                    txtMemo.Text = ""
                    txtReference.Text = ""
                    Exit Sub
                End If
            End If
            ' Otherwise the line's own date comes from cell 16. A blank cell renders as "&nbsp;",
            ' which CDate rejects, so the Catch below shows the failure alert.
            If CDate(gridVendorBills.SelectedItem.Cells(16).Text.Trim) <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Line item with date prior to the closing date cannot be deleted..'); </script>")
                Exit Sub

            Else

                ' The checkbox, set from the row's chkService during selection, picks the table:
                ' service lines live in TimeEntry, others in ExpenseLog. Only JET gets the {guid
                ' {...}} literal here; every other provider gets a plain quoted ID.
                If chkdServiceOrExp.Checked = True Then
                    If Session("gs_DataProvider") = "JET" Then
                        Strcmd = "Delete from TimeEntry where TEID={guid {" & Session("ls_GridGuid").ToString & "}}"
                    Else
                        Strcmd = "Delete from TimeEntry where TEID='" & Session("ls_GridGuid").ToString & "'"
                    End If

                ElseIf chkdServiceOrExp.Checked = False Then
                    If Session("gs_DataProvider") = "JET" Then
                        Strcmd = "Delete from ExpenseLog where ELID={guid {" & Session("ls_GridGuid").ToString & "}}"
                    Else
                        Strcmd = "Delete from ExpenseLog where ELID='" & Session("ls_GridGuid").ToString & "'"
                    End If
                End If

                ' The delete goes through the scalar helper, and its result is ignored. The bill
                ' ID is then looked up again to reload the remaining lines.
                gf_ExecuteQueryScalar(Strcmd, Session("CnGlobal"))
                sVbID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))
                fp_fillGrid(sVbID)
                fp_ClearLineItem()

                WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "Delete", txtBillNo.Text)
            End If

        Catch ex As Exception
            ' Any exception, including a missing selected row or an unparsable date, ends up here
            ' as one generic alert.
            Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('The line item could not be deleted.'); </script>")
        End Try

    End Sub
    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' The service flag is set to "", meaning neither service nor expense, and the editor is
        ' cleared, ready for a new line.
        Session("fs_isService") = ""
        txtProj.Focus()
        fp_ClearLineItem()
        Session("ls_GridVBGuid") = ""
    End Sub
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' The link reading "View Previous Bills" means the form is in new-bill mode, so the report
        ' gets an empty bill number instead of the typed one.
        If ViewVendorBillLink.Text <> "View Previous Bills" Then
            Session("BillNumber") = txtBillNo.Text.Trim
        Else
            Session("BillNumber") = ""
        End If
        gp_OpenReport("VendorBills", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' Only the editor fields are reset. Session("ls_GridGuid") is kept, so a later line delete
    ''' still targets the last selected row.
    ''' </summary>
    Protected Sub fp_ClearLineItem()
        txtProj.Text = ""
        txtActivity.Text = ""
        TxtDescription.Text = ""
        txtUnits.Text = ""
        txtrate.Text = ""
        txtAmount.Text = ""
        txtNewMemo.Text = ""
        chkdServiceOrExp.Checked = False
        chkXtra.Checked = False
    End Sub

    Protected Sub txtVendorID_Load(sender As Object, e As EventArgs) Handles txtVendorID.Load

    End Sub

    Protected Sub txtVendorID_TextChanged(sender As Object, e As EventArgs) Handles txtVendorID.TextChanged

        ' Two prompt panels are tried in turn. The unbilled-entries panel is considered only when
        ' the first panel, Panel3, is not showing. Each panel disables the main panels while it is
        ' open.
        If fp_ItemReceivedWithoutBill(txtVendorID.Text) = True Then

            ' hdnCancel works as a suppression flag: 0 shows Panel3, and any other number skips it
            ' and is rewritten as 1. An empty or non-numeric value makes the Double conversion
            ' throw.
            If CType(hdnCancel.Value, Double) = 0 Then
                Panel3.Style.Add("left", "200px")
                Panel3.Visible = True
                Panel1.Enabled = False
                PanelAdEditSFSdetail.Enabled = False
                pnlBottom.Enabled = False
                PnlUnbilledTes.Visible = False
            Else
                hdnCancel.Value = 1
            End If

        Else
            txtBillNo.Focus()
        End If
        If Panel3.Visible = False Then
            If ff_unbilledTE(txtVendorID.Text) = True Then
                Dim strmsg As String = ""
                ' The prompt is built from the custom labels kept in Session for time entries,
                ' expense entries and vendors.
                strmsg = "There are approved and unbilled " & Session("TECustomLabel") & " and " & Session("ELCustomLabel") & " Entries for this " & Session("VNDRCustonLabel") & ""
                strmsg = strmsg & " Would you like to review them and include them ?."
                LblMsgUnbilledTendEl.Text = strmsg
                ' hdnCancel2 suppresses this panel in the same way hdnCancel suppresses Panel3.
                ' Showing this panel also forces Panel3 hidden.
                If CType(hdnCancel2.Value, Double) = 0 Then

                    PnlUnbilledTes.Style.Add("left", "200px")
                    PnlUnbilledTes.Visible = True
                    Panel1.Enabled = False
                    PanelAdEditSFSdetail.Enabled = False
                    pnlBottom.Enabled = False
                    Panel3.Visible = False
                Else
                    hdnCancel2.Value = 1
                End If

            Else
                txtBillNo.Focus()
            End If
        End If

    End Sub

End Class
