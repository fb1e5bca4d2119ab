' Runs the purchase-order page's load-and-browse flow and routes both save controls to one save
' routine. LnkBtnView_Click switches between browsing existing orders and new mode through
' ff_GetPreviousPONOs. That function fills the PO-number dropdown, loads one order into the header
' fields with fp_FillPurchaseOrder, caches the PO list, and caches the client's project list with
' fp_FillProjectsForPoDetails. Lookup tables are kept in Session under fixed keys
' ("cProjectTableAjaxForPoDetails", "POIDTableAjax"), and the loaded order's POID is kept in
' "POIDFromAjxList". The cmbShipTo index (0 client, 1 client contact, 2 project, 3 custom address)
' decides which ID the ship-to box holds, how it is labelled, and which client the project list is
' filtered by.
Imports System.Data.OleDb
Imports System.Math
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "ProjectCode"
    ''' <summary>
    ''' Builds the project query in lsTemp, a variable declared outside this method, and stores the
    ''' result in Session. It also rewires the list button's client-side script. With an empty
    ''' sClientID every active project is listed; otherwise only that client's active projects are
    ''' listed.
    ''' </summary>
    Private Sub fp_FillProjectsForPoDetails(ByVal sClientID As String)
        'Fill Project Table from Database
        Dim lsFltr As String = String.Empty
        If sClientID.Trim = String.Empty Then
            ' SQL Server needs + and coalesce to join the ID and name, while the other provider
            ' uses &. Each row reads like "P100 |. Name".
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
            End If
            lsTemp += " FROM Project "
            ' The employee-control join applies only when the skip flag is off, security is on and
            ' the user is not SUPERVISOR. It then limits projects to those listed for the current
            ' user with ControlType 1. Single quotes in the user ID are doubled before being
            ' placed in the literal.
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                lsTemp += " ON Project.ProjectID = EC.ControlID "
            End If
            lsTemp += " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

            lsFltr = GeneralProcedures.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", String.Empty, True, UCase(Session("gs_UserID")))
            ' A trailing comma is trimmed from the saved filter list, so "'A','B'," becomes
            ' "'A','B'" and yields "AND ProjectID IN('A','B')".
            If lsFltr.EndsWith(",") Then
                lsFltr = lsFltr.Substring(0, lsFltr.Length - 1)
            End If
            If chkFilters.Checked And lsFltr <> "" Then
                lsTemp = lsTemp & "AND ProjectID IN(" & lsFltr & ") "
            End If

            lsTemp += " ORDER BY ProjectID;"
            ' The flts query flag sent to the list window follows chkFilters. The script also sets
            ' HiddencDoPostBackProject to 1 after opening the window.
            If chkFilters.Checked Then
                ImgListprojectForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=True&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")
            Else
                ImgListprojectForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")
            End If
            ImgListprojectForPoDet.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgListprojectForPoDet.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        Else
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsTemp = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') as ID "
            Else
                lsTemp = "SELECT ProjectID & "" |. "" & ProjectName as ID "
            End If
            lsTemp += " FROM Project "
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                lsTemp += " ON Project.ProjectID = EC.ControlID "
            End If
            lsTemp = lsTemp & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') and ClientID='" & sClientID.Replace("'", "''") & "' "

            lsFltr = GeneralProcedures.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", String.Empty, True, UCase(Session("gs_UserID")))
            If lsFltr.EndsWith(",") Then
                lsFltr = lsFltr.Substring(0, lsFltr.Length - 1)
            End If
            If chkFilters.Checked And lsFltr <> "" Then
                lsTemp = lsTemp & "AND ProjectID IN(" & lsFltr & "); "
            End If

            ' The client ID is URL-encoded so it is a valid query value, then JavaScript-escaped
            ' because it sits inside a single-quoted string in the onclick attribute. The
            ' encodings are applied in that order.
            Dim lsClientIDArg As String = System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(sClientID))
            If chkFilters.Checked Then
                ImgListprojectForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=True&CLPS=True&ClntID=" & lsClientIDArg & "&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")
            Else
                ImgListprojectForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=False&CLPS=True&ClntID=" & lsClientIDArg & "&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")
            End If
            ImgListprojectForPoDet.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgListprojectForPoDet.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        End If
        ' Query failures are swallowed, so the session table keeps its previous value. Clearing dt
        ' afterwards only drops this class's reference; the session still holds the table.
        Try
            dt = GeneralProcedures.gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsTemp, CommandType.Text, 10, Session("MaximumRecords"), True)
            Session("cProjectTableAjaxForPoDetails") = dt
        Catch Ex As Exception
        Finally
            dt = Nothing
        End Try
    End Sub
