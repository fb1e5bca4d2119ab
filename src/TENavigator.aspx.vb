' Serves a navigator page for time and expense work. On the first request it checks that the
' session is still valid, then attaches client-side click and hover handlers that open tabs of
' TimeExpense/TimeandExpense.aspx. It also enables or disables controls from per-feature session
' flags and fills TEList with employees who have matching time or expense entries. Choosing an
' employee, through the list or lnkShowTEs, goes through fp_ShowTE, which stores the selected
' value in Session and opens the matching tab. The timer button opens a timer window, gated by
' session flags and the Hidden1 field. All shared state, including the database connection and the
' user ID, comes from Session.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Text
Public Class TENavigator
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Exposes the request's profile typed as DefaultProfile; the cast fails if the profile is of
    ''' another type.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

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

        ' A session whose stored "ID" differs from the current SessionID is treated as expired.
        ' Response.End stops processing here, so no control setup, security or list filling runs
        ' for such a request.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        ' Everything below runs only on the first request. Control attributes, Enabled states and
        ' TEList items are kept in view state, so postbacks reuse them instead of rebuilding them.
        If Not IsPostBack Then
            lblEL.Text = Session("ELCustomLabel").ToString
            lblSimpleEL.Text = "Simple " + Session("ELCustomLabel").ToString
            lnktcAJAX.Style.Add("width", "180px")
            lblTEWV.Style.Add("width", "180px")
            ' Each handler passes the same page plus a tab key and a panel id. The image and its
            ' link or label share the same pair, so both open the same tab (imgTCWV and lnkCalView
            ' open CalView; imgSimpleEL and lblSimpleEL open SimpleEL).
            btntcAJAX.Attributes.Add("onclick", "javascript:OpenTabbedPage('TimeExpense/TimeandExpense.aspx','SheetView','pnlTabSheetView')")
            imgTCWV.Attributes.Add("onclick", "javascript:OpenTabbedPage('TimeExpense/TimeandExpense.aspx','CalView','pnlTabCalView')")
            lnkCalView.Attributes.Add("onclick", "javascript:OpenTabbedPage('TimeExpense/TimeandExpense.aspx','CalView','pnlTabCalView')")
            imgEL.Attributes.Add("onclick", "javascript:OpenTabbedPage('TimeExpense/TimeandExpense.aspx','EL1', 'pnlTabEL')")
            lblSimpleEL.Attributes.Add("onclick", "javascript:OpenTabbedPage('TimeExpense/TimeandExpense.aspx','SimpleEL', 'pnlTabSimpleEL')")
            imgSimpleTE.Attributes.Add("onclick", "javascript:OpenTabbedPage('TimeExpense/TimeandExpense.aspx','SimpleTE', 'pnlTabSimpleTE')")
            imgSimpleEL.Attributes.Add("onclick", "javascript:OpenTabbedPage('TimeExpense/TimeandExpense.aspx','SimpleEL', 'pnlTabSimpleEL')")
            imgReviewer.Attributes.Add("onclick", "javascript:OpenTabbedPage('TimeExpense/TimeandExpense.aspx','Reviewer', 'pnlTabReviewer')")
            lnkSearchRec.Attributes.Add("href", "javascript:OpenCustomizedPage('Wbfrm_Find.aspx','FindScreen','status=1,top=20,left=70,toolbar=0,width=589,height=500,scrollbars=1,resizable=1')")
            ' Hover handlers use one client function for both events, swapping between the "_Glow"
            ' image and the plain image.
            btntcAJAX.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/timecards_75x75_Glow.jpg')")
            btntcAJAX.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/timecards_75x75.jpg')")

            imgTCWV.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/calendarView_75x75_Glow.jpg')")
            imgTCWV.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/calendarView_75x75.jpg')")

            imgEL.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/expense_log_75x75_Glow.jpg')")
            imgEL.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/expense_log_75x75.jpg')")

            imgTimer.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/timer_75x75_Glow.jpg')")
            imgTimer.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/timer_75x75.jpg')")

            imgSimpleTE.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/STC_76x76_Glow.jpg')")
            imgSimpleTE.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/STC_76x76.jpg')")

            imgReviewer.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/Reviewer_75x75_Glow.jpg')")
            imgReviewer.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/Reviewer_75x75.jpg')")

            imgSimpleEL.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/SimpleExpenseLog_75x75_Glow.jpg')")
            imgSimpleEL.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/SimpleExpenseLog_75x75.jpg')")

            ' Security flags are applied before the list is filled; neither depends on the other.
            fp_ImplementMainSecurity()
            fp_FloodTEList()
        End If
    End Sub
    ''' <summary>
    ''' When gb_SecurityOn is False the controls keep their markup-declared Enabled state. Otherwise
    ''' each control takes the Boolean value of one session flag. The TC flag covers the timecard,
    ''' calendar and simple-timecard controls, EL covers both expense log variants, and TIMER and
    ''' SEARCH cover one feature each. A missing flag converts to False and disables its controls.
    ''' </summary>
    Private Sub fp_ImplementMainSecurity()
        If Session("gb_SecurityOn") = False Then
            Exit Sub
        End If
        btntcAJAX.Enabled = Session.Item("MainSecurity_TC")
        lnktcAJAX.Enabled = Session.Item("MainSecurity_TC")
        imgTCWV.Enabled = Session.Item("MainSecurity_TC")
        lblTEWV.Enabled = Session.Item("MainSecurity_TC")
        lnkCalView.Enabled = Session.Item("MainSecurity_TC")

        imgEL.Enabled = Session.Item("MainSecurity_EL")
        lblEL.Enabled = Session.Item("MainSecurity_EL")
        lblSimpleEL.Enabled = Session.Item("MainSecurity_EL")

        imgTimer.Enabled = Session.Item("MainSecurity_TIMER")
        lblTimer.Enabled = Session.Item("MainSecurity_TIMER")
        lnkSearchRec.Enabled = Session.Item("MainSecurity_SEARCH")

        imgSimpleTE.Enabled = Session.Item("MainSecurity_TC")
        lblSimpleTE.Enabled = Session.Item("MainSecurity_TC")
        imgSimpleEL.Enabled = Session.Item("MainSecurity_EL")
        lblSimpleEL.Enabled = Session.Item("MainSecurity_EL")

        If Session.Item("MainSecurity_REPORTS") = False Or _
                    Session.Item("giAllowRead") = False Or _
                    Session.Item("giCompanyReports") = False Then
        End If
    End Sub
    
    ''' <summary>
    ''' Blocks a second timer when giAllowMutipleTimer is False and Hidden1 already holds "False".
    ''' For example, the first click sees an empty Hidden1, opens the window and sets Hidden1 to
    ''' "False"; the next click then shows the alert and returns.
    ''' </summary>
    Private Sub imgTimer_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgTimer.Click
        If Session("giAllowMutipleTimer") = False Then
            If Hidden1.Value.Trim = "False" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TENavigator), "Alert Message", "<script language=Javascript> alert('You are not allowed to run multiple Timers.'); </script>")
                Exit Sub
            End If
        End If
        ' With security on, giTimerAllowRun decides between opening the window and an alert. Only
        ' this branch marks Hidden1, so the multiple-timer check above only trips after a timer
        ' was opened while security was on.
        If Session("gb_SecurityOn") = True Then
            If Session("giTimerAllowRun") = True Then
                Me.MaintainScrollPositionOnPostBack = False
                Hidden1.Value = "False"
                Page.ClientScript.RegisterClientScriptBlock(GetType(TENavigator), "Open Timer Window", "<script language=Javascript>window.open('TimeExpense/WbfrmTimer.aspx','_blank','status=0,top=20,left=70,toolbar=0,height=360,scrollbars=1,resizable=1,width =540');</script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(TENavigator), "Alert Message", "<script language=Javascript> alert('You are not authorized to use VelroVio Web Timer.\nPlease contact your system administrator'); </script>")
            End If
        Else
            Me.MaintainScrollPositionOnPostBack = False
            Page.ClientScript.RegisterClientScriptBlock(GetType(TENavigator), "Open Timer Window", "<script language=Javascript> window.open('TimeExpense/WbfrmTimer.aspx','_blank','status=0,top=20,left=70,toolbar=0,height=360,scrollbars=0,resizable=0,width =540');</script>")
        End If
    End Sub

    ''' <summary>
    ''' Opens ActivityCodes.aspx in a new window. It reuses the "Open Timer Window" script key, so
    ''' within one request it would collide with the timer script registered under the same type and
    ''' key.
    ''' </summary>
    Private Sub LinkButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Page.ClientScript.RegisterClientScriptBlock(GetType(TENavigator), "Open Timer Window", "<script language=Javascript> window.open('ActivityCodes.aspx','_blank','status=1,top=20,left=70,toolbar=0,height=400,scrollbars=1,resizable=1,width =710');</script>")
    End Sub

    Protected Sub lnkShowTEs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkShowTEs.Click
        fp_ShowTE()
    End Sub

    ''' <summary>
    ''' Does nothing without a selection. The item kind is read from its display text: time items
    ''' contain "Time Entries" after the employee name, so IndexOf returns a positive index; expense
    ''' items end in "Expense Entries." and take the Else branch. A text starting with "Time
    ''' Entries" (index 0) would also be treated as expense.
    ''' </summary>
    Private Sub fp_ShowTE()
        If TEList.SelectedValue = "" Then
            Exit Sub
        End If
        If TEList.Items.Item(TEList.SelectedIndex).Text.IndexOf("Time Entries") > 0 Then
            ' When allowed, ShowSubmitted and ShowSubmittedEmpID are set before the tab script
            ' runs, so the opened page can read which employee to show. When denied, both are
            ' cleared so no earlier selection stays behind.
            If Session("gb_SecurityOn") = True Then
                If Session("giAllowToUseTC") = True Then
                    Session("ShowSubmitted") = True
                    ' Stores the full item value, not just the ID. For example, employee 42 is
                    ' stored as "42 |. NameTE", built by fp_FloodTEList.
                    Session("ShowSubmittedEmpID") = TEList.SelectedValue
                    ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>OpenTabbedPage('TimeExpense/TimeandExpense.aspx','SheetView','pnlTabSheetView')</script>")

                Else
                    Session("ShowSubmitted") = False
                    Session("ShowSubmittedEmpID") = ""
                    ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>alert('You are not authorized to use Web Time Card\nPlease contact your system administrator.')</script>")
                End If

            Else
                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = TEList.SelectedValue
                ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>OpenTabbedPage('TimeExpense/TimeandExpense.aspx','SheetView','pnlTabSheetView')</script>")

            End If

        Else
            If Session("gb_SecurityOn") = True Then
                If Session("giAllowToUseEL") = True Then
                    Session("ShowSubmitted") = True
                    Session("ShowSubmittedEmpID") = TEList.SelectedValue
                    ClientScript.RegisterClientScriptBlock(GetType(Object), "EL", "<script language=Javascript>OpenTabbedPage('TimeExpense/TimeandExpense.aspx','EL1', 'pnlTabEL')</script>")
                Else
                    Session("ShowSubmitted") = False
                    Session("ShowSubmittedEmpID") = ""
                    ClientScript.RegisterClientScriptBlock(GetType(Object), "EL", "<script language=Javascript>alert('You are not authorized to use Expense Log Card\nPlease contact your system administrator.')</script>")
                End If
            Else
                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = TEList.SelectedValue
                ClientScript.RegisterClientScriptBlock(GetType(Object), "EL", "<script language=Javascript>OpenTabbedPage('TimeExpense/TimeandExpense.aspx','EL1', 'pnlTabEL')</script>")
            End If

        End If

    End Sub
    ''' <summary>
    ''' Rebuilds TEList from two grouped queries, expense log first and time entries second, each
    ''' ordered by EmployeeID. The result is one item per employee per kind, so an employee with
    ''' both kinds appears twice, once in each block. Both queries keep rows whose posted flag is
    ''' not -1, whose ApprovalStatus is 1 or 3, and whose date falls within the last six months.
    ''' </summary>
    Private Sub fp_FloodTEList()
        If TEList.Items.Count > 0 Then TEList.Items.Clear()

        Dim strSQLString As New StringBuilder
        strSQLString.Append("SELECT ExpenseLog.EmployeeID as EmployeeID, Max(EmpFName + ' '+ EmpLName) AS EmpName, Count(ExpenseLog.EmployeeID) AS CountOfELID ")
        strSQLString.Append("FROM ExpenseLog INNER JOIN Employee ON ExpenseLog.EmployeeID = Employee.EmployeeID ")
        strSQLString.Append("WHERE (ExpenseLog.ELPosted <> -1 AND (ExpenseLog.ApprovalStatus=1 OR ExpenseLog.ApprovalStatus =3) ")
        If Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            strSQLString.Append("AND ((ExpenseLog.ApprovedBy)=?)")
        End If
        If Not Session("gs_DataProvider").ToString = "SQL" Then
            strSQLString.Append(" AND (ExpenseLog.ELDate > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now()), False) & "#)) ")
        Else
            strSQLString.Append(" AND (ExpenseLog.ELDate > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now()), False) & "')) ")
        End If
        strSQLString.Append("GROUP BY ExpenseLog.EmployeeID ")
        strSQLString.Append("ORDER BY ExpenseLog.EmployeeID;")
        ' The command runs on the shared connection held in Session("cnGlobal"), which must
        ' already be open for ExecuteReader to succeed.
        Dim cmGetData As New OleDbCommand(strSQLString.ToString, Session("cnGlobal"))
        If Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            cmGetData.Parameters.AddWithValue("?", Session("gs_UserID").ToString)
        End If
        ' A failed query throws out of the page. An error while reading ends the loop, keeps the
        ' rows already added and tells the user that the list may be incomplete.
        Dim drGetData As OleDbDataReader = cmGetData.ExecuteReader()

        Try
            Dim liLoop As ListItem
            While drGetData.Read()
                liLoop = New ListItem
                ' Produces text like "Name - 5 Expense Entries.", which fp_ShowTE classifies by
                ' its wording. The value appends "EE" to separate it from the "TE" items added
                ' below.
                liLoop.Text = drGetData("EmpName") & " - " & drGetData("CountOfELID") & " Expense Entries."
                liLoop.Value = drGetData("EmployeeID") & " |. " & drGetData("EmpName") & "EE"
                TEList.Items.Add(liLoop)
            End While

        Catch ex As Exception
            ClientScript.RegisterClientScriptBlock(GetType(Object), "ELLoadError", "<script language=Javascript>alert('Some expense entries could not be loaded. The list may be incomplete.')</script>")

        Finally
            If Not drGetData Is Nothing Then
                drGetData.Close()
            End If
            drGetData = Nothing
            cmGetData.Dispose()

        End Try
        ' Empties the builder so the time-entry query is built from scratch with the same filters
        ' on the TimeEntry columns.
        strSQLString.Remove(0, strSQLString.Length)
        strSQLString.Append("SELECT TimeEntry.EmployeeID as EmployeeID, Max(EmpFName + ' '+ EmpLName) AS EmpName, Count(TimeEntry.EmployeeID) AS CountOfTEID ")
        strSQLString.Append("FROM TimeEntry INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID ")
        strSQLString.Append("WHERE (TimeEntry.TEPosted <> -1 AND(TimeEntry.ApprovalStatus=1 OR TimeEntry.ApprovalStatus =3) ")
        If Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            strSQLString.Append("AND ((TimeEntry.ApprovedBy)=?)")
        End If
        If Not Session("gs_DataProvider").ToString = "SQL" Then
            strSQLString.Append(" AND (TimeEntry.TEDate > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now()), False) & "#)) ")
        Else
            strSQLString.Append(" AND (TimeEntry.TEDate > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now()), False) & "')) ")
        End If
        strSQLString.Append("GROUP BY TimeEntry.EmployeeID ")
        strSQLString.Append("ORDER BY TimeEntry.EmployeeID;")
        cmGetData = New OleDbCommand(strSQLString.ToString, Session("cnGlobal"))
        If Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            cmGetData.Parameters.AddWithValue("?", Session("gs_UserID").ToString)
        End If
        Dim drGet As OleDbDataReader = cmGetData.ExecuteReader()

        Try
            Dim liLoop As ListItem
            While drGet.Read()
                liLoop = New ListItem
                ' The "Time Entries" wording here is what fp_ShowTE looks for to open the timecard
                ' tab instead of the expense log.
                liLoop.Text = drGet("EmpName") & " - " & drGet("CountOfTEID") & " Time Entries."
                liLoop.Value = drGet("EmployeeID") & " |. " & drGet("EmpName") & "TE"
                TEList.Items.Add(liLoop)
            End While

        Catch ex As Exception
            ClientScript.RegisterClientScriptBlock(GetType(Object), "TELoadError", "<script language=Javascript>alert('Some time entries could not be loaded. The list may be incomplete.')</script>")

        Finally
            If Not drGet Is Nothing Then
                drGet.Close()
            End If
            drGet = Nothing
            cmGetData.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' A selection change takes the same path as lnkShowTEs, so both open the chosen employee's
    ''' entries in the same way.
    ''' </summary>
    Protected Sub TEList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TEList.SelectedIndexChanged
        fp_ShowTE()
    End Sub
End Class
