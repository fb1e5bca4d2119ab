' Stand-in for the Crystal Reports for .NET runtime (CrystalDecisions.*): the report renderer and
' its Report Application Server (RAS) client cannot be had here. These classes, compiled into the
' application, keep only what the application's code calls. A report template here is plain
' text: each table the report reads on a line of its own, each of its fields on an indented line
' below it. A ReportDocument reads its tables and fields from the file it loads, and keeps the
' record selection formula, the sort and the parameters with their values; its formula fields
' and layout areas stay empty. The RAS client document sees the same tables (aliased by their
' names); its controllers keep what is set on them, and their rowset cursor runs over no records.
' Export writes, and the web viewer renders, a plain summary of the report: its file name,
' selection formula, sort and parameters; the viewer raises Navigate and Search from a plain
' toolbar.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text

Namespace Global.CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Implements IDisposable

        Private _fileName As String = ""
        Private _recordSelectionFormula As String = ""
        Private _clientDocument As Global.CrystalDecisions.ReportAppServer.ClientDoc.ReportClientDocument
        Private ReadOnly _database As New Database
        Private ReadOnly _dataDefinition As New DataDefinition
        Private ReadOnly _reportDefinition As New ReportDefinition

        ''' <summary>Reads the report's tables and their fields from the template file.</summary>
        Public Sub Load(ByVal fileName As String)
            If String.IsNullOrEmpty(fileName) Then Throw New ArgumentException("A report file name is required.", "fileName")
            _database.Tables.Clear()
            For Each ls_Line As String In File.ReadAllLines(fileName)
                If ls_Line.Trim() = "" Then Continue For
                If Char.IsWhiteSpace(ls_Line(0)) Then
                    _database.Tables(_database.Tables.Count - 1).Fields.Add(New DatabaseFieldDefinition With {.Name = ls_Line.Trim()})
                Else
                    _database.Tables.Add(New Table With {.Name = ls_Line.Trim()})
                End If
            Next
            _fileName = fileName
        End Sub

        ''' <summary>The path given to Load, or "" before Load.</summary>
        Public ReadOnly Property FileName() As String
            Get
                Return _fileName
            End Get
        End Property

        ''' <summary>The document itself once a file is loaded; Nothing before.</summary>
        Public ReadOnly Property ReportSource() As Object
            Get
                If _fileName = "" Then Return Nothing
                Return Me
            End Get
        End Property

        ''' <summary>Never Nothing: setting Nothing stores "".</summary>
        Public Property RecordSelectionFormula() As String
            Get
                Return _recordSelectionFormula
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                _recordSelectionFormula = value
            End Set
        End Property

        ''' <summary>
        ''' The parameters and their current values, as added and set through the RAS
        ''' DataDefController. Each read returns a fresh copy.
        ''' </summary>
        Public ReadOnly Property ParameterFields() As Global.CrystalDecisions.Shared.ParameterFields
            Get
                Dim lo_Result As New Global.CrystalDecisions.Shared.ParameterFields
                If _clientDocument Is Nothing Then Return lo_Result
                For Each lo_Field As Global.CrystalDecisions.ReportAppServer.DataDefModel.Field In _clientDocument.DataDefController.DataDefinition.ParameterFields
                    Dim lo_Parameter As New Global.CrystalDecisions.Shared.ParameterField
                    lo_Parameter.Name = lo_Field.Name
                    Dim lo_RasParameter = TryCast(lo_Field, Global.CrystalDecisions.ReportAppServer.DataDefModel.ParameterField)
                    If lo_RasParameter IsNot Nothing Then
                        For Each lo_Value In lo_RasParameter.CurrentValues
                            lo_Parameter.CurrentValues.Add(lo_Value.Value)
                        Next
                    End If
                    lo_Result.Add(lo_Parameter)
                Next
                Return lo_Result
            End Get
        End Property

        ''' <summary>The report's tables, as its template names them.</summary>
        Public ReadOnly Property Database() As Database
            Get
                Return _database
            End Get
        End Property

        ''' <summary>The report's formula fields: none.</summary>
        Public ReadOnly Property DataDefinition() As DataDefinition
            Get
                Return _dataDefinition
            End Get
        End Property

        ''' <summary>The report's layout areas: none.</summary>
        Public ReadOnly Property ReportDefinition() As ReportDefinition
            Get
                Return _reportDefinition
            End Get
        End Property

        ''' <summary>The RAS view of this document, made on first use and kept.</summary>
        Public ReadOnly Property ReportClientDocument() As Global.CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
            Get
                If _clientDocument Is Nothing Then
                    _clientDocument = New Global.CrystalDecisions.ReportAppServer.ClientDoc.ReportClientDocument
                    For Each lo_Table As Table In _database.Tables
                        Dim lo_RasTable As New Global.CrystalDecisions.ReportAppServer.DataDefModel.Table With {.Name = lo_Table.Name, .Alias = lo_Table.Name}
                        For Each lo_Field As DatabaseFieldDefinition In lo_Table.Fields
                            lo_RasTable.DataFields.Add(New Global.CrystalDecisions.ReportAppServer.DataDefModel.Field With {.Name = lo_Field.Name})
                        Next
                        _clientDocument.DatabaseController.Database.Tables.Add(lo_RasTable)
                    Next
                End If
                Return _clientDocument
            End Get
        End Property

        ''' <summary>
        ''' Writes the plain summary of the report to the disk file named in the destination
        ''' options. The format choice is kept in the options and changes nothing in the file.
        ''' </summary>
        Public Sub Export(ByVal options As Global.CrystalDecisions.Shared.ExportOptions)
            If options Is Nothing Then Throw New ArgumentNullException("options")
            Dim lo_Disk = TryCast(options.ExportDestinationOptions, Global.CrystalDecisions.Shared.DiskFileDestinationOptions)
            If lo_Disk Is Nothing OrElse String.IsNullOrEmpty(lo_Disk.DiskFileName) Then
                Throw New ArgumentException("Export needs DiskFileDestinationOptions with a DiskFileName.", "options")
            End If
            File.WriteAllText(lo_Disk.DiskFileName, New ReportSummary(Me).ToText(), Encoding.UTF8)
        End Sub

        ''' <summary>Holds no file or engine handle, so there is nothing to release.</summary>
        Public Sub Close()
        End Sub

        ''' <summary>Holds no file or engine handle, so there is nothing to release.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    ''' <summary>
    ''' The text both renderings of a report show, built once: the file name without its folder,
    ''' the record selection formula, and each parameter with its values.
    ''' </summary>
    Friend NotInheritable Class ReportSummary
        Public ReadOnly Title As String
        Public ReadOnly SelectionFormula As String
        Public ReadOnly Parameters As New List(Of KeyValuePair(Of String, String))
        Public ReadOnly Sort As New List(Of String)

        Public Sub New(ByVal document As ReportDocument)
            ' Paths may use either separator, e.g. "C:\Reports\Inv.rpt" gives "Inv.rpt".
            Title = document.FileName.Substring(document.FileName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
            SelectionFormula = document.RecordSelectionFormula
            For Each lo_Parameter As Global.CrystalDecisions.Shared.ParameterField In document.ParameterFields
                Dim lo_Values As New List(Of String)
                For Each lo_Value As Object In lo_Parameter.CurrentValues
                    lo_Values.Add(Convert.ToString(lo_Value))
                Next
                Parameters.Add(New KeyValuePair(Of String, String)(lo_Parameter.Name, String.Join(", ", lo_Values)))
            Next
            For Each lo_Sort As SortField In document.DataDefinition.SortFields
                Sort.Add(lo_Sort.Field.Name & If(lo_Sort.SortDirection = Global.CrystalDecisions.Shared.SortDirection.AscendingOrder, " ascending", " descending"))
            Next
        End Sub

        Public Function ToText() As String
            Dim lo_Text As New StringBuilder
            lo_Text.AppendLine(Title)
            lo_Text.AppendLine("Record selection formula: " & SelectionFormula)
            lo_Text.AppendLine("Sorted by: " & String.Join(", ", Sort))
            lo_Text.AppendLine("Parameters:")
            For Each lo_Parameter In Parameters
                lo_Text.AppendLine("  " & lo_Parameter.Key & ": " & lo_Parameter.Value)
            Next
            Return lo_Text.ToString()
        End Function

        Public Function ToHtml(ByVal elementId As String) As String
            Dim lo_Html As New StringBuilder
            lo_Html.Append("<div id=""" & Global.System.Web.HttpUtility.HtmlAttributeEncode(elementId) & """>")
            lo_Html.Append("<h3>" & Global.System.Web.HttpUtility.HtmlEncode(Title) & "</h3>")
            lo_Html.Append("<p>Record selection formula: " & Global.System.Web.HttpUtility.HtmlEncode(SelectionFormula) & "</p>")
            lo_Html.Append("<p>Sorted by: " & Global.System.Web.HttpUtility.HtmlEncode(String.Join(", ", Sort)) & "</p>")
            lo_Html.Append("<table><tr><th>Parameter</th><th>Values</th></tr>")
            For Each lo_Parameter In Parameters
                lo_Html.Append("<tr><td>" & Global.System.Web.HttpUtility.HtmlEncode(lo_Parameter.Key) & "</td><td>" & _
                               Global.System.Web.HttpUtility.HtmlEncode(lo_Parameter.Value) & "</td></tr>")
            Next
            lo_Html.Append("</table></div>")
            Return lo_Html.ToString()
        End Function
    End Class

    Public Class Database
        Public ReadOnly Property Tables() As New List(Of Table)
    End Class

    Public Class Table
        Public Property Name() As String = ""
        Public ReadOnly Property Fields() As New List(Of DatabaseFieldDefinition)
    End Class

    Public Class FieldDefinition
        Public Property Name() As String = ""
    End Class

    Public Class DatabaseFieldDefinition
        Inherits FieldDefinition
    End Class

    Public Class FormulaFieldDefinition
        Inherits FieldDefinition
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields() As New List(Of FormulaFieldDefinition)
        ''' <summary>The fields the records are sorted by, first one first.</summary>
        Public ReadOnly Property SortFields() As New List(Of SortField)
    End Class

    Public Class SortField
        Public Property Field() As FieldDefinition
        Public Property SortDirection() As Global.CrystalDecisions.Shared.SortDirection
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Areas() As New List(Of Area)
    End Class

    Public Class Area
        Public Sub New(ByVal kind As Global.CrystalDecisions.Shared.AreaSectionKind)
            Me.Kind = kind
        End Sub

        Public ReadOnly Property Kind() As Global.CrystalDecisions.Shared.AreaSectionKind
        Public ReadOnly Property Sections() As New List(Of Section)
    End Class

    Public Class Section
        Public Property Height() As Integer
        Public ReadOnly Property ReportObjects() As New List(Of ReportObject)
    End Class

    Public Class ReportObject
        Protected Sub New(ByVal kind As Global.CrystalDecisions.Shared.ReportObjectKind)
            Me.Kind = kind
        End Sub

        Public ReadOnly Property Kind() As Global.CrystalDecisions.Shared.ReportObjectKind
        Public ReadOnly Property ObjectFormat() As New ObjectFormat
        Public Property Top() As Integer
        Public Property Width() As Integer
        Public Property Height() As Integer
    End Class

    Public Class FieldObject
        Inherits ReportObject

        Public Sub New(ByVal dataSource As FieldDefinition)
            MyBase.New(Global.CrystalDecisions.Shared.ReportObjectKind.FieldObject)
            Me.DataSource = dataSource
        End Sub

        Public ReadOnly Property DataSource() As FieldDefinition
    End Class

    Public Class ObjectFormat
        Public Property EnableSuppress() As Boolean
    End Class

End Namespace

Namespace Global.CrystalDecisions.[Shared]

    Public Enum ExportFormatType
        PortableDocFormat
        Excel
        WordForWindows
    End Enum

    Public Enum ExportDestinationType
        DiskFile
    End Enum

    Public Enum AreaSectionKind
        Detail
    End Enum

    Public Enum ReportObjectKind
        FieldObject
    End Enum

    Public Enum SortDirection
        AscendingOrder
        DescendingOrder
    End Enum

    Public Class ExportOptions
        Public Property ExportDestinationOptions() As Object
        Public Property ExportDestinationType() As ExportDestinationType
        Public Property ExportFormatType() As ExportFormatType

        Public Shared Function CreateDiskFileDestinationOptions() As DiskFileDestinationOptions
            Return New DiskFileDestinationOptions
        End Function

        Public Shared Function CreatePdfFormatOptions() As PdfFormatOptions
            Return New PdfFormatOptions
        End Function

        Public Shared Function CreateExcelFormatOptions() As ExcelFormatOptions
            Return New ExcelFormatOptions
        End Function

        Public Shared Function CreatePdfRtfWordFormatOptions() As PdfRtfWordFormatOptions
            Return New PdfRtfWordFormatOptions
        End Function
    End Class

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName() As String = ""
    End Class

    ' The format options carry no settings here: every format exports the same plain text.
    Public Class PdfFormatOptions
    End Class

    Public Class ExcelFormatOptions
    End Class

    Public Class PdfRtfWordFormatOptions
    End Class

    Public Class ParameterFields
        Inherits Collection(Of ParameterField)
    End Class

    Public Class ParameterField
        Public Property Name() As String = ""
        Public ReadOnly Property CurrentValues() As New List(Of Object)
    End Class

End Namespace

Namespace Global.CrystalDecisions.Web

    Public Delegate Sub NavigateEventHandler(ByVal source As Object, ByVal e As NavigateEventArgs)
    Public Delegate Sub SearchEventHandler(ByVal source As Object, ByVal e As SearchEventArgs)

    Public Class NavigateEventArgs
        Inherits EventArgs

        Public Sub New(ByVal currentPageNumber As Integer, ByVal newPageNumber As Integer)
            Me.CurrentPageNumber = currentPageNumber
            Me.NewPageNumber = newPageNumber
        End Sub

        Public ReadOnly Property CurrentPageNumber() As Integer
        Public ReadOnly Property NewPageNumber() As Integer
        ''' <summary>True keeps the viewer on its page.</summary>
        Public Property Handled() As Boolean
    End Class

    Public Class SearchEventArgs
        Inherits EventArgs

        Public Sub New(ByVal textToSearch As String, ByVal pageNumberToBeginSearch As Integer)
            Me.TextToSearch = textToSearch
            Me.PageNumberToBeginSearch = pageNumberToBeginSearch
        End Sub

        Public ReadOnly Property TextToSearch() As String
        Public ReadOnly Property PageNumberToBeginSearch() As Integer
        ''' <summary>True skips the viewer's own search.</summary>
        Public Property Handled() As Boolean
    End Class

    ''' <summary>
    ''' Renders, in place of the report pages, a toolbar (page number, first/previous/next page,
    ''' search box) and a div (id = ClientID) holding the ReportSource document's file name,
    ''' selection formula, sort and a table of its parameters and values. With no page layout,
    ''' every page shows that summary; the page number starts at 1 on each request, as nothing
    ''' here keeps it, and the search looks for the text in the summary.
    ''' </summary>
    Public Class CrystalReportViewer
        Inherits Global.System.Web.UI.WebControls.WebControl
        Implements Global.System.Web.UI.IPostBackEventHandler

        Private _pageNumber As Integer = 1
        Private _searchResult As String = ""

        Public Property ReportSource() As Object
        Public Property ParameterFieldInfo() As Global.CrystalDecisions.Shared.ParameterFields = New Global.CrystalDecisions.Shared.ParameterFields

        Public Event Navigate As NavigateEventHandler
        Public Event Search As SearchEventHandler

        Public Sub ShowNthPage(ByVal pageNumber As Integer)
            _pageNumber = Math.Max(1, pageNumber)
        End Sub

        ''' <summary>With no page layout, the last page is counted as page 10.</summary>
        Private Const LastPage As Integer = 10

        Public Sub ShowFirstPage()
            MoveToPage(1)
        End Sub

        Public Sub ShowPreviousPage()
            MoveToPage(_pageNumber - 1)
        End Sub

        Public Sub ShowNextPage()
            MoveToPage(_pageNumber + 1)
        End Sub

        Public Sub ShowLastPage()
            MoveToPage(LastPage)
        End Sub

        ''' <summary>A page move as the toolbar makes it: Navigate is raised, and the page changes unless it was handled.</summary>
        Private Sub MoveToPage(ByVal pageNumber As Integer)
            Dim lo_Navigate As New NavigateEventArgs(_pageNumber, Math.Max(1, pageNumber))
            RaiseEvent Navigate(Me, lo_Navigate)
            If Not lo_Navigate.Handled Then _pageNumber = lo_Navigate.NewPageNumber
        End Sub

        ''' <summary>"page:n" moves to page n, "search" looks for the posted search text.</summary>
        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements Global.System.Web.UI.IPostBackEventHandler.RaisePostBackEvent
            If eventArgument = "search" Then
                Dim lo_Search As New SearchEventArgs(Page.Request.Form(UniqueID & "$text") & "", _pageNumber)
                RaiseEvent Search(Me, lo_Search)
                If lo_Search.Handled OrElse lo_Search.TextToSearch = "" Then Exit Sub
                Dim lo_Document = TryCast(ReportSource, Global.CrystalDecisions.CrystalReports.Engine.ReportDocument)
                Dim lb_Found As Boolean = lo_Document IsNot Nothing AndAlso _
                    New Global.CrystalDecisions.CrystalReports.Engine.ReportSummary(lo_Document).ToText().IndexOf(lo_Search.TextToSearch, StringComparison.CurrentCultureIgnoreCase) >= 0
                _searchResult = If(lb_Found, "Found: ", "Not found: ") & lo_Search.TextToSearch
            ElseIf eventArgument.StartsWith("page:") Then
                Dim lo_Navigate As New NavigateEventArgs(_pageNumber, Math.Max(1, CInt(eventArgument.Substring(5))))
                RaiseEvent Navigate(Me, lo_Navigate)
                If Not lo_Navigate.Handled Then _pageNumber = lo_Navigate.NewPageNumber
            End If
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.GetPostBackEventReference(Me, "")
        End Sub

        Protected Overrides Sub Render(ByVal writer As Global.System.Web.UI.HtmlTextWriter)
            Dim lo_Document = TryCast(ReportSource, Global.CrystalDecisions.CrystalReports.Engine.ReportDocument)
            If lo_Document Is Nothing Then
                writer.Write("<div id=""" & Global.System.Web.HttpUtility.HtmlAttributeEncode(ClientID) & """></div>")
                Exit Sub
            End If
            writer.Write("<div>Page " & _pageNumber)
            For Each lo_Link As KeyValuePair(Of String, Integer) In New Dictionary(Of String, Integer) From { _
                    {"First page", 1}, {"Previous page", Math.Max(1, _pageNumber - 1)}, {"Next page", _pageNumber + 1}}
                writer.Write(" <a href=""" & Page.ClientScript.GetPostBackClientHyperlink(Me, "page:" & lo_Link.Value, True) & """>" & lo_Link.Key & "</a>")
            Next
            writer.Write(" <input type=""text"" name=""" & UniqueID & "$text"" /> <a href=""" & Page.ClientScript.GetPostBackClientHyperlink(Me, "search", True) & """>Search</a> " & _
                         Global.System.Web.HttpUtility.HtmlEncode(_searchResult) & "</div>")
            writer.Write(New Global.CrystalDecisions.CrystalReports.Engine.ReportSummary(lo_Document).ToHtml(ClientID))
        End Sub
    End Class

End Namespace

Namespace Global.CrystalDecisions.ReportAppServer.ClientDoc

    Public Interface ISCDReportClientDocument
        ReadOnly Property DatabaseController() As Global.CrystalDecisions.ReportAppServer.Controllers.DatabaseController
        ReadOnly Property DataDefController() As Global.CrystalDecisions.ReportAppServer.Controllers.DataDefController
        ReadOnly Property RowsetController() As Global.CrystalDecisions.ReportAppServer.Controllers.RowsetController
        Sub Close()
    End Interface

    Public Class ReportClientDocument
        Implements ISCDReportClientDocument

        Private ReadOnly _databaseController As New Global.CrystalDecisions.ReportAppServer.Controllers.DatabaseController
        Private ReadOnly _dataDefController As New Global.CrystalDecisions.ReportAppServer.Controllers.DataDefController
        Private ReadOnly _rowsetController As New Global.CrystalDecisions.ReportAppServer.Controllers.RowsetController

        Public ReadOnly Property DatabaseController() As Global.CrystalDecisions.ReportAppServer.Controllers.DatabaseController Implements ISCDReportClientDocument.DatabaseController
            Get
                Return _databaseController
            End Get
        End Property

        Public ReadOnly Property DataDefController() As Global.CrystalDecisions.ReportAppServer.Controllers.DataDefController Implements ISCDReportClientDocument.DataDefController
            Get
                Return _dataDefController
            End Get
        End Property

        Public ReadOnly Property RowsetController() As Global.CrystalDecisions.ReportAppServer.Controllers.RowsetController Implements ISCDReportClientDocument.RowsetController
            Get
                Return _rowsetController
            End Get
        End Property

        ''' <summary>Keeps everything: the owning ReportDocument may still be shown.</summary>
        Public Sub Close() Implements ISCDReportClientDocument.Close
        End Sub
    End Class

End Namespace

Namespace Global.CrystalDecisions.ReportAppServer.Controllers

    Public Interface ISCRDatabaseController
        Function GetConnectionInfos(ByVal options As Object) As Global.CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
        Sub ReplaceConnection(ByVal oldConnection As Global.CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo, _
                              ByVal newConnection As Global.CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo, _
                              ByVal parameterFields As Global.CrystalDecisions.ReportAppServer.DataDefModel.Fields, _
                              ByVal options As Integer)
    End Interface

    Public Class DatabaseController
        Implements ISCRDatabaseController

        Private ReadOnly _connections As New Global.CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos

        ''' <summary>The report's tables, filled from its document's.</summary>
        Public ReadOnly Property Database() As New Global.CrystalDecisions.ReportAppServer.DataDefModel.Database

        ''' <summary>The kept connections: none unless a replacement was stored.</summary>
        Public Function GetConnectionInfos(ByVal options As Object) As Global.CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos Implements ISCRDatabaseController.GetConnectionInfos
            Return _connections
        End Function

        ''' <summary>
        ''' Puts newConnection in the place of the kept connection that is oldConnection or that
        ''' oldConnection was copied from. The parameter fields and options change nothing here.
        ''' </summary>
        Public Sub ReplaceConnection(ByVal oldConnection As Global.CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo, _
                                     ByVal newConnection As Global.CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo, _
                                     ByVal parameterFields As Global.CrystalDecisions.ReportAppServer.DataDefModel.Fields, _
                                     ByVal options As Integer) Implements ISCRDatabaseController.ReplaceConnection
            For i As Integer = 0 To _connections.Count - 1
                If _connections(i) Is oldConnection OrElse _connections(i) Is oldConnection.CopiedFrom Then
                    _connections(i) = newConnection
                    Exit For
                End If
            Next
        End Sub
    End Class

    Public Interface ISCRDataDefController
        ReadOnly Property DataDefinition() As Global.CrystalDecisions.ReportAppServer.DataDefModel.DataDefinition
    End Interface

    Public Class DataDefController
        Implements ISCRDataDefController

        Private ReadOnly _dataDefinition As New Global.CrystalDecisions.ReportAppServer.DataDefModel.DataDefinition
        Private ReadOnly _parameterFieldController As ParameterFieldController
        Private ReadOnly _resultFieldController As ResultFieldController

        Public Sub New()
            _parameterFieldController = New ParameterFieldController(_dataDefinition)
            _resultFieldController = New ResultFieldController(_dataDefinition)
        End Sub

        Public ReadOnly Property DataDefinition() As Global.CrystalDecisions.ReportAppServer.DataDefModel.DataDefinition Implements ISCRDataDefController.DataDefinition
            Get
                Return _dataDefinition
            End Get
        End Property

        Public ReadOnly Property ParameterFieldController() As ParameterFieldController
            Get
                Return _parameterFieldController
            End Get
        End Property

        Public ReadOnly Property ResultFieldController() As ResultFieldController
            Get
                Return _resultFieldController
            End Get
        End Property
    End Class

    Public Class ParameterFieldController
        Private ReadOnly _dataDefinition As Global.CrystalDecisions.ReportAppServer.DataDefModel.DataDefinition

        Friend Sub New(ByVal dataDefinition As Global.CrystalDecisions.ReportAppServer.DataDefModel.DataDefinition)
            _dataDefinition = dataDefinition
        End Sub

        ''' <summary>Adds the parameter, replacing one of the same name added before.</summary>
        Public Sub Add(ByVal parameterField As Global.CrystalDecisions.ReportAppServer.DataDefModel.ParameterField)
            Dim li_Index As Integer = _dataDefinition.ParameterFields.IndexOfName(parameterField.Name)
            If li_Index >= 0 Then
                _dataDefinition.ParameterFields(li_Index) = parameterField
            Else
                _dataDefinition.ParameterFields.Add(parameterField)
            End If
        End Sub

        ''' <summary>
        ''' Sets the current values of the named parameter, adding the parameter if it is not there
        ''' yet. Only the main report exists here, so reportName is not used.
        ''' </summary>
        Public Sub SetCurrentValues(ByVal reportName As String, ByVal parameterName As String, ByVal values As Global.CrystalDecisions.ReportAppServer.DataDefModel.Values)
            Dim li_Index As Integer = _dataDefinition.ParameterFields.IndexOfName(parameterName)
            Dim lo_Parameter As Global.CrystalDecisions.ReportAppServer.DataDefModel.ParameterField = Nothing
            If li_Index >= 0 Then lo_Parameter = TryCast(_dataDefinition.ParameterFields(li_Index), Global.CrystalDecisions.ReportAppServer.DataDefModel.ParameterField)
            If lo_Parameter Is Nothing Then
                lo_Parameter = New Global.CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
                lo_Parameter.Name = parameterName
                Add(lo_Parameter)
            End If
            lo_Parameter.CurrentValues = values
        End Sub
    End Class

    Public Class ResultFieldController
        Private ReadOnly _dataDefinition As Global.CrystalDecisions.ReportAppServer.DataDefModel.DataDefinition

        Friend Sub New(ByVal dataDefinition As Global.CrystalDecisions.ReportAppServer.DataDefModel.DataDefinition)
            _dataDefinition = dataDefinition
        End Sub

        ''' <summary>Inserts the field at index; an index outside the list appends it.</summary>
        Public Sub Add(ByVal index As Integer, ByVal field As Global.CrystalDecisions.ReportAppServer.DataDefModel.Field)
            If index < 0 OrElse index > _dataDefinition.ResultFields.Count Then
                _dataDefinition.ResultFields.Add(field)
            Else
                _dataDefinition.ResultFields.Insert(index, field)
            End If
        End Sub
    End Class

    Public Class RowsetController
        ''' <summary>No report data is read here, so every cursor runs over no records.</summary>
        Public Function CreateCursor(ByVal groupPath As Global.CrystalDecisions.ReportAppServer.DataDefModel.ISCRGroupPath, _
                                     ByVal requestedFields As Object, ByVal options As Integer) As RowsetCursor
            Return New RowsetCursor
        End Function
    End Class

    Public Class RowsetCursor
        Private ReadOnly _records As New List(Of Global.CrystalDecisions.ReportAppServer.DataDefModel.Record)
        Private _position As Integer = -1

        Public Sub MoveLast()
            _position = _records.Count - 1
        End Sub

        ''' <summary>The record at the cursor; Nothing when it is on none, as over no records.</summary>
        Public ReadOnly Property CurrentRecord() As Global.CrystalDecisions.ReportAppServer.DataDefModel.Record
            Get
                If _position < 0 OrElse _position >= _records.Count Then Return Nothing
                Return _records(_position)
            End Get
        End Property
    End Class

End Namespace

Namespace Global.CrystalDecisions.ReportAppServer.DataDefModel

    Public Enum CrFieldValueTypeEnum
        crFieldValueTypeNumberField
        crFieldValueTypeStringField
    End Enum

    Public Enum CrParameterFieldTypeEnum
        crParameterFieldTypeReportParameter
    End Enum

    Public Enum CrParameterValueRangeKindEnum
        crParameterValueRangeKindRange
        crParameterValueRangeKindDiscrete
    End Enum

    Public Enum CrFieldDisplayNameTypeEnum
        crFieldDisplayNameFormula
    End Enum

    Public Enum CeLocale
        ceLocaleEnglishUS = 1033
    End Enum

    Public Interface ISCRGroupPath
    End Interface

    ''' <summary>One row of a rowset: its column values in order.</summary>
    Public Class Record
        Inherits Collection(Of Object)
    End Class

    Public Class Field
        Public Property Name() As String = ""
    End Class

    Public Class Fields
        Inherits Collection(Of Field)

        ''' <summary>
        ''' The index of the field with this name (any letter case), or -1. Fields here carry a
        ''' single name, so the display-name kind and locale do not change the match.
        ''' </summary>
        Public Function Find(ByVal name As String, ByVal displayNameType As CrFieldDisplayNameTypeEnum, ByVal locale As CeLocale) As Integer
            Return IndexOfName(name)
        End Function

        Friend Function IndexOfName(ByVal name As String) As Integer
            For i As Integer = 0 To Count - 1
                If String.Equals(Me(i).Name, name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
    End Class

    Public Class ParameterField
        Inherits Field

        Public Property AllowCustomCurrentValues() As Boolean
        Public Property AllowNullValue() As Boolean
        Public Property AllowMultiValue() As Boolean
        Public Property Description() As String = ""
        Public Property ParameterType() As CrParameterFieldTypeEnum
        Public Property ValueRangeKind() As CrParameterValueRangeKindEnum
        Public Property Type() As CrFieldValueTypeEnum
        Public Property CurrentValues() As New Values
    End Class

    Public Class ParameterFieldDiscreteValue
        Public Property Value() As Object
    End Class

    Public Class Values
        Inherits Collection(Of ParameterFieldDiscreteValue)
    End Class

    Public Interface ISCRDataDefinition
        ReadOnly Property ParameterFields() As Fields
    End Interface

    Public Class DataDefinition
        Implements ISCRDataDefinition

        Private ReadOnly _parameterFields As New Fields

        Public ReadOnly Property ParameterFields() As Fields Implements ISCRDataDefinition.ParameterFields
            Get
                Return _parameterFields
            End Get
        End Property

        Public ReadOnly Property ResultFields() As New Fields
    End Class

    Public Interface ISCRDatabase
        ReadOnly Property Tables() As Tables
    End Interface

    Public Class Database
        Implements ISCRDatabase

        Private ReadOnly _tables As New Tables

        Public ReadOnly Property Tables() As Tables Implements ISCRDatabase.Tables
            Get
                Return _tables
            End Get
        End Property
    End Class

    Public Class Tables
        Inherits Collection(Of Table)

        ''' <summary>The index of the table with this alias (any letter case), or -1.</summary>
        Public Function FindByAlias(ByVal [alias] As String) As Integer
            For i As Integer = 0 To Count - 1
                If String.Equals(Me(i).Alias, [alias], StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
    End Class

    Public Class Table
        Public Property Name() As String = ""
        Public Property [Alias]() As String = ""
        Public ReadOnly Property DataFields() As New Fields
    End Class

    Public Interface ISCRConnectionInfos
        ReadOnly Property Count() As Integer
        Default Property Item(ByVal index As Integer) As ConnectionInfo
        Sub Add(ByVal connection As ConnectionInfo)
    End Interface

    Public Class ConnectionInfos
        Implements ISCRConnectionInfos

        Private ReadOnly _items As New List(Of ConnectionInfo)

        Public ReadOnly Property Count() As Integer Implements ISCRConnectionInfos.Count
            Get
                Return _items.Count
            End Get
        End Property

        Default Public Property Item(ByVal index As Integer) As ConnectionInfo Implements ISCRConnectionInfos.Item
            Get
                Return _items(index)
            End Get
            Set(ByVal value As ConnectionInfo)
                _items(index) = value
            End Set
        End Property

        Public Sub Add(ByVal connection As ConnectionInfo) Implements ISCRConnectionInfos.Add
            _items.Add(connection)
        End Sub
    End Class

    Public Interface ISCRConnectionInfo
        ReadOnly Property Attributes() As PropertyBag
        Property UserName() As String
        Property Password() As String
        Sub CopyTo(ByVal target As ConnectionInfo, ByVal deep As Boolean)
    End Interface

    Public Class ConnectionInfo
        Implements ISCRConnectionInfo

        Private _attributes As New PropertyBag

        ''' <summary>The connection this one was last copied from with CopyTo, if any.</summary>
        Friend CopiedFrom As ConnectionInfo

        Public ReadOnly Property Attributes() As PropertyBag Implements ISCRConnectionInfo.Attributes
            Get
                Return _attributes
            End Get
        End Property

        Public Property UserName() As String = "" Implements ISCRConnectionInfo.UserName
        Public Property Password() As String = "" Implements ISCRConnectionInfo.Password

        ''' <summary>Copies sign-in and attributes into target; deep also copies nested property bags.</summary>
        Public Sub CopyTo(ByVal target As ConnectionInfo, ByVal deep As Boolean) Implements ISCRConnectionInfo.CopyTo
            target.UserName = UserName
            target.Password = Password
            target._attributes = _attributes.Copy(deep)
            target.CopiedFrom = Me
        End Sub
    End Class

    Public Interface ISCRPropertyBag
        Sub Add(ByVal key As String, ByVal value As Object)
        Sub Remove(ByVal key As String)
        Default Property Item(ByVal key As String) As Object
        Property ObjectValue(ByVal key As String) As Object
    End Interface

    ''' <summary>Named values, keys in any letter case. A missing key reads as Nothing.</summary>
    Public Class PropertyBag
        Implements ISCRPropertyBag

        Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Adds the key, or sets its value when it is already there.</summary>
        Public Sub Add(ByVal key As String, ByVal value As Object) Implements ISCRPropertyBag.Add
            _values(key) = value
        End Sub

        Public Sub Remove(ByVal key As String) Implements ISCRPropertyBag.Remove
            _values.Remove(key)
        End Sub

        Default Public Property Item(ByVal key As String) As Object Implements ISCRPropertyBag.Item
            Get
                Dim lo_Value As Object = Nothing
                _values.TryGetValue(key, lo_Value)
                Return lo_Value
            End Get
            Set(ByVal value As Object)
                _values(key) = value
            End Set
        End Property

        Public Property ObjectValue(ByVal key As String) As Object Implements ISCRPropertyBag.ObjectValue
            Get
                Return Item(key)
            End Get
            Set(ByVal value As Object)
                Item(key) = value
            End Set
        End Property

        ''' <summary>A new bag with the same entries; deep also copies the nested bags.</summary>
        Friend Function Copy(ByVal deep As Boolean) As PropertyBag
            Dim lo_Copy As New PropertyBag
            For Each lo_Entry In _values
                Dim lo_Nested = TryCast(lo_Entry.Value, PropertyBag)
                If deep AndAlso lo_Nested IsNot Nothing Then
                    lo_Copy._values(lo_Entry.Key) = lo_Nested.Copy(True)
                Else
                    lo_Copy._values(lo_Entry.Key) = lo_Entry.Value
                End If
            Next
            Return lo_Copy
        End Function
    End Class

End Namespace
