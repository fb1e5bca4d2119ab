Imports System.Reflection
Imports WebSuite

''' <summary>
''' Test helper served at Mobile/TestLogin.aspx only while the tests run. The stand-in licence
''' refuses every key, so no login gets past gf_IsLicencedCopy; this page runs the login page's
''' own Page_Load (it inherits it) and then the login's steps that follow the licence check, for
''' ?user=...&amp;password=... (and PaidUsers=N, the count a licensed copy has), leaving the session as a successful login leaves it.
''' </summary>
Public Class TestLogin
    Inherits Mobile_Default

    Private Sub TestLogin_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim ls_Status As String = ""
        Dim ls_User As String = Request("user")
        ' The paid-user count of a licensed copy, for the test that asks for it (PaidUsers=0 sets it back).
        If Request("PaidUsers") IsNot Nothing Then TimeLockRegLic.gvi_NumOfPaidUsers = CInt(Request("PaidUsers"))
        mdlGProc.gp_cnGlobal(True)
        Session("ID") = Session.SessionID
        Session("gb_SecurityOn") = False
        If mdlGProc.gf_IsWebUser(ls_User, ls_Status) AndAlso mdlGProc.gf_IsValidBQPassword(ls_User, Request("password"), ls_Status) Then
            mdlGProc.gp_SetSecuritySessionVariables()
            If CBool(Session("gb_SecurityOn")) Then
                Dim ls_UserID As String = Session("gs_UserID").ToString
                mdlGProc.gp_GetMainSecurity(ls_UserID)
                mdlGProc.gp_GetStandardReportsSecurity(ls_UserID)
                mdlGProc.gp_getOtherUserSecurity(ls_UserID)
                mdlGProc.gf_GetSystemSettingUserSecurity(ls_UserID)
            End If
            mdlGProc.gp_GetWebiSettings()
            mdlGProc.gp_SetDecFormat()
            mdlGProc.gp_GetCustomLabels()
            mdlGProc.gp_GetCustomActivities()
            mdlGProc.gf_UserLog(Session("gs_UserID"), "LOGON")
            For Each ls_Step As String In New String() {"fp_GetTimeCardUserSecurity", "fp_GetExpenseLogUserSecurity"}
                GetType(Mobile_Default).GetMethod(ls_Step, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Me, New Object() {Session("gs_UserID").ToString})
            Next
            ' What the parent pages outside the first commit hand on (the security page's user, the
            ' project control's selection), when the test names it.
            For Each ls_Key As String In New String() {"SUser", "ProjIdSelecte", "Viewby"}
                If Request(ls_Key) IsNot Nothing Then Session(ls_Key) = Request(ls_Key)
            Next
            ls_Status = "Logged in: " & Session("gs_UserID").ToString
        End If
        Response.Write(ls_Status)
        Response.End()
    End Sub
End Class
