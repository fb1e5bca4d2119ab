Imports System.Web.UI.WebControls
Imports WebSuite.AJAXEngine
Imports WebSuite.BQENUMS
Imports WebSuite.DORVEDOR_EmployeeProjectData
Namespace ProjectControl2
    Partial Class Project_ProjectControl2
        Inherits System.Web.UI.Page

        ''' <summary>
        ''' Page fields are not kept between requests, so this starts as Nothing on every request.
        ''' Page_Load creates it once the selection check passes, the click handlers below use that
        ''' instance, and Page_PreRender replaces it with a fresh one to query the grid rows.
        ''' </summary>
        Private Obj_ProjCtrl2 As EmployeeProjectData 'WS Version 2.1

        ''' <summary>
        ''' Copies the form into the data object, inserts one control line, alerts the result and
        ''' logs a "New" event. Both group flags come from the single txtIsGroup marker and are set
        ''' only when their ID box is non-empty. For example, activity "A1" with marker " IsGroup "
        ''' sets IsGroup True, while an empty expense box leaves IsExpGroup untouched.
        ''' </summary>
        Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
            Obj_ProjCtrl2.ProjectID = txtProject.Text
            Obj_ProjCtrl2.ExpenseID = txtExpense.Text
            Obj_ProjCtrl2.ActivityID = txtActivity.Text
            If txtActivity.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsGroup = True
                Else
                    Obj_ProjCtrl2.IsGroup = False
                End If
            End If
            If txtExpense.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsExpGroup = True
                Else
                    Obj_ProjCtrl2.IsExpGroup = False
                End If
            End If
            ' Hours are assigned as raw text, and only when the trimmed box is non-blank. Units
            ' follow the same rule below, so a blank box leaves that property as the new instance
            ' from Page_Load holds it.
            If Not txtControlHours.Text.Trim.Equals(String.Empty) Then
                Obj_ProjCtrl2.ControlHours = txtControlHours.Text
            End If
            If Not txtControlUnits.Text.Trim.Equals(String.Empty) Then
                Obj_ProjCtrl2.ControlUnits = txtControlUnits.Text
            End If
            ' The Boolean from InsertRecord decides only whether Save is locked. The confirmation
            ' alert and the field clearing below happen on failure too.
            Dim blnisValid As Boolean = Obj_ProjCtrl2.InsertRecord()

            If blnisValid Then
                ' Page_PreRender runs later in this same request. When security is on, it resets
                ' Save from the insert permission, so this lock holds only when security is off.
                btnSave.Enabled = False
                lnkSave.Enabled = False
            End If
            ' Every handler on this page registers under the same type and "Alert1Message" key.
            ' RegisterStartupScript keeps only the first script registered with a given type and
            ' key, so at most one alert is emitted per request.
            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
            ' Employee and project are kept so another activity or expense line can be added for
            ' the same pair. Only the line-specific boxes and the group marker are emptied.
            txtActivity.Text = String.Empty
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtExpense.Text = String.Empty
            txtIsGroup.Text = String.Empty
            ' txtProject still holds its value here, so the log records the project that was
            ' saved. Session("gs_UserID").ToString throws if that session entry is absent.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "New", txtProject.Text)
        End Sub

        ''' <summary>
        ''' Link counterpart of btnSave_Click with the same field mapping and insert. It leaves Save
        ''' enabled, leaves txtIsGroup as it is and writes no event log entry.
        ''' </summary>
        Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
            Obj_ProjCtrl2.ProjectID = txtProject.Text
            Obj_ProjCtrl2.ExpenseID = txtExpense.Text
            Obj_ProjCtrl2.ActivityID = txtActivity.Text
            If txtActivity.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsGroup = True
                Else
                    Obj_ProjCtrl2.IsGroup = False
                End If
            End If
            If txtExpense.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsExpGroup = True
                Else
                    Obj_ProjCtrl2.IsExpGroup = False
                End If
            End If
            If Not txtControlHours.Text.Trim.Equals(String.Empty) Then
                Obj_ProjCtrl2.ControlHours = txtControlHours.Text
            End If
            If Not txtControlUnits.Text.Trim.Equals(String.Empty) Then
                Obj_ProjCtrl2.ControlUnits = txtControlUnits.Text
            End If
            Dim blnisValid As Boolean = Obj_ProjCtrl2.InsertRecord()
            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
            txtActivity.Text = String.Empty
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtExpense.Text = String.Empty
        End Sub

        ''' <summary>
        ''' Drops the four lookup tables that fp_FillDataTable and txtProject_TextChanged keep in
        ''' session, so the next visit rebuilds them. Redirect with True ends the response, so
        ''' Page_PreRender does not run for this request.
        ''' </summary>
        Protected Sub btnClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click
            Session.Remove("ProjCtrl2Proj")
            Session.Remove("ProjCtrl2EV")
            Session.Remove("ProjCtrl2Act")
            Session.Remove("ProjCtrl2Exp")
            If Not Obj_ProjCtrl2 Is Nothing Then
                Obj_ProjCtrl2 = Nothing
            End If
            Me.Page.Dispose()
            Response.Redirect("projectcontrol.aspx", True)
        End Sub

        ''' <summary>
        ''' Same steps as btnClose_Click, for the link version of Close.
        ''' </summary>
        Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
            Session.Remove("ProjCtrl2Proj")
            Session.Remove("ProjCtrl2EV")
            Session.Remove("ProjCtrl2Act")
            Session.Remove("ProjCtrl2Exp")
            If Not Obj_ProjCtrl2 Is Nothing Then
                Obj_ProjCtrl2 = Nothing
            End If
            Me.Page.Dispose()
            Response.Redirect("projectcontrol.aspx", True)
        End Sub

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' The gate reads the session value late-bound. An absent entry is Nothing, which VB
            ' compares as equal to False, so a missing permission also shows the message.
            ' Response.End then stops the request.
            If Session("MainSecurity_PROJECTCONTROL") = False Then '19462
                Response.Write("<center><font face=Arial><b>You don't have Web Suite Permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If
            'START: AA-206
            If Session("ProjIdSelecte") <> "" Then
                'Do Nothing.
            Else
                ' Without a selected project or employee ID, the page stops here. A missing entry
                ' is Nothing, which VB treats as equal to "", so it exits as well. The data object
                ' is then never created and no lookup tables are filled. Page_PreRender repeats
                ' the same check.
                Exit Sub
            End If
            'END: AA-206
            If Session("gb_SecurityOn") = True Then
                ' PCSecurity is indexed late-bound. Element 0 holds the view right checked here,
                ' and Page_PreRender reads elements 1 and 2 as the modify and insert rights.
                If Session("PCSecurity")(0) = 0 Then
                    Response.Write("<left><font face=Arial><b>You don't have Web Suite Permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                    Response.End()
                End If
            End If
            ' On each request the page instance is new, so this is Nothing whenever execution
            ' reaches this line. The object is therefore built on every request that passes the
            ' checks above.
            If Obj_ProjCtrl2 Is Nothing Then
                ' A provider of "JET" in any letter case selects the MSAccess dialect, and any
                ' other value selects SQL. Both use the same OleDb connection stored under
                ' cnGlobal. The same choice is repeated in fp_FillDataTable, Page_PreRender and
                ' txtProject_TextChanged.
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    Obj_ProjCtrl2 = New EmployeeProjectData(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
                Else
                    Obj_ProjCtrl2 = New EmployeeProjectData(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
                End If
            End If
            gp_AddGlobalClientVar(Me.Page)

            ' The lookup tables, button hover attributes and grid styling are set only on the
            ' first request. Postbacks keep using the session tables that this call stores.
            If Not Me.Page.IsPostBack Then
                fp_FillDataTable()
                ControlAttributes()
                gp_SetCSSGrid(gridEmpControlData)
            End If


            ' Labels are rebuilt on every request from the custom names. For example, an
            ' Activity_CustomLabel of "Task" gives "Task ID".
            lblActivity.Text = Session("Activity_CustomLabel") & " ID"

            lblEmployeeID.Text = Session("gs_Employee_CusLabels_0") & " ID"
            lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID"
            lblExpense.Text = Session("EC_CustomLabel") & " ID"

            ' These column indexes must match the grid markup and the cells read in
            ' grdEmployeeProjectData_SelectedIndexChanged. Column 2 is the employee and 3 the
            ' project. Column 4 is the activity or expense ID, 5 the hours or units, and 6 the
            ' expense flag.
            With gridEmpControlData
                .Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
                .Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                .Columns(4).HeaderText = "ID"
                .Columns(5).HeaderText = "Units"
                .Columns(6).HeaderText = "Is " & Session("EC_CustomLabel")
            End With
            'START: AA-206
            If Session("ProjIdSelecte") <> "" Then
                Session("ViewbyReturn") = Session("Viewby")
                ' Viewby holds one of the custom labels, and comparing against them picks the view
                ' mode. Page_Load runs before the click handlers, so on every postback the box for
                ' the current view is refilled with the selected ID before a handler reads it.
                ' This also refills a project box that btnNew_Click emptied.
                If Session("Viewby") = Session("gs_Project_CusLabels_0") Then
                    txtProject.Text = Session("ProjIdSelecte")
                ElseIf Session("Viewby") = Session("gs_Employee_CusLabels_0") Then
                    txtEmployee.Text = Session("ProjIdSelecte")
                End If
            End If
            'END: AA-206
        End Sub

        ''' <summary>
        ''' The hover attributes swap a button's image between a glow version and a plain one.
        ''' Save's client onclick returns formValidation(), so a false result stops the postback
        ''' before any server handler runs.
        ''' </summary>
        Private Sub ControlAttributes()
            btnClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
            btnClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")
            btnSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/saveglow.gif')")
            btnSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/save.gif')")
            btnNew.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/Newglow.gif')")
            btnNew.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/New.gif')")
            cmddelete.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/deleteglow.gif')")
            cmddelete.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/delete.gif')")
            cmdUpdate.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/updateglow.gif')")
            cmdUpdate.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/update.gif')")

            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/control_hours.htm','false')")
            btnSave.Attributes.Add("onclick", "javascript:return formValidation();")
        End Sub

        ''' <summary>
        ''' Loads the clicked row into the form and switches to edit mode. Cell 1 goes into the
        ''' hidden lineid, which is the key that Update and Delete require. The chkIsExpense
        ''' checkbox decides whether cells 4 and 5 hold an expense ID and units or an activity ID
        ''' and hours. The unused pair is cleared and made read-only. If the row has no such
        ''' checkbox, only employee and project are filled.
        ''' </summary>
        Protected Sub grdEmployeeProjectData_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEmpControlData.SelectedIndexChanged

            lineid.Value = gridEmpControlData.SelectedItem.Cells(1).Text
            txtEmployee.Text = gridEmpControlData.SelectedItem.Cells(2).Text
            txtProject.Text = gridEmpControlData.SelectedItem.Cells(3).Text

            If Not CType(gridEmpControlData.SelectedItem.FindControl("chkIsExpense"), CheckBox) Is Nothing Then
                If CType(gridEmpControlData.SelectedItem.FindControl("chkIsExpense"), CheckBox).Checked Then
                    txtExpense.Text = gridEmpControlData.SelectedItem.Cells(4).Text
                    txtControlUnits.Text = gridEmpControlData.SelectedItem.Cells(5).Text
                    'odd 45731 - Clear the "unused" values 
                    txtActivity.Text = ""
                    txtControlHours.Text = ""
                    ' Date: 10/13/2010
                    ' Reason: Read Only textbox is not working
                    ' Changes made
                    txtActivity.ReadOnly = True
                    txtControlHours.ReadOnly = True
                    txtExpense.ReadOnly = False
                    txtControlUnits.ReadOnly = False
                    '-------------------------
                Else
                    txtActivity.Text = gridEmpControlData.SelectedItem.Cells(4).Text
                    txtControlHours.Text = gridEmpControlData.SelectedItem.Cells(5).Text
                    'odd 45731 - Clear the "unused" values 
                    txtExpense.Text = ""
                    txtControlUnits.Text = ""
                    ' Date: 10/13/2010
                    ' Reason: Read Only textbox is not working
                    ' Changes made
                    txtActivity.ReadOnly = False
                    txtControlHours.ReadOnly = False
                    txtExpense.ReadOnly = True
                    txtControlUnits.ReadOnly = True
                    '-------------------------
                End If
            End If
            ' Editing a selected row disables insert and enables Update and Delete. With security
            ' on, Page_PreRender may override these from the permission array later in this
            ' request.
            btnSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = True
            lnkUpdate.Enabled = True
            cmddelete.Enabled = True
            lnkDelete.Enabled = True

        End Sub

        ''' <summary>
        ''' Builds the lookup tables that the client autocomplete reads by session key.
        ''' ProjectFieldNames joins ID and name with " |. ", the same separator that gf_HideListBox
        ''' receives in Page_PreRender. For example, project P100 named Bridge displays as "P100 |.
        ''' Bridge". In employee view, the projects come from the control-project table for the
        ''' selected employee. Otherwise all active projects are listed.
        ''' </summary>
        Private Sub fp_FillDataTable()
            Dim objp As GetDataTables = Nothing
            If Session("gs_DataProvider").ToUpper = "JET" Then
                objp = New GetDataTables(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
            Else
                objp = New GetDataTables(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
            End If
            objp.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"


            If Session("Viewby") = Session("gs_Employee_CusLabels_0") Then
                ' Page_Load calls this only after the ProjIdSelecte check has passed, so the value
                ' is non-empty here and ToString is safe.
                objp.CurrentEmployeeID = Session("ProjIdSelecte").ToString.Trim
                Session("ProjCtrl2Proj") = objp.GetDataTable(DORVEDOR_TableName.ControlProject, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl)
            Else
                Session("ProjCtrl2Proj") = objp.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage)
            End If

            ' These settings sit on the same objp, so they are in place for the three GetDataTable
            ' calls at the end of this method.
            objp.CurrentProjectID = Session("ProjIdSelecte").ToString.Trim

            objp.ProjectControl = CBool(Session("UseProjectCtrl"))
            objp.GetAllEmployeeData = True
            ' On first load the entry boxes start empty and Save is enabled, which puts the page
            ' in insert mode.
            txtExpense.Text = String.Empty
            txtActivity.Text = String.Empty
            txtEmployee.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtControlUnits.Text = String.Empty
            btnSave.Enabled = True
            lnkSave.Enabled = True

            ' The keys ProjCtrl2EV, ProjCtrl2Act and ProjCtrl2Exp are the names that GetItemsPC
            ' receives in Page_PreRender. They are also the keys the Close handlers remove.
            Session("ProjCtrl2EV") = objp.GetDataTable(DORVEDOR_TableName.EmpVen, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage)
            Session("ProjCtrl2Act") = objp.GetDataTable(DORVEDOR_TableName.ControlActivity, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl)
            Session("ProjCtrl2Exp") = objp.GetDataTable(DORVEDOR_TableName.ControlExpenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl)
        End Sub

        ''' <summary>
        ''' Runs after every event handler, so the grid shows rows as they stand after any insert,
        ''' update or delete in this request. The permission flags set here also override button
        ''' states that the handlers set.
        ''' </summary>
        Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
            'START: AA-206
            If Session("ProjIdSelecte") <> "" Then
                'Do Nothing.
            Else
                Exit Sub
            End If
            'END: AA-206
            txtEmployee.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2EV',true)")
            txtEmployee.Attributes.Add("autocomplete", "off")
            txtEmployee.Attributes.Add("onblur", "javascript:gf_HideListBox('lstMatch', 'txtEmployee', 'ProjectControl', ' |. ')")

            txtExpense.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Exp',true)")
            txtExpense.Attributes.Add("autocomplete", "off")
            txtExpense.Attributes.Add("onblur", "javascript:onclicklist2()")

            txtProject.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Proj',true)")
            txtProject.Attributes.Add("autocomplete", "off")
            txtProject.Attributes.Add("onblur", "javascript:gf_HideListBox('lstMatch', 'txtProject', 'ProjectControl', ' |. ')")

            txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Act',true)")
            txtActivity.Attributes.Add("autocomplete", "off")
            txtActivity.Attributes.Add("onblur", "javascript:onclicklist2()")

            ' Hours and units are filtered by IsNumeric2 as the user types, and RatesEdited runs
            ' when focus leaves either box.
            txtControlHours.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
            txtControlUnits.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
            txtControlHours.Attributes.Add("onblur", "javascript:RatesEdited('txtControlHours');")
            txtControlUnits.Attributes.Add("onblur", "javascript:RatesEdited('txtControlUnits');")
            ' A fresh instance is made for the grid query, so only the key set below is on it.
            ' Values that a handler copied into the earlier object are not carried over.
            If Session("gs_DataProvider").ToUpper = "JET" Then
                Obj_ProjCtrl2 = New EmployeeProjectData(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
            Else
                Obj_ProjCtrl2 = New EmployeeProjectData(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
            End If
            ' In project view, rows are filtered by txtProject. In employee view, they are
            ' filtered by txtEmployee, which Page_Load refilled from the selection on this
            ' request.
            If Session("Viewby") = Session("gs_Project_CusLabels_0") Then
                Obj_ProjCtrl2.ProjectID = txtProject.Text
            ElseIf Session("Viewby") = Session("gs_Employee_CusLabels_0") Then
                Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
            End If
            Dim dt As DataTable = Obj_ProjCtrl2.GetEmployeeProjectData

            ' Date: 10/13/2010
            ' Reason: Paging error
            ' Changes made
            If dt.Rows.Count <> 0 Then
                gridEmpControlData.PageSize = dt.Rows.Count
            End If

            '''''''''''''''
            If Session("SortStr") = Nothing Then
                Session("SortStr") = "ID"
            End If
            Obj_ProjCtrl2.SortString = Session("SortStr").ToString
            Dim sortstr As String = Obj_ProjCtrl2.SortString
            ' If the stored expression names a column that dt lacks, setting Sort throws and the
            ' catch skips binding for this request.
            Try
                Dim dv As New DataView(dt)
                dv.Sort = Obj_ProjCtrl2.SortString
                gridEmpControlData.DataSource = dv
                gridEmpControlData.DataBind()
            Catch ex As Exception
            End Try
            '''''''''''''''

            If Session("gb_SecurityOn") = True Then
                If Session("PCSecurity")(0) = 0 Then
                    Response.Write("<left><font face=Arial><b>You don't have Web Suite Permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                    Response.End()
                End If

                If Session("PCSecurity")(1) = 0 Then
                    'Security Modify=0
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    cmddelete.Enabled = False
                    lnkDelete.Enabled = False
                Else
                    cmdUpdate.Enabled = True
                    lnkUpdate.Enabled = True
                    cmddelete.Enabled = True
                    lnkDelete.Enabled = True
                End If

                If Session("PCSecurity")(2) = 0 Then
                    'Security Insert=0
                    btnNew.Enabled = False
                    lnkNew.Enabled = False
                    btnSave.Enabled = False
                    lnkSave.Enabled = False
                Else
                    btnNew.Enabled = True
                    lnkNew.Enabled = True
                    btnSave.Enabled = True
                    lnkSave.Enabled = True
                End If
            End If
            ' EmployeeControl mode moves the employee box and label to the top left and shifts the
            ' project box and label to the right.
            If Session("ControlType") = "EmployeeControl" Then
                txtEmployee.Style.Add("left", "28px")
                txtEmployee.Style.Add("top", "24px")
                lblEmployeeID.Style.Add("left", "13px")
                lblEmployeeID.Style.Add("top", "7px")
                imglstEmp.Style.Add("left", "251px")
                txtProject.Style.Add("left", "415px")
                lblProjectID.Style.Add("left", "408px")
                lblProjectID.Style.Add("top", "7px")
                imgList.Style.Add("left", "638px")
            End If

            ' Each list image opens frmList in a popup. The query string names the text box the
            ' popup fills, and returnValue supplies current box contents such as the project or
            ' employee.
            imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&EmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');win1.focus();return false;")

            imglstEmp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imglstEmp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            ' PCShowVendor must be exactly "True" or "False" to get a popup handler here. Any
            ' other value adds none.
            If Session("PCShowVendor").ToString = "True" Then
                imglstEmp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmployee&CRul=True&flts=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');win1.focus();return false;")
            ElseIf Session("PCShowVendor").ToString = "False" Then
                imglstEmp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtEmployee&CRul=True&flts=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');win1.focus();return false;")
            End If

            imgLstAct.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgLstAct.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            imgLstExp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgLstExp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            ' This is the default expense popup. Attributes.Add replaces an existing key, so the
            ' view branches below overwrite it. Project view scopes the activity and expense lists
            ' by project through cPID. Employee view scopes them by employee through cEID and also
            ' re-points the project list.
            imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=True&SkipEmployeeControl=False&cEID='+returnValue('txtEmployee') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');win1.focus();return false;")
            If Session("Viewby") = Session("gs_Project_CusLabels_0") Then
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=True&FromPC=True&cPID='+ returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');win1.focus();return false;")
            ElseIf Session("Viewby") = Session("gs_Employee_CusLabels_0") Then
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=24&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=True&SkipEmployeeControl=True&cEID='+returnValue('txtEmployee') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=23&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=True&FromPC=True&cEID='+ returnValue('txtEmployee') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=True&FromPC=True&cEID='+ returnValue('txtEmployee') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');win1.focus();return false;")
            End If
        End Sub

        ''' <summary>
        ''' Updates the selected line. The line ID from a row selection is required, and employee
        ''' and project must both be non-blank. A blank hours or units box becomes 0.0 through IIf.
        ''' For example, hours "" and units "3" send ControlHours 0 and ControlUnits "3".
        ''' </summary>
        Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
            If lineid.Value.Length = 0 Then Exit Sub    '24139
            If txtEmployee.Text.Trim.Equals(String.Empty) Or txtProject.Text.Trim.Equals(String.Empty) Then
                'Odd-24393 cannot put any value in main employee text field
                Exit Sub
            End If
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
            Obj_ProjCtrl2.ProjectID = txtProject.Text
            Obj_ProjCtrl2.ExpenseID = txtExpense.Text
            Obj_ProjCtrl2.ActivityID = txtActivity.Text
            Obj_ProjCtrl2.LineID = lineid.Value
            Obj_ProjCtrl2.ControlHours = IIf(txtControlHours.Text <> "", txtControlHours.Text, CType(0, Double))
            Obj_ProjCtrl2.ControlUnits = IIf(txtControlUnits.Text <> "", txtControlUnits.Text, CType(0, Double))
            Dim blnisvalid As Boolean = Obj_ProjCtrl2.UpdateRecord
            ' On success the line fields and employee are cleared, but lineid and txtActivity keep
            ' their values. The alert then shows whatever message UpdateRecord left.
            If blnisvalid Then
                txtControlHours.Text = String.Empty
                txtControlUnits.Text = String.Empty
                txtEmployee.Text = String.Empty
                txtExpense.Text = String.Empty
            End If
            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
            ' The Modify entry is logged whatever UpdateRecord returned, using the project text,
            ' which this method never clears.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Modify", txtProject.Text)
        End Sub
        ''' <summary>
        ''' Link counterpart of cmdUpdate_Click with the same guards and update, but no event log
        ''' entry.
        ''' </summary>
        Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
            If lineid.Value.Length = 0 Then Exit Sub    '24139
            If txtEmployee.Text.Trim.Equals(String.Empty) Or txtProject.Text.Trim.Equals(String.Empty) Then
                'Odd-24393 cannot put any value in main employee text field
                Exit Sub
            End If
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
            Obj_ProjCtrl2.ProjectID = txtProject.Text
            Obj_ProjCtrl2.ExpenseID = txtExpense.Text
            Obj_ProjCtrl2.ActivityID = txtActivity.Text
            Obj_ProjCtrl2.LineID = lineid.Value
            Obj_ProjCtrl2.ControlHours = IIf(txtControlHours.Text <> "", txtControlHours.Text, CType(0, Double))
            Obj_ProjCtrl2.ControlUnits = IIf(txtControlUnits.Text <> "", txtControlUnits.Text, CType(0, Double))
            Dim blnisvalid As Boolean = Obj_ProjCtrl2.UpdateRecord
            If blnisvalid Then
                txtControlHours.Text = String.Empty
                txtControlUnits.Text = String.Empty
                txtEmployee.Text = String.Empty
                txtExpense.Text = String.Empty
            End If
            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
        End Sub
        ''' <summary>
        ''' Returns to insert mode. All four line fields are made editable, because a row selection
        ''' may have locked one pair. Every box, including project, is emptied. In project view,
        ''' Page_Load refills the project on the next postback.
        ''' </summary>
        Protected Sub btnNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNew.Click
            btnSave.Enabled = True
            lnkSave.Enabled = True
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            ' Date: 10/13/2010
            ' Reason: Read Only textbox is not working
            ' Changes made
            txtActivity.ReadOnly = False
            txtControlHours.ReadOnly = False
            txtExpense.ReadOnly = False
            txtControlUnits.ReadOnly = False
            '-------------------------
            cmddelete.Enabled = False
            lnkDelete.Enabled = False
            txtActivity.Text = String.Empty
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtEmployee.Text = String.Empty
            txtExpense.Text = String.Empty
            txtProject.Text = String.Empty
        End Sub
        ''' <summary>
        ''' Same as btnNew_Click, except the project box keeps its value.
        ''' </summary>
        Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
            btnSave.Enabled = True
            lnkSave.Enabled = True
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            ' Date: 10/13/2010
            ' Reason: Read Only textbox is not working
            ' Changes made
            txtActivity.ReadOnly = False
            txtControlHours.ReadOnly = False
            txtExpense.ReadOnly = False
            txtControlUnits.ReadOnly = False
            '-------------------------
            cmddelete.Enabled = False
            lnkDelete.Enabled = False
            txtActivity.Text = String.Empty
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtEmployee.Text = String.Empty
            txtExpense.Text = String.Empty
        End Sub

        ''' <summary>
        ''' Deletes the line held in lineid and does nothing if no row was selected. On success the
        ''' fields are cleared and Update is disabled, while the Delete buttons and lineid stay as
        ''' they are.
        ''' </summary>
        Protected Sub cmddelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmddelete.Click
            If lineid.Value.Length = 0 Then Exit Sub    '24139
            Obj_ProjCtrl2.LineID = lineid.Value
            Dim blnisvalid As Boolean = Obj_ProjCtrl2.DeleteRecord
            If blnisvalid Then
                txtActivity.Text = String.Empty
                txtControlHours.Text = String.Empty
                txtControlUnits.Text = String.Empty
                txtEmployee.Text = String.Empty
                txtExpense.Text = String.Empty
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
            End If
            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Delete", txtProject.Text)
        End Sub
        ''' <summary>
        ''' Link counterpart of cmddelete_Click, including the Delete event log entry.
        ''' </summary>
        Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
            If lineid.Value.Length = 0 Then Exit Sub    '24139
            Obj_ProjCtrl2.LineID = lineid.Value
            Dim blnisvalid As Boolean = Obj_ProjCtrl2.DeleteRecord
            If blnisvalid Then
                txtActivity.Text = String.Empty
                txtControlHours.Text = String.Empty
                txtControlUnits.Text = String.Empty
                txtEmployee.Text = String.Empty
                txtExpense.Text = String.Empty
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
            End If
            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType, "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Delete", txtProject.Text)
        End Sub
        ''' <summary>
        ''' ASP.NET raises this on the postback after the project text changes, ahead of any click
        ''' handler in that request. It acts only in project view. It rebuilds the employee,
        ''' activity and expense lookup tables for the project now in the box, and those tables
        ''' replace the ones built on first load.
        ''' </summary>
        Protected Sub txtProject_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProject.TextChanged

            If Session("Viewby") = Session("gs_Project_CusLabels_0") Then
                Dim objp As GetDataTables = Nothing
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    objp = New GetDataTables(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
                Else
                    objp = New GetDataTables(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
                End If

                objp.CurrentProjectID = txtProject.Text.Trim
                objp.ProjectControl = CBool(Session("UseProjectCtrl"))
                objp.GetAllEmployeeData = True
                txtExpense.Text = String.Empty
                txtActivity.Text = String.Empty
                txtEmployee.Text = String.Empty
                txtControlUnits.Text = String.Empty
                txtControlHours.Text = String.Empty
                btnSave.Enabled = True
                lnkSave.Enabled = True
                Session("ProjCtrl2EV") = objp.GetDataTable(DORVEDOR_TableName.EmpVen, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage)
                Session("ProjCtrl2Act") = objp.GetDataTable(DORVEDOR_TableName.Activities, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage)
                Session("ProjCtrl2Exp") = objp.GetDataTable(DORVEDOR_TableName.Expenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage)
            End If
        End Sub
        ''' <summary>
        ''' Stores the clicked column's sort expression in session. Page_PreRender applies it in
        ''' this request and keeps it for later requests.
        ''' </summary>
        Protected Sub gridEmpControlData_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmpControlData.SortCommand
            Session("SortStr") = e.SortExpression.ToString()
        End Sub
    End Class
End Namespace
