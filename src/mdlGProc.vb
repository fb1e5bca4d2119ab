Imports System.Data.OleDb
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web.SessionState
Imports System.Web.UI.WebControls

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

#Region "Constants and globals"

    Public Const gc_EmptyString As String = ""

    ''' <summary>The number format of amounts, with the decimal places the firm keeps (gp_SetDecFormat).</summary>
    Public gs_NumberFormat As String = "#,##0.00"

#End Region

#Region "SQL text"

    ''' <summary>User text made safe inside a quoted SQL literal: trimmed, each ' doubled.</summary>
    Public Function gf_CleanString(ByVal pText As String) As String
        Return (pText & "").Trim.Replace("'", "''")
    End Function

    ''' <summary>The value for a DataRow column: DBNull for an empty text, else the text.</summary>
    Public Function gf_ValidateConstraints(ByVal pValue As Object, ByVal pValueType As String) As Object
        If pValue Is Nothing OrElse IsDBNull(pValue) OrElse (pValueType = "String" AndAlso CStr(pValue).Trim = "") Then Return DBNull.Value
        Return pValue
    End Function

    ' A value as an SQL literal: a GUID in the provider's form, a number as it is, text quoted
    ' (the caller has doubled its quotes); an empty value is NULL.
    Private Function fp_SQLLiteral(ByVal pValue As Object, ByVal pValueType As String, ByVal pProvider As String) As String
        Dim ls_Value As String = pValue & ""
        If ls_Value.Trim = "" Then Return "NULL"
        Select Case pValueType
            Case "GUID"
                ls_Value = ls_Value.Trim("{"c, "}"c)
                Return If(UCase(pProvider) = "JET", "{guid {" & ls_Value & "}}", "'{" & ls_Value & "}'")
            Case "Number"
                Return ls_Value
            Case Else
                Return "'" & ls_Value & "'"
        End Select
    End Function

    ''' <summary>One assignment of an UPDATE's SET list, e.g. EmpCity = 'Paris'.</summary>
    Public Function gf_AppendSQLUpdateString(ByVal pFieldName As String, ByVal pValue As Object, ByVal pValueType As String, ByVal pProvider As String) As String
        Return pFieldName & " = " & fp_SQLLiteral(pValue, pValueType, pProvider)
    End Function

    ''' <summary>One literal of an INSERT's VALUES list.</summary>
    Public Function gf_AppendSQLInsertString(ByVal pValue As String, ByVal pValueType As String, ByVal pProvider As String) As String
        Return fp_SQLLiteral(pValue, pValueType, pProvider)
    End Function

    ''' <summary>Every row of the result.</summary>
    Public Function gf_GetDataTable2(ByVal pConnection As OleDbConnection, ByVal pSQL As String) As DataTable
        Return gf_GetDataTable(pConnection, pSQL)
    End Function

    ''' <summary>
    ''' Deletes the rows of pTable whose pKeyField is pKeyValue (a GUID when pKeyType is "GUID").
    ''' 0 when a row was deleted, 1 when none had that key, -1 when the delete failed.
    ''' </summary>
    Public Function gf_DeleteRecord(ByVal pKeyValue As String, ByVal pKeyType As String, ByVal pKeyField As String, ByVal pTable As String, _
                                    ByVal pProvider As String, ByVal pConnection As OleDbConnection) As Short
        Try
            Dim ls_Type As String = If(pKeyType = "GUID", "GUID", "String")
            Dim ls_Value As String = If(pKeyType = "GUID", pKeyValue, gf_CleanString(pKeyValue))
            Dim li_Rows As Integer = gf_ExecuteQuery(pConnection, "DELETE FROM " & pTable & " WHERE " & pKeyField & " = " & fp_SQLLiteral(ls_Value, ls_Type, pProvider))
            Return If(li_Rows > 0, 0S, 1S)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function gf_DeleteRecord(ByVal pKeyValue As String, ByVal pKeyField As String, ByVal pTable As String, _
                                    ByVal pProvider As String, ByVal pConnection As OleDbConnection) As Short
        Return gf_DeleteRecord(pKeyValue, "String", pKeyField, pTable, pProvider, pConnection)
    End Function

    ''' <summary>
    ''' Adds a new or cloned project or employee to groups: to pGroupID when one is given, else a
    ''' clone "X:n" joins the groups of "X".
    ''' </summary>
    Public Sub gp_UpdateGroupTables(ByVal pConnection As OleDbConnection, ByVal pItemID As String, ByVal pItemType As String, _
                                    ByVal pProvider As String, ByVal pGroupID As String)
        Dim lb_Project As Boolean = (pItemType = "Project")
        Dim ls_Table As String = If(lb_Project, "ProjectGroupDetail", "EmployeeGroupDetail")
        Dim ls_Key As String = If(lb_Project, "PGID", "EGID")
        Dim ls_Field As String = If(lb_Project, "ProjectID", "EmployeeID")
        Dim lo_Groups As New List(Of String)
        If pGroupID <> "" Then
            lo_Groups.Add(pGroupID)
        ElseIf pItemID.Contains(":") Then
            Using lcmd As New OleDbCommand("SELECT " & ls_Key & " FROM " & ls_Table & " WHERE " & ls_Field & " = ?", pConnection)
                lcmd.Parameters.AddWithValue("?", pItemID.Substring(0, pItemID.LastIndexOf(":"c)))
                Using lo_Reader As OleDbDataReader = lcmd.ExecuteReader()
                    While lo_Reader.Read()
                        lo_Groups.Add(lo_Reader(0) & "")
                    End While
                End Using
            End Using
        End If
        For Each ls_Group As String In lo_Groups
            Using lcmd As New OleDbCommand("INSERT INTO " & ls_Table & " (" & ls_Key & ", " & ls_Field & If(lb_Project, ") VALUES (?, ?)", ", EGDetailID) VALUES (?, ?, ?)"), pConnection)
                lcmd.Parameters.AddWithValue("?", ls_Group)
                lcmd.Parameters.AddWithValue("?", pItemID)
                If Not lb_Project Then lcmd.Parameters.AddWithValue("?", Guid.NewGuid().ToString())
                lcmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>An error caught by a page or the lookup engine: logged, and shown on the page being served.</summary>
    Public Sub gp_ExceptionHandler(ByVal ex As Exception)
        Try
            WriteToEventLogFile(Session("gs_UserID") & "", "Error", ex.GetType().Name, ex.Message)
        Catch
        End Try
        If HttpContext.Current IsNot Nothing Then
            HttpContext.Current.Response.Write("<div class=""basix"">" & HttpUtility.HtmlEncode(ex.Message) & "</div>")
        End If
    End Sub