#End Region

#Region "Old Variables"
#End Region

    ''' <summary>
    ''' A new ship-to type invalidates any ID, address and memo already entered, so they are cleared
    ''' and the ID box is re-enabled before the label is reset.
    ''' </summary>
    Protected Sub cmbShipTo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbShipTo.SelectedIndexChanged
        txtShipAddress.Text = ""
        TxtMemmo.Text = ""
        txtShipToAjx.Text = ""
        txtShipToAjx.Enabled = True
        fp_ToggleShipToLabelText()
        Session("SetShipToAddrs_AjxAttribs") = True
        FP_SET_DETAILSPANEL()
    End Sub

    ''' <summary>
    ''' Index 3 (custom address) disables the ID box and hides its list button. Indexes 0 to 2 show
    ''' the list button and take their label from session custom labels.
    ''' </summary>
    Public Sub fp_ToggleShipToLabelText()

        ImgListShipToAddress.Visible = True
        If cmbShipTo.SelectedIndex = 0 Then
            lblShipTo.Text = Session("Client_CustomLabel") & ":"
        ElseIf cmbShipTo.SelectedIndex = 1 Then
            lblShipTo.Text = Session("ClientCon_CustomLabel") & ":"
        ElseIf cmbShipTo.SelectedIndex = 2 Then
            lblShipTo.Text = Session("gs_Project_CusLabels_0") & ":"
        ElseIf cmbShipTo.SelectedIndex = 3 Then
            lblShipTo.Text = "Custom Address"
            txtShipToAjx.Enabled = False
            ImgListShipToAddress.Visible = False
        End If

    End Sub

    Protected Sub LnkBtnView_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkBtnViewPO.Click
        ' The link caption doubles as the mode switch, so the compared text must match the caption
        ' exactly.
        If LnkBtnViewPO.Text = "View Previous POs" Then
            ' False means there was no order to show or loading failed, so the page falls back to
            ' new-order mode.
            If Me.ff_GetPreviousPONOs = False Then
                TxtPONOAjx.Enabled = True
                TxtPONOAjx.Visible = True
                TxtBxAjxListPON.Visible = False
                Session("OprsnMode") = "new"
                fp_NewMode()
            Else
                fp_ToggleShipToLabelText()
                Session("OprsnMode") = ""
                ' In browse mode only saving as new and cloning are allowed, both gated by the
                ' add-new permission. Update stays disabled.
                cmdSave.Enabled = CBool(Session("giPurchaseOrder_AllowAddNew"))
                LnkSave.Enabled = CBool(Session("giPurchaseOrder_AllowAddNew"))
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                CmdClone.Enabled = CBool(Session("giPurchaseOrder_AllowAddNew"))
                LnkClone.Enabled = CBool(Session("giPurchaseOrder_AllowAddNew"))
                ChkIsActive.Enabled = False
                FP_SET_DETAILSPANEL()
                ' This calls the row handler directly, as if the user had picked the first detail
                ' row. Because sender and e are passed as Nothing, that handler must not rely on
                ' them.
                If GridPODetail.Items.Count > 0 Then
                    GridPODetail.SelectedIndex = 0
                    Me.GridPODetail_SelectedIndexChanged(Nothing, Nothing)
                End If
            End If
        Else
            TxtPONOAjx.Enabled = True
            TxtPONOAjx.Visible = True
            TxtBxAjxListPON.Visible = False
            Session("OprsnMode") = "new"
            fp_NewMode()
        End If
    End Sub

    ''' <summary>
    ''' oPONumber, when given, picks the order to load. Otherwise a PO number is queried only if the
    ''' dropdown has a selection. The function returns False when neither source applies, or on any
    ''' exception.
    ''' </summary>
    Public Function ff_GetPreviousPONOs(Optional ByVal oPONumber As String = "") As Boolean
        Try

            TxtAjxVendor.Text = ""
            txtShipToAjx.Text = ""
            txtShipAddress.Text = ""
            TxtMemmo.Text = ""
            TxtPONOAjx.Text = ""
            ' Header fields and the detail grid are emptied before the new order loads, so nothing
            ' from the previous order remains if loading stops early.
            GridPODetail.DataSource = ""
            GridPODetail.DataBind()
            fp_isAddNewMode("D")
            TxtPONOAjx.Visible = False
            TxtBxAjxListPON.Visible = True
            fp_FillPONoDD()
            If Not oPONumber = "" Then
                TxtBxAjxListPON.Text = oPONumber
            ElseIf Not DDPONo.SelectedValue = "" Then
                TxtBxAjxListPON.Text = gf_ExecuteQueryScalar("select top 1 PONumber from PurchaseOrder ", CType(Session("cnGlobal"), OleDbConnection)).ToString
            Else
                Return False
            End If
            fp_FillPurchaseOrder()
            fp_FillPOAjaxDD()

            ' For ship-to type 0 the ship-to ID is itself the client ID. For type 1 the client is
            ' looked up from the contact. Types 2 and 3 leave the cached project list unchanged.
            If cmbShipTo.SelectedIndex = 0 And txtShipToAjx.Text.Trim <> "" Then
                fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim)
            ElseIf cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim <> "" Then
                fp_FillProjectsForPoDetails(gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)))
            End If
        Catch Ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Sub fp_FillPOAjaxDD()
        Dim sTemp As String
        Try
            sTemp = "SELECT PONumber + ' |. ' + VendorID as ID FROM PurchaseOrder order by PONumber "
            Dim dtPOID As DataTable
            dtPOID = GeneralProcedures.gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), sTemp, 1, 50, 1000, True)
            Session("POIDTableAjax") = dtPOID
        Catch ex As Exception

        Finally

        End Try

    End Sub


    Public Sub fp_ClearPurchaseOrder()
        TxtAjxVendor.Text = ""
        cmbShipTo.SelectedIndex = 0
        txtShipToAjx.Text = ""
        txtShipAddress.Text = ""
    End Sub


    ''' <summary>
    ''' Resolves the POID from the PO number typed in the list box, stores it in Session, then reads
    ''' that order's row into the header controls.
    ''' </summary>
    Public Sub fp_FillPurchaseOrder()
        'Clear Existing Fields and Load Information from Data Base
        fp_ClearPurchaseOrder()
        Dim dr As OleDbDataReader = Nothing
        Dim dCmd As OleDbCommand = Nothing
        Dim sCmdText As String = String.Empty
        Dim lsTemp As String = String.Empty
        Dim lsTemp1 As String = String.Empty
        Dim lsTemp2 As String = String.Empty
        Dim sPOMemo As String = ""
        Try
            Session("POIDFromAjxList") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & TxtBxAjxListPON.Text.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)).ToString
            ' Jet's {guid {...}} literal is used by default, and SQL Server gets the braced GUID
            ' as a quoted string instead.
            sCmdText = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & Session("POIDFromAjxList") & "}};"
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sCmdText = "SELECT * FROM PurchaseOrder WHERE POID = '{" & Session("POIDFromAjxList") & "}';"
            End If
            dCmd = New OleDbCommand(sCmdText, CType(Session("cnGlobal"), OleDbConnection))
            dr = dCmd.ExecuteReader()
            While dr.Read = True
                TxtAjxVendor.Text = dr("VendorID")
                TxtAjxVendor.ReadOnly = True
                ' The stored ShipToType is used directly as the combo index, so it must fall
                ' within the combo's item range or the assignment throws and the grid is cleared.
                cmbShipTo.SelectedIndex = CType(dr("ShipToType"), Integer)
                txtShipAddress.Text = dr("ShipToAddress")
                ' Appending "" turns a DBNull memo into an empty string. Only a non-empty memo
                ' goes through the CRTF2Text conversion.
                sPOMemo = dr("POMemo") & ""
                If sPOMemo <> "" Then
                    sPOMemo = GeneralProcedures.CRTF2Text(sPOMemo)
                End If
                TxtMemmo.Text = sPOMemo
                ' A null PODate resets the three date combos to their DD/MM/YYYY placeholder
                ' values. A present date is also stored in Session("ls_PODate").
                If IsDBNull(dr("PODate")) = False Then
                    Dim lDateTmp As DateTime = CDate(dr("PODate"))
                    Session("ls_PODate") = lDateTmp
                    cmbDay.SelectedValue = lDateTmp.Day
                    cmbMonth.SelectedValue = lDateTmp.Month
                    GeneralProcedures.gf_HandleMissingComboItem(cmbYear, lDateTmp.Year.ToString)
                Else
                    cmbDay.SelectedValue = "DD"
                    cmbMonth.SelectedValue = "MM"
                    cmbYear.SelectedValue = "YYYY"
                End If
                If cmbShipTo.SelectedIndex = 0 Then
                    txtShipToAjx.Text = dr("ClientID")
                ElseIf cmbShipTo.SelectedIndex = 1 Then
                    txtShipToAjx.Text = dr("CliConID")
                ElseIf cmbShipTo.SelectedIndex = 2 Then
                    txtShipToAjx.Text = dr("ProjectID")
                ElseIf cmbShipTo.SelectedIndex = 4 Then
                End If
                If IsDBNull(dr("IsInActive")) = False Then
                    ' The checkbox is left unchecked when IsInActive is -1, which is how Jet
                    ' stores True, and checked for any other non-null value.
                    ChkIsActive.Checked = IIf(dr("IsInActive") = (-1), False, True)
                Else
                    ChkIsActive.Checked = False
                End If
                cmbPaymenterm.SelectedValue = IIf(IsDBNull(dr("TermID")) = True, "", dr("TermID").ToString)
            End While
            ' The mode flags are set only after the header has loaded, and the detail grid is then
            ' bound through fp_BindGrid.
            Session("POMODE") = "EDIT"
            Session("PODETAILMODE") = "NEW"
            fp_BindGrid()
            dr.Close()
            dr = Nothing
        Catch ex As Exception
            GridPODetail.DataSource = ""
            GridPODetail.DataBind()
        Finally
            If Not dr Is Nothing Then
                dr.Close()
                dr = Nothing
            End If
            dCmd = Nothing
            sCmdText = Nothing
            lsTemp = Nothing
            lsTemp1 = Nothing
            lsTemp2 = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Binds every order to DDPONo, showing PONumber with POID as the value. Fill errors are
    ''' swallowed, so the dropdown keeps its previous items.
    ''' </summary>
    Public Sub fp_FillPONoDD()
        'Loads the Data From the Tables To the Combo boxes
        Dim lb_ValueChange As Boolean = True
        Dim dt As New DataTable
        Dim sSQLTerms As String
        Dim da As OleDb.OleDbDataAdapter
        Try
            sSQLTerms = "SELECT POID,PONumber FROM PurchaseOrder order by PONumber;"
            da = New OleDb.OleDbDataAdapter(sSQLTerms, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If dt IsNot Nothing Then
                dt.Rows.Clear()
            End If
            da.Fill(dt)
            With DDPONo
                .DataTextField = "PONumber"
                .DataValueField = "POID"
                .DataSource = Nothing
                .DataSource = dt
                .DataBind()
                .Enabled = True
            End With
        Catch Ex As Exception
        Finally
            da.Dispose()
        End Try
    End Sub

#Region "Save Details"
    ''' <summary>
    ''' Both the image button and the link call the same routine, so save behaviour changes in one
    ''' place.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        FP_SavePOWithDetails()
    End Sub

    Protected Sub LnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkSave.Click
        FP_SavePOWithDetails()
    End Sub

#End Region

End Class
