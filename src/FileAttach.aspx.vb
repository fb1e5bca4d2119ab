Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.IO
Imports System.Text.RegularExpressions

Partial Class FileAttach_FileAttach
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    '===================================================================================================
    'Form Name:	frmFileAttach
    'Description:	This form allows the user the following functions:
    '                   * links files to either project or contract
    '                   * launches/reopens the linked file from the link in the grid
    '                   * updates the description of the file from the grid
    '
    'BaseTable:		LinkedFiles
    '===================================================================================================

    Private dtNew As New DataTable

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' All setup happens only on the first GET; later postbacks rely on the EntryType and
        ' LinkedRecordID kept in ViewState and rebuild the grid through fp_Refresh.
        If Not Page.IsPostBack Then 'theHTTP 'GET' Method has been evoked
            ' A request carrying FID is a file-open request from a grid link built in
            ' gridFileAttach_RowDataBound; it streams the file and never builds the grid.
            If Request("FID") <> "" Then 'to open file
                Dim ctx As System.Web.HttpContext = System.Web.HttpContext.Current
                'turn off page controls
                pnlTB.Visible = False
                gridFileAttach.Visible = False
                'get the path of the file from the LinkedFiles table
                Dim strSQL As String
                strSQL = "SELECT FileURL FROM LinkedFiles "
                ' The key literal depends on the session's provider flag: the SQL branch compares
                ' against a quoted '{guid}' string, while the other branch uses the {guid {...}}
                ' escape form.
                If Session("gs_DataProvider") = "SQL" Then
                    strSQL = strSQL & "WHERE LinkedFileID = '{" & Request("FID") & "}';"
                Else
                    strSQL = strSQL & "WHERE LinkedFileID = {guid {" & Request("FID") & "}};"
                End If
                'get the stored path of the file
                Dim strURL As String = ""
                ' The lookup runs only when FID is a bare dashed GUID, because the query text
                ' wraps it in braces itself; otherwise strURL stays empty and the page renders
                ' with its controls hidden.
                If Session("cnGlobal") IsNot Nothing AndAlso fp_IsGuid(Request("FID")) Then
                    strURL = mdlGProc.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                End If
                If strURL <> "" Then
                    Dim strDocUrl As String
                    'check if the file still exists in the location stored in the LinkedFiles table
                    If File.Exists(strURL) Then
                        strDocUrl = strURL
                    Else
                        'file does not exist in stored location
                        'get filename only
                        strURL = strURL.Substring(strURL.LastIndexOf("\") + 1)
                        Dim strSyncPath As String
                        'try to get file from synchronized local drive (Linked File Path)
                        strSyncPath = Session("LinkedFilePath")
                        ' Normalises the folder once and writes it back to the session, so D:\Sync
                        ' becomes D:\Sync\ and the result is D:\Sync\plan.pdf.
                        If Not (strSyncPath.EndsWith("\")) Then
                            strSyncPath = strSyncPath & "\"
                            Session("LinkedFilePath") = strSyncPath
                        End If
                        strDocUrl = Session("LinkedFilePath") & strURL
                    End If
                    ' The content type is chosen from the extension before the existence check, so
                    ' it is set even when the alert path is taken.
                    ctx.Response.ContentType = fp_GetContentType(strDocUrl)
                    If File.Exists(strDocUrl) Then
                        ctx.Response.TransmitFile(strDocUrl)
                        ' Ends the response right after the file bytes so no page markup is
                        ' appended to the download.
                        ctx.Response.End()
                    Else
                        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_FileAttach), "File Not Found", _
                                                                    "<script language=Javascript> alert('The web server cannot locate this file.' ); </script>")
                    End If
                End If
                ' Leaves before the grid setup, whether the file was sent, not found, or the FID
                ' was rejected.
                Exit Sub
            End If
            '' --- END Open File ---------------------------------------------------------------------

            '' --- IF No Open File, CONTINUE with Filtering,
            ''         this Section is processed only during the first visit to the page

            'set up the datatable to be filled
            fp_DefineGridDataTable()

            'Set Viewstates from the request
            'NOTES:
            '   Type = EntryType
            '           1 = Project
            '           2 = PR (Subcontract Requisition)
            '           3 = PO (Subcontract Order)
            '           4 = Contact (Not applicable here)
            '           5 = Subcontract Annex
            '   ID   - LinkedRecordID from the LinkedFiles table
            Me.ViewState("EntryType") = Request("Type")
            ' Stored in ViewState so refresh, sort, delete and update postbacks can rerun the same
            ' query without the query string.
            Me.ViewState("LinkedRecordID") = Request("ID")
            'get grid data
            fp_GetData(Me.ViewState("EntryType"), Me.ViewState("LinkedRecordID"))
            'set control attributes
            fp_SetControlAttributes()
        End If

    End Sub

    ''' <summary>
    ''' Accepts only the 8-4-4-4-12 hexadecimal form without braces; Nothing returns False rather
    ''' than reaching Regex.IsMatch.
    ''' </summary>
    Private Function fp_IsGuid(ByVal pValue As String) As Boolean
        If pValue Is Nothing Then
            Return False
        End If
        Return Regex.IsMatch(pValue, "^[0-9A-Fa-f]{8}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{12}$")
    End Function

    Private Function fp_GetContentType(ByVal pFile As String) As String
        ' Takes the text after the last dot, e.g. report.PDF gives PDF, matched case-insensitively
        ' below; a name with no dot yields the whole name and falls to Case Else.
        Dim strExt As String = pFile.Substring(pFile.LastIndexOf(".") + 1)
        Dim strContentType As String
        Select Case strExt.ToLower
            Case "xls", "xlsx"
                strContentType = "application/vnd.ms-excel"
            Case "doc", "docx"
                strContentType = "application/msword"
            Case "ppt", "pptx"
                strContentType = "application/vnd.ms-powerpoint"
            Case "pdf"
                strContentType = "application/pdf"
            Case "jpg", "jpeg"
                strContentType = "image/jpeg"
            Case "gif"
                strContentType = "image/gif"
            Case "ico"
                strContentType = "image/vnd.microsoft.icon"
            Case "zip"
                strContentType = "text/plain"
            Case "png"
                strContentType = "image/x-png"
            Case "bmp"
                strContentType = "image/x-xbitmap"
            Case "rtf"
                strContentType = "image/richtext"
            Case "htm", "html"
                strContentType = "image/html"
            Case "wav"
                strContentType = "audio/wav"
            Case "avi"
                strContentType = "video/avi"
            Case "mpeg", "mp3", "mp4"
                strContentType = "video/mpeg"
            Case Else
                strContentType = "text/plain"
        End Select
        Return strContentType
    End Function

    ''' <summary>
    ''' Must run before fp_BuildDataset on every request, since dtNew is a new column-less table
    ''' each time the page object is created.
    ''' </summary>
    Private Sub fp_DefineGridDataTable()
        With dtNew
            .Columns.Add("FileName")
            .Columns.Add("Location")
            .Columns.Add("Description")
            .Columns.Add("LastUpdated", System.Type.GetType("System.DateTime"))
            .Columns.Add("LinkedFileID")
            .Columns.Add("LinkedRecordID")
            .Columns.Add("EntryType", System.Type.GetType("System.Int16"))
            .Columns.Add("FileURL")
            .Columns.Add("IsDirty", System.Type.GetType("System.Int16"))
        End With
    End Sub

    ''' <summary>
    ''' Copies the query result into dtNew, clearing any previous rows first so a refresh never
    ''' appends duplicates.
    ''' </summary>
    Private Sub fp_BuildDataset(ByVal pdt As DataTable)
        If Not dtNew Is Nothing Then
            If dtNew.Rows.Count > 0 Then
                dtNew.Clear()
            End If
        End If
        Dim i As Integer
        For i = 0 To pdt.Rows.Count - 1
            Dim FileURL As String = ""
            Dim dr As DataRow
            dr = dtNew.NewRow()
            'Description
            If Not IsDBNull(pdt.Rows(i).Item("Description")) Then
                ' Appending an empty string makes the stored value a string; DBNull sources leave
                ' the grid column empty instead.
                dr.Item("Description") = pdt.Rows(i).Item("Description") & ""
            End If

            'LastUpdated
            If Not IsDBNull(pdt.Rows(i).Item("LastUpdated")) Then
                dr.Item("LastUpdated") = pdt.Rows(i).Item("LastUpdated")
            End If

            'LinkedFileID
            If Not IsDBNull(pdt.Rows(i).Item("LinkedFileID")) Then
                dr.Item("LinkedFileID") = pdt.Rows(i).Item("LinkedFileID").ToString
            End If

            'LinkedRecordID
            If Not IsDBNull(pdt.Rows(i).Item("LinkedRecordID")) Then
                dr.Item("LinkedRecordID") = pdt.Rows(i).Item("LinkedRecordID") & ""
            End If

            'EntryType
            dr.Item("EntryType") = Me.ViewState("EntryType")

            'FileURL
            If Not IsDBNull(pdt.Rows(i).Item("FileURL")) Then
                FileURL = pdt.Rows(i).Item("FileURL") & ""
            End If
            dr.Item("FileURL") = FileURL

            ' Splits the stored path at the last backslash, e.g. C:\Docs\plan.pdf gives FileName
            ' plan.pdf and Location C:\Docs; rows without a FileURL keep both empty.
            If FileURL <> "" Then
                dr.Item("FileName") = FileURL.Substring(FileURL.LastIndexOf("\") + 1)
                dr.Item("Location") = FileURL.Substring(0, FileURL.LastIndexOf("\"))
            End If

            ' Every freshly loaded row starts as not dirty.
            dr.Item("IsDirty") = 0

            ''Add Datarow
            dtNew.Rows.Add(dr)
        Next

    End Sub

    ''' <summary>
    ''' Loads the links for one record and type, fills dtNew, toggles the grid or the empty-message
    ''' panel, and binds the grid with the requested sort.
    ''' </summary>
    Private Sub fp_GetData(ByVal pEntryType As Integer, Optional ByVal pLinkedRecordID As String = "", Optional ByVal SortField As String = "LastUpdated", Optional ByVal SortDirection As String = "DESC")

        Dim strSQL As String = "SELECT LinkedFileID, LinkedRecordID, EntryType, "
        strSQL = strSQL & "FileURL, Description, LastUpdated FROM LinkedFiles "
        strSQL = strSQL & "WHERE (EntryType = " & pEntryType & ") "
        ' Doubles single quotes so the record ID stays inside its literal, e.g. O'Neil becomes
        ' O''Neil.
        strSQL = strSQL & "AND (LinkedRecordID = '" & Replace(pLinkedRecordID, "'", "''") & "');"

        Dim dt As DataTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 1, 100, 1000, True)

        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                'build the dataset to be bound to the grid
                fp_BuildDataset(dt)
                pnlMsg.Visible = False
                gridFileAttach.Visible = True
            Else
                ' An empty result still passes through fp_BuildDataset so rows from a previous
                ' load are cleared.
                fp_BuildDataset(dt)
                pnlMsg.Visible = True
                gridFileAttach.Visible = False
            End If
        Else
            ' A Nothing result clears dtNew directly, so the bind below gets an empty view.
            If Not dtNew Is Nothing Then
                'Clear the datatable if no data was returned
                If dtNew.Rows.Count > 0 Then
                    dtNew.Clear()
                End If
            End If
            gridFileAttach.Visible = False
            pnlMsg.Visible = True
        End If
        'dtNew should now be filled either with empty records or db data; set the grid
        dtNew.DefaultView.Sort = "" & SortField & " " & SortDirection
        gridFileAttach.DataSource = dtNew.DefaultView
        ' Column 4 is shown only while binding so its cells receive the LinkedFileID text that
        ' RowDataBound, RowDeleting and SelectedIndexChanged read, then hidden so the user never
        ' sees it.
        gridFileAttach.Columns(4).Visible = True
        gridFileAttach.DataBind()
        gridFileAttach.Columns(4).Visible = False
    End Sub

    Protected Sub gridFileAttach_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridFileAttach.RowDataBound
        'set FileLink link
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Runs during DataBind while column 4 is still visible, so the cell holds the row's
            ' LinkedFileID.
            Dim FileAttachID As String = e.Row.Cells(4).Text 'fileattachID
            If Not e.Row.FindControl("FileLink") Is Nothing Then
                ' The link points back to this page with FID, which Page_Load turns into a file
                ' download.
                CType(e.Row.FindControl("FileLink"), HyperLink).NavigateUrl = "FileAttach.aspx?" & _
                    "FID=" & FileAttachID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wires client-side behaviour only; the New button and link open the upload window without
    ''' posting back, since the script ends with return false.
    ''' </summary>
    Private Sub fp_SetControlAttributes()
        'Cmd_onclick event
        Dim functionBody As String = "JavaScript:var Nwnd= window.open('UploadFile.aspx?ID=" & fp_QueryValue(Me.ViewState("LinkedRecordID")) & "&Type=" & fp_QueryValue(Me.ViewState("EntryType")) & "'"
        functionBody += ",'FileUpload',"
        functionBody += "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=460, "
        functionBody += "Height = 220 '); Nwnd.focus();return false;"

        ' The same script is attached to both the image button and the text link so either opens
        ' the upload window.
        cmdNew.Attributes.Add("onclick", functionBody)
        lnkNew.Attributes.Add("onclick", functionBody)

        'close button
        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")

        'new button
        cmdNew.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/newglow.gif')")
        cmdNew.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/new.gif')")

        'refresh button
        cmdRefresh.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/refreshglow.gif')")
        cmdRefresh.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/refresh.gif')")

        'help link
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/utilities/link_files.htm',false)")
    End Sub

    ''' <summary>
    ''' HttpUtility.UrlEncode leaves apostrophes as they are, so they are replaced with %27
    ''' afterwards; Nothing converts to an empty string.
    ''' </summary>
    Private Function fp_QueryValue(ByVal pValue As Object) As String
        Return HttpUtility.UrlEncode(Convert.ToString(pValue)).Replace("'", "%27")
    End Function

    Protected Sub gridFileAttach_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles gridFileAttach.RowDeleting
        ' The hidden column 4 holds the LinkedFileID; an empty cell skips the delete entirely.
        Dim strLinkedFileID As String = gridFileAttach.Rows(e.RowIndex).Cells(4).Text 'LinkedFileID
        If strLinkedFileID <> "" Then
            'delete linked applicable file in linked files
            Dim strSQL As String
            strSQL = "DELETE FROM LinkedFiles "
            If Session("gs_DataProvider") = "SQL" Then
                ' Uses the same provider-dependent key form as the file-open query.
                strSQL = strSQL & "WHERE LinkedFileID = '{" & strLinkedFileID & "}';"
            Else
                strSQL = strSQL & "WHERE LinkedFileID = {guid {" & strLinkedFileID & "}};"
            End If
            mdlGProc.gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), strSQL)
            'Refresh grid
            fp_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The grid's Select command acts as a save: it writes the row's edited description to
    ''' LinkedFiles and reloads the grid.
    ''' </summary>
    Protected Sub gridFileAttach_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridFileAttach.SelectedIndexChanged
        'Get Selected Row Index
        Dim strLinkedFileID As String
        Dim strDescription As String
        If Not (gridFileAttach.SelectedRow Is Nothing) Then
            strLinkedFileID = gridFileAttach.SelectedRow.Cells(4).Text
            strDescription = CType(gridFileAttach.SelectedRow.FindControl("txtDescription"), TextBox).Text
            If strLinkedFileID <> "" Then
                'update description of linked file
                Dim strSQL As String
                ' A cleared text box stores NULL rather than an empty string.
                If strDescription = "" Then
                    strSQL = "UPDATE LinkedFiles SET Description = NULL "
                Else
                    strSQL = "UPDATE LinkedFiles SET Description = '" & mdlGProc.gf_CleanString(strDescription) & "' "
                End If
                If Session("gs_DataProvider") = "SQL" Then
                    strSQL = strSQL & "WHERE LinkedFileID = '{" & strLinkedFileID & "}';"
                Else
                    strSQL = strSQL & "WHERE LinkedFileID = {guid {" & strLinkedFileID & "}};"
                End If
                ' The update is skipped when no connection is in the session, but the grid is
                ' still refreshed below.
                If Not (CType(Session("CnGlobal"), OleDbConnection) Is Nothing) Then
                    mdlGProc.gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), strSQL)
                End If
                'Refresh grid
                fp_Refresh()
            End If
        End If
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        'Refresh Grid
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Redefines dtNew's columns before reloading, because on a postback the page's table starts
    ''' with no columns.
    ''' </summary>
    Private Sub fp_Refresh(Optional ByVal SortField As String = "LastUpdated", Optional ByVal SortDirection As String = "DESC")
        'Refresh Grid
        fp_DefineGridDataTable()
        fp_GetData(Me.ViewState("EntryType"), Me.ViewState("LinkedRecordID"), SortField, SortDirection)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        'Refresh Grid
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Toggles the direction kept in ViewState, so the first sort click gives ASC and each later
    ''' click flips it, whatever column is clicked.
    ''' </summary>
    Protected Sub gridFileAttach_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gridFileAttach.Sorting
        Dim strSortDir As String
        If Me.ViewState("LastSortDirection") = "ASC" Then
            strSortDir = "DESC"
            Me.ViewState("LastSortDirection") = "DESC"
        Else
            strSortDir = "ASC"
            Me.ViewState("LastSortDirection") = "ASC"
        End If
        'Populate the grid
        Dim strSortField As String = e.SortExpression
        ' The sort expression becomes the DataView sort field in fp_GetData.
        fp_Refresh(strSortField, strSortDir)
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub

    ''' <summary>
    ''' Closing happens on the client: the registered block calls LogoutNavigator() when the
    ''' response loads.
    ''' </summary>
    Private Sub fp_Close()
        '** CLOSE form button
        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_FileAttach), "Alert Message", _
                                            "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' The image button and lnkClose share fp_Close so both close the same way.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_Close()
    End Sub

End Class
