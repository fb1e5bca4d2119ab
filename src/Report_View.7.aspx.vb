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

    ''' <summary>The viewer shows the session's report again on every postback of the page.</summary>
    Private Sub CrystalReportViewer1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles CrystalReportViewer1.Load
        If IsPostBack Then CrystalReportViewer1.ReportSource = If(Session("crReportDocument"), Session("currentReport"))
    End Sub
End Class
