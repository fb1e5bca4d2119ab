#Region " Imports "

Imports VB = Microsoft.VisualBasic


Imports CrystalDecisions.CrystalReports.Engine

Imports CrystalDecisions.Shared

Imports System.Web.UI

Imports System.Web.UI.WebControls

Imports System.Web.UI.HtmlControls

Imports System.Net.Mime.MediaTypeNames

Imports CrystalDecisions.ReportSource

Imports System.Web


Imports System.Math

#End Region

Partial Public Class BReview

    Inherits System.Web.UI.Page

    Implements System.Web.SessionState.IRequiresSessionState

#Region " Local Variables "

    '*************************************************
    '*       Legacy Crap that Needs to be Refactored
    '*************************************************

    Private Function ff_Build_ddTables(ByVal pTableName As String, _
                                     ByVal FiltersOn As Boolean,
                                     ByVal pUserID As String,
                                     ByVal MaxRecords As Integer,
                                     ByVal pDataProvider As String,
                                     ByRef CN As System.Data.OleDb.OleDbConnection) As DataTable
        Dim ls_SQL As String = String.Empty

        Dim lDT As New DataTable
        ' Builds one query per list name, each returning a single column aliased ID in the form
        ' "key |. name", for example "C100 |. Acme". fp_GenerateBills later keeps only the text
        ' before "|. " as the key. The Employee, Project and Client lists are also stored in
        ' Session("BRTableAjax"), while the three group lists are not. Any other name returns
        ' Nothing.
        Select Case pTableName
            Case "ProjectManager"
                ls_SQL = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
                ls_SQL &= "WHERE IsSub=0 "
                ' The session employee filter is appended as raw SQL directly after "WHERE IsSub=0
                ' ", so it has to begin with its own connector such as AND.
                If Session("gs_EmpFilter") <> "" Then
                    ls_SQL += Session("gs_EmpFilter")
                End If

                ' With filters on, the user's saved employee list is fetched and kept in session.
                ' It is placed inside IN(...) as it stands, and an empty list adds no restriction.
                If FiltersOn Then
                    ' Context 1 is Allow Billingt to Other Project Managers 
                    ' If the user has rights Retrive proeject they can bill for 
                    Session("fs_EmployeeFilterList") = gf_GetSettings(CN, "EMP_FILTERS", "", True, pUserID) '- check user filter and get a list
                    If Session("fs_EmployeeFilterList") <> "" Then
                        ls_SQL += ("AND (EmployeeID IN(" & Session("fs_EmployeeFilterList") & ")) ")
                    End If
                End If

                ' Users who may not bill for other managers see only their own employee record.
                ' Apostrophes in the user ID are doubled so the ID stays inside the literal.
                If Session("AllowBillOtherMgrs_BR") = False Then
                    ls_SQL &= " AND EmployeeID = '" & Replace(Session("gs_UserID").ToString, "'", "''") & "' "
                End If

                ' A missing sort field defaults to the key column and is written back to session,
                ' so later calls reuse it. The value is inserted unquoted as a column name.
                If Session("BR_EmployeeListSortField") = "" Then
                    Session("BR_EmployeeListSortField") = "EmployeeID"
                End If
                ls_SQL += "ORDER BY " & Session("BR_EmployeeListSortField") & ";"
                lDT = gf_GetDataTable(CN, ls_SQL, 0, 10, MaxRecords, True)
                Session("BRTableAjax") = lDT
                Return lDT


            Case "Project"
                ls_SQL = "SELECT ProjectID + ' |. ' + ProjectName as ID FROM Project "

                ' Unless employee control is skipped, security is off, or the user is SUPERVISOR
                ' in any letter case, the join limits projects to those listed in EmployeeControl
                ' with ControlType 1 for this user.
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_SQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    ls_SQL &= " ON Project.ProjectID = EC.ControlID "
                End If

                ' Only active projects whose PreventTEEL is not -1 are offered.
                ls_SQL &= " WHERE (ProjectStatus = 'Active') AND (PreventTEEL <> -1) "

                If FiltersOn Then
                    Session("fs_ProjectFilterList") = gf_GetSettings(CN, "PROJ_FILTERS", "", True, pUserID) '- check user filter and get a list
                    'Having issues with the Last coma
                    Dim ls_tmp As String = Session("fs_ProjectFilterList")
                    ' Only one trailing comma is cut, so "'P1','P2'," becomes "'P1','P2'" before
                    ' it goes into IN(...).
                    If ls_tmp.EndsWith(",") Then
                        ls_tmp = ls_tmp.Substring(0, ls_tmp.Length - 1)
                    End If
                    Session("fs_ProjectFilterList") = ls_tmp
                    If Session("fs_ProjectFilterList") <> "" Then
                        ls_SQL += ("AND (ProjectID IN(" & Session("fs_ProjectFilterList") & ")) ")
                    End If
                End If

                If Session("BR_ProjectListSortField") = "" Then
                    Session("BR_ProjectListSortField") = "ProjectID"
                End If
                ls_SQL += "ORDER BY " & Session("BR_ProjectListSortField") & ";"
                lDT = gf_GetDataTable(CN, ls_SQL, 0, 10, MaxRecords, True)
                Session("BRTableAjax") = lDT
                Return lDT

            Case "Client"
                ' Both forms turn a null company into an empty string, so the concatenated ID is
                ' not null when only the name is missing.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQL = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client  "
                Else
                    ls_SQL = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client  "
                End If
                ' Under employee control, only clients that own at least one project controlled by
                ' this user are listed.
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_SQL &= "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                    ls_SQL &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    ls_SQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    ls_SQL &= "ON Project.ProjectID = EC2.ControlID) EC "
                    ls_SQL &= "ON Client.ClientID = EC.ClientID "
                End If
                If FiltersOn Then
                    Session("fs_ClientFilterList") = gf_GetSettings(CN, "CLIENT_FILTERS", "", True, pUserID) '- check user filter and get a list
                    If Session("fs_ClientFilterList") <> "" Then
                        ' The base client query has no WHERE of its own, so the filter opens one
                        ' here.
                        ls_SQL += (" WHERE (Client.ClientID IN(" & Session("fs_ClientFilterList") & ")) ")
                    End If
                End If

                '*** Changed so not supervisor does not see client names with no projects
                If Session("giBR_SkipEmployeeControl") = True Then
                    ' Here the query built above is replaced entirely. It lists distinct clients
                    ' that have a project managed by this user, excluding projects with status
                    ' 'Main'. JET joins strings with & rather than +. Only the other branch adds
                    ' an ORDER BY.
                    If Session("AllowBillOtherMgrs_BR") = False Then
                        If pDataProvider = "JET" Then
                            ls_SQL = "SELECT DISTINCT(Client.ClientID & ' |. ' & Client.ClientCompany)  as ID "
                        Else
                            ls_SQL = "SELECT DISTINCT(Client.ClientID + ' |. ' + Client.ClientCompany)  as ID "
                        End If
                        ls_SQL &= " FROM Client INNER JOIN Project ON Client.ClientID = Project.ClientID  "
                        ls_SQL &= " WHERE Project.EmployeeID ='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' AND Project.ProjectStatus <> 'Main' "
                    Else
                        If Session("BR_ClientListSortField") = "" Then
                            Session("BR_ClientListSortField") = "ClientID"
                        End If
                        ls_SQL += "ORDER BY Client." & Session("BR_ClientListSortField") & ";"
                    End If
                End If

                lDT = gf_GetDataTable(CN, ls_SQL, 0, 10, MaxRecords, True)

                Session("BRTableAjax") = lDT
                Return lDT

            ' The group lists ignore FiltersOn and the employee security settings. Each has its
            ' own session sort field with its group key as the default.
            Case "ClientGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQL = "SELECT CGID + ' |. ' + IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup  "
                Else
                    ls_SQL = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS ID FROM ClientGroup  "
                End If
                If Session("fs_CGListSortField") = "" Then
                    Session("fs_CGListSortField") = "CGID"
                End If
                ls_SQL += "ORDER BY " & Session("fs_CGListSortField") & ";"
                lDT = gf_GetDataTable(CN, ls_SQL, 0, 10, MaxRecords, True)
                Return lDT
            Case "ProjectGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup  "
                Else
                    ls_SQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup  "
                End If
                If Session("fs_PGListSortField") = "" Then
                    Session("fs_PGListSortField") = "PGID"
                End If
                ls_SQL += "ORDER BY " & Session("fs_PGListSortField") & ";"
                lDT = gf_GetDataTable(CN, ls_SQL, 0, 10, MaxRecords, True)
                Return lDT
            Case "ProjectManagerGroup"
                ' This case tests the pDataProvider argument rather than the session value. The
                ' caller passes the upper-cased session value, so both give the same choice.
                If pDataProvider = "JET" Then
                    ls_SQL = "SELECT EGID & ' |. ' & EGName  as ID FROM EmployeeGroup "
                Else
                    ls_SQL = "SELECT EGID + ' |. ' + EGName  as ID FROM EmployeeGroup "
                End If

                If Session("fs_PMGListSortField") = "" Then
                    Session("fs_PMGListSortField") = "EGID"
                End If
                ls_SQL += "ORDER BY " & Session("fs_PMGListSortField") & ";"
                lDT = gf_GetDataTable(CN, ls_SQL, 0, 10, MaxRecords, True)
                Return lDT
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Fills TotalLabour and TotalExpense on the given row for one project. Labour is hours × rate
    ''' scaled by WUD as a percentage. For example, WUD 80, 10 hours and rate 100 give 800.
    ''' </summary>
    Private Sub fp_GetOtherValues(ByRef dr As DataRow,
                                  ByVal ProjID As String)

        Dim ls_SQL As String = String.Empty
        Dim ls_Result As String = String.Empty

        ls_SQL = "SELECT Sum((TimeEntry.WUD/100)*TEHours * TEBillRate) FROM TimeEntry WHERE ProjectID = '" & Replace(ProjID, "'", "''") & "'"
        ls_Result = GeneralProcedures.gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
        ' SUM over no rows gives no value, so an empty result is stored as "0" instead of left
        ' blank.
        If ls_Result.Trim = "" Then ls_Result = "0"
        dr("TotalLabour") = ls_Result


        ' Expense total is cost × units summed over every expense-log line of the project.
        ls_SQL = "SELECT SUM(ELCost*ELUnits) FROM ExpenseLog WHERE ProjectID = '" & Replace(ProjID, "'", "''") & "'"

        ls_Result = GeneralProcedures.gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
        If ls_Result.Trim = "" Then ls_Result = "0"
        dr("TotalExpense") = ls_Result

    End Sub

    ''' <summary>
    ''' Projects flagged UseCustomInvNum = -1 take their prefix, number and postfix from the project
    ''' row. All others parse Session("LastInvNum"), shaped "prefix{number}postfix". The number is
    ''' then incremented until no transaction uses it, and the result is returned in the same braced
    ''' shape. Any exception returns an empty string.
    ''' </summary>
    Private Function f_funGetNextInvNo(ByVal ProjectID As String) As String

        Dim ls_LastInvNum As String = String.Empty
        Dim ls_ReturnInvNum As String = String.Empty

        Try
            Dim lda_Proj As New OleDb.OleDbDataAdapter("SELECT InvPrefix, InvNum, InvPostFix FROM Project WHERE ProjectID='" & ProjectID.Trim.Replace("'", "''") & "' AND UseCustomInvNum=-1", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            Dim ldt_Proj As New DataTable("Project")
            Dim ls_Prefix As String
            Dim ls_InvNum As String
            Dim ls_PostFix As String

            lda_Proj.Fill(ldt_Proj)

            If ldt_Proj.Rows.Count > 0 Then
                ls_Prefix = ldt_Proj.Rows(0)("InvPrefix").ToString()
                ls_InvNum = ldt_Proj.Rows(0)("InvNum").ToString()
                ls_PostFix = ldt_Proj.Rows(0)("InvPostFix").ToString()
            Else
                '---- Get the Previous Int Number
                ls_LastInvNum = Session("LastInvNum")
                ' For example, "INV{0099}-A" splits into "INV", "0099" and "-A". A value without
                ' "{" makes Substring throw, which ends in the Catch with an empty result.
                ls_Prefix = ls_LastInvNum.Substring(0, ls_LastInvNum.IndexOf("{"))
                ls_InvNum = ls_LastInvNum.Substring(ls_LastInvNum.IndexOf("{") + 1, (ls_LastInvNum.IndexOf("}") - ls_LastInvNum.IndexOf("{")) - 1)
                ls_PostFix = ls_LastInvNum.Substring(ls_LastInvNum.IndexOf("}") + 1)
            End If

            Dim llng_NewNum As Long
            ' The original digit count drives the zero padding, so leading zeros survive the
            ' numeric increment.
            Dim li_StartLen As Integer = ls_InvNum.Length
            Dim ls_Modi As String

            Do
                ' A non-numeric number part throws here and ends in the Catch.
                llng_NewNum = Convert.ToInt64(ls_InvNum) + 1
                ls_InvNum = llng_NewNum.ToString

                '---- Assign the Zeros to the head of the invoice number
                ls_Modi = ""
                ' For example, "0099" becomes 100, which is three digits against four, so one zero
                ' is added to give "0100". When the number grows longer, as 999 to 1000, the count
                ' is zero or less and no zeros are added.
                Dim li_ZerosCnt As Integer = li_StartLen - ls_InvNum.Length

                For lks_ndx As Int16 = 0 To li_ZerosCnt - 1
                    ls_Modi &= "0"
                Next

                ' Both the unpadded and padded forms are checked, so a number stored either way
                ' counts as taken. The loop only ends when the lookup returns nothing for both.
                If GeneralProcedures.gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & Replace(ls_Prefix & ls_InvNum & ls_PostFix, "'", "''") & "' OR TransactionInvNum ='" & Replace(ls_Prefix & ls_Modi & ls_InvNum & ls_PostFix, "'", "''") & "';", Session("cnGlobal")) = "" Then
                    ls_ReturnInvNum = ls_Prefix & "{" & ls_Modi & ls_InvNum & "}" & ls_PostFix
                    Exit Do
                End If
            Loop
            ' The padded number is kept without its prefix and postfix.
            Session("InvoiceNumberOnly") = ls_Modi & ls_InvNum
            ldt_Proj.Dispose()
            lda_Proj.Dispose()

        Catch excError As Exception
            fp_ExceptionHandler(excError)
        End Try
        Return ls_ReturnInvNum.Trim

    End Function

    ''' <summary>
    ''' Returns every 'L' time and expense entry in the whole database to 'N', not just the current
    ''' selection. The shared connection must already be open. If the time update fails, the expense
    ''' update is skipped.
    ''' </summary>
    Private Sub fp_ChangeLtoN()
        Dim lcmd_Update As New OleDb.OleDbCommand

        Try
            With lcmd_Update
                .CommandType = Data.CommandType.Text
                .Connection = Session("cnGlobal")
                .CommandTimeout = 90
            End With

            Dim ls_Update As String = "UPDATE TimeEntry "
            ls_Update &= "SET TEBillStatus = 'N' "
            ls_Update &= "WHERE (TEBillStatus = 'L');"

            lcmd_Update.CommandText = ls_Update
            lcmd_Update.ExecuteNonQuery()

            ls_Update = "UPDATE ExpenseLog "
            ls_Update &= "SET ELBilled = 'N' "
            ls_Update &= "WHERE (ELBilled = 'L');"

            lcmd_Update.CommandText = ls_Update
            lcmd_Update.ExecuteNonQuery()

        Catch ex As Exception
            fp_ExceptionHandler(ex)
        Finally
            lcmd_Update.Dispose()
        End Try
    End Sub

    Private Sub fp_GenerateBills()
        ' The guard returns only when a list is unselected, a text box is empty, and joint invoice
        ' is off, all at once. Steps then run in this order: reset 'L' marks, read the key range,
        ' load schedules and the filter, build the grid table, fill it, apply retainers, and bind.
        Try
            '****** Check if both From and To Projects are Selected
            If (cmbFrom.SelectedIndex < 0 Or ToRangeCombo.SelectedIndex < 0) And (txtFrom.Text = "" Or txtTo.Text = "") And chkJointInvoice.Checked = False Then Return
            '************************************************
            lblInvNum.Text = Session("LastInvNum").ToString
            Dim ls_IDFrom As String = String.Empty
            Dim ls_IDTo As String = String.Empty
            '' ================ Call function to change existing 'L' to 'N' ===============  '''
            Session("BR_TEDProjectID") = Nothing
            ' A joint invoice uses only the From key as both ends of the range.
            If chkJointInvoice.Checked Then txtTo.Text = txtFrom.Text

            ' Old 'L' marks are cleared before fp_GetProjSettings marks the new date range, unless
            ' entry details were just updated.
            If Session("BR_ENTRIES_UPDATED") <> "ENTRYDETAILS_UPDATED" Then
                fp_ChangeLtoN()
            End If

            '*********** Get id - id to retrieve/display entries for *****************
            If cmbViewBy.SelectedIndex = 0 Or _
                cmbViewBy.SelectedIndex = 1 Or _
                cmbViewBy.SelectedIndex = 2 Or _
                cmbViewBy.SelectedIndex = 6 Then
                '************ Txt Boxes used to view by ProjectID **********
                ls_IDFrom = txtFrom.Text
                ' Typed views use the keys exactly as entered. fp_GetProjSettings trims them
                ' later.
                ls_IDTo = txtTo.Text
                Session("FromID") = ls_IDFrom
                Session("ToID") = ls_IDTo
            Else    '*** cmd Boxes used to view by Client ID & NAme or ClientGroup ID and Name
                ' Cutting before "|. " keeps a trailing space, as in "C100 ", which
                ' fp_GetProjSettings trims. Project type items have no separator and are used
                ' whole. A list with nothing selected throws here.
                ls_IDFrom = cmbFrom.SelectedItem.Text
                If cmbViewBy.SelectedIndex <> 7 Then ls_IDFrom = ls_IDFrom.Substring(0, ls_IDFrom.IndexOf("|. "))
                Session("FromID") = ls_IDFrom
                ls_IDTo = ToRangeCombo.SelectedItem.Text
                If cmbViewBy.SelectedIndex <> 7 Then ls_IDTo = ls_IDTo.Substring(0, ls_IDTo.IndexOf("|. "))
                Session("ToID") = ls_IDTo
            End If
            '********************************************************************
            fp_GetProjSettings()
            ' fp_GetProjSettings must run first, because it sets fs_OtherFilter, which the three
            ' fill calls below read.
            _billReviewTable = ff_GetBillRevGridTable()

            '---- Retrieve Current Monthly Bills
            fp_RetrieveBills(fs_OtherFilter)

            '---- Add Recurring Projects Based on Defaults
            fp_AddRecurringProjects(fs_OtherFilter)
            fp_AddAlwaysBRProjects(fs_OtherFilter)


            ' A new run starts at the first page with no row selected, and the page size is taken
            ' from ddRows.
            gridBR.CurrentPageIndex = 0
            gridBR.PageSize = ddRows.SelectedValue
            gridBR.SelectedIndex = -1

            ' The retainer boxes are reset before any automatic application.
            txtRetainer.Text = "0"
            txtClientRetApplied.Text = "0"

            ' On the first load, the AUTOAPPLYRETAINER setting decides whether retainers are
            ' applied. On postbacks, the check box decides. An empty setting never applies them.
            If Page.IsPostBack = False Then
                Dim lb_AutoApplyRetainer As Object = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "AUTOAPPLYRETAINER", "0", False, "")
                If lb_AutoApplyRetainer.ToString.Trim.Length > 0 Then    '--- Allow any type from SETTINGS TABLE
                    If (lb_AutoApplyRetainer = True) Then
                        fp_AutoApplyRetainer()
                    End If
                End If
            Else
                If chkAutoApplyRetainer.Checked = True Then
                    fp_AutoApplyRetainer()
                End If
            End If

            ' The bound table is also kept in Session("dtBR") for later postbacks.
            BindGrid(gridBR, _billReviewTable)
            fp_ImplementCustomLabels()
            Session("dtBR") = _billReviewTable

            ' The first row is selected and its details loaded only when rows exist and the cover
            ' image is hidden. Otherwise the cover is shown.
            If gridBR.Items.Count > 0 And ImgCover.Visible = False Then
                'go to the first one in the list and flood data
                gridBR.SelectedIndex = 0
                fp_FloodControls(gridBR.SelectedIndex)
            Else
                gridBR.SelectedIndex = -1
                ImgCover.Visible = True
            End If

            _billReviewTable.Dispose()

        Catch ex As Exception
            ' Errors go to the shared handler. Any database updates already made, such as the 'L'
            ' reset, stay in effect.
            fp_ExceptionHandler(ex)
        End Try

    End Sub

#End Region

End Class
