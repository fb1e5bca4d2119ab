' Prepares the purchase order page's autocomplete boxes, popup list buttons and client-side
' confirmation prompts. fp_FillAjaxControls builds an employee lookup table and stores it in
' Session under VendorIDsTableAjax, the same key the vendor box's onkeyup handler passes to
' GetItems. Page_PreRender runs on every render and rewrites the client attributes from the
' current state of the filter checkbox, ship-to choice, clone button, active checkbox and grid
' selection. Each list image opens frmList in a popup and sets a hidden flag, and the target
' textbox's onfocus handler posts back only when that flag is 1.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic

Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Builds the employee list used by the vendor autocomplete box and leaves the result in
    ''' Session for the client-side GetItems lookup. Any exception is swallowed, so the previous
    ''' session table stays in place.
    ''' </summary>
    Private Sub fp_FillAjaxControls()
        Try
            Dim StrSQL As String
            ' The provider setting picks the SQL dialect: SQL Server joins strings with + and the
            ' other branch uses &.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' coalesce keeps a missing first or last name from turning the whole value into
                ' NULL under SQL Server's + concatenation. For example, ID E1, first name Ann and
                ' no last name gives "E1 |. Ann |. ".
                StrSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' |. '  + coalesce(EmpLName,'') as ID"
            Else
                StrSQL = "SELECT EmployeeID & "" |. "" & EmpFName & "" |. ""  & EmpLName as ID"
            End If
            ' Only rows whose IsSub is -1 and whose Status is empty or Active are listed.
            StrSQL &= " FROM Employee WHERE ( IsSub = -1 AND (Status IS NULL OR Status='Active')) "
            ' The per-user EMP_FILTERS setting is looked up by the upper-cased user ID and pasted
            ' directly into an IN list. It must therefore already be a list of values in SQL form.
            Dim StrUserFilters As String = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "EMP_FILTERS", "", True, UCase(Session.Item("gs_UserID")))
            ' The user filter applies only when the filter checkbox is ticked and the setting is
            ' not empty. Otherwise all matching employees are returned.
            If chkFilters.Checked = True Then
                If StrUserFilters <> "" Then
                    StrSQL &= " AND EmployeeID IN (" & StrUserFilters & ") "
                End If
            End If
            StrSQL &= " ORDER BY EmployeeID;"
            Dim DtVendorIDsTableAjax As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), StrSQL, 1, 10, 1000, True)
            ' The session key must match the name passed to GetItems in the vendor box's onkeyup
            ' handler.
            Session("VendorIDsTableAjax") = DtVendorIDsTableAjax
        Catch ex As Exception
        Finally
        End Try
    End Sub
    
    ''' <summary>
    ''' Rebuilds client-side handlers on every render, so they always reflect the latest control
    ''' state after postback events have run.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The PO list box posts back on focus only when HiddnDoPostBkPONO is 1, and its list image
        ' is shown only while the box is visible.
        If TxtBxAjxListPON.Visible = True Then
            TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
            ImgListPONOS.Visible = True
        Else
            ImgListPONOS.Visible = False
        End If
        TxtAjxVendor.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorIDsTableAjax',true)")
        TxtAjxVendor.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtAjxVendor')")
        TxtAjxVendor.Attributes.Add("autocomplete", "off")
        ' fp_SetAjaxAttributes is called only when this session flag is True.
        If Session("SetShipToAddrs_AjxAttribs") = True Then
            fp_SetAjaxAttributes()
        End If
        ' The two branches differ only in the flts value, True or False, passed to frmList. That
        ' value follows the filter checkbox.
        If chkFilters.Checked = True Then
            ' The ship-to selection chooses which txtBx and ReqObj values the popup receives and
            ' which filter panel is shown. Case 3 sets no onclick on the list image and hides both
            ' panels.
            Select Case cmbShipTo.SelectedIndex
                Case 0
                    ' The popup writes its choice into txtShipToAjx and sets Hidden3 to 1. When
                    ' txtShipToAjx next gains focus, its onfocus handler posts back so the server
                    ' sees the chosen address.
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=0&reqtextbxName=txtShipToAjx&flts=True&SkipEmployeeControl=" & Session.Item("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                    FilterClient.Visible = True
                    FilterProjAddrs.Visible = False
                Case 1
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=12&ReqObj=0&reqtextbxName=txtShipToAjx&flts=True&SkipEmployeeControl=" & Session.Item("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
                Case 2
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = True
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtShipToAjx&flts=True&SkipEmployeeControl=" & Session.Item("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                Case 3
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
            End Select
            ImgListItemForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=19&ReqObj=0&reqtextbxName=txtItemIDajxForPoDet&flts=True&SkipEmployeeControl=" & Session.Item("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackActivity').value=1;")
            ' The vendor list always passes EmpMNGR, status and CRul and names TxtAjxVendor as the
            ' target. It sets Hidden2 to trigger the focus postback.
            imgListVendorID.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=TxtAjxVendor&EmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1")

        Else
            Select Case cmbShipTo.SelectedIndex
                Case 0
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session.Item("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                    FilterClient.Visible = True
                    FilterProjAddrs.Visible = False
                Case 1
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=12&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session.Item("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
                Case 2
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session.Item("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = True
                Case 3
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
            End Select
            ImgListItemForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=19&ReqObj=0&reqtextbxName=txtItemIDajxForPoDet&flts=false&SkipEmployeeControl=" & Session.Item("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackActivity').value=1;")
            imgListVendorID.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=TxtAjxVendor&EmpMNGR=True&status=1&CRul=False&flts=false','List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1")
        End If
        ImgListShipToAddress.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListShipToAddress.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' Each onfocus handler posts back only when its hidden flag is 1. Focusing the box by hand
        ' without using the popup does not post back.
        txtItemIDajxForPoDet.Attributes.Add("onfocus", "if(document.getElementById('HiddencDoPostBackActivity').value==1) __doPostBack('txtItemIDajxForPoDet','');")
        txtShipToAjx.Attributes.Add("onfocus", "if(document.getElementById('Hidden3').value==1) __doPostBack('txtShipToAjx','');")
        txtProjectIDajxForPoDet.Attributes.Add("onfocus", "if(document.getElementById('HiddencDoPostBackProject').value==1) __doPostBack('txtProjectIDajxForPoDet','');")

        ImgListItemForPoDet.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListItemForPoDet.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' GetItems receives the name of the session table to search, so each box needs a matching
        ' table stored in Session.
        txtItemIDajxForPoDet.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ActivityExpenseTableAjx',true)")
        txtItemIDajxForPoDet.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtItemIDajxForPoDet')")
        txtItemIDajxForPoDet.Attributes.Add("autocomplete", "off")

        txtProjectIDajxForPoDet.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cProjectTableAjaxForPoDetails',true)")
        txtProjectIDajxForPoDet.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectIDajxForPoDet')")
        txtProjectIDajxForPoDet.Attributes.Add("autocomplete", "off")

        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POIDTableAjax',true)")
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")

        TxtAjxVendor.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('TxtAjxVendor','');")
        ' Both clone handlers are cleared first, so a disabled clone button is left with no script
        ' at all.
        CmdClone.Attributes.Remove("onclick")
        LnkClone.Attributes.Remove("href")
        If CmdClone.Enabled = True Then
            ' When the view link reads "Create New PO", the current PO number is in
            ' TxtBxAjxListPON; otherwise it is in TxtPONOAjx. The value is encoded before it goes
            ' into the script URL.
            CmdClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../PurchaseOrder/POClone.aspx?PONumberToBeCloned=" & fp_QueryValueForScript(CStr(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))) & "','POClone','status=0,top=300,left=250,toolbar=0,height=370,scrollbars=0,resizable=1, width=470'); Nwnd.focus();return false;")
            LnkClone.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../PurchaseOrder/POClone.aspx?PONumberToBeCloned=" & fp_QueryValueForScript(TxtBxAjxListPON.Text) & "','POClone','status=0,top=300,left=250,toolbar=0,height=370,scrollbars=0,resizable=1, width=470'); Nwnd.focus();")
        Else
            CmdClone.Attributes.Remove("onclick")
            LnkClone.Attributes.Remove("href")
        End If
        ' The inactivation warning is wired only while the PO is marked active.
        If ChkIsActive.Checked = True Then
            fp_AttributesForInactivatingPO()
        End If
        ' Delete confirmations are cleared up front. If the grid is empty, hidden or has no
        ' selection, the delete controls carry no prompt.
        cmdDelete.Attributes.Remove("onclick")
        lnkDelete.Attributes.Remove("onclick")
        Try
            If GridPODetail.Items.Count > 0 And GridPODetail.Visible = True Then
                If GridPODetail.SelectedIndex <> -1 Then
                    ' If items have been received against the selected line, the stronger warning
                    ' is used and Exit Sub skips the detail count below.
                    If fp_chkIfItemsReceived(GridPODetail.SelectedItem.Cells(1).Text) > 0 Then
                        msg = "The purchase order you are trying to delete \nhas items received against it. Are you sure \nyou want to delete this purchase order and \nthe history of items received against it?"
                        cmdDelete.Attributes.Remove("onclick")
                        lnkDelete.Attributes.Remove("onclick")
                        cmdDelete.Attributes.Add("onclick", "javascript:return confirm('" & msg & "')")
                        lnkDelete.Attributes.Add("onclick", "javascript:return confirm('" & msg & "')")
                        Exit Sub
                    Else
                        cmdDelete.Attributes.Remove("onclick")
                        lnkDelete.Attributes.Remove("onclick")
                    End If
                End If
                If GridPODetail.SelectedIndex <> -1 Then
                    Dim POID As String
                    ' The PO's POID is looked up by number. Single quotes in the number are
                    ' doubled so that they stay inside the SQL literal.
                    POID = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(CStr(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)), "'", "''") & "'", Session("cnGlobal"))

                    Dim strSQLPO_Count As String
                    ' Jet takes a GUID literal written {guid {X}}, while other providers compare
                    ' against the quoted string '{X}'.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQLPO_Count = "Select COUNT(*) FROM PurchaseorderDetail where POID={guid {" & POID & "}};"
                    Else
                        strSQLPO_Count = "Select COUNT(*) FROM PurchaseorderDetail where POID='{" & POID & "}';"
                    End If
                    Dim cmdCOUNT As New OleDb.OleDbCommand(strSQLPO_Count, Session("cnGlobal"))
                    Dim Count1 As Integer
                    Try
                        ' Count1 stays 0 when the count is DBNull.
                        If Not IsDBNull(cmdCOUNT.ExecuteScalar()) Then
                            Count1 = cmdCOUNT.ExecuteScalar()
                        End If
                    Catch ex As Exception
                        ' On a query error the method returns with both delete controls still
                        ' cleared.
                        Exit Sub
                    Finally
                        cmdCOUNT.Dispose()
                    End Try

                    ' A count of 1 means the selected line is the PO's only detail, so the prompt
                    ' names the whole PO using its custom session label. For example, a PO with
                    ' three detail lines gets the "Delete This Item" prompt instead.
                    If Count1 = 1 Then
                        cmdDelete.Attributes.Add("onclick", "javascript:return confirm('Are You Sure to Delete The " & Session("PurchaseOrder_CustomLabel") & "?')")
                        lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are You Sure to Delete The " & Session("PurchaseOrder_CustomLabel") & "?')")
                    Else
                        cmdDelete.Attributes.Remove("onclick")
                        lnkDelete.Attributes.Remove("onclick")
                        cmdDelete.Attributes.Add("onclick", "javascript:return confirm('Are You Sure to Delete This Item.?')")
                        lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are You Sure to Delete This Item.?')")
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    
    ''' <summary>
    ''' Makes a text value fit inside a single-quoted script URL: it URL-encodes the value first and
    ''' then escapes it for a JavaScript string. A null becomes an empty string, and "PO 7&amp;8"
    ''' becomes "PO+7%268".
    ''' </summary>
    Private Function fp_QueryValueForScript(ByVal value As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(If(value, "")))
    End Function

    ''' <summary>
    ''' Attaches a client warning to the active checkbox when the current PO has received items. It
    ''' is skipped for a PO still in "new" mode.
    ''' </summary>
    Sub fp_AttributesForInactivatingPO()
        If Session.Item("OprsnMode") <> "new" Then
            Dim StrSQL As String
            ' Counts receipt rows reachable from the PO through its detail lines, so a PO with two
            ' received rows across its details gives 2.
            StrSQL = "SELECT Count(PurchaseOrder.PONumber) FROM (PurchaseOrder  " & _
                     "INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID =  PurchaseOrderDetail.POID) " & _
                     "INNER JOIN PurchaseOrderReceived ON PurchaseOrderDetail.PODetailID = PurchaseOrderReceived.PODetailID " & _
                     "where PurchaseOrder.PONumber=? ;"
            Dim cmdcount1 As New OleDb.OleDbCommand(StrSQL, Session("cnGlobal"))
            ' OleDb binds the ? marker by position, so the parameter name is not used for
            ' matching. The PO number comes from the same textbox choice as the clone and delete
            ' logic.
            cmdcount1.Parameters.AddWithValue("@PONumber", IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))
            Dim intRecs As Integer
            Try
                ' intRecs stays 0 if the count is DBNull or the query fails.
                If Not IsDBNull(cmdcount1.ExecuteScalar()) Then
                    intRecs = cmdcount1.ExecuteScalar()
                End If
            Catch ex As Exception
            Finally
                cmdcount1.Dispose()
            End Try
            ' With any receipts, clicking the checkbox runs MsgInCaseChangedToInactivePO.
            ' Otherwise the checkbox has no onclick handler.
            If intRecs > 0 Then
                ChkIsActive.Attributes.Remove("onclick")
                ChkIsActive.Attributes.Add("onclick", "javascript:MsgInCaseChangedToInactivePO()")
            Else
                ChkIsActive.Attributes.Remove("onclick")
            End If
        End If
    End Sub

End Class
