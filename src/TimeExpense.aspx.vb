' Builds the main tab page. On first load it fills link captions and labels from session values,
' then gives each tab link client-side click and hover handlers. Each click handler calls
' showListExplorerPages with the link's ID and its target page. A tabname request value can open
' one tab as soon as the page loads. callJS emits a startup script that makes the same call a
' click would make.
Imports System.Web.UI


Partial Class TimeExpense_TimeExpense
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' All setup sits inside the first-load branch, so a postback changes none of these captions,
    ''' labels or handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not (IsPostBack) Then
            lblVersion.Text = Session.Item("ls_Version")
            lnkProject.Text = Session.Item("gs_Project_CusLabels_0").ToString()
            lnkClient.Text = Session.Item("Client_CustomLabel").ToString()
            LnkBtnCliContact.Text = Session.Item("ClientCon_CustomLabel").ToString()
            lnkEmployee.Text = Session.Item("gs_Employee_CusLabels_0").ToString()
            LnkVendor.Text = Session.Item("VNDRCustonLabel").ToString()
            lnkActivity.Text = Session.Item("Activity_CustomLabel").ToString()
            lnkExpense.Text = Session.Item("EC_CustomLabel").ToString()

            ' Each click handler returns the value of showListExplorerPages, so that function
            ' decides whether the link's own navigation or postback goes ahead. The string pairs a
            ' link ID with a page path that is relative to this page.
            lnkEmployee.Attributes.Add("onclick", "javascript:return showListExplorerPages('lnkEmployee','Employee/Employee.aspx')")
            LnkVendor.Attributes.Add("onclick", "javascript:return showListExplorerPages('lnkVendor','Vendor/Vendor.aspx')")
            lnkActivity.Attributes.Add("onclick", "javascript:return showListExplorerPages('lnkActivity','Activity/ActivityCodes.aspx')")
            lnkExpense.Attributes.Add("onclick", "javascript:return showListExplorerPages('lnkExpense','ExpenseCode.aspx')")
            lnkProject.Attributes.Add("onclick", "javascript:return showListExplorerPages('lnkProject','Project/Project.aspx')")
            lnkClient.Attributes.Add("onclick", "javascript:return showListExplorerPages('lnkClient','Client/Client.aspx')")
            LnkBtnCliContact.Attributes.Add("onclick", "javascript:return showListExplorerPages('LnkBtnCliContact','Client/ClientContact.aspx')")
            lnkChartofAccounts.Attributes.Add("onclick", "javascript:return showListExplorerPages('lnkChartofAccounts','ChartofAccounts/ChartofAccounts.aspx')")
            lnkReports.Attributes.Add("onclick", "javascript:return showListExplorerPages('lnkReports','ReportsNavigator.aspx')")
            ' Logout is the only click handler whose result is not returned.
            lnkLogout.Attributes.Add("onclick", "javascript:Logout()")
            lnkTerms.Attributes.Add("onclick", "javascript:return showListExplorerPages('lnkTerms','Terms.aspx')")

            ' Hover handlers swap a tab panel's background between two skin images. The name given
            ' is the panel's ID, which differs from the link ID.
            lnkEmployee.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabEmployee','images/skins/slices-for-tabs_01.jpg')")
            lnkEmployee.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabEmployee','images/skins/Tab2.jpg')")
            LnkVendor.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabVendor','images/skins/slices-for-tabs_01.jpg')")
            LnkVendor.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabVendor','images/skins/Tab2.jpg')")
            lnkActivity.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabActivity','images/skins/slices-for-tabs_01.jpg')")
            lnkActivity.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabActivity','images/skins/Tab2.jpg')")
            lnkExpense.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabExpense','images/skins/slices-for-tabs_01.jpg')")
            lnkExpense.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabExpense','images/skins/Tab2.jpg')")
            lnkClient.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabClient','images/skins/slices-for-tabs_01.jpg')")
            lnkClient.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabClient','images/skins/Tab2.jpg')")
            LnkBtnCliContact.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabClientContact','images/skins/slices-for-tabs_01.jpg')")
            LnkBtnCliContact.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabClientContact','images/skins/Tab2.jpg')")
            lnkReports.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabReports','images/skins/slices-for-tabs_01.jpg')")
            lnkReports.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabReports','images/skins/Tab2.jpg')")
            lnkChartofAccounts.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabChartofAccounts','images/skins/slices-for-tabs_01.jpg')")
            lnkChartofAccounts.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabChartofAccounts','images/skins/Tab2.jpg')")
            LnkVendor.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabVendor','images/skins/slices-for-tabs_01.jpg')")
            LnkVendor.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabVendor','images/skins/Tab2.jpg')")
            lnkTerms.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTerms','images/skins/slices-for-tabs_01.jpg')")
            lnkTerms.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTerms','images/skins/Tab2.jpg')")
            lnkProject.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlProject','images/skins/slices-for-tabs_01.jpg')")
            lnkProject.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlProject','images/skins/Tab2.jpg')")
            lblCompany.Text = Session.Item("gs_CoNameLoginInfo")
            ' In Visual Basic a missing query value (Nothing) compares equal to "", so when
            ' tabname is absent no tab is preselected.
            If Request("tabname") <> "" Then
                Dim tabName As String = Request("tabname")
                ' Only the fixed strings below reach callJS; the raw request value is never passed
                ' into the script.
                Select Case tabName
                    Case "pnlTerms"
                        callJS("lnkTerms", "Terms.aspx")
                    Case "pnlTabActivity"
                        callJS("lnkActivity", "Activity/ActivityCodes.aspx")
                    Case "pnlTabExpense"
                        callJS("lnkExpense", "ExpenseCode.aspx")
                    Case "pnlTabClient"
                        callJS("lnkClient", "Client/Client.aspx")
                    Case "pnlTabClientContact"
                        callJS("LnkBtnCliContact", "Client/ClientContact.aspx")
                    Case "pnlProject"
                        callJS("lnkProject", "Project/Project.aspx")
                    Case "pnlTabReports"
                        callJS("lnkReports", "ReportsNavigator.aspx")
                    Case "pnlTabChartofAccounts"
                        callJS("lnkChartofAccounts", "ChartofAccounts/ChartofAccounts.aspx")
                    Case "pnlTabVendor"
                        callJS("lnkVendor", "Vendor/Vendor.aspx")
                    ' Any unmatched tabname opens the employee tab. For example, tabname=xyz gives
                    ' showListExplorerPages('lnkEmployee','Employee/Employee.aspx').
                    Case Else
                        callJS("lnkEmployee", "Employee/Employee.aspx")
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' objID and url are put into the script without escaping, so callers must pass plain literals
    ''' with no quote characters.
    ''' </summary>
    Private Sub callJS(ByVal objID As String, ByVal url As String)
        Dim javascript = "<script language='javascript'>showListExplorerPages('" & objID & "','" & url & "');</script>"
        ' The type and key pair identifies the script, and a second registration with the same
        ' pair on one request is ignored. Startup scripts are rendered at the end of the form, so
        ' the tab elements already exist when the call runs.
        Me.Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", javascript)
    End Sub

End Class
