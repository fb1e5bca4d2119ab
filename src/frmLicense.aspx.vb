' Handles a page for entering a company name, license key and registration key, and for checking
' and storing them. On the first request it runs global setup, wires up the client-side button
' effects and fills in the stored company name. The Validate and Save buttons and links both go
' through ff_ValidateKeys, which gives back "OK" or a message to show. Save checks the keys again,
' copies the licensing globals into session, writes the Company, BQLicense and BQSTable rows
' through the session connection, and then redirects to Session("ReturnURL").
Option Strict Off
Option Explicit On
Imports System.Data.OleDb

Public Class frmLicense
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Setup only runs on the first request, so postbacks keep what the user typed instead of
    ''' reloading the stored company name over it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Page.IsPostBack = False Then
            mdlGProc.gp_cnGlobal(True)
            fp_ControlAttributes()
            fp_GetData()
        End If
    End Sub

#End Region

    Protected Sub cmdValidate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdValidate.Click
        Call fp_ValidateClick()
    End Sub

    Protected Sub lnkValidate_Click(sender As Object, e As EventArgs) Handles lnkValidate.Click
        Call fp_ValidateClick()
    End Sub
    ''' <summary>
    ''' The image button and the link both call this, so they behave the same.
    ''' </summary>
    Protected Sub fp_ValidateClick()
        'Purpose: Check License Key and set User Seats
        '         Validates the Company, Registration and License Keys.

        Dim sResult As String = "Error Validating Keys"

        sResult = ff_ValidateKeys(txtCompName.Text.Trim, _
                                  txtLicKey.Text.Trim, _
                                  txtRegKey.Text.Trim)

        If sResult <> "OK" Then
            lblMessage.Text = sResult
        Else
            ' Reads the globals gvi_NumOfPaidUsers and gs_ProdFlavor as they stand after
            ' ff_ValidateKeys returns "OK".
            lblMessage.Text = "License and Registration Keys are Valid.<BR>" & _
                "Total Licenses = " & gvi_NumOfPaidUsers & "<BR>" & _
                " Product Type = " & gs_ProdFlavor
        End If


    End Sub

    ''' <summary>
    ''' Returns the exact string "OK" on success; any other return value is a message for the user,
    ''' and callers compare against "OK".
    ''' </summary>
    Protected Function ff_ValidateKeys(ByVal pCompanyName As String, _
                                       ByVal pLicKey As String, _
                                       ByVal pRegKey As String) As String
        'Check if Company Name, Registration Key and License Key are blank

        If pCompanyName.Trim = "" Or pLicKey.Trim = "" Or _
            pRegKey.Trim = "" Then
            ' The values are trimmed again here, so an entry of only spaces counts as blank.
            ff_ValidateKeys = "Company Name, License and Registration Keys cannot be blank"
            Exit Function
        End If

        'Check if License Key is OK
        Dim iRetCode As Integer

        iRetCode = TimeLockRegLic.gf_CheckLicensing(Session("CnGlobal"), pCompanyName, "WS09", _
                                                    "BillQuick Web Suite 2009", "2009V100", pLicKey)

        ' A return code of 0 means the license key passed. Any other code gives the same message.
        If iRetCode <> 0 Then
            ff_ValidateKeys = "Invalid License Key"
            Exit Function
        End If

        Dim bolRetValue As Boolean = False

        'check if reg key is OK

        bolRetValue = TimeLockRegLic.gf_IsRegKeyOK(pRegKey, pCompanyName, "WS09E", _
                                                   "2009V100")

        ' The registration key is only checked after the license key has passed.
        If bolRetValue = False Then
            ff_ValidateKeys = "Invalid Registration Key"
            Exit Function

        Else
            ff_ValidateKeys = "OK"

        End If

    End Function

    ''' <summary>
    ''' Validation runs again here, so Save never depends on an earlier Validate click.
    ''' </summary>
    Protected Sub fp_Save()

        Dim sResult As String = "Error Validating Keys"

        sResult = ff_ValidateKeys(txtCompName.Text.Trim, _
                                  txtLicKey.Text.Trim, _
                                  txtRegKey.Text.Trim)

        If sResult <> "OK" Then
            lblMessage.Text = sResult
            Exit Sub

        End If

        'Set Session variables for User Seats Checking
        Session("gvi_NumOfPaidWebUsers") = gvi_NumOfPaidUsers
        Session("gs_ProdFlavor") = gs_ProdFlavor
        Session("ProdCode") = gs_ProdCode
        Session("gs_ProdName") = gs_ProdName

        Dim sTimeStampVal As String = String.Empty

        ' Access/Jet needs date literals wrapped in #. Other providers get a quoted string. The
        ' time is converted to UTC first.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            sTimeStampVal = sTimeStampVal & "#" & MakeUSDATE( _
                            TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
        Else
            sTimeStampVal = sTimeStampVal & "'" & MakeUSDATE( _
                            TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
        End If

        Dim sSQL As String

        sSQL = "SELECT Count(*) FROM Company;"
        ' Company is treated as a single row. If any row exists, every row is updated; if not, one
        ' row is inserted.
        If CInt(gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))) > 0 Then
            sSQL = "UPDATE Company "
            sSQL = sSQL & "SET CoName = ?, LastUpdated=" & _
                   sTimeStampVal & ";"
        Else
            sSQL = "INSERT INTO Company(CoName,LastUpdated) " & _
                   "VALUES (?," & _
                   sTimeStampVal & ");"

        End If
        ' Any failure while writing the company name is ignored, and the license rows are still
        ' written.
        Try
            fp_ExecuteWithText(sSQL, txtCompName.Text.Trim)
        Catch ex As Exception

        End Try

        ' Deleting before inserting leaves one BQLicense row per product code, so repeated saves
        ' don't create duplicates.
        sSQL = "DELETE FROM BQLicense "
        sSQL += "WHERE ProductCode = '" & _
               Session("ProdCode") & "';"
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)

        sSQL = "INSERT INTO BQLicense ("
        sSQL = sSQL & "ProductCode, LicKey, NumofUsers,LastUpdated) VALUES("
        ' NumofUsers is written as a quoted literal. The license key goes in through the single ?
        ' parameter.
        sSQL = sSQL & "'" & gs_ProdCode & "',?,'" & gvi_NumOfPaidUsers & "'," & _
        sTimeStampVal & ");"

        fp_ExecuteWithText(sSQL, txtLicKey.Text.Trim)

        ' The old registration key row is removed before gf_WriteSettings stores the new value.
        sSQL = "DELETE FROM BQSTable "
        sSQL = sSQL & "WHERE ParamName = 'WS2009_REGKEY';"
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)

        'Save Registration Key
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "WS2009_REGKEY", txtRegKey.Text.Trim, False, "")


        ' Redirecting ends the page, so every write has to come before this line.
        Response.Redirect(Session("ReturnURL"))

    End Sub

    ''' <summary>
    ''' OLE DB binds parameters by position, not by name, so pSQL must contain exactly one ?
    ''' placeholder.
    ''' </summary>
    Private Sub fp_ExecuteWithText(ByVal pSQL As String, ByVal pValue As String)
        Using lcmd As New OleDbCommand(pSQL, CType(Session("cnGlobal"), OleDbConnection))
            lcmd.Parameters.AddWithValue("?", pValue)
            lcmd.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Only the first Company row is read. Appending "" turns a DBNull name into an empty string.
    ''' On an error the text box is left empty and nothing is reported.
    ''' </summary>
    Protected Sub fp_GetData()

        Dim lcmdCompany As OleDbCommand = Nothing
        Dim loRs As OleDbDataReader = Nothing
        Dim lsSQL As String

        'Get Company Info
        lsSQL = "SELECT * FROM Company ;"

        Try
            lcmdCompany = New OleDbCommand(lsSQL, Session("cnGlobal"))
            loRs = lcmdCompany.ExecuteReader()

            While loRs.Read()
                Session("CurrentDBCompanyName") = loRs!CoName & ""

                txtCompName.Text = loRs!CoName & ""

                Exit While
            End While

        Catch ex As Exception
            'Error connecting to Company DB

        Finally
            ' The reader is closed even when the read fails, which frees the session connection
            ' for later commands.
            If loRs IsNot Nothing Then
                If loRs.IsClosed = False Then
                    loRs.Close()
                End If

            End If


        End Try


    End Sub

    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Call fp_Save()
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Call fp_Save()
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Passing True ends the current response straight away.
        Response.Redirect(Session("ReturnURL"), True)
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Response.Redirect(Session("ReturnURL"), True)
    End Sub

    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/HelpGlow.gif')")
        cmdHelp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/Help.gif')")

        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/CloseGlow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/Close.gif')")

        cmdValidate.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/GroupsGlow.gif')")
        cmdValidate.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/Groups.gif')")

        cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/SaveGlow.gif')")
        cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/Save.gif')")

        ' Returning false cancels the image button's postback, so the help window opens without
        ' submitting the form.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/introduction/licensing_and_registration.htm',true);return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/introduction/licensing_and_registration.htm',true)")

    End Sub

End Class
