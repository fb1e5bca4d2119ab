' Serves the main frame page shown after login. Every request first checks that the session was
' set up for this browser session and sends the user back to Default.aspx if not. On the first
' load only, it fills the header labels from session values and configuration and attaches
' client-side script to the tab links: clicking a tab opens its navigator page, and hovering swaps
' the tab's background image. The logout image button and the logout link both run one private
' routine. That routine logs the event, closes the session's shared connection, deletes the export
' folder, clears the session and redirects.
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Web.Mail
Imports System.IO
Imports System.Data.OleDb
Imports System
Imports System.Data
Imports System.ComponentModel
Imports System.Configuration

Public Class wbFrmMain
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind server-side Click events to these controls.
    ''' </summary>
    Protected WithEvents lblMessage3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblMessage2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCompany As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblUser As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlHdrTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlHdrLogo As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlAccounting As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlHdrBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabHome As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabList As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabClient As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabBM As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabReports As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabSettings As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkTimeExpense As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkList As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkBilling As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkManagement As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkReports As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSettings As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkbtnAccounting As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkLogout As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdLogOut As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents pnlLogOut As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblVersion As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlHdrMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblMainMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnliFrame As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblEvalMsg As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkLicense As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkReadyToBuy As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlEvalAlert As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

#Region " Web Forms Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Session("ID") has to hold this session's SessionID, so a request without a matching
        ' value is sent to the login page.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            ' Passing True ends the response here, so nothing below runs for a rejected request.
            Response.Redirect("Default.aspx", True)
        End If
        'Control the prgbar in PrtCheck
        Session("ShowOpenUnPrinted") = False

        ' The header setup and script wiring below run only on the initial request, not on
        ' postbacks.
        If Page.IsPostBack = False Then

            'CHECK PATCH UPDATE MESSAGE
            Dim strUserId As String
            ' When the key exists, its value is a comma-separated list of user IDs allowed to see
            ' the update message; when it is missing, the label is shown with whatever text it
            ' already has.
            If ConfigurationManager.AppSettings("ShowPatchUpdateMessageTo") Is Nothing = False Then
                strUserId = ConfigurationManager.AppSettings("ShowPatchUpdateMessageTo")
                Dim words As String() = strUserId.Split(New Char() {","c})

                ' The split keeps spaces and the match is case-sensitive. With a setting of "A,B",
                ' user "B" gives index 1 and matches, while a setting of "A, B" does not match
                ' "B". A user ID of "supervisor" in any case always matches.
                If Array.IndexOf(words, Session("gs_UserID").ToString()) <> -1 Or _
                        Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then

                    lblMainMessage.Text = GeneralProcedures.gp_GetUpdates(True)
                    lblMainMessage.Visible = True
                Else
                    lblMainMessage.Visible = False
                End If
            Else
                lblMainMessage.Visible = True
            End If
            lblVersion.Text = Session("ls_Version")


            ' Each onclick returns the result of showNavigator, so the link's postback, and any
            ' server Click handler, goes ahead only when that script returns true.
            lnkTimeExpense.Attributes.Add("onclick", "javascript:return showNavigator(this,'\TENavigator.aspx')")
            lnkList.Attributes.Add("onclick", "javascript:return showNavigator(this,'\ListNavigator.aspx')")
            lnkBilling.Attributes.Add("onclick", "javascript:return showNavigator(this,'\BillingNavigator.aspx')")
            lnkSettings.Attributes.Add("onclick", "javascript:return showNavigator(this,'\SettingsNavigator.aspx')")
            lnkReports.Attributes.Add("onclick", "javascript:return showNavigator(this,'\ReportsNavigator.aspx')")
            lnkManagement.Attributes.Add("onclick", "javascript:return showNavigator(this,'\ManagementNavigator.aspx')")
            lnkbtnAccounting.Attributes.Add("onclick", "javascript:return showNavigator(this,'\AccNavigator.aspx')")

            ' The panel IDs are passed as literal strings, so they must match the rendered client
            ' IDs of the tab panels for the hover image swap to find them.
            lnkTimeExpense.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabHome','images/skins/slices-for-tabs_01.jpg')")
            lnkTimeExpense.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabHome','images/skins/Tab2.jpg')")

            lnkList.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabList','images/skins/slices-for-tabs_01.jpg')")
            lnkList.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabList','images/skins/Tab2.jpg')")

            lnkBilling.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabClient','images/skins/slices-for-tabs_01.jpg')")
            lnkBilling.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabClient','images/skins/Tab2.jpg')")

            lnkManagement.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabBM','images/skins/slices-for-tabs_01.jpg')")
            lnkManagement.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabBM','images/skins/Tab2.jpg')")

            lnkReports.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabReports','images/skins/slices-for-tabs_01.jpg')")
            lnkReports.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabReports','images/skins/Tab2.jpg')")

            lnkSettings.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabSettings','images/skins/slices-for-tabs_01.jpg')")
            lnkSettings.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabSettings','images/skins/Tab2.jpg')")

            lnkbtnAccounting.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlAccounting','images/skins/slices-for-tabs_01.jpg')")
            lnkbtnAccounting.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlAccounting','images/skins/Tab2.jpg')")

            ' The handler opens the purchase page in a separate named window and returns false, so
            ' clicking this link never posts back.
            lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ReadyToBuy.asp','BillQuick','status=1,resizable=1'); Nwnd.focus();return false;")

            ' A non-empty EvalMessage shows both the alert label and its panel. An empty message
            ' hides both.
            If Session("EvalMessage") <> "" Then
                lblEvalMsg.Visible = True
                pnlEvalAlert.Visible = True
                lblEvalMsg.Text = Session("EvalMessage")
            Else
                lblEvalMsg.Visible = False
                pnlEvalAlert.Visible = False
            End If

            ' The header text depends on the security flag. For example, company "X", user "U1"
            ' and security on give "X  - ( Logged User: U1 - [ Security ON ] ) ". The result is
            ' also stored in the session under gs_CoNameLoginInfo.
            If CBool(Session("gb_SecurityOn")) Then
                Session("gs_CoNameLoginInfo") = Session("gs_CoName") & "  - ( Logged User: " & Session("gs_UserID").ToString & " - [ Security ON ] ) "
            Else
                Session("gs_CoNameLoginInfo") = Session("gs_CoName") & "  - ( Logged User: " & Session("gs_UserID").ToString & " - [ Security OFF ] ) "
            End If
            lblUser.Text = ""
            lblCompany.Text = Session("gs_CoNameLoginInfo")

            If Session("EvalMessage") <> "" Then
                lblEvalMsg.Visible = True
                lblEvalMsg.Text = Session("EvalMessage")
                pnlEvalAlert.Visible = True
            Else
                lblEvalMsg.Visible = False
                pnlEvalAlert.Visible = False
            End If

            ' The button swaps between the glow and plain logout images on hover, on the client
            ' side only.
            cmdLogOut.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'Images/skins/LogoutGlow.gif')")
            cmdLogOut.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'Images/skins/Logout.gif')")
            Call fp_MacSettings()
        End If

    End Sub

    Private Sub fp_MacSettings()
    End Sub

    ''' <summary>
    ''' Shared logout path for both logout controls. It ends the user's session and returns them to
    ''' the login page.
    ''' </summary>
    Private Sub fp_LogoutWebi()
        Dim cn As OleDbConnection

        ' With Resume Next, a failing step is skipped and the later steps still run, so the
        ' session is still cleared and the redirect still attempted.
        On Error Resume Next

        ' The LOGOFF entry is written first, while gs_UserID is still in the session.
        Call GeneralProcedures.gf_UserLog(Session("gs_UserID"), "LOGOFF")

        ' The connection kept in the session is closed only if it is currently open; a missing or
        ' already closed connection is left alone.
        cn = Session("cnGlobal")
        If cn Is Nothing = False Then
            If cn.State = ConnectionState.Open Then
                cn.Close()
            End If
        End If

        ' The True argument deletes the export folder recursively, with all files and subfolders
        ' it holds.
        If Directory.Exists(Session("ExportFolder")) Then Directory.Delete(Session("ExportFolder"), True)

        ' The log text combines the company name, the application's physical path and the user ID.
        ' For example, company "X" and user "U1" give "X -- <path> (U1)".
        Call GeneralProcedures.WriteToEventLogFile(Session("gs_UserID").ToString(), "Login", "Logged Out", Trim(Session("gs_CoName") & "") & " -- " & Request.PhysicalApplicationPath & " (" & Session("gs_UserID").ToString() & ")")

        ' Clear empties the session values at once. Abandon ends the session itself when the
        ' request completes.
        Session.Clear()
        Session.Abandon()
        Me.MaintainScrollPositionOnPostBack = False
        ' Scroll restoration is turned off before leaving, so the login page opens without a saved
        ' scroll position.
        Response.Redirect("Default.aspx", True)
    End Sub

    ''' <summary>
    ''' This runs only when the billing tab's client script lets the postback through. It sets a
    ''' session flag named MainImageCover.
    ''' </summary>
    Protected Sub lnkClient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkBilling.Click
        Session("MainImageCover") = True
    End Sub

    ''' <summary>
    ''' The image button and the link below take the same logout path.
    ''' </summary>
    Protected Sub cmdLogOut_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLogOut.Click
        fp_LogoutWebi()
    End Sub

    Protected Sub lnkLogout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLogout.Click
        fp_LogoutWebi()
    End Sub

    ''' <summary>
    ''' ReturnURL records this page in the session before the redirect to the license page.
    ''' </summary>
    Protected Sub lnkLicense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLicense.Click
        Session("ReturnURL") = "wbFrmMain.aspx"
        Response.Redirect("frmlicense.aspx", True)
    End Sub
End Class
