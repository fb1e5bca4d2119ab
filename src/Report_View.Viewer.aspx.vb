Partial Public Class Report_View
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loads the report file that Session("Report_Name") names, signs it on to the session's
    ''' database, applies the selection formula (Session("ReportSelFormula")), the selected items
    ''' of the report selector's filters (Session("ReportFilters")) and the user's employee
    ''' control, and shows it. The report is kept in Session("crReportDocument"). False, with a
    ''' message, when the file is missing or employee control leaves too many items.
    ''' </summary>
    Private Function InitCrystalViewer() As Boolean
        Dim ls_File As String = Session("Report_Name") & ""
        If Not IO.File.Exists(ls_File) Then
            Label1.Visible = True
            Label1.Text = gf_BuildHTMLErrMsg("The report file " & HttpUtility.HtmlEncode(IO.Path.GetFileName(ls_File)) & " could not be found.")
            CrystalReportViewer1.Visible = False
            Return False
        End If
        crReportDocument.Load(ls_File)
        Use_in_proc_RAS(crReportDocument, "")
        crReportDocument.RecordSelectionFormula = Session("ReportSelFormula") & ""
        If Session("ReportFilters") IsNot Nothing Then gp_SetParameters_RASAPI(crReportDocument, CType(Session("ReportFilters"), DataSet))
        If Not gp_CheckEmployeeControl(crReportDocument) Then
            fp_HandleRASAPIFilterLimit_Access()
            Return False
        End If
        fp_SetViewerParam(crReportDocument)
        CrystalReportViewer1.ReportSource = crReportDocument
        Session("crReportDocument") = crReportDocument
        lblTotalRecords.Text = fp_GetTotalRecords() & " Records"
        Return True
    End Function

    ''' <summary>
    ''' A caption for a report field: the field name split into words, e.g. ProjectID gives
    ''' "Project ID", with its table in front when the name does not already start with it.
    ''' </summary>
    Private Function fp_MakeEasyFieldName(ByVal pFieldName As String, ByVal pTableName As String) As String
        Dim ls_Name As String = System.Text.RegularExpressions.Regex.Replace(pFieldName.Trim("{"c, "}"c, " "c), "(?<=[a-z])(?=[A-Z])", " ")
        If pTableName <> "" AndAlso Not ls_Name.StartsWith(pTableName, StringComparison.OrdinalIgnoreCase) Then ls_Name = pTableName & " " & ls_Name
        Return ls_Name
    End Function

    ''' <summary>A value of a filter as the user reads it: Yes/No for -1/0 flags, dates in the culture's short form.</summary>
    Private Function fp_MakeEasyFieldValue(ByVal pFieldName As String, ByVal pValue As String) As String
        Dim ls_Value As String = (pValue & "").Trim
        Dim ls_Type As String = ""
        gf_GetReportFieldName(pFieldName, ls_Type)
        If ls_Type = "Boolean" AndAlso (ls_Value = "-1" OrElse ls_Value = "0") Then Return If(ls_Value = "0", "No", "Yes")
        If ls_Type = "Date" AndAlso IsDate(ls_Value) Then Return CDate(ls_Value).ToShortDateString()
        Return ls_Value
    End Function

    ''' <summary>
    ''' The viewer shows the session's report again on every postback of the page, on the page
    ''' last moved to; on first showing, the report's fields fill the sort list.
    ''' </summary>
    Private Sub CrystalReportViewer1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles CrystalReportViewer1.Load
        If IsPostBack Then
            CrystalReportViewer1.ReportSource = If(Session("crReportDocument"), Session("currentReport"))
            If LastPageNumber > 0 Then CrystalReportViewer1.ShowNthPage(LastPageNumber)
        ElseIf TypeOf CrystalReportViewer1.ReportSource Is CrystalDecisions.CrystalReports.Engine.ReportDocument Then
            For Each lo_Table As CrystalDecisions.CrystalReports.Engine.Table In CType(CrystalReportViewer1.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument).Database.Tables
                For Each lo_Field As CrystalDecisions.CrystalReports.Engine.DatabaseFieldDefinition In lo_Table.Fields
                    cmbSort.Items.Add(New ListItem(fp_MakeEasyFieldName(lo_Field.Name, lo_Table.Name), lo_Table.Name & "." & lo_Field.Name))
                Next
            Next
        End If
    End Sub

    Private Sub CrystalReportViewer1_Navigate(ByVal source As Object, ByVal e As CrystalDecisions.Web.NavigateEventArgs) Handles CrystalReportViewer1.Navigate
        LastPageNumber = e.NewPageNumber
    End Sub

    Private Sub CrystalReportViewer1_Search(ByVal source As Object, ByVal e As CrystalDecisions.Web.SearchEventArgs) Handles CrystalReportViewer1.Search
        LastPageNumber = e.PageNumberToBeginSearch
    End Sub

    Private Sub lnkfirst_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkfirst.Click
        CrystalReportViewer1.ShowFirstPage()
    End Sub

    Private Sub lnkprev_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkprev.Click
        CrystalReportViewer1.ShowPreviousPage()
    End Sub

    Private Sub lnknext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnknext.Click
        CrystalReportViewer1.ShowNextPage()
    End Sub

    Private Sub lnklnklast_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnklnklast.Click
        CrystalReportViewer1.ShowLastPage()
    End Sub

    Private Sub btnSortAsc_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSortAsc.Click
        fp_SortReport(CrystalDecisions.Shared.SortDirection.AscendingOrder, "ascending")
    End Sub

    Private Sub btnSortDesc_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSortDesc.Click
        fp_SortReport(CrystalDecisions.Shared.SortDirection.DescendingOrder, "descending")
    End Sub

    ''' <summary>Sorts the shown report by the field chosen in cmbSort (Table.Field) alone.</summary>
    Private Sub fp_SortReport(ByVal pDirection As CrystalDecisions.Shared.SortDirection, ByVal pDirectionText As String)
        Dim lo_Report As CrystalDecisions.CrystalReports.Engine.ReportDocument = TryCast(CrystalReportViewer1.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)
        If lo_Report Is Nothing OrElse cmbSort.SelectedItem Is Nothing Then Exit Sub
        For Each lo_Table As CrystalDecisions.CrystalReports.Engine.Table In lo_Report.Database.Tables
            For Each lo_Field As CrystalDecisions.CrystalReports.Engine.DatabaseFieldDefinition In lo_Table.Fields
                If lo_Table.Name & "." & lo_Field.Name = cmbSort.SelectedValue Then
                    lo_Report.DataDefinition.SortFields.Clear()
                    lo_Report.DataDefinition.SortFields.Add(New CrystalDecisions.CrystalReports.Engine.SortField With {.Field = lo_Field, .SortDirection = pDirection})
                    lblSortText.Text = "Sorted by " & cmbSort.SelectedItem.Text & " (" & pDirectionText & ")"
                End If
            Next
        Next
    End Sub
End Class