#End Region

#Region "Invoice numbers"

    ' An invoice number is prefix{digits}postfix, e.g. INV{00045}-A: the digits inside the braces
    ' count and keep their width.
    Private Function fp_StepInvoiceNumber(ByVal pNumber As String, ByVal pStep As Integer) As String
        Dim li_Open As Integer = pNumber.IndexOf("{"c)
        Dim li_Close As Integer = pNumber.IndexOf("}"c)
        Dim ls_Digits As String = pNumber.Substring(li_Open + 1, li_Close - li_Open - 1)
        Dim ll_Number As Long = If(ls_Digits = "", 0, CLng(ls_Digits)) + pStep
        Return pNumber.Substring(0, li_Open) & "{" & ll_Number.ToString().PadLeft(ls_Digits.Length, "0"c) & "}" & pNumber.Substring(li_Close + 1)
    End Function

    ''' <summary>
    ''' The invoice number after pCurrent. "INV_NEXT" only proposes it (braces kept); "DRAFT"
    ''' gives it without braces for a draft; "INV" takes it as the firm's last number, or with
    ''' pStepBack gives the last number back (after the last invoice was reversed).
    ''' </summary>
    Public Function gf_AutoIncrement(ByVal pSession As HttpSessionState, ByVal pCurrent As String, ByVal pSessionKey As String, _
                                     ByVal pStepBack As Boolean, ByVal pKind As String) As String
        Dim ls_Number As String = fp_StepInvoiceNumber(pCurrent & "", If(pStepBack, -1, 1))
        Select Case pKind
            Case "DRAFT"
                Return ls_Number.Replace("{", "").Replace("}", "")
            Case "INV"
                gp_UpdateInvoiceNum(pSession, pKind, ls_Number)
        End Select
        Return ls_Number
    End Function

    ''' <summary>Stores the firm's last invoice number (setting LASTINVNUM and Session("LastInvNum")).</summary>
    Public Sub gp_UpdateInvoiceNum(ByVal pSession As HttpSessionState, ByVal pKind As String, ByVal pInvoiceNumber As String)
        pSession("LastInvNum") = pInvoiceNumber
        gf_WriteSettings(pSession("cnGlobal"), "LASTINVNUM", pInvoiceNumber, False, "")
    End Sub

#End Region

