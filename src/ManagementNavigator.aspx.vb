' Serves a project-management navigator page. On each load it first checks that the session still
' belongs to this browser session, and ends the response if it does not. It then fills control
' captions from session custom labels, attaches client-side click, hover and help scripts, and
' enables or disables controls from session security flags. Report links pass a report title, the
' session and the page to GeneralProcedures. Page_Load and the Project Control image both clear
' the same three project-selection session keys.
Imports System.Web.UI
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Public Class ManagementNavigator : Inherits System.Web.UI.Page

    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A stored ID that is missing or differs from the current SessionID counts as an expired
        ' login; VB compares a missing value as an empty string here.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            ' Response.End stops the request at this point, so the labelling, scripting and
            ' security steps below never run for an expired session.
            Response.End()
        End If
        Call fp_getCustomLables()
        Call fp_JavaScriptFunction()
        Call fp_ImplementMainSecurity()
        ' These keys are cleared on every load, postbacks included, so each visit starts with no
        ' project selected.
        Session("ViewBYAssign") = ""
        Session("ProjectID") = ""
        Session("ProjectName") = ""
    End Sub
    Private Sub fp_ImplementMainSecurity()
        ' A missing flag compares equal to False, so with no flag set every control keeps the
        ' enabled state declared in the markup.
        If Session("gb_SecurityOn") = False Then Exit Sub
        ' Each session value converts implicitly to Boolean, and a missing value becomes False,
        ' which disables that control.
        imgProject.Enabled = Session("MainSecurity_PROJECT")
        imgProjectControl.Enabled = Session("MainSecurity_PROJECTCONTROL")
        imgBudget.Enabled = Session("MainSecurity_BUDGET")
        imgEstimate.Enabled = Session("MainSecurity_ESTIMATE")
        imgSFS.Enabled = Session("MainSecurity_SFS")
        imgEFS.Enabled = Session("MainSecurity_EFS")
        ' The Assign image and its label have no flag of their own and follow the PROJECT
        ' permission.
        imgprojectAssign.Enabled = Session("MainSecurity_PROJECT")
        lblprojectA.Enabled = Session("MainSecurity_PROJECT")
        imgprojectJournal.Enabled = Session("MainSecurity_PROJECTJOURNAL")

        lblProject.Enabled = Session("MainSecurity_PROJECT")
        lblProjectControl.Enabled = Session("MainSecurity_PROJECTCONTROL")
        lblBudget.Enabled = Session("MainSecurity_BUDGET")
        lblEstimate.Enabled = Session("MainSecurity_ESTIMATE")
        lblSFS.Enabled = Session("MainSecurity_SFS")
        lblEFS.Enabled = Session("MainSecurity_EFS")
        lblprojectJ.Enabled = Session("MainSecurity_PROJECTJOURNAL")


        ' Or evaluates all three flags, and any one of them being False disables all five report
        ' links.
        If Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Or Session("giProjectReports") = False Then
            lnkrptProjMasterList.Enabled = False
            lnkrptSFS.Enabled = False
            lnkrptEFS.Enabled = False
            lnkMoreReports.Enabled = False
            lnkrptSPByProj.Enabled = False
        End If
        ' This block runs after the one above and can re-enable three links. For example, with
        ' REPORTS True, giAllowRead False and giCompanyReports True, the block above disables all
        ' five links, then the three fee-schedule and staff links are turned back on, leaving only
        ' the master list and More Reports disabled.
        If Session("MainSecurity_REPORTS") = True Then
            If Session("giCompanyReports") = False Then

                lnkrptSFS.Enabled = False
                lnkrptEFS.Enabled = False

                lnkrptSPByProj.Enabled = False
            Else
                lnkrptSFS.Enabled = True
                lnkrptEFS.Enabled = True

                lnkrptSPByProj.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each image calls OpenTabbedPage with the same explorer page and its own tab key and panel
    ''' id; the tab keys here must match what ManagementNavExplorer.aspx expects.
    ''' </summary>
    Private Sub fp_JavaScriptFunction()
        imgProject.Attributes.Add("onclick", "javascript:OpenTabbedPage('ManagementNavExplorer.aspx','Project','pnlTabProject')")
        imgProjectControl.Attributes.Add("onclick", "javascript:OpenTabbedPage('ManagementNavExplorer.aspx','ProjectControl','pnlTabProjectControl')")
        imgBudget.Attributes.Add("onclick", "javascript:OpenTabbedPage('ManagementNavExplorer.aspx','Budget','pnlTabBudget')")
        imgEstimate.Attributes.Add("onclick", "javascript:OpenTabbedPage('ManagementNavExplorer.aspx','Estimate','pnlTabEstimate')")
        imgSFS.Attributes.Add("onclick", "javascript:OpenTabbedPage('ManagementNavExplorer.aspx','ServiceFeeSchedule','pnlTabSFS')")
        imgEFS.Attributes.Add("onclick", "javascript:OpenTabbedPage('ManagementNavExplorer.aspx','ExpenseFeeSchedule','pnlTabEFS')")
        imgprojectJournal.Attributes.Add("onclick", "javascript:OpenTabbedPage('ManagementNavExplorer.aspx','ProjectJournal','pnlTabProjectJournal')")
        imgprojectAssign.Attributes.Add("onclick", "javascript:OpenTabbedPage('ManagementNavExplorer.aspx','Assign','pnlTabAssign')")

        'links
        lnkCreateProject.Attributes.Add("href", "javascript:DisplayHelp('/project_management/how_do_i/how_do_i_create_projects.htm',true)")
        lnkCreateProjectControl.Attributes.Add("href", "javascript:DisplayHelp('/project_management/how_do_i/how_do_i_assign_items_to_projects.htm',true)")
        lnkCreateBudget.Attributes.Add("href", "javascript:DisplayHelp('/project_management/how_do_i/how_do_i_create_budgets.htm',true)")
        lnkCreateEstimate.Attributes.Add("href", "javascript:DisplayHelp('/project_management/how_do_i/how_do_i_create_estimate.htm',true)")
        lnkCreateSFS.Attributes.Add("href", "javascript:DisplayHelp('/project_management/how_do_i/how_do_i_create_sfs.htm',true)")
        lnkCreateEFS.Attributes.Add("href", "javascript:DisplayHelp('/project_management/how_do_i/how_do_i_create_efs.htm',true)")
        lnkRestTimeExp.Attributes.Add("href", "javascript:DisplayHelp('/time_and_expense/how_do_i/how_do_i_restrict_time_and_expense_entries.htm',true)")

        ' Each image swaps between its normal picture and a _Glow version on hover, so both image
        ' files must exist under images/Navigator.
        imgProject.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/project_75x75.jpg')")
        imgProject.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/project_75x75_Glow.jpg')")

        imgprojectJournal.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/ProjectJournal_76x76.jpg')")
        imgprojectJournal.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/ProjectJournal_76x76_Glow.jpg')")

        imgprojectAssign.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/Assign75x75.jpg')")
        imgprojectAssign.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/Assign75x75_Glow.jpg')")

        imgProjectControl.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/project_control_75x75.jpg')")
        imgProjectControl.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/project_control_75x75_Glow.jpg')")
        imgBudget.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/budget_75x75.jpg')")
        imgBudget.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/budget_75x75_Glow.jpg')")

        imgEstimate.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/Estimate_75x75.jpg')")
        imgEstimate.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/Estimate_75x75_Glow.jpg')")
        imgSFS.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/service_fee_sch_75x75.jpg')")
        imgSFS.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/service_fee_sch_75x75_Glow.jpg')")
        imgEFS.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/expense_fee_sch_75x75.jpg')")
        imgEFS.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/expense_fee_sch_75x75_Glow.jpg')")

    End Sub
    ''' <summary>
    ''' Lines using ToString throw if that session label is missing, while lines using &amp; treat a
    ''' missing label as an empty string.
    ''' </summary>
    Private Sub fp_getCustomLables()
        lblProject.Text = Session("gs_Project_CusLabels_0").ToString
        ' The + operator joins the strings here because ToString already yields a String.
        lblProjectControl.Text = Session("gs_Project_CusLabels_0").ToString + " Control"
        lblBudget.Text = Session("Budget_CustomLabel").ToString
        lblEstimate.Text = Session("Estimate_CustomLabel").ToString
        lblprojectJ.Text = Session("gs_Project_CusLabels_0") & " Journal"
        lnkrptProjMasterList.Text = Session("gs_Project_CusLabels_0") & " Master File (List)"
        lnkCreateProject.Text = "Create " & Session("gs_Project_CusLabels_0")
        lnkCreateProjectControl.Text = "Assign Items To " & Session("gs_Project_CusLabels_0")
        lnkCreateBudget.Text = "Create " & Session("Budget_CustomLabel")
        lnkCreateEstimate.Text = "Create " & Session("Estimate_CustomLabel")
        ' Both time-entry and expense labels come from the session, for example "Restrict Time And
        ' Expenses" when those labels are set.
        lnkRestTimeExp.Text = "Restrict " & Session("TECustomLabel") & " And " & Session("ELCustomLabel")
    End Sub
    Private Sub lnkrptProjMasterList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkrptProjMasterList.Click
        ' Every report handler passes its report title with the current Session and Page to the
        ' shared helper, always with the same two False arguments.
        GeneralProcedures.gp_OpenReport("Project Master File (List)", Session, Page, False, False)
    End Sub
    Protected Sub lnkrptSFS_Click(sender As Object, e As EventArgs) Handles lnkrptSFS.Click
        GeneralProcedures.gp_OpenReport("Service Fee Schedule Report", Session, Page, False, False)
    End Sub
    Protected Sub lnkrptEFS_Click(sender As Object, e As EventArgs) Handles lnkrptEFS.Click
        GeneralProcedures.gp_OpenReport("Expense Fee Schedule Report", Session, Page, False, False)
    End Sub
    Protected Sub lnkrptSPByProj_Click(sender As Object, e As EventArgs) Handles lnkrptSPByProj.Click
        GeneralProcedures.gp_OpenReport("Staff Performance by Project", Session, Page, False, False)
    End Sub

    Protected Sub lnkMoreReports_Click(sender As Object, e As EventArgs) Handles lnkMoreReports.Click
        ' Opens a report selection rather than a single report, keyed by the project report item
        ' list.
        GeneralProcedures.gp_OpenReportSelection("project_ReportItems", Session, Page)
    End Sub

    ''' <summary>
    ''' Clears the same three project-selection keys that Page_Load clears, before the client-side
    ''' OpenTabbedPage call opens the Project Control tab.
    ''' </summary>
    Protected Sub imgProjectControl_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles imgProjectControl.Click
        Session("ViewBYAssign") = ""
        Session("ProjectID") = ""
        Session("ProjectName") = ""
    End Sub

End Class
