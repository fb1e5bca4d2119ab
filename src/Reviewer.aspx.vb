' Drives a reviewer screen that lists time entries and expense records together in one paged,
' sortable grid and lets the user approve them, pass them to a submit page, or print them as a
' Crystal report. On first load the page turns the user's stored security strings into Session
' permission flags and restores the last saved filter settings. It then fills the view-by, from/to
' and date controls. Every later action rebuilds a SQL query from those controls and flags and
' rebinds the grid. The grid rows and the class-level DataTable dt are kept in the same order, so
' the image binders can match them by index. Filters are saved to the user's settings on refresh,
' submit and close, and are read back on the next first load.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared

Imports System.Drawing.Color
Imports System.Drawing
Imports System.Data.OleDb
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class Reviewer
    Inherits System.Web.UI.Page

#Region " Variable Declaration "

    ''' <summary>
    ''' Maximum record count passed to gf_GetDataTable when the grid page is fetched. It is read
    ''' from the MAX_RECORDS setting at the end of every Page_Load, with Session("MaximumRecords")
    ''' passed as the setting's default argument.
    ''' </summary>
    Private fs_MaxRecords As Integer

    ''' <summary>
    ''' Grid data for the current request. fp_PopulateTEReviewerGrid replaces it with the sorted
    ''' page, and the three image binders read its rows by the same index as grdReviewer.Items, so
    ''' it must be filled before they run.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Sort expression of the column clicked in this request. Only grdReviewer_SortCommand sets it,
    ''' just before it repopulates the grid. Because the page object is new on every request, it is
    ''' empty at all other times, and the default date-descending order then applies.
    ''' </summary>
    Private sortField As String = String.Empty
    ''' <summary>
    ''' Sort direction for this user's grid, kept in ViewState between requests. Each sort request
    ''' flips it, so the direction alternates per user, not per column.
    ''' </summary>
    Private bToggle As Boolean
    ''' <summary>
    ''' Date range strings built by ff_getTEQuery from the From and To dropdowns; ff_getELQuery
    ''' builds its own local copies instead.
    ''' </summary>
    Private ls_tempdatefrom As String
    Private ls_tempdateto As String
    Private ls_SelectedListAll As String = String.Empty


#End Region

