' Runs the mobile login page. On first load it locates the settings file, stores the version,
' admin page link and data settings in session, and handles a logout request. On a login click it
' checks the licence, then web-user status, then the password, each only after the previous one
' succeeds. After that it loads security settings into session flags and redirects to the
' navigator. All shared state lives in session, including the connection in cnGlobal that the
' security readers use and that the login handler or logout closes. Two readers turn a
' pipe-separated security string into a byte array of 1/0 positions and map positions onto
' time-card, project and expense permission flags.
Imports System
Imports System.Data.OleDb

Partial Class Mobile_Default
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim ls_tmp As String
        Dim FI As System.Diagnostics.FileVersionInfo

        ' The settings file sits in a Setting folder under the parent of this page's folder. Its
        ' path is stored before the postback check, so it is set on every request, postbacks
        ' included.
        ls_tmp = Server.MapPath("../") & "Setting\BQWEBIS2009.ini"
        Session("gs_SettingPath") = ls_tmp
        If Me.IsPostBack = False Then
            ' A logout request is handled before anything else; fp_logout ends with a redirect
            ' that ends the request, so the rest of this block does not run for it.
            If Request.Item("Action") = "Logout" Then fp_logout()
            FI = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
            ls_tmp = FI.FileVersion
            ' Falls back to the AppVer setting when the assembly file version is missing, empty or
            ' 0.0.0.0. Comparing Nothing with "" is True in Visual Basic, so this Or chain does
            ' not fail when the version is Nothing.
            If ls_tmp Is Nothing Or ls_tmp = "" Or ls_tmp = "0.0.0.0" Then ls_tmp = ff_GetSettings("APPSETTINGS", "AppVer", Session("gs_SettingPath"))
            ls_tmp = "Version: " & ls_tmp
            Session("ls_Version") = ls_tmp

            Session("BQAppMode") = ff_GetSettings("APPSETTINGS", "BQAPPMODE", Session("gs_SettingPath"))
            Dim strInternetLocation As String
            ' Keeps the URL up to, but not including, its last slash, which is the current page's
            ' folder: a request for .../Mobile/Default.aspx yields .../Mobile.
            strInternetLocation = Request.Url.OriginalString.Substring(0, Request.Url.OriginalString.LastIndexOf("/"))
            Dim strReturnUrl As String = strInternetLocation & "/default.aspx"
            ' ReturnPath is this page's physical folder with backslashes turned into forward
            ' slashes, e.g. C:\site\Mobile becomes C:/site/Mobile.
            Dim addToUrl As String = "ReturnURL=" & strReturnUrl _
            & "&ReturnPath=" & Server.MapPath(".").Replace("\", "/")
            ' The admin startup page is addressed relative to this page's folder and carries both
            ' return values in its query string; here it is only stored in session.
            Dim strAdminPage As String = strInternetLocation & "/Admin/frmStartupOptions.aspx?" & addToUrl
            Session("strAdminPage") = strAdminPage

            If ((Session("BQAppMode") IsNot Nothing) AndAlso
                (Session("BQAppMode") = "" Or CStr(Session("BQAppMode")).ToUpper.Contains("NEW"))) Then
            End If

            ' Provider, database name and initial catalog are cached in session exactly as read
            ' from the settings file.
            Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            Session("DBName") = ff_GetSettings("APPSETTINGS", "DBName", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            If Session("DBName") = "" And Session("gs_DataProvider") = "JET" Then

            End If
            If Session("gs_InitialCatalog") = "" And Session("gs_DataProvider") = "SQL" Then

            End If
            gp_SetCultureSessions()
            gs_InitializeGlobilization()
        End If
    End Sub
    ''' <summary>
    ''' Each check runs only if the one before it succeeded. Any failure falls through to the status
    ''' display at the end, where Msg takes precedence over strStatus.
    ''' </summary>
    Protected Sub bn_login_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bn_login.Click
        '** Main Security Settings *************************************
        Dim Msg As String
        Dim LResult As Boolean
        Dim strStatus As String

        lblStatus.Visible = True
        lblStatus.Text = ""
        ' Blank IDs (after trimming) and the SUPERVISOR account, in any letter case, are rejected
        ' before gp_cnGlobal is called.
        If Txt_Userid.Text.Trim = "" Then
            lblStatus.Text = "Status: Please enter a valid User ID."
            Exit Sub
        ElseIf Txt_Userid.Text.Trim.ToUpper = "SUPERVISOR" Then
            lblStatus.Text = "Status: Supervisor is not allowed to login. Enter a valid Wed Suite User ID."
            Exit Sub
        End If
        Session("gs_ClientIPAddress") = Request.UserHostName
        '== Make connection =======
        gp_cnGlobal(True)
        Session("ID") = Session.SessionID
        ' Reset for each attempt so a value from an earlier login in the same session cannot carry
        ' over. The security lookups and the time-card and expense readers act on it only when it
        ' is True.
        Session("gb_SecurityOn") = False
        Msg = ""
        strStatus = ""
        ' Msg and strStatus are handed to the checks and are what the status label shows at the
        ' end if the chain stops.
        If gf_IsLicencedCopy(Msg, strStatus) Then
            LResult = gf_IsWebUser(Txt_Userid.Text.Trim, strStatus)
            If LResult Then
                LResult = gf_IsValidBQPassword(Txt_Userid.Text.Trim, Txt_Passcode.Text.Trim, strStatus)
                If LResult Then
                    '** TimeCard/Expense *******************************************************
                    '==== Assign TimeCard/Expense Security =========================
                    gp_SetSecuritySessionVariables()
                    ' Main, standard-report, other and system-setting security are fetched only
                    ' when security is on, all for the user ID held in session.
                    If Session("gb_SecurityOn") = True Then
                        gp_GetMainSecurity(Session("gs_UserID").ToString)
                        '==Get Standard Reports Security =================
                        gp_GetStandardReportsSecurity(Session("gs_UserID").ToString)
                        '==Get Other Security =================
                        gp_getOtherUserSecurity(Session("gs_UserID").ToString)
                        '==Get System Setting User Security =================
                        gf_GetSystemSettingUserSecurity(Session("gs_UserID").ToString)
                    End If
                    gp_GetWebiSettings()
                    gp_SetDecFormat()

                    gp_GetCustomLabels()


                    gp_GetCustomActivities()
                    ' Or evaluates both sides, so gf_UserLog writes the LOGON entry even when
                    ' evaluation mode alone would let the user in.
                    If gf_UserLog(Session.Item("gs_UserID"), "LOGON") Or Session("InEvalMode") = True Then
                        ' A failure writing the event log file is swallowed so it cannot block the
                        ' login.
                        Try
                            WriteToEventLogFile(Session("gs_UserID").ToString, "Login", "Logged In", Trim(Session("gs_CoName") & "") & " -- " & My.Request.PhysicalApplicationPath & " (" & Session("gs_UserID").ToString & ")")
                        Catch ex As Exception

                        End Try
                        'Get Timecard Security
                        fp_GetTimeCardUserSecurity(Session("gs_UserID"))
                        '== End TimeCard/Expense
                        'Get Expense Security
                        Dim rslt As Boolean = fp_GetExpenseLogUserSecurity(Session("gs_UserID"))
                        ' Redirect with endResponse True ends the request, so on success the
                        ' status and connection-closing code below is not reached. Before this,
                        ' fp_GetExpenseLogUserSecurity can end the request itself when expense
                        ' access is denied.
                        Response.Redirect("mNavigator.aspx", True)
                    Else
                        ' On a refused logon the session message is shown, and the user ID and
                        ' password in session are blanked so the session holds no user.
                        lblStatus.Text = Session("gsMessage")
                        If Session("gsMessage") & "" <> "" Then Msg = Session("gsMessage")
                        Session("gs_UserID") = ""
                        Session("gs_UserPassword") = ""
                    End If
                End If
            End If
        End If
        lblStatus.Visible = True
        ' When gsMessage was set above, Msg holds the same text; otherwise strStatus replaces the
        ' label text set in the refused-logon branch.
        If Msg <> "" Then
            lblStatus.Text = Msg
        Else
            lblStatus.Text = strStatus
        End If
        ' Close failures, including a missing connection object, are ignored.
        Try
            Session("cnGlobal").Close()
        Catch
        End Try
    End Sub
    '*****************************************************************************
    '* Function: fp_logout                                                       *
    '*                                                                           *
    '* Requires: Nothing                                                         *
    '*                                                                           *
    '* Return Values: Nothing                                                    *
    '*****************************************************************************
    Private Sub fp_logout()
        ' On Error Resume Next makes each step below best effort: a failing step is skipped and
        ' the session is still cleared and the redirect still happens.
        On Error Resume Next

        ' The LOGOFF entry and the event log line both read gs_UserID and gs_CoName from session,
        ' so they must run before Session.Clear.
        gf_UserLog(Session.Item("gs_UserID"), "LOGOFF")

        Dim cn As OleDbConnection = Session("cnGlobal")
        If Not cn Is Nothing Then
            If cn.State = ConnectionState.Open Then cn.Close()
        End If

        ' The session's export folder is deleted together with everything inside it.
        If System.IO.Directory.Exists(Session("ExportFolder")) = True Then
            System.IO.Directory.Delete(Session("ExportFolder"), True)
        End If
        WriteToEventLogFile(Session("gs_UserID").ToString, "Login", "Logged Out", Trim(Session("gs_CoName") & "") & " -- " & My.Request.PhysicalApplicationPath & " (" & Session("gs_UserID").ToString & ")")
        ' Clear empties the session at once; Abandon ends it after this request.
        Session.Clear()
        Session.Abandon()
        Me.MaintainScrollPositionOnPostBack = False
        ' Redirecting back to this page starts a fresh, logged-out visit that no longer carries
        ' the Logout action.
        Response.Redirect("Default.aspx", True)
    End Sub
    '*****************************************************************************************
    '== Function: fp_GetTimeCardUserSecurity
    '== Purpose: Will Pulls settings from BQSetup where ModuleNo = TimeCard (which is 8).
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        ' Reads module 8 security for UID into 24 positions (0 to 23) and maps positions onto
        ' time-card session flags. It then reads module 31 into 5 positions for project control.
        Dim BQSec(23) As Byte
        Dim TmpStr As String
        Dim x1, x2 As Short

        'FIRST CHECK IF EACH USER HAS ACCESS AND SET DEFAULT ACCESS.
        Session("giAllowToUseTC") = True
        ' Every flag starts True, so a SUPERVISOR or a user with security off keeps full time-card
        ' access.
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("giTE_SkipEmployeeControl") = True

        ' The check uses the session user ID, not UID, and ignores letter case.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Sub

        'SET DEFAULT (BQSetup ModuleNo 1 = Yes - Has Access)
        For x1 = 0 To BQSec.Length - 1
            ' Assigning the string "1" to a Byte converts it to the number 1, so every position
            ' defaults to granted.
            BQSec(x1) = "1"
        Next

        TmpStr = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True)

        ' Empty fields become 1. Replace does not rescan its own output, so "|||" becomes "|1||"
        ' after one pass and "|1|1|" after a second; that is why the pass is repeated.
        TmpStr = TmpStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' A leading pipe means the string is wrapped in separators. Mid from position 2 with
        ' length minus 2 drops the first and last character, e.g. "|1|0|1|1|" becomes "1|0|1|1".
        If Left(TmpStr, 1) = "|" Then TmpStr = Mid(TmpStr, 2, TmpStr.Length - 2)

        x2 = 0
        ' Reads every second character, the values between separators, into consecutive positions:
        ' "1|0|1|1" fills positions 0 to 3 with 1, 0, 1, 1. Each value is taken as a single
        ' character.
        For x1 = 0 To Len(Trim(TmpStr)) - 1 Step 2
            ' The first assignment leaves the position at 1 if the second cannot convert its
            ' character. Once x2 runs past the array both assignments fail silently, so extra
            ' values are dropped.
            Try
                BQSec(x2) = "1"
            Catch
            End Try
            Try
                BQSec(x2) = TmpStr.Substring(x1, 1)
            Catch
            End Try
            x2 = x2 + 1
        Next

        ' Positions only revoke permissions when security is on; otherwise every default above
        ' stands. Only the positions tested below are consulted.
        If Session("gb_SecurityOn") = True Then
            If BQSec(0) = 0 Then     'ACCESS TO TIMECARD
                Session("giAllowToUseTC") = False
            End If
            If BQSec(1) = 0 Then     'ALLOW TO UPDATE
                Session("giTEAllowUpdate") = False
            End If
            If BQSec(2) = 0 Then     'ALLOW TO DELETE
                Session("giTEAllowDelete") = False
            End If
            If BQSec(3) = 0 Then     'ALLOW TO ADD NEW
                Session("giTEAllowAddNew") = False
            End If
            If BQSec(4) = 0 Then     'ALLOW TO READ, UPDATE & DELETE TIMECARDS
                Session("giTERUDNUrTEs") = False
            End If

            If BQSec(6) = 0 Then     'ALLOW TO APPROVE TIMECARDS
                Session("giAllowToApproveTEs") = False
            End If
            If BQSec(7) = 0 Then     'ALLOW TO BN/NB BUTTONS
                Session("giAllowBN_NB") = False
            End If
            If BQSec(9) = 0 Then     'ACCESS TO TOP EVALUATIONS
                Session("giTEAccesTopEval") = False
            End If
            If BQSec(10) = 0 Then    'ALLOW TO PRINT
                Session("giTEAllowPrint") = False
            End If

            If BQSec(12) = 0 Then    'ALLOW ADJUST DATE BEYOND SYSTEM SETTINGS
                Session("giTEAdjustDateBeyondSystemSettings") = False
            End If
            If BQSec(13) = 0 Then    'ALLOW EDIT BILLED TIME
                Session("gi_TEAllowBilledEdit") = False
            End If
            If BQSec(14) = 0 Then    'ALLOW TO ADD MEMO
                Session("giTEAllowMemo") = False
            End If
            If BQSec(15) = 0 Then    'SHOW BILLABLE AND COST RATES
                Session("gi_TEShowBill_CostRates") = False
            End If
            If BQSec(16) = 0 Then   'ALLOW EDIT POSTED TIME
                Session("gi_TEAllowPostedEdit") = False
            End If
            If BQSec(17) = 0 Then   'ALLOW DESCRIPTION EDIT
                Session("gi_TEAllowDescriptionEdit") = False
            End If
            If BQSec(18) = 0 Then   'ALLOW READ, UPDATE, DELETE OF EMPLOYEE'S MANAGER TIMECARDS
                Session("gi_TEAllow_RUD_EmpMNGR") = False
            End If
            If BQSec(19) = 0 Then   'ALLOW TO RECORD OVERTIME
                Session("gi_TEAllow_OT") = False
            End If
            If BQSec(21) = 0 Then    'ALLOW TO APPROVE THEIR OWN TIME
                Session("gi_TEAllowApproveOwnTime") = False
            End If
            ' With fewer than five paid users the skip-employee-control flag is forced True
            ' whatever position 22 holds; otherwise it follows position 22.
            If gvi_NumOfPaidUsers < 5 Then
                Session("giTE_SkipEmployeeControl") = True      'ALWAYS SET TO TRUE FOR UNDER 5 USERS REGARDLESS OF SESSION SETTING AND AUTO AUTHORIZES ANY USER FOR TIMECARD
            Else
                If BQSec(22) = 0 Then
                    Session("giTE_SkipEmployeeControl") = False
                Else
                    Session("giTE_SkipEmployeeControl") = True
                End If
            End If
        End If

        If Session("giAllowToUseTC") = False Then
        End If

        'Global Project Security Settings
        ReDim BQSec(4)

        'SET DEFAULT (BQSetup ModuleNo 1 = Yes - Has Access)
        For x1 = 0 To BQSec.Length - 1
            ' The array was recreated with 5 positions (0 to 4), and each is reset to 1 before the
            ' module 31 string is parsed the same way as the time-card string.
            BQSec(x1) = "1"
        Next

        TmpStr = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True)

        TmpStr = TmpStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        If Left(TmpStr, 1) = "|" Then TmpStr = Mid(TmpStr, 2, TmpStr.Length - 2)
        x2 = 0
        For x1 = 0 To Len(Trim(TmpStr)) - 1 Step 2
            Try
                BQSec(x2) = "1"
            Catch
            End Try
            Try
                BQSec(x2) = TmpStr.Substring(x1, 1)
            Catch
            End Try
            x2 = x2 + 1
        Next

        ' Unlike the time-card flags, these run whether or not security is on. A 0 in position 0
        ' or 1 clears gi_AllowProjectControl; this method never sets it True, so otherwise it
        ' keeps its existing value.
        If BQSec(0) = 0 Then    'Project Code Control
            Session("gi_AllowProjectControl") = False
        End If

        If BQSec(1) = 0 Then    'Update Project DB
            Session("gi_AllowProjectControl") = False
        End If
    End Sub
    '*****************************************************************************************
    '== Function: fp_GetExpenseLogUserSecurity
    '== Purpose: Will Pulls settings from BQSetup where ModuleNo = Expense(which is 10).
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        ' Reads module 10 security for UID into 28 positions (0 to 27) and maps them onto expense
        ' session flags, much as the time-card reader does.
        Dim BQSec(27) As Byte
        Dim TmpStr As String
        Dim x1, x2 As Short


        'FIRST CHECK IF EACH USER HAS ACCESS AND SET DEFAULT ACCESS.
        Session("giAllowToUseEL") = True
        ' Most flags default to True, but adjust-date and post-when-employee-is-manager start
        ' False, so a SUPERVISOR or a user with security off gets them False.
        Session("giELAllowUpdate") = True
        Session("giELAllowDelete") = True
        Session("giELReadAllEmpData") = True
        Session("giELAccesTopEval") = True
        Session("giELAllowPrint") = True
        Session("giELAccesBillCol") = True
        Session("giELAllowRemb") = True
        Session("giELAllowMarkPaid") = True
        Session("giELAllowPost") = True
        Session("giELAllowMemo") = True
        Session("gi_ELAllowBilledEdit") = True
        Session("gi_ELAllowPostedEdit") = True
        Session("giELAllowAddNew") = True
        Session("giELAllowAdjustDate") = False
        Session("giELPostWhenEmpIsMgr") = False
        Session("gi_ELAllowDescriptionEdit") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True
        Session("gi_ELShowMarkup") = True
        Session("gi_ELShowChargeAmount") = True
        Session("gi_ELShowCostAmount") = True
        Session("gi_ELShowCost") = True
        Session("giEL_SkipEmployeeControl") = True

        ' SUPERVISOR, in any case, leaves with the defaults above.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Function

        'SET DEFAULT (BQSetup ModuleNo 1 = Yes - Has Access)
        For x1 = 0 To BQSec.Length - 1
            BQSec(x1) = "1"
        Next

        TmpStr = gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True)
        ' No leading separator is trimmed here, so characters are taken from position 0 of the
        ' string as returned, at every second position.
        TmpStr = TmpStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        x2 = 0
        For x1 = 0 To Len(Trim(TmpStr)) - 1 Step 2
            ' As in the time-card reader, a character that fails to convert leaves its position at
            ' 1, and values beyond position 27 are dropped.
            Try
                BQSec(x2) = "1"
            Catch ex As Exception

            End Try
            Try
                BQSec(x2) = TmpStr.Substring(x1, 1)
            Catch ex As Exception

            End Try
            x2 = x2 + 1
        Next

        If Session("gb_SecurityOn") = True Then
            If BQSec(0) = 0 Then     'ACCESS TO ExpenseLog
                Session("giAllowToUseEL") = False
            End If
            If BQSec(1) = 0 Then     'ALLOW TO UPDATE
                Session("giELAllowUpdate") = False
            End If
            If BQSec(2) = 0 Then     'ALLOW TO DELETE
                Session("giELAllowDelete") = False
            End If
            If BQSec(3) = 0 Then     'ALLOW TO ADD NEW
                Session("giELAllowAddNew") = False
            End If
            If BQSec(4) = 0 Then     'READ EXPENSE LOG DATA FOR ALL USERS
                Session("giELReadAllEmpData") = False
            End If
            If BQSec(5) = 0 Then    'POST WHEN USERS MGR
                Session("giELPostWhenEmpIsMgr") = False
            End If
            If BQSec(6) = 0 Then    'ACCESS TO POST
                Session("giELAllowPost") = False
            End If
            If BQSec(7) = 0 Then
                Session("giELAccesBillCol") = False
            End If
            If BQSec(9) = 0 Then
                Session("giELAllowRemb") = False
            End If
            If BQSec(10) = 0 Then
                Session("giELAllowMarkPaid") = False
            End If

            If BQSec(12) = 0 Then
                Session("giELAccesTopEval") = False
            End If
            ' Position 13 sets adjust-date both ways, overriding its False default.
            If BQSec(13) = 0 Then
                Session("giELAllowAdjustDate") = False
            Else
                Session("giELAllowAdjustDate") = True
            End If
            If BQSec(14) = 0 Then
                Session("gi_ELAllowBilledEdit") = False
            End If
            If BQSec(15) = 0 Then
                Session("gi_ELAllowPostedEdit") = False
            End If
            If BQSec(16) = 0 Then
                Session("giELAllowMemo") = False
            End If
            If BQSec(17) = 0 Then
                Session("giELAllowPrint") = False
            End If
            If BQSec(18) = 0 Then
                Session("gi_ELAllowDescriptionEdit") = False
            End If
            If BQSec(19) = 0 Then
                Session("gi_ELAllow_RUD_EmpMNGR") = False
            End If
            ' These show flags need the position to be exactly 1 to stay on. Any other value turns
            ' them off, unlike the permissions above, which only a 0 revokes.
            If BQSec(24) = 1 Then   'signifies show markup
                Session("gi_ELShowMarkup") = True
            Else
                Session("gi_ELShowMarkup") = False
            End If
            If BQSec(25) = 1 Then   'signifies show charge amount
                Session("gi_ELShowChargeAmount") = True
            Else
                Session("gi_ELShowChargeAmount") = False
            End If
            If BQSec(26) = 1 Then   'signifies show cost amount
                Session("gi_ELShowCostAmount") = True
            Else
                Session("gi_ELShowCostAmount") = False
            End If
            If BQSec(27) = 1 Then   'Show Cost
                Session("gi_ELShowCost") = True
            Else
                Session("gi_ELShowCost") = False
            End If

            ' Same rule as the time-card reader: fewer than five paid users forces the flag True;
            ' otherwise position 22 decides.
            If gvi_NumOfPaidUsers < 5 Then
                Session("giEL_SkipEmployeeControl") = True  'ALWAYS SET TO FOR UNDER 5 USERS REGARDLESS OF SESSION SETTING AND AUTO AUTHORIZES ANY USER FOR EXPENSE LOG
            Else
                If BQSec(22) = 0 Then
                    Session("giEL_SkipEmployeeControl") = False
                Else
                    Session("giEL_SkipEmployeeControl") = True
                End If
            End If

            ' A user denied expense access gets a plain HTML message, and Response.End stops the
            ' request, so the login handler never reaches its redirect to the navigator.
            If Session("giAllowToUseEL") = False Then
                Response.Write("<center><font face=Arial><b>You do not have proper permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If
        End If
    End Function
End Class
