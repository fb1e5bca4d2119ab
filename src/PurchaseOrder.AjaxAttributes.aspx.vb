#Region "Imported Namespaces"

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Partial Public Class PurchaseOrder_PurchaseOrder

    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Builds the Ship To autocomplete and the address lookup for a purchase order page. The item
    ''' chosen in cmbShipTo (client, client contact or project) decides which list and which address
    ''' query are used. fp_SetAjaxAttributes picks the SQL dialect from Session("gs_DataProvider")
    ''' and can narrow the list by employee access and by saved per-user filters. It stores the
    ''' resulting DataTable in a session slot and wires txtShipToAjx's client-side keyup script to
    ''' that slot's name. When the text box changes, txtShipToAjx_TextChanged fills txtShipAddress
    ''' for the typed ID and refreshes the project list used by the PO details.
    ''' </summary>
    Private lsTemp As String
    ''' <summary>
    ''' Holds the latest lookup table; each branch also stores it in its own session slot, and that
    ''' slot is what the page script reads.
    ''' </summary>
    Private dt As Data.DataTable


    ''' <summary>
    ''' Must run whenever cmbShipTo or chkFilters changes, because both the query and the session
    ''' key given to the keyup script depend on them.
    ''' </summary>
    Public Sub fp_SetAjaxAttributes()


        ' Index 0 lists clients, 1 client contacts and 2 projects; index 3 and any other value
        ' build no list and set no keyup handler, but the blur and autocomplete attributes below
        ' are still added.
        Select Case cmbShipTo.SelectedIndex

            Case 0

                ' Jet SQL has no two-argument ISNULL, so the JET branch uses IIF(ISNULL(x),'',x),
                ' while other providers use ISNULL(x,''); otherwise the two branches build the
                ' same text.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        lsTemp = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client "

                        ' The access join applies only when employee control is not skipped,
                        ' security is on and the user ID, compared case-insensitively, is not
                        ' SUPERVISOR; it keeps clients that own at least one project listed for
                        ' this user in EmployeeControl with ControlType 1.
                        If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            lsTemp &= "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                            lsTemp &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                            ' Single quotes in the user ID are doubled so the ID stays inside one
                            ' SQL string literal, e.g. O'Neil becomes O''Neil.
                            lsTemp += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                            lsTemp &= "ON Project.ProjectID = EC2.ControlID) EC "
                            lsTemp &= "ON Client.ClientID = EC.ClientID "
                        End If

                        ' Added after the optional join so WHERE always follows the FROM clause;
                        ' inactive clients are always excluded.
                        lsTemp &= " WHERE Status <> 'InActive' "

                        ' The saved filter is pasted as is into an IN(...) list, so it must
                        ' already be a comma-separated list of quoted IDs; it only takes effect
                        ' while chkFilters is checked and the setting is not empty.
                        Dim lsClientFilter As String = gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))

                        If Me.chkFilters.Checked = True Then
                            If lsClientFilter <> "" Then
                                lsTemp = lsTemp & "AND Client.ClientID IN(" & lsClientFilter & ") "
                            End If
                        End If

                        lsTemp = lsTemp & " ORDER BY Client.ClientID;"

                    Case Else
                        lsTemp = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client "

                        If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            lsTemp &= "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                            lsTemp &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                            lsTemp += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                            lsTemp &= "ON Project.ProjectID = EC2.ControlID) EC "
                            lsTemp &= "ON Client.ClientID = EC.ClientID "
                        End If

                        lsTemp &= " WHERE Status <> 'InActive' "
                        Dim lsClientFilter As String = gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))

                        If Me.chkFilters.Checked = True Then
                            If lsClientFilter <> "" Then
                                lsTemp = lsTemp & "AND Client.ClientID IN(" & lsClientFilter & ") "
                            End If
                        End If

                        lsTemp = lsTemp & " ORDER BY Client.ClientID;"

                End Select

                ' The session slot name stored next must be the same string passed to GetItems
                ' below, or the keyup script will read a different table.
                dt = gf_GetDataTable(Session("cnGlobal"), lsTemp, 1, 10, Session("MaximumRecords"), True)
                Session("cClientTableAjax") = dt

                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cClientTableAjax',true)")
            ' The contact list has no status condition and no ORDER BY, and it gets a WHERE clause
            ' only when the client filter applies.
            Case 1
                Select Case UCase(Session("gs_DataProvider"))

                    Case "JET"
                        lsTemp = "SELECT  CliConID + ' |. ' + IIF(ISNULL(CliConCompany),'',CliConCompany) AS ID"
                    Case Else
                        lsTemp = "SELECT  CliConID + ' |. ' + ISNULL(CliConCompany,'') as ID "
                End Select

                lsTemp &= " FROM ClientContact "


                ' Same access rule as the client list, but here the join restricts ClientContact
                ' rows by their ClientID.
                If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lsTemp &= "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    lsTemp += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 and EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    lsTemp &= "ON Project.ProjectID = EC2.ControlID) EC "
                    lsTemp &= "ON ClientContact.ClientID = EC.ClientID "
                End If

                Dim lsClientFilter As String = gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))

                If Me.chkFilters.Checked = True Then
                    If lsClientFilter <> "" Then
                        ' WHERE is written here, not AND, because this branch adds no earlier
                        ' WHERE clause.
                        lsTemp = lsTemp & " WHERE ClientContact.ClientID IN(" & lsClientFilter & ");"
                    End If
                End If

                dt = gf_GetDataTable(Session("cnGlobal"), lsTemp, 1, 10, Session("MaximumRecords"), True)

                Session("POcClientContactTableAjax") = dt

                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POcClientContactTableAjax',true)")
            Case 2
                ' Here the test is for "SQL" and all other providers fall to the Jet-style branch,
                ' the reverse of the client and contact branches.
                Select Case UCase(Session("gs_DataProvider"))

                    Case "SQL"
                        lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "

                    Case Else
                        lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "

                End Select
                lsTemp &= " FROM Project "


                ' Projects are joined straight to EmployeeControl by ProjectID, with no subquery
                ' over Project.
                If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lsTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    lsTemp &= " ON Project.ProjectID = EC.ControlID "
                End If

                ' Projects with no status are kept along with those marked Active.
                lsTemp &= " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

                Dim lsProjFilter As String = gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))

                ' Trim the comma at the end of the list if one exists
                If lsProjFilter.EndsWith(",") Then
                    ' Unlike the client filter, a trailing comma is removed so the IN list stays
                    ' valid, e.g. 'P1','P2', becomes 'P1','P2'.
                    lsProjFilter = lsProjFilter.Substring(0, lsProjFilter.Length - 1)
                End If

                If Me.chkFilters.Checked = True Then
                    If lsProjFilter <> "" Then
                        lsTemp = lsTemp & "AND ProjectID IN(" & lsProjFilter & ") "
                    End If
                End If

                lsTemp = lsTemp & " ORDER BY ProjectID;"

                dt = gf_GetDataTable(Session("CnGlobal"), lsTemp, 1, 10, Session("MaximumRecords"), True)

                Session("cProjectTableAjax") = dt
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cProjectTableAjax',true)")

            ' No list is built for this choice, so any earlier keyup attribute and session table
            ' stay as they were.
            Case 3
        End Select

        ' These two attributes are set for every choice, including index 3.
        txtShipToAjx.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtShipToAjx')")

        ' Prevents autocomplete
        txtShipToAjx.Attributes.Add("autocomplete", "off")


    End Sub


    ''' <summary>
    ''' Fills txtShipAddress with one address string for the ID typed in txtShipToAjx, using the
    ''' table that matches cmbShipTo, and then refreshes the project list for the PO details. A
    ''' blank text box skips both lookups.
    ''' </summary>
    Protected Sub txtShipToAjx_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtShipToAjx.TextChanged


        Dim lsSql As String = ""


        Try
            If cmbShipTo.SelectedIndex = 0 And Not (txtShipToAjx.Text.Trim = "") Then


                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        ' In the Jet form a null part adds nothing, and ClientStreet is joined to
                        ' ClientStreet2 with no space between them.
                        lsSql = "Select Client.ClientStreet & IIF(ISNULL(Client.ClientStreet2),'',Client.ClientStreet2 & ' ') & IIF(ISNULL(Client.ClientCity),'',Client.ClientCity & ' ')  &  IIF(ISNULL(Client.ClientState),'',Client.ClientState & ' ') &  IIF(ISNULL(Client.ClientZip),'',Client.ClientZip)"
                        lsSql &= " FROM Client WHERE Client.ClientID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
                    Case Else
                        ' Each part that is not null is followed by one space, so street 1 Main,
                        ' city Town, null state and zip 123 give "1 Main Town 123 " with a
                        ' trailing space.
                        lsSql = "SELECT CASE WHEN Client.ClientStreet IS NULL THEN '' ELSE Client.ClientStreet + ' ' END  "
                        lsSql &= "+ CASE WHEN Client.ClientStreet2 IS NULL THEN '' ELSE Client.ClientStreet2 + ' ' END  "
                        lsSql &= "+ CASE WHEN Client.ClientCity IS NULL THEN '' ELSE Client.ClientCity + ' ' END  "
                        lsSql &= "+ CASE WHEN Client.ClientState IS NULL THEN '' ELSE Client.ClientState + ' ' END  "
                        lsSql &= "+ CASE WHEN Client.ClientZip IS NULL THEN '' ELSE Client.ClientZip + ' ' END  "
                        lsSql &= " FROM Client WHERE Client.ClientID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
                End Select

                ' The whole trimmed text is used as ClientID, so the address is found only when
                ' the box holds exactly an ID.
                txtShipAddress.Text = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

            End If
            If cmbShipTo.SelectedIndex = 1 And Not (txtShipToAjx.Text.Trim = "") Then


                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        ' In the Jet form the company name is put directly before the street, with
                        ' no space between them.
                        lsSql = "Select ClientContact.CliConCompany & IIF(ISNULL(ClientContact.CliConStreet),'',ClientContact.CliConStreet & ' ') & IIF(ISNULL(ClientContact.CliConStreet2),'',ClientContact.CliConStreet2 & ' ') & IIF(ISNULL(ClientContact.CliConCity),'',ClientContact.CliConCity & ' ')  &  IIF(ISNULL(ClientContact.CliConState),'',ClientContact.CliConState & ' ') &  IIF(ISNULL(ClientContact.CliConZip),'',ClientContact.CliConZip)"
                        lsSql &= " FROM ClientContact WHERE ClientContact.CliConID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
                    Case Else
                        lsSql = "SELECT CASE WHEN ClientContact.CliConCompany IS NULL THEN '' ELSE ClientContact.CliConCompany + ' ' END  "
                        lsSql &= "+ CASE WHEN ClientContact.CliConStreet IS NULL THEN '' ELSE ClientContact.CliConStreet + ' ' END  "
                        lsSql &= "+ CASE WHEN ClientContact.CliConStreet2 IS NULL THEN '' ELSE ClientContact.CliConStreet2 + ' ' END  "
                        lsSql &= "+ CASE WHEN ClientContact.CliConCity IS NULL THEN '' ELSE ClientContact.CliConCity + ' ' END  "
                        lsSql &= "+ CASE WHEN ClientContact.CliConState IS NULL THEN '' ELSE ClientContact.CliConState + ' ' END  "
                        lsSql &= "+ CASE WHEN ClientContact.CliConZip IS NULL THEN '' ELSE ClientContact.CliConZip + ' ' END  "
                        lsSql &= " FROM ClientContact WHERE ClientContact.CliConID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
                End Select

                txtShipAddress.Text = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal")) 'GETS THE address of clientcontact

            End If
            If cmbShipTo.SelectedIndex = 2 And Not (txtShipToAjx.Text.Trim = "") Then


                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        lsSql = "Select Project.ProjectStreet & IIF(ISNULL(Project.ProjectStreet2),'',Project.ProjectStreet2 & ' ') & IIF(ISNULL(Project.ProjectCity),'',Project.ProjectCity & ' ')  &  IIF(ISNULL(Project.ProjectState),'',Project.ProjectState & ' ') &  IIF(ISNULL(Project.ProjectZip),'',Project.ProjectZip)"
                        lsSql &= " FROM Project WHERE Project.ProjectID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
                    Case Else
                        lsSql = "SELECT CASE WHEN Project.ProjectStreet IS NULL THEN '' ELSE Project.ProjectStreet + ' ' END  "
                        lsSql &= "+ CASE WHEN Project.ProjectStreet2 IS NULL THEN '' ELSE Project.ProjectStreet2 + ' ' END  "
                        lsSql &= "+ CASE WHEN Project.ProjectCity IS NULL THEN '' ELSE Project.ProjectCity + ' ' END  "
                        lsSql &= "+ CASE WHEN Project.ProjectState IS NULL THEN '' ELSE Project.ProjectState + ' ' END  "
                        lsSql &= "+ CASE WHEN Project.ProjectZip IS NULL THEN '' ELSE Project.ProjectZip + ' ' END  "
                        lsSql &= " FROM Project WHERE Project.ProjectID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "';"
                End Select
                txtShipAddress.Text = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))


            End If


            ' The project list is keyed by client: a client ID is used directly, and a contact is
            ' first mapped to its ClientID.
            If cmbShipTo.SelectedIndex = 0 And Not (txtShipToAjx.Text.Trim = "") Then

                txtProjectIDajxForPoDet.Text = ""

                Call fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim)

            ElseIf cmbShipTo.SelectedIndex = 1 And Not (txtShipToAjx.Text.Trim = "") Then
                txtProjectIDajxForPoDet.Text = ""
                ' The contact's ClientID is read with a second scalar query and then passed to the
                ' project fill.
                Call fp_FillProjectsForPoDetails(gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & txtShipToAjx.Text.Trim.Replace("'", "''") & "'", Session("cnGlobal")))


            Else
                ' Project choices and any other index pass a single space in place of a client ID,
                ' and txtProjectIDajxForPoDet is not cleared in this case.
                fp_FillProjectsForPoDetails(" ")
            End If
        Catch ex1 As Exception

        End Try


        ' Runs even when a lookup throws, because the catch above discards the error and control
        ' continues here.
        FP_SET_DETAILSPANEL()


    End Sub

End Class
