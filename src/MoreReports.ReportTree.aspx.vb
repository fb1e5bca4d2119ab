' Serves a report selection page: it checks that the session belongs to the signed-in user, turns
' per-user permission settings into session flags, and shows a tree of report folders under the
' site's Reports directory. Folder nodes list their .rpt files only when expanded, and selecting a
' file records its path relative to that directory. Selecting a report opens it with Crystal
' Reports, checks that each table it uses exists on the session's OLE DB connection, and fills six
' filter drop-downs with the fields whose tables the report contains. gs_ReportDir is shared
' across methods and is recomputed in each handler, so it holds the mapped Reports path before it
' is used.
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class MoreReports
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Runs on every request, including postbacks from tree expansion and selection, so the session
    ''' check and the directory mapping happen before any event handler below.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Session("ID") must equal the current session id, and a missing value also fails this
        ' test; otherwise an expiry notice is written and Response.End stops the request, so
        ' nothing after it runs and the page is not rendered.
        If Not Session("ID") = Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>" & _
            "Please login again.")
            Response.End()
        End If
        ' Resolves the Reports folder one level above this page's folder; the report paths stored
        ' later are relative to this value.
        gs_ReportDir = Server.MapPath("..\Reports")

        ' Client-side behaviour, the tree and the permission flags are set up only on the first
        ' request; postbacks rely on the tree's view state.
        If Not Page.IsPostBack Then
            cmdClose.Attributes.Add("onclick", "javascript:window.close();")
            lnkClose.Attributes.Add("href", "javascript:window.close();")
            cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
            cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")
            cmdViewReports.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/buttons/searchglow.gif')")
            cmdViewReports.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/buttons/search.gif')")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/reports/report_selection.htm','false')")
            ' The tree is built before the permission check; if access is denied, Response.End in
            ' the check discards the page, so the tree is never shown.
            fp_subFillReportGrps(gs_ReportDir)
            fp_MoreReportSecurity(Session("gs_UserID"))
        End If
    End Sub

    ''' <summary>
    ''' Turns the security string for UID into four session flags (use, update, delete, add new)
    ''' plus fb_SkipEmployeeControl. A 16-slot byte array starts with every slot at 1 (allowed),
    ''' parsed digits overwrite slots in order, and a 0 in a slot clears the matching flag. When
    ''' security is off or the user is SUPERVISOR, nothing is parsed and every flag stays True.
    ''' </summary>
    Private Sub fp_MoreReportSecurity(ByVal UID As String)
        Dim li_SecurityArray(15) As Byte
        Dim li_TempCnt, li_TempCnt2 As Short
        Dim ls_Security As String

        Try
            Session("AllowToUse_MoreReport") = True
            Session("AllowUpdate_MoreReport") = True
            Session("AllowDelete_MoreReport") = True
            Session("AllowAddNew_MoreReport") = True

            ' The string "1" is converted to Byte 1 on assignment, so every slot starts as
            ' allowed; slots that the security string does not reach keep this value.
            For li_TempCnt = 0 To li_SecurityArray.Length - 1
                li_SecurityArray(li_TempCnt) = "1"
            Next

            ' The supervisor test reads the user id from session, not the UID argument, and
            ' ignores case.
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                ls_Security = gf_GetSecuritySettings(19, UID, Session("cnGlobal"), True)

                ' String.Replace does not rescan the text it inserts, so a run of empty positions
                ' needs more than one pass. Example: "|0|||1|" becomes "|0|1||1|" after the first
                ' pass and "|0|1|1|1|" after the second, giving one character per position.
                ls_Security = ls_Security.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|") ' replace possible blank posiition - double pipes - you need at least 3 pipes between any 2 numbers
                ' Mid from position 2 with length Len-2 drops the last character as well as the
                ' first, so "|0|1|1|" becomes "0|1|1", with the digits at even offsets.
                If Left(ls_Security, 1) = "|" Then ls_Security = Mid(ls_Security, 2, ls_Security.Length - 2) ' remove first pipe

                ' Steps over even offsets only and reads one character per position, so each value
                ' must be a single digit. For "0|1|1", offsets 0, 2 and 4 fill slots 0, 1 and 2
                ' with 0, 1 and 1.
                For li_TempCnt = 0 To (Len(Trim(ls_Security)) - 1) Step 2
                    Try
                        ' Resets the slot to 1 so that a character that fails to convert below
                        ' leaves the position allowed; the empty Catch also absorbs the index
                        ' error once more than 16 positions are read.
                        li_SecurityArray(li_TempCnt2) = "1"
                    Catch
                    End Try

                    Try
                        ' A non-digit character throws on conversion and is swallowed, which
                        ' leaves the 1 set just above.
                        li_SecurityArray(li_TempCnt2) = CType(ls_Security.Substring(li_TempCnt, 1), Byte)
                    Catch
                    End Try
                    li_TempCnt2 = li_TempCnt2 + 1
                Next

                ' Slot 0 governs access to the page itself; a 0 there writes the denial text and
                ' ends the response.
                If li_SecurityArray(0) = 0 Then Session("AllowToUse_MoreReport") = False

                If Session("AllowToUse_MoreReport") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions " & _
                    "to access this page" & _
                    "<br>Please contact your System Administrator." & _
                    "<br>Thank You!")
                    ' Response.End raises a ThreadAbortException inside this Try. The outer Catch
                    ' below sets every flag False and, because it recognises that exception, does
                    ' not write the denial text a second time.
                    Response.End()
                End If
                ' Slots 1 to 3 map to update, delete and add-new; any value other than 0 leaves
                ' the flag True.
                If li_SecurityArray(1) = 0 Then Session("AllowUpdate_MoreReport") = False
                If li_SecurityArray(2) = 0 Then Session("AllowDelete_MoreReport") = False
                If li_SecurityArray(3) = 0 Then Session("AllowAddNew_MoreReport") = False
            End If
            Try
                ' With fewer than 5 paid users the employee-control skip is on whatever slot 4
                ' holds; Exit Try leaves only this inner block.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("fb_SkipEmployeeControl") = True
                    Exit Try
                End If


                ' The skip is on when slot 4 equals 1. When the security string was not parsed,
                ' the slot still holds 1, so the skip is on.
                If li_SecurityArray(4) = 1 Then
                    Session("fb_SkipEmployeeControl") = True
                Else
                    Session("fb_SkipEmployeeControl") = False
                End If
            Catch
                ' Any error while reading the licence count or the slot turns the skip off.
                Session("fb_SkipEmployeeControl") = False
            End Try

        Catch ex As Exception
            ' Any failure, including a thrown lookup or the abort raised by Response.End, denies
            ' everything; the denial text is written here only for an exception other than that
            ' abort.
            Session("fb_SkipEmployeeControl") = False
            Session("AllowToUse_MoreReport") = False
            Session("AllowUpdate_MoreReport") = False
            Session("AllowDelete_MoreReport") = False
            Session("AllowAddNew_MoreReport") = False
            If Not TypeOf ex Is System.Threading.ThreadAbortException Then
                MaintainScrollPositionOnPostBack = False
                Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions " & _
                "to access this page" & _
                "<br>Please contact your System Administrator." & _
                "<br>Thank You!")
                Response.End()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the tree from scratch with a single "Reports" root and one child per subfolder of
    ''' strReportDir. Folders whose name ends with INVOICES in any case are left out, so
    ''' "OldInvoices" is skipped too. Children are marked PopulateOnDemand, so their report files
    ''' are listed only when tv_TreeNodePopulate runs on expansion. Any error reading the directory
    ''' is swallowed, which leaves only the root.
    ''' </summary>
    Private Sub fp_subFillReportGrps(ByVal strReportDir As String)
        Dim n As TreeNode
        Dim StrSub As TreeNode
        Dim strReportSubDir As String
        gs_ReportDir = Server.MapPath("..\Reports")
        ReportTree.Nodes.Clear()
        n = New TreeNode
        n.Text = "Reports"
        n.SelectAction = TreeNodeSelectAction.SelectExpand
        ReportTree.Nodes.Add(n)
        Try
            Dim AllSubDirectories() As String
            AllSubDirectories = IO.Directory.GetDirectories(strReportDir)
            For Each strReportSubDir In AllSubDirectories
                StrSub = New TreeNode
                If Not strReportSubDir.ToUpper.EndsWith("INVOICES") Then
                    StrSub.SelectAction = TreeNodeSelectAction.SelectExpand
                    ' Keeps only the text after the last separator: for "...\Reports\Billing",
                    ' LastIndexOf finds the final backslash and the substring is "Billing". Value
                    ' holds the same name, and tv_TreeNodePopulate appends it to the Reports path
                    ' to find the folder.
                    StrSub.Text = strReportSubDir.Substring((strReportSubDir.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1), strReportSubDir.Length - (strReportSubDir.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1))
                    StrSub.Value = strReportSubDir.Substring((strReportSubDir.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1), strReportSubDir.Length - (strReportSubDir.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1))
                    StrSub.Expanded = False
                    StrSub.PopulateOnDemand = True
                    n.ChildNodes.Add(StrSub)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Turns the selected leaf's value path into a path relative to the Reports folder, shows it in
    ''' lblReportName and stores it in session, then refills the filter lists and calls fp_ResetAll.
    ''' fp_GetFilterListNET reads the path back from lblReportName, so the label must be set before
    ''' that call.
    ''' </summary>
    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportTree.SelectedNodeChanged
        gs_ReportDir = Server.MapPath("..\Reports")
        Dim objCurNode As TreeNode
        objCurNode = ReportTree.SelectedNode
        Dim strSelectedReportPath As String = objCurNode.ValuePath
        ' ValuePath joins node values with "/", e.g. "Reports/Billing/Invoice.rpt". The root
        ' "Reports" has no separator and is ignored, as are folder nodes below it.
        If strSelectedReportPath.IndexOf("/") < 0 OrElse objCurNode.Depth < 2 Then
            Exit Sub
        End If
        ' Cutting everything before the first "/" removes the root name:
        ' "Reports/Billing/Invoice.rpt" becomes "/Billing/Invoice.rpt" and then
        ' "\Billing\Invoice.rpt", which fp_GetFilterListNET appends directly to gs_ReportDir.
        strSelectedReportPath = strSelectedReportPath.Substring(strSelectedReportPath.IndexOf("/"))
        strSelectedReportPath = strSelectedReportPath.Replace("/", "\")
        ' Reselecting the report already recorded for this session returns early, so the filter
        ' lists and their current selections are left as they are.
        If Session("LastSelectedReport") = strSelectedReportPath Then
            Return
        End If
        lblReportName.Text = strSelectedReportPath
        Session("LastSelectedReport") = strSelectedReportPath
        fp_GetFilterListNET()
        fp_ResetAll()
    End Sub

    ''' <summary>
    ''' Called for nodes marked PopulateOnDemand, which here are the folder nodes. It adds the .rpt
    ''' files in that folder as selectable leaves named by file name, and skips TEMPLATE.RPT in any
    ''' case. A missing folder adds nothing, and errors are swallowed, so the node simply stays
    ''' empty.
    ''' </summary>
    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles ReportTree.TreeNodePopulate
        gs_ReportDir = Server.MapPath("..\Reports")
        Try
            Dim n As New TreeNode()
            n = e.Node
            Dim strReportDir As String
            ' Only the folder node's own value is appended, which finds the folder because folder
            ' nodes sit directly under the root.
            strReportDir = gs_ReportDir & "\" & e.Node.Value
            If IO.Directory.Exists(strReportDir) Then
                Dim AllReports() As String = IO.Directory.GetFiles(strReportDir & "\", "*.rpt")
                Dim strCurrentFile As String
                For Each strCurrentFile In AllReports
                    Dim SubNode As New TreeNode()

                    SubNode.SelectAction = TreeNodeSelectAction.Select
                    SubNode.Text = IO.Path.GetFileName(strCurrentFile)
                    SubNode.Value = IO.Path.GetFileName(strCurrentFile)
                    ' The comparison ignores case through ToUpper; the skipped node is created but
                    ' never added.
                    If SubNode.Value.ToUpper = "TEMPLATE.RPT" Then
                        Continue For
                    End If
                    ' Leaves never populate, so expanding the tree stops at files.
                    SubNode.PopulateOnDemand = False
                    n.ChildNodes.Add(SubNode)
                Next

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills six drop-downs with the filter fields that apply to the report named in lblReportName.
    ''' Two parallel arrays pair a display name with a Crystal field reference of the form
    ''' {Table.Field}. The report is loaded, its tables are checked against the connection's schema,
    ''' and a field is offered only when the report contains its table. Errors jump to ErrorHandler,
    ''' which shows a browser alert.
    ''' </summary>
    Private Sub fp_GetFilterListNET()
        Dim li_Cnt2 As Short
        gs_ReportDir = Server.MapPath("..\Reports")
        cmbField1.Items.Clear()
        cmbField2.Items.Clear()
        cmbField3.Items.Clear()
        cmbField4.Items.Clear()
        cmbField5.Items.Clear()
        cmbField6.Items.Clear()
        Dim strReportPath As String = lblReportName.Text
        cmbField1.DataSource = Nothing
        cmbField2.DataSource = Nothing
        cmbField3.DataSource = Nothing
        cmbField4.DataSource = Nothing
        cmbField5.DataSource = Nothing
        cmbField6.DataSource = Nothing
        ' An empty label means no report is selected, so the lists stay cleared and no report is
        ' opened.
        Dim strReportName As String = Trim(strReportPath) & ""
        If strReportName = "" Then Exit Sub
        ' strReportName starts with a backslash from tv_SelectedNodeChanged, so plain
        ' concatenation yields the full file path.
        Dim strCurrentReportPath As String = gs_ReportDir & strReportName
        ' 99 is the last array index, and it is also the value used below to mark a matched table
        ' and to report an unmatched one.
        Dim sngArraySize As Short = 99

        Dim intArrayNum As Short = 0
        Dim strAllFields() As String = New String(sngArraySize) {}
        Dim strAllTableFields() As String = New String(sngArraySize) {}

        ' Index 0 is never filled; the loop over these arrays starts at 1.
        strAllFields(1) = "Activity ID"
        strAllTableFields(1) = "{Activity.ActivityID}"

        strAllFields(2) = "Activity Billable"
        strAllTableFields(2) = "{Activity.ActivityBillable} "

        strAllFields(3) = "Activity Group"
        strAllTableFields(3) = "{ActivityGroup.AGID}"

        strAllFields(4) = "Budget ID"
        strAllTableFields(4) = "{Budget.BudgetID}"

        strAllFields(5) = "Client ID"
        strAllTableFields(5) = "{Client.ClientID}"

        strAllFields(6) = "Client Zip Code"
        strAllTableFields(6) = "{Client.ClientZip}"

        strAllFields(7) = "Client Group"
        strAllTableFields(7) = "{ClientGroup.CGID}"

        strAllFields(8) = "Employee ID"
        strAllTableFields(8) = "{Employee.EmployeeID}"

        strAllFields(9) = "Employee Department"
        strAllTableFields(9) = "{Employee.EmpDepartment}"

        strAllFields(10) = "Employee Title"
        strAllTableFields(10) = "{Employee.EmpTitle}"

        strAllFields(11) = "Employee Group"
        strAllTableFields(11) = "{EmployeeGroup.EGID}"

        strAllFields(12) = "Expense ID"
        strAllTableFields(12) = "{Expense.ExpID}"

        strAllFields(13) = "Expense Group"
        strAllTableFields(13) = "{ExpenseGroup.XGID}"

        strAllFields(14) = "Exp Log Billable"
        strAllTableFields(14) = "{ExpenseLog.ELBillable}"

        strAllFields(15) = "Exp Log Billed"
        strAllTableFields(15) = "{ExpenseLog.ELBilled}"

        strAllFields(16) = "Exp Log Employee ID"
        strAllTableFields(16) = "{ExpenseLog.EmployeeID}"

        strAllFields(17) = "Exp Log Expense ID"
        strAllTableFields(17) = "{ExpenseLog.ExpID}"

        strAllFields(18) = "Exp Log Flag 1"
        strAllTableFields(18) = "{ExpenseLog.ELFlag1}"

        strAllFields(19) = "Exp Log Flag 2"
        strAllTableFields(19) = "{ExpenseLog.ELFlag2}"

        strAllFields(20) = "Exp Log Flag 3"
        strAllTableFields(20) = "{ExpenseLog.ELFlag3}"

        strAllFields(21) = "Exp Log Posted"
        strAllTableFields(21) = "{ExpenseLog.ELPosted}"

        strAllFields(22) = "Exp Log Project ID"
        strAllTableFields(22) = "{ExpenseLog.ProjectID}"

        strAllFields(23) = "Fee Schedule ID"
        strAllTableFields(23) = "{FeeSchedule.FSID}"

        strAllFields(24) = "Payment ID"
        strAllTableFields(24) = "xx{Payment.PayID}xx"

        strAllFields(25) = "Payment Client ID"
        strAllTableFields(25) = "{Payment.ClientID}"

        strAllFields(26) = "Payment Retainer"
        strAllTableFields(26) = "{Payment.PayRetainer}"

        strAllFields(27) = "Project ID"
        strAllTableFields(27) = "{Project.ProjectID}"

        strAllFields(28) = "Parent Project ID"
        strAllTableFields(28) = "{Project.ParentProjectID}"

        strAllFields(29) = "Project Budget ID"
        strAllTableFields(29) = "{Project.BudgetID}"

        strAllFields(30) = "Project Client ID"
        strAllTableFields(30) = "{Project.ClientID}"

        strAllFields(31) = "Project Contract Type"
        strAllTableFields(31) = "{Project.ProjectConType}"

        strAllFields(32) = "Project Fee Schedule"
        strAllTableFields(32) = "{Project.FSID}"

        strAllFields(33) = "Project Manager"
        strAllTableFields(33) = "{Project.EmployeeID}"

        strAllFields(34) = "Project Status"
        strAllTableFields(34) = "{Project.ProjectStatus}"

        strAllFields(35) = "Project Group"
        strAllTableFields(35) = "{ProjectGroup.PGID}"

        strAllFields(36) = "Time Entry Activity ID"
        strAllTableFields(36) = "{TimeEntry.ActivityID}"

        strAllFields(37) = "Time Entry Bill"
        strAllTableFields(37) = "{TimeEntry.TEBill}"

        strAllFields(38) = "Time Entry Bill Status"
        strAllTableFields(38) = "{TimeEntry.TEBillStatus}"

        strAllFields(39) = "Time Entry Employee ID"
        strAllTableFields(39) = "{TimeEntry.EmployeeID}"

        strAllFields(40) = "Time Entry Extra Work"
        strAllTableFields(40) = "{TimeEntry.TEXtraWork}"

        strAllFields(41) = "Time Entry Posted"
        strAllTableFields(41) = "{TimeEntry.TEPosted}"

        strAllFields(42) = "Time Entry Flag 1"
        strAllTableFields(42) = "{TimeEntry.TEFlag1}"

        strAllFields(43) = "Time Entry Flag 2"
        strAllTableFields(43) = "{TimeEntry.TEFlag2}"

        strAllFields(44) = "Time Entry Flag 3"
        strAllTableFields(44) = "{TimeEntry.TEFlag3}"

        strAllFields(45) = "Time Entry OT"
        strAllTableFields(45) = "{TimeEntry.TEOT}"

        strAllFields(46) = "Time Entry Project ID"
        strAllTableFields(46) = "{TimeEntry.ProjectID}"

        strAllFields(47) = "Time Entry Posted"
        strAllTableFields(47) = "{TimeEntry.TEPosted}"

        strAllFields(48) = "Transaction Inv Num"
        strAllTableFields(48) = "{TransactionTable.TransactionInvNum}"

        strAllFields(49) = "Transaction Pay ID"
        strAllTableFields(49) = "xx{TransactionTable.PayID}xx"

        strAllFields(50) = "Transaction Project ID"
        strAllTableFields(50) = "{TransactionTable.ProjectID}"

        strAllFields(51) = "Project ID (PC)"
        strAllTableFields(51) = "{ProjectControl.ProjectID} "

        strAllFields(52) = "Time Expense Project ID"
        strAllTableFields(52) = "{TimeExpense.ProjectID} "

        strAllFields(53) = "Time Expense Employee ID"
        strAllTableFields(53) = "{TimeExpense.EmployeeID} "




        'NEW DATE FIELDS

        strAllFields(54) = "Employee Date Hired"
        strAllTableFields(54) = "{Employee.EmpDateHired}"

        strAllFields(55) = "Exp Log Date"
        strAllTableFields(55) = "{ExpenseLog.ELDate}"

        strAllFields(56) = "Payment Date"
        strAllTableFields(56) = "{Payment.PayDate}"

        strAllFields(57) = "Project Start Date"
        strAllTableFields(57) = "{Project.ProjectStartDate}"

        strAllFields(58) = "Time Entry Date"
        strAllTableFields(58) = "{TimeEntry.TEDate}"

        strAllFields(59) = "Transaction Date"
        strAllTableFields(59) = "{TransactionTable.TransactionDate}"

        strAllFields(60) = "Invoice Date"
        strAllTableFields(60) = "{TransactionTable.InvoiceDate}"

        strAllFields(61) = "Time Expense Date"
        strAllTableFields(61) = "{TimeExpense.TEDate}"

        'OTHER1-5
        strAllFields(62) = "Employee Other1"
        strAllTableFields(62) = "{Employee.EmpOther1}"

        strAllFields(63) = "Employee Other2"
        strAllTableFields(63) = "{Employee.EmpOther2}"

        strAllFields(64) = "Employee Other3"
        strAllTableFields(64) = "{Employee.EmpOther3}"

        strAllFields(65) = "Employee Other4"
        strAllTableFields(65) = "{Employee.EmpOther4}"

        strAllFields(66) = "Employee Other5"
        strAllTableFields(66) = "{Employee.EmpOther5}"


        strAllFields(67) = "Client Other1"
        strAllTableFields(67) = "{Client.ClientOther1}"

        strAllFields(68) = "Client Other2"
        strAllTableFields(68) = "{Client.ClientOther2}"

        strAllFields(69) = "Client Other3"
        strAllTableFields(69) = "{Client.ClientOther3}"

        strAllFields(70) = "Client Other4"
        strAllTableFields(70) = "{Client.ClientOther4}"

        strAllFields(71) = "Client Other5"
        strAllTableFields(71) = "{Client.ClientOther5}"


        strAllFields(72) = "Project Other1"
        strAllTableFields(72) = "{Project.ProjectOther1}"

        strAllFields(73) = "Project Other2"
        strAllTableFields(73) = "{Project.ProjectOther2}"

        strAllFields(74) = "Project Other3"
        strAllTableFields(74) = "{Project.ProjectOther3}"

        strAllFields(75) = "Project Other4"
        strAllTableFields(75) = "{Project.ProjectOther4}"

        strAllFields(76) = "Project Other5"
        strAllTableFields(76) = "{Project.ProjectOther5}"

        strAllFields(77) = "Project Other6"
        strAllTableFields(77) = "{Project.ProjectOther6}"

        strAllFields(78) = "Project Other7"
        strAllTableFields(78) = "{Project.ProjectOther7}"


        'NEW STATUSES
        strAllFields(79) = "Payment Method"
        strAllTableFields(79) = "{Payment.PayMethod}"

        strAllFields(80) = "Time Expense Billable"
        strAllTableFields(80) = "{TimeExpense.TEBill}"

        strAllFields(81) = "Time Expense Bill Status"
        strAllTableFields(81) = "{TimeExpense.TEBillStatus}"

        strAllFields(82) = "Time Expense Approved"
        strAllTableFields(82) = "{TimeExpense.TEPosted}"

        strAllFields(83) = "Time Expense Overtime"
        strAllTableFields(83) = "{TimeExpense.TEOT}"

        strAllFields(84) = "Time Expense is Vendor"
        strAllTableFields(84) = "{TimeExpense.IsSub}"

        strAllFields(85) = "Time Expense Extra"
        strAllTableFields(85) = "{TimeExpense.TEXtraWork}"

        strAllFields(86) = "Time Expense Flag 1"
        strAllTableFields(86) = "{TimeExpense.TEFlag1}"

        strAllFields(87) = "Time Expense Flag 2"
        strAllTableFields(87) = "{TimeExpense.TEFlag2}"

        strAllFields(88) = "Time Expense Flag 3"
        strAllTableFields(88) = "{TimeExpense.TEFlag3}"

        strAllFields(89) = "Time Expense Approval Status"
        strAllTableFields(89) = "{TimeExpense.ApprovalStatus}"

        strAllFields(90) = "Time Expense Memo Exists"
        strAllTableFields(90) = "{TimeExpense.TEMemoExists}"

        strAllFields(91) = "Time Expense Bill Rate"
        strAllTableFields(91) = "{TimeExpense.TEBillRate}"

        strAllFields(92) = "Time Expense Cost Rate"
        strAllTableFields(92) = "{TimeExpense.TECostRate}"

        strAllFields(93) = "Time Expense Reimbursable"
        strAllTableFields(93) = "{ExpenseLog.Reimbursable}"

        strAllFields(94) = "Expense Paid to Employee"
        strAllTableFields(94) = "{ExpenseLog.ELPaid}"

        strAllFields(95) = "Expense is Product"
        strAllTableFields(95) = "{ExpenseLog.IsProduct}"

        strAllFields(96) = "Activity Is Inactive"
        strAllTableFields(96) = "{Activity.IsInActive}"

        strAllFields(97) = "Expense Billable"
        strAllTableFields(97) = "{Expense.ExpBillable}"

        strAllFields(98) = "Expense Is Inactive"
        strAllTableFields(98) = "{Expense.IsInActive}"

        strAllFields(99) = "Time Expense Item"
        strAllTableFields(99) = "{TimeExpense.ActivityID}"

        Dim strErrorString As String
        Dim intErrorCode As Short = 504
        ' From here, any runtime error jumps to ErrorHandler. intErrorCode still holds 504 while
        ' the report loads, so a Load failure shows the could-not-locate text; once it is reset to
        ' 0, later errors show the compatibility text with error number 0.
        On Error GoTo ErrorHandler

        Dim oReportController As New ReportDocument
        oReportController.Load(strCurrentReportPath)

        intErrorCode = 0

        Dim conTemp As System.Data.DataTable
        Dim liCnt1 As Short
        ' GetSchema("Tables") on the OLE DB connection returns one row per table, and column 2 of
        ' each row holds the table name that each report table is compared with.
        conTemp = CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection).GetSchema("Tables")
        With oReportController
            For liCnt1 = 0 To .Database.Tables.Count - 1
                intArrayNum = 0
                For li_Cnt2 = 0 To conTemp.Rows.Count - 1
                    If .Database.Tables(liCnt1).Name = conTemp.Rows(li_Cnt2)(2) Then
                        ' intArrayNum is cleared for each report table, so any report table
                        ' without a match reaches the handler, with code 99 (the
                        ' array size).
                        intArrayNum = 99
                        Exit For
                    End If
                Next
                If intArrayNum <> 99 Then
                    intErrorCode = (sngArraySize)
                    GoTo ErrorHandler
                End If
            Next
        End With
        Dim intArrayCnt As Short

        ' Offers a field only if the loaded report has a table with the field's table name.
        For intArrayCnt = 1 To sngArraySize
            Dim strCurField As String = strAllTableFields(intArrayCnt)
            Dim intPrevTbCnt As Short = 0
            Dim liCnt As Short
            Dim bolUDFExists As Boolean = False
            For liCnt = 0 To oReportController.Database.Tables.Count - 1
                ' The table name is the text between the opening brace and the first dot: for
                ' "{Activity.ActivityID}", IndexOf(".") is 9, so Substring(1, 8) gives "Activity".
                If oReportController.Database.Tables(liCnt).Name = strCurField.Substring(1, (strCurField.IndexOf(".") - 1)) Then
                    bolUDFExists = True
                    Exit For
                End If
            Next

            If Not bolUDFExists Then
                GoTo NextField
            End If

            ' When the report name equals exactly this string, the two Payment entries are left
            ' out of every list.
            If strReportName = "Billing\Account Transaction.rpt" And (strAllFields(intArrayCnt) = "Payment Client ID" Or strAllFields(intArrayCnt) = "Payment Date") Then
                GoTo NextField
            End If
            ' Indexes 54 to 61, the date fields, go only to cmbField1 and cmbField2; every other
            ' field goes to cmbField3 through cmbField6.
            If intArrayCnt > 53 And intArrayCnt < 62 Then

                Dim lstList1 As New System.Web.UI.WebControls.ListItem
                lstList1.Text = strAllFields(intArrayCnt)
                lstList1.Value = strAllTableFields(intArrayCnt)
                cmbField1.Items.Add(lstList1)
                cmbField2.Items.Add(lstList1)
            Else
                Dim lstList As New System.Web.UI.WebControls.ListItem
                lstList.Text = strAllFields(intArrayCnt)
                lstList.Value = strAllTableFields(intArrayCnt)
                cmbField3.Items.Add(lstList)
                cmbField4.Items.Add(lstList)
                cmbField5.Items.Add(lstList)
                cmbField6.Items.Add(lstList)
            End If
NextField:
        Next
        ' A blank entry with the value "None" is appended last to every list and then selected, so
        ' each list starts with no field chosen.
        Dim lstList12 As New System.Web.UI.WebControls.ListItem
        lstList12.Text = " "
        lstList12.Value = "None"
        cmbField1.Items.Add(lstList12)
        cmbField2.Items.Add(lstList12)
        cmbField3.Items.Add(lstList12)
        cmbField4.Items.Add(lstList12)
        cmbField5.Items.Add(lstList12)
        cmbField6.Items.Add(lstList12)
        cmbField1.SelectedValue = "None"
        cmbField2.SelectedValue = "None"
        cmbField3.SelectedValue = "None"
        cmbField4.SelectedValue = "None"
        cmbField5.SelectedValue = "None"
        cmbField6.SelectedValue = "None"
        ' Releases the loaded report on the normal path; ErrorHandler does the same when an error
        ' occurred.
        oReportController.Dispose()
        oReportController.Close()
        oReportController = Nothing
        Exit Sub

' Reached through On Error or through the GoTo from the table check. The report is released first
' if it was created, and intErrorCode then picks the message.
ErrorHandler:
        If oReportController IsNot Nothing Then
            oReportController.Close()
            oReportController.Dispose()
            oReportController = Nothing
        End If
        If intErrorCode = 504 Then
            strErrorString = " BillQuick could not locate the following file" & vbLf & vbLf
            strErrorString = strErrorString & strCurrentReportPath & vbLf & vbLf
            strErrorString = strErrorString & " Please make sure the Project or Global settings are pointing" & vbLf
            strErrorString = strErrorString & " to the correct file." & vbLf & vbLf
        Else
            strErrorString = "Error #:" & intErrorCode & " - "
            strErrorString = strErrorString & New String(CType("Not a BillQuick compatible Report file", Char())) & _
            ".Please ask your system administrator to contact technical support immediately."
        End If
        ' JavaScriptStringEncode escapes quotes and turns the vbLf line breaks into \n, so the
        ' path and the message fit inside the single-quoted alert string.
        ClientScript.RegisterStartupScript(Me.GetType(), "ReportError", "alert('" & HttpUtility.JavaScriptStringEncode(strErrorString) & "');", True)

    End Sub


End Class
