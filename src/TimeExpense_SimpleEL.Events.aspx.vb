Partial Public Class TimeExpense_SimpleEL : Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Variables"
#End Region

#Region "Procedures"

    ''' <summary>
    ''' Saves Display Setting Selections to Database
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_SaveDisplaySettings()
        ' Fields are joined with " .| " in a fixed order. fp_GetLastUserInfo reads them back by
        ' position, so a new field must be added at the end. Any write error is ignored.
        Try
            ' Upper-cased so the key matches the UCase lookup in fp_GetLastUserInfo.
            Dim lsField As String = Session("gs_UserID").ToUpper
            ''Field 1 -------------------------------------------------------------------
            Dim lsValue As String = Me.cmbViewBy.SelectedIndex
            lsValue = lsValue & " .| " & Me.txtEmpProj.Text
            lsValue = lsValue & " .| " & Me.ddMonth.SelectedIndex
            lsValue = lsValue & " .| " & Me.ddDay.SelectedIndex
            lsValue = lsValue & " .| " & Me.ddYear.SelectedIndex
            ' CInt of a checked box gives -1 and of an unchecked box 0. CBool turns these back
            ' into True and False on read.
            lsValue = lsValue & " .| " & CInt(Me.chkFilters.Checked)
            '' Dec 2014
            lsValue = lsValue & " .| " & CInt(Me.chkShowMemo.Checked)
            '' Dec 2014
            'Match Name option
            lsValue = lsValue & " .| " & CInt(Me.chkMatchByName.Checked)
            '' End
            lsValue = lsValue & " .| " & CInt(Me.txtShowAmount.Value)
            WebSuite.mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "SEL_DisplaySettings", lsValue, True, lsField)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles the Submit button event 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        ' Saves first when the page posted "Save", so the submit includes the latest edits.
        If Request(Me.postEventArgumentID) = "Save" Then fp_Save()
        fp_SubmitAll()
    End Sub
    '' Dec 2014
    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        If Request(Me.postEventArgumentID) = "Save" Then fp_Save()
        fp_SubmitAll()
    End Sub

    ''' <summary>
    ''' Gets Last Seen Settings for Display From Database
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_GetLastUserInfo()
        ' Any failing step, such as a missing field or an index out of range, is skipped and the
        ' rest still runs.
        On Error Resume Next

        Dim tsTemp As String = WebSuite.mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), _
                    "SEL_DisplaySettings", "0", True, CStr(UCase(Session("gs_UserID"))))
        Dim tsAry() As String = Split(tsTemp, " .| ")

        ' At least four saved fields are needed to restore. Otherwise the date drop-downs default
        ' to today.
        If UBound(tsAry) > 2 Then
            ' The labels are renamed before the saved index is applied, so the label chosen below
            ' shows the custom text.
            Me.cmbViewBy.Items(cmbViewBy.Items.Count - 2).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items.Item(1).Text = Session("VNDRCustonLabel")
            Me.cmbViewBy.SelectedIndex = tsAry(0)
            If Me.cmbViewBy.SelectedIndex = 0 Then
                Me.lblEmpProj.Text = Session("gs_Employee_CusLabels_0")
            Else
                Me.lblEmpProj.Text = Session("VNDRCustonLabel")
            End If

            ' When the user may not read all employee data, the saved employee or vendor ID is not
            ' restored.
            If Session("giELReadAllEmpData") = False Then
                '' This is restricting the text box make it null

            Else
                Me.txtEmpProj.Text = tsAry(1)
            End If
            Me.ddMonth.SelectedIndex = tsAry(2)
            Me.ddDay.SelectedIndex = tsAry(3)
            Me.ddYear.SelectedIndex = tsAry(4)
            Me.chkFilters.Checked = CBool(tsAry(5))

        Else
            ' The month and day lists are selected by zero-based index (March gives 2). The year
            ' list is selected by value.
            Me.ddMonth.SelectedIndex = System.DateTime.Now.Month - 1
            Me.ddDay.SelectedIndex = System.DateTime.Now.Day - 1
            Me.ddYear.SelectedValue = System.DateTime.Now.Year
        End If

    End Sub

    ''' <summary>
    ''' Realtime Calendar Selection Change Event Handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' Causes Calendar Date to be reflected in the drop downs
    ''' implies hitting refresh
    ''' </remarks>
    Protected Sub Calendar1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Calendar1.SelectionChanged

        Dim tmpDate As Date = Me.Calendar1.SelectedDate
        'Cause of date format problem 
        'Grid load on current date. While cal open it shows current date selected
        'and while pick different date grid not loaded
        Me.ddMonth.SelectedValue = Month(tmpDate)
        Me.ddDay.SelectedValue = Day(tmpDate)
        Me.ddYear.SelectedValue = Year(tmpDate)
        Calendar1.Style("visibility") = "hidden"

        ' The grid reloads only when an employee or vendor is already entered.
        If txtEmpProj.Text <> "" Then fp_Refresh()

    End Sub

    ''' <summary>
    ''' Shows the calendar against the request of the calendar button press
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' When the button is pressed, it has to be an asynchronous postback and a part of UpdatePanel
    ''' This handler makes the calendar control visible
    ''' </remarks>
    Protected Sub Calendar1_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles Calendar1.VisibleMonthChanged
        Calendar1.Style("visibility") = "visible"
    End Sub

    ''' <summary>
    ''' Handles ProjID change event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpProj.TextChanged

        ' Used later to find the selected item.
        Session("ItemID") = txtEmpProj.Text '(necessary for finding of selection)
        If Session("gs_STFocusID") = "" Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectID"
        End If

        ' The defaults below are used when the session holds no value: 1000 records and no project
        ' control.
        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        Else
            obj_GetDataTable.ProjectControl = False
        End If

        obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")

        Session("ELSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Projects, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Expenses, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        fp_SaveDisplaySettings()

        ' A call with e = Nothing reloads the lookup tables and saves settings but leaves the grid
        ' as it is.
        If txtEmpProj.Text <> "" And Not e Is Nothing Then fp_Refresh()
    End Sub

    Private Sub gridPostBack(ByVal pProjectID As String, ByVal pSenderID As String)
        ' Focus moves from the project box to the expense box in the same grid row.
        Session("gs_STFocusID") = pSenderID.Replace("txtProjectID", "txtExpID")
        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentProjectID = pProjectID
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        Else
            obj_GetDataTable.ProjectControl = False
        End If

        obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")
        Session("ELSTEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Employees, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("ELSTVendorTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Vendors, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("ELSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Projects, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.DORVEDOR_TableName.Expenses, WebSuite.BQENUMS.DORVEDOR_Status.Active, WebSuite.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
    End Sub

    ''' <summary>
    ''' Handles Close event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Pending edits are saved before the window closes, but only when the postback argument is
        ' "Save".
        If Request(Me.postEventArgumentID) = "Save" Then fp_Save()
        fp_NavigateToHome()
        Session.Remove("dtNew")

    End Sub
    '' Dec 2014
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        If Request(Me.postEventArgumentID) = "Save" Then fp_Save()
        fp_NavigateToHome()
        Session.Remove("dtNew")
    End Sub

    ''' <summary>
    ''' Navigates to Home Page
    ''' </summary>
    ''' <remarks>
    ''' Called on Close Event
    ''' </remarks>
    Private Sub fp_NavigateToHome()

        Session.Remove("gs_STFocusID")
        '117 Thread Changes
        fp_SaveDisplaySettings()
        Me.MaintainScrollPositionOnPostBack = False
        Session.Remove("IS_FRMST_LOADED")

        ' Closes the top-level browser window instead of redirecting.
        Response.Write("<script language=Javascript>top.close();</script>")

    End Sub

    ''' <summary>
    ''' Handles the change in the View By dropdown selection
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        'get the selected value 
        'based on the selected value set the Emp/Proj text box
        'And set the AJAX search to call corresponding procedure

        'Here assign the selected employee id into the view by secssion variable
        'And work is here for while submition for the refresh the data grid
        '1260 Changes
        Me.txtEmpProj.Text = String.Empty
        If Me.cmbViewBy.SelectedIndex = 0 Then
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        Else
            Session("ViewBy") = Session("VNDRCustonLabel")
        End If
    End Sub

    ''' <summary>
    ''' Handles next icon click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        ' Saves the current week before moving to the next one.
        If Request(Me.postEventArgumentID) = "Save" Then fp_Save()
        fp_NextWeek()

    End Sub

    ''' <summary>
    ''' Handles previous icon click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        If Request(Me.postEventArgumentID) = "Save" Then fp_Save()
        fp_PreviousWeek()

    End Sub

    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click
        Response.Redirect("../FilterPageEmployee.aspx", True)
    End Sub


    ''' <summary>
    ''' Each day takes two adjacent columns, starting at column 3. x runs 0, 2, ..., 12, so seven
    ''' days fill columns 3 to 16 (day 0 uses 3 and 4, day 6 uses 15 and 16).
    ''' </summary>
    Private Sub fp_FloodDateInGrid()
        Dim tsFirstDate As String = WebSuite.mdlGProc.gf_ConvertDateToString(Me.ddDay.SelectedValue, Me.ddMonth.SelectedValue, Me.ddYear.SelectedValue)
        Dim tsStartDate As String = ""
        Dim strDateFilter As String = GetDateFilter("", CDate(tsFirstDate), False, tsStartDate, "")
        Try
            ' If no start date comes back, the headers keep their previous text. Any error is
            ' swallowed.
            If tsStartDate <> "" Then
                Dim CurrentDate As DateTime = CDate(tsStartDate)
                Dim ctr As Integer = 0
                Dim x As Int16 = 0
                Do
                    Dim endDate As DateTime = DateAdd(DateInterval.Day, ctr, CurrentDate)
                    ' Both columns of a day get the same header, for example "Mon<BR>7".
                    Me.gridELSimple.Columns(x + 3).HeaderText = Format(endDate, "ddd") & "<BR>" & DateAdd(DateInterval.Day, ctr, CurrentDate).Day
                    Me.gridELSimple.Columns(x + 4).HeaderText = Me.gridELSimple.Columns(x + 3).HeaderText

                    'Color change for Weekend 
                    'since 4.0.1111 version there is no need for making hide for weekend days outside of the current pay period ranges
                    If endDate.DayOfWeek = DayOfWeek.Saturday Or endDate.DayOfWeek = DayOfWeek.Sunday Then
                        Me.gridELSimple.Columns(x + 3).HeaderStyle.ForeColor = Drawing.Color.Firebrick
                        Me.gridELSimple.Columns(x + 4).HeaderStyle.ForeColor = Drawing.Color.Firebrick
                    Else
                        Me.gridELSimple.Columns(x + 3).HeaderStyle.ForeColor = Drawing.Color.Empty
                        Me.gridELSimple.Columns(x + 4).HeaderStyle.ForeColor = Drawing.Color.Empty
                    End If

                    ctr = ctr + 1
                    x = x + 2
                Loop Until x > 12

            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Function ff_BindTotal() As String
        ' Returns the field name to bind the total column to: units when optUnits is checked, cost
        ' otherwise.
        If optUnits.Checked Then Return "RowTotal" Else Return "RowTotalCost"

    End Function

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        'Sup Pro Calendar Posting Issue On 9.0.46
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            If Request(Me.postEventArgumentID) = "Save" Then fp_Save()
            fp_Refresh()
        ElseIf Request(Me.postEventArgumentID) = "Save" And Session("SEL_IEDoublePostBackProblem") = True Then
            Session("SEL_IEDoublePostBackProblem") = False
            fp_Save()
        ElseIf Request(Me.postEventArgumentID) = "Save" Then
            fp_Refresh()
            Session("SEL_IEDoublePostBackProblem") = True
        ElseIf Request(Me.postEventArgumentID) = "" Then
            fp_Refresh()
        End If
    End Sub

    Protected Sub txtExpID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Clearing the focus ID lets the next employee change reset focus to the first row's
        ' project box.
        Session("gs_STFocusID") = ""
    End Sub
#End Region

End Class