#Region "Page Behaviour"

    ''' <summary>
    ''' Runs on every request. When the stored session ID differs from the current one, it writes an
    ''' expiry message and ends the response, so nothing below runs. On first load the order of
    ''' calls matters: permissions come first because the approve buttons and the grid query read
    ''' them, saved settings are restored after the combos are filled, and the grid is filled last.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
        If Session.Item("ID") <> Session.SessionID Then
            ' Scroll position is not kept for the expiry page.
            Page.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        ' Everything in this branch runs only on first load; later requests rely on ViewState and
        ' the Session flags set here.
        If Page.IsPostBack = False Then
            ' Both security calls rewrite their whole set of Session flags, so their values
            ' reflect the database at first load of this page.
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_GetExpenseLogUserSecurity(Session.Item("gs_UserID"))

            ' Approval starts out as the time-entry approval right.
            cmdApprove.Enabled = Session("giAllowToApproveTEs")
            lnkApprove.Enabled = Session("giAllowToApproveTEs")

            ' Without that right, a user who may approve their own time still gets the buttons;
            ' fp_ApproveTEEL then limits which rows they can approve.
            If cmdApprove.Enabled = False Then
                If Session("gi_TEAllowApproveOwnTime") = True Then
                    cmdApprove.Enabled = True
                    lnkApprove.Enabled = True
                Else
                    cmdApprove.Enabled = False
                    lnkApprove.Enabled = False
                End If
            End If

            ' This check runs last, so it overrides both steps above. With neither the
            ' time-approval right nor the expense post right, the buttons are off even when
            ' own-time approval is allowed. Example: giAllowToApproveTEs False,
            ' gi_TEAllowApproveOwnTime True and giELAllowPost False enable the buttons at the
            ' own-time step and disable them again here.
            If (Session("giAllowToApproveTEs") = False And Session("giELAllowPost") = False) Then
                cmdApprove.Enabled = False
                lnkApprove.Enabled = False
            End If

            fp_FillCombos()

            ' Arranges the month and day dropdowns of each date pair before today's date is
            ' selected in them.
            gp_SetDDmonthDDdayLocation(ddFromMonth, ddFromDay)
            gp_SetDDmonthDDdayLocation(ddToMonth, ddToDay)
            fp_SetDateToToday(ddFromMonth, ddFromDay, ddFromYear)
            fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)
            ' Restoring saved settings may change the view index, dates, rows per page and
            ' checkboxes, so it must run before the From/To inputs and headers are built for the
            ' view.
            fp_GetLastUserInfo()
            fp_SetCustumLabels()
            ' This call blanks txtFrom and txtTo, which is why the restored range is put back from
            ' Session right after it.
            fp_FillFromToCombos()

            ' Puts back the range restored by fp_GetLastUserInfo, which fp_FillFromToCombos just
            ' cleared, before the grid query reads it.
            txtFrom.Text = Session("TERevEmpFrom")
            txtTo.Text = Session("TERevEmpTo")

            ' First fill of the grid. IsPostBack is False here, so it also counts all matching
            ' rows for the pager.
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex)
            ' Hover effects for the two list-popup images; their click handlers are set per view
            ' in fp_SetControlAttributes.
            imgListFrom.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListFrom.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            imgListTo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListTo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            ' Double-clicking a report name posts back with this list as the event target and the
            ' selected value as the argument. The postback branch below picks these up.
            lstReporttypes.Attributes.Add("ondblclick", "__doPostBack('lstReporttypes',this.value);")
        Else
            ' Handles that double-click postback during Load by printing the report named in the
            ' event argument; other postbacks pass through to their control events.
            If Request.Form(postEventSourceID).Equals("lstReporttypes") Then
                fp_PrintReport(Request.Form(postEventArgumentID))
            End If
        End If

        ' Read on every request, after the first-load branch, for use by later grid fills.
        Me.fs_MaxRecords = CInt(gf_GetSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, ""))

    End Sub

    ''' <summary>
    ''' Fills cmbViewBy with seven view choices built from the custom labels in Session. Their
    ''' positions are relied on elsewhere: indexes 3, 4 and 6 are the group views that use dropdown
    ''' ranges. The texts are compared literally in several Select Case blocks, so any wording
    ''' change here must also be made there. Example: with an employee label of "Staff", entry 1
    ''' reads "Staffs Only".
    ''' </summary>
    Private Sub fp_FillCombos()

        'cmbViewBy
        Dim strDisplayBy(6) As String

        strDisplayBy(0) = "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s"
        strDisplayBy(1) = Session("gs_Employee_CusLabels_0") & "s Only"
        strDisplayBy(2) = Session("VNDRCustonLabel") & "s Only"

        strDisplayBy(3) = Session("gs_Employee_CusLabels_0") & " Groups"
        strDisplayBy(4) = Session("VNDRCustonLabel") & " Groups"

        strDisplayBy(5) = Session("gs_Project_CusLabels_0") & "s"
        strDisplayBy(6) = Session("gs_Project_CusLabels_0") & " Groups"

        ' Binding a plain string array gives each item the same value as its text; fp_SubmitAll
        ' relies on this when it compares SelectedValue with a label text.
        cmbViewBy.DataSource = strDisplayBy
        cmbViewBy.DataBind()

    End Sub


    ''' <summary>
    ''' Sets the ID column headers from the custom labels. Column 2 gets the vendor label for
    ''' indexes 2 and 4 and the employee label for all other views, including the project views. A
    ''' header changes only when its label is non-empty; &amp; "" turns a missing Session value into
    ''' an empty string for that test.
    ''' </summary>
    Private Sub fp_SetCustumLabels()
        Select Case cmbViewBy.SelectedIndex
            Case 0, 1, 3, 5, 6

                If Session("gs_Employee_CusLabels_0") & "" <> "" Then
                    grdReviewer.Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
                End If
            Case Else
                If Session("VNDRCustonLabel") & "" <> "" Then
                    grdReviewer.Columns(2).HeaderText = Session("VNDRCustonLabel") & " ID"
                End If

        End Select

        ' Column 3 always takes the project label, whatever the view.
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            grdReviewer.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        End If

    End Sub

    ''' <summary>
    ''' Switches the From/To inputs to match the view. Group views (indexes 3, 4 and 6) show two
    ''' dropdowns bound to the same group list; the other views show free-text boxes with list-popup
    ''' images. The text boxes are always cleared, so a caller that wants to keep a range must
    ''' restore it afterwards, as Page_Load does. Any exception is swallowed, leaving the controls
    ''' in whatever state they had reached.
    ''' </summary>
    Private Sub fp_FillFromToCombos()
        Try
            Dim lTempDt As New DataTable
            Dim lTempBooleanDT As New DataTable
            Dim lStrViewBy As String

            ' The view is matched by text rather than index, so the case texts must equal the ones
            ' built in fp_FillCombos. If none matches, lTempDt stays an empty table.
            lStrViewBy = cmbViewBy.SelectedItem.Text
            ' Both dropdowns show and return the combined "key |. name" ID column, which
            ' ff_GetEmpQuery splits again later.
            cmbFrom.DataValueField = "ID"
            cmbFrom.DataTextField = "ID"

            cmbTo.DataValueField = "ID"
            cmbTo.DataTextField = "ID"

            txtTo.Text = ""
            txtFrom.Text = ""

            Select Case lStrViewBy
                Case "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s"
                    lTempDt = ff_Build_ddTables("AllEmpAndVen", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
                Case Session("gs_Employee_CusLabels_0") & "s Only"
                    lTempDt = ff_Build_ddTables("EmpOnly", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

                Case Session("VNDRCustonLabel") & "s Only"
                    lTempDt = ff_Build_ddTables("VenOnly", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

                Case Session("gs_Employee_CusLabels_0") & " Groups"
                    lTempDt = ff_Build_ddTables("EmpGroup", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

                Case Session("VNDRCustonLabel") & " Groups"
                    lTempDt = ff_Build_ddTables("VenGroup", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

                Case Session("gs_Project_CusLabels_0") & "s"
                    lTempDt = ff_Build_ddTables("Projects", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
                Case Session("gs_Project_CusLabels_0") & " Groups"
                    lTempDt = ff_Build_ddTables("ProjectGroups", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
            End Select

            If cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 6 Then 'cmbFrom

                cmbFrom.Visible = True
                cmbTo.Visible = True

                txtTo.Visible = False
                txtFrom.Visible = False
                imgListFrom.Visible = False
                imgListTo.Visible = False

                ' Binding both dropdowns to the same table gives From and To an identical list of
                ' keys to choose from.
                cmbFrom.DataSource = lTempDt
                cmbFrom.DataBind()

                cmbTo.DataSource = lTempDt
                cmbTo.DataBind()
            Else
                txtTo.Visible = True
                txtFrom.Visible = True

                cmbFrom.Visible = False
                cmbTo.Visible = False
                imgListFrom.Visible = True
                imgListTo.Visible = True

                ' In text-box views the dropdowns are emptied, so ff_GetEmpQuery sees an empty
                ' group range and no stale selection is kept.
                cmbFrom.Items.Clear()
                cmbTo.Items.Clear()

                cmbFrom.SelectedIndex = -1
                cmbTo.SelectedIndex = -1

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the lookup list for one view and returns it as a DataTable. Its ID column joins the
    ''' key and names with " |. ", for example "E100 |. Smith |. Ann"; ff_GetEmpQuery later splits
    ''' group entries at that separator to recover the key. Employee, vendor and project lists are
    ''' also stored in Session("RevEmpTable"), which the text boxes' GetItems script names. Group
    ''' lists are not stored. An unknown table name returns Nothing.
    ''' </summary>
    Private Function ff_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, ByVal pUserID As String, ByVal MaxRecords As Integer, ByVal pDataProvider As String, ByRef CN As System.Data.OleDb.OleDbConnection) As DataTable

        'Create a temporary connection, sql statement, and recordset.
        Dim strSQLStatement As String = String.Empty
        Dim dt As New DataTable
        Dim lTmpStrUsers As String

        Select Case pTableName

            Case "AllEmpAndVen"
                'Create and execute a SQL statement.
                If pDataProvider = "JET" Then
                    strSQLStatement = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName)  as ID, EmpLName,EmpFName, EmpMI FROM Employee Where Status = 'Active' "
                Else
                    strSQLStatement = "SELECT EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'')  as ID , EmpLName,EmpFName, EmpMI FROM Employee Where Status = 'Active' "
                End If

                ' The per-user EMP_FILTERS setting is a comma list pasted into an IN clause. A
                ' trailing comma is cut first, so "'E1','E2'," becomes "'E1','E2'". An empty
                ' setting, or FiltersOn set to False, adds no restriction.
                lTmpStrUsers = gf_GetSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
                If lTmpStrUsers.EndsWith(",") Then lTmpStrUsers = lTmpStrUsers.Substring(0, lTmpStrUsers.Length - 1)
                If FiltersOn = True Then
                    If lTmpStrUsers <> "" Then
                        strSQLStatement = strSQLStatement & "AND EmployeeID IN(" & lTmpStrUsers & ") "
                    End If
                End If

                ' Ordering by the key keeps the autocomplete list and the popup in ID order.
                strSQLStatement = strSQLStatement & "ORDER BY EmployeeID;"

                'Return a recordset.
                dt = gf_GetDataTable(CN, strSQLStatement, 0, 10, MaxRecords, True)
                ' Kept in Session under the name the client GetItems calls pass, so typing in
                ' txtFrom or txtTo searches this list.
                Session("RevEmpTable") = dt
                Return dt

            Case "EmpOnly"
                'Create and execute a SQL statement.
                If pDataProvider = "JET" Then
                    strSQLStatement = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName)  as ID, EmpLName,EmpFName, EmpMI FROM Employee Where Status = 'Active' "
                Else
                    strSQLStatement = "SELECT EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'')  as ID , EmpLName,EmpFName,EmpMI FROM Employee Where Status = 'Active' "
                End If


                ' Employee-only lists keep rows whose isSub is 0; the vendor-only case below keeps
                ' rows where it is nonzero.
                strSQLStatement = strSQLStatement & "AND((isSub = 0)) "

                lTmpStrUsers = gf_GetSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
                If lTmpStrUsers.EndsWith(",") Then lTmpStrUsers = lTmpStrUsers.Substring(0, lTmpStrUsers.Length - 1)
                If FiltersOn = True Then
                    If lTmpStrUsers <> "" Then
                        strSQLStatement = strSQLStatement & "AND EmployeeID IN(" & lTmpStrUsers & ") "
                    End If
                End If

                strSQLStatement = strSQLStatement & "ORDER BY EmployeeID;"

                'Return a recordset.
                dt = gf_GetDataTable(CN, strSQLStatement, 0, 10, MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt

            Case "VenOnly"
                'Create and execute a SQL statement.
                If pDataProvider = "JET" Then
                    strSQLStatement = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName)  as ID, EmpLName,EmpFName, EmpMI FROM Employee Where Status = 'Active' "
                Else
                    strSQLStatement = "SELECT EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'')  as ID , EmpLName,EmpFName,EmpMI FROM Employee Where Status = 'Active' "
                End If

                strSQLStatement = strSQLStatement & "AND((isSub <> 0)) "

                lTmpStrUsers = gf_GetSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
                If lTmpStrUsers.EndsWith(",") Then lTmpStrUsers = lTmpStrUsers.Substring(0, lTmpStrUsers.Length - 1)
                If FiltersOn = True Then
                    If lTmpStrUsers <> "" Then
                        strSQLStatement = strSQLStatement & "AND EmployeeID IN(" & lTmpStrUsers & ") "
                    End If
                End If


                strSQLStatement = strSQLStatement & "ORDER BY EmployeeID;"

                'Return a recordset.
                dt = gf_GetDataTable(CN, strSQLStatement, 0, 10, MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt

            ' Group lists read the provider from Session rather than pDataProvider. They skip
            ' groups whose isInactive is -1, and IsVendorGroup splits employee groups (0) from
            ' vendor groups (nonzero).
            Case "EmpGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQLStatement = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS ID FROM EmployeeGroup WHERE IsVendorGroup=0 and isInactive<>-1 ORDER BY EGID;"
                Else
                    strSQLStatement = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID FROM EmployeeGroup WHERE IsVendorGroup=0 and isInactive<>-1 ORDER BY EGID;"
                End If
                'Return a recordset.
                dt = gf_GetDataTable(CN, strSQLStatement, 0, 10, MaxRecords, True)
                ' Group lists are returned without being stored in Session, so RevEmpTable keeps
                ' the last employee, vendor or project list.
                Return dt

            Case "VenGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQLStatement = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS ID FROM EmployeeGroup WHERE IsVendorGroup<>0 and isInactive<>-1 ORDER BY EGID;"
                Else
                    strSQLStatement = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID FROM EmployeeGroup WHERE IsVendorGroup<>0 and isInactive<>-1 ORDER BY EGID;"
                End If

                'Return a recordset.
                dt = gf_GetDataTable(CN, strSQLStatement, 0, 10, MaxRecords, True)
                Return dt


            ' The project list takes only active projects and is not narrowed by EMP_FILTERS.
            Case "Projects"

                'Create and execute a SQL statement.
                If pDataProvider = "JET" Then
                    ' The project ID column joins project ID, project name and client ID.
                    strSQLStatement = "SELECT ProjectID + ' |. ' + IIF(ISNULL(ProjectName),'',ProjectName) + ' |. ' + IIF(ISNULL(ClientID),'',ClientID)  as ID, ProjectName,ClientID, EmployeeID FROM Project "
                Else
                    strSQLStatement = "SELECT ProjectID + ' |. ' + ISNULL(ProjectName,'') + ' |. ' + ISNULL(ClientID,'')  as ID , ProjectName,ClientID,EmployeeID FROM Project "
                End If

                strSQLStatement = strSQLStatement & "WHERE ((ProjectStatus = 'Active')) "

                strSQLStatement = strSQLStatement & "ORDER BY ProjectID;"

                'Return a recordset.
                dt = gf_GetDataTable(CN, strSQLStatement, 0, 10, MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt

            Case "ProjectGroups"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQLStatement = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup WHERE isInactive<>-1 ORDER BY PGID;"
                Else
                    strSQLStatement = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup WHERE isInactive<>-1 ORDER BY PGID;"
                End If

                'Return a recordset.
                dt = gf_GetDataTable(CN, strSQLStatement, 0, 10, MaxRecords, True)
                Return dt


            ' Combines employees flagged BQUser = -1 with employees linked to WebUsers. UNION
            ' drops rows that appear in both parts, and ID here is the bare EmployeeID without
            ' names.
            Case "AllAssignedEmpAndVen"
                'Create and execute a SQL statement.

                strSQLStatement = " Select  Employee.EmployeeID AS ID, Employee.EmpLName,  Employee.EmpFName,  Employee.EmpMI FROM Employee  where  Employee.BQUser=-1  UNION " &
                                 "(SELECT DISTINCT Employee.EmployeeID AS ID,  Employee.EmpLName, Employee.EmpFName, Employee.EmpMI  FROM Employee RIGHT JOIN WebUsers ON Employee.EmployeeID  = WebUsers.EmployeeID)" &
                                    "ORDER BY EmployeeID;"

                'Return a recordset.
                dt = gf_GetDataTable(CN, strSQLStatement, 0, 10, MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt
            Case Else
                Return Nothing
        End Select

    End Function
    ''' <summary>
    ''' Selects today's month, day and year. Each dropdown must contain that value, or the
    ''' assignment throws.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year

    End Sub
    ''' <summary>
    ''' Changing the view rebuilds the From/To inputs and headers, then reloads the grid from the
    ''' first page with a fresh row count, since the old range and count belong to the previous
    ''' view.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged

        fp_FillFromToCombos()
        fp_SetCustumLabels()
        fp_PopulateTEReviewerGrid(, True)
    End Sub
    ''' <summary>
    ''' PreRender runs after the click and change handlers, so the attributes set in
    ''' fp_SetControlAttributes reflect the view chosen during this request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        'Put any pre-rendering code here
        fp_SetControlAttributes()
    End Sub
#End Region
#Region "Functions And Events"
    ''' <summary>
    ''' Wires client script. The range boxes get an autocomplete list fed from RevEmpTable, each
    ''' date dropdown re-validates its day/month/year triple on change, and the buttons swap glow
    ''' images on hover. The list images open frmList.aspx in a popup, with query values chosen per
    ''' view and the target box named in reqtextbxName. Printing is disabled when the user may print
    ''' neither time nor expense records.
    ''' </summary>
    Private Sub fp_SetControlAttributes()
        txtTo.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'RevEmpTable',false)")
        ' Browser autocomplete is turned off so it does not cover the script's own lstMatch list,
        ' which onblur hides.
        txtTo.Attributes.Add("autocomplete", "off")
        txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo')")

        txtFrom.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'RevEmpTable',false)")
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom')")


        ' All three dropdowns of a date pass the same triple of control names, so changing any
        ' part re-checks the whole date.
        ddFromDay.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromMonth.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromYear.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")

        ddToDay.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToMonth.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToYear.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")

        cmdRefresh.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/refreshglow.gif')")
        cmdRefresh.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/refresh.gif')")

        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")

        cmdSubmit.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/submitglow.gif')")
        cmdSubmit.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/submit.gif')")

        cmdApprove.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/DraftGlow.gif')")
        cmdApprove.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Draft.gif')")

        ' The help link runs the DisplayHelp script for the reviewer page instead of navigating.
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/time_and_expense/reviewer.htm',false)")

        Dim lStrViewBy As String
        lStrViewBy = cmbViewBy.SelectedItem.Text
        ' Only the four text-box views have a case; the group views get no click handler, since
        ' their list images are hidden. The project view is the only one passing flts=False.
        Select Case lStrViewBy
            Case "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s"
                imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtFrom&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")
                imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtTo&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")

            Case Session("gs_Employee_CusLabels_0") & "s Only"
                imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtFrom&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")
                imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtTo&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")

            Case Session("VNDRCustonLabel") & "s Only"
                imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=txtFrom&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")
                imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=txtTo&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")

            Case Session("gs_Project_CusLabels_0") & "s"
                imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtFrom&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")
                imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtTo&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();")

        End Select

        ' Print stays enabled if either the time or the expense print right is set; fp_PrintReport
        ' then limits the rows to the allowed kind.
        If Session("giTEAllowPrint") = False And Session("giELAllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Turns the time-card security string into Session flags. Every flag starts True, and the
    ''' SUPERVISOR user keeps them all. For any other user, the setting for module 8 is read as a
    ''' pipe-separated list of digits, one per slot. Each slot that is 0 clears its flag, but only
    ''' while gb_SecurityOn is True. Slots 5, 8, 11, 20, 22 and 23 are not read. A second string for
    ''' module 31 can clear gi_AllowProjectControl.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        Dim iCount, SecLevel As Short
        Dim vSecurityAccessLevel(23) As Byte


        Dim vTmpSecurity As String
        Dim vTmpSecurityArray() As String
        Dim RecCount As Integer
        Dim dr As DataRow
        Dim I As Short
        Dim J As Short


        ' Defaults are all True, so any permission not cleared below stays granted.
        Session("giAllowToUseTC") = True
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
        Session("TEAllowRead") = True

        ' The check is case-insensitive, and the early exit also skips the project-control part
        ' below.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Sub
        End If

        ' Every slot defaults to 1 (allowed), so a string shorter than 24 slots leaves the rest
        ' permitted.
        For iCount = 0 To vSecurityAccessLevel.Length - 1
            vSecurityAccessLevel(iCount) = "1"
        Next

        vTmpSecurity = gf_GetSecuritySettings(8, UID, CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), True)

        ' Empty slots count as allowed, because each "||" becomes "|1|". One Replace pass does not
        ' overlap matches, so a run of empty slots needs further passes: "|||" becomes "|1||" and
        ' then "|1|1|".
        vTmpSecurity = vTmpSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' A leading pipe means the string is wrapped at both ends, so Mid drops the first and last
        ' character: "|1|0|" becomes "1|0".
        If Left(vTmpSecurity, 1) = "|" Then
            vTmpSecurity = Mid(vTmpSecurity, 2, vTmpSecurity.Length - 2)
        End If

        J = 0
        ' With single-digit slots, the digits sit at even offsets, so stepping by 2 reads slot J
        ' from offset I. For "1|0|1", offsets 0, 2 and 4 give slots 0, 1 and 2 as 1, 0 and 1.
        ' Writes past the end of the array throw and are swallowed, so extra slots are ignored.
        For I = 0 To (Len(Trim(vTmpSecurity)) - 1) Step 2

            Try
                vSecurityAccessLevel(J) = "1"
            Catch
            End Try

            Try

                ' The one-character string is converted to a Byte; a character that is not a digit
                ' throws, is swallowed, and leaves the slot at 1.
                vSecurityAccessLevel(J) = vTmpSecurity.Substring(I, 1)
            Catch
            End Try

            J = J + 1
        Next I

        ' Slots are applied only when security is switched on; otherwise every flag stays True.
        If Session("gb_SecurityOn") = True Then

            If vSecurityAccessLevel(0) = 0 Then Session("giAllowToUseTC") = False
            If vSecurityAccessLevel(1) = 0 Then Session("giTEAllowUpdate") = False
            If vSecurityAccessLevel(2) = 0 Then Session("giTEAllowDelete") = False
            If vSecurityAccessLevel(3) = 0 Then Session("giTEAllowAddNew") = False
            If vSecurityAccessLevel(4) = 0 Then Session("giTERUDNUrTEs") = False
            ' Slot 6 controls the time-approval right that Page_Load uses to enable the approve
            ' buttons and fp_ApproveTEEL checks for each time row.
            If vSecurityAccessLevel(6) = 0 Then Session("giAllowToApproveTEs") = False
            If vSecurityAccessLevel(7) = 0 Then Session("giAllowBN_NB") = False
            If vSecurityAccessLevel(9) = 0 Then Session("giTEAccesTopEval") = False
            If vSecurityAccessLevel(10) = 0 Then Session("giTEAllowPrint") = False
            If vSecurityAccessLevel(12) = 0 Then Session("giTEAdjustDateBeyondSystemSettings") = False
            If vSecurityAccessLevel(13) = 0 Then Session("gi_TEAllowBilledEdit") = False
            If vSecurityAccessLevel(14) = 0 Then Session("giTEAllowMemo") = False
            If vSecurityAccessLevel(15) = 0 Then Session("gi_TEShowBill_CostRates") = False
            If vSecurityAccessLevel(16) = 0 Then Session("gi_TEAllowPostedEdit") = False
            If vSecurityAccessLevel(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False
            If vSecurityAccessLevel(18) = 0 Then Session("gi_TEAllow_RUD_EmpMNGR") = False
            If vSecurityAccessLevel(19) = 0 Then Session("gi_TEAllow_OT") = False
            ' Slot 21 controls own-time approval, which both Page_Load and fp_ApproveTEEL consult.
            If vSecurityAccessLevel(21) = 0 Then Session("gi_TEAllowApproveOwnTime") = False

            ' Reading time entries in the grid needs both the time-card use right and the main
            ' time-card switch. fp_PopulateTEReviewerGrid uses TEAllowRead to decide whether the
            ' time query is included.
            If Session("giAllowToUseTC") = False Or Session("MainSecurity_TC") = False Then Session("TEAllowRead") = False

        End If

        Dim vProjectCtrlArray(4) As Byte
        For iCount = 0 To vProjectCtrlArray.Length - 1
            vProjectCtrlArray(iCount) = "1"
        Next

        vTmpSecurity = gf_GetSecuritySettings(31, UID, CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), True)

        vTmpSecurity = vTmpSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(vTmpSecurity, 1) = "|" Then
            vTmpSecurity = Mid(vTmpSecurity, 2, vTmpSecurity.Length - 2)
        End If

        I = 0
        For J = 0 To (Len(Trim(vTmpSecurity)) - 1) Step 2
            Try
                vProjectCtrlArray(I) = "1"
            Catch
            End Try

            Try

                vProjectCtrlArray(I) = vTmpSecurity.Substring(J, 1)
            Catch
            End Try

            I = I + 1
        Next J

        ' A 0 in slot 0 or 1 clears gi_AllowProjectControl regardless of gb_SecurityOn; nothing
        ' here sets it to True.
        If vProjectCtrlArray(0) = 0 Then Session("gi_AllowProjectControl") = False
        If vProjectCtrlArray(1) = 0 Then Session("gi_AllowProjectControl") = False

    End Sub

    ''' <summary>
    ''' Applies the same scheme to expense-log security (module 10). Flags start True, except
    ''' giELAllowAdjustDate and giELPostWhenEmpIsMgr, which start False. SUPERVISOR keeps the
    ''' defaults, and zero slots clear flags while gb_SecurityOn is True. Unlike the time-card
    ''' parse, a leading pipe is not stripped before the even offsets are read. Slot 13 sets
    ''' giELAllowAdjustDate both ways.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        Dim iRet As Boolean
        Dim iCount, SecLevel As Short
        Dim vSecurityAccessLevel(23) As Byte


        Dim vTmpSecurity As String
        Dim vTmpSecurityArray() As String
        Dim RecCount As Integer
        Dim dr As DataRow
        Dim I As Short
        Dim J As Short
        Session("giAllowToUseEL") = True
        Session("giELAllowUpdate") = True
        Session("giELAllowDelete") = True
        Session("giELReadAllEmpData") = True
        Session("giELAccesTopEval") = True
        Session("giELAllowPrint") = True
        Session("giELAccesBillCol") = True
        Session("giELAllowRemb") = True
        Session("giELAllowMarkPaid") = True
        ' giELAllowPost is the right fp_ApproveTEEL checks before approving other users' expense
        ' rows.
        Session("giELAllowPost") = True
        Session("giELAllowMemo") = True
        Session("gi_ELAllowBilledEdit") = True
        Session("gi_ELAllowPostedEdit") = True
        Session("giELAllowAddNew") = True
        Session("giELAllowAdjustDate") = False
        Session("giELPostWhenEmpIsMgr") = False
        Session("gi_ELAllowDescriptionEdit") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True
        Session("gi_ELAllowApproveOwnTime") = True
        Session("ELAllowRead") = True
        ' SUPERVISOR leaves with the defaults, including the two flags that start False.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Function

        For iCount = 0 To vSecurityAccessLevel.Length - 1
            vSecurityAccessLevel(iCount) = "1"
        Next iCount
        vTmpSecurity = gf_GetSecuritySettings(10, UID, CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), True)

        ' Empty slots are filled with 1 in repeated passes, as in the time-card parse.
        vTmpSecurity = vTmpSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        J = 0
        For I = 0 To (Len(Trim(vTmpSecurity)) - 1) Step 2

            Try
                vSecurityAccessLevel(J) = "1"
            Catch ex As Exception

            End Try
            Try
                vSecurityAccessLevel(J) = vTmpSecurity.Substring(I, 1)
            Catch ex As Exception

            End Try
            J = J + 1
        Next I


        If Session("gb_SecurityOn") = True Then
            If vSecurityAccessLevel(0) = 0 Then Session("giAllowToUseEL") = False
            If vSecurityAccessLevel(1) = 0 Then Session("giELAllowUpdate") = False
            If vSecurityAccessLevel(2) = 0 Then Session("giELAllowDelete") = False
            If vSecurityAccessLevel(3) = 0 Then Session("giELAllowAddNew") = False
            ' Slot 4 decides whether ff_getELQuery limits expense rows to the user and their
            ' managed employees.
            If vSecurityAccessLevel(4) = 0 Then Session("giELReadAllEmpData") = False
            If vSecurityAccessLevel(5) = 0 Then Session("giELPostWhenEmpIsMgr") = False
            If vSecurityAccessLevel(6) = 0 Then Session("giELAllowPost") = False
            If vSecurityAccessLevel(7) = 0 Then Session("giELAccesBillCol") = False
            If vSecurityAccessLevel(9) = 0 Then Session("giELAllowRemb") = False
            If vSecurityAccessLevel(10) = 0 Then Session("giELAllowMarkPaid") = False
            If vSecurityAccessLevel(12) = 0 Then Session("giELAccesTopEval") = False
            If vSecurityAccessLevel(13) = 0 Then
                ' This is the only flag set both ways here, so slot 13 alone decides it when
                ' security is on.
                Session("giELAllowAdjustDate") = False
            Else
                Session("giELAllowAdjustDate") = True
            End If
            If vSecurityAccessLevel(14) = 0 Then Session("gi_ELAllowBilledEdit") = False
            If vSecurityAccessLevel(15) = 0 Then Session("gi_ELAllowPostedEdit") = False
            If vSecurityAccessLevel(16) = 0 Then Session("giELAllowMemo") = False
            If vSecurityAccessLevel(17) = 0 Then Session("giELAllowPrint") = False
            If vSecurityAccessLevel(18) = 0 Then Session("gi_ELAllowDescriptionEdit") = False
            If vSecurityAccessLevel(19) = 0 Then Session("gi_ELAllow_RUD_EmpMNGR") = False
            If vSecurityAccessLevel(21) = 0 Then Session("gi_ELAllowApproveOwnTime") = False

            ' ELAllowRead decides whether expense rows are included in the grid.
            If Session("giAllowToUseEL") = False Or Session("MainSecurity_EL") = False Then Session("ELAllowRead") = False

        End If

    End Function


    ''' <summary>
    ''' Fills grdReviewer for one page. It picks the time query, the expense query or their UNION
    ''' from the read flags, counts matching rows when lb_AllRows is set or on first load, then
    ''' fetches, sorts and binds the page and sets the row images. When neither read flag is set,
    ''' the query is empty and the grid is left as it was. Any failure shows an alert instead of
    ''' throwing.
    ''' </summary>
    Public Sub fp_PopulateTEReviewerGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal lb_AllRows As Boolean = False)

        Dim strSQL As String = String.Empty
        Dim dv As DataView

        Try

            ' PageNumber 0, which is also the default, means the first page.
            If PageNumber = 0 Then
                grdReviewer.CurrentPageIndex = 0
            Else
                grdReviewer.CurrentPageIndex = PageNumber
            End If

            ' Page size comes from the rows dropdown, whose value must be an integer.
            grdReviewer.PageSize = CInt(ddRows.SelectedValue)

            ' Example: TEAllowRead True and ELAllowRead False gives only the time query. In the
            ' UNION the column names come from the time query, so the expense "Unit" column
            ' appears as "Units".
            If Session("TEAllowRead") = True And Session("ELAllowRead") = True Then
                strSQL = ff_getTEQuery() & " UNION " & ff_getELQuery()
            ElseIf Session("TEAllowRead") = False And Session("ELAllowRead") = True Then
                strSQL = ff_getELQuery()
            ElseIf Session("ELAllowRead") = False And Session("TEAllowRead") = True Then
                strSQL = ff_getTEQuery()
            End If


            If strSQL = String.Empty Then Exit Sub
            ' Counting runs the whole query one more time, so it happens only when the row set may
            ' have changed: first load, refresh, view change or approval. Paging, sorting and
            ' page-size changes reuse the count already kept in Session("VirtualItemCount").
            If lb_AllRows = True Or Me.IsPostBack = False Then
                dt = Nothing

                Dim li_RowCount As Integer = gf_GetDataTable2(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), strSQL).Rows.Count
                If IsNothing(li_RowCount) = False Or li_RowCount < 1 Then
                    Session("VirtualItemCount") = li_RowCount
                Else
                    Session("VirtualItemCount") = 1
                End If

                ' Only the requested page is fetched, using the page number, the rows-per-page
                ' value and fs_MaxRecords.
                dt = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), strSQL, PageNumber, CShort(ddRows.SelectedValue), fs_MaxRecords, False)

            Else
                dt = Nothing
                dt = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), strSQL, PageNumber, CShort(ddRows.SelectedValue), fs_MaxRecords, False)
            End If

            ' A missing count falls back to 1.
            grdReviewer.VirtualItemCount = IIf(Session("VirtualItemCount") Is Nothing, 1, Session("VirtualItemCount"))

            ' setup the sort direction and field 
            Dim sourceView As DataView = Nothing
            sourceView = dt.DefaultView

            ' The default order is newest date first; a column sort replaces it.
            sourceView.Sort = "dDate DESC "
            If sortField <> "" Then
                sourceView.Sort = ""
                ' bToggle is read from ViewState before use, flipped after use and stored again,
                ' so successive sort clicks alternate. Example: the first click on any column
                ' finds no ViewState entry, sorts ASC and stores True; the next click sorts DESC
                ' and stores False.
                If ViewState("bToggle") IsNot Nothing Then bToggle = CBool(ViewState("bToggle"))

                If bToggle = True Then 'if sort button is clicked again change the ascending/descending mode
                    sourceView.Sort = sortField & " DESC "
                Else
                    sourceView.Sort = sortField & " ASC "
                End If
                bToggle = Not bToggle
                ViewState("bToggle") = bToggle
            End If
            ' The grid's source is cleared before dt is replaced, so the grid never points at the
            ' unsorted table.
            grdReviewer.DataSource = Nothing
            dt = Nothing
            ' ToTable copies the rows in sorted order, so dt and the grid items line up by index
            ' for the image binders below.
            dt = sourceView.ToTable()

            grdReviewer.DataSource = dt
            grdReviewer.DataBind()
            ' The binders run after DataBind, because they look up controls inside the grid items
            ' that binding creates.
            fp_BindSubmitImages()
            fp_BindTypeImages()
            fp_Bind_VendorBillImage()

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Grid Error", "<script language=Javascript> alert('The list could not be refreshed.'); </script>")
        End Try

    End Sub

    ''' <summary>
    ''' Shows a vendor-bill icon on rows whose VendorBillID is set and hides it on the rest. Rows
    ''' are matched to dt by index, and the loop stops when the grid has fewer items than dt.
    ''' Double-clicking the icon opens the vendor-bill page with the bill ID and the trimmed text of
    ''' cell 3.
    ''' </summary>
    Public Sub fp_Bind_VendorBillImage()

        Dim SourceString As String = ""
        Dim IMGVendorBill As System.Web.UI.WebControls.Image
        For i = 0 To dt.Rows.Count - 1
            If grdReviewer.Items.Count = i Then Exit For

            IMGVendorBill = CType(grdReviewer.Items(i).FindControl("imgVendorBill"), System.Web.UI.WebControls.Image)

            ' A null VendorBillID hides the icon, so rows without a bill show nothing in that
            ' column.
            If Not IsDBNull(dt.Rows(i).Item("VendorBillID")) Then

                If Not IMGVendorBill Is Nothing Then
                    IMGVendorBill.ImageUrl = "~/images/Buttons/VendorBills.png"
                    IMGVendorBill.ToolTip = "VendorBill"
                    IMGVendorBill.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & dt.Rows(i).Item("VendorBillID").ToString & "&teVendorID=" & grdReviewer.Items(i).Cells(3).Text.Trim & "');Nwnd.focus();")
                    IMGVendorBill.Attributes.Add("onmouseover", "this.style.cursor='hand'")
                End If
            Else
                If Not IMGVendorBill Is Nothing Then CType(grdReviewer.Items(i).FindControl("imgVendorBill"), System.Web.UI.WebControls.Image).Visible = False

            End If

        Next
    End Sub

    ''' <summary>
    ''' Time rows get the timer icon and a "Time" tooltip. Any other type hides the icon and puts an
    ''' "Expense" tooltip on cell 17.
    ''' </summary>
    Public Sub fp_BindTypeImages()
        Dim SourceString As String = ""
        Dim IMGSubmit As System.Web.UI.WebControls.Image
        For i = 0 To dt.Rows.Count - 1
            If grdReviewer.Items.Count = i Then Exit For

            IMGSubmit = CType(grdReviewer.Items(i).FindControl("imgType"), System.Web.UI.WebControls.Image)
            ' & "" turns a DBNull type into an empty string, which falls to Case Else.
            Select Case (dt.Rows(i).Item("Type") & "")
                Case "Time"

                    If Not IMGSubmit Is Nothing Then
                        IMGSubmit.ImageUrl = "~/images/Buttons/timer_75x75.png"
                        IMGSubmit.ToolTip = "Time"
                    End If

                Case Else
                    If Not IMGSubmit Is Nothing Then CType(grdReviewer.Items(i).FindControl("imgType"), System.Web.UI.WebControls.Image).Visible = False
                    grdReviewer.Items(i).Cells(17).ToolTip = "Expense"

            End Select

        Next

    End Sub
    ''' <summary>
    ''' For ApprovalStatus 1 to 4 (the SUBMIT to REJECT values of ApprovalTypes), the icon file is
    ''' named after the status; for example, status 2 loads "2.png". Null or any other value hides
    ''' the icon. &amp; "" turns DBNull into an empty string, so null also falls to Case Else.
    ''' </summary>
    Private Sub fp_BindSubmitImages()

        Dim SourceString As String = ""
        Dim IMGSubmit As System.Web.UI.WebControls.Image
        For i = 0 To dt.Rows.Count - 1
            If grdReviewer.Items.Count = i Then Exit For

            IMGSubmit = CType(grdReviewer.Items(i).FindControl("imgSubmit"), System.Web.UI.WebControls.Image)
            Select Case (dt.Rows(i).Item("ApprovalStatus") & "")
                Case "1", "2", "3", "4"
                    If Not IMGSubmit Is Nothing Then
                        IMGSubmit.ImageUrl = "~/images/Buttons/" & dt.Rows(i).Item("ApprovalStatus") & "" & ".png"
                    End If
                Case Else
                    If Not IMGSubmit Is Nothing Then CType(grdReviewer.Items(i).FindControl("imgSubmit"), System.Web.UI.WebControls.Image).Visible = False

            End Select

        Next

    End Sub
    ''' <summary>
    ''' Builds the time-entry SELECT, with columns aliased to the shared names the grid binds to.
    ''' The WHERE clause comes from the date range, the filter checkboxes and the user's read
    ''' rights, and is also kept in Session("TERevSqlWhere"). Any exception returns an empty string,
    ''' which fp_PopulateTEReviewerGrid treats as no query when this is the only query used.
    ''' </summary>
    Private Function ff_getTEQuery() As String
        Dim strSQL As String = String.Empty
        Dim strSQLWhere As String
        Dim ltd As Date
        Dim ltd2 As Date
        Dim TmpReviewerTempTable As String
        Dim lstrCreateTable As String

        Try
            ' The LEFT JOIN keeps entries that have no transaction; their InvNum is null.
            strSQL = "  SELECT 'Time' as TYPE,TimeEntry.TEID as ID, TimeEntry.EmployeeID as EmployeeID, " & _
                  " TimeEntry.ProjectID as ProjectID, TimeEntry.ActivityID as ItemID, " & _
                  " TimeEntry.TEHours  as Units, TimeEntry.TEDescription as Description, " & _
                  " TimeEntry.TEDate as dDate, TimeEntry.TEBill as Billed, " & _
                  " TimeEntry.TECostRate as CRate, TimeEntry.TEBillRate as BRate, TimeEntry.ApprovalStatus  as ApprovalStatus, TimeEntry.ApprovedBy as ApprovedBy, TimeEntry.TEPosted as Approved, " & _
                  " TransactionTable.TransactionInvNum as InvNum, TimeEntry.TEBillStatus as BillStatus, TEMemoExists as MemoExists, ShowMemoOnInvoice, ShowMemoOnJournal,TimeEntry.VendorBillID as VendorBillID ,CreatedOn FROM TimeEntry " & _
                  " LEFT JOIN TransactionTable ON TimeEntry.TransactionID =  TransactionTable.TransactionID "

            ' BETWEEN includes both end dates.
            strSQLWhere = " WHERE (TimeEntry.TEDate BETWEEN "

            ls_tempdatefrom = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
            ls_tempdateto = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)
            ' Providers other than SQL get Access-style #date# literals; SQL gets quoted strings.
            ' Both values pass through MakeUSDATE.
            If UCase(Session("gs_DataProvider")) <> "SQL" Then
                strSQLWhere = strSQLWhere + "#" & MakeUSDATE(ls_tempdatefrom, False) & "# AND #" & MakeUSDATE(ls_tempdateto, False) & "#)"
            Else
                strSQLWhere = strSQLWhere + "'" & MakeUSDATE(ls_tempdatefrom, False) & "' AND '" & MakeUSDATE(ls_tempdateto, False) & "')"
            End If

            ' Each checked box adds one more AND, so checking both boxes of a pair, such as billed
            ' and unbilled, returns no rows.
            If chkBilledOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (TimeEntry.TEBillStatus = 'P') "
            End If

            If chkUnBilledOnly.Checked = True Then
                ' Unbilled includes entries with no bill status at all, not only those whose
                ' status differs from 'P'.
                strSQLWhere = strSQLWhere + " AND (TimeEntry.TEBillStatus IS NULL OR TimeEntry.TEBillStatus <> 'P') "
            End If


            ' Approved means TEPosted = -1; any other value counts as unapproved in the next
            ' filter.
            If chkApprovedOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (TimeEntry.TEPosted = -1) "
            End If


            If chkUnApprovedOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (TimeEntry.TEPosted <> -1) "
            End If


            ' Submitted is status 1 only; approved (2) and rejected (4) rows do not match this
            ' filter.
            If chkSubmittedOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (TimeEntry.ApprovalStatus = 1 ) "
            End If
            If chkUnSubmittedOnly.Checked = True Then
                ' Unsubmitted covers both null and 0.
                strSQLWhere = strSQLWhere + " AND ((TimeEntry.ApprovalStatus IS NULL) OR (TimeEntry.ApprovalStatus = 0)) "
            End If
            If chkRejectedOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (TimeEntry.ApprovalStatus = 4) "
            End If


            ' Keeps only entries linked to a vendor bill.
            If Chck_ShowVendorBills.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (TimeEntry.VendorBillID is not null) "
            End If

            ' Without the right to read others' entries, the user sees only their own rows, plus
            ' rows of employees whose EmpManager is the user when gi_TEAllow_RUD_EmpMNGR is True.
            If Session("giTERUDNUrTEs") = False Then
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    strSQLWhere = strSQLWhere + " AND ((TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString & "') " & _
                    "OR (TimeEntry.EmployeeID IN (SELECT EmployeeID FROM Employee WHERE EmpManager='" & Session("gs_UserID").ToString & "'))) "
                Else
                    strSQLWhere = strSQLWhere + " AND (TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString & "') "
                End If
            Else
                ' With that right, ff_GetEmpQuery supplies a subquery. In the two project views it
                ' returns project IDs, so it is matched against ProjectID instead of EmployeeID.
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                    strSQLWhere = strSQLWhere + " AND TimeEntry.ProjectID IN (" & ff_GetEmpQuery() & ") "
                Else
                    strSQLWhere = strSQLWhere + " AND TimeEntry.EmployeeID IN (" & ff_GetEmpQuery() & ") "
                End If

            End If


            ' Only the WHERE part is kept in Session; the SELECT text is rebuilt each time.
            Session("TERevSqlWhere") = strSQLWhere
            strSQL += strSQLWhere

            Return strSQL

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Expense counterpart of ff_getTEQuery. It uses the same column aliases in the same order,
    ''' which the UNION needs, and maps the same filters to ExpenseLog fields. Its WHERE clause is
    ''' kept in Session("ELRevSqlWhere"). On error it returns an empty string.
    ''' </summary>
    Private Function ff_getELQuery() As String
        Dim strSQL As String = String.Empty
        Dim strSQLWhere As String
        Dim ltd As Date
        Dim ltd2 As Date
        Dim ls_tempdatefrom As String
        Dim ls_tempDateTo As String
        Dim TmpReviewerTempTable As String
        Dim lstrCreateTable As String


        Try

            ' Column order must match ff_getTEQuery one for one, since the UNION pairs columns by
            ' position.
            strSQL = "SELECT 'Expense' as TYPE, ExpenseLog.ELID as ID, ExpenseLog.EmployeeID as EmployeeID, " & _
            "ExpenseLog.ProjectID  as ProjectID, ExpenseLog.ExpID as ItemID, ExpenseLog.ELUnits  as Unit, ExpenseLog.ELDescription as Description, " & _
            " ExpenseLog.ELDate as dDate, ExpenseLog.ELBillable as  Billed, " & _
            "ExpenseLog.ELCost as CRate,ExpenseLog.ELChgAmt  as BRate, ExpenseLog.ApprovalStatus  as ApprovalStatus, ExpenseLog.ApprovedBy  as ApprovedBy, ExpenseLog.ELPosted as Approved, " & _
            " TransactionTable.TransactionInvNum as InvNum, ExpenseLog.ELBilled as BillStatus, ELMemoFlag as MemoExists, ShowMemoOnInvoice, ShowMemoOnJournal, ExpenseLog.VendorBillID as VendorBillID, CreatedOn FROM ExpenseLog " & _
            " LEFT JOIN TransactionTable ON ExpenseLog.TransactionID =  TransactionTable.TransactionID "

            strSQLWhere = " WHERE (ExpenseLog.ELDate BETWEEN "
            ls_tempdatefrom = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
            ls_tempDateTo = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)

            ' Same provider rule for date literals as in the time query.
            If UCase(Session("gs_DataProvider")) <> "SQL" Then
                strSQLWhere = strSQLWhere + "#" & MakeUSDATE(ls_tempdatefrom, False) & "# AND #" & MakeUSDATE(ls_tempDateTo, False) & "#)"
            Else
                strSQLWhere = strSQLWhere + "'" & MakeUSDATE(ls_tempdatefrom, False) & "' AND '" & MakeUSDATE(ls_tempDateTo, False) & "')"
            End If



            If chkBilledOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (ExpenseLog.ELBilled = 'P') "
            End If

            If chkUnBilledOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (ExpenseLog.ELBilled IS NULL OR ExpenseLog.ELBilled <> 'P') "
            End If


            If chkApprovedOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (ExpenseLog.ELPosted = -1) "
            End If


            If chkUnApprovedOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (ExpenseLog.ELPosted <> -1) "
            End If

            If chkSubmittedOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (ExpenseLog.ApprovalStatus = 1) "
            End If
            If chkUnSubmittedOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND ((ExpenseLog.ApprovalStatus IS NULL) OR (ExpenseLog.ApprovalStatus = 0)) "
            End If
            If chkRejectedOnly.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (ExpenseLog.ApprovalStatus = 4) "
            End If

            If Chck_ShowVendorBills.Checked = True Then
                strSQLWhere = strSQLWhere + " AND (ExpenseLog.VendorBillID is not null) "
            End If


            ' Here the read-all right is giELReadAllEmpData, and manager access is
            ' gi_ELAllow_RUD_EmpMNGR.
            If Session("giELReadAllEmpData") = False Then

                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    strSQLWhere = strSQLWhere + " AND ((ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString & "') OR (ExpenseLog.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString & "'))) "

                Else
                    strSQLWhere = strSQLWhere + " AND (ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString & "') "

                End If

            Else
                ' Project views match the subquery against ProjectID, all other views against
                ' EmployeeID.
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                    strSQLWhere = strSQLWhere + " AND ExpenseLog.ProjectID IN (" & ff_GetEmpQuery() & ")"

                Else
                    strSQLWhere = strSQLWhere + " AND ExpenseLog.EmployeeID IN (" & ff_GetEmpQuery() & ")"

                End If

            End If
            Session("ELRevSqlWhere") = strSQLWhere

            strSQL += strSQLWhere

            Return strSQL

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL or formula literal: O'Neil
    ''' becomes O''Neil. Nothing is returned unchanged.
    ''' </summary>
    Private Function ff_SqlText(ByVal pValue As String) As String
        If pValue Is Nothing Then Return pValue
        Return pValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns a one-column subquery of employee or project IDs for the current view, used inside
    ''' IN (...) by both grid queries. Text-box views compare txtFrom and txtTo with BETWEEN; group
    ''' views compare the group keys taken from the dropdowns. If either end of the range is empty,
    ''' the range is dropped and all rows of that kind are listed. On error it returns an empty
    ''' string.
    ''' </summary>
    Private Function ff_GetEmpQuery() As String
        Dim strSQL As String
        Dim lstrViewBy As String
        Dim lb_DisplayCheck As Boolean
        Dim vSecurityAccessLevel(15) As Byte


        Dim iCount, iRet, SecLevel As Short
        Dim vTmpSecurity As String
        Dim vTmpSecurityArray() As String
        Dim RecCount As Integer
        Dim dr As DataRow
        Dim I As Short
        Dim J As Short

        Try
            lstrViewBy = cmbViewBy.Text

            ' Fallback when the view text matches none of the cases below: every employee ID.
            strSQL = "SELECT EmployeeID FROM Employee"
            For iCount = 0 To vSecurityAccessLevel.Length - 1
                vSecurityAccessLevel(iCount) = "1"
            Next iCount
            ' The module 16 security string is parsed like the others, into 16 slots; only slot 14
            ' is read.
            vTmpSecurity = gf_GetSecuritySettings(16, Session("gs_UserID"), CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), True)

            vTmpSecurity = vTmpSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(vTmpSecurity, 1) = "|" Then
                vTmpSecurity = Mid(vTmpSecurity, 2, vTmpSecurity.Length - 2)
            End If

            J = 0
            For I = 0 To (Len(Trim(vTmpSecurity)) - 1) Step 2
                Try
                    vSecurityAccessLevel(J) = "1"
                Catch
                End Try
                Try
                    vSecurityAccessLevel(J) = vTmpSecurity.Substring(I, 1)
                Catch
                End Try

                J = J + 1
            Next I

            lb_DisplayCheck = True

            ' lb_DisplayCheck is True when there are fewer than five paid users or when slot 14 is
            ' 1. When it is False, security is on and the user is not SUPERVISOR, the project
            ' views join EmployeeControl so that only projects linked to the user with ControlType
            ' 1 are listed.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then 'Valid for a free eval version
                lb_DisplayCheck = True
            ElseIf vSecurityAccessLevel(14) = 1 Then
                lb_DisplayCheck = True
            Else
                lb_DisplayCheck = False
            End If


            Select Case cmbViewBy.SelectedItem.Text
                Case "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s"
                    ' If either box is empty, the whole range is dropped; for example, From "E100"
                    ' with an empty To lists every employee.
                    If txtFrom.Text = "" Or txtTo.Text = "" Then
                        strSQL = "SELECT EmployeeID  FROM Employee "

                    Else
                        strSQL = "SELECT EmployeeID FROM Employee where EmployeeID Between '" & ff_SqlText(txtFrom.Text) & "' AND '" & ff_SqlText(txtTo.Text) & "'"
                    End If

                Case Session("gs_Employee_CusLabels_0") & "s Only"
                    If (txtFrom.Text = "") Or (txtTo.Text = "") Then
                        ' In these queries, plain employees have isSub 0 and vendors have isSub
                        ' -1.
                        strSQL = "SELECT EmployeeID FROM Employee where isSub=0"
                    Else
                        strSQL = "SELECT EmployeeID  FROM Employee where EmployeeID Between '" & ff_SqlText(txtFrom.Text) & "' AND '" & ff_SqlText(txtTo.Text) & "' AND isSub=0"
                    End If

                Case Session("VNDRCustonLabel") & "s Only"
                    If (txtFrom.Text = "") Or (txtTo.Text = "") Then
                        strSQL = "SELECT EmployeeID FROM Employee where isSub=-1"
                    Else
                        strSQL = "SELECT EmployeeID   FROM Employee where EmployeeID Between '" & ff_SqlText(txtFrom.Text) & "' AND '" & ff_SqlText(txtTo.Text) & "' AND isSub=-1"
                    End If

                Case Session("gs_Employee_CusLabels_0") & " Groups"
                    ' Group views read the dropdowns, not the text boxes, which are hidden in
                    ' these views.
                    If (cmbFrom.Text = "") Or (cmbTo.Text = "") Then
                        strSQL = "SELECT EmployeeID  FROM Employee"
                    Else
                        ' Dropdown text has the form "key |. name", so splitting at " |. " and
                        ' taking part 0 gives the group key; "G01 |. Sales" gives "G01". The EGID
                        ' test keeps only members of groups in that key range, and DISTINCT
                        ' removes employees who belong to several groups.
                        strSQL = "SELECT Distinct Employee.EmployeeID FROM Employee LEFT JOIN employeeGroupDetail ON  employeeGroupDetail.EmployeeID=Employee.EmployeeID " & _
                        " WHERE EGID between '" & ff_SqlText(Split(cmbFrom.Text, " |. ")(0)) & "' AND '" & ff_SqlText(Split(cmbTo.Text, " |. ")(0)) & "' AND Employee.IsSub=0"
                    End If

                Case Session("VNDRCustonLabel") & " Groups"
                    If (cmbFrom.Text = "") Or (cmbTo.Text = "") Then
                        strSQL = "SELECT EmployeeID  FROM Employee where isSub=-1"
                    Else
                        ' Vendor groups use the same key split but keep members whose IsSub is
                        ' nonzero.
                        strSQL = "SELECT Distinct Employee.EmployeeID FROM Employee LEFT JOIN EmployeeGroupDetail ON  EmployeeGroupDetail.EmployeeID=Employee.EmployeeID " & _
                        " WHERE EGID between '" & ff_SqlText(Split(cmbFrom.Text, " |. ")(0)) & "' AND '" & ff_SqlText(Split(cmbTo.Text, " |. ")(0)) & "' AND Employee.IsSub<>0"
                    End If


                Case Session("gs_Project_CusLabels_0") & "s"
                    Dim lb_ListEmployeeAllProject As Boolean
                    lb_ListEmployeeAllProject = True
                    If (txtFrom.Text = "") Or (txtTo.Text = "") Then
                        strSQL = "SELECT ProjectID "
                        strSQL = strSQL + "FROM Project "
                        ' The EmployeeControl join narrows the projects to those linked to the
                        ' current user.
                        If Not lb_DisplayCheck And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            'this is to help decrease the number of employees 
                            strSQL = strSQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl " & _
                                "WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            strSQL = strSQL + "ON Project.ProjectID = EC.ControlID "
                        End If

                    Else
                        strSQL = "SELECT ProjectID  "
                        strSQL = strSQL + "FROM Project "
                        If Not lb_DisplayCheck And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            'this is to help decrease the number of employees 
                            strSQL = strSQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl " & _
                                "WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            strSQL = strSQL + "ON Project.ProjectID = EC.ControlID "
                        End If

                        ' The range applies to ProjectID, after any EmployeeControl join.
                        strSQL = strSQL + "WHERE ProjectID BETWEEN '" & ff_SqlText(txtFrom.Text) & "' AND '" & ff_SqlText(txtTo.Text) & "' "


                    End If
                Case Session("gs_Project_CusLabels_0") & " Groups"
                    Dim lb_ListEmployeeAllProject As Boolean
                    lb_ListEmployeeAllProject = True

                    If (cmbFrom.Text = "") Or (cmbTo.Text = "") Then
                        strSQL = "SELECT ProjectID  FROM Project "
                        If Not lb_DisplayCheck And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            'this is to help decrease the number of employees 
                            strSQL = strSQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl " & _
                                "WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            strSQL = strSQL + "ON Project.ProjectID = EC.ControlID "
                        End If

                    Else
                        ' DISTINCT removes projects that belong to several groups in the chosen
                        ' range.
                        strSQL = "SELECT DISTINCT Project.ProjectID FROM Project "
                        strSQL = strSQL + "LEFT JOIN ProjectGroupDetail ON "
                        strSQL = strSQL + " ProjectGroupDetail.ProjectID=Project.ProjectID "
                        If Not lb_DisplayCheck And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            'this is to help decrease the number of employees 
                            strSQL = strSQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl " & _
                                "WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            strSQL = strSQL + "ON Project.ProjectID = EC.ControlID "
                        End If

                        ' The group range is on PGID, using keys split from the dropdown texts as
                        ' for employee groups.
                        strSQL = strSQL + " WHERE PGID between "
                        strSQL = strSQL & "'" & ff_SqlText(Split(cmbFrom.Text, " |. ")(0)) & "' AND '" & ff_SqlText(Split(cmbTo.Text, " |. ")(0)) & "' "
                    End If

            End Select

            Return strSQL

        Catch
            Return String.Empty
        End Try

    End Function


    ''' <summary>
    ''' For the header row, hooks the select-all checkbox to the client selectAllChk script. For
    ''' data rows, cell 14 holds the bill status and is rewritten to "Yes" for B or P and "No"
    ''' otherwise, with an empty status treated as "N". The row colour depends on that status and on
    ''' the row's billable checkbox. Errors, such as a missing chkBilled control, are swallowed.
    ''' </summary>
    Protected Sub grdReviewer_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdReviewer.ItemDataBound

        Dim lb_Bill_Boolean As Boolean = True
        Select Case e.Item.ItemType

            Case ListItemType.Header
                If e.Item.FindControl("chkSelectHeader") IsNot Nothing Then

                    ' The script receives the header checkbox's client ID, the row checkbox ID and
                    ' the grid name, so it can tick every row box at once.
                    CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkSelected','grdReviewer',3)")
                End If
            Case ListItemType.Item, ListItemType.AlternatingItem

                Try

                    With e
                        Dim lb_tempchk As Boolean = CType(.Item.FindControl("chkBilled"), CheckBox).Checked
                        Dim lstrDate As String = .Item.Cells(14).Text & ""

                        If lstrDate = "" Then
                            lstrDate = "N"
                        End If

                        ' Rows that are not billable: billed ones get RGB (0,0,255) and unbilled
                        ' ones (255,0,0). The ElseIf compares with True, so it covers billable
                        ' rows: billed ones get (0,0,255) and unbilled ones (0,0,0).
                        If lb_tempchk = False Then
                            Select Case lstrDate
                                Case "B", "P"
                                    .Item.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0, 255)
                                    .Item.Cells(14).Text = "Yes"
                                Case Else
                                    .Item.ForeColor = System.Drawing.Color.FromArgb(0, 255, 0, 0)
                                    .Item.Cells(14).Text = "No"
                            End Select

                        ElseIf lb_tempchk = lb_Bill_Boolean Then
                            Select Case lstrDate
                                Case "B", "P"
                                    .Item.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0, 255)
                                    .Item.Cells(14).Text = "Yes"
                                Case Else
                                    .Item.Cells(14).Text = "No"
                                    .Item.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0, 0)
                            End Select

                        End If

                    End With
                Catch
                End Try
        End Select
    End Sub
    ''' <summary>
    ''' Paging reuses the existing row count, and the selection is cleared after rebinding.
    ''' </summary>
    Private Sub grdReviewer_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdReviewer.PageIndexChanged
        Try
            grdReviewer.CurrentPageIndex = e.NewPageIndex
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex)
            grdReviewer.SelectedIndex = -1

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' sortField lives only for this request, so it must be set before fp_PopulateTEReviewerGrid
    ''' reads it; the current page is kept.
    ''' </summary>
    Private Sub grdReviewer_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdReviewer.SortCommand
        Try
            sortField = e.SortExpression

            'Rebind data in gridview and sort
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex)

            grdReviewer.SelectedIndex = -1

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Refresh recounts, reloads from page 0, then saves the current filters as the user's
    ''' settings.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid(, True)
        fp_SaveDisplaySettings()
    End Sub

    ''' <summary>
    ''' A page-size change reloads from the first page without recounting, since the total row count
    ''' does not depend on page size.
    ''' </summary>
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        'Call routine to display selected number of rows on screen
        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid()
    End Sub

    ''' <summary>
    ''' Approves the checked rows on the current grid page. Each row's ID in cell 15 is added to a
    ''' running list by ff_getSelectedTEID, and the UPDATE text is rebuilt from that list each time,
    ''' so after the loop the last text holds every approved ID. The trailing comma is then cut and
    ''' the statements run. Any exception, such as an ID that is not a GUID, shows an alert. The
    ''' grid is reloaded with a fresh count either way.
    ''' </summary>
    Private Sub fp_ApproveTEEL()
        Try
            Dim lstrTE As String = String.Empty
            Dim lstrTeQuery As String = String.Empty
            Dim lstrElQuery As String = String.Empty
            Dim lstrTERejectQuery As String = String.Empty
            Dim lstrELRejectQuery As String = String.Empty

            For i = 0 To grdReviewer.Items.Count - 1
                ' Cell 2 holds the employee ID. Without own-time approval, the user's own rows are
                ' skipped even when checked; the comparison ignores case.
                If (Session("gi_TEAllowApproveOwnTime") = False) And (grdReviewer.Items(i).Cells(2).Text.ToUpper() = Session("gs_UserID").ToString().ToUpper()) Then
                    Continue For
                End If

                Dim chkSelected As CheckBox
                Dim approvalType As ApprovalTypes
                chkSelected = CType(grdReviewer.Items(i).FindControl("chkSelected"), CheckBox)
                ' An unchecked row gets a type value that matches no Case below, so it adds
                ' nothing. A row without the checkbox ends the loop.
                If chkSelected IsNot Nothing Then
                    If chkSelected.Checked Then
                        approvalType = ApprovalTypes.APPROVE
                    Else
                        approvalType = CType(9, ApprovalTypes)
                    End If
                Else
                    Exit For
                End If

                ' The row's type label decides which table the ID belongs to.
                lstrTE = CType(grdReviewer.Items(i).FindControl("LBLType"), Label).Text.Trim()
                Select Case lstrTE
                    Case "Expense"
                        ' Expense rows need the post right, or own-time expense approval when the
                        ' row is the user's own. Approval sets ApprovalStatus to 2 (APPROVE),
                        ' ELPosted to -1 and ApprovedBy to the user.
                        If Session("giELAllowPost") = True Then
                            Select Case approvalType
                                Case ApprovalTypes.APPROVE
                                    lstrElQuery = "UPDATE ExpenseLog SET ApprovalStatus=2,ELPosted=-1, " & _
                                     "Approvedby='" & Session("gs_UserID").ToString & "' WHERE ELID in ( " & _
                                     ff_getSelectedTEID(grdReviewer.Items(i).Cells(15).Text, "Expense", ApprovalTypes.APPROVE) & " )"
                            End Select

                        ElseIf Session("gi_ELAllowApproveOwnTime") = True And (grdReviewer.Items(i).Cells(2).Text.ToUpper() = Session("gs_UserID").ToString().ToUpper()) Then
                            Select Case approvalType
                                Case ApprovalTypes.APPROVE
                                    lstrElQuery = "UPDATE ExpenseLog SET ApprovalStatus=2,ELPosted=-1, " & _
                                     "Approvedby='" & Session("gs_UserID").ToString & "' WHERE ELID in ( " & _
                                    ff_getSelectedTEID(grdReviewer.Items(i).Cells(15).Text, "Expense", ApprovalTypes.APPROVE) & " )"
                            End Select

                        End If

                    Case "Time"

                        ' Time rows need the time-approval right, or own-time approval when the
                        ' row is the user's own, and get the same three updates on TimeEntry.
                        If Session("giAllowToApproveTEs") = True Then
                            Select Case approvalType
                                Case ApprovalTypes.APPROVE
                                    lstrTeQuery = "UPDATE TimeEntry SET ApprovalStatus=2,TEPosted=-1, " & _
                                    "Approvedby='" & Session("gs_UserID").ToString & "' WHERE TEID IN ( " & _
                                     ff_getSelectedTEID(grdReviewer.Items(i).Cells(15).Text, "Time", ApprovalTypes.APPROVE) & " )"
                            End Select
                        ElseIf Session("gi_TEAllowApproveOwnTime") = True And (grdReviewer.Items(i).Cells(2).Text.ToUpper() = Session("gs_UserID").ToString().ToUpper()) Then

                            Select Case approvalType
                                Case ApprovalTypes.APPROVE
                                    lstrTeQuery = "UPDATE TimeEntry SET ApprovalStatus=2,TEPosted=-1, " & _
                                    "Approvedby='" & Session("gs_UserID").ToString & "' WHERE TEID IN ( " & _
                                     ff_getSelectedTEID(grdReviewer.Items(i).Cells(15).Text, "Time", ApprovalTypes.APPROVE) & " )"
                            End Select
                        End If

                End Select

            Next

            If Not String.IsNullOrEmpty(lstrTeQuery) Then
                ' Mid keeps the text before the last comma, which follows the last ID: "... TEID
                ' IN ( '{a}','{b}', )" becomes "... TEID IN ( '{a}','{b}' )". The commas in the
                ' SET part come earlier and are left untouched.
                lstrTeQuery = Mid(lstrTeQuery, 1, lstrTeQuery.LastIndexOf(",")) + " )"
            End If

            If Not String.IsNullOrEmpty(lstrTERejectQuery) Then
                lstrTERejectQuery = Mid(lstrTERejectQuery, 1, lstrTERejectQuery.LastIndexOf(",")) + " )"
            End If

            If Not String.IsNullOrEmpty(lstrElQuery) Then
                lstrElQuery = Mid(lstrElQuery, 1, lstrElQuery.LastIndexOf(",")) + " )"
            End If


            If Not String.IsNullOrEmpty(lstrELRejectQuery) Then
                lstrELRejectQuery = Mid(lstrELRejectQuery, 1, lstrELRejectQuery.LastIndexOf(",")) + " )"
            End If

            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), lstrTeQuery)
            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), lstrTERejectQuery)
            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), lstrElQuery)
            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), lstrELRejectQuery)

        Catch
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Approve Error", "<script language=Javascript> alert('The selected records could not be approved.'); </script>")
        End Try


        ' Reloads with a recount so approved rows show their new status and any filter on approval
        ' takes effect.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)


        Return
    End Sub

    ''' <summary>
    ''' Appends one ID to the list kept for its type and action, then returns the whole list so far.
    ''' The lists are Static locals; in an instance method they belong to the page object, which
    ''' ASP.NET creates per request, so each approval run starts empty. The text is parsed as a
    ''' GUID, which throws if it is not one. Example: two time approvals on SQL return
    ''' "'{id1}','{id2}',". An unknown type or action returns an empty string.
    ''' </summary>
    Private Function ff_getSelectedTEID(ByVal ls_SelectedList As String, ByVal strType As String, ByVal approvalType As ApprovalTypes) As String

        Static lstr_SelectApprovedTE As String = String.Empty
        Static lstr_SelectRejectedTE As String = String.Empty
        Static lstr_SelectApprovedEL As String = String.Empty
        Static lstr_SelectRejectedEL As String = String.Empty

        Dim lg_SelectedID As Guid = New Guid(ls_SelectedList)
        ' The "D" format writes the GUID as 32 hex digits in hyphenated groups, so every ID has
        ' the same form whatever its source text was.
        ls_SelectedList = lg_SelectedID.ToString("D")

        Select Case strType
            Case "Expense"
                Select Case approvalType
                    Case ApprovalTypes.APPROVE

                        ' JET takes a {guid {...}} literal; other providers get the GUID as a
                        ' quoted '{...}' string.
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            lstr_SelectApprovedEL = lstr_SelectApprovedEL & "{guid {" & ls_SelectedList & "}},"
                        Else
                            lstr_SelectApprovedEL = lstr_SelectApprovedEL & "'{" & ls_SelectedList & "}',"
                        End If
                        Return lstr_SelectApprovedEL
                    Case ApprovalTypes.REJECT
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            lstr_SelectRejectedEL = lstr_SelectRejectedEL & "{guid {" & ls_SelectedList & "}},"
                        Else
                            lstr_SelectRejectedEL = lstr_SelectRejectedEL & "'{" & ls_SelectedList & "}',"
                        End If
                        Return lstr_SelectRejectedEL
                End Select
            Case "Time"

                Select Case approvalType

                    Case ApprovalTypes.APPROVE
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            lstr_SelectApprovedTE = lstr_SelectApprovedTE & "{guid {" & ls_SelectedList & "}},"
                        Else
                            lstr_SelectApprovedTE = lstr_SelectApprovedTE & "'{" & ls_SelectedList & "}',"
                        End If
                        Return lstr_SelectApprovedTE

                    Case ApprovalTypes.REJECT
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            lstr_SelectRejectedTE = lstr_SelectRejectedTE & "{guid {" & ls_SelectedList & "}},"
                        Else
                            lstr_SelectRejectedTE = lstr_SelectRejectedTE & "'{" & ls_SelectedList & "}',"
                        End If
                        Return lstr_SelectRejectedTE

                End Select

        End Select

        Return String.Empty


    End Function
    ''' <summary>
    ''' Reads a bound value as a Boolean. DBNull, or a value that cannot be converted, returns
    ''' Nothing, which a Boolean function hands back as False. For example, DBNull gives False and
    ''' -1 gives True.
    ''' </summary>
    Protected Function ff_IsNull(ByVal objParam As Object) As Boolean
        ' this function use to check if the value of the column is DBNull , should not be used with date value colmn
        Try
            If IsDBNull(objParam) Then
                Return Nothing
            Else
                Return CType(objParam, Boolean)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both approve controls share the same routine.
    ''' </summary>
    Protected Sub cmdApprove_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApprove.Click
        fp_ApproveTEEL()
    End Sub

    Protected Sub lnkApprove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkApprove.Click
        fp_ApproveTEEL()
    End Sub

    ''' <summary>
    ''' Same behaviour as cmdRefresh_Click.
    ''' </summary>
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid(, True)
        fp_SaveDisplaySettings()
    End Sub

    Protected Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        fp_SubmitAll()
    End Sub

    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

    ''' <summary>
    ''' Collects the IDs of checked rows, split into time and expense by each row's type label, and
    ''' passes them to SubmitForm.aspx through Session. The arrays start at the item count and are
    ''' shrunk to the number found; ReDim Preserve to -1 leaves an empty array, so selecting nothing
    ''' leads to the alert. Settings are saved before the page leaves. When one employee is selected
    ''' in a non-project view (From equals To and is not empty), that employee's SubmitTo value is
    ''' looked up for the next page.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Dim lstrType As String
        Dim lstrListTEIDs() As String
        Dim lstrListELIDs() As String
        Dim ichk1 As Integer
        Dim ichk2 As Integer
        Dim lstrTEIDList As String
        Dim lstrELIDList As String
        Dim lstrFieldNames As String
        Dim cn As Object
        Dim ln_BillableEmpCount As Int32

        Page.MaintainScrollPositionOnPostBack = False

        If grdReviewer.Items.Count = 0 Then Exit Sub

        ' Earlier submit data is cleared first, so an early exit does not leave old IDs for the
        ' next page.
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing
        Session("SubmitELIDs") = Nothing
        ichk1 = 0
        ichk2 = 0
        ReDim lstrListTEIDs(grdReviewer.Items.Count - 1)
        ReDim lstrListELIDs(grdReviewer.Items.Count - 1)
        For Each DG_Item As DataGridItem In grdReviewer.Items
            Dim chkSelect As CheckBox
            ' The checkbox is taken as the second control of cell 0, so it must stay in that
            ' position in the template.
            chkSelect = CType(DG_Item.Cells(0).Controls(1), CheckBox)
            If (chkSelect.Checked = True) Then

                ' Any type other than "Time" counts as an expense record.
                lstrType = CType(DG_Item.FindControl("LBLType"), Label).Text.Trim
                If lstrType = "Time" Then
                    lstrListTEIDs(ichk1) = DG_Item.Cells(15).Text
                    ichk1 = ichk1 + 1
                Else
                    lstrListELIDs(ichk2) = DG_Item.Cells(15).Text
                    ichk2 = ichk2 + 1
                End If

            End If
        Next
        ' Example: 10 rows with 3 time and 1 expense checked give arrays of length 3 and 1.
        ReDim Preserve lstrListTEIDs(ichk1 - 1)
        ReDim Preserve lstrListELIDs(ichk2 - 1)

        If lstrListTEIDs.Length < 1 And lstrListELIDs.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('None of the time or expense records have been selected.'); </script>")
            Exit Sub
        End If

        ' Empty arrays are stored as well, so the next page always finds both keys.
        Session.Add("SubmitTEIDs", lstrListTEIDs)
        Session.Add("SubmitELIDs", lstrListELIDs)
        Session.Add("SubmitFilterOn", True)
        Session.Add("TEReviewer", True)

        Page.MaintainScrollPositionOnPostBack = False
        fp_SaveDisplaySettings()

        ' SelectedValue equals the item text here (see fp_FillCombos), so this excludes the
        ' projects view.
        If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") & "s" And txtFrom.Text.Trim = txtTo.Text.Trim And txtFrom.Text.Trim <> "" Then
            Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & ff_SqlText(txtFrom.Text.Trim) & "';", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
        End If

        Response.Redirect("SubmitForm.aspx?PSubmit=FrmReveiwer")
        Exit Sub

    End Sub


    ''' <summary>
    ''' Saves the current view and filters to the per-user TEREV_Setting as one string joined by "
    ''' .| ": view index, From, To, from date, to date and rows per page, then six checkbox flags
    ''' written as CInt of the Boolean (-1 or 0). fp_GetLastUserInfo reads these positions back, so
    ''' the order must stay the same. The rejected and vendor-bill checkboxes are not saved.
    ''' Failures are swallowed.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim lstr_User As String
        Dim Str_Settings As String
        Try

            ' The same values also stay in Session, where Page_Load reads TERevEmpFrom and
            ' TERevEmpTo after the controls are rebuilt.
            Session("TERevViewBy") = cmbViewBy.SelectedIndex

            Session("TERevEmpFrom") = txtFrom.Text.Trim
            Session("TERevEmpTo") = txtTo.Text.Trim

            Session("TERevDateFrom") = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
            Session("TERevDateTo") = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)
            Session("TERevddRows") = ddRows.SelectedValue & ""
            lstr_User = Session("gs_UserID").ToUpper
            Str_Settings = CType(Session("TERevViewBy"), Integer)

            Str_Settings = Str_Settings + " .| " + Session("TERevEmpFrom")
            Str_Settings = Str_Settings + " .| " + Session("TERevEmpTo")
            Str_Settings = Str_Settings + " .| " + Session("TERevDateFrom")
            Str_Settings = Str_Settings + " .| " + Session("TERevDateTo")
            Str_Settings = Str_Settings + " .| " + Session("TERevddRows")

            ' CInt(True) is -1 and CInt(False) is 0, so each flag is saved as "-1" or "0".
            Str_Settings = Str_Settings + " .| " + CStr(CInt(chkApprovedOnly.Checked))
            Str_Settings = Str_Settings + " .| " + CStr(CInt(chkUnApprovedOnly.Checked))
            Str_Settings = Str_Settings + " .| " + CStr(CInt(chkSubmittedOnly.Checked))
            Str_Settings = Str_Settings + " .| " + CStr(CInt(chkUnSubmittedOnly.Checked))
            Str_Settings = Str_Settings + " .| " + CStr(CInt(chkBilledOnly.Checked))
            Str_Settings = Str_Settings + " .| " + CStr(CInt(chkUnBilledOnly.Checked))


            ' The settings row is per user, keyed by the upper-cased user ID, matching the key
            ' fp_GetLastUserInfo reads with.
            gf_WriteSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "TEREV_Setting", Str_Settings, True, lstr_User)

        Catch
        End Try


    End Sub


    ''' <summary>
    ''' Restores the filters saved by fp_SaveDisplaySettings. The default "0" splits into a single
    ''' element, so a user with no saved settings keeps the defaults; at least three fields are
    ''' needed before anything is restored. On Error Resume Next skips any step that fails, such as
    ''' a value missing from a dropdown, and carries on with the next.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Dim lstr_WhereUser As String

        'Get user display info from usertable
        On Error Resume Next


        lstr_WhereUser = gf_GetSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "TEREV_Setting", "0", True, UCase(Session("gs_UserID")))

        Dim lstr_TERevSetting As String = lstr_WhereUser
        Dim TimeCardSettingArray() As String

        TimeCardSettingArray = Split(lstr_TERevSetting, " .| ")
        If UBound(TimeCardSettingArray) > 1 Then
            Session("TERevViewBy") = TimeCardSettingArray(0)
            ' The view index is restored first, because fp_FillFromToCombos and fp_SetCustumLabels
            ' run afterwards and read it.
            cmbViewBy.SelectedIndex = Session("TERevViewBy")

            Session("TERevEmpFrom") = TimeCardSettingArray(1)
            txtFrom.Text = Session("TERevEmpFrom")

            Session("TERevEmpTo") = TimeCardSettingArray(2)
            txtTo.Text = Session("TERevEmpTo")

            Session("TERevDateFrom") = TimeCardSettingArray(3)
            ' The saved date string must convert to a Date; the parts then select the matching
            ' dropdown entries.
            Dim lstr_Date As Date = CType(Session("TERevDateFrom"), Date)
            ddFromDay.SelectedValue = lstr_Date.Day
            ddFromMonth.SelectedValue = lstr_Date.Month
            ddFromYear.SelectedValue = lstr_Date.Year

            Session("TERevDateTo") = TimeCardSettingArray(4)
            lstr_Date = CType(Session("TERevDateTo"), Date)
            ddToDay.SelectedValue = lstr_Date.Day
            ddToMonth.SelectedValue = lstr_Date.Month
            ddToYear.SelectedValue = lstr_Date.Year


            Session("TERevddRows") = TimeCardSettingArray(5)
            ddRows.SelectedValue = Session("TERevddRows")

            ' Flags were saved as "-1" or "0", which convert back to True and False.
            chkApprovedOnly.Checked = CType(TimeCardSettingArray(6), Boolean)
            chkUnApprovedOnly.Checked = CType(TimeCardSettingArray(7), Boolean)
            chkSubmittedOnly.Checked = CType(TimeCardSettingArray(8), Boolean)
            chkUnSubmittedOnly.Checked = CType(TimeCardSettingArray(9), Boolean)
            chkBilledOnly.Checked = CType(TimeCardSettingArray(10), Boolean)
            chkUnBilledOnly.Checked = CType(TimeCardSettingArray(11), Boolean)


        End If

    End Sub


    ''' <summary>
    ''' Close saves the settings first, then runs the client LogoutNavigator script.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_SaveDisplaySettings()
        Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_SaveDisplaySettings()
        Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Printing needs both range ends, because the report formula compares against each of them.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        If txtFrom.Text.Trim <> "" And txtTo.Text.Trim <> "" Then
            fp_PrintReport()
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('Please fill From and To fields. '); </script>")

        End If

    End Sub

    ''' <summary>
    ''' Toggles the report list and prints. When the list is hidden, a call only shows it. When it
    ''' is visible, the call builds a Crystal selection formula from the range, dates, rights and
    ''' checkboxes, stores it in Session("ls_SelFormula"), opens the chosen report with
    ''' gp_OpenReport and hides the list again. The report name comes from the argument when given,
    ''' otherwise from the list's selection. Exceptions are swallowed.
    ''' </summary>
    Public Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim ls_tempdatefrom() As String
        Dim ls_tempdateto() As String
        Dim li_tempStartYear As String
        Dim li_tempStartMonth As String
        Dim li_tempStartDay As String
        Dim li_tempEndYear As String
        Dim li_tempEndMonth As String
        Dim li_tempEndDay As String
        Dim ls_SelFormula As String
        Dim ls_formula As String
        Dim tempAr As String
        Dim ls_filter As String
        Dim tb_user As String
        Dim cn_User As OleDbConnection
        Dim rs_User As DataTable
        Dim lnInt As Integer
        Dim lstrUsers As String
        Dim lnCount As Integer
        Dim lnCount2 As Integer
        Dim str_Selected As String

        If ls_report = "" Then
            ls_report = lstReporttypes.SelectedValue.Trim

        End If

        Try
            ' The list is positioned on the page every time, whether it is being shown or used.
            lstReporttypes.Style.Add("left", "650px")
            lstReporttypes.Style.Add("top", "160px")

            If lstReporttypes.Visible = True Then
                ReDim ls_tempdatefrom(0)
                ReDim ls_tempdateto(0)

                li_tempStartYear = ddFromYear.Text.Trim
                li_tempStartMonth = ddFromMonth.Text.Trim
                li_tempStartDay = ddFromDay.Text.Trim

                li_tempEndYear = ddToYear.Text.Trim
                li_tempEndMonth = ddToMonth.Text.Trim
                li_tempEndDay = ddToDay.Text.Trim


                ' Crystal syntax puts fields in braces and builds dates with Date(year, month,
                ' day). The range is on ProjectID for project views and EmployeeID otherwise, and
                ' the dates come from the dropdown texts.
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                    ls_formula = "({TimeExpense.ProjectID} >= '" & ff_SqlText(txtFrom.Text) & "' AND {TimeExpense.ProjectID} <= '" & ff_SqlText(txtTo.Text) & "') "
                    ls_formula += "AND ({TimeExpense.TEDate} >= Date(" & li_tempStartYear & ", " & li_tempStartMonth & ", " & li_tempStartDay & ") AND {TimeExpense.TEDate} <= Date(" & li_tempEndYear & ", " & li_tempEndMonth & ", " & li_tempEndDay & ")) "
                Else
                    ls_formula = "({TimeExpense.EmployeeID} >= '" & ff_SqlText(txtFrom.Text) & "' AND {TimeExpense.EmployeeID} <= '" & ff_SqlText(txtTo.Text) & "') "
                    ls_formula += "AND ({TimeExpense.TEDate} >= Date(" & li_tempStartYear & ", " & li_tempStartMonth & ", " & li_tempStartDay & ") AND {TimeExpense.TEDate} <= Date(" & li_tempEndYear & ", " & li_tempEndMonth & ", " & li_tempEndDay & ")) "
                End If

                ' A range from 'TE' to 'TE' equals 'TE', so a user who may print only time gets
                ' only time rows; the 'EL' range below does the same for expenses.
                If Session("giTEAllowPrint") = True And Session("giELAllowPrint") = False Then
                    ls_formula = ls_formula & "AND ({TimeExpense.DataTbl} >= 'TE' AND {TimeExpense.DataTbl} <= 'TE') "
                End If

                If Session("giTEAllowPrint") = False And Session("giELAllowPrint") = True Then
                    ls_formula = ls_formula & "AND ({TimeExpense.DataTbl} >= 'EL' AND {TimeExpense.DataTbl} <= 'EL') "
                End If

                ' The report's unbilled filter tests for 'N', unlike the grid's, which tests for
                ' null or anything other than 'P'.
                If chkBilledOnly.Checked = True Then
                    ls_formula = ls_formula + " AND ({TimeExpense.TEBillStatus} = 'P') "
                End If

                If chkUnBilledOnly.Checked = True Then
                    ls_formula = ls_formula + " AND ({TimeExpense.TEBillStatus} = 'N') "
                End If


                If chkApprovedOnly.Checked = True Then
                    ls_formula = ls_formula + " AND ({TimeExpense.TEPosted} = -1) "
                End If

                If chkUnApprovedOnly.Checked = True Then
                    ls_formula = ls_formula + " AND ({TimeExpense.TEPosted} <> -1) "
                End If

                If chkSubmittedOnly.Checked = True Then
                    ls_formula = ls_formula + " AND ({TimeEntry.ApprovalStatus} > 0) "

                End If

                If chkUnSubmittedOnly.Checked = True Then
                    ls_formula = ls_formula + " AND (IsNull({TimeExpense.ApprovalStatus}) OR ({TimeEntry.ApprovalStatus} = 0)) "
                End If

                ' Without the read-all right, the report is limited to the user and the employees
                ' they manage, listed as a Crystal array such as ['U1','E2','E3']. With no managed
                ' employees, only the user's own rows are kept.
                If Session("giTERUDNUrTEs") = False Then
                    If Session("gi_TEAllow_RUD_EmpMNGR") = True Then

                        tb_user = "SELECT EmployeeID FROM Employee WHERE EmpManager = '" & Session("gs_UserID") & "';"

                        cn_User = Session("cnGlobal")

                        rs_User = gf_GetDataTable2(cn_User, tb_user)
                        If Not rs_User Is Nothing Then
                            For lnInt = 0 To rs_User.Rows.Count - 1
                                If lstrUsers = "" Then
                                    lstrUsers = "'" & rs_User.Rows(lnInt).Item("EmployeeID") & "'"
                                Else
                                    lstrUsers = lstrUsers + "," & "'" & rs_User.Rows(lnInt).Item("EmployeeID") & "'"
                                End If
                            Next
                        End If
                        rs_User = Nothing
                        If lstrUsers <> "" Then
                            ls_formula = ls_formula + "AND ({TimeExpense.EmployeeID} IN ['" & Session("gs_UserID") & "'," & lstrUsers & "]) "
                        Else
                            ls_formula = ls_formula + " AND ({TimeExpense.EmployeeID} = '" & Session("gs_UserID") & "') "
                        End If
                    Else
                        ls_formula = ls_formula + " AND ({TimeExpense.EmployeeID} = '" & Session("gs_UserID") & "') "
                    End If
                Else
                    If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                    Else

                    End If

                End If
                ' gp_OpenReport is passed the Session, where this formula is stored.
                Session("ls_SelFormula") = ls_formula

                gp_OpenReport(ls_report, Session, Page, True, False)

            End If

            ' Visibility flips after each call, and the selection resets to the first entry.
            lstReporttypes.Visible = Not lstReporttypes.Visible
            lstReporttypes.SelectedIndex = 0

        Catch ex As Exception

        End Try


    End Sub
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        If txtFrom.Text.Trim <> "" And txtTo.Text.Trim <> "" Then
            fp_PrintReport()
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('Please fill From and To fields. '); </script>")

        End If
    End Sub

#End Region

    ''' <summary>
    ''' Approval status codes stored in ApprovalStatus. The submitted filter tests 1, approval
    ''' writes 2, the rejected filter tests 4, 0 or null means not submitted, and 1 to 4 name the
    ''' status icons.
    ''' </summary>
    Private Enum ApprovalTypes
        UNSUBMIT = 0
        SUBMIT = 1
        APPROVE = 2
        FORWARD = 3
        REJECT = 4
    End Enum

End Class
