Partial Public Class mAddEditTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the data helper for the current request only. It is created on the first, non-postback
    ''' load and used there just to fill the two dropdowns, so it is Nothing during postback
    ''' handlers.
    ''' </summary>
    Dim obj_GetDataTable As AJAXEngine.GetDataTables

    ''' <summary>
    ''' Everything here runs only on the first request. Postbacks keep control values from view
    ''' state, so the lists are not rebuilt and a selection made by the user survives into
    ''' cmdSave_Click.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            ' This must run before the MaximumRecords and UseProjectCtrl reads below, because it
            ' is what writes those session keys.
            fp_GetOtherSettings()

            ' A provider value of "JET" selects Access mode and any other value selects SQL mode.
            ' The same test is repeated wherever a data object is built on this page.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
            Else
                obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
            End If

            obj_GetDataTable.CurrentProjectID = ""
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.EmpFilter = ""
            obj_GetDataTable.FiltersONOFF = False
            ' The " |. " separator in this expression is the one the rest of the page splits on.
            ' For example, "P100 |. Office" splits to "P100" as the ID, and GetProjectName takes
            ' "Office" as the name.
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ' If fp_GetOtherSettings left no MaximumRecords value in the session, the helper is
            ' capped at 1000 rows.
            If Not Session("MaximumRecords") Is Nothing Then
                obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If
            If Not Session("UseProjectCtrl") Is Nothing Then
                obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
            Else
                obj_GetDataTable.ProjectControl = False
            End If
            obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
            obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
            obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

            ' Both lists are requested as active records in the time card context. A Nothing
            ' result leaves the matching dropdown empty rather than failing.
            Dim dt_Projects As DataTable = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
            Dim dt_Activities As DataTable = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

            If Not dt_Projects Is Nothing Then
                ' Text and value both come from the combined "ID" column, so each item's value is
                ' the whole "id |. name..." string and not the bare ID. Later code recovers the ID
                ' with Split(...)(0).
                Me.ddProjID.DataSource = dt_Projects
                Me.ddProjID.DataTextField = "ID"
                Me.ddProjID.DataValueField = "ID"
                Me.ddProjID.DataBind()
            End If

            If Not dt_Activities Is Nothing Then
                Me.ddActID.DataSource = dt_Activities
                Me.ddActID.DataTextField = "ID"
                Me.ddActID.DataValueField = "ID"
                Me.ddActID.DataBind()
            End If

            ' Activity strings have the form "id |. description |. B-or-NB |. min hours", so
            ' segment 2 is the billable flag. For example, "DES |. Design |. B |. 0.25" gives "B"
            ' and ticks Billable. An item with fewer than three segments would make the index 2
            ' lookup throw.
            If Me.ddActID.Text <> "" Then
                If Split(ddActID.SelectedItem.Text, " |. ")(2) = "B" Then
                    chkBillable.Checked = True
                Else
                    chkBillable.Checked = False
                End If
            End If

            ' The day list starts with 31 entries whatever the month is.
            ' ddMonth_SelectedIndexChanged narrows it later, and today's day number always fits in
            ' 31.
            AddDays(31)
            Addyears()

            Me.ddYear.SelectedValue = Date.Now.Year.ToString()
            mdlGProc.gp_SetDDmonthDDdayLocation(ddMonth, ddDay)

            ' AbbreviatedMonthNames has 13 slots, and the thirteenth is unused by the Gregorian
            ' calendar. Removing index 12 leaves the twelve month names of the current culture.
            Dim lstMonthList As New List(Of String)(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedMonthNames)
            lstMonthList.RemoveAt(12)

            ' Month item values are culture names such as "Mar" and not numbers. updateTimeEntry
            ' puts this name straight into its date string, and FillControls converts the stored
            ' month number to a name to select it.
            ddMonth.DataSource = lstMonthList
            ddMonth.DataBind()

            ' The presence of TEID in the query string decides add versus update. cmdSave_Click
            ' repeats the same test to choose between insert and update.
            If (Request.QueryString.Get("TEID") Is Nothing) Then
                lblTitle.Text = "Add Time Entry"
                ddDay.SelectedValue = Date.Today.Day
                ' The month list is zero-based, so month 3 maps to index 2.
                ddMonth.SelectedIndex = Date.Today.Month - 1
                ddYear.SelectedValue = Date.Today.Year

            Else
                lblTitle.Text = "Update Time Entry"
                ' If the entry cannot be loaded, FillControls returns early. The title still reads
                ' "Update Time Entry", but the date lists keep their defaults without a selected
                ' day.
                FillControls()
            End If

            Page.Title = lblTitle.Text
        End If
    End Sub

    ''' <summary>
    ''' Loads the stored entry named by TEID and copies its fields into the form. Each dropdown is
    ''' selected by rebuilding the exact combined string its items carry.
    ''' </summary>
    Protected Sub FillControls()
        Dim te As DORVEDOR_TimeEntry.TimeEntry
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            te = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            te = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If
        ' The Request indexer looks through query string, form, cookies and server variables.
        ' Page_Load only calls this method when the query string holds TEID.
        te.TEID = Request("TEID").ToString()
        If te.GetTimeEntryDetails("") = False Then
            Exit Sub
        End If
        ddDay.SelectedValue = te.TEDate.Day
        ddMonth.SelectedValue = gf_ConvertMonthNumberToName(CStr(te.TEDate.Month))
        ddYear.SelectedValue = te.TEDate.Year
        ' The combined string is rebuilt so it matches a project item value exactly. Setting
        ' SelectedValue to a value no item has, such as a project missing from the active list,
        ' raises an ArgumentOutOfRangeException.
        Dim strSQL As String = "SELECT ProjectID + ' |. ' + ProjectName AS ID FROM Project WHERE ProjectID='" & Replace(te.ProjectID, "'", "''") & "';"
        Dim strSelValue As String = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

        ddProjID.SelectedValue = strSelValue
        lblProjectName.Text = te.ProjectName

        ' Jet concatenates with & and uses IIf, while SQL Server uses + with CASE and casts the
        ' numeric AC_MinHours to varchar. Both produce the four-segment string that Page_Load
        ' splits, with ActivityBillable = -1 mapped to "B".
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            strSQL = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity WHERE ActivityID='" & Replace(te.ActivityID, "'", "''") & "';"
        Else
            strSQL = "SELECT ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  WHERE ActivityID='" & Replace(te.ActivityID, "'", "''") & "';"
        End If
        strSelValue = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        ddActID.SelectedValue = strSelValue

        txtTEHours.Text = te.aHours
        txtTECostRate.Text = te.CostRate
        txtTEBillRate.Text = te.BillRate
        txtTEMemo.Text = te.Memo
        txtTEDescription.Text = te.Description
        chkBillable.Checked = te.Billable
        chkApproved.Checked = te.IsApproved
        chkOT.Checked = te.IsOverTime
        chkXtra.Checked = te.ExtraWork
        chkApproved.Checked = te.IsApproved
        ' An approved entry can be saved again only when both gi_TEAllowPostedEdit and
        ' giTEAllowUpdate are True. Otherwise Save is disabled. An unapproved entry leaves the
        ' button as it was.
        If chkApproved.Checked Then
            'giTEAllowUpdate ------------------------------------- 
            If Session("gi_TEAllowPostedEdit") = True Then
                If Session("giTEAllowUpdate") = True Then
                    cmdSave.Enabled = True
                Else
                    cmdSave.Enabled = False
                End If
            Else
                cmdSave.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies settings into session keys that Page_Load and the save and update paths read. On
    ''' Error Resume Next means a failing read skips only that statement, leaving its session key as
    ''' it was before.
    ''' </summary>
    Sub fp_GetOtherSettings()
        On Error Resume Next
        Dim szUserID As String
        Dim aryModList() As String = Nothing
        Dim szModID As String = String.Empty

        szUserID = UCase(Session("gs_UserID"))

        ' Calls that pass True also pass the uppercased user ID. The third argument is the value
        ' the setting falls back to.
        Session("TCWV_EmployeeListSortField") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TCWV_EMP_SORTFLD", "EmployeeID", True, szUserID)
        szModID = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TCWV_GRD_SORTFLD", "ASC", True, szUserID)
        Session("TCWV_GridSortOrder") = szModID
        Session("TCWV_ProjectListSortField") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TCWV_PROJ_SORTFLD", "ProjectID", True, szUserID)
        Session("TCWV_ActivityListSortField") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TCWV_ACTIVITY_SORTFLD", "ActivityID", True, szUserID)
        Session("ShowVendors") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TCWV_SHOW_VENDORS", "True", True, szUserID)
        Session("RBAddNewModeTE") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_TE", "True", True, szUserID)

        ' The Approved box is usable only when the AutoApproveTE application setting and the
        ' user's giAllowToApproveTEs permission are both True. Session("AutoApproveTE") mirrors
        ' that result.
        If (TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AutoApproveTE", Session("gs_SettingPath")) = True) And (Session("giAllowToApproveTEs") = True) Then
            chkApproved.Enabled = True
            Session("AutoApproveTE") = True
        Else
            chkApproved.Enabled = False
            Session("AutoApproveTE") = False
        End If

        Session("ShowAHrs") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SHOW_A_HRS", "True", False, "")
        Session("ShowBHrs") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SHOW_B_HRS", "False", False, "")
        Session("DoNotShowTotalsSys") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False", False, "")
        Session("DoNotShowTotalsUser") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_USER", "0", True, UCase(Session("gs_UserID")))

        ' The fallback here is the session's current MaximumRecords value. On a first visit that
        ' value can be Nothing, and Page_Load then substitutes 1000 if the key is still Nothing.
        Session("MaximumRecords") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")

        ' Project control must first be switched on in the application settings. Only then can the
        ' USE_PROJECT_CONTROL database setting, falling back to True, decide the value. Otherwise
        ' it is forced to False.
        If TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProjectControl", Session("gs_SettingPath")) = True Then
            Session("UseProjectCtrl") = True
            Session("UseProjectCtrl") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "USE_PROJECT_CONTROL", Session("UseProjectCtrl"), False, "")
        Else
            Session("UseProjectCtrl") = False
        End If

        ' The fallback is DayNames(0), the current culture's name for Sunday, which is then
        ' converted to a weekday number.
        Session("FirstDayOfWeek") = mdlGProc.gf_ConvertWeekDayToNumber(mdlGProc.gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
        Session("MinTimeIncrement") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, "")
        Session("SSTimeIncr") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_FRMTIMECARD_SSTIMEINCR", "15", False, "")
        ' These two values, defaulting to 365, are the backward and forward day limits that
        ' saveTimeEntry and updateTimeEntry enforce.
        Session("DATE_ENT_OLDER") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")
        Session("ShowWeekEnds") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SHOW_WEEKENDS", "0", True, UCase(Session("gs_UserID")))
        Session("SHOW_START_STOP") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SHOW_START_STOP", "0", True, szUserID)
        Session("AllowNegTE") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "ALLOW_NEG_TE", "0", False, "")
    End Sub

    ''' <summary>
    ''' The same TEID test as Page_Load chooses between inserting a new entry and updating the
    ''' existing one.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        If Request.QueryString.Get("TEID") Is Nothing Then
            fp_SaveTE()
        Else
            fp_UpdateTE()
        End If

    End Sub

    ''' <summary>
    ''' Blank hours are rejected with an alert before anything else runs. When zero-hour entries are
    ''' allowed, the update goes straight ahead. Otherwise only the exact texts "", "0" and "0.0"
    ''' count as zero: Save is disabled without a message, while text such as "0.00" passes on to
    ''' updateTimeEntry.
    ''' </summary>
    Private Sub fp_UpdateTE()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '2K4
        ''EMPH #3
        ''DESC: PURPOSE OF THIS CHANGE AS FOLLOWS: CORRECTED THE LOGIC OF ENSURING WHEN UPDATING OF HOURS FIELD
        ''DATE: NOV 2005
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If txtTEHours.Text.Trim().Length <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript> alert('Hours field cannot be empty.'); </script>")
            Exit Sub
        End If

        ' The setting's result is used directly as a condition, so the fallback "1" converts to
        ' True. This call also requires cnGlobal to be an OleDbConnection.
        If mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, "") Then
            If (updateTimeEntry() = False) Then
                Exit Sub
            End If

            ' After a successful update, Save stays usable only when the RETURN_NEW_MODE_TE
            ' setting loaded into RBAddNewModeTE is True.
            If Session("RBAddNewModeTE") <> True Then
                cmdSave.Enabled = False
            End If

            Exit Sub
        Else
            If (txtTEHours.Text = "" Or txtTEHours.Text = "0" Or txtTEHours.Text = "0.0") Then
                cmdSave.Enabled = False
                Exit Sub
            End If

            If (updateTimeEntry() = False) Then
                Exit Sub
            End If
            If Session("RBAddNewModeTE") <> True Then
                cmdSave.Enabled = False
            End If
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Checks the date window and the hours sign, reloads the stored entry, applies the form values
    ''' over it and calls UpdateTimeEntry. It returns False on any rejection, with an alert for the
    ''' date-window and update cases.
    ''' </summary>
    Private Function updateTimeEntry() As Boolean
        Dim v_TEDate As String
        ' For any short date pattern other than "M/d/yyyy", the string is built day first. Day 14
        ' with month "Mar" becomes "14/Mar/" followed by the year, and CDate must then parse it in
        ' the current culture.
        If Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
            v_TEDate = ddDay.SelectedValue & "/" & ddMonth.SelectedValue & "/" & ddYear.SelectedValue
        Else
            ''""MM/DD/YYYY"
            v_TEDate = ddMonth.SelectedValue & "/" & ddDay.SelectedValue & "/" & ddYear.SelectedValue
        End If

        Dim ll_DateDifference As Integer

        ' Today's short date string is parsed back so that both operands are whole days. The
        ' result is positive for past dates: an entry 3 days old gives 3, and one 2 days ahead
        ' gives -2. The week arguments do not affect a Day interval.
        ll_DateDifference = DateDiff(DateInterval.Day, CDate(v_TEDate), CDate(System.DateTime.Now.ToShortDateString), Global.Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        ' Users flagged with giTEAdjustDateBeyondSystemSettings skip both limits entirely.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim li_DateLimitBackward As Integer = Session("DATE_ENT_OLDER")
            Dim li_DateLimitForward As Integer = Session("DATE_ENT_GREATER")
            Select Case ll_DateDifference
                Case 0
                    ''' Use the entered date
                Case Is > 0
                    ''' ll_DateDifference has positive value entered date is less than system date
                    If (ll_DateDifference <= li_DateLimitBackward) Then
                        ''' Entered date is within user set backdated days. Use entered date
                    Else
                        ''' If the time entry is outside the backdated day limit, show message and discard entry
                        Dim ls_Message As String = "Your securtiy settings restrict you from recording a time entry \n"
                        ls_Message = ls_Message & "that is more than " & CStr(li_DateLimitBackward) & " days old."
                        ' The \n in the message reaches the alert as a JavaScript newline escape.
                        ' The script is registered as a startup script under the key
                        ' "Alert1Message".
                        Page.ClientScript.RegisterStartupScript(GetType(mAddEditTE), "Alert1Message", "<script language=Javascript>alert('" & ls_Message & "') </script>")
                        Return False
                    End If
                Case Is < 0
                    ''' ll_DateDifference has negative value entered date is greater than system date
                    If -ll_DateDifference <= li_DateLimitForward Then
                        ''' Entered date is within user set future days. Use entered date
                    Else
                        ''' If the time entry is outside the future allowed day limit, show message and discard entry
                        Dim ls_Message As String = "Your securtiy settings restrict you from recording a time entry \n"
                        ls_Message = ls_Message & "that is more than " & CStr(li_DateLimitForward) & " days in advance."
                        Page.ClientScript.RegisterStartupScript(GetType(mAddEditTE), "Alert1Message", "<script language=Javascript>alert('" & ls_Message & "') </script>")
                        Return False
                    End If
            End Select


        End If

        ' Unless AllowNegTE is set, negative hours make the method return False without any alert.
        If Session("AllowNegTE") = False Then
            If mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text.Trim()) < 0 Then
                Return False
            End If
        End If

        ' Segment 0 of the combined value is the bare activity ID. For example, "DES |. Design |.
        ' B |. 0.25" gives "DES".
        Dim justActivityID As String = Split(ddActID.SelectedValue, " |. ")(0)

        ' The four general activity IDs are reloaded on every save, falling back to the GEN:
        ' defaults. Overtime rates are ignored only when the activity is one of these four, OT is
        ' ticked and IGNORE_OTRatesFor_COMP_VAC_SICK_HOL is True.
        Session("gs_DefaultGENVAC") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_ACTIVITY_COMP", "GEN:COMP", False, "")
        Dim lb_IgnoreOTRates As Boolean
        If (justActivityID = Session("gs_DefaultGENVAC") Or justActivityID = Session("gs_DefaultGENSICK") Or justActivityID = Session("gs_DefaultGENHOL") Or justActivityID = Session("gs_DefaultGENCOMP")) And chkOT.Checked = True And Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
            lb_IgnoreOTRates = True
        Else
            lb_IgnoreOTRates = False
        End If
        Dim TE As DORVEDOR_TimeEntry.TimeEntry
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            TE = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            TE = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If
        ' The stored entry is loaded first so that its old hours are captured in ExistingHours
        ' before aHours is overwritten further down. UpdateTimeEntry receives that old value.
        TE.TEID = Request.QueryString.Get("TEID")
        ' Get the existing TE values
        TE.GetTimeEntryDetails("")
        Dim ExistingHours As Double = TE.aHours

        ' Both branches reload the activity row. Only when the activity has changed are the three
        ' tax rates taken from the new row, with DBNull becoming 0. Rows(0) requires that the
        ' selected activity exists.
        If TE.ActivityID = justActivityID Then
            TE.ActivityTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Activity WHERE ActivityID='" & Replace(Split(ddActID.SelectedValue, " |. ")(0), "'", "''") & "'", 0, 10, 10, False)
        Else
            TE.ActivityTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Activity WHERE ActivityID='" & Replace(Split(ddActID.SelectedValue, " |. ")(0), "'", "''") & "'", 0, 10, 10, False)
            If Not IsDBNull(TE.ActivityTable.Rows(0).Item("Tax1_Rate")) Then
                TE.Tax1 = TE.ActivityTable.Rows(0).Item("Tax1_Rate")
            Else
                TE.Tax1 = 0
            End If
            If Not IsDBNull(TE.ActivityTable.Rows(0).Item("Tax2_Rate")) Then
                TE.Tax2 = TE.ActivityTable.Rows(0).Item("Tax2_Rate")
            Else
                TE.Tax2 = 0
            End If
            If Not IsDBNull(TE.ActivityTable.Rows(0).Item("Tax3_Rate")) Then
                TE.Tax3 = TE.ActivityTable.Rows(0).Item("Tax3_Rate")
            Else
                TE.Tax3 = 0
            End If
        End If

        ' The employee row is looked up by the logged-in user, and the project row by the ID
        ' segment of the selected project.
        TE.EmployeeTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "'", 0, 10, 10, False)
        TE.ProjectTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & Replace(Split(ddProjID.SelectedValue, " |. ")(0), "'", "''") & "'", 0, 10, 10, False)

        ' Descriptions are applied only when editing is allowed, and are cut to their first 100
        ' characters. Otherwise the loaded description stays.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            If txtTEDescription.Text <> String.Empty Then
                ' cut off any characters beyond 100 that can be found in the database table Description field
                If txtTEDescription.Text.Length > 100 Then
                    txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If
            End If
            TE.Description = txtTEDescription.Text
        End If

        TE.IsOverTime = chkOT.Checked
        ' CInt(True) is -1 in VB, so ticked boxes are stored as -1 and unticked ones as 0. This
        ' matches the -1 convention the activity SQL uses for ActivityBillable.
        TE.ExtraWork = CInt(chkXtra.Checked)
        TE.Billable = CInt(chkBillable.Checked)

        ' An empty rate box leaves the rate loaded from the stored entry unchanged.
        If txtTEBillRate.Text <> "" Then
            TE.BillRate = mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtTEBillRate.Text)
        End If

        If txtTECostRate.Text <> "" Then
            TE.CostRate = mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtTECostRate.Text)
        End If

        TE.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = lb_IgnoreOTRates

        ' The new hours go into both aHours and TEHours. The previous amount survives only in
        ' ExistingHours.
        If txtTEHours.Text <> "" Then
            TE.aHours = mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text)
            TE.TEHours = mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text)
        End If

        ' A blank increment is reset to "0.25" in the session before it is converted.
        If Session("MinTimeIncrement") = "" Then
            Session("MinTimeIncrement") = "0.25"
        End If

        TE.MinimumTimeIncrement = mdlGProc.gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))
        TE.IsApproved = CInt(chkApproved.Checked)
        TE.ApprovedBy = UCase(Session("gs_UserID"))

        ' The date text is wrapped in # delimiters in the form of an Access date literal.
        TE.TEDate = "#" & v_TEDate & "#"
        TE.Memo = txtTEMemo.Text
        Dim bln_Status As Boolean = TE.UpdateTimeEntry(ExistingHours)
        ' The return message is alerted whether the update succeeded or failed.
        Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript>alert('" & TE.ReturnMessage & "') </script>")
        Return bln_Status
    End Function
    ''' <summary>
    ''' Validates the hours, fills in a missing description and project name, applies the zero-hour
    ''' rule and then calls saveTimeEntry. On success the page redirects to the viewer, and on
    ''' failure it stays with the alerts saveTimeEntry registered.
    ''' </summary>
    Private Sub fp_SaveTE()
        If txtTEHours.Text.Trim().Length <= 0 Then
            lblHours.Style("color") = "Red"
            cmdSave.Enabled = True
            Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript> alert('Hours field cannot be empty.'); </script>")
            Exit Sub
        End If

        '------------------------------------------------------------------------------
        '24-10-2007 begin
        '------------------------------------------------------------------------------
        If (Me.txtTEDescription.Text.Trim().Equals(String.Empty)) Then
            ' An empty description is replaced by the activity's ActivityDescription. This happens
            ' before saveTimeEntry copies the box into the entry, which it does only when
            ' description editing is allowed.
            Dim strSQL As String
            strSQL = "SELECT ActivityDescription FROM Activity WHERE ActivityID = '" & Replace(Split(ddActID.SelectedValue, " |. ")(0), "'", "''") & "';"
            Dim strSelValue As String = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            Me.txtTEDescription.Text = strSelValue
        End If

        ' The project label is normally set by GetProjectName when the project changes. Here it is
        ' filled from the Project table if it is still empty.
        If (Me.lblProjectName.Text.Trim().Equals(String.Empty)) Then
            Dim strSQL As String
            strSQL = "SELECT ProjectName FROM Project WHERE ProjectID = '" & Replace(Split(ddProjID.SelectedValue, " |. ")(0), "'", "''") & "';"
            Dim strSelValue As String = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            Me.lblProjectName.Text = strSelValue
        End If
        '------------------------------------------------------------------------------
        '24-10-2007 end
        '------------------------------------------------------------------------------
        If mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, "") Then
            If (saveTimeEntry() = False) Then
                Exit Sub
            Else
                ' Passing True ends the response, so nothing after the redirect runs.
                Response.Redirect("mTimeViewer.aspx", True)
            End If
        Else
            If (txtTEHours.Text = "" Or txtTEHours.Text = "0" Or txtTEHours.Text = "0.0") Then
                lblHours.ForeColor = Drawing.Color.Red
                Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript> alert('Zero Hour Time entry is not allowed.'); </script>")
                Exit Sub
            End If

            If (saveTimeEntry() = False) Then
                Exit Sub
            Else
                Response.Redirect("mTimeViewer.aspx", True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the date through gf_ConvertDateToString rather than the culture test used by
    ''' updateTimeEntry. It then applies the same date window and hours checks, enforces the
    ''' project's budget restriction, fills a new entry and calls InsertTimeEntry.
    ''' </summary>
    Private Function saveTimeEntry() As Boolean

        ''EMPH#3
        Dim v_TEDate As String = mdlGProc.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

        Dim ll_DateDifference As Integer

        ll_DateDifference = DateDiff(DateInterval.Day, CDate(v_TEDate), CDate(System.DateTime.Now.ToShortDateString), Global.Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim li_DateLimitBackward As Integer = Session("DATE_ENT_OLDER")
            Dim li_DateLimitForward As Integer = Session("DATE_ENT_GREATER")
            Select Case ll_DateDifference
                Case 0
                    ''' Use the entered date
                Case Is > 0
                    ''' ll_DateDifference has positive value entered date is less than system date
                    If (ll_DateDifference <= li_DateLimitBackward) Then
                        ''' Entered date is within user set backdated days. Use entered date
                    Else
                        ''' If the time entry is outside the backdated day limit, show message and discard entry
                        Dim ls_Message As String = "Your securtiy settings restrict you from recording a time entry \n"
                        ls_Message = ls_Message & "that is more than " & CStr(li_DateLimitBackward) & " days old."
                        Page.ClientScript.RegisterStartupScript(GetType(mAddEditTE), "Alert1Message", "<script language=Javascript>alert('" & ls_Message & "') </script>")
                        Return False

                    End If
                Case Is < 0
                    ''' ll_DateDifference has negative value entered date is greater than system date
                    If -ll_DateDifference <= li_DateLimitForward Then
                        ''' Entered date is within user set future days. Use entered date
                    Else
                        ''' If the time entry is outside the future allowed day limit, show message and discard entry
                        Dim ls_Message As String = "Your securtiy settings restrict you from recording a time entry \n"
                        ls_Message = ls_Message & "that is more than " & CStr(li_DateLimitForward) & " days in advance."
                        Page.ClientScript.RegisterStartupScript(GetType(mAddEditTE), "Alert1Message", "<script language=Javascript>alert('" & ls_Message & "') </script>")
                        Return False
                    End If
            End Select
        End If

        'begin "AllowNegTEs"
        If Session("AllowNegTE") = False Then
            ' With negative entries disallowed, blank hours also return False silently here.
            If Trim(txtTEHours.Text) = "" Then
                Return False
            End If
            If mdlGProc.gf_ConvertUSNumToGlobalDecimal(Trim(txtTEHours.Text)) < 0 Then
                Return False
            End If
        End If

        Dim justActivityID As String = Split(ddActID.SelectedValue, " |. ")(0)

        Session("gs_DefaultGENVAC") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_ACTIVITY_COMP", "GEN:COMP", False, "")
        '---------------------------------------------------------------------------------------------------------------------------------------------------------------------------------


        Dim te As DORVEDOR_TimeEntry.TimeEntry
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            te = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            te = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If
        te.AllowOverTime = Session("gi_TEAllow_OT")

        ''EMPH #3 SORTED BY EMPLOYEE
        te.ActivityTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Activity WHERE ActivityID='" & Replace(Split(ddActID.SelectedValue, " |. ")(0), "'", "''") & "'", 0, 10, 10, False)
        te.EmployeeTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "'", 0, 10, 10, False)
        te.ProjectTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & Replace(Split(ddProjID.SelectedValue, " |. ")(0), "'", "''") & "'", 0, 10, 10, False)

        ' A DBNull BudgetID concatenated with "" becomes "", so no budget means no restriction.
        ' The restriction flag is on only when Use_EmpfromBudgetOnly is -1.
        Dim Budget As String = te.ProjectTable.Rows(0)("BudgetID") & ""
        Dim lv_TR As Int16 = CInt(IIf(IsDBNull(te.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly")), 0, te.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly") & ""))
        Dim strSQL As String
        ' The employee passes if listed directly against the budget in BudgetActivity. Failing
        ' that, the employee passes if they belong to an employee group linked to the budget
        ' through EGID. If neither holds, an alert is shown and False is returned.
        If lv_TR = -1 And Budget <> "" Then
            strSQL = "SELECT EmployeeID FROM BudgetActivity WHERE "
            strSQL = strSQL & "BudgetID = '" & Replace(Budget, "'", "''") & "' AND "
            strSQL = strSQL & "EmployeeID = '" & Replace(te.EmployeeID, "'", "''") & "';"
            Dim cmd As New OleDb.OleDbCommand(strSQL, Session("cnGlobal"))
            Dim dr As OleDb.OleDbDataReader
            dr = cmd.ExecuteReader
            If Not dr.Read Then
                ' The first reader is closed before the same command and connection run the second
                ' query.
                dr.Close()
                strSQL = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                strSQL = strSQL & "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                strSQL = strSQL & "((BudgetActivity.BudgetID = '" & Replace(Budget, "'", "''") & "') AND (EmployeeGroupDetail.EmployeeID = ?));"
                cmd.CommandText = strSQL
                ' OleDb parameters bind by position to the ? placeholder, so the name given here
                ' is not used for matching.
                cmd.Parameters.AddWithValue("@EmployeeID", te.EmployeeID & "")
                dr = cmd.ExecuteReader
                If Not dr.Read Then
                    If Not dr.IsClosed Then
                        dr.Close()
                    End If
                    dr = Nothing
                    cmd = Nothing
                    ' The message is assembled from custom project, budget and employee labels
                    ' held in the session.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "BudgetMessage", "<script language=Javascript>alert('You are not allowed to record time against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to time entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted." & "') </script>")
                    Return False
                    Exit Function
                End If
                dr.Close()
            End If
            ' This runs after either a direct or a group match, so the open reader is closed in
            ' both cases.
            If Not dr.IsClosed Then
                dr.Close()
            End If
            dr = Nothing
            cmd = Nothing
        End If
        'MPH# 1143 END

        If Session("gi_TEAllowDescriptionEdit") = True Then
            If txtTEDescription.Text <> String.Empty Then
                ' cut off any characters beyond 100 that can be found in the database table Description field
                If txtTEDescription.Text.Length > 100 Then
                    txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If
            End If
            te.Description = txtTEDescription.Text
        End If

        ' Only the insert path attaches these two helpers, both built on the shared connection.
        te.GeneralTimeEntry = New DORVEDOR_TimeEntry.GeneralTimeEntry(Session("cnGlobal"))
        te.GetCorrectRates = New DORVEDOR_TimeEntry.RatesForTimeEntry(Session("cnGlobal"))

        te.IsOverTime = chkOT.Checked
        te.ExtraWork = CInt(chkXtra.Checked)
        ' When the Billable box is disabled, the flag comes from the activity's ActivityBillable
        ' column instead of the box.
        If chkBillable.Enabled = True Then
            te.Billable = CInt(chkBillable.Checked)
        Else
            If Not te.ActivityTable Is Nothing Then
                te.Billable = CInt(te.ActivityTable.Rows(0).Item("ActivityBillable"))
            End If
        End If

        ' A missing SSTimeIncr session value falls back to "15".
        te.SSTimeIncr = IIf(Session("SSTimeIncr") Is Nothing, "15", Session("SSTimeIncr"))
        '------------------------------------------------------------------------------------
        If txtTEBillRate.Text <> "" Then
            te.BillRate = mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtTEBillRate.Text)
        End If

        If txtTECostRate.Text <> "" Then
            te.CostRate = mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtTECostRate.Text)
        End If

        If txtTEHours.Text <> "" Then
            te.TEHours = mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text)
            te.aHours = mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text)
        End If

        ' Unlike the update path, there is no blank fallback here. This relies on
        ' fp_GetOtherSettings having stored MinTimeIncrement, whose default is "0.25".
        te.MinimumTimeIncrement = mdlGProc.gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))
        te.IsApproved = CInt(chkApproved.Checked)
        te.ApprovedBy = UCase(Session("gs_UserID"))

        te.TEDate = "#" & v_TEDate & "#"
        te.Memo = txtTEMemo.Text

        Dim lv_IsSub As String
        lv_IsSub = gf_ExecuteQueryScalar("SELECT isSub FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
        ' Only an isSub value of "-1" marks the entry as a sub entry. Every other value is stored
        ' as "0".
        te.IsSub = IIf(lv_IsSub.ToString() = "-1", "-1", "0")

        Dim bln_status As Boolean = te.InsertTimeEntry
        Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript>alert('" & te.ReturnMessage & "') </script>")

        Return bln_status
    End Function
    ''' <summary>
    ''' Rebuilds the day list for the chosen month. February asks DaysInMonth for the selected year,
    ''' giving 29 in leap years and 28 otherwise. Because AddDays clears the list, the chosen day
    ''' resets to the first item, "1".
    ''' </summary>
    Protected Sub ddMonth_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddMonth.SelectedIndexChanged
        Dim MonthIndex As String = CStr(Me.ddMonth.SelectedIndex + 1)
        Dim days As Int16 = 0
        Select Case MonthIndex
            Case "1"
                days = 31
            Case "2"
                days = Date.DaysInMonth(CInt(Me.ddYear.SelectedValue), 2)
            Case "3"
                days = 31
            Case "4"
                days = 30
            Case "5"
                days = 31
            Case "6"
                days = 30
            Case "7"
                days = 31
            Case "8"
                days = 31
            Case "9"
                days = 30
            Case "10"
                days = 31
            Case "11"
                days = 30
            Case "12"
                days = 31
        End Select
        AddDays(days)
    End Sub
    ''' <summary>
    ''' Clears and refills the list with days 1 to the given count, using each number's text as both
    ''' label and value.
    ''' </summary>
    Private Sub AddDays(ByVal days As Int16)
        If Me.ddDay.Items.Count > 0 Then
            Me.ddDay.Items.Clear()
        End If

        For i As Integer = 1 To days
            Me.ddDay.Items.Add(i.ToString())
        Next
    End Sub
    ''' <summary>
    ''' The list runs from 1980 to whichever is later, 2020 or next year. In any year after 2019 it
    ''' therefore ends one year ahead of the current one.
    ''' </summary>
    Private Sub Addyears()
        For i As Integer = 1980 To Math.Max(2020, Date.Today.Year + 1)
            Me.ddYear.Items.Add(i.ToString())
        Next
    End Sub
    Protected Sub ddProjID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProjID.SelectedIndexChanged
        GetProjectName()
    End Sub
    ''' <summary>
    ''' Takes the text after the first " |. ", using an offset of 4 for the separator's length. For
    ''' example, "P100 |. Office" shows "Office".
    ''' </summary>
    Private Sub GetProjectName()
        Dim pname As String = Me.ddProjID.SelectedValue
        Me.lblProjectName.Text = pname.Substring(pname.IndexOf(" |. ") + 4)
    End Sub
    ''' <summary>
    ''' Returns to the viewer without saving anything.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Response.Redirect("mTimeViewer.aspx", True)
    End Sub

End Class
