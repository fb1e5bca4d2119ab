' Prepares the expense log form before it is sent to the browser, and fills the lookup tables used
' by its client-side lookups. The view mode in cmbViewBy decides which box holds which ID: with
' index 0 or 2 the first box (txtEmpProj) holds the employee or vendor ID and the second
' (txtEmpProj2) holds the project ID, and index 1 swaps them. Page_PreRender may force the user's
' own ID into a box and may call txtEmpProj_TextChanged directly. It then rebuilds every lookup
' popup script from the boxes' current values and stores the project's contract-expense flag in
' Session. txtEmpProj_TextChanged configures obj_GetDataTable from Session settings and caches the
' active employee, vendor, project and expense tables in Session. The two methods share state
' through Session keys such as gs_ELFocusID and the hidden HdnDoPostBKtxtEmpProj2 flag.
Imports System.Data.OleDb

Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

    ''' <summary>
    ''' Runs after postback events such as TextChanged, so the popup scripts built here see any ID
    ''' forced into a box below. The restrictions come first and the ID encoding follows, so the
    ''' encoded values include a forced user ID.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim l_EmpID As String = String.Empty
        Dim l_ProjId As String = String.Empty
        ' The user ID is forced into a box only for a signed-in user who is not SUPERVISOR, lacks
        ' read-all-employee rights and lacks employee-manager rights.
        If Session("gs_UserID") <> "" And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            If Session("giELReadAllEmpData") = False Then
                ' Employee managers fall through the empty branch and keep both boxes editable.
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                Else
                    ' For example, user "JDOE" in view 0 or 2 gets "JDOE" locked in txtEmpProj,
                    ' while in view 1 "JDOE" is locked in txtEmpProj2 and txtEmpProj stays
                    ' editable.
                    If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                        txtEmpProj.Text = Session("gs_UserID")
                        txtEmpProj.ReadOnly = True
                        txtEmpProj2.ReadOnly = False
                    Else
                        txtEmpProj2.Text = Session("gs_UserID")
                        txtEmpProj2.ReadOnly = True
                        txtEmpProj.ReadOnly = False
                    End If
                End If
            End If
            If Not Session("UseProjectCtrl") Is Nothing Then
                If Session("UseProjectCtrl") = "True" Then
                    ' Calls the handler directly with e as Nothing, so the Session lookup tables
                    ' are rebuilt on every render while project control is on. Because sender is
                    ' txtEmpProj, focus is set to txtEmpProj2.
                    txtEmpProj_TextChanged(txtEmpProj, Nothing)
                End If
            End If
        End If

        ' Applies the same box-to-ID mapping as the handler. Both values are URL-encoded and then
        ' JavaScript-encoded, because each one lands inside a query string that sits inside a
        ' quoted script literal.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            l_EmpID = fs_JsUrlValue(txtEmpProj.Text)
            l_ProjId = fs_JsUrlValue(txtEmpProj2.Text)
        Else
            l_EmpID = fs_JsUrlValue(txtEmpProj2.Text)
            l_ProjId = fs_JsUrlValue(txtEmpProj.Text)
        End If

        'It should be calling the list form with 1. Employee, 2.Project and 3. Vendor
        If cmbViewBy.SelectedIndex = 0 Then
            ' Labels come from Session custom labels, so changing the view mode relabels the boxes
            ' on the same render.
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            ' The popup URL carries the view index, the permission flags, both current IDs and the
            ' filter checkbox state. txtBx and reqtextbxName tell frmList.aspx which box the
            ' chosen value belongs to.
            EmployeeListIcon.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=el&txtBx=1&ReqObj=" & cmbViewBy.SelectedIndex & _
            "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & _
            "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & l_EmpID & "&CRul=True" & "&cPID=" & l_ProjId & _
            "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")

            ' Besides opening the popup, this link sets the hidden HdnDoPostBKtxtEmpProj2 to 1.
            ' The onfocus script on txtEmpProj2 and txtEmpProj_TextChanged both read that flag.
            ' SkipEmployeeControl is passed on this second link in views 0 and 2, and on the first
            ' link in view 1.
            _employeeLookupLink2.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=el&txtBx=2&ReqObj=" & cmbViewBy.SelectedIndex & _
            "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & _
            "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & l_EmpID & "&CRul=True" & "&cPID=" & l_ProjId & _
            "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0');document.getElementById('HdnDoPostBKtxtEmpProj2').value=1;")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
            ' In project view the second box can hold an employee or a vendor, so its label joins
            ' both custom labels, for example "Employee/Vendor:".
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"

            EmployeeListIcon.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=el&txtBx=1&ReqObj=" & cmbViewBy.SelectedIndex & _
            "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & _
            "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & l_EmpID & "&CRul=True" & "&cPID=" & l_ProjId & _
            "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")

            _employeeLookupLink2.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=el&txtBx=2&ReqObj=" & cmbViewBy.SelectedIndex & _
            "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & _
            "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & l_EmpID & "&CRul=True" & "&cPID=" & l_ProjId & _
            "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0');document.getElementById('HdnDoPostBKtxtEmpProj2').value=1;")
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            ' Vendor view keeps the project in the second box, the same as employee view.
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"

            EmployeeListIcon.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=el&txtBx=1&ReqObj=" & cmbViewBy.SelectedIndex & _
            "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & _
            "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & l_EmpID & "&CRul=True" & "&cPID=" & l_ProjId & _
            "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")

            _employeeLookupLink2.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=el&txtBx=2&ReqObj=" & cmbViewBy.SelectedIndex & _
            "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & _
            "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & l_EmpID & "&CRul=True" & "&cPID=" & l_ProjId & _
            "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0');document.getElementById('HdnDoPostBKtxtEmpProj2').value=1;")
        End If

        ''Adding Attributes to calling List form for Expense lookup
        lstExpense.Attributes.Add("href", "javascript:OpenCustomizedPage('frmList.aspx?frm=el&txtBx=4&ReqObj=" & cmbViewBy.SelectedIndex & _
        "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & _
        "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & l_EmpID & "&cPID=" & l_ProjId & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")

        ' The href version of this lookup omits PC, reqtextbxName and flts. Only the onclick
        ' version raises the HdnDoPostBkExpnLst flag.
        lstExpense.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=el&txtBx=4&ReqObj=" & cmbViewBy.SelectedIndex & _
        "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & _
        "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & l_EmpID & "&cPID=" & l_ProjId & _
        "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtExpense&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0');document.getElementById('HdnDoPostBkExpnLst').value=1;")

        'Calculation on change of these Tex fields
        txtUnits.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount('txtUnits','" & System.Web.HttpUtility.JavaScriptStringEncode(txtCost.Text) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(txtMU.Text) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(txtUnits.Text) & "');")
        ' The cost, markup and units values are baked into the script at render time and
        ' JavaScript-encoded, so a quote in a box cannot end the literal. Units and cost also run
        ' CheckOverFlow before calcAmount.
        txtCost.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount('txtCost','" & System.Web.HttpUtility.JavaScriptStringEncode(txtCost.Text) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(txtMU.Text) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(txtUnits.Text) & "');")
        ' Markup skips the CheckOverFlow call that units and cost make.
        txtMU.Attributes.Add("onblur", "javascript:calcAmount('txtMU','" & System.Web.HttpUtility.JavaScriptStringEncode(txtCost.Text) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(txtMU.Text) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(txtUnits.Text) & "');")

        'Adding Attribute to the Txt_MU field to Catch the tab Key which was calculating twice
        txtMU.Attributes.Add("onkeydown", "javascript:catchTab(event)")
        'Adding Attribute to the Txt_EmpProj2 field to postback on focus so to fill validate the fields are entered
        txtEmpProj2.Attributes.Add("onfocus", "if(document.getElementById('HdnDoPostBKtxtEmpProj2').value==1) __doPostBack('txtEmpProj2','');")

        ' Both branches set visibility explicitly, so a change to the Session flag takes effect on
        ' the next render whatever the previous state was.
        If Session("gi_ELShowMarkup") = False Then
            Me._markupLabel.Visible = False
            Me.txtMU.Visible = False
        Else
            Me._markupLabel.Visible = True
            Me.txtMU.Visible = True
        End If

        If Session("gi_ELShowCostAmount") = False Then
            ' Grid column 9 is toggled together with the cost label and box, so reordering the
            ' grid's columns changes which column this hides.
            Me.gridEL.Columns(9).Visible = False
            Me.lblCost.Visible = False
            Me.txtCost.Visible = False
        Else
            Me.gridEL.Columns(9).Visible = True
            Me.lblCost.Visible = True
            Me.txtCost.Visible = True
        End If


        Dim ls_ProjID As String = ""
        ' Picks the project ID with the same mapping: the second box in views 0 and 2, the first
        ' box in view 1. Any other index leaves it empty.
        Select Case cmbViewBy.SelectedIndex

            Case 0 'View Selected - Employee

                'Condition to check whether Contains Billable Expenses in the project setup form.
                ls_ProjID = txtEmpProj2.Text.Trim

            Case 1 ' View Selected - Project
                'Condition to check whether Contains Billable Expenses in the project setup form.
                ls_ProjID = Me.txtEmpProj.Text.Trim

            Case 2 'View selected - Vendors
                'Condition to check whether Contains Billable Expenses in the project setup form.
                ls_ProjID = txtEmpProj2.Text.Trim
        End Select
        ' With an empty project ID no lookup runs, and Session("ExpPartofContract") keeps whatever
        ' value it had before.
        If ls_ProjID <> "" Then
            ' OleDb binds "?" placeholders by position, so the parameter name added below is not
            ' used for matching.
            Dim ls_Query As String = "SELECT ExpPartofContract FROM Project WHERE ProjectID=?;"
            ' Uses the connection shared in Session("cnGlobal"). ExecuteReader runs outside the
            ' Try, so a failure while opening the reader is not caught here.
            Dim lcmd_ProjBillExpnQuery As New OleDbCommand(ls_Query, Session("cnGlobal"))
            lcmd_ProjBillExpnQuery.Parameters.AddWithValue("@ProjectID", ls_ProjID)
            Dim lddr_ProjBillExpnQuery As OleDbDataReader = lcmd_ProjBillExpnQuery.ExecuteReader
            Try
                'Return the Project Exists or Not
                If lddr_ProjBillExpnQuery.Read Then
                    If Not IsDBNull(lddr_ProjBillExpnQuery("ExpPartofContract")) Then
                        ' Only a stored value of exactly -1 sets the flag True, and any other
                        ' non-null value sets it False. A null value or an unknown project leaves
                        ' the earlier Session value in place.
                        If lddr_ProjBillExpnQuery("ExpPartofContract") = -1 Then
                            Session("ExpPartofContract") = True
                        Else
                            Session("ExpPartofContract") = False
                        End If
                    End If

                End If
            Catch ex As Exception
                ' Exit Sub inside Catch still runs the Finally block, so the reader is closed on
                ' failure too.
                Exit Sub
            Finally
                lcmd_ProjBillExpnQuery = Nothing
                ' Closing the reader frees the shared connection for the next command that uses
                ' it.
                lddr_ProjBillExpnQuery.Close()
                lddr_ProjBillExpnQuery = Nothing
            End Try
        Else
            Exit Sub
        End If

    End Sub

    'Encodes a value for use as a query string value inside a JavaScript string literal
    Private Shared Function fs_JsUrlValue(ByVal value As String) As String
        ' URL-encoding comes first so that characters like "&" cannot add query parameters. For
        ' example, "A&B C" becomes "A%26B+C", and JavaScript-encoding then escapes anything that
        ' would break the quoted literal.
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(value))
    End Function

    'Function to check that required fields are Entered or not
    Private Function ff_CheckELRequiredFields() As Boolean
        ' Compares the empty string with each trimmed box in order: first box, second box,
        ' expense. The first empty one decides the alert and the focus target. All three alerts
        ' share one type and key, so at most one of them is registered per page.
        Dim ls_CheckReturn As String = ""
        If ls_CheckReturn = txtEmpProj.Text.Trim Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
            Session("gs_ELFocusID") = "txtEmpProj"
            Return False
        ElseIf ls_CheckReturn = txtEmpProj2.Text.Trim Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
            Session("gs_ELFocusID") = "txtEmpProj2"
            Return False
        ElseIf ls_CheckReturn = txtExpense.Text.Trim Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Please enter Expense ID first.'); </script>")
            Session("gs_ELFocusID") = "txtExpense"
            Return False
        End If
        Return True
    End Function

    'EVENT: TEXT_CHANGED of txtEmpProj as Textboxes shares the same event 
    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpProj2.TextChanged, txtEmpProj.TextChanged
        ' Handles both lookup boxes and is also called from Page_PreRender. l_Emp_ProjID ends up
        ' holding the project ID for the name lookup at the end.
        Dim l_Emp_ProjID As String = ""
        ' For example, in view 0 with "JDOE" in the first box and "P100" in the second, the
        ' employee is "JDOE" and the project is "P100". In view 1 the boxes swap roles.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then ' Employee
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
            l_Emp_ProjID = txtEmpProj2.Text

            ' A direct call with no sender leaves the focus target unchanged. Otherwise, editing
            ' the first box moves focus to the second, and editing the second moves it to the
            ' expense box.
            If sender Is Nothing Then
            Else
                If CType(sender, System.Web.UI.WebControls.TextBox).ID = "txtEmpProj" Then
                    Session("gs_ELFocusID") = "txtEmpProj2"
                Else
                    Session("gs_ELFocusID") = "txtExpense"
                End If
            End If

        Else
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
            l_Emp_ProjID = txtEmpProj.Text

            If CType(sender, System.Web.UI.WebControls.TextBox).ID = "txtEmpProj" Then
                Session("gs_ELFocusID") = "txtEmpProj2"
            Else
                Session("gs_ELFocusID") = "txtExpense"
            End If

        End If

        ' Every filter property is set before the GetDataTable calls below, because those calls
        ' read the object's current settings.
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        'Code to declare the System variable that holds the maximum number of records to be retrieve in AJAX purpose
        'Defined to over come the reduction of loading time.
        If Not Session("MaximumRecords") Is Nothing Then
            ' With no Session limit set, up to 1000 records are requested.
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        If Not Session("UseProjectCtrl") Is Nothing Then
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        Else
            obj_GetDataTable.ProjectControl = False
        End If
        obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")

        'Declare the Employee Vendor Object for automatic prepopulate the Label from the Employee or Vendor Name from the table
        Session("ExpEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.EmpVen, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.ExpenseLogPage)
        'Declare the Employee Object for automatic prepopulate the Label from the Employee Name from the table
        Session("ExpEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Employees, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.ExpenseLogPage)
        'Declare the Vendor Object for automatic prepopulate the Label from the Vendor table 
        Session("ExpVendorTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Vendors, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.ExpenseLogPage)
        'Declare the Project Object for automatic prepopulate the Label from the Project Name from the table 
        Session("ExpProjectTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Projects, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.ExpenseLogPage)
        'Declare the Expenses object to hold the user-defined table names to depict in the tab in runtime.
        Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Expenses, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.ExpenseLogPage)

        fp_SaveDisplaySettings()

        ' Only runs after the second-box lookup link raised the hidden flag. It then checks the
        ' two boxes and fills the project name.
        If Request.Form("HdnDoPostBKtxtEmpProj2") = 1 Then

            Dim ls_CheckReturn As String = ""

            ' Unlike ff_CheckELRequiredFields, this check ignores the expense box and does not
            ' stop early. The project name lookup below still runs after the alert.
            If ls_CheckReturn = txtEmpProj.Text.Trim Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
                Session("gs_ELFocusID") = "txtEmpProj"
            ElseIf ls_CheckReturn = txtEmpProj2.Text.Trim Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
                Session("gs_ELFocusID") = "txtEmpProj2"
            End If
            ' Single quotes are doubled so the ID stays inside the SQL literal. For example,
            ' "O'Hara" is sent as 'O''Hara'.
            Me.txtProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID = '" & l_Emp_ProjID.Replace("'", "''") & "';", System.Web.HttpContext.Current.Session("cnGlobal"))
        End If

    End Sub

    ''' <summary>
    ''' Returns whatever fs_callBackResponse holds when the framework asks for the callback result.
    ''' That value is sent back unchanged to the client script that started the callback.
    ''' </summary>
    Public Function GetCallbackResult() As String Implements System.Web.UI.ICallbackEventHandler.GetCallbackResult

        Dim ls_Response As String

        ls_Response = fs_callBackResponse
        Return ls_Response
    End Function
End Class
