''' <summary>
''' Serves the billing shell page: every request first checks that the session's stored ID matches
''' the current session ID, and if not it writes an expiry message and ends the response. On the
''' first load only, it fills header labels from session values and attaches client-side click and
''' hover scripts to each tab link, calling the showBillingPages and setBackgroungImage script
''' functions. When a nonempty tabname request value is present, callJS registers a startup script
''' so the browser opens that tab's page as soon as it loads. Postbacks only repeat the session
''' check.
''' </summary>
Public Class Billing_Billing
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lblCompany As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblVersion As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlHdrTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlHdrLogo As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' lnkBS's hover scripts change the background of the panel named pblBS, so the id string in
    ''' those scripts must match this name.
    ''' </summary>
    Protected WithEvents pblBS As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlHdrBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabBR As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabMI As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabIR As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabPayment As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabClient As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlProject As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabReports As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabSettings As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkBR As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkMI As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkIR As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPayment As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClient As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProject As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkBS As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkReports As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSettings As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkLogout As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlLogOut As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlHdrMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnliFrame As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Billing As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Returns the base context profile cast to DefaultProfile; CType throws InvalidCastException
    ''' if the profile is of another type.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    ''' <summary>
    ''' Same pattern for the application instance, cast to the generated ASP.global_asax type.
    ''' </summary>
    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A missing Session("ID") is Nothing, which VB compares as an empty string, so a new or
        ' expired session never matches SessionID and fails here.
        If Session("ID") <> Session.SessionID Then
            'Prevent the page from Maintaining Scroll Position after calling Response.End
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            ' Response.End stops the request here, so none of the label or script setup below runs
            ' for an invalid session.
            Response.End()
        End If

        ' All setup runs on the first request only; postbacks skip it.
        If Not IsPostBack Then
            ' Assigning the session object directly tolerates a missing key, unlike the ToString
            ' calls below.
            lblVersion.Text = Session("ls_Version")

            ' ToString throws a NullReferenceException if either custom-label session key is
            ' missing.
            lnkProject.Text = Session("gs_Project_CusLabels_0").ToString()
            lnkClient.Text = Session("Client_CustomLabel").ToString()

            ' Each click handler returns showBillingPages' result; if it returns false, the
            ' anchor's default postback is cancelled and the tab loads client-side instead.
            lnkBR.Attributes.Add("onclick", "javascript:return showBillingPages('lnkBR','BReview.aspx')")
            lnkMI.Attributes.Add("onclick", "javascript:return showBillingPages('lnkMI','ManualInvoice.aspx')")
            lnkIR.Attributes.Add("onclick", "javascript:return showBillingPages('lnkIR','InvReview.aspx')")
            lnkPayment.Attributes.Add("onclick", "javascript:return showBillingPages('lnkPayment','../Payments/Payment.aspx')")
            lnkClient.Attributes.Add("onclick", "javascript:return showBillingPages('lnkClient','../Client/Client.aspx')")
            lnkProject.Attributes.Add("onclick", "javascript:return showBillingPages('lnkProject','../Project/Project.aspx')")

            lnkSettings.Attributes.Add("onclick", "javascript:return showBillingPages('lnkSettings','../SettingsNavigator.aspx')")
            lnkReports.Attributes.Add("onclick", "javascript:return showBillingPages('lnkReports','../ReportsNavigator.aspx')")
            ' No return value here, so the link's own postback still follows unless Logout
            ' navigates away first.
            lnkLogout.Attributes.Add("onclick", "javascript:Logout()")
            lnkBS.Attributes.Add("onclick", "javascript:return showBillingPages('lnkBS','../Billing/BillingSchedule.aspx')")

            'New main navigation
            lnkBR.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabBR','../images/skins/slices-for-tabs_01.jpg')")
            lnkBR.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabBR','../images/skins/Tab2.jpg')")
            lnkIR.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabIR','../images/skins/slices-for-tabs_01.jpg')")
            lnkIR.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabIR','../images/skins/Tab2.jpg')")
            lnkPayment.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabPayment','../images/skins/slices-for-tabs_01.jpg')")
            lnkPayment.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabPayment','../images/skins/Tab2.jpg')")
            lnkClient.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabClient','../images/skins/slices-for-tabs_01.jpg')")
            lnkClient.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabClient','../images/skins/Tab2.jpg')")
            lnkProject.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlProject','../images/skins/slices-for-tabs_01.jpg')")
            lnkProject.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlProject','../images/skins/Tab2.jpg')")
            lnkMI.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabMI','../images/skins/slices-for-tabs_01.jpg')")
            lnkMI.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabMI','../images/skins/Tab2.jpg')")
            lnkReports.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabReports','../images/skins/slices-for-tabs_01.jpg')")
            lnkReports.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabReports','../images/skins/Tab2.jpg')")
            lnkSettings.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabSettings','../images/skins/slices-for-tabs_01.jpg')")
            lnkSettings.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabSettings','../images/skins/Tab2.jpg')")

            lnkBS.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pblBS','../images/skins/slices-for-tabs_01.jpg')")
            lnkBS.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pblBS','../images/skins/Tab2.jpg')")


            Dim comment As String
            ' A missing company-name key leaves the label text empty.
            comment = Session("gs_CoNameLoginInfo")
            lblCompany.Text = comment

            ' Request searches the query string, form, cookies and server variables; when tabname
            ' is absent it is Nothing, compares as empty, and no tab is preselected.
            If Request("tabname") <> "" Then
                ' Maps a tab key to its link and page; for example tabname=pnlTabIR calls
                ' callJS("lnkIR", "InvReview.aspx").
                Select Case Request("tabname")
                    ' The key accepted for the schedule tab is "pnlBS", which differs from the
                    ' panel name pblBS.
                    Case "pnlBS"
                        callJS("lnkBS", "BillingSchedule.aspx")
                    Case "pnlTabIR"
                        callJS("lnkIR", "InvReview.aspx")
                    Case "pnlTabMI"
                        callJS("lnkMI", "ManualInvoice.aspx")
                    Case "pnlTabPayment"
                        callJS("lnkPayment", "../Payments/Payment.aspx")
                    Case "pnlTabClient"
                        callJS("lnkClient", "../Client/Client.aspx")
                    Case "pnlTabProject"
                        callJS("lnkProject", "../Project/Project.aspx")
                    Case "pnlTabReports"
                        callJS("lnkReports", "../ReportsNavigator.aspx")
                    Case "pnlTabSettings"
                        callJS("lnkSettings", "../SettingsNavigator.aspx")
                    ' Any other nonempty value, including an unknown key, opens the billing review
                    ' page.
                    Case Else
                        callJS("lnkBR", "BReview.aspx")
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a script block that calls showBillingPages with the link id and page URL; both values
    ''' sit between single quotes, so neither may contain a quote.
    ''' </summary>
    Private Sub callJS(ByVal objID As String, ByVal url As String)
        Dim cstext As String = "<script language='javascript'>showBillingPages('" & objID & "','" & url & "');</script>"
        ' A startup script is emitted once per type and key, so a second registration under
        ' "SelectTabScript" in the same request would be ignored; it runs after the page's
        ' controls have rendered.
        Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", cstext)
    End Sub
End Class
