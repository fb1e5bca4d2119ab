' Builds the tabbed time and expense shell page. On the first request it fills labels from session
' values and attaches browser scripts to each tab link, so clicks call showTEPages and hovers call
' setBackgroungImage. A tabname request value makes callShowTEPages register a startup script that
' opens the matching tab's page on load. The timer link gets no click script, so it posts back to
' lnkTimer_Click, which reads session flags and the hidden field Hidden1 to either open the timer
' window or show an alert.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Resources

Partial Class TimeExpense_TimeandExpense
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' All setup runs only on the first request, so postbacks such as the timer click skip it.
        If Not Page.IsPostBack Then
            lblVersion.Text = Session("ls_Version")
            ' Session key ELCustomLabel must be set before this page loads, because ToString is
            ' called on it directly, unlike the plain assignments around it.
            lnkEL.Text = Session("ELCustomLabel").ToString

            ' Each click script pairs a link id with the page to show, and the return lets
            ' showTEPages cancel the link's own postback by returning false.
            lnkSheetView.Attributes.Add("onclick", "javascript:return showTEPages('lnkSheetView','TC1_AJAX.aspx')")
            lnkCalView.Attributes.Add("onclick", "javascript:return showTEPages('lnkCalView','TC2.aspx')")
            lnkEL.Attributes.Add("onclick", "javascript:return showTEPages('lnkEL','EL1.aspx')")
            lnkSimpleTE.Attributes.Add("onclick", "javascript:return showTEPages('lnkSimpleTE','SimpleTE.aspx')")
            lnkSimpleEL.Attributes.Add("onclick", "javascript:return showTEPages('lnkSimpleEL','SimpleEL.aspx')")
            lnkSettings.Attributes.Add("onclick", "javascript:return showTEPages('lnkSettings','../SettingsNavigator.aspx')")
            lnkReports.Attributes.Add("onclick", "javascript:return showTEPages('lnkReports','../ReportsNavigator.aspx')")
            lnkReviewer.Attributes.Add("onclick", "javascript:return showTEPages('lnkReviewer','Reviewer.aspx')")

            ' No return here, so the link's default action still follows the Logout call.
            lnkLogout.Attributes.Add("onclick", "javascript:Logout()")

            ' Each link swaps its panel's background on hover and restores Tab2.jpg on leave;
            ' these panel ids are the same names accepted as tabname below.
            lnkSheetView.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabSheetView','../images/skins/slices-for-tabs_01.jpg')")
            lnkSheetView.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabSheetView','../images/skins/Tab2.jpg')")

            lnkCalView.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabCalView','../images/skins/slices-for-tabs_01.jpg')")
            lnkCalView.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabCalView','../images/skins/Tab2.jpg')")

            lnkEL.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabEL','../images/skins/slices-for-tabs_01.jpg')")
            lnkEL.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabEL','../images/skins/Tab2.jpg')")

            lnkTimer.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabTimer','../images/skins/slices-for-tabs_01.jpg')")
            lnkTimer.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabTimer','../images/skins/Tab2.jpg')")

            lnkSimpleTE.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabSimpleTE','../images/skins/slices-for-tabs_01.jpg')")
            lnkSimpleTE.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabSimpleTE','../images/skins/Tab2.jpg')")

            lnkSimpleEL.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabSimpleEL','../images/skins/slices-for-tabs_01.jpg')")
            lnkSimpleEL.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabSimpleEL','../images/skins/Tab2.jpg')")

            lnkReviewer.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabReviewer','../images/skins/slices-for-tabs_01.jpg')")
            lnkReviewer.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabReviewer','../images/skins/Tab2.jpg')")

            lnkReports.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabReports','../images/skins/slices-for-tabs_01.jpg')")
            lnkReports.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabReports','../images/skins/Tab2.jpg')")

            lnkSettings.Attributes.Add("onmouseover", "javascript:setBackgroungImage('pnlTabSettings','../images/skins/slices-for-tabs_01.jpg')")
            lnkSettings.Attributes.Add("onmouseout", "javascript:setBackgroungImage('pnlTabSettings','../images/skins/Tab2.jpg')")
            lblCompany.Text = Session("gs_CoNameLoginInfo")
            ' A missing tabname compares equal to the empty string in Visual Basic, so no tab
            ' script is registered and no tab is chosen from the server.
            If Request("tabname") <> "" Then
                Select Case Request("tabname")
                    Case "pnlTabCalView"
                        callShowTEPages("lnkCalView", "TC2.aspx")
                    Case "pnlTabEL"
                        callShowTEPages("lnkEL", "EL1.aspx")
                    ' This case does nothing, so tabname=pnlTabTimer registers no script, while an
                    ' unknown value such as tabname=abc falls to Case Else and opens the sheet
                    ' view.
                    Case "pnlTabTimer"

                    Case "pnlTabReports"
                        callShowTEPages("lnkReports", "../ReportsNavigator.aspx")
                    Case "pnlTabSettings"
                        callShowTEPages("lnkSettings", "../SettingsNavigator.aspx")
                    Case "pnlTabSimpleTE"
                        callShowTEPages("lnkSimpleTE", "SimpleTE.aspx")
                    Case "pnlTabSimpleEL"
                        callShowTEPages("lnkSimpleEL", "SimpleEL.aspx")
                    Case "pnlTabReviewer"
                        callShowTEPages("lnkReviewer", "Reviewer.aspx")
                    Case Else
                        callShowTEPages("lnkSheetView", "TC1_AJAX.aspx")
                End Select
            End If

        End If
    End Sub

    Private Sub callShowTEPages(ByVal objID As String, ByVal url As String)
        ' Callers pass only fixed literals without quotes, so the single-quoted arguments in the
        ' built script stay balanced.
        Dim script As String = "<script language='javascript'>showTEPages('" & objID & "','" & url & "');</script>"
        ' The fixed key means a second registration in the same request is ignored, and a startup
        ' script runs after the form's elements are rendered, so the tab links exist when it runs.
        Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", script)
    End Sub

    Protected Sub lnkTimer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkTimer.Click
        ' Hidden1 becomes "False" when a timer opens with security on, so with multiple timers
        ' disallowed, a second click on the same page shows this alert instead.
        If Session("giAllowMutipleTimer") = False AndAlso Hidden1.Value.Trim = "False" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Alert Message", "<script language=Javascript> alert('You are not allowed to run multiple Timers.'); </script>")
        Else
            If Session("gb_SecurityOn") = True Then
                If Session("giTimerAllowRun") = True Then
                    Hidden1.Value = "False"
                    ' Opens the timer page in a new 540 by 360 window with no toolbar or
                    ' scrollbars.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('WbfrmTimer.aspx','_blank','status=0,top=20,left=70,toolbar=0,height=360,scrollbars=0,resizable=0,width =540');</script>")
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Alert Message", "<script language=Javascript> alert('You are not authorized to use BillQuick Web Timer.\nPlease contact your system administrator'); </script>")
                End If
            Else
                ' With security off the window opens without setting Hidden1, so the
                ' multiple-timer check above only trips here if Hidden1 already holds "False".
                Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('WbfrmTimer.aspx','_blank','status=0,top=20,left=70,toolbar=0,height=360,scrollbars=0,resizable=0,width =540');</script>")
            End If
        End If
    End Sub
End Class
