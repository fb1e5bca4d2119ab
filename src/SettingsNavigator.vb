' Builds a settings hub page from session state, opening each tool in a popup window from
' client-side script. On the first request, Load checks that the session is still valid and labels
' links with the session's custom labels. It then wires onclick, hover and help scripts and
' enables or disables each control from the session's permission flags. The company-file links
' work only for the user ID SUPERVISOR. The filter links post back, and their handlers set a
' session flag and emit a script that opens the matching filter page. PreRender sets the enabled
' state of the company-file links again on every request.
Imports System.Web
Imports System.Web.Security
Imports System.IO

Public Class SettingsNavigator
    Inherits System.Web.UI.Page

    Protected WithEvents pnlBody1 As System.Web.UI.WebControls.Panel
    Protected WithEvents lblWebUsers As System.Web.UI.WebControls.Label
    Protected WithEvents btnWebUsers As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblSystemSettings As System.Web.UI.WebControls.Label
    Protected WithEvents btnSystemSettings As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblUserPref As System.Web.UI.WebControls.Label
    Protected WithEvents btnUserPref As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblchangeP As System.Web.UI.WebControls.Label
    Protected WithEvents btnchangeP As System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgLogout As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblLogout As System.Web.UI.WebControls.Label
    Protected WithEvents lblCustomL As System.Web.UI.WebControls.Label
    Protected WithEvents btncustomL As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblsecurity As System.Web.UI.WebControls.Label
    Protected WithEvents btnsecurity As System.Web.UI.WebControls.ImageButton
    Protected WithEvents pnlBody4 As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlBody2 As System.Web.UI.WebControls.Panel
    Protected WithEvents LinkButton1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButton10 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButton11 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkECFilter As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkACFilter As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkEmployeeFilter As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProjectFilter As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClientFilter As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents lnkLogViewer As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCompany As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkOpenCompanyFile As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNewCompanyFile As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkOpenSampleFile As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkReportList As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents pnlBody3 As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlBodyMain As System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' Casts the context's profile to DefaultProfile; the cast throws if the configured
            ' profile object is of another type.
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            ' Casts the running application object to the generated global_asax type, giving typed
            ' access to members declared there.
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The page refuses to render unless the session value "ID" equals the current session
        ' identifier. On a mismatch it writes a plain message and calls Response.End, which stops
        ' the request, so none of the setup below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        ' All setup runs only on the first request. Attributes, Text and Enabled values are kept
        ' in view state, so postbacks from the filter links render the same page without redoing
        ' this work.
        If Not IsPostBack Then
            ' ToString on a missing session key throws, so these label keys must already be filled
            ' in before the page loads.
            lnkProjectFilter.Text = Session("gs_Project_CusLabels_0").ToString()
            lnkClientFilter.Text = Session("Client_CustomLabel").ToString()
            lnkEmployeeFilter.Text = Session("gs_Employee_CusLabels_0").ToString()
            lnkCompany.Text = Session("CompanyCustomLabel").ToString()
            ' The custom label gets a suffix, so a label of "Activity" becomes "Activity Codes".
            lnkACFilter.Text = Session("Activity_CustomLabel").ToString() & " Codes"
            lnkECFilter.Text = Session("EC_CustomLabel").ToString() & " Codes"

            'Set Tooltip and Text for Company links
            lnkNewCompanyFile.Text = "Create a New " & Session("CompanyCustomLabel") & " File"
            ' The company custom label is joined into text and tooltips with &, so the wording of
            ' all three company-file links follows whatever the label is set to.
            lnkNewCompanyFile.ToolTip = "Create a New " & Session("CompanyCustomLabel") & " File"
            lnkOpenCompanyFile.ToolTip = "Open Existing " & Session("CompanyCustomLabel") & " File"
            lnkOpenCompanyFile.Text = "Open Existing " & Session("CompanyCustomLabel") & " File"
            lnkOpenSampleFile.ToolTip = "Open Sample " & Session("CompanyCustomLabel") & " File"
            lnkOpenSampleFile.Text = "Open Sample " & Session("CompanyCustomLabel") & " File"
            lnkCompany.ToolTip = "View " & Session("CompanyCustomLabel") & " Screen"
            Label1.Text = Session("CompanyCustomLabel") & " File Options"
            ' These buttons open their target pages purely in the browser. The window name given
            ' to window.open makes a second click reuse an already open popup instead of opening
            ' another.
            btnWebUsers.Attributes.Add("onclick", "javascript:OpenPageFixed('UserManagement.aspx','UserManagement',588,600,1)")
            btnSystemSettings.Attributes.Add("onclick", "javascript:window.open('GlobalSettings.aspx','GlobalSettings','status=0,top=100,left=100,toolbar=0,height=444,scrollbars=0,resizable=0, width=804')")
            btnUserPref.Attributes.Add("onclick", "javascript:window.open('UserPreference.aspx','UserPreference','status=0,top=100,left=100,toolbar=0,height=470,scrollbars=0,resizable=0, width=566')")
            btnchangeP.Attributes.Add("onclick", "JavaScript:window.open('changePwd.aspx','ChangePassword','status=1,top=300,left=200,toolbar=0,height=340,scrollbars=0,resizable=0, width=354')")
            btncustomL.Attributes.Add("onclick", "javascript:window.open('CustomLabel/CustomLabel.aspx','CustomLabel','status=0,top=40,left=200,toolbar=0,height=530,scrollbars=0,resizable=1, width=580')")
            btnsecurity.Attributes.Add("onclick", "JavaScript:window.open('Security/FrmSecurity.aspx','Security','status=1,top=100,left=100,toolbar=0,height=700,scrollbars=1,resizable=1, width=854')")
            lnkLogViewer.Attributes.Add("onclick", "JavaScript:window.open('Logviewer/Logviewer.aspx','Logviewer','status=1,top=100,left=200,toolbar=0,height=640,scrollbars=1,resizable=0, width=820')")
            lnkReportList.Attributes.Add("onclick", "JavaScript:window.open('ReportList/ReportList.aspx','ReportList','status=1,top=100,left=200,toolbar=0,height=460,scrollbars=1,resizable=0, width=824')")
            lnkCompany.Attributes.Add("onclick", "JavaScript:window.open('frmComp.aspx','frmComp','status=1,top=100,left=200,toolbar=0,height=475,scrollbars=0,resizable=0, width=703')")

            Dim str As String
            Dim strWebsitePath As String = Request.Url.GetLeftPart(UriPartial.Path).Substring(0, (Request.Url.GetLeftPart(UriPartial.Path).LastIndexOf("/")))
            Dim strReturnPath As String = strWebsitePath & "/default.aspx"
            ' Physical folder of the current request with backslashes turned into forward slashes,
            ' so C:\site\app becomes C:/site/app.
            Dim strPath As String = Server.MapPath(".").Replace("\", "/")
            ' Both values are URL-encoded so that slashes, colons and spaces survive as single
            ' query parameters.
            Dim strQString As String = "ReturnURL=" & HttpUtility.UrlEncode(strReturnPath) & "&ReturnPath=" & HttpUtility.UrlEncode(strPath)

            ' JavaScriptStringEncode escapes quotes and backslashes so the whole URL can sit
            ' inside the single-quoted literal in the onclick scripts below. The OpenAs parameter
            ' is appended after encoding.
            str = HttpUtility.JavaScriptStringEncode(strWebsitePath & "/Admin/frmStartupOptions.aspx?" & strQString)

            ' The user ID is compared in upper case, so any casing of SUPERVISOR counts. Other
            ' users get no popup script on the three company-file links.
            If Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
                lnkNewCompanyFile.Attributes.Remove("onclick")
                lnkOpenCompanyFile.Attributes.Remove("onclick")
                lnkOpenSampleFile.Attributes.Remove("onclick")
            Else
                ' Each mode uses its own window name, so NEW, OPEN and SAMPLE can be open side by
                ' side instead of replacing one another.
                lnkNewCompanyFile.Attributes.Add("onclick", "JavaScript:window.open('" & str & "&OpenAs=NEW','frmStartupOptionsNew','status=1,top=100,left=200,toolbar=1,height=640,scrollbars=1,resizable=1, width=820')")
                lnkOpenCompanyFile.Attributes.Add("onclick", "JavaScript:window.open('" & str & "&OpenAs=OPEN','frmStartupOptionsOpen','status=1,top=100,left=200,toolbar=1,height=640,scrollbars=1,resizable=1, width=820')")
                lnkOpenSampleFile.Attributes.Add("onclick", "JavaScript:window.open('" & str & "&OpenAs=SAMPLE','frmStartupOptionsSample','status=1,top=100,left=200,toolbar=1,height=640,scrollbars=1,resizable=1, width=820')")
            End If

            ' Session values are converted to Boolean implicitly. A missing flag converts to False
            ' and disables the control, and a string such as "True" also converts.
            btnSystemSettings.Enabled = Session("MainSecurity_SYS_SETTINGS")
            lblSystemSettings.Enabled = Session("MainSecurity_SYS_SETTINGS")
            btnUserPref.Enabled = Session("MainSecurity_USER_SETTINGS")
            lblUserPref.Enabled = Session("MainSecurity_USER_SETTINGS")
            btncustomL.Enabled = Session("MainSecurity_CL")
            lblCustomL.Enabled = Session("MainSecurity_CL")
            btnsecurity.Enabled = Session("MainSecurity_SECURITY")
            lblsecurity.Enabled = Session("MainSecurity_SECURITY")
            lnkCompany.Enabled = Session("MainSecurity_COMPANY")

            ' A disabled link can still render its onclick attribute, so for a non-supervisor
            ' without company permission the popup script is removed outright. A supervisor keeps
            ' the script even when the flag is False.
            If Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
                If Session("MainSecurity_COMPANY") = False Then
                    lnkCompany.Attributes.Remove("onclick")
                End If
            End If

            lnkLogViewer.Enabled = Session("MainSecurity_LOGVIEWER")
            ' Help links use href rather than onclick, so following them calls DisplayHelp with a
            ' help topic path instead of posting back.
            LinkButton10.Attributes.Add("href", "javascript:DisplayHelp('/introduction/how_do_i/how_do_i_setup_web_users.htm',true)")
            LinkButton11.Attributes.Add("href", "javascript:DisplayHelp('/utilities/how_do_i/how_do_i_apply_filters.htm',true)")
            LinkButton1.Attributes.Add("href", "javascript:DisplayHelp('/introduction/how_do_i/how_do_i_setup_server_settings.htm',true)")

            ' Hover swaps in the glow image and mouse-out passes the plain image back through the
            ' same function, so each pair of file names must stay in step.
            btnSystemSettings.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/GlobalSettings_96x96_Glow.jpg')")
            btnSystemSettings.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/GlobalSettings_96x96.jpg')")

            btnUserPref.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/UserPreferences_76x76_Glow.jpg')")
            btnUserPref.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/UserPreferences_76x76.jpg')")

            btnWebUsers.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/ManageWebUsers_96x96_Glow.jpg')")
            btnWebUsers.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/ManageWebUsers_96x96.jpg')")

            btnchangeP.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/ChangePassword_96x96_Glow.jpg')")
            btnchangeP.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/ChangePassword_96x96.jpg')")

            btncustomL.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/custom_label_75x75_Glow.jpg')")
            btncustomL.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/custom_label_75x75.jpg')")

            btnsecurity.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/Permissions_75x75_Glow.jpg')")
            btnsecurity.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/Permissions_75x75.jpg')")

            imgLogout.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/skins/Logout_75x75_Glow.jpg')")
            imgLogout.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/skins/Logout_75x75.jpg')")
            ' Logout is handled entirely by the client function LogoutNavigator; no server-side
            ' handler for this button is wired here.
            imgLogout.Attributes.Add("onclick", "javascript:LogoutNavigator()")

            ' Non-supervisors always lose web user management, and each filter link follows its
            ' own permission flag. A supervisor keeps whatever enabled state the markup gives
            ' these controls.
            If Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
                btnWebUsers.Enabled = False
                lblWebUsers.Enabled = False
                lnkEmployeeFilter.Enabled = Session("MainSecurity_EMPLOYEE")
                lnkClientFilter.Enabled = Session("MainSecurity_CLIENT")
                lnkProjectFilter.Enabled = Session("MainSecurity_PROJECT")
                lnkECFilter.Enabled = Session("MainSecurity_EC")
                lnkACFilter.Enabled = Session("MainSecurity_AC")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the postback from the link. The session flag tells the filter page it was opened
    ''' from here, and the registered script opens the page when the returned HTML loads in the
    ''' browser. All five handlers use the script key "1", which is enough because only one link can
    ''' post back per request.
    ''' </summary>
    Private Sub lnkClientFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClientFilter.Click
        Session("FilterCalledFrom") = "Navigator"
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(SettingsNavigator), "1", "<script language=Javascript> OpenPage('FilterPageClient.aspx','FilterPageClient') </script>")
    End Sub
    Private Sub lnkProjectFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProjectFilter.Click
        Session("FilterCalledFrom") = "Navigator"
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(SettingsNavigator), "1", "<script language=Javascript> OpenPage('FilterPageProjectBI.aspx','FilterPageProjectBI')</script>")
    End Sub
    Private Sub lnkEmployeeFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEmployeeFilter.Click
        Session("FilterCalledFrom") = "Navigator"
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(SettingsNavigator), "1", "<script language=Javascript> OpenPage('FilterPageEmployee.aspx','FilterPageEmployee')</script>")
    End Sub
    Private Sub lnkACFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkACFilter.Click
        Session("FilterCalledFrom") = "Navigator"
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(SettingsNavigator), "1", "<script language=Javascript> OpenPage('FilterPageActivity.aspx','FilterPageActivity')</script>")
    End Sub
    Private Sub lnkECFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkECFilter.Click
        Session("FilterCalledFrom") = "Navigator"
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(SettingsNavigator), "1", "<script language=Javascript> OpenPage('FilterPageExpense.aspx','FilterPageExpense')</script>")
    End Sub


    ''' <summary>
    ''' Runs on every request, postbacks included, after Load and the click handlers. The enabled
    ''' state of the company-file links therefore always matches the current user ID, even though
    ''' the onclick scripts were set only on the first request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        If Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
            lnkNewCompanyFile.Enabled = False
            lnkOpenCompanyFile.Enabled = False
            lnkOpenSampleFile.Enabled = False
        Else
            lnkNewCompanyFile.Enabled = True
            lnkOpenCompanyFile.Enabled = True
            lnkOpenSampleFile.Enabled = True
        End If
    End Sub

End Class
