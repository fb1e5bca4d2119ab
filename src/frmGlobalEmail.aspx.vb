' Exports a report held in session to PDF, Excel or Word and emails it as an attachment, using
' SMTP settings read through gf_GetSettings. On first load, Page_Load fills in the subject and
' default body and attaches the client-side send and close scripts. On every request it also works
' out the export format and attachment name from the EmailType and FileName query values, and
' takes the report from session. Either send control calls fp_SendMail, which checks recipients
' and settings, keeps the attachment name inside the ReportExports folder with fp_IsInFolder,
' exports the file, sends the message and then deletes the file. Problems reach the user as
' JavaScript alerts registered on the page.
Option Strict Off
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports System.Net.Mail
Imports System.Net

Partial Public Class WebiReports_frmGlobalEmail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds "PDF", "EXCEL" or "WORD", and is set again in Page_Load on every request, since page
    ''' fields do not survive a postback; any other EmailType leaves it Nothing, which fp_SendMail
    ''' treats as a Word export.
    ''' </summary>
    Private f_EmailFormat As String


    ''' <summary>
    ''' If the session has no "RptInEmail" report, this stays Nothing and the Export call in
    ''' fp_SendMail throws, which shows the export alert.
    ''' </summary>
    Private f_ReportObj As ReportDocument

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here

        If Not IsPostBack Then
            txtSubject.Text = Request.QueryString.Item("EasyName")
            txtMessage.Text = gf_GetSettings(Session("cnGlobal"), "CUST_EMAIL_BODY", "", False, "")

            ' The script first calls CheckBeforeSend, then cancels the postback when both To and
            ' CC are empty, matching the server-side check at the start of fp_SendMail.
            btnSend.Attributes.Add("onclick", "JavaScript:CheckBeforeSend();if (document.getElementById('txtTo').value=='' && document.getElementById('txtCC').value=='') return false")
            lnkSend.Attributes.Add("onclick", "JavaScript:CheckBeforeSend();if (document.getElementById('txtTo').value=='' && document.getElementById('txtCC').value=='') return false")
            ' Closing is done entirely in the browser; the server-side cancel handlers reach
            ' fp_CloseScreen, which has no body.
            lnkCancel.Attributes.Add("onclick", "javascript:window.close();")
            btnCancel.Attributes.Add("onclick", "javascript:window.close();")

        End If

        ' Runs outside the IsPostBack block so that the format and attachment name are set again
        ' before a send click is handled. For example, EmailType=1 and FileName=Invoice give
        ' f_EmailFormat "EXCEL" and the attachment "Invoice.xls".
        If Request.QueryString.Item("EmailType") IsNot Nothing Then
            Select Case Request.QueryString.Item("EmailType")
                Case "0"
                    f_EmailFormat = "PDF"
                    txtAttachment.Text = Request.QueryString.Item("FileName") + ".pdf"
                Case "1"
                    f_EmailFormat = "EXCEL"
                    txtAttachment.Text = Request.QueryString.Item("FileName") + ".xls"
                Case "2"
                    f_EmailFormat = "WORD"
                    txtAttachment.Text = Request.QueryString.Item("FileName") + ".doc"
            End Select
        End If
        f_ReportObj = Session("RptInEmail")

    End Sub

    Protected Sub btnSend_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSend.Click
        fp_SendMail()
    End Sub

    Public Sub fp_SendMail()
        ' Either a To or a CC address is enough; with both blank nothing happens and no alert is
        ' shown.
        If txtTo.Text.Trim = "" And txtCC.Text.Trim = "" Then
            Exit Sub
        End If

        Dim l_strDetails(4) As String
        l_strDetails(0) = txtTo.Text.Trim
        l_strDetails(1) = txtCC.Text.Trim
        l_strDetails(2) = txtSubject.Text.Trim
        l_strDetails(3) = txtMessage.Text

        ' An empty server setting skips all export and sending and goes to the alert in the Else
        ' branch at the end.
        Dim l_ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGMAILSERVER", "", False, "")

        If l_ServerAddress <> "" Then

            Dim l_oDiskOpts1 As DiskFileDestinationOptions = ExportOptions.CreateDiskFileDestinationOptions()
            Dim l_ExportOptions As New ExportOptions()
            Dim l_fname As String = ""
            Dim l_folderpath As String = Request.PhysicalApplicationPath & "ReportExports\"
            Try
                If Not (System.IO.Directory.Exists(l_folderpath)) Then
                    System.IO.Directory.CreateDirectory(l_folderpath)
                End If
            Catch ex As Exception
                Dim l_ErrMsg As String
                l_ErrMsg = "Report export request was denied by your server.<BR>"
                l_ErrMsg += "It seems ReportExports folder is not given proper permissions on your web server.<BR>"
                l_ErrMsg += "Please contact BillQuick administrator and refer to installation guide section - ReportExports Folder Permission.<BR>"

                ' Response.End stops the request here, so no export is attempted when the folder
                ' cannot be created.
                Response.Write(gf_BuildHTMLErrMsg(l_ErrMsg, "", ""))
                Response.End()
            End Try

            ' GetFileName drops any directory part typed into the attachment box, so only a bare
            ' file name is joined onto the exports folder.
            Dim l_PDFName As String = System.IO.Path.GetFileName(txtAttachment.Text)

            ' Rejects names such as ".." or an empty name, whose resolved path is not strictly
            ' below the exports folder.
            If Not fp_IsInFolder(l_folderpath, l_folderpath & "\" & l_PDFName) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Warning!", "<script language=Javascript> alert('Invalid attachment name.'); </script>")
                Exit Sub
            End If

            ' Errors are swallowed, so a file that cannot be deleted is left for the export below
            ' to overwrite or fail on.
            Try
                'If the pdf already exists delete it
                If System.IO.File.Exists(l_folderpath & "\" & l_PDFName) Then
                    System.IO.File.Delete(l_folderpath & "\" & l_PDFName)
                End If
            Catch ex As Exception

            End Try

            ' The format decides only the export type; every branch writes to the same path built
            ' from the attachment name, so the extension comes from the query string, not from the
            ' format chosen here.
            Try
                If f_EmailFormat = "PDF" Then

                    l_fname = l_folderpath + "\" + l_PDFName

                    Dim pdfOptions As PdfFormatOptions = ExportOptions.CreatePdfFormatOptions()
                    l_oDiskOpts1.DiskFileName = l_fname
                    l_ExportOptions.ExportDestinationOptions = l_oDiskOpts1
                    l_ExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                    l_ExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat

                ElseIf f_EmailFormat = "EXCEL" Then

                    l_fname = l_folderpath + "\" + l_PDFName
                    Dim xlsOptions As ExcelFormatOptions = ExportOptions.CreateExcelFormatOptions()

                    l_oDiskOpts1.DiskFileName = l_fname
                    l_ExportOptions.ExportDestinationOptions = l_oDiskOpts1
                    l_ExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                    l_ExportOptions.ExportFormatType = ExportFormatType.Excel
                Else
                    l_fname = l_folderpath + "\" + l_PDFName
                    Dim rtfOptions As CrystalDecisions.Shared.PdfRtfWordFormatOptions = ExportOptions.CreatePdfRtfWordFormatOptions()

                    l_oDiskOpts1.DiskFileName = l_fname
                    l_ExportOptions.ExportDestinationOptions = l_oDiskOpts1
                    l_ExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
                    l_ExportOptions.ExportFormatType = ExportFormatType.WordForWindows

                End If
                ' Any failure, including a missing session report, shows the export alert and ends
                ' the method without sending.
                f_ReportObj.Export(l_ExportOptions)
            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Warning!", "<script language=Javascript> alert('Unable to export the report for email.'); </script>")
                Exit Sub
            End Try

            Dim l_objSmtp As SmtpClient = New SmtpClient
            Dim l_MailMsg As New MailMessage
            ' Opens the exported file; the Finally block disposes it before deleting the file so
            ' that the delete is not blocked by the open handle.
            Dim l_Attachment As New Net.Mail.Attachment(l_fname)


            Try

                If l_strDetails(0) <> "" Then
                    ' A comma-separated list is accepted here; a malformed address throws and ends
                    ' in the outer catch's alert.
                    l_MailMsg.To.Add(l_strDetails(0))
                End If

                If l_strDetails(1) <> "" Then
                    l_MailMsg.CC.Add(l_strDetails(1))
                End If

                If l_strDetails(2) <> "" Then
                    l_MailMsg.Subject = l_strDetails(2)
                End If

                If l_strDetails(3) <> "" Then
                    l_MailMsg.Body = l_strDetails(3)
                End If

                l_MailMsg.Attachments.Add(l_Attachment)

                ' SMTP Server Name

                Dim l_strServerAddress As String = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGEMAILADD", "", False, "")

                ' The configured outgoing address is required even when the user's own employee
                ' email will replace it below.
                If l_strServerAddress.Trim = "" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Warning!", "<script language=Javascript> alert('" & "Please specify an Outgoing Email Address in Mail Settings." & "'); </script>")
                    Exit Try
                Else

                    ' Single quotes in the user ID are doubled so the value stays inside the SQL
                    ' string literal.
                    Dim l_sql As String = "SELECT EmpEmail FROM Employee WHERE EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';"
                    Dim l_email = gf_ExecuteQueryScalar(l_sql, Session("cnGlobal"))
                    ' A non-empty employee email becomes the From address; otherwise the
                    ' configured outgoing address is used.
                    If l_email <> "" Then
                        l_strServerAddress = l_email
                    End If

                End If

                ' Because IsBodyHtml is set next, the message text is sent as HTML, so any markup
                ' typed into it is rendered.
                l_MailMsg.From = New System.Net.Mail.MailAddress(l_strServerAddress)

                ' Specify Mail Body Type
                l_MailMsg.IsBodyHtml = True

                l_strServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGMAILSERVER", "", False, "")

                If l_strServerAddress.Trim <> "" Then
                    l_objSmtp.Host = l_strServerAddress
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Warning!", "<script language=Javascript> alert('Please specify SMTP Address in Mail Settings.'); </script>")
                    Exit Try
                End If

                l_objSmtp.UseDefaultCredentials = False

                Dim l_SMTPHost As String

                l_strServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGMAILSERVER", "", False, "")
                If l_strServerAddress <> "" Then
                    l_objSmtp.Host = l_strServerAddress
                    l_SMTPHost = l_strServerAddress
                End If

                Dim l_SMTPPort As String
                l_strServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPPORTNO", "", False, "")
                If l_strServerAddress <> "" Then
                    ' Under Option Strict Off the string is converted to the integer port at run
                    ' time; a non-numeric value throws and ends in the outer catch.
                    l_objSmtp.Port = l_strServerAddress
                    l_SMTPPort = l_strServerAddress
                End If

                Dim l_DeliveryMethod = gf_GetSettings(Session("cnGlobal"), "SMTPDELIVERYMETHOD", "", False, "")

                ' An empty setting leaves the client's default delivery method; "2" also needs the
                ' pickup folder from SMTPPICKUPDIRNAME, and "3" or any other value uses the IIS
                ' pickup directory.
                If l_DeliveryMethod <> "" Then
                    Select Case UCase(l_DeliveryMethod)
                        Case "1" ' Network
                            l_objSmtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network

                        Case "2" 'Pickup Directory
                            l_objSmtp.PickupDirectoryLocation = gf_GetSettings(Session("cnGlobal"), "SMTPPICKUPDIRNAME", "", False, "")
                            l_objSmtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory

                        Case "3"

                            l_objSmtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                        Case Else
                            l_objSmtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                    End Select
                End If

                l_strServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPAUTHTYPE", "", False, "")

                ' "1" sends without explicit credentials, "3" uses the process's default
                ' credentials, and any other non-empty value sends the stored user name with the
                ' password decrypted by DoDecrypt.
                If l_strServerAddress <> "" Then
                    ' Authentication details
                    Dim l_AuthCredentials As New System.Net.NetworkCredential
                    Select Case UCase(l_strServerAddress)
                        Case "1" ' B = Basic
                            l_objSmtp.UseDefaultCredentials = False

                        Case "3"
                            l_objSmtp.UseDefaultCredentials = True
                            ' User ID
                            l_strServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPUSERNAME", "", False, "")
                            If l_strServerAddress <> "" Then
                                l_AuthCredentials.UserName = l_strServerAddress
                            End If

                            ' Password
                            l_strServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPUSERPASSWORD", "", False, "")
                            If l_strServerAddress <> "" Then
                                l_AuthCredentials.Password = DoDecrypt(l_strServerAddress)
                            End If
                            l_objSmtp.Credentials.GetCredential(l_SMTPHost, l_SMTPPort, "NTLM")

                        Case Else
                            l_objSmtp.UseDefaultCredentials = False
                            ' User ID
                            l_strServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPUSERNAME", "", False, "")

                            If l_strServerAddress <> "" Then
                                l_AuthCredentials.UserName = l_strServerAddress
                            End If

                            ' Password
                            l_strServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPUSERPASSWORD", "", False, "")

                            If l_strServerAddress <> "" Then
                                l_AuthCredentials.Password = DoDecrypt(l_strServerAddress)
                            End If
                            'M6281
                            l_objSmtp.Credentials = l_AuthCredentials
                    End Select
                End If
                'M6271
                l_strServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPUSESSL", "", False, "")
                ' The setting string is converted to Boolean at run time, so "True", "False" or a
                ' number work, while an empty value throws and ends in the outer catch's alert.
                l_objSmtp.EnableSsl = l_strServerAddress

                Try
                    ' Send failures get their own alert, so the Finally block still disposes the
                    ' attachment and deletes the export.
                    l_objSmtp.Send(l_MailMsg)
                Catch exp As Exception
                    Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Info!", "<script language=Javascript> alert('Unable to send email, Please ensure your internet connection is up and credentials are correct'); </script>")
                End Try
            Catch e2 As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Info!", "<script language=Javascript> alert('Unable to send email, Please ensure your internet connection is up and credentials are correct'); </script>")
            Finally
                ' Runs after every path through the outer Try, including each Exit Try, so the
                ' exported file never stays in ReportExports once an attachment was created.
                Try
                    l_Attachment.Dispose()

                    'Delete the temp pdf file
                    Kill(l_fname)

                Catch ex As Exception

                End Try
            End Try

        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Warning!", "<script language=Javascript> alert('Invalid or Incomplete Mail settings specified in Global Settings Screen.'); </script>")
            Exit Sub
        End If

        ' This shares the type and key "Info!" with the two send-failure alerts. A script block is
        ' registered only once per type and key, so CheckAfterSend is added only when neither of
        ' those alerts was registered; the "Warning!" paths still reach it.
        Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Info!", "<script language=Javascript> CheckAfterSend(window);</script>")
    End Sub

    ''' <summary>
    ''' Resolves both paths with GetFullPath and requires the file to lie strictly under the folder,
    ''' comparing without regard to case. For example, with the base "C:\App\ReportExports\", a name
    ''' of ".." resolves to "C:\App" and fails the check. Any exception from resolving the path also
    ''' gives False.
    ''' </summary>
    Private Shared Function fp_IsInFolder(ByVal p_Folder As String, ByVal p_Path As String) As Boolean
        Try
            ' Trimming and then re-adding one separator gives a base that ends in exactly one
            ' separator, so a sibling such as "ReportExports2" does not match as a prefix.
            Dim l_Base As String = System.IO.Path.GetFullPath(p_Folder).TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
            Dim l_Full As String = System.IO.Path.GetFullPath(p_Path)
            Return l_Full.Length > l_Base.Length AndAlso l_Full.StartsWith(l_Base, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        fp_CloseScreen()
    End Sub

    ''' <summary>
    ''' Has no body; the window is closed by the window.close() script attached in Page_Load.
    ''' </summary>
    Public Sub fp_CloseScreen()

    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_CloseScreen()
    End Sub

    ''' <summary>
    ''' Goes through the same fp_SendMail path as the image button.
    ''' </summary>
    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        fp_SendMail()
    End Sub
End Class
