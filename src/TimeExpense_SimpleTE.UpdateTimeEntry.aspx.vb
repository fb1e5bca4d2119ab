' Handles the page's employee selector and the saving of edits to an existing time entry. On every
' prerender, Page_PreRender locks or unlocks the employee box from session permissions and uses
' the employee's isSub value to choose the dropdown category. It then writes client-side script
' that opens frmList.aspx pickers for employee, project and activity. updateTimeEntry checks
' hours, the date window and the activity, loads the stored entry by TEID, and overwrites its
' fields. It saves only entries dated after the closing date, reporting some failures through its
' ByRef message.
Imports System.Data.OleDb

Partial Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState 'Force Load Session Variables

    ''' <summary>
    ''' Controls bound to the page markup; Page_PreRender builds their picker scripts, and
    ''' updateTimeEntry reads cmbViewBy to choose how tables are loaded.
    ''' </summary>
    Protected WithEvents lblEmpProj As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbViewBy As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtEmpProj As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lstcmbEmp1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lstActivity As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lstProject As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Set to 1 in the browser by the project link's onclick script, before its href script runs.
    ''' </summary>
    Protected WithEvents HiddenF1 As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Runs on every request just before rendering, so the lock state, category and picker URLs
    ''' always reflect the current session and text box value.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Applies only to a logged-in user who is not SUPERVISOR; the comparison upper-cases the
        ' ID, so any casing of that name is exempt.
        If Session("gs_UserID") <> "" And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            ' When giTERUDNUrTEs is False, gi_TEAllow_RUD_EmpMNGR decides the mode: it either
            ' opens the employee box and shows the picker image, or pins the box to the current
            ' user.
            If Session("giTERUDNUrTEs") = False Then
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    txtEmpProj.Enabled = True
                    lstcmbEmp1.Visible = True
                Else
                    txtEmpProj.Text = Session("gs_UserID")
                    txtEmpProj.ReadOnly = True
                End If
            End If
            'if usercontrol for project is present then call text changed event of project for project text box.
            If Session("UseProjectCtrl") IsNot Nothing Then
                If Session("UseProjectCtrl") = "True" Then
                    ' Calls the employee box's TextChanged handler directly with Nothing as event
                    ' args, so it runs on every prerender while the project control flag is the
                    ' string "True".
                    txtEmpProj_TextChanged(txtEmpProj, Nothing)
                End If
            End If
        End If

        Dim sEmp As String = String.Empty
        Dim sProj As String = String.Empty

        ' The employee ID is URL-encoded for the query string, then escaped for a JavaScript
        ' string literal, because it is embedded in single-quoted script. The order matters:
        ' reversing it would URL-encode the script escapes.
        sEmp = System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(txtEmpProj.Text))
        sProj = ""

        'validates employee is sub or not by retrieving value of isSub from Employee table. If value is 0 then employee comes under contract category else sub consultant.
        If Session("gs_UserID") <> "" And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            ' Single quotes are doubled so the ID stays inside the SQL literal. If the query
            ' returns an empty string, the dropdown keeps its current selection.
            Dim strSql As String = "SELECT isSub FROM Employee WHERE EmployeeID='" & Replace(txtEmpProj.Text, "'", "''") & "';"
            Dim isSub As String = gf_ExecuteQueryScalar(strSql, Session("cnGlobal"))

            If isSub <> "" Then
                If isSub = "0" Then
                    'select contract category in cmbViewBy dropdownlist.
                    cmbViewBy.SelectedIndex = 0
                Else
                    'select sub consultant category in cmbViewBy dropdownlist.
                    cmbViewBy.SelectedIndex = 1
                End If
            End If
        End If
        'set the project and project controls label 
        If cmbViewBy.SelectedIndex = 0 Then
            'set Select Employee label same as Employee's label chosen by admin.
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0")
            ' The employee picker sends ReqObj=0 for the contract category and ReqObj=2 for the
            ' sub consultant category. Otherwise the two branches build the same URL.
            lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=1&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sEmp & "&CRul=True" & "&cPID=" & sProj & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")

            ' currentProjectCell is a browser-side variable joined in at click time, so the picker
            ' fills whichever project cell is current on the client, not a fixed server control.
            lstProject.Attributes.Add("href", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sEmp & "&CRul=True" & "&cPID=" & sProj & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentProjectCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
            ' Runs before the href script on click, which leaves HiddenF1 set to 1 when the
            ' project picker is opened.
            lstProject.Attributes.Add("onclick", "javascript:document.getElementById('HiddenF1').value=1")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            'set Select Employee label same as Employee's label chosen by admin.
            lblEmpProj.Text = Session("VNDRCustonLabel")
            ' Same employee picker as the contract branch, but with ReqObj=2.
            lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=1&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sEmp & "&CRul=True" & "&cPID=" & sProj & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & chkFilters.Checked & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")

            ' Same project picker as the contract branch, but with ReqObj=2.
            lstProject.Attributes.Add("href", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=2&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sEmp & "&CRul=True" & "&cPID=" & sProj & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentProjectCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
            lstProject.Attributes.Add("onclick", "javascript:document.getElementById('HiddenF1').value=1")

        End If

        ' ReqObj here is the dropdown index itself (0 or 1), unlike the 0/2 used above. cPID and
        ' reqtextbxName come from browser variables at click time, and "return false" stops the
        ' LinkButton from posting back.
        lstActivity.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?frm=st&txtBx=3&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sEmp & "&CRul=True" & "&cPID=' + currentProjectValue + '&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentActivityCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();return false;")
    End Sub

    ''' <summary>
    ''' Returns True only when the final data-layer update succeeds. Every other exit yields False:
    ''' Nothing converts to False for a Boolean, and falling off the end returns the default.
    ''' </summary>
    Private Function updateTimeEntry(ByVal pDate As String, ByVal pHours As String, ByVal pActivity As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pTEDescription As String, ByVal pTEID As String, ByRef rtnMessage As String, ByVal pMemoUpdated As Boolean, ByVal pMemo As String) As Boolean
        ' Update an entry on the time entry table
        Dim strTDate As String = pDate

        'Commit allow zero hour entry value is stored temporarily.
        Dim lb_allowZeroHourTimeEntry As Boolean = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")

        ' Blank hours become "0"; other input is converted from US number format to the local
        ' decimal form so the CDbl calls below can parse it.
        If pHours <> "" Then
            pHours = gf_ConvertUSNumToGlobalDecimal(pHours)
        Else
            pHours = "0"
        End If
        ' Sets a message and returns Nothing, which the caller sees as False. The setting defaults
        ' to "0", so zero hours are rejected unless it is enabled.
        If lb_allowZeroHourTimeEntry = False And CDbl(pHours) = 0 Then
            rtnMessage = " Zero hour Time Entry is not allowed."
            Return Nothing
        End If

        ' Days from the entry date to today. For example, an entry three days ago gives 3, which
        ' is rejected when DATE_ENT_OLDER is 2, while one five days ahead gives -5, which is
        ' checked against DATE_ENT_GREATER.
        Dim intDiffDays As Integer = DateDiff(DateInterval.Day, CDate(strTDate), CDate(Now().ToShortDateString))
        ' The age and advance limits apply only when giTEAdjustDateBeyondSystemSettings is False.
        ' An entry dated today (0) always passes.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim intDateEntOlder As Integer = Session("DATE_ENT_OLDER")
            Dim intDateEntGreater As Integer = Session("DATE_ENT_GREATER")
            Select Case intDiffDays
                Case 0
                Case Is > 0
                    If intDiffDays > intDateEntOlder Then
                        Dim message As String = "Your security settings restrict you from recording a time entry \n"
                        message &= "that is more than " & intDateEntOlder & " days old."
                        rtnMessage = message
                        Return False
                    End If
                Case Is < 0
                    If intDiffDays * -1 > intDateEntGreater Then
                        Dim message As String = "Your security settings restrict you from recording a time entry \n"
                        message &= "that is more than " & intDateEntGreater & " days in advance."
                        rtnMessage = message
                        Return False
                    End If
            End Select
        End If

        ' Negative hours, when they are not allowed, return False without setting a message.
        If Session("AllowNegTE") = False And (CDbl(pHours) < 0 Or CDbl(pHours) < 0) Then
            Return False
        ElseIf rtnMessage <> "" Then
            Return False
        Else

            Dim strActivity As String = pActivity
            ' Each call refreshes these four session values from settings, falling back to the
            ' GEN:... defaults shown; this method does not read them afterwards.
            Session("gs_DefaultGENVAC") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
            Session("gs_DefaultGENSICK") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
            Session("gs_DefaultGENHOL") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
            Session("gs_DefaultGENCOMP") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")

            'Instantiate a New CBO
            Dim TimeEntryCBO As DORVEDOR_TimeEntry.TimeEntry
            ' A JET provider selects the MSAccess database type; any other provider uses SQL.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                TimeEntryCBO = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
            Else
                TimeEntryCBO = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
            End If

            ' Loads the stored entry first, so ActivityID, IsApproved and the old hours come from
            ' the saved record before any field is overwritten.
            TimeEntryCBO.TEID = pTEID
            TimeEntryCBO.GetTimeEntryDetails("")
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1 Then
                ' Employee and project rows are looked up by exact ID, with quotes doubled inside
                ' the SQL literal.
                TimeEntryCBO.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
                TimeEntryCBO.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
            Else

                TimeEntryCBO.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
                TimeEntryCBO.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
            End If
            TimeEntryCBO.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

            'GetOT hours
            Dim lf_OTHours As Double
            ' Reads the stored hours before the new value is assigned further down; this earlier
            ' value is what is later passed to UpdateTimeEntry.
            lf_OTHours = TimeEntryCBO.aHours()

            'Get Activity details
            If TimeEntryCBO.ActivityID = pActivity Then
                'No Update on Billable Status
                TimeEntryCBO.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)
            Else
                ' When the activity differs from the stored one, it must exist. Its tax rates
                ' (DBNull becomes 0) and billable flag are then copied onto the entry.
                TimeEntryCBO.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)
                If TimeEntryCBO.ActivityTable.Rows.Count = 0 Then
                    rtnMessage = "The activity ID entered does not exist."
                    Return False
                End If
                If Not TimeEntryCBO.ActivityTable Is Nothing Then
                    If Not IsDBNull(TimeEntryCBO.ActivityTable.Rows(0)("Tax1_Rate")) Then
                        TimeEntryCBO.Tax1 = TimeEntryCBO.ActivityTable.Rows(0)("Tax1_Rate")
                    Else
                        TimeEntryCBO.Tax1 = 0
                    End If

                    If Not IsDBNull(TimeEntryCBO.ActivityTable.Rows(0)("Tax2_Rate")) Then
                        TimeEntryCBO.Tax2 = TimeEntryCBO.ActivityTable.Rows(0)("Tax2_Rate")
                    Else
                        TimeEntryCBO.Tax2 = 0
                    End If

                    If Not IsDBNull(TimeEntryCBO.ActivityTable.Rows(0)("Tax3_Rate")) Then
                        TimeEntryCBO.Tax3 = TimeEntryCBO.ActivityTable.Rows(0)("Tax3_Rate")
                    Else
                        TimeEntryCBO.Tax3 = 0
                    End If

                    TimeEntryCBO.Billable = CType(TimeEntryCBO.ActivityTable.Rows(0)("ActivityBillable"), Integer)

                    'Check the activity information of that activity in data table(TcSTActivityTableAJAX)
                    'if data rows with that activity id are retrieved and the third part is 'NB' then set the billable field to 0 (not billable) otherwise billable
                    If Not Session("TcSTActivityTableAJAX") Is Nothing Then
                        Dim lo_ActData As DataTable = Session("TcSTActivityTableAJAX")
                        If Not lo_ActData Is Nothing Then
                            ' Matches rows whose ID starts with the activity ID followed by " |.
                            ' "; the filter uses TimeEntryCBO.ActivityID.
                            Dim lo_ActRows As DataRow() = lo_ActData.Select("ID Like '" & Replace(TimeEntryCBO.ActivityID, "'", "''") & " |. %'")

                            If Not lo_ActRows Is Nothing Then
                                If lo_ActRows.Length > 0 Then
                                    Dim larr_ID As Array
                                    ' For a two-column row the composite ID is in the second
                                    ' column, otherwise in the first. Splitting "A |. x |. NB" on
                                    ' " |. " gives three parts, and a third part of "NB" makes the
                                    ' entry non-billable (0); anything else sets -1.
                                    If lo_ActRows(0).ItemArray.Length = 2 Then
                                        larr_ID = Split(lo_ActRows(0)(1), " |. ")
                                    Else
                                        larr_ID = Split(lo_ActRows(0)(0), " |. ")
                                    End If
                                    If larr_ID.Length > 0 Then
                                        If larr_ID(2).ToString.Trim() = "NB" Then
                                            TimeEntryCBO.Billable = 0
                                        Else
                                            TimeEntryCBO.Billable = -1
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End If

                End If
            End If

            'Get Time Entry Description
            If Session("gi_TEAllowDescriptionEdit") = True Then
                ' Uses the caller's description when description editing is allowed; otherwise it
                ' copies the activity's default description.
                TimeEntryCBO.Description = pTEDescription
            Else
                TimeEntryCBO.Description = TimeEntryCBO.ActivityTable.Rows(0)("ActivityDescription")
            End If

            TimeEntryCBO.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")
            ' pHours was set to "0" earlier when blank, so this assignment happens on every path
            ' that reaches here.
            If pHours <> "" Then
                TimeEntryCBO.aHours() = pHours
                TimeEntryCBO.TEHours = pHours
            End If
            'MinutesPerTimeUnit
            If Session("MinTimeIncrement") = "" Then
                ' An empty increment defaults to 0.25 in the session and is then converted like
                ' the hours.
                Session("MinTimeIncrement") = "0.25"
            End If

            TimeEntryCBO.MinimumTimeIncrement = CDec(gf_ConvertUSNumToGlobalDecimal(CStr(Session("MinTimeIncrement"))))

            'This code is to stop any user from editing a posted time entry.
            If TimeEntryCBO.IsApproved <> 0 AndAlso Session("gi_TEAllowPostedEdit") = False Then
                ' An approved entry cannot be edited unless gi_TEAllowPostedEdit is set, and this
                ' path returns False without a message.
                Return False
            Else
                ' Saving an edit records the current user (upper-cased) as ApprovedBy and resets
                ' ApprovalStatus to 0.
                TimeEntryCBO.ApprovedBy = UCase(Session("gs_UserID"))
                TimeEntryCBO.TEDate() = CDate("#" & pDate & "#")
                TimeEntryCBO.ApprovalStatus = 0

                ' The memo is overwritten only when the caller marks it as changed, so an
                ' unchanged memo keeps its stored value.
                If pMemoUpdated = True Then
                    TimeEntryCBO.Memo = pMemo
                End If

                'Check for "Modifed after Closing" 
                If CDate(pDate) > Session("gs_ClosingDate") Then

                    ' Passes the hours read before the edit, so the data layer receives both the
                    ' old and the new hours.
                    Dim mb_Success As Boolean = TimeEntryCBO.UpdateTimeEntry(lf_OTHours)

                    Return mb_Success
                Else
                    'Alert User: can't pre Closing date.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> alert('Time Entries with date prior to the closing date cannot be updated.'); </script>")
                End If

            End If


        End If

    End Function

End Class
