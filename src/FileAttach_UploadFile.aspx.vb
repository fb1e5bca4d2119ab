Imports System.IO ' needed to check if the file exists

Partial Class FileAttach_UploadFile
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' On first load, stores the Type and ID query values and hides the wait panel. On postback,
    ''' saves the posted file into the session's folder, inserts a LinkedFiles row pointing at it,
    ''' and hides the panel again.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' ViewState carries the first request's Type and ID across postbacks, so the insert below
        ' can use them even though the postback request does not repeat them.
        If Not Page.IsPostBack Then
            pnlWait.Style("display") = "none"
            ' save the entry type
            ViewState("EntryType") = Request("Type")
            ViewState("LinkedRecordID") = Request("ID")
        Else
            If myFile.PostedFile IsNot Nothing Then

                Dim myFileB As System.Web.HttpPostedFile = myFile.PostedFile

                ' An empty FileName means no file was chosen, so nothing is saved and no error is
                ' shown.
                If Not myFileB.FileName = "" AndAlso String.IsNullOrEmpty(CStr(Session("LinkedFilePath"))) Then
                    ShowUploadError("The upload folder is not set. Please log in again.")
                ElseIf Not myFileB.FileName = "" Then
                    Dim sPath As String
                    Dim sFilename As String
                    Dim sFName As String
                    Dim sFullPath As String
                    ' always append a \ to the Folder Name in case the user
                    ' forgot to do it.
                    sPath = CStr(Session("LinkedFilePath"))
                    ' Writing the corrected path back to Session means later uploads in the same
                    ' session already have the trailing backslash.
                    If Not sPath.EndsWith("\") Then
                        sPath = sPath & "\"
                        Session("LinkedFilePath") = sPath
                    End If

                    ' Keeps only the text after the last \ or /, so "C:\docs\a.pdf" gives "a.pdf".
                    ' With no separator, LastIndexOfAny returns -1, and adding 1 makes it 0, which
                    ' keeps the whole name.
                    sFilename = myFileB.FileName.Substring( _
                        myFileB.FileName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
                    ' Trailing dots and spaces are removed before the extension check, so "x.aspx.
                    ' " is checked as "x.aspx" and becomes "x.aspx.txt".
                    sFilename = sFilename.TrimEnd("."c, " "c)
                    If IsServerScriptName(sFilename) Then sFilename &= ".txt"

                    sFullPath = sPath & sFilename
                    ' A name with no dot uses its full length here, so sFName is the whole name.
                    Dim iDot As Integer = sFilename.LastIndexOf(".")
                    If iDot < 0 Then iDot = sFilename.Length
                    sFName = sFilename.Substring(0, iDot)

                    Dim i As Integer = 0
                    ' Appends a rising counter to the fixed base name until the path is free:
                    ' "a.pdf" becomes "a1.pdf", then "a2.pdf". Because sFName never changes, the
                    ' counter replaces the previous one rather than piling up.
                    Do While File.Exists(sFullPath)
                        'the file exists so rename it
                        Dim sFN As String = sFName
                        Dim sExt As String = ""
                        If sFilename.LastIndexOf(".") >= 0 Then sExt = sFilename.Substring(sFilename.LastIndexOf("."))
                        i += 1
                        sFN &= i
                        sFilename = sFN & sExt
                        sFullPath = sPath & sFilename
                    Loop

                    Try
                        ' The file is written before its row is inserted, so a failed insert can
                        ' delete the file below and leave no file without a record.
                        myFileB.SaveAs(sFullPath)

                        'populate the data into LinkedFiles table
                        Dim lnkFileID As Guid = Guid.NewGuid
                        Dim sGUID As String = lnkFileID.ToString
                        Dim sProvider As String = CStr(Session("gs_DataProvider"))
                        Dim sRecID As String = CStr(ViewState("LinkedRecordID"))
                        Dim sEType As String = CStr(ViewState("EntryType"))
                        Dim sLink As String = sFullPath
                        Dim sDesc As String = "File: " & sFilename
                        Dim sDate As String

                        ' The date literal is wrapped in single quotes for the SQL provider and in
                        ' hash marks for any other provider.
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            sDate = "'" & MakeUSDATE(Date.UtcNow, True) & "'"
                        Else
                            sDate = " #" & MakeUSDATE(Date.UtcNow, True) & "# "
                        End If

                        Dim sSQL As String = "INSERT INTO LinkedFiles " & _
                        "(LinkedFileID,LinkedRecordID,EntryType,FileURL,Description,LastUpdated) "

                        sSQL &= "VALUES ("
                        sSQL += gf_AppendSQLInsertString(sGUID, "GUID", sProvider) & ","
                        sSQL += gf_AppendSQLInsertString(sRecID, "String", sProvider) & ","
                        ' EntryType is passed with the "Number" type, so the Type query value is
                        ' expected to be numeric.
                        sSQL += gf_AppendSQLInsertString(sEType, "Number", sProvider) & ","
                        sSQL += gf_AppendSQLInsertString(sLink, "String", sProvider) & ","
                        sSQL += gf_AppendSQLInsertString(sDesc, "String", sProvider) & ","
                        sSQL &= sDate
                        sSQL &= ");"

                        Try
                            gf_ExecuteQuery(CType(Session("CnGlobal"), System.Data.OleDb.OleDbConnection), sSQL)
                        Catch ex As Exception
                            ShowUploadError("The file record could not be saved.")
                            File.Delete(sFullPath)
                        End Try

                    Catch ex As Exception
                        ' Catches failures from SaveAs or from building the statement; a failed
                        ' row insert is handled by the inner Try instead.
                        ShowUploadError("The file could not be saved.")
                    End Try

                End If
            End If

            ' Runs on every postback, whether or not a file was saved.
            pnlWait.Style("display") = "none"

        End If

    End Sub

    ''' <summary>
    ''' Registers a script block so the rendered page calls the client function LogoutNavigator.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Page.ClientScript().RegisterClientScriptBlock _
        (GetType(FileAttach_UploadFile), "Alert Message", _
        "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Private Sub ShowUploadError(ByVal sMsg As String)
        ' The message is inserted into a single-quoted JavaScript string; every caller here passes
        ' fixed text containing no quotes.
        Page.ClientScript().RegisterClientScriptBlock _
        (GetType(FileAttach_UploadFile), "Upload Error", _
        "<script language=Javascript> alert('" & sMsg & "'); </script>")
    End Sub

    ''' <summary>
    ''' Compares the text from the last dot onward, lower-cased, against the blocked list:
    ''' "Report.ASPX" gives ".aspx" and returns True, while a name with no dot returns False.
    ''' </summary>
    Private Shared Function IsServerScriptName(ByVal sName As String) As Boolean
        Dim iDot As Integer = sName.LastIndexOf(".")
        If iDot < 0 Then Return False
        Dim sExt As String = sName.Substring(iDot).ToLowerInvariant()
        Dim aBlocked() As String = {".asp", ".aspx", ".asa", ".asax", ".ascx", ".ashx", ".asmx", _
            ".axd", ".cshtml", ".vbhtml", ".cer", ".cdx", ".shtml", ".shtm", ".stm", _
            ".svc", ".soap", ".rem", ".master", ".php"}
        Return Array.IndexOf(aBlocked, sExt) >= 0
    End Function

End Class