#Region "Dates, numbers and text"

    Private Function fp_MonthNumber(ByVal pMonth As Object) As Integer
        Dim ls_Month As String = (pMonth & "").Trim
        If IsNumeric(ls_Month) Then Return CInt(ls_Month)
        Dim lo_Dates As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
        For li_Month As Integer = 0 To 11
            If String.Equals(lo_Dates.AbbreviatedMonthNames(li_Month), ls_Month, StringComparison.CurrentCultureIgnoreCase) OrElse _
               String.Equals(lo_Dates.MonthNames(li_Month), ls_Month, StringComparison.CurrentCultureIgnoreCase) Then Return li_Month + 1
        Next
        Return 0
    End Function

    ''' <summary>
    ''' A date as text in the culture's short-date order from its day, month (number or name) and
    ''' year. The date is not checked: 31 February fails where the text is read as a date.
    ''' </summary>
    Public Function gf_ConvertDateToString(ByVal pDay As Object, ByVal pMonth As Object, ByVal pYear As Object) As String
        Dim lo_Dates As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
        Dim ls_Pattern As String = lo_Dates.ShortDatePattern
        Dim lo_Parts As New SortedList(Of Integer, String)
        lo_Parts.Add(ls_Pattern.IndexOf("d"c), CInt(pDay).ToString())
        lo_Parts.Add(ls_Pattern.IndexOf("M"c), fp_MonthNumber(pMonth).ToString())
        lo_Parts.Add(ls_Pattern.IndexOf("y"c), CInt(pYear).ToString())
        Return String.Join(lo_Dates.DateSeparator, lo_Parts.Values)
    End Function

    ''' <summary>The abbreviated name of a month number in the current culture.</summary>
    Public Function gf_ConvertMonthNumberToName(ByVal pMonth As Object) As String
        Return CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedMonthNames(CInt(pMonth) - 1)
    End Function

    ''' <summary>A day name (current culture or English) as Weekday numbers it: 1 Sunday to 7 Saturday.</summary>
    Public Function gf_ConvertWeekDayToNumber(ByVal pDayName As Object) As Integer
        Dim ls_Day As String = (pDayName & "").Trim
        For li_Day As Integer = 0 To 6
            If String.Equals(CultureInfo.CurrentCulture.DateTimeFormat.DayNames(li_Day), ls_Day, StringComparison.CurrentCultureIgnoreCase) OrElse _
               String.Equals(CultureInfo.InvariantCulture.DateTimeFormat.DayNames(li_Day), ls_Day, StringComparison.OrdinalIgnoreCase) Then Return li_Day + 1
        Next
        Return 1
    End Function

    ''' <summary>A date as ISO text (yyyy-MM-dd HH:mm:ss), which the caller quotes.</summary>
    Public Function gf_ConvertDateToISOFormat(ByVal pDate As Date) As String
        Return pDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A date as its OLE Automation day number (days since 30 December 1899).</summary>
    Public Function gf_GetDecimalDate(ByVal pDate As Date) As String
        Return pDate.ToOADate().ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The first and last day of a named period (Today, Yesterday, This/Last Week, This/Last
    ''' Month, This/Last Year, in any case); weeks begin on Session("FirstDayOfWeek"), else on
    ''' Sunday. Any other name ("All Dates") gives the whole range of dates.
    ''' </summary>
    Public Sub gp_selStaticDate(ByVal pPeriod As String, ByRef pFromDate As Date, ByRef pToDate As Date)
        Dim ld_Today As Date = Date.Today
        Dim li_FirstDay As Integer = 1
        If HttpContext.Current IsNot Nothing AndAlso IsNumeric(Session("FirstDayOfWeek")) Then li_FirstDay = CInt(Session("FirstDayOfWeek"))
        Dim ld_WeekStart As Date = ld_Today.AddDays(-((Weekday(ld_Today) - li_FirstDay + 7) Mod 7))
        Dim ld_MonthStart As New Date(ld_Today.Year, ld_Today.Month, 1)
        Select Case UCase(pPeriod & "").Trim
            Case "TODAY"
                pFromDate = ld_Today : pToDate = ld_Today
            Case "YESTERDAY"
                pFromDate = ld_Today.AddDays(-1) : pToDate = pFromDate
            Case "THIS WEEK"
                pFromDate = ld_WeekStart : pToDate = ld_WeekStart.AddDays(6)
            Case "LAST WEEK"
                pFromDate = ld_WeekStart.AddDays(-7) : pToDate = ld_WeekStart.AddDays(-1)
            Case "THIS MONTH"
                pFromDate = ld_MonthStart : pToDate = ld_MonthStart.AddMonths(1).AddDays(-1)
            Case "LAST MONTH"
                pFromDate = ld_MonthStart.AddMonths(-1) : pToDate = ld_MonthStart.AddDays(-1)
            Case "THIS YEAR"
                pFromDate = New Date(ld_Today.Year, 1, 1) : pToDate = New Date(ld_Today.Year, 12, 31)
            Case "LAST YEAR"
                pFromDate = New Date(ld_Today.Year - 1, 1, 1) : pToDate = New Date(ld_Today.Year - 1, 12, 31)
            Case Else
                pFromDate = New Date(1900, 1, 1) : pToDate = New Date(2099, 12, 31)
        End Select
    End Sub

    ''' <summary>
    ''' A number in US form (decimal point) as text in the current culture's form. Blank or other
    ''' text comes back as it is, for the caller to test (a blank percent complete means none given).
    ''' </summary>
    Public Function gf_ConvertUSNumToGlobalDecimal(ByVal pUSNumber As Object) As String
        Dim ls_Number As String = (pUSNumber & "").Trim
        Dim ld_Number As Decimal
        If Not Decimal.TryParse(ls_Number, NumberStyles.Any, CultureInfo.InvariantCulture, ld_Number) Then Return ls_Number
        Return ld_Number.ToString(CultureInfo.CurrentCulture)
    End Function

    ''' <summary>A number, or number text in the current culture's form, as US text for SQL.</summary>
    Public Function gf_ConvertNumToUSDecimal(ByVal pValue As Object) As String
        If pValue Is Nothing OrElse IsDBNull(pValue) OrElse (pValue & "").Trim = "" Then Return "0"
        If TypeOf pValue Is String Then
            Return Decimal.Parse(CStr(pValue), NumberStyles.Any, CultureInfo.CurrentCulture).ToString(CultureInfo.InvariantCulture)
        End If
        Return Convert.ToDecimal(pValue).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A phone number, fax or zip code without its formatting: letters and digits only.</summary>
    Public Function gf_CleanPhoneNumber(ByVal pText As String) As String
        Return Regex.Replace(pText & "", "[^\p{L}\p{N}]", "")
    End Function

    ''' <summary>A memo stored as RTF, as plain text; plain text comes back as it is.</summary>
    Public Function CRTF2Text(ByVal pText As Object) As String
        Dim ls_Text As String = pText & ""
        If Not ls_Text.TrimStart().StartsWith("{\rtf") Then Return ls_Text
        ' Groups that hold no text (font and colour tables, styles, pictures) go whole.
        ls_Text = Regex.Replace(ls_Text, "\{\\(\*|fonttbl|colortbl|stylesheet|info|pict)([^{}]|\{[^{}]*\})*\}", "")
        ls_Text = Regex.Replace(ls_Text, "\\par[d]?\b ?", vbCrLf)
        ls_Text = Regex.Replace(ls_Text, "\\'([0-9a-fA-F]{2})", Function(m) ChrW(Convert.ToInt32(m.Groups(1).Value, 16)).ToString())
        ls_Text = Regex.Replace(ls_Text, "\\([{}\\])|\\[a-zA-Z]+-?\d* ?|[{}]", "$1")
        Return ls_Text.Trim()
    End Function

