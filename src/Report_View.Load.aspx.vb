' Code-behind for a Crystal Reports viewer page that either shows a report or, when called with
' IsClosing, frees the report it showed. On a normal first load it checks the invoice-review (IR)
' or bill-review (BR) preconditions and loads the report. It briefly switches the session data
' provider from SQL to JET while the report is prepared, and restores it on every exit path. Each
' shown report is added to a session ArrayList, and its slot index is put in lblReportIndex. The
' list is capped by freeing older entries. Filter helpers append range clauses to the shared
' Selection_Formula using bounds stored in session.
Option Strict Off
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class Report_View
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then
            ' On a first load that was reached from the temporary caller marker, the return target
            ' is forced to the invoice review page, even on the closing path.
            If Session("TempCalledFrom") IsNot Nothing Then Session("CalledFrom") = "Billing\InvReview.aspx"
        End If

        ' A closing request only frees resources and closes the browser window; it never renders a
        ' report.
        If Not Request.QueryString("IsClosing") Is Nothing Then

            Try
                Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "ExpWinScript", "<script language=Javascript> window.close();</script>")

                'Empty Var from Session for this report
                Dim CacheReportID As String = Request("ID")


                Dim cachedReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
                Dim ReportObjects As New ArrayList
                ReportObjects = CType(Session("ReportObjects"), ArrayList)

                ' ID is the slot index that fp_AddSessionArray gave the report, so it must parse
                ' as an integer within the list's range.
                cachedReport = CType(ReportObjects(CInt(CacheReportID)), CrystalDecisions.CrystalReports.Engine.ReportDocument)


                If (cachedReport Is Nothing) = False Then
                    cachedReport.Close()
                    cachedReport.Dispose()
                End If
                ' The slot is set to Nothing rather than removed, so the indexes of later reports
                ' in the list stay valid.
                ReportObjects(CInt(CacheReportID)) = Nothing
                Session("ReportObjects") = ReportObjects
                CrystalReportViewer1.Dispose()

            Catch
                CrystalReportViewer1.Dispose()
            End Try


        Else

            Label1.Visible = False

            ' Reports opened from the navigator start with no date or other filters, so the filter
            ' functions below add nothing for them.
            If Session("ReportFromNavigator") = True Then
                Session("DateFilter1a") = Nothing
                Session("DateFilter1b") = Nothing
                Session("DateFilter2a") = Nothing
                Session("DateFilter2b") = Nothing

                Session("OtherFilter1a") = Nothing
                Session("OtherFilter1b") = Nothing
                Session("OtherFilter2a") = Nothing
                Session("OtherFilter2b") = Nothing
                Session("OtherFilter3a") = Nothing
                Session("OtherFilter3b") = Nothing

            End If

            If Page.IsPostBack = False Then
                LastPageNumber = 0
                ' CalledFrom is reset first, and then set again only if the temporary marker or a
                ' report branch below calls for it.
                Session("CalledFrom") = ""
                If Session("TempCalledFrom") IsNot Nothing Then Session("CalledFrom") = "Billing\InvReview.aspx"

                ' A report that is cached in session but has lost its ReportSource cannot be
                ' shown, so the user is alerted and the viewer is released.
                If Not Session("currentReport") Is Nothing AndAlso CType(HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).ReportSource Is Nothing Then
                    Dim strJavascriptMsg As String = "This Page has lost the report  connection.Please enable downloads in your browser\'s security settings and try again."
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "InfoAlert", "<script language=Javascript> alert('" & strJavascriptMsg & "');</script>")
                    CrystalReportViewer1.Dispose()

                Else

                    If Session("Report_Name") = "IR" Then
                        If Not Session("AllowEmailInvoices_IR") Then
                            cmdEmail.Enabled = False
                        End If
                        Session("CalledFrom") = "Billing\InvReview.aspx"
                        ' "".Trim is evaluated first, so this tests whether the session value
                        ' joined with an empty string is empty; a missing value (Nothing) also
                        ' counts as empty.
                        If Session("IR_ContractType") & "".Trim = "" Then
                            Label1.Visible = True
                            Label1.Text = "Please select an Invoice before printing"
                            CrystalReportViewer1.Visible = False
                            Exit Sub
                        End If

                        ' A missing permission sends the user to default.aspx, and Response.End
                        ' stops the rest of this handler from running.
                        If Session("AllowtoPrintPrevInvs_IR") = False Then
                            MaintainScrollPositionOnPostBack = False
                            Response.Redirect("default.aspx")
                            Response.End()
                        End If

                        ' The SQL-to-JET swap is remembered in gs_DataProvider_Original so that
                        ' both the failure exit and the normal path below can restore SQL.
                        Session("gs_DataProvider_Original") = ""
                        If Session("gs_DataProvider") = "SQL" Then
                            Session("gs_DataProvider_Original") = "SQL"
                            Session("gs_DataProvider") = "JET"
                        End If


                        ' When ff_SetReportFile fails, the provider must be restored before
                        ' leaving, or later pages in the session would keep running on JET.
                        If ff_SetReportFile() = False Then
                            If Session("gs_DataProvider_Original") = "SQL" Then
                                Session("gs_DataProvider_Original") = ""
                                Session("gs_DataProvider") = "SQL"
                            End If
                            Exit Sub
                        End If

                        If Session("gs_DataProvider_Original") = "SQL" Then
                            Session("gs_DataProvider_Original") = ""
                            Session("gs_DataProvider") = "SQL"
                        End If

                    ElseIf Session("Report_Name") = "BR" Then

                        Session("CalledFrom") = "Billing\BReview.aspx"
                        ' This mirrors the IR check: an empty or missing project ID shows the
                        ' prompt and hides the viewer.
                        If Session("BR_TEDProjectID") & "".Trim = "" Then
                            Label1.Visible = True
                            Label1.Text = "Please select a Bill before printing"
                            CrystalReportViewer1.Visible = False
                            Exit Sub
                        End If

                        If Session("AllowPrint_BR") = False Then
                            MaintainScrollPositionOnPostBack = False
                            Response.Redirect("default.aspx")
                            Response.End()
                        End If


                        Session("gs_DataProvider_Original") = ""
                        If Session("gs_DataProvider") = "SQL" Then
                            Session("gs_DataProvider_Original") = "SQL"
                            Session("gs_DataProvider") = "JET"
                        End If

                        If ff_SetReportFile() = False Then
                            If Session("gs_DataProvider_Original") = "SQL" Then
                                Session("gs_DataProvider_Original") = ""
                                Session("gs_DataProvider") = "SQL"
                            End If
                            Exit Sub
                        End If

                        If Session("gs_DataProvider_Original") = "SQL" Then
                            Session("gs_DataProvider_Original") = ""
                            Session("gs_DataProvider") = "SQL"
                        End If

                    End If
                    lnkPrint.Attributes.Add("href", "javascript:PrintReport()")
                    cmdPrint.Attributes.Add("onclick", "javascript:PrintReport()")

                    ' The provider swap is applied again for the shared loading step, because the
                    ' IR/BR branches have already restored it.
                    Session("gs_DataProvider_Original") = ""
                    If Session("gs_DataProvider") = "SQL" Then
                        Session("gs_DataProvider_Original") = "SQL"
                        Session("gs_DataProvider") = "JET"
                    End If
                    Dim successFlag As Boolean
                    ' A report already prepared in session is bound directly. Otherwise
                    ' InitCrystalViewer builds one, and that may leave it in crReportDocument.
                    If Not Session("currentReport") Is Nothing Then
                        CrystalReportViewer1.ReportSource = CType(Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument)
                        ' If the employee control check fails, an explanation replaces the report,
                        ' and the provider is restored before the early exit.
                        If Not gp_CheckEmployeeControl(CType(Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument)) Then
                            fp_HandleRASAPIFilterLimit_Access()
                            If Session("gs_DataProvider_Original") = "SQL" Then
                                Session("gs_DataProvider_Original") = ""
                                Session("gs_DataProvider") = "SQL"
                            End If
                            Exit Sub
                        End If
                    Else
                        successFlag = InitCrystalViewer()
                    End If
                    ' The report in use is recorded in ReportObjects. currentReport takes
                    ' precedence over crReportDocument when both exist.
                    If Not Session("currentReport") Is Nothing Then
                        fp_AddSessionArray("currentReport")
                    ElseIf Not Session("crReportDocument") Is Nothing Then
                        fp_AddSessionArray("crReportDocument")
                    End If

                    If Session("gs_DataProvider_Original") = "SQL" Then
                        Session("gs_DataProvider_Original") = ""
                        Session("gs_DataProvider") = "SQL"
                    End If

                    Dim todaysDated As String = String.Empty
                    ' The per-session export folder is the application root plus ReportExports\
                    ' plus the session ID, for example <root>ReportExports\<sessionID>.
                    todaysDated = Request.PhysicalApplicationPath & "ReportExports\" & Session.SessionID

                    Session("Path") = todaysDated

                    lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/billing_and_reports/report_selection.htm','false')")
                    lnkClose.Attributes.Add("href", "javascript:window.close();")
                    cmdClose.Attributes.Add("onclick", "javascript:window.close();")

                    Dim strTitle As String = ""
                    Dim strFileName As String = ""
                    ' The file name is taken after the last backslash, for example
                    ' C:\Reports\Inv.rpt gives Inv.rpt. The same document is kept as RptInEmail
                    ' for emailing.
                    If crReportDocument.FileName <> "" Then
                        strFileName = crReportDocument.FileName.Substring(crReportDocument.FileName.LastIndexOf("\") + 1)
                        Session("RptInEmail") = crReportDocument
                    ElseIf Not Session("currentReport") Is Nothing Then
                        strFileName = CType(HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).FileName.Substring(CType(HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).FileName.LastIndexOf("\") + 1)
                        Session("RptInEmail") = CType(HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument)
                    End If
                    Dim SQL As String = ""
                    ' Single quotes are doubled so the file name stays a valid SQL string literal;
                    ' the display title is then looked up in ReportList.
                    SQL = "SELECT ReportName FROM ReportList WHERE ReportFileName='" & strFileName.Replace("'", "''") & "';"
                    strTitle = GeneralProcedures.gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))

                    If strFileName <> "" Then
                        ' This strips the extension by replacing every occurrence of the text from
                        ' the last dot onward, for example Inv.rpt becomes Inv.
                        strFileName = strFileName.Replace(strFileName.Substring(strFileName.LastIndexOf(".")), "")
                    End If
                    ' Title and file name are JavaScript-string-encoded because they are embedded
                    ' inside quoted arguments of the inline handler.
                    ListEmail.Attributes.Add("onchange", "JavaScript:OpenEmail('ListEmail','" & HttpUtility.JavaScriptStringEncode(strTitle) & "','" & HttpUtility.JavaScriptStringEncode(strFileName) & "');")
                    ListEmail.Attributes.Add("onblur", "JavaScript:HideObject('ListEmail');")
                    cmdEmail.Attributes.Add("onclick", "JavaScript:ShowObject('ListEmail');return false")
                    cmbSort.Attributes.Add("onchange", "JavaScript:resetbuttons();return false")

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Appends the report found under the given session key to ReportObjects and shows its slot
    ''' index. When exactly 10 slots are occupied, the 5 lowest-indexed occupied slots are freed
    ''' first.
    ''' </summary>
    Private Sub fp_AddSessionArray(ByRef pSession As String)

        Dim reportCount As Integer = 0

        Dim ReportObjects As ArrayList
        If Not Session("ReportObjects") Is Nothing Then
            ReportObjects = CType(Session("ReportObjects"), ArrayList)
        Else
            ReportObjects = New ArrayList
        End If

        Dim numOpenReports As Integer
        ' Only non-Nothing slots count, because closed reports leave Nothing behind instead of
        ' shrinking the list.
        For i As Integer = 0 To ReportObjects.Count - 1
            If Not ReportObjects(i) Is Nothing Then
                numOpenReports = numOpenReports + 1
            End If
        Next

        If numOpenReports = 10 Then
            fp_RemoveSessionArray(ReportObjects, 5)
        End If

        ' The index is the count before the Add. For example, a list of 3 slots gives the new
        ' report index 3, which is written to lblReportIndex.
        reportCount = ReportObjects.Count 'always put the report in the last position
        ReportObjects.Add(CType(Session(pSession), CrystalDecisions.CrystalReports.Engine.ReportDocument))
        lblReportIndex.Text = CStr(reportCount)
        reportCount = reportCount + 1
        Session("ReportObjects") = ReportObjects

    End Sub

    ''' <summary>
    ''' Walks the list from index 0 and closes, disposes and clears occupied slots until pLimit of
    ''' them have been freed. The list length does not change, so existing indexes stay valid.
    ''' </summary>
    Private Sub fp_RemoveSessionArray(ByRef sArray As ArrayList, ByRef pLimit As Integer)
        Dim i As Integer
        For i = 0 To sArray.Count - 1
            If pLimit <> 0 Then
                Dim cachedReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
                cachedReport = CType(sArray(i), CrystalDecisions.CrystalReports.Engine.ReportDocument)

                If (cachedReport Is Nothing) = False Then
                    cachedReport.Close()
                    cachedReport.Dispose()
                    sArray(i) = Nothing
                    pLimit = pLimit - 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces the report with an HTML error message about the 250-item employee control limit on
    ''' an Access database, and marks the record count as No Data.
    ''' </summary>
    Public Sub fp_HandleRASAPIFilterLimit_Access()
        ' The viewer is disposed and detached from its source so that no partial report is
        ' rendered with the message.
        CrystalReportViewer1.Dispose()
        CrystalReportViewer1.ReportSource = Nothing
        Dim strError As String = Session("gs_Employee_CusLabels_0") & " Control set for the logged user exceeds the maximum number of 250 items on a MS Access database." & vbCrLf
        strError += "To view this report, either decrease the number of items assigned in " & Session("gs_Employee_CusLabels_0") & " Control or upsize to a MS SQL Server database." & vbCrLf & vbCrLf
        strError += "For futher information on how to upsize to a SQL Server database, please call (555) 010-0199 or send an email to support@vendor.example"
        Label1.Visible = True
        Label1.Text = gf_BuildHTMLErrMsg(strError)
        lblTotalRecords.Text = "No Data"
    End Sub

    ''' <summary>
    ''' Adds a project range clause only when both OtherFilter1 bounds are set. For example, with
    ''' bounds A and M and an empty formula, it produces {Project.ID} in 'A' to 'M'. An existing
    ''' formula gets the clause joined with " and ".
    ''' </summary>
    Function filterProjectID(ByVal tblProject As String) As String
        If Not Session("OtherFilter1a") = Nothing And Not Session("OtherFilter1b") = Nothing Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblProject + "} in " & "'" & Session("OtherFilter1a") & "'" + " to " + "'" & Session("OtherFilter1b") & "'"
                Return Selection_Formula
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblProject + "} in " + "'" & Session("OtherFilter1a") & "'" + " to " + "'" & Session("OtherFilter1b") & "'"
                Return Selection_Formula
            End If
        Else
            ' When a bound is missing, Selection_Formula is left unchanged, and only the return
            ' value is empty.
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Works like filterProjectID, but uses the OtherFilter2 client bounds; every filter appends to
    ''' the same shared Selection_Formula.
    ''' </summary>
    Function filterClientID(ByVal tblClient As String) As String
        If Not Session("OtherFilter2a") = Nothing And Not Session("OtherFilter2b") = Nothing Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblClient + "} in " & "'" & Session("OtherFilter2a") & "'" + " to " + "'" & Session("OtherFilter2b") & "'"
                Return Selection_Formula
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblClient + "} in " + "'" & Session("OtherFilter2a") & "'" + " to " + "'" & Session("OtherFilter2b") & "'"
                Return Selection_Formula
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Works like filterProjectID, but uses the OtherFilter3 employee bounds.
    ''' </summary>
    Function filterEmployeeID(ByVal tblEmployeeID As String) As String
        If Not Session("OtherFilter3a") = Nothing And Not Session("OtherFilter3b") = Nothing Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblEmployeeID + "} in " & "'" & Session("OtherFilter3a") & "'" + " to " + "'" & Session("OtherFilter3b") & "'"
                Return Selection_Formula
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblEmployeeID + "} in " + "'" & Session("OtherFilter3a") & "'" + " to " + "'" & Session("OtherFilter3b") & "'"
                Return Selection_Formula
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' The session entries only decide whether the filter applies; the range values themselves come
    ''' from date1a and date1b, each wrapped in the hash field on both sides.
    ''' </summary>
    Function filterDate1(ByVal tblDate1 As String) As String
        If Not Session("DateFilter1a") = Nothing And Not Session("DateFilter1b") = Nothing Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblDate1 + "} in " & hash & date1a & hash + " to " + hash & date1b & hash
                Return Selection_Formula
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblDate1 + "} in " & hash & date1a & hash + " to " + hash & date1b & hash
                Return Selection_Formula
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Works like filterDate1, but tests the DateFilter2 session entries and takes its range from
    ''' date2a and date2b.
    ''' </summary>
    Function filterDate2(ByVal tblDate2 As String) As String
        If Not Session("DateFilter2a") = Nothing And Not Session("DateFilter2b") = Nothing Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblDate2 + "} in " & hash & date2a & hash & " to " & hash & date2b & hash
                Return Selection_Formula
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblDate2 + "} in " & hash & date2a & hash & " to " & hash & date2b & hash
                Return Selection_Formula
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Hides the viewer and the paging links together, so that no navigation is offered when there
    ''' is no report.
    ''' </summary>
    Private Sub Hide_Controls()

        CrystalReportViewer1.Visible = False
        lnkfirst.Visible = False
        lnkfirst.Visible = False
        lnknext.Visible = False
        lnkprev.Visible = False
        lnklnklast.Visible = False

    End Sub

    ''' <summary>
    ''' Writes the not-authorized notice straight into the response output instead of setting a page
    ''' control.
    ''' </summary>
    Private Sub message_SecurityOn()
        Response.Write("<CENTER><br><br><br><br><br><br><br><br><br><FONT Face= 'Verdana' Color ='Red'>You are not Authorized to view this Report...</B></FONT><br><P><P><FONT Face= 'Verdana'  size='2'>Contact your administrator.<BR>Thank You!</FONT></CENTER>")

    End Sub


End Class
