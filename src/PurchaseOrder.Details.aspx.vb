' Saves purchase orders and their detail lines through OleDb data adapters on a connection held in
' session, and drives the detail-entry panel of the page. FP_SavePOWithDetails checks the closing
' date, the PO number and the required fields. It then either inserts a new PurchaseOrder row with
' its first detail line (OprsnMode "new") or adds a detail line to an existing PO (PODETAILMODE
' "NEW"). Session keys such as OprsnMode, PODETAILMODE, POID and ls_PODate carry state between
' postbacks: the New buttons and grid selection set the modes, and fp_PODetailsNewMode resets the
' detail fields and re-arms PODETAILMODE after each save. Typing an item ID decides whether it is
' a service and fills the rate from the SFS or EFS lookups.
Imports System.Data.OleDb
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.Image
Imports System.Drawing


Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page
#Region "Class Scope Variables"
#End Region


#Region "Purchase Details"

    ''' <summary>
    ''' Checks run in a fixed order, and each failure exits after an alert: closing date, PO number,
    ''' required fields, then the save itself. The new-PO branch ends with Exit Sub, so one call
    ''' never runs both the PO insert and the add-detail branch.
    ''' </summary>
    Public Sub FP_SavePOWithDetails()
        Dim ls_Sql As String = String.Empty
        Dim ds_PO As New DataTable
        Dim ds_PoDetail As New DataTable
        Try

            'If the gridPOdetail.items.count >0 then user is trying to
            'save or update the records from grid.
            If Me.GridPODetail.Items.Count > 0 Then
                ' With grid rows present, the PO's stored date from Session ls_PODate is tested;
                ' with none, the date built from the dropdowns is used. The test is <=, so a PO
                ' dated on the closing date itself is rejected, not only earlier ones.
                If Session("ls_PODate") <= Session("gs_ClosingDate") Then
                    Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('" & Session("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                    Exit Sub
                End If
            Else
                'if gridPOdetail.items.count =0 then user is trying to
                'create new po record.
                If Me.GridPODetail.Items.Count = 0 And ff_PODate() <= Session("gs_ClosingDate") Then
                    Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('" & Session("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                    Exit Sub
                End If

            End If

            'PONumber is manadatory field. if it is left blank with text '' then do not save the record
            If Trim(IIf(Me.LnkBtnViewPO.Text = "Create New PO", Me.TxtBxAjxListPON.Text, Me.TxtPONOAjx.Text)) = "" Then
                ' The number tested comes from TxtBxAjxListPON when the link reads "Create New
                ' PO", otherwise from TxtPONOAjx; text that trims to empty stops the save and
                ' focuses whichever box is visible.
                Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('PONumber cannot be left blank.'); </script>")
                If Me.TxtBxAjxListPON.Visible Then
                    Me.TxtBxAjxListPON.Focus()
                Else
                    Me.TxtPONOAjx.Focus()
                End If
                Exit Sub

            End If

            'if PODetailmode is new then it means a new PO was created.
            'we should not check the rerquired fields because emtpy PO
            'will be created unless user enters the data in the detail record
            'and updates it.
            If Session("PODETAILMODE") <> "NEW" Then
                'check the required fields. 
                'check whether Vendorid ,shipTo,ProjectID,ItemID is entered.
                'call the function ff_requiredfieldsexists as this function is same as in clients.
                'Functionality is same. 
                If cmbShipTo.SelectedIndex = 3 Then
                    ' Ship-to index 3 needs no ship-to value, so the non-blank placeholder "Skip
                    ' It" is passed to get past the second-field check in ff_RequiredFieldsExists.
                    If ff_RequiredFieldsExists(TxtAjxVendor.Text, "Skip It", txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) = False Then
                        Exit Sub
                    End If
                Else
                    If ff_RequiredFieldsExists(TxtAjxVendor.Text, txtShipToAjx.Text, txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) = False Then
                        Exit Sub
                    End If
                End If

            End If


            ''''************NEW MODE*********************""""


            If Session("OprsnMode") = "new" Then
                'check the duplicate record 
                If ff_CheckDuplicatePONumber(TxtPONOAjx.Text.Trim) = True Then
                    ' ff_CheckDuplicatePONumber has already registered the alert, so here the box
                    ' is only cleared and focused for a new number.
                    Me.TxtPONOAjx.Text = ""
                    'If duplicate record exists
                    TxtPONOAjx.Focus()
                    Exit Sub
                End If

                'If PO record is not there then create a new record.
                'Since this function saves PO as well as PODetail record, 
                'save the PO record first and then call the procedure.
                'to save PODetail record.
                ls_Sql = "SELECT * FROM PurchaseOrder WHERE 1 = 2 ;"

                Dim da_PO As System.Data.OleDb.OleDbDataAdapter
                Dim cb_PO As System.Data.OleDb.OleDbCommandBuilder

                ' The query's WHERE 1 = 2 returns no rows, so Fill loads only the table's columns;
                ' the command builder derives the INSERT that Update later runs for the added row.
                da_PO = New System.Data.OleDb.OleDbDataAdapter(ls_Sql, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
                cb_PO = New System.Data.OleDb.OleDbCommandBuilder(da_PO)
                ' The new key is kept in Session POID so SavePODeatils can attach the first detail
                ' line to this PO.
                Dim cGuid As Guid = Guid.NewGuid

                da_PO.Fill(ds_PO)
                Dim dRow_PO As DataRow = ds_PO.NewRow()

                dRow_PO("POID") = cGuid
                Session("POID") = cGuid
                dRow_PO("PONumber") = Me.TxtPONOAjx.Text
                dRow_PO("PODate") = ff_PODate()
                ' Stored so later saves with grid rows test this saved date against the closing
                ' date instead of the dropdowns.
                Session("ls_PODate") = dRow_PO("PODate")
                dRow_PO("VendorID") = Me.TxtAjxVendor.Text

                ' The ship-to index picks which column gets txtShipToAjx: 0 writes ClientID, 1
                ' writes CliConID, 2 writes ProjectID, and the other two are set to empty. Index 3
                ' assigns none of the three.
                If cmbShipTo.SelectedIndex = 0 Then
                    dRow_PO("ClientID") = Me.txtShipToAjx.Text
                    dRow_PO("ProjectID") = ""
                    dRow_PO("CliConID") = ""
                End If

                If cmbShipTo.SelectedIndex = 1 Then
                    dRow_PO("ClientID") = ""
                    dRow_PO("ProjectID") = ""
                    dRow_PO("CliConID") = Me.txtShipToAjx.Text
                End If

                If cmbShipTo.SelectedIndex = 2 Then
                    dRow_PO("ClientID") = ""
                    dRow_PO("ProjectID") = Me.txtShipToAjx.Text
                    dRow_PO("CliConID") = ""
                End If

                If cmbShipTo.SelectedIndex = 3 Then
                End If
                ' The index itself is stored, so the same 0–3 meaning is needed to read the row
                ' back.
                dRow_PO("ShipToType") = Me.cmbShipTo.SelectedIndex
                dRow_PO("ShipToAddress") = gf_CleanString(txtShipAddress.Text)
                dRow_PO("POMemo") = gf_CleanString(TxtMemmo.Text.Trim)

                If cmbPaymenterm.SelectedValue.ToString() <> "" Then
                    dRow_PO("TermID") = cmbPaymenterm.SelectedValue.ToString()
                End If
                ' A checked box stores 0 and an unchecked box stores -1.
                dRow_PO("IsInActive") = IIf(Me.ChkIsActive.Checked = True, 0, -1)
                ' Local Now is converted to UTC through the current time zone before it is stored.
                dRow_PO("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                ds_PO.Rows.Add(dRow_PO)
                ' Update sends only the one added row, as an INSERT.
                da_PO.Update(ds_PO)
                'PO record saved


                'Reset the modes. 
                'set OprtnMode (Add or Edit) to blank,
                'PODeteailMode (Add or Edit) to NEW


                Session("OprsnMode") = ""
                ' Creating a PO also saves one detail line at once from the current detail fields,
                ' under the new POID.
                SavePODeatils(Session("POID"))

                fp_BindGrid()
                ' Run after the grid rebinds: it clears the detail fields and sets PODETAILMODE to
                ' "NEW", so the next save takes the add-detail branch below.
                fp_PODetailsNewMode()
                Session("POIDFromAjxList") = ""
                ' The log entry records the user and the PO number, read by the same box rule as
                ' the blank check.
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Purchase Order", "New", IIf(Me.LnkBtnViewPO.Text = "Create New PO", Me.TxtBxAjxListPON.Text, Me.TxtPONOAjx.Text))
                Exit Sub
            End If


            ''''************NEW MODE************NEW MODE*********************""""
            If Session("PODETAILMODE") = "NEW" Then
                ' Update permission is checked only on this add-detail path. A user without it
                ' gets an alert, and both save controls are disabled.
                If Session("giPurchaseOrder_AllowUpdate") = False Then
                    Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('You Do not have the permission to Update Current " & Session("PurchaseOrder_CustomLabel") & "'); </script>")
                    'Button updated /cmdsave disabled

                    cmdSave.Enabled = False
                    LnkSave.Enabled = False
                    'make mode to blank
                    Session("PODETAILMODE") = ""
                    ' fp_PODetailsNewMode sets PODETAILMODE back to "NEW" right after the line
                    ' above cleared it, so the mode ends as "NEW" with the fields reset.
                    fp_PODetailsNewMode()
                    Exit Sub

                End If

                'To save the record , check the required fields. 
                'check whether Vendorid ,shipTo,ProjectID,ItemID is entered.
                'call the function ff_requiredfieldsexists as this function is same as in clients.
                'Functionality is same. 
                If cmbShipTo.SelectedIndex = 3 Then
                    If ff_RequiredFieldsExists(TxtAjxVendor.Text, "Skip It", txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) = False Then
                        Exit Sub
                    End If
                Else
                    If ff_RequiredFieldsExists(TxtAjxVendor.Text, txtShipToAjx.Text, txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) = False Then
                        Exit Sub
                    End If
                End If

                ' Makes Session POID a string if it was never set; the detail row's POID below
                ' comes from the lookup, not from this key.
                If IsNothing(Session("POID")) Then
                    Session("POID") = ""
                End If
                ' The POID is looked up by PO number. Single quotes in the number are doubled so
                ' they stay inside the SQL literal, e.g. O'Neil becomes O''Neil.
                SavePODeatils(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & _
                         CStr(IIf(Me.LnkBtnViewPO.Text = "Create New PO", Me.TxtBxAjxListPON.Text, Me.TxtPONOAjx.Text)).Replace("'", "''") & "'", _
                         CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection)))
                'after saving the record , clear the PODETAILMODE
                Session("PODETAILMODE") = ""
                ' The grid rebinds to show the new line, then the fields reset for the next one.
                fp_BindGrid()
                fp_PODetailsNewMode()
            End If



        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Counts PurchaseOrder rows with the trimmed number. OleDb binds ? by position, so the
    ''' parameter name does not matter. A count above zero registers the alert and returns True. If
    ''' the query throws, no value is returned explicitly, and the function yields False.
    ''' </summary>
    Private Function ff_CheckDuplicatePONumber(ByVal NewPONumber As String) As Boolean
        Dim cnl_This As OleDb.OleDbConnection
        cnl_This = Session("cnGlobal")
        Dim com As OleDbCommand = New OleDbCommand("SELECT Count(*) FROM PurchaseOrder WHERE PONumber=?", cnl_This)
        com.Parameters.AddWithValue("@PONumber", Trim(NewPONumber))
        Try
            Select Case com.ExecuteScalar
                ' Is > 0 compares the scalar count returned by the query.
                Case Is > 0
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('PONumber already exists.' ); </script>")
                    Return True
                Case Else
                    Return False
            End Select
        Catch ex As Exception

        Finally
            com.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' If any dropdown still shows its placeholder (MM, DD, YYYY) or is blank, all three parts come
    ''' from today. Month "MM" with a chosen day and year gives today's full date, not a mix. The
    ''' parts are kept in session, then passed to gf_ConvertDateToString, and its result is returned
    ''' as a Date.
    ''' </summary>
    Public Function ff_PODate() As Date
        Dim ls_PODate As Date

        If Me.cmbMonth.SelectedItem.Text = "MM" Or Me.cmbDay.SelectedItem.Text = "DD" Or Me.cmbYear.SelectedItem.Text = "YYYY" Or _
          Me.cmbMonth.SelectedItem.Text = "" Or Me.cmbDay.SelectedItem.Text = "" Or Me.cmbYear.SelectedItem.Text = "" Then

            Session("PODateDay") = Today.Day
            Session("PODateMonth") = Today.Month
            Session("PODateYear") = Today.Year
        Else

            Session("PODateDay") = Me.cmbDay.SelectedValue
            Session("PODateMonth") = Me.cmbMonth.SelectedValue
            Session("PODateYear") = Me.cmbYear.SelectedValue
        End If

        ls_PODate = gf_ConvertDateToString(Session("PODateDay"), Session("PODateMonth"), Session("PODateYear"))

        Return ls_PODate
    End Function


    ''' <summary>
    ''' Each argument is trimmed before the test. On any blank one, the alert names the ship-to
    ''' label with its colon removed, and focus goes to the first blank field in the order vendor,
    ''' ship-to, project, item. With the vendor filled and both ship-to and project blank, ship-to
    ''' gets focus.
    ''' </summary>
    Private Function ff_RequiredFieldsExists(Optional ByVal Fld1 As String = "", Optional ByVal Fld2 As String = "", Optional ByVal Fld3 As String = "", Optional ByVal Fld4 As String = "") As Boolean
        If Trim(Fld1) = "" Or Trim(Fld2) = "" Or Trim(Fld3) = "" Or Trim(Fld4) = "" Then


            Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('VendorID , " & Me.lblShipTo.Text.Trim.Replace(":", "") & " ,ProjectID ,and ItemID are required fields and cannot be left blank.'); </script>")

            If Trim(Fld1) = "" Then
                Me.TxtAjxVendor.Focus()
            ElseIf Trim(Fld2) = "" Then
                Me.txtShipToAjx.Focus()
            ElseIf Trim(Fld3) = "" Then
                Me.txtProjectIDajxForPoDet.Focus()
            ElseIf Trim(Fld4) = "" Then
                Me.txtItemIDajxForPoDet.Focus()
            End If

            ff_RequiredFieldsExists = False
        Else
            ff_RequiredFieldsExists = True
        End If
    End Function

    ''' <summary>
    ''' Inserts one PurchaseOrderDetail row under the given POID with a fresh PODetailID, using the
    ''' same schema-only fill and command builder as the PO insert. ItemType is 1 for a service and
    ''' 0 otherwise.
    ''' </summary>
    Public Sub SavePODeatils(ByVal POID As Object)
        Dim ds_PoDetail As New DataTable

        Dim da_POD As System.Data.OleDb.OleDbDataAdapter
        Dim cb_POD As System.Data.OleDb.OleDbCommandBuilder

        da_POD = New System.Data.OleDb.OleDbDataAdapter("select * from PurchaseOrderDetail where 1=2", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
        cb_POD = New System.Data.OleDb.OleDbCommandBuilder(da_POD)
        da_POD.Fill(ds_PoDetail)
        Dim dRow_POD As DataRow = ds_PoDetail.NewRow()
        Dim cGuidPODetID As Guid = Guid.NewGuid
        dRow_POD("POID") = POID
        dRow_POD("PODetailID") = cGuidPODetID
        dRow_POD("ItemID") = Me.txtItemIDajxForPoDet.Text
        dRow_POD("ItemType") = IIf(Me.chkdServiceOrExp.Checked = True, 1, 0)
        dRow_POD("Description") = Me.TxtDescription.Text.Trim
        dRow_POD("ProjectID") = Me.txtProjectIDajxForPoDet.Text
        ' ClientID comes from the Project row of the entered project ID, not from the ship-to
        ' choice.
        dRow_POD("ClientID") = gf_ExecuteQueryScalar("select clientid from Project where projectid='" & Me.txtProjectIDajxForPoDet.Text.Replace("'", "''") & "'", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
        ' CDbl throws on blank or non-numeric text, which ends the save before the row is added.
        dRow_POD("Units") = CDbl(Me.txtUnits.Text)
        dRow_POD("Rate") = CDbl(Me.txtrate.Text)

        ds_PoDetail.Rows.Add(dRow_POD)
        da_POD.Update(ds_PoDetail)

    End Sub


    ''' <summary>
    ''' Defaults of units 1, rate 0 and amount 0 mean a fresh line totals 1 × 0 = 0. The PO number
    ''' and active box are locked while lines are added. Clone follows the add-new permission.
    ''' </summary>
    Public Sub fp_PODetailsNewMode()
        Session("PODETAILMODE") = "NEW"
        Me.txtProjectIDajxForPoDet.Text = ""
        Me.txtrate.Text = "0"
        Me.txtUnits.Text = "1"
        Me.txtItemIDajxForPoDet.Text = ""
        Me.TxtDescription.Text = ""
        Me.txtAmount.Text = "0"
        Me.chkdServiceOrExp.Checked = False
        Me.txtProjectIDajxForPoDet.Focus()
        Me.TxtPONOAjx.Enabled = False
        Me.ChkIsActive.Enabled = False


        Me.CmdClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
        Me.LnkClone.Enabled = Session("giPurchaseOrder_AllowAddNew")

    End Sub

#End Region

#Region "PODeatils"
    Protected Sub txtItemIDajxForPoDet_TextChanged(sender As Object, e As EventArgs) Handles txtItemIDajxForPoDet.TextChanged
        ' A typed item is a service when it is an activity and not an expense (an ID in both is an
        ' expense), the rule by which the vendor bill tells them apart.
        Using lcmd As New OleDbCommand("SELECT COUNT(*) FROM Activity WHERE ActivityID = ? AND NOT EXISTS (SELECT ExpID FROM Expense WHERE ExpID = ?)", CType(Session("cnGlobal"), OleDbConnection))
            ' Both placeholders are positional, so the same trimmed ID is added twice: first for
            ' ActivityID, then for ExpID.
            lcmd.Parameters.AddWithValue("?", txtItemIDajxForPoDet.Text.Trim)
            lcmd.Parameters.AddWithValue("?", txtItemIDajxForPoDet.Text.Trim)
            chkdServiceOrExp.Checked = (CInt(lcmd.ExecuteScalar()) > 0)
        End Using
        ' Rates are looked up only once both project and item are filled, since the lookups use
        ' both together with the vendor.
        If Not txtProjectIDajxForPoDet.Text.Trim = "" And Not txtItemIDajxForPoDet.Text.Trim = "" Then
            fp_HandleSFS_EFSRates()
            TxtDescription.Focus()
        End If
    End Sub

    ''' <summary>
    ''' A service (checked box) is priced through fp_getRatesfromSFS; anything else goes through
    ''' fp_getRatesfromEFS. In either case the vendor rate in its ByRef output is written to
    ''' txtrate, whatever the lookup returns. The amount is then units × rate: 3 units at 12.5 gives
    ''' 37.5.
    ''' </summary>
    Private Sub fp_HandleSFS_EFSRates()
        Dim lb_RecstoUpdate As Boolean = False
        Dim ld_ClientRate As Double
        Dim ld_VendorRate As Double
        Dim lb_RecstoUpdateEFS As Boolean = False
        Dim ld_Rate2 As Double
        Dim ld_Rate3 As Double
        Dim ld_Rate4 As Double
        Dim ld_EFSClientRate As Double
        Dim li_EnteredBy As Integer


        'If it is Service Order or Service Invoice then call the fp_getRatesfromSFS function to get the rates from sfs table
        If Me.chkdServiceOrExp.Checked Then
            lb_RecstoUpdate = fp_getRatesfromSFS(Me.txtProjectIDajxForPoDet.Text, Me.TxtAjxVendor.Text, Me.txtItemIDajxForPoDet.Text, ld_ClientRate, ld_VendorRate)
            If lb_RecstoUpdate Then
                Me.txtrate.Text = ld_VendorRate
            Else
                Me.txtrate.Text = ld_VendorRate
            End If
        Else
            'If not then call the fp_getRatesfromEFS function to get rates from EFS table
            lb_RecstoUpdateEFS = fp_getRatesfromEFS(Me.txtProjectIDajxForPoDet.Text, Me.TxtAjxVendor.Text, Me.txtItemIDajxForPoDet.Text, _
                                                            ld_ClientRate, ld_VendorRate, ld_Rate2, ld_Rate3, ld_Rate4, ld_EFSClientRate, li_EnteredBy)
            If lb_RecstoUpdateEFS Then
                Me.txtrate.Text = ld_VendorRate
            Else
                Me.txtrate.Text = ld_VendorRate
            End If
        End If
        Me.txtAmount.Text = CDbl(Me.txtUnits.Text) * CDbl(Me.txtrate.Text)
    End Sub

    Protected Sub GridPODetail_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles GridPODetail.ItemDataBound
        Try
            If e.Item.ItemType = ListItemType.Item Or _
                  ListItemType.EditItem Or _
                  e.Item.ItemType = ListItemType.AlternatingItem Then
                If Not IsNothing(e.Item.Cells(10).Text.Trim) Then
                    ' Column 10 is formatted as currency with Session No_Decimals digits, e.g.
                    ' 1234.5 with 2 gives two places in the current culture's format. The column
                    ' is found by position, so reordering grid columns moves this onto another
                    ' cell.
                    e.Item.Cells(10).Text = FormatCurrency(e.Item.Cells(10).Text.Trim, CInt(Session("No_Decimals")))
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Selecting a row loads that line for editing and marks PODETAILMODE "EDIT". Cancel and the
    ''' active box are enabled.
    ''' </summary>
    Protected Sub GridPODetail_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GridPODetail.SelectedIndexChanged
        Me.cmdCancel.Enabled = True
        Me.lnkCancel.Enabled = True
        Me.ChkIsActive.Enabled = True
        fp_ProcessSessionVariables()

        Session("PODETAILMODE") = "EDIT"
        FP_SET_DETAILSPANEL()
    End Sub
    ''' <summary>
    ''' Clears the detail fields and disables Save. Update and Delete are enabled from the
    ''' permission flags. The line whose PODetailID is in the selected row is then read back into
    ''' the fields. The reader is closed in the body and again, if still open, in Finally.
    ''' </summary>
    Public Sub fp_ProcessSessionVariables()
        Me.txtItemIDajxForPoDet.Text = ""
        Me.chkdServiceOrExp.Checked = False
        Me.TxtDescription.Text = ""
        Me.txtItemIDajxForPoDet.Text = ""
        Me.txtUnits.Text = ""
        Me.txtrate.Text = ""

        Me.cmdSave.Enabled = False
        Me.LnkSave.Enabled = False

        Me.cmdUpdate.Enabled = Session("giPurchaseOrder_AllowUpdate")
        Me.lnkUpdate.Enabled = Session("giPurchaseOrder_AllowUpdate")
        Me.cmdDelete.Enabled = Session("giPurchaseOrder_AllowDelete")
        Me.lnkDelete.Enabled = Session("giPurchaseOrder_AllowDelete")
        Me.TxtPONOAjx.Enabled = False

        Dim dtrGeneric As System.Data.OleDb.OleDbDataReader = Nothing
        Dim comGeneric As System.Data.OleDb.OleDbCommand = Nothing

        Dim ls_Sql As String = String.Empty
        Dim lsFilter As String = String.Empty
        Dim lsFldToBeChecked As String = String.Empty
        Dim lsTblName As String = String.Empty


        Try

            ls_Sql = "SELECT * FROM PurchaseOrderDetail WHERE PODetailID = ?;"
            comGeneric = New System.Data.OleDb.OleDbCommand(ls_Sql, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
            ' Cell 1 of the selected grid row is taken as the PODetailID key.
            comGeneric.Parameters.AddWithValue("@PODetailID", Me.GridPODetail.SelectedItem.Cells(1).Text.Trim)
            dtrGeneric = comGeneric.ExecuteReader
            While dtrGeneric.Read
                Session("ClientMode22") = "Edit"
                Me.txtItemIDajxForPoDet.Text = dtrGeneric.Item("ItemID")
                ' The stored ItemType converts to Boolean, so 1 checks the box and 0 clears it,
                ' matching what SavePODeatils writes.
                Me.chkdServiceOrExp.Checked = dtrGeneric.Item("ItemType")
                Me.TxtDescription.Text = dtrGeneric.Item("Description")
                Me.txtProjectIDajxForPoDet.Text = dtrGeneric.Item("ProjectID")
                Me.txtUnits.Text = dtrGeneric.Item("Units")
                Me.txtrate.Text = dtrGeneric.Item("Rate")
                ' The amount is recomputed from the loaded units and rate, since it is not a
                ' column that is read.
                Me.txtAmount.Text = CDbl(Me.txtUnits.Text) * CDbl(Me.txtrate.Text)
            End While
            dtrGeneric.Close()
            dtrGeneric = Nothing

        Catch ex As Exception

        Finally
            If Not dtrGeneric Is Nothing Then
                dtrGeneric.Close()
                dtrGeneric = Nothing
            End If

            comGeneric = Nothing
            ls_Sql = Nothing
            lsFilter = Nothing
            lsFldToBeChecked = Nothing
            lsTblName = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Shows the editable PO-number box in place of the list box, then sets OprsnMode "new" after
    ''' fp_NewMode, so the next save takes the new-PO branch.
    ''' </summary>
    Protected Sub cmdNew_Click(sender As Object, e As ImageClickEventArgs) Handles cmdNew.Click
        Me.CmdClone.Enabled = False
        Me.LnkClone.Enabled = False
        Me.TxtPONOAjx.Enabled = True
        Me.TxtPONOAjx.Visible = True
        Me.TxtBxAjxListPON.Visible = False
        fp_NewMode()
        Session("OprsnMode") = "new"
    End Sub
    ''' <summary>
    ''' Does the same steps as cmdNew_Click for the link form of the New control.
    ''' </summary>
    Protected Sub LnkNewRecord_Click(sender As Object, e As EventArgs) Handles LnkNewRecord.Click
        Me.CmdClone.Enabled = False
        Me.LnkClone.Enabled = False
        Me.TxtPONOAjx.Enabled = True
        Me.TxtPONOAjx.Visible = True
        Me.TxtBxAjxListPON.Visible = False
        fp_NewMode()
        Session("OprsnMode") = "new"
    End Sub

    ''' <summary>
    ''' The image button and the link below both route to fp_Update.
    ''' </summary>
    Protected Sub cmdUpdate_Click(sender As Object, e As ImageClickEventArgs) Handles cmdUpdate.Click
        fp_Update()
    End Sub
    Protected Sub lnkUpdate_Click(sender As Object, e As EventArgs) Handles lnkUpdate.Click
        fp_Update()
    End Sub

#End Region

End Class
