Imports System.Web.SessionState
Imports System.Web.UI.WebControls

''' <summary>Hands the report chosen on the report selector to the report viewer.</summary>
Public Module mdlReports

    ''' <summary>
    ''' Prepares the viewer (Report_View.aspx) for a report file with its selection formula and
    ''' the selected items of its filters. "" when the page may open the viewer, else the message
    ''' to show.
    ''' </summary>
    Public Function gp_PrintReportNET(ByVal pKind As String, ByVal pReportFile As String, ByVal pFilter As String, ByVal pCopies As Integer, _
                                      ByVal pSortFields() As String, ByVal pSortDirections() As String, ByVal pGroup As String, ByVal pAppend As Boolean, _
                                      ByVal pTitle As String, ByVal pExport As Boolean, ByVal pFilters As DataSet) As String
        If Not IO.File.Exists(pReportFile) Then Return "The report file " & IO.Path.GetFileName(pReportFile) & " was not found."
        Dim lo_Session As HttpSessionState = HttpContext.Current.Session
        lo_Session("Report_Name") = pReportFile
        lo_Session("ReportSelFormula") = pFilter & ""
        lo_Session("ReportFilters") = pFilters
        lo_Session("ReportFromNavigator") = False
        lo_Session("currentReport") = Nothing
        Return ""
    End Function

    ''' <summary>
    ''' The report field, {Table.Field}, of a filter field as the report selector lists it (its
    ''' caption or its value), and through pFieldType its kind: Boolean, Integer, Date, Number or
    ''' String, from the database column.
    ''' </summary>
    Public Function gf_GetReportFieldName(ByVal pEasyFieldName As String, ByRef pFieldType As String) As String
        Dim ls_Field As String = pEasyFieldName.Trim
        If Not ls_Field.StartsWith("{") Then
            Dim lo_Page As Page = TryCast(HttpContext.Current.Handler, Page)
            For Each ls_List As String In New String() {"cmbField1", "cmbField2", "cmbField3", "cmbField4", "cmbField5", "cmbField6"}
                Dim lo_List As DropDownList = If(lo_Page Is Nothing, Nothing, TryCast(lo_Page.FindControl(ls_List), DropDownList))
                Dim lo_Item As ListItem = If(lo_List Is Nothing, Nothing, lo_List.Items.FindByText(ls_Field))
                If lo_Item IsNot Nothing Then ls_Field = lo_Item.Value.Trim : Exit For
            Next
        End If
        Dim ls_Parts() As String = ls_Field.Trim("{"c, "}"c).Split("."c)
        If ls_Parts.Length = 2 Then
            Using lcmd As New OleDb.OleDbCommand("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE LOWER(TABLE_NAME) = LOWER(?) AND LOWER(COLUMN_NAME) = LOWER(?)", _
                                                HttpContext.Current.Session("cnGlobal"))
                lcmd.Parameters.AddWithValue("?", ls_Parts(0))
                lcmd.Parameters.AddWithValue("?", ls_Parts(1))
                Select Case LCase(lcmd.ExecuteScalar() & "")
                    Case "smallint", "bit" : pFieldType = "Boolean"
                    Case "integer", "int", "bigint" : pFieldType = "Integer"
                    Case "datetime", "timestamp without time zone" : pFieldType = "Date"
                    Case "numeric", "decimal", "money" : pFieldType = "Number"
                    Case Else : pFieldType = "String"
                End Select
            End Using
        End If
        Return ls_Field
    End Function
End Module
