' Works out the page's BR permission flags and currency display settings from the session and the
' database. fp_GetBRSecurity first grants every flag. When security is on, it overlays a
' pipe-delimited flag string position by position, and it can end the response when access is
' denied. fp_subGetCurMF looks up a currency's multiplier, symbol, group separator and decimal
' character, falls back to session defaults, and returns them through its ByRef arguments. Both
' use the connection held in Session("cnGlobal").
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing
Imports System

Partial Public Class BReview
    Inherits System.Web.UI.Page
#Region " Procedures "
    Private Sub fp_GetBRSecurity(ByVal UID As String)
        'Get BR related security settings
        If Session("MainSecurity_BR") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions " _
                    & "to access this page<br>Please contact your System Administrator.<br>Thank You!")
            ' Response.End stops the request, so nothing after the message runs when access is
            ' denied.
            Response.End()
        End If
        Dim intCnt As Int16  'Standard count variable
        Dim strSecurityFlags As String  'Security flags string
        Dim bytAccessControl(13) As Byte  'Security array

        'Set the security values to full permissions on (1)
        Session("AllowToUse_BR") = True
        Session("AllowUpdate_BR") = True
        Session("AllowToBill_BR") = True
        Session("ViewTD_BR") = True
        Session("AllowBillOtherMgrs_BR") = True
        Session("ViewExpDetails_BR") = True
        Session("UpdateMemo_BR") = True
        Session("AllowPrintProc_BR") = True
        Session("AllowPrint_BR") = True
        Session("ApplyRetainer_BR") = True
        Session("ApplyDiscount_BR") = True
        Session("AllowCreateDraftInv_BR") = True
        Session("giBR_SkipEmployeeControl") = True  'Skip Employee Control
        ' The string "1" converts to the byte 1, so every position starts as allowed, and
        ' positions the flag string never reaches keep that value.
        For intCnt = 0 To 13
            bytAccessControl(intCnt) = "1"
        Next intCnt
        If Session("gb_SecurityOn") = True Then
            'First see if this User ID belongs to an User Group
            strSecurityFlags = gf_GetSecuritySettings(4, UID, _
                 Session("cnGlobal"), True)  'Use Group ID and in BR

            ' Each pass replaces only non-overlapping pairs, so runs of empty fields need
            ' repeating: "|||" becomes "|1||" after one pass and "|1|1|" after two, making an
            ' empty field count as allowed.
            strSecurityFlags = strSecurityFlags.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            'Remove the | in the front of string
            If Left(strSecurityFlags, 1) = "|" Then strSecurityFlags = Mid(strSecurityFlags, 2, strSecurityFlags.Length - 2)
            ' intCnt is left at 14 by the default loop, so it is reset here to index the array
            ' again.
            intCnt = 0
            ' Mid above drops both the first and last character, so "|1|0|1|" becomes "1|0|1";
            ' intCnt2 then takes 0, 2, 4, giving positions 0, 1, 2 the values 1, 0, 1, with each
            ' flag assumed to be one character.
            For intCnt2 As Int16 = 0 To Len(Trim(strSecurityFlags)) - 1 Step 2
                ' The first assignment matters only when the second fails: past index 13 both
                ' throw and are swallowed, and a non-digit character leaves the position at 1.
                Try
                    bytAccessControl(intCnt) = "1"
                Catch
                End Try
                Try
                    bytAccessControl(intCnt) = strSecurityFlags.Substring(intCnt2, 1)
                Catch
                End Try
                intCnt = intCnt + 1
            Next intCnt2

            ' Position 0 gates the whole page, and a 0 here ends the response just like the
            ' MainSecurity_BR check.
            If bytAccessControl(0) = 0 Then Session("AllowToUse_BR") = False
            If Session("AllowToUse_BR") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions " _
                        & "to access this page<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If
            ' Positions 1 to 11 map in order onto the session flags set at the top, and only an
            ' explicit 0 turns one off.
            If bytAccessControl(1) = 0 Then Session("AllowUpdate_BR") = False
            If bytAccessControl(2) = 0 Then Session("AllowToBill_BR") = False
            If bytAccessControl(3) = 0 Then Session("ViewTD_BR") = False
            If bytAccessControl(4) = 0 Then Session("AllowBillOtherMgrs_BR") = False
            If bytAccessControl(5) = 0 Then Session("ViewExpDetails_BR") = False
            If bytAccessControl(6) = 0 Then Session("UpdateMemo_BR") = False
            If bytAccessControl(7) = 0 Then Session("AllowPrintProc_BR") = False
            If bytAccessControl(8) = 0 Then Session("AllowPrint_BR") = False
            If bytAccessControl(9) = 0 Then Session("ApplyRetainer_BR") = False
            If bytAccessControl(10) = 0 Then Session("ApplyDiscount_BR") = False
            If bytAccessControl(11) = 0 Then Session("AllowCreateDraftInv_BR") = False

            ' With fewer than 5 paid users, employee control is skipped; otherwise position 12
            ' decides, where 0 gives False and any nonzero value gives True.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giBR_SkipEmployeeControl") = True
            Else
                Session("giBR_SkipEmployeeControl") = CBool(bytAccessControl(12))
            End If
        End If
    End Sub

    Private Sub fp_subGetCurMF(ByVal guidCurID As String, ByRef sngCurMultiplier As Single, _
                ByRef strCurFormat As String)
        If guidCurID.ToString.Trim <> "" Then
            ' New Guid throws a FormatException for text that is not a GUID, and otherwise
            ' normalises the ID to the hyphenated lowercase form placed inside the braces below.
            Dim strCurID As String = New Guid(guidCurID).ToString
            Dim cmdCurrency As OleDb.OleDbCommand
            ' For the SQL provider the braced GUID is quoted as a string; other providers get the
            ' braced literal as it is.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    cmdCurrency = New OleDb.OleDbCommand("SELECT CurrentMultiplier, CurrencySymbol, " _
                                & "SeparatorChar, DecimalChar FROM CurrencyMultiplier " _
                                & "WHERE CurrencyID = '{" & strCurID & "}'" _
                                    , Session("cnGlobal"))
                Case Else
                    cmdCurrency = New OleDb.OleDbCommand("SELECT CurrentMultiplier, CurrencySymbol, " _
                                & "SeparatorChar, DecimalChar FROM CurrencyMultiplier " _
                                & "WHERE CurrencyID = {" & strCurID & "}" _
                                    , Session("cnGlobal"))
            End Select
            Dim drCurrency As OleDb.OleDbDataReader = cmdCurrency.ExecuteReader()
            If drCurrency.HasRows = True Then
                Dim strCurData As String = ""
                ' If several rows match, each overwrites the outputs, so the last row read wins.
                While drCurrency.Read()
                    sngCurMultiplier = IIf(IsDBNull(drCurrency("CurrentMultiplier")) = True, 1, _
                            drCurrency("CurrentMultiplier"))
                    ' A null column concatenated with "" gives an empty string, which selects the
                    ' defaults "$", "," and "." respectively.
                    strCurData = IIf(drCurrency("CurrencySymbol") & "" = "", "$", _
                            drCurrency("CurrencySymbol")) & "|"
                    strCurData &= IIf(drCurrency("SeparatorChar") & "" = _
                            "", ",", drCurrency("SeparatorChar")) & "|"
                    strCurData &= IIf(drCurrency("DecimalChar") & "" = _
                            "", ".", drCurrency("DecimalChar"))
                    strCurFormat = strCurData
                End While
            Else
                ' With no matching row, the result is a multiplier of 1 and the session's currency
                ' settings, the same as for a blank ID below.
                sngCurMultiplier = 1
                strCurFormat = Session("CurrencySymbol").ToString & "|" & _
                        Session("CurrencyGroupSeparator").ToString & "|" & _
                        Session("currencyDecimalSeparator")
            End If
            drCurrency.Close()
        Else
            sngCurMultiplier = 1
            strCurFormat = Session("CurrencySymbol").ToString & "|" & _
                    Session("CurrencyGroupSeparator").ToString & "|" & _
                    Session("currencyDecimalSeparator")
        End If
    End Sub
#End Region
End Class
