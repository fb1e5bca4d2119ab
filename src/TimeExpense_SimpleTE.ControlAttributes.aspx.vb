' Loads the time card's per-user and application settings into Session, sets up the client-side
' script handlers for the page's controls and grid rows, and handles the New command.
' fp_GetOtherSettings fills Session keys such as sort fields, visibility flags, date limits and
' permissions, and restores a few display controls from a stored preference string.
' fp_ControlAttributes and gridTESimple_RowCreated attach JavaScript handlers; RowCreated also
' applies per-day read-only, colour and save-result markings from the bound row and from Session
' permissions. cmdNew_Click may save or refresh depending on the posted event argument, then adds
' a row and records which row's project box should take focus.
Imports WebSuite.srvTimeCard
Imports WebSuite.srvTimeCardTrans
Imports WebSuite.srvEmpProject
Imports WebSuite.srvTimesheet
Imports System.Drawing
Imports System.Web.UI.WebControls


Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

#Region "Page Functions"

    ''' <summary>
    ''' Reads every setting the page depends on into Session, so later code reads Session rather
    ''' than the settings store. Calls that pass True with the upper-cased user ID read a per-user
    ''' value; calls that pass False read an application-wide value; the third argument is the value
    ''' used when nothing is stored.
    ''' </summary>
    Public Sub fp_GetOtherSettings()
        ' Any failing lookup, CBool conversion or array access is skipped and execution continues
        ' with the next statement, so a bad stored value leaves that Session key or control as it
        ' already was instead of aborting the whole load.
        On Error Resume Next
        'get other data
        Dim sUserID As String = UCase(Session("gs_UserID"))

        Dim sAryPreferences() As String
        Dim sPreferences As String = String.Empty

        Session("TCWV_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "TCWV_EMP_SORTFLD", "EmployeeID", True, sUserID)
        ' The sort order goes through sPreferences before reaching Session; the same variable is
        ' reused later for the display-settings string.
        sPreferences = gf_GetSettings(Session("cnGlobal"), "TCWV_GRD_SORTFLD", "ASC", True, sUserID)
        Session("TCWV_GridSortOrder") = sPreferences
        Session("TCWV_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "TCWV_PROJ_SORTFLD", "ProjectID", True, sUserID)
        Session("TCWV_ActivityListSortField") = gf_GetSettings(Session("cnGlobal"), "TCWV_ACTIVITY_SORTFLD", "ActivityID", True, sUserID)

        'show vendors option is part of the user setting for time card
        Session("ShowVendors") = CBool(gf_GetSettings(Session("cnGlobal"), "TCWV_SHOW_VENDORS", "True", True, sUserID))
        ' CBool turns the stored text into a Boolean; a value it cannot convert raises an error
        ' that On Error Resume Next skips, leaving the previous Session value.
        Session("RBAddNewModeTE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_TE", "True", True, sUserID))
        'Get the value of "Show A Hrs" application settings
        'Show A Hrs has been renamed to Hrs, but this setting has been TEAM Input
        Session("ShowAHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_A_HRS", "True", False, ""))

        'Get the value of "Show B Hrs" application settings
        Session("ShowBHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_B_HRS", "False", False, ""))

        ' Show Totals option, so users can choose to only see their total and not the total for everyone on the page
        Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False", False))
        ' Same per-user pattern as the other user settings; the ID is upper-cased inline here
        ' rather than taken from sUserID, so both forms produce the same key value.
        Session("DoNotShowTotalsUser") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_USER", "0", True, CStr(Session("gs_UserID").ToUpper())))

        'GET MAX NUMBER OF GRID RECORDS
        Session("MaximumRecords") = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", CStr(Session("MaximumRecords")), False)

        ' Reset to False first so that CStr on the next line supplies "False" as the fallback when
        ' no application value is stored.
        Session("UseProjectCtrl") = False
        Session("UseProjectCtrl") = CBool(gf_GetSettings(Session("cnGlobal"), "USE_PROJECT_CONTROL", CStr(Session("UseProjectCtrl")), False))

        'get user options
        'set the first day of the week
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False))
        ' The increment default is written in US format ("0.25") and converted so it matches the
        ' current culture's decimal separator.
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False))
        ' How far back and how far forward entries may be dated; both fall back to "365" and are
        ' stored as text, not numbers.
        Session("DATE_ENT_OLDER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False)
        Session("DATE_ENT_GREATER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False)
        ' Weekend visibility, the start/stop columns and negative entries default to "0", which
        ' CBool reads as False.
        Session("ShowWeekEnds") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_WEEKENDS", "0", True, CStr(Session("gs_UserID").ToUpper())))
        Session("SHOW_START_STOP") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_START_STOP", "0", True, sUserID))
        Session("AllowNegTE") = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False))

        'DISPLAY OPTIONS FROM PREVIOUS INSTANCE
        'Note: this value will save the view dropdown list index instead of value to hold the value
        'This will fix the problems of trying to match against different languages
        sPreferences = gf_GetSettings(Session("cnGlobal"), "TCST_DisplaySettings", "0", True, sUserID)
        ' The stored string is split on the " .| " separator. For example "2 .| a .| b .| c .| d
        ' .| True .| False .| True" gives eight parts (UBound 7): index 2 is selected in
        ' cmbViewBy, filters on, memo off, match-by-name on. The default "0" gives one part
        ' (UBound 0), so nothing is restored. Parts 1 to 4 are not read here.
        sAryPreferences = Split(sPreferences, " .| ")
        If UBound(sAryPreferences) > 2 Then
            cmbViewBy.SelectedIndex = sAryPreferences(0)
            chkFilters.Checked = sAryPreferences(5)
            ' The memo and match-by-name flags are read only when the string has enough parts, so
            ' shorter stored strings leave those checkboxes unchanged.
            If UBound(sAryPreferences) > 5 Then chkShowMemo.Checked = sAryPreferences(6)
            If UBound(sAryPreferences) > 6 Then chkMatchByName.Checked = sAryPreferences(7)



        End If

    End Sub
    ''' <summary>
    ''' Attaches browser-side behaviour to the page's fixed controls: hover image swaps for the
    ''' image buttons, confirmation hooks before postbacks, date navigation and the print
    ''' permission. Only attributes and enabled state are set here; the scripts themselves run in
    ''' the browser.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        '********************************************************************************************************************
        'set the event
        '********************************************************************************************************************
        'Basic controls
        Calendar1.Style.Add("visibility", "hidden")
        ' Typing in the employee/project box drives the match list through GetItemsTE, and blur
        ' hides that list; turning off browser autocomplete keeps the browser's own suggestions
        ' from covering it.
        txtEmpProj.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event,'false')")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")

        'Commands
        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")
        ' Ending with "return false" always cancels the button's own submit, so any postback after
        ' Close has to be raised by BeforePostBack itself.
        cmdClose.Attributes.Add("onclick", "javascript:BeforePostBack(this); return false;")
        ' The link variants return BeforePostBack's result instead, so the script decides whether
        ' the navigation goes ahead.
        lnkClose.Attributes.Add("onclick", "javascript:return BeforePostBack(this)")

        cmdNew.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/newglow.gif')")
        cmdNew.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/new.gif')")
        cmdNew.Attributes.Add("onclick", "javascript:return BeforePostBack(this)") 'formerly checknewleave
        lnkNew.Attributes.Add("onclick", "javascript:return BeforePostBack(this)") 'formerly checknewleave

        cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/saveglow.gif')")
        cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/save.gif')")
        ' Save runs DisableSave, and its return value decides whether the postback proceeds.
        cmdSave.Attributes.Add("onclick", "javascript:return DisableSave()")
        lnkSave.Attributes.Add("onclick", "javascript:return DisableSave()")

        cmdPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/printglow.gif')")
        cmdPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/print.gif')")

        cmdSubmit.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/submitglow.gif')")
        cmdSubmit.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/submit.gif')")
        ' Submit uses the same pattern as Close: the button's own submit is cancelled and
        ' BeforePostBack handles any postback.
        cmdSubmit.Attributes.Add("onclick", "javascript:BeforePostBack(this); return false;")
        lnkSubmit.Attributes.Add("onclick", "javascript:return BeforePostBack(this)")

        cmdRefresh.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/refreshglow.gif')")
        cmdRefresh.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/refresh.gif')")
        cmdRefresh.Attributes.Add("onclick", "javascript:return BeforePostBack(this)")
        lnkRefresh.Attributes.Add("onclick", "javascript:return BeforePostBack(this)")

        cmdNext.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/nextglow.gif')")
        cmdNext.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/next.gif')")
        cmdNext.Attributes.Add("onclick", "javascript:return BeforePostBack(this)")
        lnkNext.Attributes.Add("onclick", "javascript:return BeforePostBack(this)")

        cmdPrevious.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/previousglow.gif')")
        cmdPrevious.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/previous.gif')")
        cmdPrevious.Attributes.Add("onclick", "javascript: return BeforePostBack(this); chkOnClick(this)")
        lnkPrevious.Attributes.Add("onclick", "javascript: return BeforePostBack(this); chkOnClick(this)")

        'global options
        lstcmbEmp1.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        lstcmbEmp1.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' The attachment link runs openFileAttachment through its href; the link starts hidden.
        lnkAttachFiles.Attributes.Add("href", "javascript:openFileAttachment(2)")
        ' Defect ID 1414 Fix.
        lnkAttachFiles.Style("visibility") = "hidden"
        ' The memo box calls txtMemoOnChange on change, focus and blur, with separate focus and
        ' blur scripts added after it.
        txtMemo.Attributes.Add("onchange", "javascript:txtMemoOnChange(this)")
        txtMemo.Attributes.Add("onfocus", "javascript:txtMemoOnChange(this);txtMemoOnFocus(this)")
        txtMemo.Attributes.Add("onblur", "javascript:txtMemoOnChange(this);txtMemoOnBlur(this)")

        'Calendar options 
        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ' All three date dropdowns call the same validator with the three control IDs, so changing
        ' the day, month or year re-checks the whole date.
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ' Today, next-day and previous-day links all call ChangeDate2 on the same three dropdowns,
        ' differing only in the last argument.
        lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today')")
        lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next')")
        lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous')")

        'Help
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/time_and_expense/simple_time_card.htm','false')")

        'print button
        If Session("giTEAllowPrint") = True Then
            ' With print permission, both print controls run PrintTEReport and use its result to
            ' decide whether to post back.
            lnkPrint.Attributes.Add("onclick", "javascript:return PrintTEReport('SimpleTE','TC1')")
            cmdPrint.Attributes.Add("onclick", "javascript:return PrintTEReport('SimpleTE','TC1')")
        Else
            ' Without permission both print controls are disabled; the hover image swaps added
            ' above stay attached.
            lnkPrint.Enabled = False
            cmdPrint.Enabled = False
        End If

    End Sub

#End Region

#Region "Grid events"

    ''' <summary>
    ''' Runs for every grid row as it is created. It attaches the entry scripts to the project,
    ''' activity, description and seven hours boxes and, when the row carries bound data, works out
    ''' for each day whether its hours box is read-only, how it is coloured and whether it shows a
    ''' save or delete result.
    ''' </summary>
    Protected Sub gridTESimple_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTESimple.RowCreated
        'when row is created attach the events to the text boxes

        'set the actual row to display if needed.  Not needed for the Simple because we add rows when we add a new project

        Dim bReadOnly As Boolean = False 'flag to see if entry is read only

        ' Only rows containing txtProjectID are wired; header and footer rows without it are
        ' skipped. The other boxes are cast and used without a null check, so every such row must
        ' also contain txtActivityID, txtTEDescription and H0 to H6.
        If Not e.Row.FindControl("txtProjectID") Is Nothing Then
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridTESimple',this.id,event);GetItemsTE(this,'cmbViewBy',event)")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this)")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onchange", "javascript:SimpleTEOnChange(this)")

            ' Activity wiring matches the project box except that GetItemsTE receives a fourth
            ' argument of 'false', as txtEmpProj does.
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridTESimple',this.id,event);GetItemsTE(this,'cmbViewBy',event,'false')")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this)")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onchange", "javascript:SimpleTEOnChange(this)")

            ' When description editing is not allowed the box is only made read-only and gets no
            ' focus, blur or change scripts.
            If Session("gi_TEAllowDescriptionEdit") = False Then
                CType(e.Row.FindControl("txtTEDescription"), TextBox).ReadOnly = True
            Else
                CType(e.Row.FindControl("txtTEDescription"), TextBox).ReadOnly = False
                CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this)")
                CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onblur", "javascript:BQOnBlur(this)")
                CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onchange", "javascript:SimpleTEOnChange(this)")
            End If

            'for gridTESimple, don't render SH (Salary-Hourly Indicator)
            For i As Integer = 0 To 6
                ' H0 to H6 are the seven day columns of the row; each gets the same focus, blur,
                ' key and change scripts, and NumericOnly decides on key press whether a character
                ' is accepted.
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this)")
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onblur", "javascript:SimpleTEOnBlur(this)")
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridTESimple',this.id,event);SimpleTEHrsOnKeyUp(this,event)")
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onchange", "javascript:SimpleTEOnChange(this)")

                ' DataItem is set only while the grid is being data-bound, so the permission,
                ' colour and result markings below apply only then; rows rebuilt without data only
                ' get their scripts.
                If e.Row.DataItem IsNot Nothing Then
                    Dim myDv As System.Data.DataRowView = CType(e.Row.DataItem, System.Data.DataRowView)

                    ' A day that already has hours is locked when either delete or update is not
                    ' allowed. Appending "" turns the cell into text, so an empty cell does not
                    ' lock the box.
                    If (Session("giTEAllowDelete") = False Or Session("giTEAllowUpdate") = False) AndAlso myDv.Row("H" & i) & "" <> "" Then
                        bReadOnly = True
                    End If

                    ' A day whose posted flag reads "-1" is locked unless posted entries may be
                    ' edited.
                    If Not IsDBNull(myDv.Row("TEPosted" & i)) Then
                        Dim sPosted As String = myDv.Row("TEPosted" & i) & ""
                        If Session("gi_TEAllowPostedEdit") = False And sPosted = "-1" Then
                            bReadOnly = True
                        End If
                    End If
                    'this checks the gi_TEAllowDelete too
                    If Not IsDBNull(myDv.Row("TEBillStatus" & i)) Then
                        Dim sBillStatus As String = myDv.Row("TEBillStatus" & i) & ""

                        ' Bill status "B" or "P" locks the day unless billed entries may be
                        ' edited, and either status also turns the hours text blue.
                        If Session("gi_TEAllowBilledEdit") = False And (sBillStatus = "B" Or sBillStatus = "P") Then bReadOnly = True

                        If sBillStatus = "B" Or sBillStatus = "P" Then CType(e.Row.FindControl("H" & i), TextBox).ForeColor = Color.Blue
                    End If
                    If Not IsDBNull(myDv.Row("TEBill" & i)) Then
                        ' A TEBill value of "0" turns the text red; since this runs after the
                        ' bill-status check, red wins when both apply.
                        If myDv.Row("TEBill" & i) = "0" Then
                            CType(e.Row.FindControl("H" & i), TextBox).ForeColor = Color.Red
                        End If
                    End If

                    ' The entry's TEID is looked up in the inserted, deleted, not-deleted, updated
                    ' and not-updated GUID lists in that order. Each match sets the border colour
                    ' and tooltip, so the last list that contains the ID decides what shows; an ID
                    ' in both the inserted and not-updated lists ends with a red border and "This
                    ' Entry was not updated!".
                    If Not IsDBNull(myDv.Row("TEID" & i)) Then
                        If fs_InsertedGUIDArray.Contains(myDv.Row("TEID" & i) & "") Then
                            CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Color.Blue
                            CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was Saved Successfully!"
                        End If
                        If fs_deletedGUIDArray.Contains(myDv.Row("TEID" & i) & "") Then
                            CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Color.Red
                            CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was deleted Successfully!"
                        End If
                        If fs_notdeletedGUIDArray.Contains(myDv.Row("TEID" & i) & "") Then
                            CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Color.Red
                            CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was not deleted!"
                        End If
                        If fs_updatedGUIDArray.Contains(myDv.Row("TEID" & i) & "") Then
                            CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Color.Blue
                            CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was Saved Successfully!"
                        End If
                        If fs_notupdatedGUIDArray.Contains(myDv.Row("TEID" & i) & "") Then
                            CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Color.Red
                            CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was not updated!"
                        End If
                    End If
                End If

                ' Any of the rules above marks this day read-only. The flag is then cleared so the
                ' next day is judged on its own: with bill status "P" on H3 and billed editing
                ' off, H3 is locked while H4 is not.
                If bReadOnly Then CType(e.Row.FindControl("H" & i), TextBox).ReadOnly = True

                bReadOnly = False
            Next
        End If


    End Sub

#End Region

#Region "Click events"

    ''' <summary>
    ''' Handles the New image button. When the posted event argument is "Save", it saves or
    ''' refreshes first, then adds an empty row and records the new row's project box as the focus
    ''' target.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click

        'when new button is clicked save entry if needed and click a new project

        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            ' Outside Internet Explorer, a "Save" argument always saves before the new row is
            ' added.
            If Request(postEventArgumentID) = "Save" Then fp_Save()
        Else
            ' In Internet Explorer, "Save" postbacks alternate on the session flag: the first
            ' (flag not True) refreshes and sets it True; the next one clears it and saves. Two
            ' Save postbacks therefore give one refresh and one save.
            If (Request(postEventArgumentID) = "Save") And (Session("STC_IEDoublePostBackProblem") = True) Then
                Session("STC_IEDoublePostBackProblem") = False
                fp_Save()
            ElseIf (Request(postEventArgumentID) = "Save") Then
                fp_Refresh()
                Session("STC_IEDoublePostBackProblem") = True
            End If
        End If

        ' A new row is added on every click, whether or not anything was saved.
        fp_AddNewRow()

        ' The last row is taken as the new row. With no rows, the stored focus ID keeps its
        ' earlier value.
        If gridTESimple.Rows.Count > 0 Then
            ' The ClientID, not the server ID, is stored so browser script can find the box after
            ' rendering.
            Session("gs_STFocusID") = CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).ClientID
        End If

    End Sub

#End Region

End Class