#End Region

#Region "Page helpers"

    ''' <summary>
    ''' Shows the day list before the month list where the culture's short dates begin with the
    ''' day (e.g. dd/MM/yyyy), and after it otherwise, by ordering them in the browser.
    ''' </summary>
    Public Sub gp_SetDDmonthDDdayLocation(ByVal ddMonth As DropDownList, ByVal ddDay As DropDownList)
        Dim ls_Pattern As String = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        Dim lb_DayFirst As Boolean = ls_Pattern.IndexOf("d"c) < ls_Pattern.IndexOf("M"c)
        Dim ls_First As String = If(lb_DayFirst, ddDay.ClientID, ddMonth.ClientID)
        Dim ls_Second As String = If(lb_DayFirst, ddMonth.ClientID, ddDay.ClientID)
        ddMonth.Page.ClientScript.RegisterStartupScript(GetType(mdlGProc), "DayMonthOrder" & ddMonth.ClientID, _
            "(function(){var a=document.getElementById('" & ls_First & "'),b=document.getElementById('" & ls_Second & "');" & _
            "if(a&&b&&a.parentNode===b.parentNode)b.parentNode.insertBefore(a,b);})();", True)
    End Sub

    ''' <summary>Gives the page's client script the session ID and the data provider.</summary>
    Public Sub gp_AddGlobalClientVar(ByVal pPage As Page)
        pPage.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "GlobalClientVar", _
            "var gs_SessionID = '" & HttpUtility.JavaScriptStringEncode(Session.SessionID) & "'; var gs_DataProvider = '" & _
            HttpUtility.JavaScriptStringEncode(Session("gs_DataProvider") & "") & "';", True)
    End Sub

    Public Sub BindGrid(ByVal pGrid As DataGrid, ByVal pTable As DataTable)
        pGrid.DataSource = pTable
        pGrid.DataBind()
    End Sub

    Public Sub gp_SetCSSGrid(ByVal pGrid As DataGrid)
        ' As an attribute: Mono fails to read back the view state of a grid whose CssClass was set.
        pGrid.Attributes("class") = "basix"
        pGrid.HeaderStyle.CssClass = "header"
    End Sub

    ''' <summary>Selects pValue in the list, adding it first when the list lacks it.</summary>
    Public Sub gf_HandleMissingComboItem(ByVal pCombo As DropDownList, ByVal pValue As String)
        If pCombo.Items.FindByValue(pValue) Is Nothing Then pCombo.Items.Add(pValue)
        pCombo.SelectedValue = pValue
    End Sub

    ''' <summary>Fills both lists with the times of a day, every pIncrement minutes (15 by default).</summary>
    Public Sub PopulateStartTimeAndEndTimeCombos(ByVal ddStart As DropDownList, ByVal ddStop As DropDownList, ByVal pIncrement As Object, ByVal pClear As Boolean)
        Dim li_Step As Integer = If(IsNumeric(pIncrement) AndAlso CInt(pIncrement) > 0, CInt(pIncrement), 15)
        For Each lo_List As DropDownList In New DropDownList() {ddStart, ddStop}
            If pClear Then lo_List.Items.Clear()
            For li_Minute As Integer = 0 To 24 * 60 - 1 Step li_Step
                lo_List.Items.Add(Date.Today.AddMinutes(li_Minute).ToShortTimeString())
            Next
        Next
    End Sub

    ''' <summary>Opens the filter page of a list (Employee, Project, Activity, Expense, Client) for a box.</summary>
    Public Sub gp_OpenFilterWindow(ByVal pFilterType As String, ByVal pPage As Page, ByVal pTargetControlID As String)
        Dim ls_Page As String = If(pFilterType = "Project", "FilterPageProjectBI", "FilterPage" & pFilterType)
        pPage.ClientScript.RegisterStartupScript(pPage.GetType(), "OpenFilter", _
            "window.open('../" & ls_Page & ".aspx?txtBx=" & HttpUtility.JavaScriptStringEncode(pTargetControlID) & "','Filter','status=1,resizable=1,scrollbars=1,width=600,height=500');", True)
    End Sub

    ''' <summary>Hides the grid's columns that the user chose to hide (user setting key_Columns: "|"-separated indexes).</summary>
    Public Sub gp_SetColumnChooserSettings(ByVal pGrid As DataGrid, ByVal pSession As HttpSessionState, ByVal pGridKey As String)
        Dim ls_Hidden As String = gf_GetSettings(pSession("cnGlobal"), pGridKey & "_Columns", "", True, pSession("gs_UserID") & "")
        For Each ls_Index As String In ls_Hidden.Split("|"c)
            If IsNumeric(ls_Index) AndAlso CInt(ls_Index) < pGrid.Columns.Count Then pGrid.Columns(CInt(ls_Index)).Visible = False
        Next
    End Sub

    ''' <summary>Opens the column chooser (ColumnChooser.aspx) on the grid's columns with these "|"-separated headers, as "index:header" pairs.</summary>
    Public Sub gp_OpenColumnChooser(ByVal pGrid As DataGrid, ByVal pSession As HttpSessionState, ByVal pPage As Page, ByVal pGridKey As String, ByVal pHeaders As String)
        Dim lo_Columns As New List(Of String)
        For li_Column As Integer = 0 To pGrid.Columns.Count - 1
            If Array.IndexOf(pHeaders.Split("|"c), pGrid.Columns(li_Column).HeaderText) >= 0 Then lo_Columns.Add(li_Column & ":" & pGrid.Columns(li_Column).HeaderText)
        Next
        pPage.ClientScript.RegisterStartupScript(pPage.GetType(), "OpenColumnChooser", _
            "window.open('../ColumnChooser.aspx?Grid=" & HttpUtility.UrlEncode(pGridKey) & "&Columns=" & HttpUtility.UrlEncode(String.Join("|", lo_Columns)) & _
            "','ColumnChooser','status=1,resizable=1,width=400,height=400');", True)
    End Sub

    ''' <summary>An error message as an HTML box.</summary>
    Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String, Optional ByVal pTitle As String = "", Optional ByVal pDetail As String = "") As String
        Return "<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground"">" & _
               "<tr bgcolor=""#eeeeee""><td class=""header"">" & If(pTitle = "", "Page Error", pTitle) & "</td></tr>" & _
               "<tr bgcolor=""#ffffff""><td class=""basix"">" & pErrMessage & If(pDetail = "", "", "<br>" & pDetail) & "</td></tr></table>"
    End Function

    ''' <summary>The input mask of a field from CustomLabel, or "".</summary>
    Public Function gf_chkMask(ByVal pTableName As String, ByVal pFieldName As String) As String
        Using lcmd As New OleDbCommand("SELECT cFieldMask FROM CustomLabel WHERE cTableName = ? AND cFieldName = ?", CType(Session("cnGlobal"), OleDbConnection))
            lcmd.Parameters.AddWithValue("?", pTableName)
            lcmd.Parameters.AddWithValue("?", pFieldName)
            Return lcmd.ExecuteScalar() & ""
        End Using
    End Function

    ''' <summary>Fits the box to its mask (its length, shown as a hint); False when there is no mask.</summary>
    Public Function gf_SetMaskAttributes(ByVal pBox As TextBox, ByVal pMask As Object) As Boolean
        Dim ls_Mask As String = pMask & ""
        If ls_Mask.Trim = "" Then Return False
        pBox.MaxLength = ls_Mask.Length
        pBox.Attributes("placeholder") = ls_Mask
        Return True
    End Function

#End Region

#Region "Security encoding"

    ''' <summary>The reversible encoding of the user ID that leads a security row (Base64 of its UTF-8 text).</summary>
    Public Function DoEncrypt(ByVal pPlain As String) As String
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(pPlain & ""))
    End Function

    Public Function DoDecrypt(ByVal pCipher As String) As String
        Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(pCipher & ""))
    End Function

    ''' <summary>
    ''' A new security row for a module: the encoded user ID, then one flag per permission, all
    ''' allowed ("1") for level "H" and all denied ("0") otherwise.
    ''' </summary>
    Public Function gf_getDefaultSecuritySettings(ByVal pEncryptedUserID As Object, ByVal pLevel As String, ByVal pModuleID As Integer) As String
        Dim li_Flags As Integer = If(pModuleID = 0, MainSecurityKeys.Length, 28)
        Return pEncryptedUserID & "|" & String.Join("|", Enumerable.Repeat(If(pLevel = "H", "1", "0"), li_Flags)) & "|"
    End Function

