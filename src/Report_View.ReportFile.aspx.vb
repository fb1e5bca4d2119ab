' Picks the report or invoice template this viewer page renders and stores its full path in
' Session("Report_Name"). ff_SetReportFile reads values the calling page left in session (caller,
' invoice flags, data provider, contract type, custom invoice file) and falls back to a stock
' template when a custom file is not on disk. CheckFileExists, AppendSQLToFile and GetCorrectPath
' adjust a file name for the SQL provider and search one level of subfolders for it.
' ChkFieldinReport tests whether the loaded report in crReportDocument defines a named formula,
' and gf_BuildHTMLErrMsg formats an HTML error panel.
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing
Imports System.Web.Mail
Imports System.IO

Partial Public Class Report_View
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns False only when called from outside invoice review with no bill selected; every
    ''' other path sets Session("Report_Name") and returns True, even if the chosen file does not
    ''' exist on disk.
    ''' </summary>
    Private Function ff_SetReportFile() As Boolean
        Dim lcnToUse As OleDb.OleDbConnection
        Dim pstrdesc As String
        Dim crpthstr As String
        ' Session("cnGlobal") must already hold an OleDb connection, because it is passed to
        ' gf_GetSettings below.
        lcnToUse = CType(Session("cnGlobal"), OleDb.OleDbConnection)
        crpthstr = "REPORTS_COSTPLUSINV"
        ' pstrdesc is whatever gf_GetSettings returns for key REPORTS_COSTPLUSINV, with the
        ' cost-plus-by-employee-title path also passed in; it is used only by the Cost + Fixed Fee
        ' and Cost + Percentage branches, relative to the Invoices folder.
        pstrdesc = gf_GetSettings(lcnToUse, crpthstr, "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")
        ' Any caller other than invoice review takes the bill-review branch at the end of this
        ' function.
        If Session("CalledFrom") = "Billing\InvReview.aspx" Then 'If called from Project Invoice Review

            ' The invoice flags overwrite IR_ContractType in session and are tested in order, so
            ' an invoice flagged both joint and manual becomes JOINT; the new type persists for
            ' later requests in the session.
            If Session("IR_IsJointInv") = True Then
                Session("IR_ContractType") = "JOINT"
            ElseIf Session("IR_IsManualInv") = True Then
                Session("IR_ContractType") = "MANUAL"
            ElseIf Session("IsVoidInv") = True Then
                Session("IR_ContractType") = "VOID"
            End If


            ' UCase makes the provider test case-insensitive here, unlike CheckFileExists, which
            ' compares with "SQL" exactly; SQL uses the "(sql)" template variants, any other
            ' provider the plain ones.
            If UCase(Session("gs_DataProvider")) = "SQL" Then 'If connection is SQL
                ' The Hourly, Fixed and Recurring names are compared as stored, without case
                ' folding, while the cost-plus and marketing names below are upper-cased first; a
                ' type matching none of them falls to the final Else and gets the manual template.
                If Session("IR_ContractType") = "Hourly" Or Session("IR_ContractType") = "Hourly Not to Exceed" Then 'If contract type is Hourly
                    If Session("IR_ProjectInvoiceType") = "Custom" Then 'If Project invoice type is CUSTOM
                        ' Only this branch runs the custom file through CheckFileExists, which may
                        ' add "(SQL)" to the name and search subfolders; when nothing is found it
                        ' returns a message instead of a path, File.Exists then fails, and the
                        ' stock hourly template is used.
                        Session("Report_Name") = CheckFileExists(Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile"))
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Invoice(sql).rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Invoice(sql).rpc"
                    End If

                ElseIf Session("IR_ContractType") = "Fixed" Or Session("IR_ContractType") = "Recurring" Or Session("IR_ContractType") = "Recurring With Cap" Or Session("IR_ContractType") = "Recurring + Expense" Then
                    ' For the Fixed and Recurring family, a custom file path is used as given and
                    ' checked directly; if missing, the stock fixed template replaces it.
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Fixed Invoices\Fixed Invoice(sql).rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Fixed Invoices\Fixed Invoice(sql).rpc"
                    End If
                ElseIf Session("IR_ContractType") = "JOINT" Then
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Joint Invoices\Joint Invoice(sql).rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Joint Invoices\Joint Invoice(sql).rpc"
                    End If
                ElseIf Session("IR_ContractType") = "MANUAL" Then
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")

                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Manual Invoices\Manual Invoice(sql).rpc"
                        End If

                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Manual Invoices\Manual Invoice(sql).rpc"
                    End If

                ElseIf Session("IR_ContractType") = "VOID" Then
                    ' VOID resolves to Hourly Void Invoice.rpc in both the custom and non-custom
                    ' cases, so IR_ProjectInvoiceFile is ignored for voided invoices.
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Void Invoice.rpc"
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Void Invoice.rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Void Invoice.rpc"
                    End If
                ElseIf Session("IR_ContractType").ToString().ToUpper() = "COST + FIXED FEE" Or _
                       Session("IR_ContractType").ToString().ToUpper() = "COST + PERCENTAGE" Then
                    ' Cost-plus contracts fall back to the settings-driven pstrdesc path rather
                    ' than a hard-coded template.
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & pstrdesc
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & pstrdesc
                    End If
                ElseIf Session("IR_ContractType").ToString().ToUpper() = "MARKETING" Then
                    ' Marketing contracts fall back to the hourly account-summary template.
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Invoice(acc sum).rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Invoice(acc sum).rpc"
                    End If
                Else
                    ' Unrecognised contract types use the manual template, the same as MANUAL.
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Manual Invoices\Manual Invoice(sql).rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Manual Invoices\Manual Invoice(sql).rpc"
                    End If
                End If
            Else  'Jet or Oracle 
                ' Jet and Oracle follow the same branch order as SQL but fall back to templates
                ' without the "(sql)" suffix.
                If Session("IR_ContractType") = "Hourly" Or Session("IR_ContractType") = "Hourly Not to Exceed" Then
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Invoice.rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Invoice.rpc"
                    End If
                ElseIf Session("IR_ContractType") = "Fixed" Or Session("IR_ContractType") = "Recurring" Or Session("IR_ContractType") = "Recurring With Cap" Or Session("IR_ContractType") = "Recurring + Expense" Then
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        ' CheckFileExists checks gs_DataProvider = "SQL" itself, so in this
                        ' non-SQL branch it never adds the suffix and only searches Reports\ and
                        ' then Invoices\ subfolders.
                        Session("Report_Name") = CheckFileExists(Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile"))
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Fixed Invoices\Fixed Invoice.rpc"
                        End If
                    Else
                        ' Example: with PhysicalApplicationPath C:\App, "C:\App\Invoices\Fixed
                        ' Invoice.rpc" is checked first; if absent, each folder directly under
                        ' C:\App\Reports\ and then C:\App\Invoices\ is tried as folder + "\Fixed
                        ' Invoice.rpc", for instance C:\App\Invoices\Fixed Invoices\Fixed
                        ' Invoice.rpc.
                        Session("Report_Name") = CheckFileExists(Request.PhysicalApplicationPath & "\Invoices\Fixed Invoice.rpc")
                    End If

                ElseIf Session("IR_ContractType") = "JOINT" Then
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Joint Invoices\Joint Invoice.rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Joint Invoices\Joint Invoice.rpc"
                    End If
                ElseIf Session("IR_ContractType") = "MANUAL" Then
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Manual Invoices\Manual Invoice.rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Manual Invoices\Manual Invoice.rpc"
                    End If

                ElseIf Session("IR_ContractType") = "VOID" Then
                    ' As in the SQL branch, voided invoices always get the hourly void template.
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Void Invoice.rpc"
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Void Invoice.rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Void Invoice.rpc"
                    End If
                ElseIf Session("IR_ContractType").ToString().ToUpper() = "COST + FIXED FEE" Or _
                       Session("IR_ContractType").ToString().ToUpper() = "COST + PERCENTAGE" Then
                    ' Cost-plus invoices use the pstrdesc setting as their fallback for Jet and
                    ' Oracle as well.
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & pstrdesc
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & pstrdesc
                    End If
                ElseIf Session("IR_ContractType").ToString().ToUpper() = "MARKETING" Then
                    ' Marketing uses the same account-summary template for every provider.
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Invoice(acc sum).rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Hourly Invoices\Hourly Invoice(acc sum).rpc"
                    End If
                Else
                    ' Unknown contract types on Jet or Oracle default to the plain manual
                    ' template.
                    If Session("IR_ProjectInvoiceType") = "Custom" Then
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\" & Session("IR_ProjectInvoiceFile")
                        If System.IO.File.Exists(Session("Report_Name")) = False Then
                            Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Manual Invoices\Manual Invoice.rpc"
                        End If
                    Else
                        Session("Report_Name") = Request.PhysicalApplicationPath & "\Invoices\Manual Invoices\Manual Invoice.rpc"
                    End If
                End If
            End If
        Else
            ' Bill review needs a selected project in BR_TEDProjectID; without one the user sees a
            ' message, the viewer is hidden and False is returned, so no report path is set.
            If (Session("BR_TEDProjectID") & "".Trim = "") Then
                Label1.Text = "Please select a Bill before printing"
                CrystalReportViewer1.Visible = False
                ff_SetReportFile = False
                Exit Function
            Else
                ' Bill review templates live under Reports(SQL)\Billing for SQL and
                ' Reports\Billing for other providers.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    Session("Report_Name") = Request.PhysicalApplicationPath + "\Reports(SQL)\Billing\Bill Review Details(sql).rpl"

                Else
                    Session("Report_Name") = Request.PhysicalApplicationPath + "\Reports\Billing\Bill Review Details.rpl"
                End If
            End If
        End If
        ' Reached by every path except the early exit above.
        ff_SetReportFile = True
    End Function


    ''' <summary>
    ''' Compares FormulaName against each formula field of the report in crReportDocument and stops
    ''' at the first match; a report must already be loaded there, and the match is exact and
    ''' case-sensitive.
    ''' </summary>
    Private Function ChkFieldinReport(ByVal FormulaName As String) As Boolean

        Dim fieldName As String = String.Empty
        Dim found As Boolean
        ' An empty FormulaFields collection leaves found at its default False.
        For Each field As FormulaFieldDefinition In crReportDocument.DataDefinition.FormulaFields
            fieldName = field.Name
            If fieldName = FormulaName Then
                found = True
                Exit For
            End If
        Next
        If found Then
            ChkFieldinReport = True
        Else
            ChkFieldinReport = False
        End If
    End Function

    ''' <summary>
    ''' Looks for FileName in each immediate subfolder of RootDir and returns the first hit's full
    ''' path; nested folders and RootDir itself are not searched, and a missing RootDir or no match
    ''' gives an empty string.
    ''' </summary>
    Private Function GetCorrectPath(ByVal RootDir As String, ByVal FileName As String) As String
        Dim NewRootDir As String = ""
        Dim found As Boolean
        If Directory.Exists(RootDir) Then
            found = False
            ' FileName must start with a backslash, because subfolder paths come back without a
            ' trailing separator; for example "C:\App\Reports\Billing" + "\Bill.rpc".
            For Each SubFolder As String In Directory.GetDirectories(RootDir)
                NewRootDir = SubFolder & FileName
                found = File.Exists(NewRootDir)
                If found Then
                    Exit For
                End If
            Next
            ' The order in which Directory.GetDirectories lists subfolders decides which copy wins
            ' when several hold the same name.
            If found = True Then
                Return NewRootDir
            Else
                Return String.Empty
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns a resolved path, an empty string for empty input, or a multi-line message when the
    ''' file cannot be found; callers tell these apart only by testing File.Exists on the result.
    ''' </summary>
    Private Function CheckFileExists(ByVal pReportFileWithPath As String) As String
        ' With the SQL provider the name gets "(SQL)" before the extension first, so the search
        ' looks for the SQL variant, not the name passed in.
        If Session("gs_DataProvider") = "SQL" Then
            pReportFileWithPath = AppendSQLToFile(pReportFileWithPath)
        End If

        Dim lErrMessage As String

        ' An empty string comes back when the input was empty or AppendSQLToFile failed on an
        ' invalid path.
        If pReportFileWithPath = "" Then
            CheckFileExists = ""
            Exit Function
        Else

            Dim lResultFile As String = pReportFileWithPath
            ' Only a missing file triggers the folder search; an existing path is returned
            ' unchanged.
            If File.Exists(lResultFile) = False Then
                Dim lNewFile As String
                If Session("gs_DataProvider") = "SQL" Then
                    ' Substring from the last backslash keeps that backslash, which GetCorrectPath
                    ' needs as a separator; Reports roots are searched before Invoices roots.
                    lNewFile = GetCorrectPath(Request.PhysicalApplicationPath & "\Reports(SQL)\", lResultFile.Substring(lResultFile.LastIndexOf("\")))
                Else
                    lNewFile = GetCorrectPath(Request.PhysicalApplicationPath & "\Reports\", lResultFile.Substring(lResultFile.LastIndexOf("\")))
                End If
                If lNewFile <> "" Then
                    lResultFile = lNewFile
                Else
                    ' Second chance: the Invoices(SQL)\ or Invoices\ root, again one subfolder
                    ' level deep.
                    If Session("gs_DataProvider") = "SQL" Then
                        lNewFile = GetCorrectPath(Request.PhysicalApplicationPath & "\Invoices(SQL)\", lResultFile.Substring(lResultFile.LastIndexOf("\")))
                    Else
                        lNewFile = GetCorrectPath(Request.PhysicalApplicationPath & "\Invoices\", lResultFile.Substring(lResultFile.LastIndexOf("\")))
                    End If
                    If lNewFile <> "" Then
                        lResultFile = lNewFile
                    Else
                        ' The message embeds the path that was searched for, already carrying any
                        ' "(SQL)" suffix added above.
                        lErrMessage = " BillQuick could not locate the following file" & vbLf & vbLf
                        lErrMessage = lErrMessage & lResultFile & vbLf & vbLf
                        lErrMessage = lErrMessage & " Please make sure the Project or Global settings are pointing" & vbLf
                        lErrMessage = lErrMessage & " to the correct file." & vbLf & vbLf
                        CheckFileExists = lErrMessage
                        Exit Function
                    End If
                End If
            End If
            ' Either the original path, when it existed, or the path found under a subfolder.
            CheckFileExists = lResultFile
        End If
    End Function

    ''' <summary>
    ''' Inserts "(SQL)" before the extension unless the base name already ends with it; for example
    ''' C:\App\Invoices\Fixed Invoice.rpc becomes C:\App\Invoices\Fixed Invoice(SQL).rpc.
    ''' </summary>
    Private Function AppendSQLToFile(ByVal pReportFileWithPath As String) As String
        If pReportFileWithPath = "" Then
            AppendSQLToFile = ""
            Exit Function
        Else
            Try
                Dim lFName As String
                ' EndsWith is case-sensitive here, so only an upper-case "(SQL)" suffix leaves the
                ' name as it is.
                If IO.Path.GetFileNameWithoutExtension(pReportFileWithPath).EndsWith("(SQL)") = False Then
                    lFName = IO.Path.GetDirectoryName(pReportFileWithPath) & "\" & System.IO.Path.GetFileNameWithoutExtension(pReportFileWithPath) & "(SQL)" & System.IO.Path.GetExtension(pReportFileWithPath)
                Else
                    lFName = pReportFileWithPath
                End If

                AppendSQLToFile = lFName
            Catch ex As Exception
                ' A path the System.IO.Path methods reject yields an empty string, which
                ' CheckFileExists returns at once.
                AppendSQLToFile = ""
            End Try
        End If
    End Function

    ' Build HTML formatted error message
    Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String) As String

        ' Builds an inline style block and then a two-column table of request details plus the
        ' message, returned as one HTML string for the caller to place in a page.
        Dim lSBuilder As New System.Text.StringBuilder

        lSBuilder.Append("<style type=""text/css"">")
        lSBuilder.Append("<!--")
        lSBuilder.Append(".basix {")
        lSBuilder.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        lSBuilder.Append("font-size: 12px;")
        lSBuilder.Append("}")
        lSBuilder.Append(".header1 {")
        lSBuilder.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        lSBuilder.Append("font-size: 12px;")
        lSBuilder.Append("font-weight: bold;")
        lSBuilder.Append("color: #000099;")
        lSBuilder.Append("}")
        lSBuilder.Append(".tlbbkground1 {")
        lSBuilder.Append("background-color: #000099;")
        lSBuilder.Append("}")
        lSBuilder.Append("-->")
        lSBuilder.Append("</style>")

        lSBuilder.Append("<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground1"">")
        lSBuilder.Append("<tr bgcolor=""#eeeeee"">")
        lSBuilder.Append("<td colspan=""2"" class=""header1"">Page Error</td>")
        lSBuilder.Append("</tr>")

        lSBuilder.Append("<tr>")
        lSBuilder.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>IP Address</td>")
        ' Client-supplied request values are HTML-encoded before they are inserted into the
        ' markup.
        lSBuilder.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Server.HtmlEncode(Request.ServerVariables("REMOTE_ADDR")) & "</td>")
        lSBuilder.Append("</tr>")

        lSBuilder.Append("<tr>")
        lSBuilder.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>User Agent</td>")
        lSBuilder.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Server.HtmlEncode(Request.ServerVariables("HTTP_USER_AGENT")) & "</td>")
        lSBuilder.Append("</tr>")

        lSBuilder.Append("<tr>")
        lSBuilder.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Page</td>")
        lSBuilder.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Server.HtmlEncode(Request.Url.AbsoluteUri) & "</td>")
        lSBuilder.Append("</tr>")

        lSBuilder.Append("<tr>")
        lSBuilder.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Time</td>")
        ' Date.Now is the server's local time; the " EST" label is fixed text and does not come
        ' from the server's time zone.
        lSBuilder.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Date.Now & " EST</td>")
        lSBuilder.Append("</tr>")

        lSBuilder.Append("<tr>")
        lSBuilder.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Details</td>")
        ' The caller's message is encoded too, so any markup in it shows as text rather than being
        ' rendered.
        lSBuilder.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Server.HtmlEncode(pErrMessage) & "</td>")
        lSBuilder.Append("</tr>")

        lSBuilder.Append("</table>")

        gf_BuildHTMLErrMsg = lSBuilder.ToString

    End Function

End Class
