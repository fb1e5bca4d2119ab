Imports WebSuite.BQENUMS

''' <summary>
''' Web page for creating or editing one expense log entry. Page_Load fills the project, expense and
''' date lists on the first request only. When the query string carries ELID, FillControls loads
''' that entry into the form. cmdSave_Click runs fp_Save, which validates the input and hands it to
''' saveExpenseLog or updateExpenseLog. A successful save redirects to mExpViewer.aspx; a failure
''' stays on the page with a status or alert script.
''' </summary>
Public Class mAddEditEL
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' This field is set only inside the first-request branch of Page_Load. On postbacks a new page
    ''' instance leaves it Nothing, so handlers must not use it.
    ''' </summary>
    Private obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables

#Region "Web Form Designer Generated Code"

    Protected WithEvents lblProect As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each item's text and value are both the combined "ProjectID |. ProjectName" string. fp_Save
    ''' splits the selected value on " |. " and keeps index 0 as the project ID.
    ''' </summary>
    Protected WithEvents ddProjID As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblExpense As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each item's text and value hold six fields joined by " |. ": ID, description, B/NB, cost,
    ''' markup and R/NR. This is the same layout FillControls builds so it can reselect an item.
    ''' Page_Load reads index 2 as the billable flag and index 4 as the markup.
    ''' </summary>
    Protected WithEvents ddExpID As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDate As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Bound to the culture's twelve abbreviated month names, so SelectedIndex + 1 is the month
    ''' number.
    ''' </summary>
    Protected WithEvents ddMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddDay As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblUnits As System.Web.UI.WebControls.Label
    Protected WithEvents txtUnits As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCost As System.Web.UI.WebControls.Label
    Protected WithEvents txtCost As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMU As System.Web.UI.WebControls.Label
    Protected WithEvents txtMU As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAmount As System.Web.UI.WebControls.Label
    Protected WithEvents txtchgAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblName As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' This is a TextBox despite its prefix. FillControls writes the plain project name into it.
    ''' </summary>
    Protected WithEvents lblProjectName As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkBillable As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkReimb As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkApproved As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Initialised from Employee.isSub for the logged-in user. saveExpenseLog sends its state as
    ''' IsSub (-1 or 0).
    ''' </summary>
    Protected WithEvents chkSub As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblDescription As System.Web.UI.WebControls.Label
    Protected WithEvents txtELDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMemo As System.Web.UI.WebControls.Label
    Protected WithEvents txtELMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSpace As System.Web.UI.WebControls.Label
    Protected WithEvents cmdSave As System.Web.UI.WebControls.Button
    Protected WithEvents cmdCancel As System.Web.UI.WebControls.Button
    Protected WithEvents lblTitle As System.Web.UI.WebControls.Label
    Protected WithEvents pnlAddEditTE As System.Web.UI.WebControls.Panel

#End Region

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm


    ''' <summary>
    ''' All setup runs only when the request is not a postback. On postbacks the controls keep their
    ''' items and selections through view state, and the save handler reads them from there.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Me.Page.IsPostBack = False Then
            ' This must run first. It writes Session("UseProjectCtrl"), which is read a few lines
            ' below, and it sets chkApproved.Enabled from the auto-approve setting.
            fp_GetOtherSettings()

            ' A provider of "JET" in any letter case selects the Access dialect; every other value
            ' selects SQL. The session key must be present, since ToString is called on it.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
            Else
                obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
            End If

            ' An empty project and employee filter with filters off means the lists are limited
            ' only by status, project control and the record cap.
            obj_GetDataTable.CurrentProjectID = ""
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.EmpFilter = ""
            obj_GetDataTable.FiltersONOFF = False
            ' The expression uses + and the " |. " separator, so the project list's ID column
            ' matches the text FillControls rebuilds and the split in fp_Save.
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

            ' Without a session value, the lists are capped at 1000 records.
            If Session("MaximumRecords") IsNot Nothing Then
                obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If

            If Session("UseProjectCtrl") IsNot Nothing Then
                obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
            Else
                obj_GetDataTable.ProjectControl = False
            End If

            ' These permission keys are the ones fp_GetExpenseLogUserSecurity writes. CBool of an
            ' unset session value gives False.
            obj_GetDataTable.SkipEmployeeControl = CBool(Session("giEL_SkipEmployeeControl"))
            obj_GetDataTable.GetAllEmployeeData = False
            obj_GetDataTable.EmployeeManagerSecurity = CBool(Session("gi_ELAllow_RUD_EmpMNGR"))


            Dim dtTempTable As DataTable
            ' Both lists are requested as active records, using the time card page's calling
            ' context.
            dtTempTable = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage)

            Dim dtTempTable1 As DataTable
            dtTempTable1 = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Expenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage)


            ' If a lookup returns Nothing, its drop-down stays empty. In that case the "<> """
            ' test below skips the billable/markup preset, and fp_Save later rejects the save
            ' because the ID is empty.
            If dtTempTable IsNot Nothing Then
                Me.ddProjID.DataSource = dtTempTable
                ' Text and value use the same column, so SelectedValue equals the displayed
                ' combined string.
                Me.ddProjID.DataTextField = "ID"
                Me.ddProjID.DataValueField = "ID"
                Me.ddProjID.DataBind()
            End If

            If dtTempTable1 IsNot Nothing Then
                Me.ddExpID.DataSource = dtTempTable1
                Me.ddExpID.DataTextField = "ID"
                Me.ddExpID.DataValueField = "ID"
                Me.ddExpID.DataBind()
            End If

            ' After DataBind the first expense is selected, so the billable box and markup are
            ' preset from it. For example, "TRAVEL |. Taxi |. B |. 25 |. 10 |. R" checks Billable
            ' and puts "10" in txtMU. Only the exact flag "B" checks the box; "NB" clears it.
            If Me.ddExpID.Text <> "" Then

                If Split(Me.ddExpID.SelectedItem.Text, " |. ")(2) = "B" Then
                    Me.chkBillable.Checked = True
                Else
                    Me.chkBillable.Checked = False
                End If

                Me.txtMU.Text = Split(ddExpID.SelectedItem.Text, " |. ")(4)
            End If

            ' Only the scalar text "-1" checks chkSub. Any other value, such as 0, clears it.
            Dim User As Object = gf_ExecuteQueryScalar("SELECT isSub FROM Employee WHERE EmployeeID='" & fp_EscapeSql(Session("gs_UserID")) & "';", Session("cnGlobal"))
            If User.ToString = "-1" Then
                chkSub.Checked = True
            Else
                chkSub.Checked = False
            End If
            '******************************************************************
            '                   Procedure to initialize the controls
            '******************************************************************
            '---------------------------------------------------------------------------
            AddDays(31)
            ' The year list runs to at least the current year, so selecting today's year always
            ' finds an item.
            Addyears()
            Me.ddYear.SelectedValue = DateTime.Now.Year.ToString


            'ADDED: 4/18/2006
            'ADDED TO DYNAMICALLY SET THE LOCATION OF THE DAY AND MONTH DROP DOWN LISTS
            'ACCORDING TO THE FORMAT STRING OF THE DATE SET IN THE REGIONAL SETTINGS!
            '---------------------------------------------------------------------------
            mdlGProc.gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
            '---------------------------------------------------------------------------

            Dim lstNameOfMonths As New List(Of String)(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedMonthNames)
            lstNameOfMonths.RemoveAt(12)

            ddMonth.DataSource = lstNameOfMonths
            ddMonth.DataBind()

            ' With no ELID the page is in add mode and defaults to today's date. The month index
            ' is Month - 1 to match the list order above.
            If Request.QueryString.Get("ELID") Is Nothing Then
                Me.lblTitle.Text = "Add Expense Log"
                ddDay.SelectedValue = Date.Today.Day
                ddMonth.SelectedIndex = Date.Today.Month - 1
                ddYear.SelectedValue = Date.Today.Year
            Else
                Me.lblTitle.Text = "Update Expense Log"
                ' In edit mode FillControls overwrites the date, lists, text boxes and checkboxes
                ' from the stored entry.
                FillControls()
            End If

            ' The browser title follows the add or update caption chosen above.
            Me.Page.Title = Me.lblTitle.Text

        End If

    End Sub


    ''' <summary>
    ''' Loads the entry named by the ELID query value into the form. It also stores the loaded memo
    ''' in Session("orgMemo") so fp_Save can tell whether the memo was edited.
    ''' </summary>
    Protected Sub FillControls()

        Dim sTEID As String = Request.QueryString.Get("ELID")
        ' A missing ELID is also caught here, because in VB a Nothing string compares equal to
        ' String.Empty.
        If sTEID = String.Empty Then Return

        ' The Guid constructor throws on text it cannot parse, so the method returns quietly, and
        ' only GUID-shaped text reaches the queries below.
        Try
            Dim guidELID As New Guid(sTEID)
        Catch ex As Exception
            Return
        End Try

        Dim dtTemp As New DataTable
        Dim strEmpID As String = String.Empty
        Dim strProID As String = String.Empty
        Dim strCmd As String = ""

        ' The Jet branch wraps the ID in Access's {guid {...}} literal. The other branch compares
        ' ELID with the braced ID as a quoted string.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            strCmd = "SELECT Project.ProjectName, ELID, ELDate,ELMarkup,ELMemo,Reimbursable, ExpenseLog.ProjectID, ExpenseLog.EmployeeID, ExpID, ELUnits, ELCost, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, ELMemoFlag FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID WHERE ExpenseLog.ELID={guid {" & sTEID & "}};"
            dtTemp = mdlGProc.gf_GetDataTable(Session("cnGlobal"), strCmd, 0, 10, Session("MaximumRecords"), False)
        Else
            strCmd = "SELECT Project.ProjectName, ELID, ELDate,ELMarkup,ELMemo,Reimbursable, ExpenseLog.ProjectID, ExpenseLog.EmployeeID, ExpID, ELUnits, ELCost, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, ELMemoFlag FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID WHERE ExpenseLog.ELID='{" & sTEID & "}';"
            dtTemp = mdlGProc.gf_GetDataTable(Session("cnGlobal"), strCmd, 0, 10, Session("MaximumRecords"), False)
        End If

        'convert month number to month name
        Dim datentry As Date = dtTemp.Rows(0).Item("ELDate")

        ' gf_ConvertMonthNumberToName must return the same abbreviated name the month list was
        ' bound with, or the selection cannot match.
        Me.ddMonth.SelectedValue = mdlGProc.gf_ConvertMonthNumberToName(datentry.Month)
        Me.ddDay.SelectedValue = datentry.Day
        Me.ddYear.SelectedValue = datentry.Year


        ' The query must have returned a row. An ELID with no entry, or with no matching Project
        ' row for the inner join, makes Rows(0) throw.
        strProID = dtTemp.Rows(0).Item("ProjectID") 'Note: these are the ID fields that are used to make the combo text
        'Find ProjectID + ' |. ' + ProjectName, which is the DDL text
        Dim Pro As String = "SELECT ProjectID + ' |. ' + ProjectName AS ID FROM Project WHERE ProjectID='" & fp_EscapeSql(strProID) & "';"
        Dim ProID As String = gf_ExecuteQueryScalar(Pro, Session("cnGlobal"))
        ddProjID.SelectedValue = ProID

        ' The same variables are reused to fetch just the project name for the name box.
        Pro = "SELECT ProjectName FROM Project WHERE ProjectID='" & fp_EscapeSql(strProID) & "';"
        ProID = gf_ExecuteQueryScalar(Pro, Session("cnGlobal"))
        Me.lblProjectName.Text = ProID


        Dim Exp As String

        ' Both dialects build the same six-part string as the expense list items. Jet uses & and
        ' IIf; SQL uses +, CASE and CAST to varchar. Cost and markup must format the same way as
        ' in the list, or the selection below finds no match.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            Exp = "SELECT [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense " & _
                         " WHERE ExpID='" & fp_EscapeSql(dtTemp.Rows(0).Item("ExpID")) & "';"
        Else
            Exp = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END) " + _
                                        " + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar) " + _
                                        " + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID" + _
                                        " FROM Expense WHERE ExpID='" + fp_EscapeSql(dtTemp.Rows(0).Item("ExpID")) + "';"
        End If

        Dim ExpID As String = gf_ExecuteQueryScalar(Exp, Session("cnGlobal"))
        ddExpID.SelectedValue = ExpID

        ' Description, units, cost, markup and charge amount are copied straight from the stored
        ' row as text.
        Me.txtELDescription.Text = dtTemp.Rows(0).Item("ELDescription")
        Me.txtUnits.Text = dtTemp.Rows(0).Item("ELUnits")
        Me.txtCost.Text = dtTemp.Rows(0).Item("ELCost")
        Me.txtMU.Text = dtTemp.Rows(0).Item("ELMarkup")
        Me.txtchgAmt.Text = dtTemp.Rows(0).Item("ELChgAmt")

        'Memo---------------------------------------------------
        strEmpID = dtTemp.Rows(0).Item("ELMemo") & ""
        If strEmpID <> "" Then
            strEmpID = CRTF2Text(strEmpID)   'Convert binary formated CRTF to ASCII Text
        End If

        ' fp_Save compares the edited memo against this copy. The memo is rewritten on update only
        ' when the text differs.
        Session("orgMemo") = strEmpID
        Me.txtELMemo.Text = strEmpID

        ' Null flags leave the checkboxes as they were. The stored -1/0 values convert to
        ' True/False.
        If Not IsDBNull(dtTemp.Rows(0).Item("ELBillable")) Then Me.chkBillable.Checked = dtTemp.Rows(0).Item("ELBillable")
        If Not IsDBNull(dtTemp.Rows(0).Item("ELPosted")) Then Me.chkApproved.Checked = dtTemp.Rows(0).Item("ELPosted")
        If Not IsDBNull(dtTemp.Rows(0).Item("Reimbursable")) Then Me.chkReimb.Checked = dtTemp.Rows(0).Item("Reimbursable")

        ' This runs after the values are loaded. It changes only the Enabled and ReadOnly state of
        ' the approval, billable, memo, reimbursable and description controls.
        fp_SetSecurity()

        If Not IsDBNull(dtTemp.Rows(0).Item("ELBillable")) Then Me.chkBillable.Checked = dtTemp.Rows(0).Item("ELBillable")

        dtTemp.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the expense-log permission flags in Session. Every flag first gets a default. For
    ''' users other than SUPERVISOR, each "0" position in the security string turns the matching
    ''' flag off, but only when security is on. A user without access gets an error message and the
    ''' response is ended.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        ' The array has 24 slots (indexes 0–23). Each slot receives one character of the security
        ' string, converted to a byte.
        Dim arrSubPreCols As Byte() = New Byte(23) {}

        ' By default everything is allowed except adjusting dates and posting when the employee is
        ' a manager. SUPERVISOR keeps exactly these defaults.
        Session("giAllowToUseEL") = True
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
        Session("giEL_SkipEmployeeControl") = True

        ' The match ignores case because the user ID is uppercased before comparing.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then

        Else
            Dim iCtr As Short
            ' Assigning the string "1" to a Byte stores 1, so any slot the settings string does
            ' not reach counts as allowed.
            For iCtr = 0 To arrSubPreCols.Length - 1
                arrSubPreCols(iCtr) = "1"
            Next iCtr

            ' The settings string is read as single characters separated by "|". An empty slot
            ' between separators is replaced with 1, meaning allowed.
            Dim strTeAccessSettings As String = gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True)
            ' Replace does not rescan overlapping matches, so runs of empty slots need more than
            ' one pass. For example, "1|||0" becomes "1|1||0" after the first pass and "1|1|1|0"
            ' after the second.
            strTeAccessSettings = strTeAccessSettings.Replace("||", "|1|")
            strTeAccessSettings = strTeAccessSettings.Replace("||", "|1|")
            strTeAccessSettings = strTeAccessSettings.Replace("||", "|1|")
            Dim ictr2 As Short = 0
            ' Stepping by 2 reads the characters at even positions and skips the separators. For
            ' example, "1|0|1" fills slots 0–2 with 1, 0, 1. An index past 23, or a character that
            ' will not convert to a byte, throws inside a Try and is ignored. In the conversion
            ' case the slot keeps the "1" set just before.
            For iCtr = 0 To Len(Trim(strTeAccessSettings)) - 1 Step 2
                Try
                    arrSubPreCols(ictr2) = "1"
                Catch ex As Exception
                End Try
                Try
                    arrSubPreCols(ictr2) = strTeAccessSettings.Substring(iCtr, 1)
                Catch ex As Exception
                End Try
                ictr2 = ictr2 + 1
            Next iCtr

            ' Slots 8, 11, 20, 21 and 23 are not consulted here. With security off, every flag
            ' keeps its default.
            If Session("gb_SecurityOn") = True Then
                If arrSubPreCols(0) = 0 Then Session("giAllowToUseEL") = False
                If arrSubPreCols(1) = 0 Then Session("giELAllowUpdate") = False
                If arrSubPreCols(2) = 0 Then Session("giELAllowDelete") = False
                If arrSubPreCols(3) = 0 Then Session("giELAllowAddNew") = False
                If arrSubPreCols(4) = 0 Then Session("giELReadAllEmpData") = False
                If arrSubPreCols(5) = 0 Then Session("giELPostWhenEmpIsMgr") = False
                If arrSubPreCols(6) = 0 Then Session("giELAllowPost") = False
                If arrSubPreCols(7) = 0 Then Session("giELAccesBillCol") = False
                If arrSubPreCols(9) = 0 Then Session("giELAllowRemb") = False
                If arrSubPreCols(10) = 0 Then Session("giELAllowMarkPaid") = False
                If arrSubPreCols(12) = 0 Then Session("giELAccesTopEval") = False
                'NOTE Cell 13 refers to Adjust Date in Add New Menu (ELMAIN.MDB)
                If arrSubPreCols(13) = 0 Then
                    Session("giELAllowAdjustDate") = False
                Else
                    Session("giELAllowAdjustDate") = True
                End If

                If arrSubPreCols(14) = 0 Then Session("gi_ELAllowBilledEdit") = False
                If arrSubPreCols(15) = 0 Then Session("gi_ELAllowPostedEdit") = False
                If arrSubPreCols(16) = 0 Then Session("giELAllowMemo") = False
                If arrSubPreCols(17) = 0 Then Session("giELAllowPrint") = False

                If arrSubPreCols(18) = 0 Then Session("gi_ELAllowDescriptionEdit") = False
                If arrSubPreCols(19) = 0 Then Session("gi_ELAllow_RUD_EmpMNGR") = False

                ' With fewer than five paid users, employee control is always skipped. Otherwise
                ' slot 22 decides, with 0 giving False.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giEL_SkipEmployeeControl") = True
                Else
                    Session("giEL_SkipEmployeeControl") = CBool(arrSubPreCols(22))
                End If

                ' Response.End stops the page right after the message is written, so nothing below
                ' renders.
                If Session("giAllowToUseEL") = False Then
                    Response.Write("<center><font face=Arial><b>You don't have Web Suite Permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                    Response.End()
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Copies display and behaviour settings into Session for this page and the expense viewer. On
    ''' Error Resume Next means a failing read is skipped, and its key may stay unset or keep an
    ''' earlier value.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        On Error Resume Next
        ' The uppercased user ID is the per-user settings key. The grid sort setting uses the same
        ' key with an "EL" prefix.
        Dim strEmpGrpID As String = CStr(UCase(Session("gs_UserID")))

        ' The stored value is a ready-made clause, such as "ORDER BY ELDate ", with a trailing
        ' space for appending.
        Session("EL_OrderByEL") = "ORDER BY " & mdlGProc.gf_GetSettings(Session("cnGlobal"), "EL_GRID_SORTFLD", "ELDate", True, "EL" & strEmpGrpID) & " "

        Session("EL_EmployeeListSortField") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "EL_EMP_SORTFLD", "EmployeeID", True, strEmpGrpID)
        Session("EL_ProjectListSortField") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "EL_PROJ_SORTFLD", "ProjectID", True, strEmpGrpID)
        Session("EL_ExpenseListSortField") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "EXPENSE_SORTFLD", "ExpID", True, strEmpGrpID)

        Session("ShowVendors") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "SHOW_VENDORS", "True", True, strEmpGrpID))

        Session("RBAddNewModeEE") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_EE", "False", True, strEmpGrpID))


        ' CInt(...) = True compares the number with -1, so only a setting of -1 counts as enabled.
        ' The approval box is enabled only when that holds and posting is allowed. In edit mode
        ' fp_SetSecurity may change it again.
        If CInt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AutoApproveExpE", Session("gs_SettingPath"))) = True And Session("giELAllowPost") = True Then
            'Note: When enabled , allows the users to post (approve) timecard entries from Add Timecard Entry form
            Me.chkApproved.Enabled = True
            Session("AutoApproveExpE") = True
        Else
            Me.chkApproved.Enabled = False
            Session("AutoApproveExpE") = False
        End If

        Dim strColumnList As String = mdlGProc.gf_GetSettings(Session("cnGlobal"), "EL_DisplaySettings", "0", True, strEmpGrpID)
        Dim arrColumnList() As String = Split(strColumnList, ",")

        'Project Control
        If CInt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProjectControl", Session("gs_SettingPath"))) = True Then
            Session("UseProjectCtrl") = True
            Session("UseProjectCtrl") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "USE_PROJECT_CONTROL", CStr(Session("UseProjectCtrl")), False, ""))
        Else
            Session("UseProjectCtrl") = False
        End If

        ' These are the day limits for entries dated in the past and in the future, with 365 as
        ' the default. saveExpenseLog and updateExpenseLog enforce them.
        Session("DATE_ENT_OLDER_EXP") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER_EXP") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")

        ' DayNames is indexed by DayOfWeek, so the default first day is the culture's name for
        ' Sunday.
        Session("FirstDayOfWeek") = mdlGProc.gf_ConvertWeekDayToNumber(mdlGProc.gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

    End Sub

    ''' <summary>
    ''' Applies the session permissions to the editable controls. It is called from FillControls, so
    ''' it takes effect in edit mode. With security off, it only enables the approval box, which
    ''' overrides the auto-approve choice made in fp_GetOtherSettings.
    ''' </summary>
    Private Sub fp_SetSecurity()

        If Session("gb_SecurityOn") = True Then
            If Session("giELAllowPost") = False Then
                Me.chkApproved.Enabled = False
            Else : Me.chkApproved.Enabled = True

            End If
            If Session("giELAccesBillCol") = False Then
                Me.chkBillable.Enabled = False
            Else : Me.chkBillable.Enabled = True

            End If

            If Session("giELAllowMemo") = False Then
                Me.txtELMemo.Enabled = False
            Else : Me.txtELMemo.Enabled = True
            End If

            If Session("giELAllowRemb") = False Then
                Me.chkReimb.Enabled = False
            Else : Me.chkReimb.Enabled = True
            End If

            ' Description editing is blocked through ReadOnly rather than Enabled, so the box
            ' still shows its text normally.
            If Session("gi_ELAllowDescriptionEdit") = False Then
                Me.txtELDescription.ReadOnly = True
            Else
                Me.txtELDescription.ReadOnly = False
            End If

        Else : Me.chkApproved.Enabled = True
        End If


    End Sub

    ''' <summary>
    ''' Rebuilds the day list as "1" through days. Clearing first prevents duplicate items when the
    ''' month changes.
    ''' </summary>
    Private Sub AddDays(ByVal days As Short)

        If Me.ddDay.Items.Count > 0 Then
            Me.ddDay.Items.Clear()
        End If

        For i As Integer = 1 To days
            Me.ddDay.Items.Add(i.ToString)
        Next
    End Sub
    ''' <summary>
    ''' The do-loop adds years from 1980 up to the later of 2020 and the current year, inclusive.
    ''' </summary>
    Private Sub Addyears()

        Dim i As Integer = 1980

        Do
            Me.ddYear.Items.Add(i.ToString)
            i = i + 1
        Loop While i <= Math.Max(2020, DateTime.Now.Year)

    End Sub

    Private Sub GetProjectName()
        Dim GetName As String = Me.ddProjID.SelectedItem.ToString()
        Dim ProjName = GetName.Split("|")
        Me.lblProjectName.Text = ProjName(1).Trim()
    End Sub


    ''' <summary>
    ''' Passing True ends the current response right after the redirect.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Response.Redirect("mExpViewer.aspx", True)
    End Sub

    ''' <summary>
    ''' The mode follows the presence of ELID in the query string. A failed save leaves the user on
    ''' the page so the registered status script can show.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        If Request.QueryString.Get("ELID") Is Nothing Then
            If fp_Save(False) Then : Response.Redirect("mExpViewer.aspx", True)
            End If
        Else
            If fp_Save(True) Then : Response.Redirect("mExpViewer.aspx", True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the form, validates required IDs and markup, picks the description, units and memo,
    ''' checks the add or update permission, and calls saveExpenseLog or updateExpenseLog. It
    ''' returns True only when that call succeeds; every other path returns False.
    ''' </summary>
    Private Function fp_Save(ByVal pIsExisting As Boolean) As Boolean
        'pIsExisting will define whether we have to insert a new record or 
        'update an existing record.
        '------------------------------------------------------------------------
        'Get control values and place them into strings...
        '------------------------------------------------------------------------

        Dim strActID As String = String.Empty
        Dim strEmpID As String = String.Empty
        Dim strProID As String = String.Empty
        Dim strELDescription As String = String.Empty
        Dim strMemo As String = String.Empty
        Dim IsMemoUpdated As Boolean = False

        Dim domhours As Decimal = 0.0
        Dim regrate As Decimal = 0.0
        Dim domrate As Decimal = 0.0
        Dim regbillable As Short = 0

        Dim regnoncharge As Short = 0
        Dim domnoncharge As Short = 0
        Dim CustomBilling As Decimal = 0

        Dim Billable As Short = 0
        Dim Rate As Short = 0
        Dim noncharge As Short = 0
        Dim strTmpMemo As String = ""
        Dim entryCounter As Short = 0
        Dim startCounter As Short = 0
        Dim endCounter As Short = 0
        Dim tmpPreLaborString As String = String.Empty
        Dim tmpCategoryListID As String = String.Empty
        Dim tmpSubGrp As String = String.Empty
        Dim regchgamt As Decimal = 0.0
        Dim domchgamt As Decimal = 0.0
        Dim LineTotal As Decimal = 0.0
        Dim ELMarkup As Decimal = 0.0
        Dim comm As OleDb.OleDbCommand = Nothing
        Dim dtr As OleDb.OleDbDataReader = Nothing
        Dim rtnMessage As String = ""

        Dim hasErrors As Boolean = False
        Dim isMemoEmpty As Boolean = False


        ' A missing ELID gives Nothing, which compares equal to "" in the add/update test further
        ' down.
        Dim strTEID As String = Request.QueryString.Get("ELID")
        Dim msgAlert As String = ""
        Dim strRedirectToPage As String = "success"
        Dim computeResult As Boolean


        Dim dtpELDate As Date = mdlGProc.gf_ConvertDateToString(Me.ddDay.SelectedValue, Me.ddMonth.SelectedValue, Me.ddYear.SelectedValue)
        strEmpID = Session("gs_UserID")
        ' Index 0 of the " |. "-joined value is the ID. For example, "P100 |. Main St" gives
        ' "P100".
        strProID = Split(ddProjID.SelectedValue, " |. ")(0)
        strActID = Split(ddExpID.SelectedValue, " |. ")(0)

        ' Without a user, project or expense ID, nothing is saved and no message is shown.
        If strEmpID = "" Or strProID = "" Or strActID = "" Then
            computeResult = False
        Else
            '----------------------------------------------------------------------------------------------
            'Get the Billable and Non Charge info for the DOM and REG fields
            '----------------------------------------------------------------------------------------------
            If Session("giELAccesBillCol") = False Then
                Try
                    'Get regular billable info
                    Billable = mdlGProc.gf_ExecuteQueryScalar("SELECT ExpBillable FROM Expense WHERE ExpID = '" & fp_EscapeSql(strActID) & "';", Session("CnGlobal"))

                Catch ex As Exception
                    Billable = -1    'Always set billable when there isn't a value.
                End Try

                If Billable = 0 Then
                    chkBillable.Checked = False
                Else
                    chkBillable.Checked = True
                End If
            Else
                'Note: chk controls are the text box values from the time cards under the billable column
                If chkBillable.Checked = True Then
                    Billable = -1
                End If
            End If

            ' An editable description is trimmed, cut to 100 characters and cleaned. Otherwise the
            ' expense's own description is used.
            If Session("gi_ELAllowDescriptionEdit") = True Then
                strELDescription = txtELDescription.Text.Trim
                If strELDescription.Length > 100 Then
                    strELDescription = strELDescription.Substring(0, 100)
                End If
                strELDescription = gf_CleanString(strELDescription)
            Else
                Dim Activity As String = "SELECT ExpDescription FROM Expense WHERE ExpID = '" & fp_EscapeSql(strActID) & "';"
                strELDescription = gf_ExecuteQueryScalar(Activity, Session("CnGlobal"))
            End If

            ' Blank units mean one unit.
            Dim ELhours As String = txtUnits.Text.Trim
            If ELhours = "" Then ELhours = "1"
            Dim UnitValue As Decimal = gf_ConvertUSNumToGlobalDecimal(ELhours)

            Dim ObjMarkUpValue As String = txtMU.Text.Trim
            Dim DecMarkUpValue As Decimal

            ' A blank markup becomes 0, both here and in the text box, which updateExpenseLog
            ' reads. If the text equals Session("PreviousMarkUP"), the expense's stored markup is
            ' used instead of the typed one, with blank read as 0.
            Try
                If ObjMarkUpValue = "" Then
                    ObjMarkUpValue = "0"
                    Me.txtMU.Text = "0"
                End If
                If Session("PreviousMarkUP") <> ObjMarkUpValue Then
                    DecMarkUpValue = gf_ConvertUSNumToGlobalDecimal(Me.txtMU.Text.Trim)
                    ELMarkup = DecMarkUpValue
                Else
                    Dim strMarkup As String = "SELECT ExpMarkup FROM Expense WHERE ExpID = '" & fp_EscapeSql(strActID) & "';"
                    Dim strMarkupValue As String = gf_ExecuteQueryScalar(strMarkup, Session("cnGlobal"))
                    If strMarkupValue = "" Then
                        strMarkupValue = "0"
                    End If
                    ObjMarkUpValue = strMarkupValue
                    DecMarkUpValue = ObjMarkUpValue
                    ELMarkup = DecMarkUpValue
                End If

            Catch ex As OverflowException
                hasErrors = True
                msgAlert = msgAlert & "Value is too large for Mark Up field." & vbCrLf
            End Try

            If hasErrors Then
                ' The message goes to the browser status bar through a registered script, and the
                ' page stays open.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript>window.status='" & msgAlert.Trim() & "' </script>")
                Return False
            End If




            ' Cost is passed on as raw text; the save methods convert it or fall back to the
            ' expense's cost.
            Dim ExpenseCost As String = txtCost.Text.Trim
            ObjMarkUpValue = ""
            isMemoEmpty = True

            '-------Memo Stuff Fields-----------------------------
            'If reactivating entry from WELLEZA Backup (inactive) with no memo, then this must not 
            'insert the memo back into the table with a new memo id. Assume that the memo id was 
            'not deleted since the entry is inactive.
            '-----------------------------------------------------


            ObjMarkUpValue = txtELMemo.Text.Trim
            strMemo = ""

            ' For a new entry, a typed memo wins. Otherwise the expense's default memo (Exp_Memo)
            ' is used, if one exists.
            If pIsExisting = False Then
                IsMemoUpdated = False

                If ObjMarkUpValue <> "" Then
                    isMemoEmpty = False
                    strMemo = gf_CleanString(ObjMarkUpValue)
                Else
                    'Is a new entry . Check if the expense fix memo is present.
                    Dim strExpMemoCmd As String = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & fp_EscapeSql(strActID) & "';"
                    Dim ExpMemoValue As String = gf_ExecuteQueryScalar(strExpMemoCmd, Session("cnGlobal"))
                    If ExpMemoValue <> "" Then
                        isMemoEmpty = False
                        strMemo = gf_CleanString(ExpMemoValue)
                    Else
                        isMemoEmpty = True
                        strMemo = ""
                    End If

                End If

            Else

                ' Appending "" makes an unset Session("orgMemo") compare as empty. Clearing a
                ' loaded memo therefore counts as an update, and it is saved as an empty string.
                If Session("orgMemo") & "" <> ObjMarkUpValue & "" Then
                    IsMemoUpdated = True
                Else
                    IsMemoUpdated = False
                End If

                If ObjMarkUpValue <> "" Then                'a memo is present
                    isMemoEmpty = False
                    strMemo = gf_CleanString(ObjMarkUpValue)
                Else
                    'No Memo is added
                    isMemoEmpty = True
                    strMemo = ""
                End If

            End If


            'This entry is not an existing entry. (is a new entry)
            If strTEID = "" Then
                'if add new security is enabled
                If Session("giELAllowAddNew") = True Then
                    ' The date goes in as Date.ToString in the current culture. The decimal units
                    ' and markup are passed into String parameters.
                    If saveExpenseLog(dtpELDate.ToString(), UnitValue, ExpenseCost, strActID, strEmpID, strProID, strELDescription, rtnMessage, strMemo, DecMarkUpValue) Then
                        computeResult = True
                    Else
                        ' A failure without a message leaves computeResult False and shows
                        ' nothing.
                        If rtnMessage <> "" Then
                            strRedirectToPage = "failed"
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript>window.status='" & rtnMessage & "' </script>")
                        End If
                    End If

                Else
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript>window.status='Your security settings do not allow to add new expense entries.' </script>")
                End If


            Else
                'Modify the existing expense entry
                If Session("giELAllowUpdate") = True Then
                    ' IsMemoUpdated decides whether updateExpenseLog replaces the stored memo.
                    If updateExpenseLog(dtpELDate.ToString(), UnitValue, ExpenseCost, strActID, strEmpID, strProID, strELDescription, strTEID, rtnMessage, IsMemoUpdated, strMemo) Then
                        computeResult = True
                    Else
                        If rtnMessage <> "" Then
                            strRedirectToPage = "failed"
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript>window.status='" & rtnMessage & "' </script>")
                        End If
                    End If
                Else
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript>window.status='Your security settings do not allow to update existing expense entries.' </script>")
                End If

            End If

        End If

        ' computeResult is True only after a successful save or update call.
        Return computeResult

    End Function



    ''' <summary>
    ''' Reads the expense's default cost, treating blank as 0, writes it into txtCost and returns it
    ''' as a Double.
    ''' </summary>
    Private Function ff_GetRatesFromExpenseTable(ByVal pExpenseID As String) As Double

        '**********************************************************************
        '   Get Cost value from the default cost codes (if any)
        '**********************************************************************
        Dim strMarkup As String = "SELECT ExpCost FROM Expense WHERE ExpID = '" & fp_EscapeSql(pExpenseID.Trim) & "';"
        Dim strMarkupValue As String = gf_ExecuteQueryScalar(strMarkup, Session("cnGlobal"))
        If strMarkupValue = "" Then
            strMarkupValue = "0"
        End If

        ff_GetRatesFromExpenseTable = Convert.ToDouble(CDec(strMarkupValue))

        'Load the current cost to the the text box
        Me.txtCost.Text = ff_GetRatesFromExpenseTable

        Return ff_GetRatesFromExpenseTable

    End Function


    ''' <summary>
    ''' Inserts a new entry. It checks the date window and negative values, loads the expense,
    ''' employee and project rows, and enforces budget membership when the project requires it. It
    ''' then fills the entry object and calls InsertExpenseLog. Failures return False with a reason
    ''' in rtnMessage.
    ''' </summary>
    Private Function saveExpenseLog(ByVal pDate As String, ByVal pUnits As String, ByVal pCost As String, ByVal pExpense As String, ByVal pEmployee As String, ByVal pProject As String, _
    ByVal pELDescription As String, ByRef rtnMessage As String, ByVal pMemo As String, ByVal pELMarkUp As String) As Boolean

        Dim strDate As String = pDate
        Dim AllowZeroHourExpenseEntry As Boolean = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, ""))

        'Any unit can be used for Expenses
        If pUnits <> "" Then
            pUnits = mdlGProc.gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "1"
        End If

        '   Checking that the  date of the expense entry falls within the current date period (before or after)
        '-------------------------------------------------------------
        Dim icount As Integer = DateDiff(DateInterval.Day, CDate(strDate), CDate(Now.ToShortDateString))

        ' An unset session key compares equal to False, so the date window is enforced unless the
        ' key is explicitly True.
        If Session("giELAdjustDateBeyondSystemSettings") = False Then

            Dim iELDATE_ENT_OLDER_EXP As Integer = Session("DATE_ENT_OLDER_EXP")
            Dim iELDATE_ENT_GREATER_EXP As Integer = Session("DATE_ENT_GREATER_EXP")

            Select Case icount
                Case 0 'valid

                Case Is > 0 'Date Entry is in the past.
                    If icount > iELDATE_ENT_OLDER_EXP Then
                        ' The "\n" is a JavaScript escape, because this message ends up inside a
                        ' script string.
                        Dim strMessage As String = "Your securtiy settings restrict you from recording a expense entry \n"
                        strMessage = strMessage & "that is more than " & iELDATE_ENT_OLDER_EXP & " days old."
                        rtnMessage = strMessage
                        Return False
                    End If
                Case Is < 0         'Date Entry is in the future.
                    If icount * -1 > iELDATE_ENT_GREATER_EXP Then
                        Dim strMessage As String = "Your securtiy settings restrict you from recording a expense entry \n"
                        strMessage = strMessage & "that is more than " & iELDATE_ENT_GREATER_EXP & " days in advance."
                        rtnMessage = strMessage
                        Return False
                    End If

            End Select
        End If

        ' An unset AllowNegTE also counts as False. The ElseIf stops the save if the caller's
        ' rtnMessage was already non-empty.
        If Session("AllowNegTE") = False And (pUnits < 0 Or (pCost <> "" AndAlso mdlGProc.gf_ConvertUSNumToGlobalDecimal(pCost) < 0)) Then
            rtnMessage = "Negative values are not allowed for expense entries."
            Return False
        ElseIf rtnMessage <> "" Then
            Return False
        End If

        '---------------------------------------------------------------------------------
        'Populate Expense Entry object and insert as a new expense entry
        '---------------------------------------------------------------------------------

        Dim strActivity As String = pExpense
        Dim blnProceed As Boolean = False

        Dim objELItem As BQExpenseLog.ExpenseEntry

        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            objELItem = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQExpenseLog.DataBaseType.MSAccess)
        Else
            objELItem = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQExpenseLog.DataBaseType.SQL)
        End If

        ' Each lookup expects exactly one row. Later code reads Rows(0) from the project and
        ' expense tables, so their IDs must exist.
        With objELItem
            .ExpenseTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Expense WHERE ExpID='" & fp_EscapeSql(pExpense) & "'", 0, 10, 10, False)
            .EmployeeTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & fp_EscapeSql(pEmployee) & "'", 0, 10, 10, False)
            .ProjectTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & fp_EscapeSql(pProject) & "'", 0, 10, 10, False)
        End With

        '-----------------------------------------------------------------------
        'Check to see if the Employee is rejected for the on the budget.
        '
        'When an expense budget is setup, if selected to allow employees in the
        'employee group to access the budget, then employees within the group can 
        'not record time unless the specific group id is on the expense budget. (The 
        ' same rule applies when employeegroups have been overirden)
        '-----------------------------------------------------------------------


        Dim strExpBudgetID As String = objELItem.ProjectTable.Rows(0).Item("BudgetID") & ""

        ' Getting error where an action was being executed against null value (after selecting older date)
        ' Resolved.
        Dim blnUseEmpFromBudgetOnly As Short

        ' A null flag becomes 0. Comparing the Short with True tests for -1, so only -1 turns the
        ' restriction on.
        blnUseEmpFromBudgetOnly = CShort(IIf(IsDBNull(objELItem.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly")), 0, objELItem.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly") & ""))

        If blnUseEmpFromBudgetOnly = True And strExpBudgetID <> "" Then

            '-----------------------------------------------------------------------
            'Check to see if the individual employee record exists in the budget
            '-----------------------------------------------------------------------
            Dim strSQL As String = "SELECT EmployeeID FROM BudgetExpense WHERE "
            strSQL = strSQL & "BudgetID = '" & fp_EscapeSql(strExpBudgetID) & "' AND "
            strSQL = strSQL & "EmployeeID = '" & fp_EscapeSql(objELItem.EmployeeID) & "';"

            Dim comm As OleDb.OleDbCommand
            Dim dtr As OleDb.OleDbDataReader

            'Set a new instance of the connection object
            comm = New OleDb.OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            'open the connection and return the dr object
            dtr = comm.ExecuteReader
            ' If the employee is listed directly on the budget, the group check is skipped.
            ' Otherwise membership through an employee group on the budget is enough.
            If dtr.Read = False Then
                dtr.Close()

                '-------------------------------------------------------------------------------
                'Check to see if the Employee group is on the budget and employee is
                'a member of the group 
                '-------------------------------------------------------------------------------

                strSQL = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail "
                strSQL = strSQL & "ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE "
                strSQL = strSQL & "((BudgetExpense.BudgetID = '" & fp_EscapeSql(strExpBudgetID) & "') AND (EmployeeGroupDetail.EmployeeID = '" & fp_EscapeSql(pEmployee) & "'));"


                ' The first reader was closed above, so the same command and connection can run
                ' the second query.
                comm.CommandText = strSQL
                dtr = comm.ExecuteReader

                If dtr.Read() = False Then 'Then if budget is not populated, record is not added.

                    If dtr.IsClosed = False Then dtr.Close()
                    dtr = Nothing
                    comm = Nothing
                    ' The message is built from the customisable labels stored in Session.
                    rtnMessage = "You are not allowed to record expenses against this " & Session("gs_Project_CusLabels_0") & _
    ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & _
    " settings have been restricted to log expenses to the " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and hence restricted."
                    Return False

                End If 'if dtr.Read = False 

                dtr.Close()


            End If 'if dtr.Read = False then

            If dtr.IsClosed = False Then dtr.Close()
            dtr = Nothing
            comm = Nothing
        End If

        '-----------------------------------------------------------------------
        'End of Check

        '-----------------------------------------------------------------------


        If Session("gi_ELAllowDescriptionEdit") = True Then
            If pELDescription <> String.Empty Then
                If pELDescription.Length > 100 Then
                    pELDescription = pELDescription.Substring(0, 100)
                End If
            End If
            objELItem.Description = pELDescription
        End If

        ' The billable value comes from the checkbox. fp_Save has already synced it with the
        ' expense record when the billable column is locked.
        objELItem.Billable = CInt(IIf(chkBillable.Checked = True, "-1", "0"))
        ' New entries start with zero tax. Only updateExpenseLog copies the tax rates, and only
        ' when the expense code changes.
        objELItem.Tax1 = 0.0
        objELItem.Tax2 = 0.0
        objELItem.Tax3 = 0.0
        If pUnits <> "" Then
            objELItem.Units = CDbl(pUnits)
        Else
            objELItem.Units = 1
        End If
        ' A typed cost is converted and used. A blank cost falls back to the expense's ExpCost,
        ' and a null or zero ExpCost rejects the entry.
        If pCost <> "" Then
            objELItem.ELCost = Convert.ToDouble(CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(pCost)))
        Else

            If IsDBNull(objELItem.ExpenseTable.Rows(0).Item("ExpCost")) = True OrElse objELItem.ExpenseTable.Rows(0).Item("ExpCost") = 0 Then
                rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value."
                Return False
            Else
                objELItem.ELCost = CDbl(objELItem.ExpenseTable.Rows(0).Item("ExpCost"))
            End If
        End If

        ' The markup was passed as text and is converted back to a number here.
        objELItem.Markup = Convert.ToDouble(CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(pELMarkUp)))
        ' Wrapping the string in # makes CDate parse it as a date literal.
        objELItem.ELDate = CDate("#" & pDate & "#")
        objELItem.ApprovalStatus = 0


        ' A memo is attached only when it is non-empty, and it is shown on the invoice but not on
        ' the journal.
        If pMemo <> "" Then
            objELItem.Memo = pMemo
            objELItem.ShowMemoOnJournal = False
            objELItem.ShowMemoOnInvoice = True
        End If


        With objELItem
            ' Other1 to Other3 are copied from the expense record, with one query each.
            .Other1 = gf_ExecuteQueryScalar("SELECT Expense.Other1 FROM Expense WHERE ExpID = '" & fp_EscapeSql(strActivity) & "';", Session("cnGlobal"))
            .Other2 = gf_ExecuteQueryScalar("SELECT Expense.Other2 FROM Expense WHERE ExpID = '" & fp_EscapeSql(strActivity) & "';", Session("cnGlobal"))
            .Other3 = gf_ExecuteQueryScalar("SELECT Expense.Other3 FROM Expense WHERE ExpID = '" & fp_EscapeSql(strActivity) & "';", Session("cnGlobal"))
            .IsSub = CInt(IIf(chkSub.Checked = True, "-1", "0"))
            ._ELNewEntry = True
            ._EL_FromMobile = True
            ' The insert result becomes the return value. The object's ReturnMessage is copied to
            ' rtnMessage and also shown in an alert, whether or not the insert succeeded.
            blnProceed = .InsertExpenseLog
            rtnMessage = .ReturnMessage
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditEL), "Alert Message", "<script language=Javascript>alert('" & objELItem.ReturnMessage & "') </script>")
        End With

        Return blnProceed

    End Function


    ''' <summary>
    ''' Updates the entry named by pELID. It applies the same date-window and negative-value checks,
    ''' loads the stored entry, overwrites the edited fields and calls UpdateExpenseEntry. It saves
    ''' only when the entry date is later than the closing date and posted-entry editing rules allow
    ''' it.
    ''' </summary>
    Private Function updateExpenseLog(ByVal pDate As String, ByVal pUnits As String, ByVal pCost As String, ByVal pExpense As String, ByVal pEmployee As String, ByVal pProject As String, _
    ByVal pELDescription As String, ByVal pELID As String, ByRef rtnMessage As String, ByVal pMemoUpdated As Boolean, ByVal pMemo As String) As Boolean


        Dim strDate As String = pDate
        Dim AllowZeroHourExpenseEntry As Boolean = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, ""))

        'Any unit can be used for Expenses
        If pUnits <> "" Then
            pUnits = mdlGProc.gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "1"
        End If

        Dim icount As Integer = DateDiff(DateInterval.Day, CDate(strDate), CDate(Now.ToShortDateString))

        ' Here the window is skipped by the giTEAdjustDateBeyondSystemSettings key; an unset key
        ' keeps it enforced.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then

            Dim iELDATE_ENT_OLDER_EXP As Integer = Session("DATE_ENT_OLDER_EXP")
            Dim iELDATE_ENT_GREATER_EXP As Integer = Session("DATE_ENT_GREATER_EXP")

            Select Case icount
                Case 0 'valid

                Case Is > 0 'Date Entry is in the past.
                    If icount > iELDATE_ENT_OLDER_EXP Then
                        Dim strMessage As String = "Your securtiy settings restrict you from recording a expense entry \n"
                        strMessage = strMessage & "that is more than " & iELDATE_ENT_OLDER_EXP & " days old."
                        rtnMessage = strMessage
                        Return False
                    End If
                Case Is < 0         'Date Entry is in the future.
                    If icount * -1 > iELDATE_ENT_GREATER_EXP Then
                        Dim strMessage As String = "Your securtiy settings restrict you from recording a expense entry \n"
                        strMessage = strMessage & "that is more than " & iELDATE_ENT_GREATER_EXP & " days in advance."
                        rtnMessage = strMessage
                        Return False
                    End If

            End Select
        End If


        ' For negative timecard entries

        If Session("AllowNegTE") = False And (pUnits < 0 Or (pCost <> "" AndAlso mdlGProc.gf_ConvertUSNumToGlobalDecimal(pCost) < 0)) Then
            rtnMessage = "Negative values are not allowed for expense entries."
            Return False
        ElseIf rtnMessage <> "" Then
            Return False
        End If


        '---------------------------------------------------------------------------------
        'Populate Expense Entry object and update the existing expense entry
        '---------------------------------------------------------------------------------

        Dim strActivity As String = pExpense

        Dim objELItem As BQExpenseLog.ExpenseEntry
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            objELItem = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQExpenseLog.DataBaseType.MSAccess)
        Else
            objELItem = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQExpenseLog.DataBaseType.SQL)
        End If
        ' GetExpenseEntryDetails loads the stored entry, so any field not set below keeps its
        ' saved value.
        objELItem.ELID = pELID
        objELItem.GetExpenseEntryDetails("")

        With objELItem
            .EmployeeTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & fp_EscapeSql(pEmployee) & "'", 0, 10, 10, False)
            .ProjectTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & fp_EscapeSql(pProject) & "'", 0, 10, 10, False)
        End With

        Dim PreUnits As Double = objELItem.Units

        ' The expense row is reloaded either way. Tax rates and the billable flag are refreshed
        ' from the expense only when the code changed; otherwise the stored values stay, and the
        ' billable checkbox is not used.
        If objELItem.ExpenseID = pExpense Then
            'same cost code
            objELItem.ExpenseTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Expense WHERE ExpID='" & fp_EscapeSql(pExpense) & "'", 0, 10, 10, False)
        Else
            objELItem.ExpenseTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Expense WHERE ExpID='" & fp_EscapeSql(pExpense) & "'", 0, 10, 10, False)

            If Not objELItem.ExpenseTable Is Nothing Then

                If IsDBNull(objELItem.ExpenseTable.Rows(0).Item("Tax1_Rate")) = False Then
                    objELItem.Tax1 = CDbl(objELItem.ExpenseTable.Rows(0).Item("Tax1_Rate"))
                Else
                    objELItem.Tax1 = 0.0
                End If

                If IsDBNull(objELItem.ExpenseTable.Rows(0).Item("Tax2_Rate")) = False Then
                    objELItem.Tax2 = CDbl(objELItem.ExpenseTable.Rows(0).Item("Tax2_Rate"))
                Else
                    objELItem.Tax2 = 0.0
                End If

                If IsDBNull(objELItem.ExpenseTable.Rows(0).Item("Tax3_Rate")) = False Then
                    objELItem.Tax3 = CDbl(objELItem.ExpenseTable.Rows(0).Item("Tax3_Rate"))
                Else
                    objELItem.Tax3 = 0.0
                End If

                objELItem.Billable = CInt(objELItem.ExpenseTable.Rows(0).Item("ExpBillable"))

            End If
        End If

        ' When description editing is off, the description resets to the expense's default text.
        If Session("gi_ELAllowDescriptionEdit") = True Then
            objELItem.Description = pELDescription
        Else
            objELItem.Description = CStr(objELItem.ExpenseTable.Rows(0).Item("ExpDescription"))
        End If

        If pUnits <> "" Then
            objELItem.Units = CDbl(pUnits)
        Else
            objELItem.Units = 1
        End If

        ' The cost follows the same rules as for a new entry: a typed value wins, a blank uses
        ' ExpCost, and a null or zero ExpCost is rejected.
        If pCost <> "" Then
            objELItem.ELCost = Convert.ToDouble(CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(pCost)))
        Else

            If IsDBNull(objELItem.ExpenseTable.Rows(0).Item("ExpCost")) = True OrElse objELItem.ExpenseTable.Rows(0).Item("ExpCost") = 0 Then
                rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value."
                Return False
            Else
                objELItem.ELCost = CDbl(objELItem.ExpenseTable.Rows(0).Item("ExpCost"))
            End If
        End If

        ' An approved (posted) entry can be changed only with the posted-edit permission.
        ' Otherwise the method returns False without a message.
        If objELItem.ELPosted <> 0 Then
            'if the entry is posted and the client cannot update posted entries, then don't proceed
            If Session("gi_ELAllowPostedEdit") = False Then
                Return False
            End If
        End If

        ' The approver is recorded as the current user ID in upper case.
        objELItem.ApprovedBy = UCase(Session("gs_UserID"))

        objELItem.ELDate = CDate("#" & strDate & "#")
        ' The markup is read from the text box, which fp_Save sets to "0" when left blank.
        objELItem.Markup = Convert.ToDouble(CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(Me.txtMU.Text.Trim)))
        objELItem.ApprovalStatus = 0

        ' The memo is written only when fp_Save detected a change against the loaded memo.
        If pMemoUpdated = True Then
            objELItem.Memo = pMemo
        Else
            'Do not update the memo.
        End If

        'Only update when the date is after the closing date
        If CDate(strDate) > Session("gs_ClosingDate") Then
            Return objELItem.UpdateExpenseEntry()
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript> alert('Expense Entry with date prior to the closing date cannot be updated.'); </script>")
        End If

    End Function

    ''' <summary>
    ''' Rebuilds the day list to fit the chosen month, keeping the previous day when it still
    ''' exists. For example, day 31 followed by a switch to April leaves 30 items. "31" is then not
    ''' found, so the first item, "1", stays selected.
    ''' </summary>
    Protected Sub ddMonth_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddMonth.SelectedIndexChanged

        Dim ChooseMonth As String = CStr(Me.ddMonth.SelectedIndex + 1)
        Dim MonthDay As Short = 0
        Select Case ChooseMonth
            Case "1"
                MonthDay = 31
            Case "2"
                ' February uses the selected year, so leap years give 29 days.
                MonthDay = Date.DaysInMonth(CInt(Me.ddYear.SelectedValue), 2)
            Case "3"
                MonthDay = 31
            Case "4"
                MonthDay = 30
            Case "5"
                MonthDay = 31
            Case "6"
                MonthDay = 30
            Case "7"
                MonthDay = 31
            Case "8"
                MonthDay = 31
            Case "9"
                MonthDay = 30
            Case "10"
                MonthDay = 31
            Case "11"
                MonthDay = 30
            Case "12"
                MonthDay = 31
        End Select

        Dim PrevDay As String = Me.ddDay.SelectedValue
        AddDays(MonthDay)
        If Me.ddDay.Items.FindByValue(PrevDay) IsNot Nothing Then Me.ddDay.SelectedValue = PrevDay

    End Sub

    ''' <summary>
    ''' Appending "" turns Nothing or DBNull into an empty string. Single quotes are doubled so the
    ''' value fits inside a quoted SQL literal; for example, O'Brien becomes O''Brien.
    ''' </summary>
    Private Shared Function fp_EscapeSql(ByVal pValue As Object) As String
        Return CStr(pValue & "").Replace("'", "''")
    End Function
End Class