#End Region

#Region "Business rules"

    ''' <summary>
    ''' The control limit of an employee on a project for an activity (hours) or, with pMode -1,
    ''' an expense (units), from EmployeeProjectControl, and what the employee has recorded
    ''' against it so far, leaving out the entry pCurrentEntryID. pHasControl says whether a limit
    ''' is set.
    ''' </summary>
    Public Sub gp_CheckControlHoursUnits(ByVal pSession As HttpSessionState, ByVal pProjectID As String, ByVal pEmployeeID As String, ByVal pItemID As String, _
                                         ByVal pMode As Integer, ByRef pRecorded As Double, ByRef pControlValue As Double, ByRef pHasControl As Boolean, _
                                         ByVal pCurrentEntryID As String)
        Dim cn As OleDbConnection = pSession("cnGlobal")
        Dim lb_Expense As Boolean = (pMode = -1)
        Dim ls_Current As String = (pCurrentEntryID & "").Trim("{"c, "}"c, " "c)
        If ls_Current = "" Then ls_Current = Guid.Empty.ToString()
        Dim ls_Limit As String
        Using lcmd As New OleDbCommand("SELECT " & If(lb_Expense, "ControlUnits", "ControlHours") & " FROM EmployeeProjectControl WHERE EmployeeID = ? AND ProjectID = ? AND " & _
                                       If(lb_Expense, "ExpID", "ActivityID") & " = ?", cn)
            lcmd.Parameters.AddWithValue("?", pEmployeeID)
            lcmd.Parameters.AddWithValue("?", pProjectID)
            lcmd.Parameters.AddWithValue("?", pItemID)
            ls_Limit = lcmd.ExecuteScalar() & ""
        End Using
        pHasControl = (ls_Limit <> "")
        pControlValue = If(pHasControl, CDbl(ls_Limit), 0)
        Dim ls_SQL As String = If(lb_Expense, _
            "SELECT SUM(ELUnits) FROM ExpenseLog WHERE EmployeeID = ? AND ProjectID = ? AND ExpID = ? AND ELID <> ?", _
            "SELECT SUM(TEHours) FROM TimeEntry WHERE EmployeeID = ? AND ProjectID = ? AND ActivityID = ? AND TEID <> ?")
        Using lcmd As New OleDbCommand(ls_SQL, cn)
            lcmd.Parameters.AddWithValue("?", pEmployeeID)
            lcmd.Parameters.AddWithValue("?", pProjectID)
            lcmd.Parameters.AddWithValue("?", pItemID)
            lcmd.Parameters.AddWithValue("?", ls_Current)
            Dim ls_Sum As String = lcmd.ExecuteScalar() & ""
            pRecorded = If(ls_Sum = "", 0, CDbl(ls_Sum))
        End Using
    End Sub

    ''' <summary>
    ''' What a project has spent of its contract: labor (hours times bill rate) and, when expenses
    ''' are part of the contract, expense cost, without extra work; the extra work apart. With
    ''' pBillableOnly only billable entries count.
    ''' </summary>
    Public Sub gp_ContractAmountSpent(ByVal pProjectID As String, ByVal pBillableOnly As Boolean, ByVal pExpPartOfContract As Boolean, _
                                      ByRef pAmountSpent As Double, ByRef pExtrasSpent As Double)
        Dim cn As OleDbConnection = Session("cnGlobal")
        Dim ls_Labor As String = "SELECT SUM(CASE WHEN TEXtraWork = 0 THEN TEHours * TEBillRate ELSE 0 END), " & _
                                 "SUM(CASE WHEN TEXtraWork <> 0 THEN TEHours * TEBillRate ELSE 0 END) FROM TimeEntry WHERE ProjectID = ?" & _
                                 If(pBillableOnly, " AND TEBill = -1", "")
        Dim ls_Expense As String = "SELECT SUM(CASE WHEN ELXtra = 0 THEN ELCost * ELUnits ELSE 0 END), " & _
                                   "SUM(CASE WHEN ELXtra <> 0 THEN ELCost * ELUnits ELSE 0 END) FROM ExpenseLog WHERE ProjectID = ?" & _
                                   If(pBillableOnly, " AND ELBillable = -1", "")
        pAmountSpent = 0
        pExtrasSpent = 0
        For Each ls_SQL As String In If(pExpPartOfContract, New String() {ls_Labor, ls_Expense}, New String() {ls_Labor})
            Using lcmd As New OleDbCommand(ls_SQL, cn)
                lcmd.Parameters.AddWithValue("?", pProjectID)
                Using lo_Reader As OleDbDataReader = lcmd.ExecuteReader()
                    lo_Reader.Read()
                    If Not IsDBNull(lo_Reader(0)) Then pAmountSpent += CDbl(lo_Reader(0))
                    If Not IsDBNull(lo_Reader(1)) Then pExtrasSpent += CDbl(lo_Reader(1))
                End Using
            End Using
        Next
    End Sub

    ''' <summary>
    ''' True when the project's rules stop or flag an expense: Prevent TE/EL is on
    ''' (Session("PreventEL")), or the entry takes the contract's spending (expenses being part of
    ''' it) over the contract amount (Session("IsContractAmtOver"), and Session("ELStopAtLimit")
    ''' when the project stops at its limit). pLockMessage says why.
    ''' </summary>
    Public Function gf_CheckLockContractAmount(ByVal pSession As HttpSessionState, ByVal pProjectID As String, ByVal pConnection As OleDbConnection, _
                                               ByVal pEntryAmount As Double, ByVal pOriginalAmount As Object, ByVal pBillable As Short, _
                                               ByRef pLockMessage As String, ByVal pFSExpID As String) As Boolean
        Dim dt As DataTable
        Using lcmd As New OleDbCommand("SELECT ProjectConAmt, StopatLimit, PreventTEEL, ExpPartofContract FROM Project WHERE ProjectID = ?", pConnection)
            lcmd.Parameters.AddWithValue("?", pProjectID)
            dt = New DataTable()
            Using lo_Adapter As New OleDbDataAdapter(lcmd)
                lo_Adapter.Fill(dt)
            End Using
        End Using
        If dt.Rows.Count = 0 Then Return False
        Dim dr As DataRow = dt.Rows(0)
        If (dr("PreventTEEL") & "") = "-1" Then
            pSession("PreventEL") = True
            pLockMessage = "You cannot record entries, because Prevent TE/EL rule is set ON for the selected project."
            Return True
        End If
        Dim ld_Contract As Double = If(IsDBNull(dr("ProjectConAmt")), 0, CDbl(dr("ProjectConAmt")))
        If ld_Contract = 0 OrElse (dr("ExpPartofContract") & "") = "0" OrElse IsDBNull(dr("ExpPartofContract")) Then Return False
        Dim ld_Spent, ld_Extras As Double
        gp_ContractAmountSpent(pProjectID, False, True, ld_Spent, ld_Extras)
        ld_Spent = ld_Spent + pEntryAmount - If(IsNumeric(pOriginalAmount), CDbl(pOriginalAmount), 0)
        If ld_Spent <= ld_Contract Then Return False
        pSession("IsContractAmtOver") = True
        pSession("ELStopAtLimit") = Not ((dr("StopatLimit") & "") = "0" OrElse IsDBNull(dr("StopatLimit")))
        pLockMessage = "This entry brings the amount spent on " & pProjectID & " to " & ld_Spent.ToString("0.00") & _
                       ", over its contract amount of " & ld_Contract.ToString("0.00") & "."
        Return True
    End Function

#End Region

#Region "Reports"

    ''' <summary>
    ''' Opens the report viewer (WebiReports/Report_View.aspx) in a window for the report named
    ''' pTitle in ReportList, found under the Reports folder. "BR" and "IR" are the bill and
    ''' invoice reviews, whose files the viewer picks itself. With pUseSelection the report keeps
    ''' only the records of Session("ls_SelFormula").
    ''' </summary>
    Public Sub gp_OpenReport(ByVal pTitle As String, ByVal pSession As HttpSessionState, ByVal pPage As Page, ByVal pUseSelection As Boolean, ByVal pExport As Boolean)
        If pTitle = "BR" OrElse pTitle = "IR" Then
            pSession("Report_Name") = pTitle
        Else
            Dim ls_File As String
            Using lcmd As New OleDbCommand("SELECT ReportFileName FROM ReportList WHERE ReportName = ?", CType(pSession("cnGlobal"), OleDbConnection))
                lcmd.Parameters.AddWithValue("?", pTitle)
                ls_File = lcmd.ExecuteScalar() & ""
            End Using
            ' The path is written with backslashes, as the viewer takes it apart by them.
            Dim ls_Reports As String = Path.Combine(HttpRuntime.AppDomainAppPath, "Reports")
            Dim ls_Found() As String = If(ls_File = "", New String() {}, Directory.GetFiles(ls_Reports, ls_File, SearchOption.AllDirectories))
            pSession("Report_Name") = HttpRuntime.AppDomainAppPath.TrimEnd("/"c, "\"c) & "\Reports\" & _
                If(ls_Found.Length > 0, ls_Found(0).Substring(ls_Reports.Length + 1), ls_File).Replace("/", "\")
        End If
        pSession("ReportSelFormula") = If(pUseSelection, pSession("ls_SelFormula") & "", "")
        pSession("ReportFilters") = Nothing
        pSession("ReportFromNavigator") = True
        pSession("currentReport") = Nothing
        pPage.ClientScript.RegisterStartupScript(pPage.GetType(), "OpenReport", "var RptWnd=window.open('" & pPage.ResolveUrl("~/WebiReports/Report_View.aspx") & _
            "','Report','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1,width=900');", True)
    End Sub

    ''' <summary>Opens the report selector (WebiReports/MoreReports.aspx), which lists every report group.</summary>
    Public Sub gp_OpenReportSelection(ByVal pListKey As String, ByVal pSession As HttpSessionState, ByVal pPage As Page)
        pPage.ClientScript.RegisterStartupScript(pPage.GetType(), "OpenReportSelection", "var SelWnd=window.open('" & pPage.ResolveUrl("~/WebiReports/MoreReports.aspx") & _
            "','MoreReports','status=0,toolbar=0,height=700,scrollbars=1,resizable=1,width=900');", True)
    End Sub

