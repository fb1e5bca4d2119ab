' Builds a navigation page whose image buttons and links open list, find and help pages through
' client script, once the request is confirmed to belong to the current session. On the first
' request Page_Load fills the captions from session labels, attaches script to each control, and
' then calls fp_ImplementMainSecurity, which enables or disables controls from session security
' flags. For the client-contact button that routine also calls fp_GetClientSecurity, which turns a
' pipe-separated security string into per-position flags and stores the two client rights in
' session. On postback the three image click handlers each set a session flag.
Imports System.Data.OleDb
Public Class ListNavigator
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Server controls declared in the page markup and matched to it by name; WithEvents lets the
    ''' Handles clauses below attach to their events.
    ''' </summary>
    Protected WithEvents pnlBody1 As System.Web.UI.WebControls.Panel
    Protected WithEvents lblEC As System.Web.UI.WebControls.Label
    Protected WithEvents lblAC As System.Web.UI.WebControls.Label
    Protected WithEvents imgAC As System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgECodes As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblEmployee As System.Web.UI.WebControls.Label
    Protected WithEvents lblVendor As System.Web.UI.WebControls.Label
    Protected WithEvents imgVendor As System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgEmployee As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblProject As System.Web.UI.WebControls.Label
    Protected WithEvents imgProject As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblClient As System.Web.UI.WebControls.Label
    Protected WithEvents imgClient As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lbltnCliContact As System.Web.UI.WebControls.Label
    Protected WithEvents lblTerms As System.Web.UI.WebControls.Label
    Protected WithEvents imgTerms As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ImgbtnCliContact As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblChartofAccounts As System.Web.UI.WebControls.Label
    Protected WithEvents imgChartofAccounts As System.Web.UI.WebControls.ImageButton
    Protected WithEvents pnlBody4 As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlBody2 As System.Web.UI.WebControls.Panel
    Protected WithEvents Linkbutton5 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Linkbutton4 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Linkbutton2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Linkbutton1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSearchRec As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlBody3 As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlBodyMain As System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private designerPlaceholderDeclaration As System.Object

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Captions, client script and security states are set only on the first request. Label text,
    ''' added attributes and Enabled values are kept in view state, so postbacks need not rebuild
    ''' them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        If IsPostBack = False Then
            ' Each of these session entries must already exist; a missing one makes ToString
            ' throw, because the value is Nothing.
            lblProject.Text = Session("gs_Project_CusLabels_0").ToString
            lblClient.Text = Session("Client_CustomLabel").ToString
            lbltnCliContact.Text = Session("ClientCon_CustomLabel").ToString
            lblEmployee.Text = Session("gs_Employee_CusLabels_0").ToString
            lblVendor.Text = Session("VNDRCustonLabel").ToString
            ' The activity and expense captions are the custom label plus " Codes", so a label of
            ' "Task" shows as "Task Codes".
            lblAC.Text = Session("Activity_CustomLabel").ToString & " Codes"
            lblEC.Text = Session("EC_CustomLabel").ToString & " Codes"
            ' Putting the script in href makes the link run OpenCustomizedPage with the find page,
            ' a window name and the window features, instead of posting back.
            lnkSearchRec.Attributes.Add("href", "javascript:OpenCustomizedPage('Wbfrm_Find.aspx','FindScreen','status=1,top=20,left=70,toolbar=0,width=589,height=500,scrollbars=1,resizable=1')")
            ' Each image button passes ListExplorer.aspx, a list name and a panel id to
            ' OpenTabbedPage. The script does not return false, so the button still posts back and
            ' any Click handler below runs afterwards.
            imgEmployee.Attributes.Add("onclick", "javascript:OpenTabbedPage('ListExplorer.aspx','Employee','pnlTabEmployee')")
            imgVendor.Attributes.Add("onclick", "javascript:OpenTabbedPage('ListExplorer.aspx','Vendor','pnlTabVendor')")
            imgAC.Attributes.Add("onclick", "javascript:OpenTabbedPage('ListExplorer.aspx','Activity','pnlTabActivity')")
            imgECodes.Attributes.Add("onclick", "javascript:OpenTabbedPage('ListExplorer.aspx','Expense','pnlTabExpense')")
            imgClient.Attributes.Add("onclick", "javascript:OpenTabbedPage('ListExplorer.aspx','Client','pnlTabClient')")
            imgTerms.Attributes.Add("onclick", "javascript:OpenTabbedPage('ListExplorer.aspx','Terms','pnlTerms')")
            imgChartofAccounts.Attributes.Add("onclick", "javascript:OpenTabbedPage('ListExplorer.aspx','ChartofAccounts','pnlTabChartofAccounts')")
            ImgbtnCliContact.Attributes.Add("onclick", "javascript:OpenTabbedPage('ListExplorer.aspx','ClientContact','pnlTabClientContact')")
            imgProject.Attributes.Add("onclick", "javascript:OpenTabbedPage('ListExplorer.aspx','Project','pnlProject')")
            ' These links only open help topics through DisplayHelp; none of them posts back.
            Linkbutton1.Attributes.Add("href", "javascript:DisplayHelp('/master_information/how_do_i/how_do_i_create_activity_codes.htm',true)")
            Linkbutton2.Attributes.Add("href", "javascript:DisplayHelp('/master_information/how_do_i/how_do_i_create_expense_codes.htm',true)")
            Linkbutton4.Attributes.Add("href", "javascript:DisplayHelp('/introduction/how_do_i/how_do_i_setup_web_users.htm',true)")
            Linkbutton5.Attributes.Add("href", "javascript:DisplayHelp('/introduction/how_do_i/how_do_i_setup_server_settings.htm',true)")

            ' Each onmouseover/onmouseout pair swaps the button image between its _Glow version
            ' and the normal one, both through btn_onmouseover.
            imgEmployee.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/employees_75x75_Glow.jpg')")
            imgEmployee.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/employees_75x75.jpg')")
            imgVendor.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/Vendor_75x75_Glow.jpg')")
            imgVendor.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/Vendor_75x75.jpg')")
            imgClient.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/client_75x75_Glow.jpg')")
            imgClient.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/client_75x75.jpg')")
            imgChartofAccounts.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/ChartofAccounts_75x75_Glow.jpg')")
            imgChartofAccounts.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/ChartofAccounts_75x75.jpg')")
            ImgbtnCliContact.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/ClientContact_Glow.jpg')")
            ImgbtnCliContact.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/ClientContact.jpg')")

            imgProject.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/project_75x75_Glow.jpg')")
            imgProject.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/project_75x75.jpg')")
            imgECodes.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/expense_codes_75x75_Glow.jpg')")
            imgECodes.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/expense_codes_75x75.jpg')")
            imgAC.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/activity_codes_75x75_Glow.jpg')")
            imgAC.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/activity_codes_75x75.jpg')")
            imgTerms.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/Terms_75x75_Glow.jpg')")
            imgTerms.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/Terms_75x75.jpg')")
            ' Security runs last, so the Enabled states it sets override the defaults, and the
            ' href it may remove has already been added.
            fp_ImplementMainSecurity()
        End If
    End Sub
    ''' <summary>
    ''' Sets Enabled on each navigator control from a Boolean session flag, converting the session
    ''' values implicitly. When the security flag is off, it returns at once and every control keeps
    ''' its markup default.
    ''' </summary>
    Private Sub fp_ImplementMainSecurity()
        If Session("gb_SecurityOn") = False Then
            Exit Sub
        End If
        imgEmployee.Enabled = Session("MainSecurity_EMPLOYEE")
        imgVendor.Enabled = Session("MainSecurity_Vendor")
        imgClient.Enabled = Session("MainSecurity_CLIENT")
        ' The client-contact button and label first follow the client flag, and are narrowed below
        ' when client access is allowed.
        ImgbtnCliContact.Enabled = Session("MainSecurity_CLIENT")
        lbltnCliContact.Enabled = Session("MainSecurity_CLIENT")
        ' Only with client access granted is the finer client security read; the contact controls
        ' then take AllowToUse_ClientCon, which can still turn them off.
        If Session("MainSecurity_CLIENT") = True Then
            fp_GetClientSecurity(Session("gs_UserID"))
            ImgbtnCliContact.Enabled = Session("AllowToUse_ClientCon")
            lbltnCliContact.Enabled = Session("AllowToUse_ClientCon")
        End If
        imgProject.Enabled = Session("MainSecurity_PROJECT")
        imgECodes.Enabled = Session("MainSecurity_EC")
        imgAC.Enabled = Session("MainSecurity_AC")
        imgChartofAccounts.Enabled = Session("MainSecurity_CHARTOFACCOUNTS")
        lblChartofAccounts.Enabled = Session("MainSecurity_CHARTOFACCOUNTS")
        lblVendor.Enabled = Session("MainSecurity_Vendor")
        lblEmployee.Enabled = Session("MainSecurity_EMPLOYEE")
        lblClient.Enabled = Session("MainSecurity_CLIENT")
        lblProject.Enabled = Session("MainSecurity_PROJECT")
        lblEC.Enabled = Session("MainSecurity_EC")
        lblAC.Enabled = Session("MainSecurity_AC")

        lnkSearchRec.Enabled = Session("MainSecurity_SEARCH")
        ' A disabled LinkButton would still carry the javascript href added in Page_Load, so the
        ' href is removed to keep the find screen from opening.
        If lnkSearchRec.Enabled = False Then lnkSearchRec.Attributes.Remove("href")
        lblTerms.Enabled = Session("MainSecurity_Terms")
        imgTerms.Enabled = Session("MainSecurity_Terms")

        If Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Or Session("giCompanyReports") = False Then
        End If

    End Sub
    Private Sub LinkButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ListNavigator), "Open Timer Window", "<script language=Javascript> window.open('ActivityCodes.aspx','_blank','status=1,top=20,left=70,toolbar=0,height=400,scrollbars=1,resizable=1,width =710');</script>")
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ListNavigator), "Open Timer Window", "<script language=Javascript> window.open('TimeExpense/TC1_AJAX.aspx','_blank','status=1,top=20,left=70,toolbar=0,height=400,scrollbars=1,resizable=1,width =710');</script>")
    End Sub

    ''' <summary>
    ''' Runs on the postback that follows the client onclick script set up in Page_Load.
    ''' </summary>
    Protected Sub imgClient_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgClient.Click
        Session("MainImageCover") = True ' Set flag to show 'Working on' image
    End Sub

    Protected Sub imgEmployee_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgEmployee.Click
        Session("Emp_Img_cover") = True ' Set flag to show 'Working on' image
    End Sub

    Protected Sub imgProject_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgProject.Click
        Session("Proj_Img_cover") = True ' Set flag to show 'Working on' image
    End Sub

    ''' <summary>
    ''' Sets AllowToUse_Client and AllowToUse_ClientCon from the user's client security string. Any
    ''' error is swallowed and denies both rights.
    ''' </summary>
    Private Sub fp_GetClientSecurity(ByVal UID As String)
        ' Seventeen flags, indices 0 to 16, one per position in the security string; each byte is
        ' 1 for allowed or 0 for denied.
        Dim ab_MainMenuSec(16) As Byte
        Dim SecurityBits As String
        Dim i, iTo, j As Short
        Try
            ' Both rights default to allowed. The supervisor or security off leave them True.
            Session("AllowToUse_Client") = True
            Session("AllowToUse_ClientCon") = True
            For i = 0 To 16
                ' The string "1" converts to the byte 1, so every position starts out allowed.
                ab_MainMenuSec(i) = "1"
            Next i
            ' The supervisor user and a security-off session skip parsing, so both rights keep the
            ' True set above.
            If Session("gb_SecurityOn") = True And (Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR")) Then
                SecurityBits = GeneralProcedures.gf_GetSecuritySettings(6, UID, Session("cnGlobal"), True)
                ' Each pass replaces non-overlapping "||" pairs, so runs of pipes need repeated
                ' passes. For example "|||" becomes "|1||" and then "|1|1|", which turns each
                ' empty field into an allowed "1".
                SecurityBits = SecurityBits.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' A leading pipe is taken to mean the value is wrapped in pipes at both ends, so
                ' both ends are dropped. For example "|0|1|" (length 5) gives Mid(2, 3) = "0|1".
                If Left(SecurityBits, 1) = "|" Then
                    SecurityBits = Mid(SecurityBits, 2, SecurityBits.Length - 2)
                End If

                ' Fields are one character with a separator between them, so only every second
                ' character is read. For "0|1", iTo is 2: i = 0 stores 0 in slot 0, and i = 2
                ' stores 1 in slot 1. j starts at 0 as a Short's default.
                iTo = Len(Trim(SecurityBits)) - 1
                For i = 0 To iTo Step 2
                    ' The slot is first reset to allowed, so if the next assignment fails on a
                    ' character that cannot become a Byte, the slot stays 1. Once j passes 16 both
                    ' assignments fail on the array bound and the extra fields are ignored.
                    Try
                        ab_MainMenuSec(j) = "1"
                    Catch
                    End Try
                    Try
                        ab_MainMenuSec(j) = SecurityBits.Substring(i, 1)
                    Catch
                    End Try
                    j = j + 1
                Next i

                ' Only two positions are read: slot 0 controls client access and slot 8 controls
                ' client-contact access. A 0 in either denies that right. A string shorter than
                ' nine fields leaves slot 8 at its default of allowed.
                If ab_MainMenuSec(0) = 0 Then
                    Session("AllowToUse_Client") = False
                End If
                If ab_MainMenuSec(8) = 0 Then
                    Session("AllowToUse_ClientCon") = False
                End If

            End If
        Catch ex As Exception
            Session("AllowToUse_Client") = False
            Session("AllowToUse_ClientCon") = False
        End Try
    End Sub
End Class
