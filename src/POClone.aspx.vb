' Clones an existing purchase order into a new one. On the first request the page fills the
' ship-to, terms and date lists and proposes the next unused PO number. It also stores the
' autocomplete tables in Session, where client-side GetItems reads them by key. When a PO number
' arrives in the query string, the page also preloads that order. The ship-to index (0 client, 1
' client contact, 2 project, 3 custom) drives the label, the autocomplete source, the address
' lookup and which ID column is saved. Saving copies the source PurchaseOrder row and its
' PurchaseOrderDetail rows under a new GUID, then closes the window and refreshes its opener.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Partial Class PurchaseOrder_POClone
    Inherits System.Web.UI.Page
    Dim dtPoDet As DataTable
    ''' <summary>
    ''' Shared buffer for the list queries built in fp_SetAjaxAttributes and
    ''' fp_FillProjectsForPoDetails; each assigns it from scratch before appending, so nothing
    ''' carries over between calls.
    ''' </summary>
    Dim lsTemp As String
    ''' <summary>
    ''' Receives each list table before it is put into Session; funFillTerms declares a local dt
    ''' that hides this field.
    ''' </summary>
    Private dt As DataTable
    ''' <summary>
    ''' Typed Object so ff_getPONum can hold either the raw settings value or the incremented
    ''' integer in it.
    ''' </summary>
    Dim OldPNum As Object
    Dim msg As String = ""
    ''' <summary>
    ''' Setup runs only on the first request; on postbacks the controls keep their state through
    ''' view state and the event handlers take over.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Page.Title = Session("PurchaseOrder_CustomLabel") & " Clone"
            ' The ship-to rows must exist before fp_SetAjaxAttributes and fp_SetCustomLabels,
            ' because both read cmbShipTo.SelectedIndex.
            fp_fillCombos()
            Call funFillTerms()
            Call fp_FillPOAjaxDD()
            Call fp_SetAjaxAttributes()
            ' Only a proposal; fp_CreateClone still rejects the number if another order takes it
            ' before saving.
            TxtPONO.Text = ff_getPONum()
            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)
            ' Assigning SelectedValue requires the day, month and year lists to already contain
            ' today's values, or the list control throws.
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            cmbYear.SelectedValue = Today.Year
            Call fp_ControlAttributes()
            Call fp_SetCustomLabels()
            ' Runs after the defaults so the loaded order's date, vendor and ship-to replace them.
            ' The ship-to label and autocomplete list were set earlier for index 0 and are not
            ' rebuilt here. fp_FillTxtShipToAddress then recomputes the address from the loaded
            ' ID, replacing the stored ShipToAddress text.
            If Not IsNothing(Request.QueryString("PONumberToBeCloned")) Then
                TxtBxAjxListPON.Text = Request.QueryString("PONumberToBeCloned")
                fp_FillPurchaseOrder()
                fp_FillTxtShipToAddress()
            End If

        End If
    End Sub
  ''' <summary>
  ''' Falls back to "Vendor ID" when the session label is blank, then sets the ship-to label for the
  ''' current index.
  ''' </summary>
  Public Sub fp_SetCustomLabels()
        Label4.Text = IIf(Session("VNDRCustonLabel") = "", "Vendor ID", Session("VNDRCustonLabel") & " ID")
        ToggleLabelText()
    End Sub

    ''' <summary>
    ''' Wires client-side handlers that exist only in the browser. The PO list image opens the
    ''' frmList picker and sets HiddnDoPostBkPONO to 1. The onfocus handler added in Page_PreRender
    ''' checks that flag and posts back TxtBxAjxListPON, which loads the picked order.
    ''' </summary>
    Public Sub fp_ControlAttributes()
        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
        TxtPONO.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        ImgListPONOS.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListPONOS.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
    End Sub

    ''' <summary>
    ''' Binds TermsTable to cmbPaymenterm with Name as text and TermID as value. Returns False if
    ''' any step throws; otherwise it returns True.
    ''' </summary>
    Function funFillTerms() As Boolean
        Dim da As OleDb.OleDbDataAdapter
        Dim dt As New DataTable
        Dim lsSql As String
        Dim Dr As DataRow
        Dim lstERMs As DropDownList
        funFillTerms = True
        Try
            lsSql = "SELECT TermID, Name, GraceDays FROM TermsTable;"
            da = New OleDbDataAdapter(lsSql, CType(Session("cnGlobal"), OleDbConnection))
            If Not dt Is Nothing Then
                dt.Rows.Clear()
            End If
            da.Fill(dt)
            Dr = dt.NewRow
            Dr.Item("TermID") = System.Guid.NewGuid
            lstERMs = cmbPaymenterm
            lstERMs.DataTextField = "Name"
            lstERMs.DataValueField = "TermID"
            lstERMs.DataSource = Nothing
            lstERMs.DataSource = dt
            lstERMs.DataBind()
            lstERMs.Enabled = True
            lstERMs = Nothing
            ' The blank entry is inserted after DataBind, because binding replaces the items.
            ' Index 0 therefore means no term, and fp_CreateClone skips TermID when that entry is
            ' selected.
            cmbPaymenterm.Items.Insert(0, "")

        Catch ex As Exception
            funFillTerms = False
        Finally
            da.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' The old ID and address belong to a different table, so both are cleared. The box is
    ''' re-enabled before ToggleLabelText, which turns it off again only for the custom-address
    ''' case, and the matching autocomplete list is rebuilt.
    ''' </summary>
    Protected Sub cmbShipTo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbShipTo.SelectedIndexChanged
        txtShipAddress.Text = ""
        txtShipToAjx.Text = ""
        txtShipToAjx.Enabled = True
        ImgListShipToAddress.Visible = True
        ToggleLabelText()
        fp_SetAjaxAttributes()
    End Sub

    ''' <summary>
    ''' The indexes match the rows built in fp_fillCombos, so their order must stay in step. Only
    ''' index 3 disables the ID box and hides the picker; re-enabling them is left to
    ''' cmbShipTo_SelectedIndexChanged.
    ''' </summary>
    Sub ToggleLabelText()
        If cmbShipTo.SelectedIndex = 0 Then
            lblShipTo.Text = Session("Client_CustomLabel") & " :"
        ElseIf cmbShipTo.SelectedIndex = 1 Then
            lblShipTo.Text = Session("ClientCon_CustomLabel") & " :"
        ElseIf cmbShipTo.SelectedIndex = 2 Then
            lblShipTo.Text = Session("gs_Project_CusLabels_0") & " :"
        ElseIf cmbShipTo.SelectedIndex = 3 Then
            lblShipTo.Text = "Custom Address :"
            txtShipToAjx.Enabled = False
            ImgListShipToAddress.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Fires on the postback triggered by the picker flag or after the user edits the ID, and
    ''' refreshes the address from the new ID.
    ''' </summary>
    Protected Sub txtShipToAjx_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShipToAjx.TextChanged
        If (cmbShipTo.SelectedIndex = 1 And Not txtShipToAjx.Text.Trim = "") Then
        End If
        fp_FillTxtShipToAddress()
    End Sub

    ''' <summary>
    ''' Builds a one-value query that joins the address parts of the chosen client, contact or
    ''' project. Nothing happens for index 3 or a blank ID, so txtShipAddress keeps whatever it
    ''' held.
    ''' </summary>
    Sub fp_FillTxtShipToAddress()
        Dim sSql As String = ""
        If (cmbShipTo.SelectedIndex = 0 And Not txtShipToAjx.Text.Trim = "") Then
            ' The "JET" dialect joins with & and IIF(ISNULL()); the other dialect uses + with
            ' CASE, because + with a NULL operand yields NULL for the whole string. Example:
            ' street "1 Main", city "Springfield", other parts NULL gives "1 Main Springfield " in
            ' the CASE form.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSql = "Select Client.ClientStreet & IIF(ISNULL(Client.ClientStreet2),'',Client.ClientStreet2 & ' ') & IIF(ISNULL(Client.ClientCity),'',Client.ClientCity & ' ') " & _
         " &  IIF(ISNULL(Client.ClientState),'',Client.ClientState & ' ') &  IIF(ISNULL(Client.ClientZip),'',Client.ClientZip)"
                ' Apostrophes in the ID are doubled so the value stays inside its quoted literal.
                sSql = sSql & " FROM Client WHERE Client.ClientID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
            Else
                sSql = "SELECT CASE WHEN Client.ClientStreet IS NULL THEN '' ELSE Client.ClientStreet + ' ' END  "
                sSql = sSql & "+ CASE WHEN Client.ClientStreet2 IS NULL THEN '' ELSE Client.ClientStreet2 + ' ' END  "
                sSql = sSql & "+ CASE WHEN Client.ClientCity IS NULL THEN '' ELSE Client.ClientCity + ' ' END  "
                sSql = sSql & "+ CASE WHEN Client.ClientState IS NULL THEN '' ELSE Client.ClientState + ' ' END  "
                sSql = sSql & "+ CASE WHEN Client.ClientZip IS NULL THEN '' ELSE Client.ClientZip + ' ' END  "
                sSql = sSql & " FROM Client WHERE Client.ClientID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
            End If
            txtShipAddress.Text = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
        End If
        ' Same pattern for client contacts; the company name comes first, ahead of the street.
        If (cmbShipTo.SelectedIndex = 1 And Not txtShipToAjx.Text.Trim = "") Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSql = "Select ClientContact.CliConCompany & IIF(ISNULL(ClientContact.CliConStreet),'',ClientContact.CliConStreet & ' ') " & _
         "& IIF(ISNULL(ClientContact.CliConStreet2),'',ClientContact.CliConStreet2 & ' ') " & _
        "& IIF(ISNULL(ClientContact.CliConCity),'',ClientContact.CliConCity & ' ') " & _
         " &  IIF(ISNULL(ClientContact.CliConState),'',ClientContact.CliConState & ' ') &  IIF(ISNULL(ClientContact.CliConZip),'',ClientContact.CliConZip)"
                sSql = sSql & " FROM ClientContact WHERE ClientContact.CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
            Else
                sSql = "SELECT CASE WHEN ClientContact.CliConCompany IS NULL THEN '' ELSE ClientContact.CliConCompany + ' ' END  "
                sSql = sSql & "+ CASE WHEN ClientContact.CliConStreet IS NULL THEN '' ELSE ClientContact.CliConStreet + ' ' END  "
                sSql = sSql & "+ CASE WHEN ClientContact.CliConStreet2 IS NULL THEN '' ELSE ClientContact.CliConStreet2 + ' ' END  "
                sSql = sSql & "+ CASE WHEN ClientContact.CliConCity IS NULL THEN '' ELSE ClientContact.CliConCity + ' ' END  "
                sSql = sSql & "+ CASE WHEN ClientContact.CliConState IS NULL THEN '' ELSE ClientContact.CliConState + ' ' END  "
                sSql = sSql & "+ CASE WHEN ClientContact.CliConZip IS NULL THEN '' ELSE ClientContact.CliConZip + ' ' END  "
                sSql = sSql & " FROM ClientContact WHERE ClientContact.CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
            End If
            txtShipAddress.Text = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
        End If
        ' Same pattern for projects, keyed by ProjectID.
        If (cmbShipTo.SelectedIndex = 2 And Not txtShipToAjx.Text.Trim = "") Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSql = "Select Project.ProjectStreet & IIF(ISNULL(Project.ProjectStreet2),'',Project.ProjectStreet2 & ' ') & IIF(ISNULL(Project.ProjectCity),'',Project.ProjectCity & ' ') " & _
         " &  IIF(ISNULL(Project.ProjectState),'',Project.ProjectState & ' ') &  IIF(ISNULL(Project.ProjectZip),'',Project.ProjectZip)"
                sSql = sSql & " FROM Project WHERE Project.ProjectID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
            Else
                sSql = "SELECT CASE WHEN Project.ProjectStreet IS NULL THEN '' ELSE Project.ProjectStreet + ' ' END  "
                sSql = sSql & "+ CASE WHEN Project.ProjectStreet2 IS NULL THEN '' ELSE Project.ProjectStreet2 + ' ' END  "
                sSql = sSql & "+ CASE WHEN Project.ProjectCity IS NULL THEN '' ELSE Project.ProjectCity + ' ' END  "
                sSql = sSql & "+ CASE WHEN Project.ProjectState IS NULL THEN '' ELSE Project.ProjectState + ' ' END  "
                sSql = sSql & "+ CASE WHEN Project.ProjectZip IS NULL THEN '' ELSE Project.ProjectZip + ' ' END  "
                sSql = sSql & " FROM Project WHERE Project.ProjectID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
            End If
            txtShipAddress.Text = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
        End If
    End Sub
    ''' <summary>
    ''' Builds the two autocomplete sources read by GetItems in Page_PreRender. The first lists PO
    ''' numbers as "PONumber |. VendorID". The second lists active employees with IsSub=-1, which
    ''' feed the vendor box. Errors are swallowed, so a failed query leaves its Session key
    ''' unchanged.
    ''' </summary>
    Public Sub fp_FillPOAjaxDD()
        Dim sSql As String

        Try
            sSql = "SELECT PONumber  + ' |. ' + VendorID as ID FROM PurchaseOrder order by PONumber"
            Dim dtPOList As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), sSql, 1, 100, 1000, True)

            Session("POIDTableAjaxPOClone") = dtPOList
            Try
                ' Tests for "SQL" rather than "JET", so every other provider value gets the &
                ' syntax. coalesce keeps a missing first or last name from nulling the whole ID.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sSql = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' ' + coalesce(EmpLName,'') as ID FROM Employee "
                Else
                    sSql = "SELECT EmployeeID & "" |. "" & EmpFName & ' ' & EmpLName as ID FROM Employee "
                End If
                sSql = sSql & "WHERE IsSub=-1 AND Status='Active'"
                sSql = sSql & " ORDER BY EmployeeID;"

                Dim Dt2 As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), sSql, 1, 10, 1000, True)
                Session("VendorIDsTableAjaxPOClone") = Dt2
            Catch ex As Exception
            Finally
            End Try
        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Builds the four ship-to choices in code. Val 0–3 equals the SelectedIndex that every other
    ''' method branches on, so the row order is part of the page's contract.
    ''' </summary>
    Private Sub fp_fillCombos()

        Dim aryValues() As String = New String(3) {}

        Dim Dtt As DataTable = New DataTable
        Dtt.Columns.Add("ShipTo", Type.GetType("System.String"))
        Dtt.Columns.Add("Val", Type.GetType("System.Int16"))
        Dim Dr As DataRow
        Dr = Dtt.NewRow
        Dr.Item("Val") = 0
        Dr.Item("ShipTo") = Session("Client_CustomLabel") & " Address"
        Dtt.Rows.Add(Dr)
        Dr = Dtt.NewRow
        Dr.Item("Val") = 1
        Dr.Item("ShipTo") = Session("ClientCon_CustomLabel") & " Address"
        Dtt.Rows.Add(Dr)
        Dr = Dtt.NewRow
        Dr.Item("Val") = 2
        Dr.Item("ShipTo") = Session("gs_Project_CusLabels_0") & " Address"
        Dtt.Rows.Add(Dr)
        Dr = Dtt.NewRow
        Dr.Item("Val") = 3
        Dr.Item("ShipTo") = "Custom Address"
        Dtt.Rows.Add(Dr)
        cmbShipTo.DataValueField = "Val"
        cmbShipTo.DataSource = Dtt
        cmbShipTo.DataBind()
    End Sub
    ''' <summary>
    ''' For the current ship-to index, builds the list query, stores the table under a type-specific
    ''' Session key and points txtShipToAjx's onkeyup at that key. Index 3 builds no list. The
    ''' onblur and autocomplete attributes at the end apply to every index.
    ''' </summary>
    Sub fp_SetAjaxAttributes()
        Select Case cmbShipTo.SelectedIndex
            Case 0
                If UCase(Session("gs_DataProvider")) = "JET" Then

                    lsTemp = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client "
                    ' Restriction applies only when the skip flag is False, security is on and the
                    ' user is not SUPERVISOR. Example: for a restricted user, only clients owning
                    ' at least one project linked to that user in EmployeeControl with ControlType
                    ' 1 are listed. DISTINCT keeps a client with several such projects from
                    ' repeating.
                    If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                        lsTemp += "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        lsTemp += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        lsTemp += "EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC2 "
                        lsTemp += "ON Project.ProjectID = EC2.ControlID) EC "
                        lsTemp += "ON Client.ClientID = EC.ClientID "
                    End If
                    lsTemp += " WHERE Status <> 'InActive' "

                    lsTemp += " ORDER BY Client.ClientID;"
                Else

                    lsTemp = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client "
                    If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                        lsTemp += "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        lsTemp += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        lsTemp += "EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC2 "
                        lsTemp += "ON Project.ProjectID = EC2.ControlID) EC "
                        lsTemp += "ON Client.ClientID = EC.ClientID "
                    End If
                    lsTemp += " WHERE Status <> 'InActive' "

                    lsTemp += " ORDER BY Client.ClientID;"
                End If
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("cClientTableAjaxPOClone") = dt
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cClientTableAjaxPOClone',true)")
            ' Contacts are restricted through their ClientID with the same project join; no status
            ' filter is applied to them.
            Case 1
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsTemp = "SELECT  CliConID + ' |. ' + IIF(ISNULL(CliConCompany),'',CliConCompany) AS ID"
                Else
                    lsTemp = "SELECT  CliConID + ' |. ' + ISNULL(CliConCompany,'') as ID "
                End If
                lsTemp += " FROM ClientContact "

                If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    lsTemp += "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    lsTemp += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 and EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC2 "
                    lsTemp += "ON Project.ProjectID = EC2.ControlID) EC "
                    lsTemp += "ON ClientContact.ClientID = EC.ClientID "

                End If

                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("POcClientContactTableAjaxPOClone") = dt
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POcClientContactTableAjaxPOClone',true)")

            ' Projects can also be restricted directly by ControlID. A NULL status counts as
            ' active.
            Case 2
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                Else
                    lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
                End If
                lsTemp = lsTemp & " FROM Project "
                If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    lsTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                    lsTemp += " ON Project.ProjectID = EC.ControlID "

                End If

                lsTemp += " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

                lsTemp += " ORDER BY ProjectID;"
                dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("cProjectTableAjaxPOClone") = dt
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cProjectTableAjaxPOClone',true)")
            Case 3

        End Select


        txtShipToAjx.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtShipToAjx')")
        txtShipToAjx.Attributes.Add("autocomplete", "off")
    End Sub
    ''' <summary>
    ''' Builds the project list for detail lines. A blank client ID lists every permitted active
    ''' project; otherwise the list is limited to that client's projects. The table is stored in
    ''' Session and the field is cleared afterwards.
    ''' </summary>
    Private Sub fp_FillProjectsForPoDetails(ByVal sClientID As String)
        Dim sTemp As String = String.Empty
        If sClientID.Trim = String.Empty Then
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
            End If
            lsTemp = lsTemp & " FROM Project "
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsTemp = lsTemp & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                lsTemp = lsTemp & " ON Project.ProjectID = EC.ControlID "
            End If
            lsTemp = lsTemp & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "
        Else
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsTemp = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                lsTemp = "SELECT ProjectID & "" |. "" & ProjectName  as ID "
            End If
            lsTemp = lsTemp & " FROM Project "
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsTemp = lsTemp & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                lsTemp = lsTemp & " ON Project.ProjectID = EC.ControlID "
            End If
            lsTemp = lsTemp & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') and ClientID='" & Replace(sClientID, "'", "''") & "' "
        End If
        Try
            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
            Session("cProjectTableAjaxForPoDetailsPOClone") = dt
        Catch ex As Exception
        Finally
            dt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' PreRender runs after the event handlers on every request, so the picker URLs here follow the
    ''' ship-to index as it stands after any change.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        TxtAjxVendor.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorIDsTableAjaxPOClone',true)")
        TxtAjxVendor.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtAjxVendor')")
        TxtAjxVendor.Attributes.Add("autocomplete", "off")

        Select Case cmbShipTo.SelectedIndex
            Case 0
                ' The picker sets Hidden_DoPostBackTxtShipTo to 1 so that returning focus to
                ' txtShipToAjx posts back and fires txtShipToAjx_TextChanged.
                ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden_DoPostBackTxtShipTo').value=1;")
            Case 1
                ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=12&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden_DoPostBackTxtShipTo').value=1;")
            Case 2
                ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden_DoPostBackTxtShipTo').value=1;")
            Case 3

        End Select

        imgListVendorID.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=TxtAjxVendor&EmpMNGR=True&status=1&CRul=False&flts=false','List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")

        ImgListShipToAddress.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListShipToAddress.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")


        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POIDTableAjaxPOClone',true)")
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")

        ' These onfocus handlers complete the picker round trip by posting back only while their
        ' hidden flag is 1.
        txtShipToAjx.Attributes.Add("onfocus", "if(document.getElementById('Hidden_DoPostBackTxtShipTo').value==1) __doPostBack('txtShipToAjx','');")
        TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
    End Sub
    ''' <summary>
    ''' Reads the LASTPONUM setting. When it is blank, writes 1000 and starts at 1001; otherwise it
    ''' starts one past the stored value. It then counts PurchaseOrder rows with the candidate
    ''' number and keeps incrementing until the count is zero. Example: LASTPONUM 1005 with orders
    ''' 1006 and 1007 present returns 1008. A non-blank setting is not rewritten here.
    ''' </summary>
    Private Function ff_getPONum() As String
        OldPNum = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "LASTPONUM", " ", False, "")
        If Trim(CStr(OldPNum)) = "" Then
            OldPNum = 1000
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "LASTPONUM", OldPNum, False, "")
            OldPNum = OldPNum + 1
        Else
            OldPNum = CInt(OldPNum) + 1
        End If
Ag:
        Dim str As String = "Select Count(*) from PurchaseOrder where PONumber='" + OldPNum.ToString + "'"

        Dim v As Object = gf_ExecuteQueryScalar(str, Session("cnGlobal"))

        ' An empty result or "0" means the number is free.
        If (v.ToString <> "" And v.ToString <> "0") Then
            OldPNum = CInt(OldPNum) + 1
            GoTo Ag
        End If

        Return OldPNum
    End Function
    ''' <summary>
    ''' The image button and lnkSave_Click run the same clone routine.
    ''' </summary>
    Protected Sub cmbSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        fp_CreateClone()
    End Sub
    ''' <summary>
    ''' Validates the input, then copies the source order's header row and its detail rows under a
    ''' new POID. Any exception ends the method silently with no message. For example, a source
    ''' number matching no row makes Rows.Item(0) throw, nothing is written and the window stays
    ''' open.
    ''' </summary>
    Private Sub fp_CreateClone()
        Dim sSql As String = String.Empty
        Dim daPo As OleDb.OleDbDataAdapter = Nothing
        Dim dtPo As DataTable = Nothing
        Dim Dr As DataRow
        Dim cb As OleDb.OleDbCommandBuilder = Nothing
        Dim dtPoDetCopy As DataTable = Nothing 'PODetail record to be copied
        Dim sPOID As Guid 'For storing clone ID
        Dim dtPODate As DateTime
        Try

            'Verify whether Required fields exists
            If cmbShipTo.SelectedIndex = 3 Then
                ' For a custom address there is no ID to check, so a non-empty placeholder lets
                ' the fourth test pass.
                If ff_RequiredFieldsExists(TxtBxAjxListPON.Text, TxtPONO.Text, TxtAjxVendor.Text, "Skip It") = False Then
                    Exit Sub
                End If
            Else
                If ff_RequiredFieldsExists(TxtBxAjxListPON.Text, TxtPONO.Text, TxtAjxVendor.Text, txtShipToAjx.Text) = False Then
                    Exit Sub
                End If
            End If

            'Check whether the duplicate PONO is entered
            If ff_IsDuplicateTxtPONO(TxtPONO.Text.Trim) = True Then
                TxtPONO.Text = ""
                TxtPONO.Focus()
                Exit Sub
            End If

            ' Any placeholder or blank part makes the whole date default to today. The parts go
            ' through Session into gf_ConvertDateToString.
            If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" Or _
                cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
                Session("POCloneDateDay") = Today.Day
                Session("POCloneDateMonth") = Today.Month
                Session("POCloneDateYear") = Today.Year
            Else
                Session("POCloneDateDay") = cmbDay.SelectedValue
                Session("POCloneDateMonth") = cmbMonth.SelectedValue
                Session("POCloneDateYear") = cmbYear.SelectedValue
            End If

            dtPODate = gf_ConvertDateToString(Session("POCloneDateDay"), Session("POCloneDateMonth"), Session("POCloneDateYear"))
            ' A date on or before the closing date stored in Session is rejected with an alert.
            If dtPODate <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_POClone), "Alert Message", "<script language=Javascript> alert('" & Session("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                Exit Sub
            End If

            'Save the main po record
            sSql = "SELECT PurchaseOrder.* FROM PurchaseOrder WHERE PONumber='" & Replace(TxtBxAjxListPON.Text, "'", "''") & "';"
            daPo = New OleDb.OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
            ' The CommandBuilder derives the insert command from the single-table select, which
            ' daPo.Update then uses.
            cb = New OleDb.OleDbCommandBuilder(daPo)
            dtPo = New DataTable
            daPo.Fill(dtPo)
            Dr = dtPo.NewRow
            ' Copies every column from the first matching row, then overrides the key, number,
            ' vendor, date and destination. For index 3 the copied ClientID, ProjectID and
            ' CliConID stay as they were in the source.
            Dr.ItemArray = dtPo.Rows.Item(0).ItemArray
            sPOID = System.Guid.NewGuid
            Dr.Item("POID") = sPOID
            Dr.Item("PONumber") = TxtPONO.Text
            Dr.Item("VendorID") = TxtAjxVendor.Text
            Dr.Item("PODate") = dtPODate
            '---------------------------------------
            '   Set destination for the PO
            If cmbShipTo.SelectedIndex = 0 Then
                Dr.Item("ClientID") = txtShipToAjx.Text
                Dr.Item("ProjectID") = ""
                Dr.Item("CliConID") = ""
            End If
            If cmbShipTo.SelectedIndex = 1 Then
                Dr.Item("ClientID") = ""
                Dr.Item("ProjectID") = ""
                Dr.Item("CliConID") = txtShipToAjx.Text.Trim
            End If
            If cmbShipTo.SelectedIndex = 2 Then
                Dr.Item("ClientID") = ""
                Dr.Item("ProjectID") = txtShipToAjx.Text
                Dr.Item("CliConID") = ""
            End If
            If cmbShipTo.SelectedIndex = 3 Then
                'Do nothing
            End If
            ' The stored ShipToType is the list index, which fp_FillPurchaseOrder later assigns
            ' straight back to SelectedIndex.
            Dr.Item("ShipToType") = cmbShipTo.SelectedIndex
            Dr.Item("ShipToAddress") = gf_CleanString(txtShipAddress.Text)
            If cmbPaymenterm.SelectedValue.ToString() <> "" Then
                Dr.Item("TermID") = cmbPaymenterm.SelectedValue.ToString
            End If
            ' Checked stores 0 and unchecked stores -1.
            Dr.Item("IsInActive") = IIf(ChkIsActive.Checked = True, 0, -1)
            Dr.Item("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            dtPo.Rows.Add(Dr)
            ' Only the added row is inserted; the source row was filled unchanged, so Update sends
            ' nothing for it.
            daPo.Update(dtPo)
            dtPo.Dispose()
            dtPo = Nothing

            'Save the PO Detail records
            dtPo = New DataTable
            dtPoDetCopy = New DataTable
            ' Finds the source POID again by number and selects its detail rows.
            sSql = "SELECT PurchaseOrderDetail.* FROM PurchaseOrderDetail WHERE POID='" & gf_ExecuteQueryScalar("select POID FROM PurchaseOrder where PONumber='" & Replace(TxtBxAjxListPON.Text.Trim, "'", "''") & "'", Session("cnGlobal")) & "';"
            daPo.SelectCommand.CommandText = sSql
            daPo.Fill(dtPoDetCopy)
            ' WHERE 1=2 returns no rows, only the schema, giving an empty table to add the new
            ' details to. A fresh builder is created because the adapter's select text has
            ' changed.
            sSql = "SELECT * FROM PurchaseOrderDetail WHERE 1=2;"
            daPo.SelectCommand.CommandText = sSql
            cb = New OleDb.OleDbCommandBuilder(daPo)
            daPo.Fill(dtPo)
            cb.GetInsertCommand()
            cb.GetUpdateCommand()
            ' Source columns are read by position 2–8, so this depends on PurchaseOrderDetail's
            ' column order. ProjectID wins over ClientID: ClientID is copied only when ProjectID
            ' is NULL. Other columns are left unset.
            For i As Integer = 0 To dtPoDetCopy.Rows.Count - 1
                Dr = dtPo.NewRow()
                Dr.Item("POID") = sPOID
                Dr.Item("PODetailID") = System.Guid.NewGuid
                Dr.Item("ItemID") = dtPoDetCopy.Rows(i)(2)
                Dr.Item("ItemType") = dtPoDetCopy.Rows(i)(3)
                Dr.Item("Description") = dtPoDetCopy.Rows(i)(4)
                If Not IsDBNull(dtPoDetCopy.Rows(i)(5)) Then
                    Dr.Item("ProjectID") = dtPoDetCopy.Rows(i)(5)
                ElseIf Not IsDBNull(dtPoDetCopy.Rows(i)(6)) Then
                    Dr.Item("ClientID") = dtPoDetCopy.Rows(i)(6)
                End If
                Dr.Item("Units") = dtPoDetCopy.Rows(i)(7)
                Dr.Item("Rate") = dtPoDetCopy.Rows(i)(8)
                dtPo.Rows.Add(Dr)
            Next
            daPo.Update(dtPo)
            ' Publishes the new number for the opener, then closes the popup. The try block covers
            ' an opener without RefreshOpener.
            Session("NewPOCloneID") = TxtPONO.Text.Trim
            Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")


            ' This cleanup runs only on the success path.
            daPo.Dispose()
            daPo = Nothing
            dtPoDetCopy.Dispose()
            dtPoDetCopy = Nothing
            dtPo.Dispose()
            dtPo = Nothing
            cb.Dispose()
            cb = Nothing

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Counts orders with the trimmed number using a bound parameter, and alerts when any exist. If
    ''' the query throws, the function returns its default False, so the save goes ahead.
    ''' </summary>
    Private Function ff_IsDuplicateTxtPONO(ByVal NewTxtPONO As String) As Boolean
        Dim Str As String
        Dim v As Object
        Dim sCmd As OleDb.OleDbCommand

        'Verify Duplicate values exist
        Str = "SELECT Count(*) FROM PurchaseOrder WHERE PONumber=?"
        sCmd = New OleDb.OleDbCommand(Str, Session("cnGlobal"))
        sCmd.Parameters.AddWithValue("@PONumber", Trim(NewTxtPONO))
        Try
            v = sCmd.ExecuteScalar
            If v > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate PONumber,PONumber must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        Finally
            sCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Looks up the source POID by number and keeps it in Session, then reads the full row. The
    ''' "SQL" provider gets a quoted {guid} string; any other provider gets the {guid {...}} escape
    ''' form. Errors are swallowed, so fields filled before a failure keep their new values.
    ''' </summary>
    Public Sub fp_FillPurchaseOrder()
        Dim str As String = String.Empty
        Dim Rdr As OleDb.OleDbDataReader = Nothing
        Dim cmd As OleDb.OleDbCommand = Nothing
        Dim strFilter As String = String.Empty
        Dim dtPODate As DateTime 'To store the PODate value from DB. Necessary for gf_HandleMissingComboItem function
        Dim sStr As String = String.Empty
        Dim str1 As String = String.Empty
        Try
            Session("POIDToCloneFromAjxList") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(TxtBxAjxListPON.Text, "'", "''") & "'", Session("cnGlobal")).ToString
            str = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & Session("POIDToCloneFromAjxList") & "}};"
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                str = "SELECT * FROM PurchaseOrder WHERE POID = '{" & Session("POIDToCloneFromAjxList") & "}';"
            End If
            cmd = New OleDbCommand(str, Session("cnGlobal"))
            Rdr = cmd.ExecuteReader()
            While Rdr.Read()
                TxtAjxVendor.Text = Rdr.Item("VendorID")

                ' Set before the ID branch below so the right column is read. Setting the index in
                ' code does not raise SelectedIndexChanged, so the label and autocomplete list are
                ' not refreshed.
                cmbShipTo.SelectedIndex = Rdr.Item("ShipToType")
                txtShipAddress.Text = Rdr.Item("ShipToAddress")
                cmbPaymenterm.SelectedValue = IIf(IsDBNull(Rdr.Item("TermID")), "", Rdr.Item("TermID").ToString)

                ' A NULL date puts back the placeholders. Only the year goes through
                ' gf_HandleMissingComboItem, because a stored year may be missing from the year
                ' list.
                If Not IsDBNull((Rdr.Item("PODate"))) Then
                    dtPODate = Rdr.Item("PODate")
                    cmbDay.SelectedValue = dtPODate.Day
                    cmbMonth.SelectedValue = dtPODate.Month
                    gf_HandleMissingComboItem(cmbYear, dtPODate.Year.ToString)
                Else
                    cmbDay.SelectedValue = "DD"
                    cmbMonth.SelectedValue = "MM"
                    cmbYear.SelectedValue = "YYYY"
                End If

                If cmbShipTo.SelectedIndex = 0 Then
                    txtShipToAjx.Text = Rdr.Item("ClientID")
                ElseIf cmbShipTo.SelectedIndex = 1 Then
                    txtShipToAjx.Text = Rdr.Item("CliConID")
                ElseIf cmbShipTo.SelectedIndex = 2 Then
                    txtShipToAjx.Text = Rdr.Item("ProjectID")

                ElseIf cmbShipTo.SelectedIndex = 4 Then
                End If
            End While
            Rdr.Close()
            Rdr = Nothing
        Catch ex As Exception
        Finally
            If Not Rdr Is Nothing Then
                Rdr.Close()
                Rdr = Nothing
            End If
            cmd = Nothing
            str = Nothing
            strFilter = Nothing
            sStr = Nothing
            str1 = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the fields when the source number changes on postback. The address shown comes from
    ''' the stored ShipToAddress, not from a fresh lookup.
    ''' </summary>
    Protected Sub TxtBxAjxListPON_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged
        fp_FillPurchaseOrder()
    End Sub

    ''' <summary>
    ''' If any field is blank, one alert names all four requirements. Focus then goes to the first
    ''' blank field, checked in order: source number, new number, vendor, ship-to ID.
    ''' </summary>
    Private Function ff_RequiredFieldsExists(Optional ByVal Fld1 As String = "", Optional ByVal Fld2 As String = "", Optional ByVal Fld3 As String = "", Optional ByVal Fld4 As String = "") As Boolean

        'Compulsory to enter the fields marked with * or fld1-4 cannot be left empty
        If Trim(Fld1) = "" Or Trim(Fld2) = "" Or Trim(Fld3) = "" Or Trim(Fld4) = "" Then

            Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_POClone), "Alert Message", "<script language=Javascript> alert('Clone For P.O No.,(New P.O No.),VendorID and Ship To Address are required fields and cannot be left blank.'); </script>")

            If Trim(Fld1) = "" Then
                TxtBxAjxListPON.Focus()
            ElseIf Trim(Fld2) = "" Then
                TxtPONO.Focus()
            ElseIf Trim(Fld3) = "" Then
                TxtAjxVendor.Focus()
            ElseIf Trim(Fld4) = "" Then
                txtShipToAjx.Focus()
            End If
            Return False

        End If
        Return True
    End Function
    
    ''' <summary>
    ''' Same action as the image save button.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()
    End Sub
End Class
