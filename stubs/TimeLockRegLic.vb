' Stand-in for the TimeLockRegLic licensing library. Its key checks refuse every key, so no copy
' run here is licensed and the paid-user count stays 0. ff_GetSettings does the library's real
' work of reading the application's INI settings file.
Imports System.IO

Public Module TimeLockRegLic
    Public gvi_NumOfPaidUsers As Integer = 0
    Public gs_ProdCode As String = ""
    Public gs_ProdFlavor As String = ""
    Public gs_ProdName As String = ""

    ''' <summary>Any result but 0 means the licence key was refused; this stand-in refuses all.</summary>
    Public Function gf_CheckLicensing(ByVal pConnection As Object, ByVal pCompanyName As String, ByVal pProductCode As String, _
                                      ByVal pProductName As String, ByVal pVersion As String, ByVal pLicenseKey As String) As Integer
        Return 1
    End Function

    Public Function gf_IsRegKeyOK(ByVal pRegKey As String, ByVal pCompanyName As String, ByVal pProductCode As String, _
                                  ByVal pVersion As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The value of pKey in section [pSection] of the INI file at pFilePath, or "" when the file,
    ''' the section or the key is missing. Names match in any case.
    ''' </summary>
    Public Function ff_GetSettings(ByVal pSection As String, ByVal pKey As String, ByVal pFilePath As String) As String
        If pFilePath Is Nothing OrElse Not File.Exists(pFilePath) Then Return ""
        Dim lb_InSection As Boolean = False
        For Each ls_Line As String In File.ReadAllLines(pFilePath)
            Dim ls_Text As String = ls_Line.Trim()
            If ls_Text.StartsWith("[") AndAlso ls_Text.EndsWith("]") Then
                lb_InSection = String.Equals(ls_Text.Substring(1, ls_Text.Length - 2).Trim(), pSection, StringComparison.OrdinalIgnoreCase)
            ElseIf lb_InSection AndAlso ls_Text.Contains("=") Then
                Dim li_Eq As Integer = ls_Text.IndexOf("="c)
                If String.Equals(ls_Text.Substring(0, li_Eq).Trim(), pKey, StringComparison.OrdinalIgnoreCase) Then
                    Return ls_Text.Substring(li_Eq + 1).Trim()
                End If
            End If
        Next
        Return ""
    End Function
End Module
