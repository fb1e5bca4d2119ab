' Handles the delete, submit, display-settings, calendar and grid-lookup actions of the simple
' time-entry page, keeping its state in Session keys shared with the rest of the page class.
' fp_Delete checks one entry at a time and adds a "TEID,message" pair to a deleted or a
' not-deleted list. The submit buttons save first when the postback argument asks for it, then
' call fp_SubmitAll. fp_SubmitAll gathers the TEIDs from dtNew, stores them in Session, and then
' either redirects to SubmitForm.aspx or sets the approval status and approver on each entry
' itself. fp_SaveDisplaySettings and fp_GetLastUserInfo write and read the same " .| "-delimited
' settings string.
#Region "IMPORTs"
Imports System.Web
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WebSuite.DORVEDOR_TimeEntry
Imports WebSuite.AJAXEngine
#End Region

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Code for - btnDelete, fp_RefreshProjectActivityandTaskTables"

    ''' <summary>
    ''' Appending "" turns Nothing into an empty string, and doubling single quotes lets the value
    ''' sit inside a quoted SQL literal, so O'Brien becomes O''Brien.
    ''' </summary>
    Private Function fs_SqlText(ByVal pValue As Object) As String
        Return CStr(pValue & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Runs a chain of checks for one entry: the delete permission, then the company closing date,
    ''' then any linked vendor bill, and only then the actual delete. Each result is added to one of
    ''' two comma-joined lists as "TEID,message", so two refused entries give "A,msg,B,msg".
    ''' </summary>
    Private Sub fp_Delete(ByVal pTEID As String)


        If Session("giTEAllowDelete") = True Then


            Dim lsSelStr As String = "SELECT TEDate FROM TimeEntry WHERE "
            ' The SQL provider gets the GUID as a quoted '{...}' string, and every other provider
            ' gets the {guid {...}} literal form. This test is case-sensitive, unlike the UCase
            ' test further down.
            If Session("gs_DataProvider") = "SQL" Then
                lsSelStr += "TEID = '{" & fs_SqlText(pTEID) & "}';"
            Else
                lsSelStr += "TEID = {guid {" & fs_SqlText(pTEID) & "}};"
            End If
            Dim lsDate As String = gf_ExecuteQueryScalar(lsSelStr, Session("cnGlobal"))
            ' An entry with no date is treated as 01/01/1900. That date falls on or before any
            ' real closing date, so such an entry is refused whenever a closing date is set.
            If lsDate = "" Then
                lsDate = "01/01/1900"
            End If


            ' Entries dated on or before the closing date are refused, and an empty closing date
            ' skips this check entirely.
            If Session("gs_ClosingDate").ToString.Trim <> "" AndAlso CDate(lsDate) <= CDate(Session("gs_ClosingDate")) Then

                Dim lsSaveDeleteSuccess As String = pTEID & ",This entry can not be deleted due to company closing date."
                If fs_notdeletedGUIDArray = "" Then
                    fs_notdeletedGUIDArray = lsSaveDeleteSuccess
                Else
                    fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & lsSaveDeleteSuccess
                End If

            Else
                Dim lsSQL As String
                Dim lsBillID As String = ""
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lsSQL = "SELECT VendorBillID FROM TimeEntry WHERE TEID =  '{" & fs_SqlText(pTEID) & "}';"
                Else
                    lsSQL = "SELECT VendorBillID FROM TimeEntry WHERE TEID = {guid {" & fs_SqlText(pTEID) & "}};"
                End If
                lsBillID = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
                ' Any non-empty VendorBillID blocks the delete.
                If lsBillID <> "" Then
                    ' The Time entry has a Vendor bill, we can not delete it
                    Dim lsSaveDeleteSuccess As String = pTEID & ",This entry can not be deleted due to vendor bill."
                    If fs_notdeletedGUIDArray = "" Then
                        fs_notdeletedGUIDArray = lsSaveDeleteSuccess
                    Else
                        fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & lsSaveDeleteSuccess
                    End If

                Else
                    Dim lo_ds As TimeEntry
                    ' Only a provider of exactly "JET" in any letter case uses the MSAccess
                    ' database type, and every other value is treated as SQL.
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        lo_ds = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
                    Else
                        lo_ds = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
                    End If

                    lo_ds.DeleteTimeEntry(pTEID)
                    Dim lsSaveDeleteSuccess As String = pTEID & ",This entry was deleted sucessfully."
                    If fs_deletedGUIDArray = "" Then
                        fs_deletedGUIDArray = lsSaveDeleteSuccess
                    Else
                        fs_deletedGUIDArray = fs_deletedGUIDArray & "," & lsSaveDeleteSuccess
                    End If
                End If

            End If
        Else
            ' Entries refused for lack of permission go into the same not-deleted list as the
            ' other refusals.
            Dim lsSaveDeleteSuccess As String = pTEID & ",This entry can not be deleted due to security permissions."
            If fs_notdeletedGUIDArray = "" Then
                fs_notdeletedGUIDArray = lsSaveDeleteSuccess
            Else
                fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & lsSaveDeleteSuccess
            End If

        End If
    End Sub

#End Region

#Region "Code for - btnSubmit"


    ''' <summary>
    ''' Submits every TEID shown on the sheet for approval. If no automatic approver route applies,
    ''' it redirects to SubmitForm.aspx. Otherwise it works out the approver for each entry and
    ''' writes ApprovalStatus, ApprovedBy and LastUpdated back through an OleDb adapter.
    ''' </summary>
    Private Sub fp_SubmitAll()

        MaintainScrollPositionOnPostBack = False
        ' Clears the previous submission first, so an early exit below leaves no stale TEID list
        ' behind.
        Session.Item("SubmitTEIDs") = Nothing
        Session.Item("SubmitFilterOn") = Nothing
        ' The array starts with one slot per row. Each row can hold up to seven IDs, in columns
        ' TEID0 to TEID6, so the array grows one slot at a time once y passes that size. For
        ' example, 2 rows holding 3 IDs each grow it to 6 slots.
        Dim larIDs(dtNew.Rows.Count - 1) As String
        Dim x, y As Int32
        y = 0
        For x = 0 To dtNew.Rows.Count - 1
            Dim lrow As DataRow = dtNew.Rows(x)
            Dim colNm As Integer = 0
            Do While colNm <= 6
                ' Skips any day column that is DBNull or empty, so only saved entries are
                ' collected.
                If Not IsDBNull(lrow.Item("TEID" & colNm)) AndAlso lrow.Item("TEID" & colNm) <> "" Then
                    If y > dtNew.Rows.Count - 1 Then
                        ReDim Preserve larIDs(y)
                    End If
                    larIDs(y) = lrow.Item("TEID" & colNm) & ""
                    y = y + 1
                End If
                colNm = colNm + 1
            Loop
        Next
        ' Trims the unused slots. When no IDs were found, y is 0 and the array becomes
        ' zero-length, and the check below catches that.
        ReDim Preserve larIDs(y - 1)
        If larIDs.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> alert('There are no saved time entries on this sheet.'); </script>")
            Exit Sub
        End If

        ' SubmitTEIDs, SubmitFilterOn and SIMPLETE hand the selection to the submit step. The code
        ' below reads SubmitTEIDs back from here as well.
        Session.Add("SubmitTEIDs", larIDs)
        Session.Add("SubmitFilterOn", chkFilters.Checked)
        Session.Add("SIMPLETE", True)

        fp_SaveDisplaySettings()

        MaintainScrollPositionOnPostBack = False


        ' SubmitTowhome is filled from the typed employee only when the view is not the project
        ' view.
        If cmbViewBy.SelectedValue <> Session.Item("gs_Project_CusLabels_0") Then
            Session.Item("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & fs_SqlText(txtEmpProj.Text.Trim) & "';", Session("cnGlobal"))
        End If
        Dim strEmp As String = ""
        ' Only view indexes 0 and 2 treat the text box as an employee ID. For any other view,
        ' strEmp stays empty and the SubmitTo lookups search for an empty EmployeeID.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            strEmp = txtEmpProj.Text
        End If
        Dim lstrGoTo As String = ""
        ' The automatic route is looked up only when submit options are not to be shown. SubmitTo
        ' 1, 2 and 3 map to CM, PM and EM, and any other non-zero value maps to empty. A SubmitTo
        ' of "0" bypasses the mapping and stays "0", so no redirect happens and no approver is
        ' found.
        If Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False Then
            lstrGoTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & fs_SqlText(strEmp) & "';", Session("cnGlobal"))
            If lstrGoTo <> "" And lstrGoTo <> "0" Then
                Select Case lstrGoTo
                    Case "1"
                        lstrGoTo = "CM"
                    Case "2"
                        lstrGoTo = "PM"
                    Case "3"
                        lstrGoTo = "EM"
                    Case Else
                        lstrGoTo = "" 'blank or null assumes all values
                End Select
            End If
        End If

        ' An empty route means the user must pick one on SubmitForm.aspx. Response.Redirect(url)
        ' ends the response, so the direct update below runs only when a route was found.
        If lstrGoTo = "" Then

            If cmbViewBy.SelectedValue <> Session.Item("gs_Project_CusLabels_0") Then
                Session.Item("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & fs_SqlText(strEmp) & "';", Session("cnGlobal"))
            End If

            Response.Redirect("SubmitForm.aspx")
        Else
            Select Case lstrGoTo
                Case "CM"
                    lstrGoTo = "CM"
                Case "PM"
                    lstrGoTo = "PM"
                Case "EM"
                    lstrGoTo = "EM"
                Case Else
                    'do nothing
            End Select
        End If


        Dim larToBeSubmittedRows As String() = Session("SubmitTEIDs")
        Dim lds_Modified As DataSet
        lds_Modified = New DataSet()
        Dim lo_Adapter As OleDb.OleDbDataAdapter
        Dim lb_blank1 As OleDb.OleDbCommandBuilder
        ' The rows to edit come from the WHERE text held in Session("TCST_Where"). The command
        ' builder creates the UPDATE command that lo_Adapter.Update uses at the end.
        Dim lsSQL4 As String = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated,TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus FROM TimeEntry "
        lsSQL4 += Session("TCST_Where")
        lo_Adapter = New OleDb.OleDbDataAdapter(lsSQL4, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        lb_blank1 = New OleDb.OleDbCommandBuilder(lo_Adapter)
        lds_Modified.EnforceConstraints = False
        lo_Adapter.Fill(lds_Modified, "dataTE")

        Dim lsAppr As String = "Selected entries were successfully Submitted for Approval"
        Dim lsAppr0 As String = ""


        For idrow As Integer = 0 To larToBeSubmittedRows.Length - 1
            Dim lsTEID As String = larToBeSubmittedRows(idrow)
            Dim ldrTE() As DataRow
            If Not lsTEID Is Nothing Then
                ' Matches the first loaded row with this TEID. A TEID that is not among the loaded
                ' rows is left untouched.
                ldrTE = lds_Modified.Tables("dataTE").Select("TEID='" & fs_SqlText(lsTEID.ToString) & "'")
                If ldrTE.Length > 0 Then
                    ldrTE(0).BeginEdit()
                    ' it is approved by 
                    Dim lsApprovedBy As String = ""
                    ' CM takes the client's employee for the entry's project and falls back to the
                    ' project's employee when that is blank.
                    If lstrGoTo = "CM" Then
                        lsApprovedBy = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & fs_SqlText(Trim(ldrTE(0).Item("ProjectID"))) & "'", Session("cnGlobal"))
                        If lsApprovedBy.Trim = "" Then
                            lsApprovedBy = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & fs_SqlText(Trim(ldrTE(0).Item("ProjectID"))) & "'", Session("cnGlobal"))
                        End If
                    End If
                    If lstrGoTo = "PM" Then
                        lsApprovedBy = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & fs_SqlText(Trim(ldrTE(0).Item("ProjectID"))) & "'", Session("cnGlobal"))
                    End If
                    ' EM takes the logged-in user's EmpManager. It uses the project's employee
                    ' instead when that manager is blank or the user is SUPERVISOR.
                    If lstrGoTo = "EM" Then
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            lsApprovedBy = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & fs_SqlText(Session("gs_UserID")) & "';", Session("cnGlobal"))
                        End If
                        If lsApprovedBy.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                            lsApprovedBy = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & fs_SqlText(Trim(ldrTE(0).Item("ProjectID"))) & "'", Session("cnGlobal"))
                        End If
                    End If

                    ' Null, 0 and 4 become 1 with the new approver. A 1 whose approver changes
                    ' becomes 3, and a 1 with the same approver stays as it is. Any other status
                    ' keeps its value and approver.
                    If IsDBNull(ldrTE(0).Item("ApprovalStatus")) Then
                        ldrTE(0).Item("ApprovalStatus") = 1 ' Submitted Type
                        ldrTE(0).Item("ApprovedBy") = lsApprovedBy
                    ElseIf ldrTE(0).Item("ApprovalStatus") = 0 Then
                        ldrTE(0).Item("ApprovalStatus") = 1 ' Submitted Type
                        ldrTE(0).Item("ApprovedBy") = lsApprovedBy
                    ElseIf ldrTE(0).Item("ApprovalStatus") = 1 Then  ' submitted 
                        If lsApprovedBy <> ldrTE(0).Item("ApprovedBy") Then
                            ldrTE(0).Item("ApprovalStatus") = 3 ' OnTransfer
                            ldrTE(0).Item("ApprovedBy") = lsApprovedBy
                        Else
                            ' submitted to same person then don not do anything
                        End If
                    ElseIf ldrTE(0).Item("ApprovalStatus") = 4 Then
                        ldrTE(0).Item("ApprovalStatus") = 1 ' Submitted Type
                        ldrTE(0).Item("ApprovedBy") = lsApprovedBy
                    End If
                    ' LastUpdated is set for every matched row, even one whose status did not
                    ' change, so every matched row counts as modified. The stored time is the
                    ' server's local time converted to UTC.
                    ldrTE(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    ldrTE(0).EndEdit()
                End If
            Else
                lsAppr = "Some of the Entries were skipped because they were already Approved"
            End If

            ldrTE = Nothing
        Next
        ' Only rows in the ModifiedCurrent state are passed to Update, so unmatched rows are never
        ' written.
        If lds_Modified.HasChanges(DataRowState.Modified) = True Then
            lo_Adapter.Update(lds_Modified.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If

        MaintainScrollPositionOnPostBack = True
    End Sub

#End Region

#Region "Display Settings Section"

    ''' <summary>
    ''' Stores eight fields joined by " .| ": view index, employee or project text, month, day and
    ''' year indexes, and the three check boxes as CInt values. For example "0 .| E001 .| 4 .| 14 .|
    ''' 3 .| -1 .| 0 .| 0", where True becomes -1. Any failure is swallowed by the empty Catch.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            Dim strUserCode As String = Session.Item("gs_UserID").ToUpper
            Dim strSettings As String
            strSettings = cmbViewBy.SelectedIndex
            strSettings = strSettings & " .| " & txtEmpProj.Text
            strSettings = strSettings & " .| " & ddMonth.SelectedIndex
            strSettings = strSettings & " .| " & ddDay.SelectedIndex
            strSettings = strSettings & " .| " & ddYear.SelectedIndex
            strSettings = strSettings & " .| " & CInt(chkFilters.Checked)
            strSettings = strSettings & " .| " & CInt(chkShowMemo.Checked)
            strSettings = strSettings & " .| " & CInt(chkMatchByName.Checked)

            gf_WriteSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), "TCST_DisplaySettings", strSettings, True, strUserCode)

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Filters selection and save"

    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        ' When the postback argument is "Save", the grid is saved before the submit, so the submit
        ' picks up the saved entries.
        If Request.Item(postEventArgumentID) = "Save" Then
            fp_Save()
        End If
        fp_SubmitAll()
    End Sub

    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        If Request.Item(postEventArgumentID) = "Save" Then
            fp_Save()
        End If

        fp_SubmitAll()
    End Sub

    ''' <summary>
    ''' Reads the settings string written by fp_SaveDisplaySettings and splits it on the same
    ''' delimiter. Only the first six fields are restored here. On Error Resume Next skips any field
    ''' that is missing or will not convert.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next
        Dim strUserCode As String = Session.Item("gs_UserID").ToUpper
        Dim strSettings As String = gf_GetSettings(Session.Item("cnGlobal"), "TCST_DisplaySettings", "0", True, strUserCode)

        Dim lstr() As String
        lstr = Split(strSettings, " .| ")

        ' More than three parts counts as a stored setting. Otherwise the date lists default to
        ' today, and the month index Now.Month - 1 expects January at index 0.
        If UBound(lstr) > 2 Then
            cmbViewBy.Items(0).Text = Session.Item("gs_Employee_CusLabels_0")
            cmbViewBy.Items(1).Text = Session.Item("VNDRCustonLabel")
            cmbViewBy.SelectedIndex = lstr(0)
            'Use the custom labels to display the page
            'If the paramenter says to show the project, then the panel for the right
            'shows the project. Otherwise it shows the employee. For this two label only
            'is populated for project or employee
            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = Session.Item("gs_Employee_CusLabels_0")
            Else
                lblEmpProj.Text = Session.Item("VNDRCustonLabel")
            End If

            ' The stored employee or project text is restored only when giTERUDNUrTEs is true.
            If Session("giTERUDNUrTEs") = False Then
            Else
                txtEmpProj.Text = lstr(1)
            End If

            ' Each field is an index into its drop-down list, so "4" selects the fifth item.
            ' CBool("-1") restores the filter check box as True.
            ddMonth.SelectedIndex = lstr(2)
            ddDay.SelectedIndex = lstr(3)
            ddYear.SelectedIndex = lstr(4)
            chkFilters.Checked = CBool(lstr(5))
        Else


            ddMonth.SelectedIndex = Now.Month - 1
            ddDay.SelectedIndex = Now.Day - 1
            ddYear.SelectedValue = Now.Year

        End If
    End Sub


    ''' <summary>
    ''' Copies the picked date into the three drop-downs by value and hides the calendar again. The
    ''' grid is refreshed only when an employee or project has been entered.
    ''' </summary>
    Protected Sub Calendar1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Calendar1.SelectionChanged
        Dim locaD As Date = Calendar1.SelectedDate
        ddMonth.SelectedValue = Month(locaD)
        ddDay.SelectedValue = Day(locaD)
        ddYear.SelectedValue = Year(locaD)
        Calendar1.Style("visibility") = "hidden"
        If txtEmpProj.Text <> "" Then
            fp_Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the calendar visible while the user pages through months.
    ''' </summary>
    Protected Sub Calendar1_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles Calendar1.VisibleMonthChanged
        Calendar1.Style("visibility") = "visible"
    End Sub

    ''' <summary>
    ''' Records the new employee or project, sets up obj_GetDataTable from Session values, and
    ''' caches the active project and activity tables in Session for the AJAX lookups.
    ''' MaximumRecords defaults to 1000 and ProjectControl defaults to False when their keys are
    ''' missing.
    ''' </summary>
    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpProj.TextChanged

        Session("ItemID") = txtEmpProj.Text
        ' Focus goes to the project box of the first grid row only when no focus target is set
        ' yet.
        If Session("gs_STFocusID") = "" Then
            Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectID"
        End If

        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        If Not Session("UseProjectCtrl") Is Nothing Then
            obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
        Else
            obj_GetDataTable.ProjectControl = False
        End If
        obj_GetDataTable.SkipEmployeeControl = CBool(Session("giTE_SkipEmployeeControl"))
        obj_GetDataTable.GetAllEmployeeData = CBool(Session("giTERUDNUrTEs"))
        obj_GetDataTable.EmployeeManagerSecurity = CBool(Session("gi_TEAllow_RUD_EmpMNGR"))
        Session("TcSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcSTActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

        fp_SaveDisplaySettings()
        ' Passing Nothing for e updates the tables and settings without a refresh.
        If txtEmpProj.Text <> "" And Not e Is Nothing Then
            fp_Refresh()
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Moves focus from the project box to the activity box of the same grid row by renaming the
    ''' control ID. It then reloads the employee, vendor, project and activity tables for the chosen
    ''' project into the Session keys that the AJAX lookups read.
    ''' </summary>
    Private Sub gridPostBack(ByVal pProjectID As String, ByVal pSenderID As String)
        Session("gs_STFocusID") = pSenderID.Replace("txtProjectID", "txtActivityID")
        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentProjectID = pProjectID
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        If Not Session("UseProjectCtrl") Is Nothing Then
            obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
        Else
            obj_GetDataTable.ProjectControl = False
        End If
        obj_GetDataTable.SkipEmployeeControl = CBool(Session("giTE_SkipEmployeeControl"))
        obj_GetDataTable.GetAllEmployeeData = CBool(Session("giTERUDNUrTEs"))
        obj_GetDataTable.EmployeeManagerSecurity = CBool(Session("gi_TEAllow_RUD_EmpMNGR"))
        Session("TcSTEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Employees, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcSTVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Vendors, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcSTActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
    End Sub

    ''' <summary>
    ''' Saves first when the postback argument is "Save", then leaves the page and drops the cached
    ''' dtTemp table.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        If Request.Item(postEventArgumentID) = "Save" Then
            fp_Save()
        End If
        fp_NavigateToHome()
        Session.Remove("dtTemp")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        If Request.Item(postEventArgumentID) = "Save" Then
            fp_Save()
        End If
        fp_NavigateToHome()
        Session.Remove("dtTemp")

    End Sub
End Class
