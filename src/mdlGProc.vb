Imports System.Data.OleDb
Imports System.Globalization
Imports System.IO
Imports System.Web.SessionState

''' <summary>
''' The general procedures that every page calls, unqualified, as mdlGProc or as
''' GeneralProcedures (a project-level alias of this module).
''' </summary>
Public Module mdlGProc

    Private ReadOnly Property Session As HttpSessionState
        Get
            Return HttpContext.Current.Session
        End Get
    End Property

#Region "Connection and queries"

    ''' <summary>
    ''' Opens (True) or closes (False) the session's connection, Session("cnGlobal"), from the
    ''' settings file that Session("gs_SettingPath") names.
    ''' </summary>
    Public Sub gp_cnGlobal(ByVal pOpen As Boolean)
        Dim cn As OleDbConnection = Session("cnGlobal")
        If pOpen = False Then
            If cn IsNot Nothing Then cn.Close()
            Exit Sub
        End If
        Dim ls_Path As String = Session("gs_SettingPath")
        Dim ls_Provider As String = UCase(ff_GetSettings("APPSETTINGS", "DataProvider", ls_Path))
        Session("gs_DataProvider") = ls_Provider
        Session("gs_ServerName") = ff_GetSettings("APPSETTINGS", "ServerName", ls_Path)
        Session("UseWinAuth") = ff_GetSettings("APPSETTINGS", "UseWinAuth", ls_Path)
        Session("gs_saUID") = ff_GetSettings("APPSETTINGS", "saUID", ls_Path)
        Session("gs_saPWD") = ff_GetSettings("APPSETTINGS", "saPWD", ls_Path)
        Dim ls_Connect As String
        If ls_Provider = "JET" Then
            ls_Connect = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ff_GetSettings("APPSETTINGS", "DBName", ls_Path)
        Else
            ls_Connect = "Provider=SQLOLEDB;Data Source=" & Session("gs_ServerName") & _
                         ";Initial Catalog=" & ff_GetSettings("APPSETTINGS", "InitialCatalog", ls_Path) & _
                         ";User ID=" & Session("gs_saUID") & ";Password=" & Session("gs_saPWD")
        End If
        If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then cn.Close()
        cn = New OleDbConnection(ls_Connect)
        cn.Open()
        Session("cnGlobal") = cn
    End Sub

    ''' <summary>The first column of the first row as text; "" when there is no row or it is NULL.</summary>
    Public Function gf_ExecuteQueryScalar(ByVal pSQL As String, ByVal pConnection As OleDbConnection) As String
        Using lcmd As New OleDbCommand(pSQL, pConnection)
            Return lcmd.ExecuteScalar() & ""
        End Using
    End Function

    ''' <summary>Runs an INSERT, UPDATE or DELETE and returns the number of rows it changed.</summary>
    Public Function gf_ExecuteQuery(ByVal pConnection As OleDbConnection, ByVal pSQL As String) As Integer
        Using lcmd As New OleDbCommand(pSQL, pConnection)
            Return lcmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' One page of the result (pPageSize rows from page pCurrentPage), or with GetAllRows the
    ''' first maxRecords rows. A size of 0 means every row. Nothing when the query fails.
    ''' </summary>
    Public Function gf_GetDataTable(ByVal pcnGlobal As OleDbConnection, ByVal SQL As String, Optional ByVal pCurrentPage As Short = 0, Optional ByVal pPageSize As Short = 0, Optional ByVal maxRecords As Integer = 0, Optional ByVal GetAllRows As Boolean = False) As DataTable
        Dim adaptor As New OleDb.OleDbDataAdapter(SQL, pcnGlobal)
        Dim ds As New DataSet()
        Dim datatable As New DataTable()
        Dim lStartRow As Int16 = CType(pCurrentPage * pPageSize, Int16)

        Try

            ds.EnforceConstraints = False
            If GetAllRows Then
                adaptor.Fill(ds, 0, maxRecords, "WS")
                datatable = ds.Tables("WS")
            Else
                adaptor.Fill(ds, lStartRow, pPageSize, "WS")
                datatable = ds.Tables("WS")
            End If
            Return datatable
        Catch ex As Exception
            Return Nothing
        Finally
            datatable.Dispose()
            ds.Dispose()
            adaptor.Dispose()
        End Try
    End Function

