' Builds the management section's navigation page on its first request and does nothing on
' postbacks. Label and link texts come from session values. Each tab link gets a click handler
' that calls the client function showManagementExpPages with the link's id and a page path. It
' also gets hover handlers that swap the background image of its matching tab panel. When the
' request carries a tabname, callJS registers a startup script that opens the matching page as if
' its link had been clicked.
Option Explicit On

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Data.SqlClient

Partial Class ManagementNavExp_ManagementNavExp
    Inherits System.Web.UI.Page

    Protected Overloads Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' All setup sits inside this check, so a postback changes neither the texts nor the
        ' attributes.
        If Not IsPostBack Then

            lblVersion.Text = CStr(Session("ls_Version"))
            ' If a session value is missing, CStr leaves this and the next two label texts empty,
            ' while the & joins on the Control and Journal labels give just " Control" or "
            ' Journal".
            lnkProject.Text = CStr(Session("gs_Project_CusLabels_0"))
            lnkProjectControl.Text = Session("gs_Project_CusLabels_0") & " Control"
            lnkBudget.Text = CStr(Session("Budget_CustomLabel"))
            lnkEstimate.Text = CStr(Session("Estimate_CustomLabel"))
            lnkProjectJournal.Text = Session("gs_Project_CusLabels_0") & " Journal"
            ' Each click handler returns the client function's result, which lets that function
            ' decide whether the link's own default action still runs. These id and path pairs
            ' repeat those passed to callJS below, so a path changed here must also be changed
            ' there.
            lnkBudget.Attributes.Add("onclick", "javascript:return showManagementExpPages('lnkBudget','Budget/Budget.aspx')")
            lnkProjectControl.Attributes.Add("onclick", "javascript:return showManagementExpPages('lnkProjectControl','Project/ProjectControl.aspx')")
            lnkProjectJournal.Attributes.Add("onclick", "javascript:return showManagementExpPages('lnkProjectJournal','Project/ProjectJournal.aspx')")
            lnkAssign.Attributes.Add("onclick", "javascript:return showManagementExpPages('lnkAssign','Project/assign.aspx')")
            lnkSFS.Attributes.Add("onclick", "javascript:return showManagementExpPages('lnkSFS','FeeSchedule/ServiceFeeSchedule.aspx')")
            lnkProject.Attributes.Add("onclick", "javascript:return showManagementExpPages('lnkProject','Project/Project.aspx')")
            lnkEFS.Attributes.Add("onclick", "javascript:return showManagementExpPages('lnkEFS','FeeSchedule/ExpenseFeeSchedule.aspx')")
            lnkSettings.Attributes.Add("onclick", "javascript:return showManagementExpPages('lnkSettings','SettingsNavigator.aspx')")
            lnkEstimate.Attributes.Add("onclick", "javascript:return showManagementExpPages('lnkEstimate','Estimate/Estimate.aspx')")

            ' Unlike the tab links, this handler returns nothing, so the link's default action
            ' always follows the Logout call.
            lnkLogout.Attributes.Add("onclick", "javascript:Logout()")


            ' Every hover pair follows one pattern: link lnkX drives panel pnlTabX, mouseover sets
            ' slices-for-tabs_01.jpg and mouseout restores Tab2.jpg. The function name
            ' setBackgroungImage is spelled as the client script must define it.
            lnkBudget.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabBudget','images/skins/slices-for-tabs_01.jpg')")
            lnkBudget.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabBudget','images/skins/Tab2.jpg')")

            lnkProjectControl.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabProjectControl','images/skins/slices-for-tabs_01.jpg')")
            lnkProjectControl.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabProjectControl','images/skins/Tab2.jpg')")

            lnkSFS.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabSFS','images/skins/slices-for-tabs_01.jpg')")
            lnkSFS.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabSFS','images/skins/Tab2.jpg')")

            lnkProjectJournal.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabProjectJournal','images/skins/slices-for-tabs_01.jpg')")
            lnkProjectJournal.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabProjectJournal','images/skins/Tab2.jpg')")

            lnkAssign.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabAssign','images/skins/slices-for-tabs_01.jpg')")
            lnkAssign.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabAssign','images/skins/Tab2.jpg')")

            lnkProject.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabProject','images/skins/slices-for-tabs_01.jpg')")
            lnkProject.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabProject','images/skins/Tab2.jpg')")

            lnkEFS.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabEFS','images/skins/slices-for-tabs_01.jpg')")
            lnkEFS.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabEFS','images/skins/Tab2.jpg')")


            lnkEstimate.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabEstimate','images/skins/slices-for-tabs_01.jpg')")
            lnkEstimate.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabEstimate','images/skins/Tab2.jpg')")

            lnkSettings.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabSettings','images/skins/slices-for-tabs_01.jpg')")
            lnkSettings.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabSettings','images/skins/Tab2.jpg')")

            'Display Company Name.
            lblCompany.Text = CStr(Session("gs_CoNameLoginInfo"))

            ' Request(...) looks up the name across query string, form, cookies and server
            ' variables. A missing value yields Nothing, and Nothing = "" is True in VB, so an
            ' absent tabname skips the whole Select. For example, ?tabname=pnlTabBudget leads to
            ' callJS("lnkBudget", "Budget/Budget.aspx").
            If Not Request("tabname") = "" Then
                Select Case Request("tabname")

                    Case "pnlTabProjectControl"
                        Call callJS("lnkProjectControl", "Project/ProjectControl.aspx")

                    Case "pnlTabProjectJournal"
                        Call callJS("lnkProjectJournal", "Project/ProjectJournal.aspx")

                    Case "pnlTabAssign"
                        Call callJS("lnkAssign", "Project/assign.aspx")

                    Case "pnlTabSFS"
                        Call callJS("lnkSFS", "FeeSchedule/ServiceFeeSchedule.aspx")

                    Case "pnlTabEFS"
                        Call callJS("lnkEFS", "FeeSchedule/ExpenseFeeSchedule.aspx")

                    Case "pnlTabBudget"
                        Call callJS("lnkBudget", "Budget/Budget.aspx")

                    Case "pnlTabEstimate"
                        Call callJS("lnkEstimate", "Estimate/Estimate.aspx")

                    Case "pnlTabSettings"
                        Call callJS("lnkSettings", "SettingsNavigator.aspx")

                    ' Any other non-empty value, including pnlTabProject or an unknown name, falls
                    ' back to the Project page.
                    Case Else
                        Call callJS("lnkProject", "Project/Project.aspx")

                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Emits a script that runs showManagementExpPages once the page loads in the browser, so the
    ''' chosen tab opens without a click. objID and url are placed directly inside single-quoted
    ''' JavaScript strings, and the only callers pass fixed literals.
    ''' </summary>
    Private Sub callJS(ByVal objID As String, ByVal url As String)
        Dim ls_ScriptVal As String = "<script language='javascript'>showManagementExpPages('" & objID & "','" & url & "');</script>"
        ' This three-argument overload does not add script tags, which is why the string carries
        ' its own. Registrations are keyed by type and key, so a second call with
        ' "SelectTabScript" in the same request would be ignored. Page_Load makes at most one
        ' call.
        Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", ls_ScriptVal)
    End Sub
End Class
