Imports WebSuite.mdlReports

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports System
Imports System.Web
Imports System.Data
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Imports CrystalDecisions.ReportAppServer.ClientDoc

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Handles all four value-filter lists. The sender tells fp_FillCombos which list changed, so
    ''' one handler serves rows 3 to 6.
    ''' </summary>
    Protected Sub cmbField3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbField3.SelectedIndexChanged, cmbField4.SelectedIndexChanged, cmbField5.SelectedIndexChanged, cmbField6.SelectedIndexChanged
        ' A postback with no selected value leaves the page as it is.
        If CType(sender, System.Web.UI.WebControls.DropDownList).SelectedValue Is Nothing Then Exit Sub
        fp_FillCombos(sender)
        Exit Sub
    End Sub
    ''' <summary>
    ''' Turns the named date range chosen for date row 1 into from and to dates, and switches that
    ''' row's filter on or off to match.
    ''' </summary>
    Protected Sub cmbDate1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDate1.SelectedIndexChanged
        ' With On Error Resume Next, a failing step is skipped and the rest still run. A range
        ' that can't be resolved can therefore still write the unassigned DateTime values into the
        ' boxes and set the check box.
        On Error Resume Next
        Dim ldt_DateFrom As DateTime
        Dim ldt_DateTo As DateTime
        ' Both locals are passed in, and whatever values they hold afterwards are shown as the
        ' range.
        gp_selStaticDate(Me.cmbDate1.Text, ldt_DateFrom, ldt_DateTo)
        dateFrom1.Text = ldt_DateFrom
        dateTo1.Text = ldt_DateTo
        ' "All Dates" means no date limit, so the row is switched off. Any other choice switches
        ' it on, and ff_FilterStringNET reads row 1 only while chk1 is checked.
        If Me.cmbDate1.Text = "All Dates" Then
            chk1.Checked = False
        Else
            chk1.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the handler above for date row 2, driving dateFrom2, dateTo2 and chk2.
    ''' </summary>
    Protected Sub cmbDate2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDate2.SelectedIndexChanged
        On Error Resume Next
        Dim ldt_DateFrom As DateTime
        Dim ldt_DateTo As DateTime
        gp_selStaticDate(Me.cmbDate2.Text, ldt_DateFrom, ldt_DateTo)
        dateFrom2.Text = ldt_DateFrom
        dateTo2.Text = ldt_DateTo
        If Me.cmbDate2.Text = "All Dates" Then
            chk2.Checked = False
        Else
            chk2.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Builds the full record filter for the chosen report and narrows the user's selection tables.
    ''' It then opens the viewer window or shows the message returned by gp_PrintReportNET.
    ''' </summary>
    Private Sub fp_Print(ByRef PRorPV As String)
        Dim ls_LaunchStr As String
        Dim ls_Desc As String
        Dim lb_return As Boolean
        Dim pblnDisplay As Boolean = True

        ' The label holds the path picked in the report tree. Without ".rpt" in it, no report
        ' counts as selected.
        If lblReportName.Text.ToUpper.IndexOf(".RPT") < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please select a report before previewing it.'); </script>")

        Else
            gs_ReportDir = Me.Server.MapPath("..\Reports")
            Dim ll_formula As Integer
            Dim lb_append As Boolean
            lb_append = False
            Dim Filter As String
            Dim SortFields() As String
            Dim SortDirection() As String
            Dim ls_PopUpName As String
            ls_Desc = Trim(Me.lblReportName.Text) & ""
            If ls_Desc = "" Then Exit Sub
            ' The label text starts with a backslash, such as "\Billing\Invoice.rpt", so plain
            ' concatenation gives the full file path.
            ls_LaunchStr = gs_ReportDir & ls_Desc
            If chkAppend.Checked = True Then
                lb_append = True
            End If

            ' Filters from the check-box rows come first, and the free-text query is combined with
            ' them afterwards.
            Filter = ff_FilterStringNET(ls_LaunchStr)

            Dim ls_Query As String
            ls_Query = Trim(Me.txtQuery.Text) & ""
            ' Example: row filter "(A)" and query "B" give "(A) AND (B)" when RadioQuickSearchAll
            ' is checked, and "(A) or (B)" otherwise. With no row filter the result is just "(B)".
            If ls_Query <> "" Then
                If Len(Trim(Filter)) > 0 Then
                    Select Case RadioQuickSearchAll.Checked
                        Case True
                            Filter = Filter & " AND (" & ls_Query & ")"
                        Case False
                            Filter = Filter & " or (" & ls_Query & ")"
                    End Select
                Else
                    Filter = "(" & ls_Query & ")"
                End If
            End If

            'Do the print
            'Define parameters passed into the report
            ReDim SortFields(0)
            ReDim SortDirection(0)
            ' Takes the text between the last backslash and the first dot. So "\Billing\Invoice
            ' (2).rpt" gives "Invoice (2)", which becomes "Invoice2" after the removals below.
            ls_PopUpName = ls_Desc.Substring(ls_Desc.LastIndexOf("\") + 1, ls_Desc.IndexOf(".") - ls_Desc.LastIndexOf("\") - 1)
            ' Spaces, brackets, hyphens, commas, ampersands and apostrophes are stripped. The name
            ' sits inside a single-quoted JavaScript string as the popup window name.
            ls_PopUpName = Replace(ls_PopUpName, " ", "")
            ls_PopUpName = Replace(ls_PopUpName, "(", "")
            ls_PopUpName = Replace(ls_PopUpName, ")", "")
            ls_PopUpName = Replace(ls_PopUpName, "-", "")
            ls_PopUpName = Replace(ls_PopUpName, ",", "")
            ls_PopUpName = Replace(ls_PopUpName, "-", "")
            ls_PopUpName = Replace(ls_PopUpName, "&", "")
            ls_PopUpName = Replace(ls_PopUpName, "'", "")
            Dim ls_sfn As String = "Report_View.aspx"

            ' dsf stays Nothing when the session holds no filter DataSet, and is passed on as
            ' Nothing.
            Dim dsf As DataSet
            If Session("ds_Filters") IsNot Nothing Then
                ' Works on a copy, so the DataSet kept in session still holds every row, including
                ' unticked ones, for later requests.
                dsf = DirectCast(Session("ds_Filters"), DataSet).Copy
                If DirectCast(Session("ds_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                    Dim dvtm As DataView = dsf.Tables("_SelectItem1").DefaultView
                    ' Keeps only rows whose Sel column is non-zero, the items the user ticked.
                    ' Three rows with Sel 1, 0, 1 leave two.
                    dvtm.RowFilter = "Sel <> 0"
                    dsf.Tables.Remove("_SelectItem1")
                    ' ToTable builds a new table under the same name, so the filtered rows replace
                    ' the original while "_SelectItem1" stays findable by name.
                    dsf.Tables.Add(dvtm.ToTable("_SelectItem1"))
                End If
                ' The same narrowing repeats for each of the four selection tables, each done only
                ' if that table exists.
                If DirectCast(Session("ds_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                    Dim dvtm As DataView = dsf.Tables("_SelectItem2").DefaultView
                    dvtm.RowFilter = "Sel <> 0"
                    dsf.Tables.Remove("_SelectItem2")
                    dsf.Tables.Add(dvtm.ToTable("_SelectItem2"))
                End If
                If DirectCast(Session("ds_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                    Dim dvtm As DataView = dsf.Tables("_SelectItem3").DefaultView
                    dvtm.RowFilter = "Sel <> 0"
                    dsf.Tables.Remove("_SelectItem3")
                    dsf.Tables.Add(dvtm.ToTable("_SelectItem3"))
                End If
                If DirectCast(Session("ds_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                    Dim dvtm As DataView = dsf.Tables("_SelectItem4").DefaultView
                    dvtm.RowFilter = "Sel <> 0"
                    dsf.Tables.Remove("_SelectItem4")
                    dsf.Tables.Add(dvtm.ToTable("_SelectItem4"))
                End If
            End If

            ' The last argument carries the narrowed selection tables. The returned text decides
            ' what the browser receives.
            ls_Desc = gp_PrintReportNET("PV", ls_LaunchStr, Filter, 0, SortFields, SortDirection, "", lb_append, "", False, dsf)
            ' An empty result means success and opens the viewer. "False" shows nothing, and any
            ' other text is shown as an alert, encoded so quotes can't break the script.
            If ls_Desc <> "" Then
                If ls_Desc <> "False" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(ls_Desc) & "' ); </script>")
                End If
            Else

                ' The viewer opens in a window named after the report, so previewing the same
                ' report again reuses that browser window.
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & ls_sfn & "','" & ls_PopUpName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Combines filter rows 1 to 6, in that order, into one string. Each enabled row asks a helper
    ''' for its piece, and non-empty pieces are joined with a single space.
    ''' </summary>
    Private Function ff_FilterStringNET(ByRef ls_ReportFile As String) As String
        Dim ls_FilterString As String
        Dim ls_CurrFilter As String
        Dim ll_FilterNum As Short
        Dim ll_FirstFilled As Short
        Dim ls_FirstFilterString As String
        ls_FirstFilterString = ""
        ls_CurrFilter = ""
        ls_FilterString = ""
        ' ll_FirstFilled starts at 0 and becomes True (-1 as a Short) once any piece is produced.
        ' The helpers get it so that only later pieces carry an AND or OR prefix. For example,
        ' rows 3 and 4 give "(x IN {?PARAM3})" and " AND (y IN {?PARAM4})", which join as "(x IN
        ' {?PARAM3})  AND (y IN {?PARAM4})".
        ll_FirstFilled = 0

        ' Date rows 1 and 2 always use ff_CheckFilterStringNET, while rows 3 to 6 choose a builder
        ' by their range option.
        If Me.chk1.Checked = True Then
            ll_FilterNum = 1
            ls_CurrFilter = ff_CheckFilterStringNET(ll_FilterNum, ll_FirstFilled, ls_ReportFile)
            If ls_CurrFilter <> "" Then
                If ls_FirstFilterString <> "" Then
                    ls_FirstFilterString = ls_FirstFilterString & " " & ls_CurrFilter
                Else
                    ls_FirstFilterString = ls_CurrFilter
                End If
                ll_FirstFilled = True
            End If
        End If
        If Me.chk2.Checked = True Then
            ll_FilterNum = 2
            ls_CurrFilter = ff_CheckFilterStringNET(ll_FilterNum, ll_FirstFilled, ls_ReportFile)
            If ls_CurrFilter <> "" Then
                If ls_FirstFilterString <> "" Then
                    ls_FirstFilterString = ls_FirstFilterString & " " & ls_CurrFilter
                Else
                    ls_FirstFilterString = ls_CurrFilter
                End If
                ll_FirstFilled = True
            End If
        End If

        If Me.chk3.Checked = True Then
            ' A checked range option uses the range builder. Otherwise the row becomes a list
            ' match against a "{?PARAMn}" report parameter.
            If OptRange1.Checked = True Then
                'array values
                ll_FilterNum = 3
                ls_CurrFilter = ff_CheckFilterStringNET(ll_FilterNum, ll_FirstFilled, ls_ReportFile)
                If ls_CurrFilter <> "" Then
                    If ls_FirstFilterString <> "" Then
                        ls_FirstFilterString = ls_FirstFilterString & " " & ls_CurrFilter
                    Else
                        ls_FirstFilterString = ls_CurrFilter
                    End If
                    ll_FirstFilled = True
                End If
            Else
                'value parameters
                ll_FilterNum = 3
                ls_CurrFilter = ff_CheckFilterStringParam(ll_FilterNum, ll_FirstFilled, ls_ReportFile)
                If ls_CurrFilter <> "" Then
                    If ls_FirstFilterString <> "" Then
                        ls_FirstFilterString = ls_FirstFilterString & " " & ls_CurrFilter
                    Else
                        ls_FirstFilterString = ls_CurrFilter
                    End If
                    ll_FirstFilled = True
                End If
            End If
        Else
            ' An unchecked value row drops its selection table and resets its picker text. Row 3
            ' maps to table and text box 1, row 4 to 2, and so on to row 6 and 4. Date rows have
            ' no such reset.
            fp_RemoveDataTbl("1")
            Me.txtDiscrete1.Text = "Select Items"
        End If

        If Me.chk4.Checked = True Then
            If OptRange2.Checked = True Then
                ll_FilterNum = 4
                ls_CurrFilter = ff_CheckFilterStringNET(ll_FilterNum, ll_FirstFilled, ls_ReportFile)
                If ls_CurrFilter <> "" Then
                    If ls_FirstFilterString <> "" Then
                        ls_FirstFilterString = ls_FirstFilterString & " " & ls_CurrFilter
                    Else
                        ls_FirstFilterString = ls_CurrFilter
                    End If
                    ll_FirstFilled = True
                End If
            Else
                'value parameters
                ll_FilterNum = 4
                ls_CurrFilter = ff_CheckFilterStringParam(ll_FilterNum, ll_FirstFilled, ls_ReportFile)
                If ls_CurrFilter <> "" Then
                    If ls_FirstFilterString <> "" Then
                        ls_FirstFilterString = ls_FirstFilterString & " " & ls_CurrFilter
                    Else
                        ls_FirstFilterString = ls_CurrFilter
                    End If
                    ll_FirstFilled = True
                End If
            End If
        Else
            fp_RemoveDataTbl("2")
            Me.txtDiscrete2.Text = "Select Items"
        End If

        If Me.chk5.Checked = True Then
            If OptRange3.Checked = True Then
                ll_FilterNum = 5
                ls_CurrFilter = ff_CheckFilterStringNET(ll_FilterNum, ll_FirstFilled, ls_ReportFile)
                If ls_CurrFilter <> "" Then
                    If ls_FirstFilterString <> "" Then
                        ls_FirstFilterString = ls_FirstFilterString & " " & ls_CurrFilter
                    Else
                        ls_FirstFilterString = ls_CurrFilter
                    End If
                    ll_FirstFilled = True
                End If
            Else
                'value parameters
                ll_FilterNum = 5
                ls_CurrFilter = ff_CheckFilterStringParam(ll_FilterNum, ll_FirstFilled, ls_ReportFile)
                If ls_CurrFilter <> "" Then
                    If ls_FirstFilterString <> "" Then
                        ls_FirstFilterString = ls_FirstFilterString & " " & ls_CurrFilter
                    Else
                        ls_FirstFilterString = ls_CurrFilter
                    End If
                    ll_FirstFilled = True
                End If
            End If
        Else
            fp_RemoveDataTbl("3")
            Me.txtDiscrete3.Text = "Select Items"
        End If

        If Me.chk6.Checked = True Then
            If OptRange4.Checked = True Then
                ll_FilterNum = 6
                ls_CurrFilter = ff_CheckFilterStringNET(ll_FilterNum, ll_FirstFilled, ls_ReportFile)
                If ls_CurrFilter <> "" Then
                    If ls_FirstFilterString <> "" Then
                        ls_FirstFilterString = ls_FirstFilterString & " " & ls_CurrFilter
                    Else
                        ls_FirstFilterString = ls_CurrFilter
                    End If
                    ll_FirstFilled = True
                End If
            Else
                'value parameters
                ll_FilterNum = 6
                ls_CurrFilter = ff_CheckFilterStringParam(ll_FilterNum, ll_FirstFilled, ls_ReportFile)
                If ls_CurrFilter <> "" Then
                    If ls_FirstFilterString <> "" Then
                        ls_FirstFilterString = ls_FirstFilterString & " " & ls_CurrFilter
                    Else
                        ls_FirstFilterString = ls_CurrFilter
                    End If
                    ll_FirstFilled = True
                End If
            End If
        Else
            fp_RemoveDataTbl("4")
            Me.txtDiscrete4.Text = "Select Items"
        End If

        ' The result is empty when no row is enabled or every helper returned empty.
        ff_FilterStringNET = ls_FirstFilterString

    End Function


    ''' <summary>
    ''' Builds one "field IN parameter" clause for value rows 3 to 6. It returns empty when the row
    ''' has no field or no picked items, when the report doesn't use the field, or when anything
    ''' throws.
    ''' </summary>
    Private Function ff_CheckFilterStringParam(ByRef FilterNum As Short, ByRef firstfilled As Short, ByRef ReportFile As String) As String
        Try
            Dim StringVal As Short
            Dim IntegerVal As Short
            Dim Filter As String
            Dim Field As String
            Dim PopupVal As Short
            StringVal = 0
            IntegerVal = 0
            ' Setting the return value first means the empty Catch and every Exit Try return "".
            ff_CheckFilterStringParam = ""
            Filter = ""

            Dim SkipField(39) As String
            SkipField(0) = "Payment Method"
            SkipField(1) = "Activity Billable"
            SkipField(2) = "Exp Log Billable"
            SkipField(3) = "Exp Log Billed"
            SkipField(4) = "Time Entry Bill Status"
            SkipField(5) = "Time Entry Extra Work"
            SkipField(6) = "Time Entry Bill"
            SkipField(7) = "Time Entry OT"
            SkipField(8) = "Time Entry Posted"
            SkipField(9) = "Time Expense Overtime"
            SkipField(10) = "Time Expense Billable"
            SkipField(11) = "Time Expense is Vendor"
            SkipField(12) = "Time Expense Extra"
            SkipField(13) = "Time Expense Flag 1"
            SkipField(14) = "Time Expense Flag 2"
            SkipField(15) = "Time Expense Flag 3"
            SkipField(16) = "Time Expense Memo Exists"
            SkipField(17) = "Time Expense Reimbursable"
            SkipField(18) = "Expense Paid to Employee"
            SkipField(19) = "Expense is Product"
            SkipField(20) = "Time Expense Approved"
            SkipField(21) = "Time Expense Billable"
            SkipField(22) = "Time Expense Bill Status"
            SkipField(23) = "Time Expense Approved"
            SkipField(24) = "Time Expense Overtime"
            SkipField(25) = "Time Expense is Vendor"
            SkipField(26) = "Time Expense Extra"
            SkipField(27) = "Time Expense Flag 1"
            SkipField(28) = "Time Expense Flag 2"
            SkipField(29) = "Time Expense Flag 3"
            SkipField(30) = "Time Expense Approval Status"
            SkipField(31) = "Time Expense Memo Exists"
            SkipField(32) = "Time Expense Reimbursable"
            SkipField(33) = "Expense Paid to Employee"
            SkipField(34) = "Expense is Product"
            SkipField(35) = "Activity Is Inactive"
            SkipField(36) = "Expense Billable"
            SkipField(37) = "Expense Is Inactive"
            SkipField(38) = "Time Expense Item"
            SkipField(39) = "Exp Log Posted"

            Array.Sort(SkipField)

            ' FilterNum decides which list, option button and picker box are read. Any number
            ' outside 3 to 6 gives "".
            Select Case FilterNum
                Case 3
                    ' A list with no selected item throws here, and the Catch turns that into an
                    ' empty clause.
                    Field = Trim(Me.cmbField3.SelectedItem.Text) & ""
                    ' A checked Opt3a converts to -1 and an unchecked one to 0, and this later
                    ' picks AND or OR.
                    PopupVal = Me.Opt3a.Checked
                    ' The picker still reads "Select Items" until items are chosen, and this
                    ' counts as no selection, so the stale selection table is dropped too.
                    If Field = "" Or Me.txtDiscrete1.Text.Trim = "Select Items" Then
                        Me.fp_RemoveDataTbl("1")
                        Exit Try
                    End If

                Case 4
                    Field = Trim(Me.cmbField4.SelectedItem.Text) & ""
                    PopupVal = Me.Opt4a.Checked
                    If Field = "" Or Me.txtDiscrete2.Text.Trim = "Select Items" Then
                        Me.fp_RemoveDataTbl("2")
                        Exit Try
                    End If

                Case 5
                    Field = Trim(Me.cmbField5.SelectedItem.Text) & ""
                    PopupVal = Me.Opt5a.Checked
                    If Field = "" Or Me.txtDiscrete3.Text.Trim = "Select Items" Then
                        Me.fp_RemoveDataTbl("3")
                        Exit Try
                    End If

                Case 6
                    Field = Trim(Me.cmbField6.SelectedItem.Text) & ""
                    PopupVal = Me.Opt6a.Checked
                    If Field = "" Or Me.txtDiscrete4.Text.Trim = "Select Items" Then
                        Me.fp_RemoveDataTbl("4")
                        Exit Try
                    End If

                Case Else
                    Exit Try
            End Select

            Dim ls_Type As String = ""
            ' The field name returned here goes into the clause, and ls_Type is read after the
            ' call.
            Dim ls_DBField As String = gf_GetReportFieldName(Field, ls_Type)


            Dim ls_Params As String
            ' The row number names the report parameter, so row 5 gives "{?PARAM5}".
            ls_Params = "{?PARAM" & FilterNum.ToString & "}"


            If ls_Type = "Boolean" Then
                StringVal = True
            End If
            If ls_Type = "Integer" Then
                IntegerVal = True
            End If

            ' For a field named F on row 3, this gives "(F IN {?PARAM3})", matching records whose
            ' F is one of the parameter's values.
            Filter = "(" & ls_DBField & " IN " & ls_Params & ")"


            ' The clause is kept only when ff_CheckFilterCrystalNET returns True for this field
            ' and report file.
            Dim PopupUsed As Short = ff_CheckFilterCrystalNET(ReportFile, ls_DBField, Field)
            If PopupUsed = True Then
                ' Only a clause that follows an earlier non-empty piece gets a connective.
                ' PopupVal -1 gives " AND " and 0 gives " OR ", and since it comes from a Boolean,
                ' one case always matches.
                If firstfilled = True And Filter <> "" Then
                    Select Case PopupVal
                        Case True
                            Filter = " AND " & Filter
                        Case False
                            Filter = " OR " & Filter
                    End Select
                End If
            Else
                ' A field the report doesn't use yields no clause, so the row drops out of the
                ' filter without a message.
                Filter = ""
            End If

            Return Filter

        Catch

        End Try
    End Function

End Class