#End Region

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

    ''' <summary>
    ''' The first column of the first row as text; "" when there is no row, it is NULL or the
    ''' query fails (a new vendor bill line looks up its bill with no bill id and reads "" as none).
    ''' </summary>
    Public Function gf_ExecuteQueryScalar(ByVal pSQL As String, ByVal pConnection As OleDbConnection) As String
        Try
            Using lcmd As New OleDbCommand(pSQL, pConnection)
                Return Convert.ToString(lcmd.ExecuteScalar())
            End Using
        Catch ex As Exception
            Return ""
        End Try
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
        Dim lStartRow As Int16 = pCurrentPage * pPageSize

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
    ''' pDefault when none is stored. Trimmed, so a blank default (the PO number's " ") reads as "".
    ''' </summary>
    Public Function gf_GetSettings(ByVal pConnection As OleDbConnection, ByVal pSettingName As String, ByVal pDefault As String, _
                                   Optional ByVal pIsUserSetting As Boolean = False, Optional ByVal pUserID As String = "") As String
        Using lcmd As New OleDbCommand("SELECT ParamValue FROM BQSTable WHERE ParamName = ? AND UserID = ?", pConnection)
            lcmd.Parameters.AddWithValue("?", pSettingName)
            lcmd.Parameters.AddWithValue("?", If(pIsUserSetting, pUserID & "", ""))
            Dim lo_Value As Object = lcmd.ExecuteScalar()
            If lo_Value Is Nothing OrElse IsDBNull(lo_Value) Then Return (pDefault & "").Trim
            Return lo_Value.ToString().Trim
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
        ' Entries dated on or before the closing date may not change; with none set, no date is closed.
        Session("gs_ClosingDate") = CDate(gf_GetSettings(cn, "CLOSINGDATE", "1/1/1900"))
        Session("TurnOffSaveUpdateMsgAlerts") = gf_GetSettings(cn, "TURNOFFSAVEUPDATEMSGALERTS", "0")
        Session("LastInvNum") = gf_GetSettings(cn, "LASTINVNUM", "{0000}")
        Session("MaximumRecords") = CInt(gf_GetSettings(cn, "MAX_RECORDS", "1000"))
        Session("ExportFolder") = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "Export", Session.SessionID)
        ' Attached files are kept in this folder (ending in a backslash, as the pages join it).
        Session("LinkedFilePath") = gf_GetSettings(cn, "LINKEDFILEPATH", HttpRuntime.AppDomainAppPath & "App_Data\LinkedFiles\")
        Directory.CreateDirectory(Session("LinkedFilePath"))
    End Sub

    ''' <summary>The number of decimal places that amounts are rounded to.</summary>
    Public Sub gp_SetDecFormat()
        Dim ls_Decimals As String = gf_GetSettings(Session("cnGlobal"), "NO_DECIMALS", "2")
        Session("No_Decimals") = CInt(ls_Decimals)
        Session("Decimal_Places") = CInt(ls_Decimals)
        gs_NumberFormat = "#,##0" & If(CInt(ls_Decimals) > 0, "." & New String("0"c, CInt(ls_Decimals)), "")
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
    ''' The "|"-separated flags of a module's security row, after the first "|": the segment
    ''' before it holds the encoded user ID. "" when the user has no row for the module.
    ''' </summary>
    Public Function gf_GetSecuritySettings(ByVal pModuleID As Integer, ByVal pUserID As String, ByVal pConnection As OleDbConnection, ByVal pSkipID As Boolean) As String
        Dim ls_Settings As String
        Using lcmd As New OleDbCommand("SELECT Settings FROM SecurityTable WHERE ModuleID = ? AND EmployeeID = ?", pConnection)
            lcmd.Parameters.AddWithValue("?", pModuleID)
            lcmd.Parameters.AddWithValue("?", pUserID)
            ls_Settings = lcmd.ExecuteScalar() & ""
        End Using
        If pSkipID AndAlso ls_Settings.Contains("|") Then ls_Settings = ls_Settings.Substring(ls_Settings.IndexOf("|"c) + 1)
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