#End Region

#Region "Settings"

    ''' <summary>
    ''' A stored setting from BQSTable: the firm's, or with pIsUserSetting the given user's.
    ''' pDefault when none is stored.
    ''' </summary>
    Public Function gf_GetSettings(ByVal pConnection As OleDbConnection, ByVal pSettingName As String, ByVal pDefault As String, _
                                   Optional ByVal pIsUserSetting As Boolean = False, Optional ByVal pUserID As String = "") As String
        Using lcmd As New OleDbCommand("SELECT ParamValue FROM BQSTable WHERE ParamName = ? AND UserID = ?", pConnection)
            lcmd.Parameters.AddWithValue("?", pSettingName)
            lcmd.Parameters.AddWithValue("?", If(pIsUserSetting, pUserID & "", ""))
            Dim lo_Value As Object = lcmd.ExecuteScalar()
            If lo_Value Is Nothing OrElse IsDBNull(lo_Value) Then Return pDefault & ""
            Return lo_Value.ToString()
        End Using
    End Function

    ''' <summary>Stores a setting that gf_GetSettings reads, replacing any earlier value.</summary>
    Public Sub gf_WriteSettings(ByVal pConnection As OleDbConnection, ByVal pSettingName As String, ByVal pValue As String, _
                                ByVal pIsUserSetting As Boolean, ByVal pUserID As String)
        Dim ls_User As String = If(pIsUserSetting, pUserID & "", "")
        Using lcmd As New OleDbCommand("DELETE FROM BQSTable WHERE ParamName = ? AND UserID = ?", pConnection)
            lcmd.Parameters.AddWithValue("?", pSettingName)
            lcmd.Parameters.AddWithValue("?", ls_User)
            lcmd.ExecuteNonQuery()
        End Using
        Using lcmd As New OleDbCommand("INSERT INTO BQSTable (ParamName, ParamValue, UserID) VALUES (?, ?, ?)", pConnection)
            lcmd.Parameters.AddWithValue("?", pSettingName)
            lcmd.Parameters.AddWithValue("?", pValue & "")
            lcmd.Parameters.AddWithValue("?", ls_User)
            lcmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Text for the patch-update notice of the main page.</summary>
    Public Function gp_GetUpdates(ByVal pShow As Boolean) As String
        If pShow = False Then Return ""
        Return ff_GetSettings("APPSETTINGS", "UpdateMessage", Session("gs_SettingPath"))
    End Function

    ''' <summary>Company details and the web suite's firm settings, read at login.</summary>
    Public Sub gp_GetWebiSettings()
        Dim cn As OleDbConnection = Session("cnGlobal")
        Dim dt As DataTable = gf_GetDataTable(cn, "SELECT CoName, CoAddress, CoCity, CoState, CoZip, CoPhone, CoFax FROM Company")
        Dim ls_Fields() As String = {"CoName", "CoAddress", "CoCity", "CoState", "CoZip", "CoPhone", "CoFax"}
        For Each ls_Field As String In ls_Fields
            Session("gs_" & ls_Field) = If(dt.Rows.Count > 0, dt.Rows(0)(ls_Field) & "", "")
        Next
        Session("CoName") = Session("gs_CoName")
        Session("gs_ClosingDate") = gf_GetSettings(cn, "CLOSINGDATE", "")
        Session("TurnOffSaveUpdateMsgAlerts") = gf_GetSettings(cn, "TURNOFFSAVEUPDATEMSGALERTS", "0")
        Session("LastInvNum") = gf_GetSettings(cn, "LASTINVNUM", "0")
        Session("ExportFolder") = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "Export", Session.SessionID)
    End Sub

    ''' <summary>The number of decimal places that amounts are rounded to.</summary>
    Public Sub gp_SetDecFormat()
        Dim ls_Decimals As String = gf_GetSettings(Session("cnGlobal"), "NO_DECIMALS", "2")
        Session("No_Decimals") = CInt(ls_Decimals)
        Session("Decimal_Places") = CInt(ls_Decimals)
    End Sub

    ' Session key, CustomLabel table and the caption used when none is stored.
    Private ReadOnly CustomLabels(,) As String = { _
        {"gs_Project_CusLabels_0", "Project", "Project"}, {"gs_Employee_CusLabels_0", "Employee", "Employee"}, _
        {"VNDRCustonLabel", "Vendor", "Vendor"}, {"Client_CustomLabel", "Client", "Client"}, _
        {"EC_CustomLabel", "Expense Code", "Expense"}, {"Activity_CustomLabel", "Activity Code", "Activity"}, _
        {"PurchaseOrder_CustomLabel", "Purchase Order", "Purchase Order"}, {"Budget_CustomLabel", "Budget", "Budget"}, _
        {"Estimate_CustomLabel", "Estimate", "Estimate"}, {"ClientCon_CustomLabel", "Client Contact", "Client Contact"}, _
        {"CompanyCustomLabel", "Company", "Company"}, {"TECustomLabel", "Time Entry", "Time Entry"}, _
        {"ELCustomLabel", "Expense Log", "Expense Log"}, {"CMainServiceTax", "Service Tax", "Service Tax"}, _
        {"CMainExpenseTax", "Expense Tax", "Expense Tax"}}

    ''' <summary>
    ''' The firm's names for its records (CustomLabel rows whose cFieldName is 'Label'), and the
    ''' captions of the three time-entry flags.
    ''' </summary>
    Public Sub gp_GetCustomLabels()
        Dim cn As OleDbConnection = Session("cnGlobal")
        For li_Row As Integer = 0 To CustomLabels.GetLength(0) - 1
            Session(CustomLabels(li_Row, 0)) = fp_CustomCaption(cn, CustomLabels(li_Row, 1), "Label", CustomLabels(li_Row, 2))
        Next
        For li_Flag As Integer = 1 To 3
            Session("TECustomLabelFlag" & li_Flag) = fp_CustomCaption(cn, "Time Entry", "Flag" & li_Flag, "Flag" & li_Flag)
        Next
    End Sub

    ''' <summary>The firm's custom field of time entries, when it has one.</summary>
    Public Sub gp_GetCustomActivities()
        Dim ls_Caption As String = fp_CustomCaption(Session("cnGlobal"), "Time Entry", "CustomField1", "")
        Session("HasCustomField1") = If(ls_Caption = "", "False", "True")
        Session("LabelCustomField1") = ls_Caption
    End Sub

    Private Function fp_CustomCaption(ByVal cn As OleDbConnection, ByVal pTable As String, ByVal pField As String, ByVal pDefault As String) As String
        Using lcmd As New OleDbCommand("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = ? AND cFieldName = ?", cn)
            lcmd.Parameters.AddWithValue("?", pTable)
            lcmd.Parameters.AddWithValue("?", pField)
            Dim ls_Caption As String = lcmd.ExecuteScalar() & ""
            Return If(ls_Caption.Trim = "", pDefault, ls_Caption)
        End Using
    End Function

    ''' <summary>The culture's separators and patterns, for the pages' client scripts.</summary>
    Public Sub gp_SetCultureSessions()
        Dim lo_Culture As CultureInfo = CultureInfo.CurrentCulture
        Session("cultureSetting") = lo_Culture.Name
        Session("currencyDecimalSeparator") = lo_Culture.NumberFormat.CurrencyDecimalSeparator
        Session("CurrencySymbol") = lo_Culture.NumberFormat.CurrencySymbol
        Session("CurrencyGroupSeparator") = lo_Culture.NumberFormat.CurrencyGroupSeparator
    End Sub

    Public Sub gs_InitializeGlobilization()
        Dim lo_Dates As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
        Session("ShortDateTimePattern") = lo_Dates.ShortDatePattern & " " & lo_Dates.ShortTimePattern
    End Sub

    ''' <summary>A date as US text (MM/dd/yyyy, with the time when asked) for SQL literals.</summary>
    Public Function MakeUSDATE(ByVal pDate As Object, Optional ByVal pIncludeTime As Boolean = False) As String
        Return CDate(pDate).ToString(If(pIncludeTime, "MM/dd/yyyy HH:mm:ss", "MM/dd/yyyy"), CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "Login, licence and security"

    ''' <summary>
    ''' Asks the licensing library about the stored company and licence key (BQLicense) and
    ''' registration key (setting WS2009_REGKEY). False with pMessage set when either is refused.
    ''' </summary>
    Public Function gf_IsLicencedCopy(ByRef pMessage As String, ByRef pStatus As String) As Boolean
        Dim cn As OleDbConnection = Session("cnGlobal")
        Dim ls_Company As String = gf_ExecuteQueryScalar("SELECT CoName FROM Company", cn)
        Dim ls_LicKey As String
        Using lcmd As New OleDbCommand("SELECT LicKey FROM BQLicense WHERE ProductCode = ?", cn)
            lcmd.Parameters.AddWithValue("?", "WS09")
            ls_LicKey = lcmd.ExecuteScalar() & ""
        End Using
        Dim ls_RegKey As String = gf_GetSettings(cn, "WS2009_REGKEY", "")

        Session("InEvalMode") = False
        Session("EvalMessage") = ""
        If TimeLockRegLic.gf_CheckLicensing(cn, ls_Company, "WS09", gs_ProdName, "2009V100", ls_LicKey) <> 0 Then
            pMessage = "Status: This copy is not licensed (invalid License Key). Please enter valid License and Registration Keys."
            Return False
        End If
        If TimeLockRegLic.gf_IsRegKeyOK(ls_RegKey, ls_Company, "WS09E", "2009V100") = False Then
            pMessage = "Status: This copy is not registered (invalid Registration Key). Please enter valid License and Registration Keys."
            Return False
        End If
        Session("gvi_NumOfPaidWebUsers") = gvi_NumOfPaidUsers
        Session("gs_ProdFlavor") = gs_ProdFlavor
        Session("ProdCode") = gs_ProdCode
        Session("gs_ProdName") = gs_ProdName
        Return True
    End Function

    ''' <summary>True when the user is one of the web users (WebUsers).</summary>
    Public Function gf_IsWebUser(ByVal pUserID As String, ByRef pStatus As String) As Boolean
        Using lcmd As New OleDbCommand("SELECT COUNT(*) FROM WebUsers WHERE EmployeeID = ?", CType(Session("cnGlobal"), OleDbConnection))
            lcmd.Parameters.AddWithValue("?", pUserID)
            If CInt(lcmd.ExecuteScalar()) > 0 Then Return True
        End Using
        pStatus = "Status: " & pUserID & " is not a Web Suite user."
        Return False
    End Function

    ''' <summary>
    ''' True when the password matches the employee's (case counts). Puts the user ID, as stored,
    ''' in Session("gs_UserID").
    ''' </summary>
    Public Function gf_IsValidBQPassword(ByVal pUserID As String, ByVal pPassword As String, ByRef pStatus As String) As Boolean
        Dim dt As DataTable
        Using lcmd As New OleDbCommand("SELECT EmployeeID, EmpPassword FROM Employee WHERE EmployeeID = ?", CType(Session("cnGlobal"), OleDbConnection))
            lcmd.Parameters.AddWithValue("?", pUserID)
            Using lo_Adapter As New OleDbDataAdapter(lcmd)
                dt = New DataTable()
                lo_Adapter.Fill(dt)
            End Using
        End Using
        If dt.Rows.Count = 0 OrElse (dt.Rows(0)("EmpPassword") & "") <> pPassword Then
            pStatus = "Status: Invalid User ID or Password."
            Return False
        End If
        Session("gs_UserID") = dt.Rows(0)("EmployeeID") & ""
        Session("gs_UserPassword") = pPassword
        Return True
    End Function

    ' The main modules in the order of their flags in the ModuleID 0 security row.
    Private ReadOnly MainSecurityKeys() As String = {"TC", "EL", "TIMER", "SEARCH", "Find", "EMPLOYEE", "Vendor", "EC", "AC", _
        "PROJECT", "CLIENT", "CL", "Terms", "REPORTS", "BR", "IR", "MI", "PAYMENT", "BillingSchedule", "PROJECTCONTROL", _
        "BUDGET", "ESTIMATE", "SFS", "EFS", "PROJECTJOURNAL", "CHARTOFACCOUNTS", "PurchaseOrder", "ReceiveItems", _
        "VendorBill", "SYS_SETTINGS", "USER_SETTINGS", "SECURITY", "COMPANY", "LOGVIEWER"}

    ''' <summary>
    ''' Turns security on when the firm's SECURITYON setting says so, and gives every permission
    ''' its default (allowed), which the security readers then narrow.
    ''' </summary>
    Public Sub gp_SetSecuritySessionVariables()
        Session("gb_SecurityOn") = CBool(gf_GetSettings(Session("cnGlobal"), "SECURITYON", "0"))
        For Each ls_Key As String In MainSecurityKeys
            Session("MainSecurity_" & ls_Key) = True
        Next
        For Each ls_Key As String In New String() {"giAllowRead", "giCompanyReports", "giProjectReports", "AllowAddNew_Proj", _
                "AllowReadUpdateDeleteAll_Proj", "giProject_SkipEmployeeControl", "PCShowVendor", "giAllowMutipleTimer", _
                "giTimerAllowRun", "AllowRead_IR", "AllowEmailInvoices_IR", "AllowtoPrintPrevInvs_IR", _
                "giAllowSystemSettings", "giAllowUserSettings"}
            Session(ls_Key) = True
        Next
        Session("PCSecurity") = New Integer() {1, 1, 1, 1}
    End Sub

    ''' <summary>
    ''' The "|"-separated flags of a module's security row, from the first "|" on: the segment
    ''' before it holds the encoded user ID. "" when the user has no row for the module.
    ''' </summary>
    Public Function gf_GetSecuritySettings(ByVal pModuleID As Integer, ByVal pUserID As String, ByVal pConnection As OleDbConnection, ByVal pSkipID As Boolean) As String
        Dim ls_Settings As String
        Using lcmd As New OleDbCommand("SELECT Settings FROM SecurityTable WHERE ModuleID = ? AND EmployeeID = ?", pConnection)
            lcmd.Parameters.AddWithValue("?", pModuleID)
            lcmd.Parameters.AddWithValue("?", pUserID)
            ls_Settings = lcmd.ExecuteScalar() & ""
        End Using
        If pSkipID AndAlso ls_Settings.Contains("|") Then ls_Settings = ls_Settings.Substring(ls_Settings.IndexOf("|"c))
        Return ls_Settings
    End Function

    ' The flags of a module as a list: an empty or missing flag counts as allowed ("1").
    Private Function fp_SecurityFlags(ByVal pModuleID As Integer, ByVal pUserID As String, ByVal pCount As Integer) As Boolean()
        Dim ls_Parts() As String = gf_GetSecuritySettings(pModuleID, pUserID, Session("cnGlobal"), True).TrimStart("|"c).Split("|"c)
        Dim lb_Flags(pCount - 1) As Boolean
        For li_Flag As Integer = 0 To pCount - 1
            lb_Flags(li_Flag) = li_Flag >= ls_Parts.Length OrElse ls_Parts(li_Flag).Trim <> "0"
        Next
        Return lb_Flags
    End Function

    ''' <summary>Which main modules the user may open (ModuleID 0).</summary>
    Public Sub gp_GetMainSecurity(ByVal pUserID As String)
        Dim lb_Flags() As Boolean = fp_SecurityFlags(0, pUserID, MainSecurityKeys.Length)
        For li_Key As Integer = 0 To MainSecurityKeys.Length - 1
            Session("MainSecurity_" & MainSecurityKeys(li_Key)) = lb_Flags(li_Key)
        Next
    End Sub

    ''' <summary>The standard reports the user may run (ModuleID 17).</summary>
    Public Sub gp_GetStandardReportsSecurity(ByVal pUserID As String)
        Dim lb_Flags() As Boolean = fp_SecurityFlags(17, pUserID, 3)
        Session("giAllowRead") = lb_Flags(0)
        Session("giCompanyReports") = lb_Flags(1)
        Session("giProjectReports") = lb_Flags(2)
    End Sub

    ''' <summary>Project (ModuleID 16), timer (ModuleID 14) and invoice review (ModuleID 13) rights.</summary>
    Public Sub gp_getOtherUserSecurity(ByVal pUserID As String)
        Dim lb_Flags() As Boolean = fp_SecurityFlags(16, pUserID, 3)
        Session("AllowAddNew_Proj") = lb_Flags(0)
        Session("AllowReadUpdateDeleteAll_Proj") = lb_Flags(1)
        Session("giProject_SkipEmployeeControl") = lb_Flags(2)
        lb_Flags = fp_SecurityFlags(14, pUserID, 2)
        Session("giTimerAllowRun") = lb_Flags(0)
        Session("giAllowMutipleTimer") = lb_Flags(1)
        lb_Flags = fp_SecurityFlags(13, pUserID, 3)
        Session("AllowRead_IR") = lb_Flags(0)
        Session("AllowEmailInvoices_IR") = lb_Flags(1)
        Session("AllowtoPrintPrevInvs_IR") = lb_Flags(2)
    End Sub

    ''' <summary>Whether the user may change the system and the user settings (ModuleID 1).</summary>
    Public Function gf_GetSystemSettingUserSecurity(ByVal pUserID As String) As Boolean
        Dim lb_Flags() As Boolean = fp_SecurityFlags(1, pUserID, 2)
        Session("giAllowSystemSettings") = lb_Flags(0)
        Session("giAllowUserSettings") = lb_Flags(1)
        Return lb_Flags(0)
    End Function

#End Region

#Region "Logs"

    Private Function fp_LogFolder() As String
        Dim ls_Folder As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "Logs")
        Directory.CreateDirectory(ls_Folder)
        Return ls_Folder
    End Function

    ''' <summary>
    ''' Records a user's LOGON or LOGOFF in the user log. False, with the reason in
    ''' Session("gsMessage"), when it cannot be written.
    ''' </summary>
    Public Function gf_UserLog(ByVal pUserID As Object, ByVal pAction As String) As Boolean
        Try
            File.AppendAllText(Path.Combine(fp_LogFolder(), "UserLog.txt"), _
                String.Join(vbTab, Now.ToString("s"), pUserID & "", pAction, Session("gs_ClientIPAddress") & "") & vbCrLf)
            Return True
        Catch ex As Exception
            Session("gsMessage") = "Status: The user log could not be written. " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Appends an entry to the event log file.</summary>
    Public Sub WriteToEventLogFile(ByVal pUserID As String, ByVal pModule As String, ByVal pAction As String, ByVal pDetail As String)
        File.AppendAllText(Path.Combine(fp_LogFolder(), "EventLog.txt"), _
            String.Join(vbTab, Now.ToString("s"), pUserID, pModule, pAction, pDetail) & vbCrLf)
    End Sub

#End Region

End Module
