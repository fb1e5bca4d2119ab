Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb

Partial Public Class frmList
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The session value "ID" must equal the current session ID. If it differs, including a new
        ' session where "ID" was never set (Nothing compares here as an empty string), the page
        ' writes a short plain message instead of the list.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>" & "Session has expired<br>Please login again.")
            ' Response.End stops the request at this point, so for an expired session none of the
            ' query parsing, list building or binding below runs.
            Response.End()
        End If

        ' Each query value overwrites its field only when its key is present; an absent key leaves
        ' the field as it already was. These reads run on every request, postbacks included, so
        ' the fields are filled before any event handler that runs after Load.
        If Request.QueryString("frm") IsNot Nothing Then Reqfrm = Request.QueryString("frm")
        If Request.QueryString("EmpMNGR") IsNot Nothing Then _employeeManageRight = Request.QueryString("EmpMNGR")
        If Request.QueryString("TERUDNUrTEs") IsNot Nothing Then _employeeEditRight = Request.QueryString("TERUDNUrTEs")
        ' cEID and cPID become curr_EmpID and curr_ProjID. These are passed as the last two
        ' arguments of every list build call below.
        If Request.QueryString("cEID") IsNot Nothing Then curr_EmpID = Request.QueryString("cEID")
        If Request.QueryString("cPID") IsNot Nothing Then curr_ProjID = Request.QueryString("cPID")

        If Request.QueryString("status") IsNot Nothing Then status = Request.QueryString("status")
        If Request.QueryString("PC") IsNot Nothing Then projectcontrol = Request.QueryString("PC")
        If Request.QueryString("cSO") IsNot Nothing Then curr_SortOrder = Request.QueryString("cSO")
        If Request.QueryString("CRul") IsNot Nothing Then clientRule = Request.QueryString("CRul")

        ' filtersON is not examined here. It is handed unchanged as the second argument of every
        ' list build call.
        If Request.QueryString("flts") IsNot Nothing Then filtersON = Request.QueryString("flts")
        If Request.QueryString("reqtextbxName") IsNot Nothing Then reqtextbxName = Request.QueryString("reqtextbxName")
        If Request.QueryString("CLPS") IsNot Nothing Then ClientProjects = Request.QueryString("CLPS")
        If Request.QueryString("ClntID") IsNot Nothing Then _clientId = Request.QueryString("ClntID")

        If Request.QueryString("SkipEmployeeControl") IsNot Nothing Then SkipEmployeeControl = Request.QueryString("SkipEmployeeControl")

        ' PageSize is taken from the grid's own setting on every request, not from the query
        ' string.
        PageSize = gridlist.PageSize

        ' The list is chosen, titled and bound only on the first request. Postbacks skip this
        ' whole block, so the table is not rebuilt.
        If Not Page.IsPostBack Then
            Dim dt As New DataTable

            ' ReqObj and txtBx are read only on the first request and default to an empty string.
            ' With an empty or unknown txtBx no Case matches, so dt stays the new empty table, the
            ' grid binds with no rows, and the title keeps its markup value.
            Dim ReqObject As String = String.Empty
            Dim TextBox As String = String.Empty
            If Request.QueryString("ReqObj") IsNot Nothing Then ReqObject = Request.QueryString("ReqObj")
            If Request.QueryString("txtBx") IsNot Nothing Then TextBox = Request.QueryString("txtBx")

            ' Both values go into session and are read back below when the link script is built.
            ' They are overwritten each time any list page opens in the same session.
            Session("TxtBox") = TextBox
            Session("frmList_ViewBy") = ReqObject

            Try
                ' TextBox chooses the list kind. ReqObject only refines cases "1" and "2", and for
                ' "Reports" it names the list itself. Each branch sets the title, fills dt and
                ' records a kind name in strVal.
                Select Case TextBox
                    Case "1"                        '-- Specific TextBoxes Viewby and Retrieve values
                        ' In case "1", a ReqObject other than "0", "1" or "2" matches nothing, so
                        ' dt stays empty and strVal is not set here.
                        Select Case ReqObject
                            Case "0"
                                ' Every build call uses the same argument order: list kind, filter
                                ' flag, upper-cased user ID, maximum record count, upper-cased
                                ' data provider, the session's OleDbConnection, project ID,
                                ' employee ID. If the session holds something other than an
                                ' OleDbConnection, CType throws and the Catch below handles it.
                                dt = ff_Build_ddTables("Employee", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                                lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("gs_Employee_CusLabels_0") & " ]"
                                strVal = "Employee"
                            Case "1"
                                dt = ff_Build_ddTables("Project", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                                lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("gs_Project_CusLabels_0") & " ]"
                                strVal = "Project"
                            Case "2"
                                dt = ff_Build_ddTables("Vendor", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                                lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("VNDRCustonLabel") & " ]"
                                strVal = "Vendor"
                        End Select
                    Case "2"
                        ' Under txtBx "2", ReqObj "0" and "2" both list projects and "1" lists
                        ' "EmpVen". For example, txtBx=2&ReqObj=2 takes the Project branch.
                        Select Case ReqObject       'When ReqObject is 0 or 2 and TextBox is 2 = listing Project
                            Case "0", "2"
                                dt = ff_Build_ddTables("Project", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                                lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("gs_Project_CusLabels_0") & " ]"
                                strVal = "Project"
                            Case "1"
                                dt = ff_Build_ddTables("EmpVen", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                                lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("gs_Employee_CusLabels_0") & " ]"
                                strVal = "EmpVen"
                        End Select
                    Case "3"                        '-- Activity
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("Activity_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("Activity", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Activity"
                    Case "4"                        '-- Expense
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("EC_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("Expense", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Expense"
                    Case "5"                        '-- Client
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("Client_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("Client", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Client"
                    Case "6"                        '-- EmployeeGroups
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("Client_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("EG", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "EmployeeGroup"
                    Case "7"                        '-- Activity Groups
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("Client_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("AG", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "ActivityGroups"
                    Case "8"                        '-- Expense Groups
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("Client_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("ExG", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "ExpenseGroups"
                    Case "9"                    '-- Project Groups
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("Client_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("PG", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "ProjectGroups"
                    Case "10"                    '-- Client Groups
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("Client_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("CG", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "ClientGroups"
                    Case "11"                   '-- Invoice Numbers
                        lblTitle.Text = "BillQuick Web Suite 2009 Invoice Number"
                        dt = ff_Build_ddTables("INVNUM", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "InvoiceNumbers"
                    Case "12"                   '-- Client Contact
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("Client_CustomLabel") & " Contact]"
                        dt = ff_Build_ddTables("Client Contact", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Client Contact"
                    Case "13"                       '-- SFS
                        lblTitle.Text = "BillQuick Web Suite 2009 [ SFS ]"
                        dt = ff_Build_ddTables("SFS", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "SFS"
                    Case "14"                       '-- EFS
                        lblTitle.Text = "BillQuick Web Suite 2009 [ EFS ]"
                        dt = ff_Build_ddTables("EFS", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "EFS"
                    Case "15"                       '-- Project Budget
                        lblTitle.Text = "BillQuick Web Suite 2009 [ Budget ]"
                        dt = ff_Build_ddTables("Budget", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Budget"
                    Case "16"                   '-- Project Estimate
                        lblTitle.Text = "BillQuick Web Suite 2009 [ Estimate ]"
                        dt = ff_Build_ddTables("Estimate", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Estimate"
                    Case "17"
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("gs_Project_CusLabels_0") & " ]"
                        ' Case "17" builds from "PARENTPROJECT" but records strVal as "Project".
                        ' Anything keyed on strVal therefore treats it like an ordinary project
                        ' list.
                        dt = ff_Build_ddTables("PARENTPROJECT", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Project"
                    Case "18"
                        lblTitle.Text = "BillQuick Web Suite 2009 Web User"
                        dt = ff_Build_ddTables("WebUsers", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "WebUsers"
                    Case "19"
                        ' Cases "19" and "20" set a fixed title with no custom label. Their strVal
                        ' values differ from the kind names passed to the build call.
                        lblTitle.Text = "BillQuick Web Suite 2009 "
                        dt = ff_Build_ddTables("POActExp", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "POActExp"
                    Case "20"
                        lblTitle.Text = "BillQuick Web Suite 2009 "
                        dt = ff_Build_ddTables("PONumbers", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "PuchaseOrder"
                    Case "21"
                        lblTitle.Text = "BillQuick Web Suite 2009 Vendor Bills"
                        dt = ff_Build_ddTables("VBNumbers", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "VendorBills"
                    Case "22"           'Billing Schedule
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Session("gs_Project_CusLabels_0") & " ]"
                        ' The kind string here contains spaces and is passed exactly as written.
                        ' strVal repeats it unchanged.
                        dt = ff_Build_ddTables("Billing Schedule Project", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Billing Schedule Project"
                    Case "23"
                        lblTitle.Text = "Web Suite 2009 [ " & Session("Activity_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("ControlActivity", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Activity"
                    Case "24"
                        lblTitle.Text = "Web Suite 2009 [ " & Session("Activity_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("ControlExpenses", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Expenses"
                    Case "25"
                        lblTitle.Text = "Web Suite 2009 [ " & Session("Activity_CustomLabel") & " ]"
                        dt = ff_Build_ddTables("ControlProjects", filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        strVal = "Projects"
                    Case "Reports"
                        ' For "Reports", the caller's ReqObj value is passed directly as the list
                        ' kind. The title HTML-encodes it because the label renders its text as
                        ' markup; for example, "A&B" appears in the page source as "A&amp;B".
                        dt = ff_Build_ddTables(ReqObject, filtersON, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), curr_ProjID, curr_EmpID)
                        lblTitle.Text = "BillQuick Web Suite 2009 [ " & Server.HtmlEncode(ReqObject) & " ]"
                        strVal = ReqObject
                End Select
            Catch ex As Exception
                ' Any exception from choosing or building the list replaces the title with this
                ' message. dt keeps its last value, usually the empty table from above, so the
                ' grid setup below still runs and shows no rows.
                lblTitle.Text = "Unable to load the list. Please try again."
            End Try

            ' The headers are the same for every list kind. Column 0 must be a HyperLinkColumn in
            ' the markup; otherwise the CType below throws outside the Try and the page fails.
            gridlist.Columns(0).HeaderText = "ID"
            gridlist.Columns(1).HeaderText = "Name"
            gridlist.AllowSorting = True

            Dim hlCol As HyperLinkColumn = CType(gridlist.Columns(0), HyperLinkColumn)
            hlCol.DataNavigateUrlFormatString = "Javascript:updateWin('{0}','" + ToScriptLiteral(CStr(Session("TxtBox"))) + "','" + ToScriptLiteral(CStr(Session("frmList_ViewBy"))) + "', '" + ToScriptLiteral(reqtextbxName) + "',this);"
            ' The grid binds whatever dt holds at this point, whether that is a built table or the
            ' empty one.
            gridlist.DataSource = dt
            gridlist.DataBind()
            ' Only the local reference is cleared. gridlist.DataSource still points to the same
            ' table after binding.
            dt = Nothing
        End If

    End Sub

    Private Shared Function ToScriptLiteral(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        ' A Nothing value, such as CStr of a missing session entry, skips the loop and yields an
        ' empty string.
        If value IsNot Nothing Then
            For Each c As Char In value
                If Convert.ToInt32(c) < 128 AndAlso Char.IsLetterOrDigit(c) Then
                    sb.Append(c)
                Else
                    ' "X4" always gives exactly four upper-case hex digits, because a Char never
                    ' exceeds FFFF. A character outside the basic range arrives as two surrogate
                    ' Chars, and each is escaped separately; a script engine reads the pair back
                    ' as the same character.
                    sb.Append("\u").Append(Convert.ToInt32(c).ToString("X4"))
                End If
            Next
        End If
        ' The result contains only ASCII letters, digits, backslashes and hex escape text, so it
        ' cannot close the surrounding quote.
        Return sb.ToString()
    End Function

    End Class
