' Handles the time entry page's three custom Other fields and its file attachment link.
' fp_GetCustomLabelAndTypes_CustomFields reads the Time Entry captions and field types from the
' CustomLabel table through the OleDb connection in Session("cnGlobal"). It sets the three labels
' and stores each field's type in session. fp_ValidateActivity_CustomFields checks text boxes
' against type strings of the same kind, clearing the first bad entry and leaving its client ID in
' session for focusing. lnkAttachFiles_Click opens the attachment window for the current entry ID.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.IO
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web

Partial Public Class TimeEntryPage
    Inherits System.Web.UI.Page

    '****************
    '***** Custom label supports ******
    '*********************

    'Purpose  : TimeCard supports custom Labels (set in customize form).This method is used to refresh captions while adding new record etc.,
    Private Sub fp_GetCustomLabelAndTypes_CustomFields()
        Dim dtrAct As OleDbDataReader = Nothing
        Dim cmdAct As OleDbCommand = Nothing
        Dim strSQLAct As String = String.Empty
        ' Types are reset first, so a field with no CustomLabel row, or a failed query, keeps no
        ' type from an earlier call; an empty type matches no validation case.
        Session("Other1TypeAct") = ""
        Session("Other2TypeAct") = ""
        Session("Other3TypeAct") = ""
        Dim tmp As String
        strSQLAct = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Time Entry'"
        ' The connection is never opened here, so Session("cnGlobal") must already hold an open
        ' OleDbConnection.
        cmdAct = New OleDbCommand(strSQLAct, Session("cnGlobal"))

        Try
            dtrAct = cmdAct.ExecuteReader()
            Do While dtrAct.Read()
                ' Matching ignores case, so 'other1' becomes 'OTHER1'; any other field name is
                ' skipped. A null field name makes CStr throw, which ends the loop.
                tmp = CStr(dtrAct("cFieldName")).ToUpper
                Select Case tmp
                    Case "OTHER1"
                        ' The session caption is only overwritten by a non-null caption, so a null
                        ' leaves any earlier session value in place.
                        If Not IsDBNull(dtrAct("cFieldCaption")) Then
                            Session("Act_CustomLabel_Other1") = dtrAct("cFieldCaption")

                        End If
                        ' DBNull.ToString gives an empty string, so null and empty captions both
                        ' fall back to the default label.
                        If Not dtrAct("cFieldCaption").ToString = "" Then
                            lblOther1.Text = dtrAct("cFieldCaption") & ":"
                        Else
                            lblOther1.Text = "Other1:"
                        End If
                        ' Concatenating "" turns a null type into an empty string before it is
                        ' stored.
                        Session("Other1TypeAct") = (dtrAct("cFieldType") & "")
                    Case "OTHER2"
                        If Not IsDBNull(dtrAct("cFieldCaption")) Then
                            Session("Act_CustomLabel_Other2") = dtrAct("cFieldCaption")

                        End If
                        If Not dtrAct("cFieldCaption").ToString = "" Then
                            lblOther2.Text = dtrAct("cFieldCaption") & ":"
                        Else
                            lblOther2.Text = "Other2:"
                        End If
                        Session("Other2TypeAct") = (dtrAct("cFieldType") & "")
                    Case "OTHER3"
                        If Not IsDBNull(dtrAct("cFieldCaption")) Then
                            Session("Act_CustomLabel_Other3") = dtrAct("cFieldCaption")

                        End If
                        If Not dtrAct("cFieldCaption").ToString = "" Then
                            lblOther3.Text = dtrAct("cFieldCaption") & ":"
                        Else
                            lblOther3.Text = "Other3:"
                        End If
                        Session("Other3TypeAct") = (dtrAct("cFieldType") & "")
                End Select

            Loop

            Return

        Catch ex As Exception
            ' Any error ends the load quietly: labels set by earlier rows stay, and the rest keep
            ' their previous text.
            Exit Sub
        Finally
            ' The reader is Nothing if ExecuteReader failed, hence the check; the command always
            ' exists, because it is built before the Try.
            If dtrAct IsNot Nothing Then dtrAct.Close()
            dtrAct = Nothing
            cmdAct.Dispose()
            cmdAct = Nothing
            strSQLAct = Nothing

        End Try

    End Sub
    '****************
    '***** Custom label supports ******
    '****************

    ' Purpose: To validate custom fields in Time Card
    ' Arguments: Other text box , Other type(Three types of Other: Stirng,Date and Number)
    ' Returns : false --> if control should be set to focus.
    Private Function fp_ValidateActivity_CustomFields(ByVal txtOther As TextBox(), ByVal othertype As String()) As Boolean
        Dim strValue As String
        Try
            ' Boxes are paired with othertype by index. If othertype is shorter, the error is
            ' caught and the function returns False by default. Blank boxes pass unchecked.
            For intLoop As Short = 0 To txtOther.Length - 1
                If txtOther(intLoop).Text.Trim <> "" Then
                    ' Type names are compared without regard to case; any other type, including
                    ' empty, accepts any text.
                    strValue = othertype(intLoop).ToUpper
                    Select Case strValue
                        Case "NUMERIC"
                            If Not IsNumeric(txtOther(intLoop).Text.Trim) Then
                                txtOther(intLoop).Text = ""
                                ' The first failing box stops the loop, so only its client ID is
                                ' left in session.
                                Session("gs_TC1FocusID") = txtOther(intLoop).ClientID
                                Return False
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(intLoop).Text.Trim) Then
                                txtOther(intLoop).Text = ""
                                Session("gs_TC1FocusID") = txtOther(intLoop).ClientID
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' Currency text is parsed with currency style in the current
                                ' culture, for example '$1,234.5' under a US culture gives 1234.5.
                                ' The result is then rewritten with the named Currency format.
                                txtOther(intLoop).Text = Convert.ToString(Double.Parse(txtOther(intLoop).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(intLoop).Text = Format(txtOther(intLoop).Text.Trim, "Currency")
                            Catch ex As Exception
                                txtOther(intLoop).Text = ""
                                Session("gs_TC1FocusID") = txtOther(intLoop).ClientID
                                Return False
                            End Try
                    End Select
                End If
            Next
            ' Reached only when every non-blank box passed its type check.
            Return True
        Catch e As Exception

        End Try
    End Function

    '*********
    'purpose: To attach file in time card module
    '*********
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click

        Dim strTEID As String
        strTEID = txtTEID.Text
        Dim strscript As String
        ' The entry ID is percent-encoded for the query string.
        strscript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(strTEID)

        ' Type is the fixed value 2. The closing quote ends the URL argument, and the window
        ' options are appended at registration.
        strscript = strscript & "&Type=" & 2 & "'"
        ' Nothing opens when no entry ID is present. Because the script is registered under the
        ' key 'MyWin' for this page type, a second registration in the same request is ignored.
        If strTEID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(TimeEntryPage), "MyWin", strscript & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If

    End Sub

#Region "WebControls"
#End Region

End Class
