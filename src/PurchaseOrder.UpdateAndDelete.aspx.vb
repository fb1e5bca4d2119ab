Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic.DateAndTime
Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Sort direction for the detail grid, kept in session under "toggle_PODetail" so it survives
    ''' postbacks. A missing entry reads as False, and each sort command flips it.
    ''' </summary>
    Private Property toggle As Boolean
        Get
            Return Session("toggle_PODetail") IsNot Nothing AndAlso CBool(Session("toggle_PODetail"))
        End Get
        Set(ByVal value As Boolean)
            Session("toggle_PODetail") = value
        End Set
    End Property

#Region " subRoutines/Functions"


    ''' <summary>
    ''' Saves the purchase order header and then, when the detail grid is in EDIT mode, the selected
    ''' detail row, and finally rebinds the grid. Each validation failure registers a browser alert
    ''' and returns before any SQL runs. An exception after that point is caught by the outer Catch
    ''' and not passed on, so the status message is not set.
    ''' </summary>
    Private Sub fp_Update()
        Dim l_strSql As String = String.Empty
        Dim l_strPONO As String = String.Empty
        Dim l_CmdObj As OleDbCommand = Nothing
        Dim l_blnRetVal As Boolean = True
        Try
            ' The closing-date check uses the session copy of the PO date, which is refreshed
            ' after a successful save below, not the date currently on the form. A date on or
            ' before the closing date blocks the save.
            If Session("ls_PODate") <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('" & Session("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                Exit Sub
            End If
            ' The PO number is read from TxtBxAjxListPON when the link text is "Create New PO" and
            ' from TxtPONOAjx otherwise. The same choice recurs wherever this page looks a PO up
            ' by number.
            If Trim(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)) = "" Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('PONumber cannot be left blank.'); </script>")
                If TxtBxAjxListPON.Visible = True Then
                    TxtBxAjxListPON.Focus()
                Else
                    TxtPONOAjx.Focus()
                End If
                Exit Sub
            End If
            ' Ship-to index 3 passes the literal "Skip It" in place of the ship-to text, matching
            ' the SET clauses below, which write no ship-to ID for that index.
            If cmbShipTo.SelectedIndex = 3 Then
                If Not ff_RequiredFieldsExists(TxtAjxVendor.Text, "Skip It", txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) Then Exit Sub
            Else
                If Not ff_RequiredFieldsExists(TxtAjxVendor.Text, txtShipToAjx.Text, txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) Then Exit Sub
            End If
            l_strSql = "UPDATE PurchaseOrder SET "
            ' Jet gets dates wrapped in # and GUIDs as {guid {...}}, while other providers get
            ' quoted strings. LastUpdated is converted to UTC before formatting, and PODate comes
            ' from ff_PODate.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                l_strSql = l_strSql & "PODate = #" & MakeUSDATE(ff_PODate(), False) & "#, "
                l_strSql = l_strSql & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#, "
            Else
                l_strSql = l_strSql & "PODate = '" & MakeUSDATE(ff_PODate(), False) & "',"
                l_strSql = l_strSql & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
            End If
            ' The ship-to index picks the column that receives the ship-to text: 0 is ClientID, 1
            ' is CliConID and 2 is ProjectID. ShipToType then stores the index itself, so a
            ' project ship-to saves "2".
            If cmbShipTo.SelectedIndex = 0 Then
                l_strSql = l_strSql & "ClientID = '" & gf_CleanString(txtShipToAjx.Text) & "', "
            ElseIf cmbShipTo.SelectedIndex = 1 Then
                l_strSql = l_strSql & "CliConID = '" & gf_CleanString(txtShipToAjx.Text.Trim) & "', "
            ElseIf cmbShipTo.SelectedIndex = 2 Then
                l_strSql = l_strSql & "ProjectID = '" & gf_CleanString(txtShipToAjx.Text) & "', "
            ElseIf cmbShipTo.SelectedIndex = 3 Then
                '-- no value added.
            End If
            l_strSql = l_strSql & "ShipToType = '" & (cmbShipTo.SelectedIndex) & "', "
            l_strSql = l_strSql & "ShipToAddress = '" & gf_CleanString(txtShipAddress.Text) & "', "
            l_strSql = l_strSql & "POMemo = '" & gf_CleanString(TxtMemmo.Text) & "', "
            ' IsInActive is written when the hidden form flag is 0, or when it is 1 and the box is
            ' unchecked. In both cases checked stores 0 and unchecked stores -1.
            If Request.Form("HiddenInActivePO") = 1 And Not ChkIsActive.Checked Then
                l_strSql = l_strSql + "IsInActive = '" & IIf(ChkIsActive.Checked = True, 0, -1) & "' "
            ElseIf Request.Form("HiddenInActivePO") = 0 Then
                l_strSql = l_strSql + "IsInActive = '" & IIf(ChkIsActive.Checked = True, 0, -1) & "' "
            End If
            ' On the SQL provider the term GUID is quoted inside braces, and on other providers it
            ' is braced without quotes. ff_GuidText throws on text that is not a GUID, which ends
            ' the save in the outer Catch.
            If UCase(Session("gs_DataProvider")) = "SQL" And cmbPaymenterm.SelectedValue.ToString <> "" Then
                l_strSql = l_strSql & ", TermID = '{" & ff_GuidText(cmbPaymenterm.SelectedValue.ToString) & "}'"
            ElseIf cmbPaymenterm.SelectedValue.ToString <> "" Then
                l_strSql = l_strSql & ", TermID = {" & ff_GuidText(cmbPaymenterm.SelectedValue.ToString) & "}"
            End If
            ' POID is fetched by PO number at save time, and single quotes in the number are
            ' doubled for the lookup query.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                l_strSql = l_strSql & " WHERE POID={guid {" & gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text), "'", "''") & "'", Session("cnGlobal")) & "}};"
            Else
                l_strSql = l_strSql & " WHERE POID='{" & gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text), "'", "''") & "'", Session("cnGlobal")) & "}';"
            End If
            l_CmdObj = New OleDbCommand(l_strSql, Session("cnGlobal"))
            l_CmdObj.ExecuteNonQuery()
            ' The saved date becomes the session date that later closing-date checks in update and
            ' delete compare against.
            Session("ls_PODate") = ff_PODate()
            ' The detail row is identified by the GUID in cell 1 of the selected grid row. Its
            ' ClientID is copied from the Project row of the chosen project, so it follows any
            ' project change.
            If Session("PODETAILMODE") = "EDIT" Then  'Updating the PodetailTable
                l_strSql = "UPDATE PurchaseOrderDetail SET "
                l_strSql = l_strSql & "ProjectID = '" & gf_CleanString(txtProjectIDajxForPoDet.Text) & "', "
                l_strSql = l_strSql & "ItemID = '" & gf_CleanString(txtItemIDajxForPoDet.Text) & "', "
                l_strSql = l_strSql & "ItemType = '" & IIf(chkdServiceOrExp.Checked = True, 1, 0) & "', "
                l_strSql = l_strSql & "Description = '" & gf_CleanString(TxtDescription.Text) & "', "
                l_strSql = l_strSql & "ClientID = '" & gf_ExecuteQueryScalar("select clientid from Project where projectid='" & Replace(txtProjectIDajxForPoDet.Text, "'", "''") & "'", Session("cnGlobal")) & "', "
                l_strSql = l_strSql & "Units = " & gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text)) & ", "
                l_strSql = l_strSql & "Rate = " & gf_ConvertNumToUSDecimal(gf_CleanString(txtrate.Text)) & " "
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_strSql = l_strSql & " WHERE PODetailID={guid {" & ff_GuidText(GridPODetail.SelectedItem.Cells(1).Text) & "}};"
                Else
                    l_strSql = l_strSql & " WHERE PODetailID='{" & ff_GuidText(GridPODetail.SelectedItem.Cells(1).Text) & "}';"
                End If
                l_CmdObj = New OleDbCommand(l_strSql, Session("cnGlobal"))
                l_CmdObj.ExecuteNonQuery()
            End If
            ' Logging errors are ignored, so the grid still rebinds and the status line is still
            ' set after a successful update.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Purchase Order", "Modify", IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))
            Catch ex As Exception
            End Try
            fp_BindGrid()
            Session("POIDGD") = ""
            Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript>window.status='Data Updated Successfully';</script>")
            Exit Sub
        Catch ex As Exception
        Finally
            l_strSql = Nothing
            l_strPONO = Nothing
            l_CmdObj = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Selects the first detail row before fp_ProcessSessionVariables runs, then sets EDIT mode so
    ''' a following fp_Update also writes to that row.
    ''' </summary>
    Public Sub fp_GetFirstRowOfGridPOdetail()
        GridPODetail.SelectedIndex = 0
        fp_ProcessSessionVariables()
        Session("PODETAILMODE") = "EDIT"
    End Sub

    ''' <summary>
    ''' The image button and the link both route to FP_Delete.
    ''' </summary>
    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        FP_Delete()
    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        FP_Delete()
    End Sub

    ''' <summary>
    ''' Deletes the selected detail row. When it is the only row, the whole purchase order goes
    ''' instead, guarded by the closing date. Nothing happens on an empty grid, and no selection
    ''' gives an alert.
    ''' </summary>
    Private Sub FP_Delete()
        Dim l_strSql As String = String.Empty
        Dim l_sic As Short = 0
        Dim l_cmd As OleDbCommand = Nothing
        If GridPODetail.Items.Count = 0 Then
            Exit Sub
        End If
        If (GridPODetail.SelectedIndex) = -1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('Select a Record to delete'); </script>")
            Exit Sub
        End If
        l_cmd = New OleDbCommand
        l_cmd.Connection = Session("cnGlobal")
        ' POID is resolved before the branch because only the last-row case deletes the header.
        Dim l_strPoId As String = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text), "'", "''") & "'", Session("cnGlobal"))
        If GridPODetail.Items.Count = 1 Then
            If Session("ls_PODate") <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('" & Session("PurchaseOrder_CustomLabel") & " with date prior to closing date cannot be deleted.'); </script>")
                Exit Sub
            End If
            l_strSql = "Delete from PurchaseOrder "
            ' On non-Jet providers the selected row's received and detail records are deleted
            ' before the header. On Jet only the header DELETE runs here.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                l_strSql = l_strSql & "WHERE POID={guid {" & l_strPoId & "}};"
            Else
                l_strSql = l_strSql & "WHERE POID='{" & l_strPoId & "}';"
                'Delete record from  PurchaseOrderReceived Table first.
                fp_DeletePoDetail(l_cmd)
            End If
            l_cmd.CommandText = l_strSql
            l_cmd.ExecuteNonQuery()
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Purchase Order", "Delete", IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))
            Catch ex As Exception
            End Try

            ' When ff_GetPreviousPONOs("") returns False, the page switches to new-PO mode: the
            ' entry box is shown and enabled, the list box hidden, and OprsnMode set to "new".
            If Not ff_GetPreviousPONOs("") Then
                TxtPONOAjx.Enabled = True
                TxtPONOAjx.Visible = True
                TxtBxAjxListPON.Visible = False
                Session("OprsnMode") = "new"
                fp_NewMode()
                Exit Sub
            End If
            GridPODetail.SelectedIndex = -1
        Else
            ' With other rows remaining, only the selected row is removed, the grid is rebound and
            ' the detail inputs reset. The selection is cleared because row positions change after
            ' the rebind.
            fp_DeletePoDetail(l_cmd)
            fp_BindGrid()
            fp_PODetailsNewMode()
            GridPODetail.SelectedIndex = -1
        End If
        Try
        Catch ex As Exception
        Finally
            l_cmd.Dispose()
            l_cmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reuses the caller's command and connection. Received records for the detail ID are deleted
    ''' first, then the detail row itself, both keyed on cell 1 of the selected grid row. An
    ''' exception stops at the failing statement and is not passed to the caller.
    ''' </summary>
    Private Sub fp_DeletePoDetail(ByRef l_Cmd As OleDbCommand)
        Try
            Dim l_strSql As String = "Delete from PurchaseOrderReceived  "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                l_strSql = l_strSql & "WHERE PODetailID={guid {" & ff_GuidText(GridPODetail.SelectedItem.Cells(1).Text) & "}};"
            Else
                l_strSql = l_strSql & "WHERE PODetailID='{" & ff_GuidText(GridPODetail.SelectedItem.Cells(1).Text) & "}';"
            End If
            l_Cmd.CommandText = l_strSql
            l_Cmd.ExecuteNonQuery()
            'Table PurchaseOrderReceived Ends here.
            l_strSql = "Delete from PurchaseOrderDetail "
            'Delete record from PurchaseOrderDetail
            If UCase(Session("gs_DataProvider")) = "JET" Then
                l_strSql = l_strSql & "WHERE PODetailID={guid {" & ff_GuidText(GridPODetail.SelectedItem.Cells(1).Text) & "}};"
            Else
                l_strSql = l_strSql & "WHERE PODetailID='{" & ff_GuidText(GridPODetail.SelectedItem.Cells(1).Text) & "}';"
            End If
            l_Cmd.CommandText = l_strSql
            l_Cmd.ExecuteNonQuery()
            'Table PurchaseOrderDetail Ends Here.
        Catch ex As Exception
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Returns the page to browse state. It stores the listed PO's POID in session, enables saving
    ''' according to giPurchaseOrder_AllowAddNew, disables update, cancel and delete, and resets the
    ''' detail inputs.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        Session("OprsnMode") = ""
        Session("POIDFromAjxList") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(TxtBxAjxListPON.Text, "'", "''") & "'", Session("cnGlobal")).ToString()
        cmdSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
        LnkSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        fp_PODetailsNewMode()
    End Sub

    ''' <summary>
    ''' Performs the same steps as cmdCancel_Click for the link control.
    ''' </summary>
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Session("OprsnMode") = ""
        Session("POIDFromAjxList") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(TxtBxAjxListPON.Text, "'", "''") & "'", Session("cnGlobal")).ToString()
        cmdSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
        LnkSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        fp_PODetailsNewMode()
    End Sub

    ''' <summary>
    ''' Loads the PO typed into the list box. A blank value alerts and stops. Otherwise the header
    ''' is filled, mode "D" is applied, saving follows the add-new setting, and update and the
    ''' active checkbox are disabled.
    ''' </summary>
    Protected Sub TxtBxAjxPON_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('PONumber cannot be left blank.'); </script>")
                Exit Sub
            End If
            fp_FillPurchaseOrder()
            fp_isAddNewMode("D")
            cmdSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
            LnkSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            ChkIsActive.Enabled = False
            ' For a client ship-to the text is already the client ID. For a contact ship-to the
            ' contact's client is looked up first. Either client's projects are then loaded for
            ' the detail entry.
            If cmbShipTo.SelectedIndex = 0 And txtShipToAjx.Text.Trim() <> "" Then
                fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim())
            ElseIf cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim() <> "" Then
                fp_FillProjectsForPoDetails(gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & Replace(txtShipToAjx.Text.Trim(), "'", "''") & "'", Session("cnGlobal")))
            End If
            fp_BindGrid()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The sort expression is kept in both the sortfield member and session. The direction flips on
    ''' every click, even when the field changes, and the grid rebinds only when it already has
    ''' rows.
    ''' </summary>
    Protected Sub GridPODetail_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridPODetail.SortCommand
        Try
            sortfield = e.SortExpression
            Session("sortfield_PODetail") = sortfield
            toggle = Not toggle
            If GridPODetail.Items.Count > 0 Then
                fp_BindGrid()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Constructing a Guid throws on text that is not a GUID, so this acts as a format check before
    ''' the value is placed in SQL. The input string is returned unchanged.
    ''' </summary>
    Private Shared Function ff_GuidText(ByVal value As String) As String
        Dim l_guid As New Guid(value)
        Return value
    End Function

    ''' <summary>
    ''' The value passed is matched against PODetailID in PurchaseOrderReceived. The result is 1
    ''' when any received rows exist, 0 when there are none, and -1 when the query or conversion
    ''' throws. Jet wraps the ID in braces, while other providers compare it as given.
    ''' </summary>
    Private Function fp_chkIfItemsReceived(ByVal POID As String) As Integer
        Dim l_StrSql As String
        Dim l_count As Integer
        Try
            If UCase(Session("gs_DataProvider")) = "JET" Then
                l_StrSql = "Select Count(*) from PurchaseOrderReceived where PODetailID='{" & Replace(POID, "'", "''") & "}'"
            Else
                l_StrSql = "Select Count(*) from PurchaseOrderReceived where PODetailID='" & Replace(POID, "'", "''") & "'"
            End If
            Dim l_Msg As String = ""
            l_count = gf_ExecuteQueryScalar(l_StrSql, Session("cnGlobal"))
            If l_count > 0 Then
                Return 1
            Else
                Return 0
            End If

        Catch ex As Exception
            Return -1
        End Try
    End Function

#End Region
End Class
