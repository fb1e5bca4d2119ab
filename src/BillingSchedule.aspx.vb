Imports System                                                      'Imports System library.
Imports System.Data                                                 'Imports System data library.
Imports System.Data.OleDb                                           'Imports System data OLE DB library.
Imports System.Drawing                                              'Imports System drawing library.
Imports System.Web                                                  'Imports System web library.
Imports System.Web.Mail                                             'Imports System web mail library.
Imports System.Web.UI                                               'Imports System web.UI library.
Imports System.Web.UI.WebControls                                   'Imports System web.UI.webControls library.
Imports System.Web.UI.HtmlControls                                  'Imports System web.UI.HtmlControls library.
Imports System.IO                                                   'Imports System.IO
Imports System.Drawing.Color                                        ' Imports System.Drawing.Color
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports WebSuite.mdlGProc
Partial Class Billing_BillingSchedule
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Runs a web page for keeping a project's billing schedule: the user picks a project, sees its
    ''' schedule rows in gridBS with summed totals, and adds, edits, deletes or prints rows. On
    ''' first load the user's rights are read into session flags, which fp_ImplementSecurities later
    ''' applies to the buttons, and a project list is stored in session for the browser
    ''' autocomplete. Edit boxes are linked: changing an amount or a percentage recomputes its
    ''' partner and the net bill, both in browser script and again in ff_CalculateValues before
    ''' every save or update. Most grid changes reload from the database, then recompute totals and
    ''' row colours. Insert, update and delete statements are built in two forms, one for an SQL
    ''' provider and one for another provider, which differ only in their date and GUID literals.
    ''' </summary>
    Dim fb_SkipEmployeeControl As Boolean = True
    ''' <summary>
    ''' Holds the project list built by ff_GetDropDownDataTable. As a page field it starts as
    ''' Nothing on each request, so that function returns Nothing when its query fails or the table
    ''' name is not handled.
    ''' </summary>
    Dim dt As DataTable = Nothing
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current session ID is treated as expired;
        ' Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        ' The page-level permission flag is checked before any first-load work, so a user without
        ' it never reaches the grid or the database.
        If Session("MainSecurity_BillingSchedule") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>You don't have Websuite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If
        ' Reset on every server round trip. The list popup's click sets it to 1 in the browser, so
        ' the next focus on txtProj posts back (see fp_AddControlAttributes).
        HiddenField1.Value = 0
        gp_AddGlobalClientVar(Page)
        If Not Page.IsPostBack Then
            ' First load only. An error in reading security, labels, page size or the project list
            ' is swallowed, so the page still renders with whatever was set before the error.
            Try
                fp_GetBillingSchdUserSecurity(Session("gs_UserID"))
                fp_ImplementCustomLabels()
                fp_ImplementSecurities()
                ' The grid page size follows the rows dropdown, so grid Items later hold at most
                ' that many rows.
                gridBS.PageSize = ddRows.SelectedValue
                fp_FloodProjectDropDownCombos()
            Catch ex As Exception
            End Try
            ' Starts with an empty edit panel. New and Delete stay off until a grid row is
            ' selected.
            fp_NewEL()
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
        Else
            ' A postback raised by browser script with source 'calTotalAmt' carries in its
            ' argument the key of the field that changed, e.g. 'BSDPERCENT'. The matching
            ' recalculation is rerun on the server, but only once a project is chosen.
            If (Request.Form(postEventSourceID).Equals("calTotalAmt")) And (txtProj.Text <> "") Then
                ff_CalculateValues(Request.Form(postEventArgumentID))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the first project ID the database returns from BillingScheduleDetail; with no ORDER BY
    ''' the database decides which row that is. It then fills the contract fields, the grid and the
    ''' totals for it. Errors leave the page as it was.
    ''' </summary>
    Private Sub fp_fillProjectTextbox()
        Try
            Dim ls_SQLCmd As String = "SELECT TOP 1 projectID FROM BillingScheduleDetail"
            txtProj.Text = gf_ExecuteQueryScalar(ls_SQLCmd, Session("cnGlobal")).ToString
            fp_FillTextBoxes()
            ff_Bindgrid()
            ff_SummaryTotals()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reloads every schedule row of the project in txtProj, always in bill-number order, binds it
    ''' to gridBS and recomputes totals. Single quotes in the project ID are doubled so the SQL
    ''' literal stays closed. Row colouring runs outside the Try, so it still runs after a failed
    ''' query, on whatever rows the grid then holds.
    ''' </summary>
    Private Sub ff_Bindgrid()
        Try
            Dim ds As Data.DataTable = New DataTable
            Dim ls_str As String = "SELECT BSDAmount, BSDBillNum, BSDBillSchedAmtPerc, " & _
             "BSDCounter, BSDDate, BSDInclExp, BSDInclExtra, BSDNotes, BSDPercent, BSDRetainerAppliedAmt, " & _
             "BSDRetainerAppliedPerc, BSDStatus, BSShowNotesonInv, calc_BSDNetBill, " & _
             "LastUpdated, ProjectID, TransactionID, TransNumOld FROM BillingScheduleDetail where projectID= '" & txtProj.Text.Replace("'", "''") & _
             "' order by BSDBillNum"
            ds = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_str)
            gridBS.DataSource = ds
            gridBS.DataBind()
            ff_SummaryTotals()
        Catch ex As Exception
        End Try
        fp_SetGridRowColor()
    End Sub
    ''' <summary>
    ''' Applies the session flags set by fp_GetBillingSchdUserSecurity. It only disables controls,
    ''' never enables them, so callers that switch buttons on (gridBS_SelectedIndexChanged,
    ''' fp_NewEL) call it afterwards to take back what the user may not use. A user without page
    ''' access is stopped by Response.End.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Session("giAllowToUseBS") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<CENTER><br><br><br><br><br><br><br><br><br><FONT Face= 'Verdana' Color ='Navy'>You don't have Websuite permissions to access this page.</B></FONT><br><P><P><FONT Face= 'Verdana' Color ='Navy' size='2'>Contact your administrator.<BR>Thank You!</FONT></CENTER>")
            Response.End()
        End If
        If Session("giBSAllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If
        If Session("giBSAllowDelete") = False Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If
        If Session("giBSAllowAddNew") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
        If Session("giBSAllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Sets the permission flags and the employee-control flag in session, all defaulting to True,
    ''' and SUPERVISOR keeps every default. For other users a pipe-separated security string is
    ''' decoded into six one-digit slots. The flags are lowered only when session security is on:
    ''' slot 0 is page access, 1 update, 2 delete, 3 add new, and slot 5 employee control.
    ''' </summary>
    Private Function fp_GetBillingSchdUserSecurity(ByVal UID As String) As Boolean
        Dim larrUserSecurity(5) As Byte
        Dim i As Short
        Session("giAllowToUseBS") = True
        Session("giBSAllowUpdate") = True
        Session("giBSAllowDelete") = True
        Session("giBSAllowAddNew") = True
        Session("giBSAllowPrint") = True
        Session("giBS_SkipEmployeeControl") = True
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
        Else
            ' Every slot starts at 1, so a slot the string does not reach counts as allowed.
            For i = 0 To larrUserSecurity.Length - 1
                larrUserSecurity(i) = "1"
            Next
            Dim ls_UserSecurityString As String = gf_GetSecuritySettings(enumApps.Timesheet, UID, Session("cnGlobal"), True)
            ' Empty entries between pipes become 1. Replace does not overlap matches, so a run of
            ' empties needs repeated passes: '0|||1' becomes '0|1||1' after the first pass and
            ' '0|1|1|1' after the second.
            ls_UserSecurityString = ls_UserSecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            Dim TempC As Short
            ' Reads every other character, which assumes one-digit values separated by single
            ' pipes. For '0|1|1|1', positions 0, 2, 4 and 6 give slots 0 to 3 the values 0, 1, 1
            ' and 1. TempC counts slots separately from the character position.
            For i = 0 To Len(Trim(ls_UserSecurityString)) - 1 Step 2
                Try
                    ' Once TempC passes slot 5 the assignment throws and is ignored, so extra
                    ' entries are dropped.
                    larrUserSecurity(TempC) = "1"
                Catch ex As Exception
                End Try
                Try
                    ' A character that does not convert to a Byte leaves the slot at 1.
                    larrUserSecurity(TempC) = CType(ls_UserSecurityString.Substring(i, 1), Byte)
                Catch ex As Exception
                End Try
                TempC = TempC + 1
            Next
            If Session("gb_SecurityOn") = True Then
                If larrUserSecurity(0) = 0 Then
                    Session("giAllowToUseBS") = False
                End If
                If larrUserSecurity(1) = 0 Then
                    Session("giBSAllowUpdate") = False
                End If
                If larrUserSecurity(2) = 0 Then
                    Session("giBSAllowDelete") = False
                End If
                If larrUserSecurity(3) = 0 Then
                    Session("giBSAllowAddNew") = False
                End If
                ' With fewer than five paid users, employee control is always skipped. Otherwise
                ' slot 5 decides, and 0 means ff_GetDropDownDataTable limits projects to those
                ' linked to the employee.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giBS_SkipEmployeeControl") = True
                Else
                    Session("giBS_SkipEmployeeControl") = CBool(larrUserSecurity(5))
                End If
                ' A user denied slot 0 is stopped here, before Page_Load's remaining first-load
                ' steps run.
                If Session("giAllowToUseBS") = False Then
                    Response.Write("<center><font face=Arial><b>You do not have proper permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                    Response.End()
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Label1 takes the first custom project label plus a colon. If that session entry is missing,
    ''' ToString throws and Page_Load's catch skips the remaining first-load steps.
    ''' </summary>
    Private Sub fp_ImplementCustomLabels()
        Label1.Text = Session("gs_Project_CusLabels_0").ToString & ":"
    End Sub
    ''' <summary>
    ''' Replaces the session table that the browser autocomplete reads under the key
    ''' 'BillingSchProjectTableAJAX'. It is called on first load and whenever the filter checkbox
    ''' changes.
    ''' </summary>
    Private Sub fp_FloodProjectDropDownCombos()
        Session("BillingSchProjectTableAJAX") = Nothing
        Session("BillingSchProjectTableAJAX") = ff_GetDropDownDataTable("Project")
    End Sub
    ''' <summary>
    ''' Builds the project list for the autocomplete. Only the name 'Project' is handled; any other
    ''' name returns the field dt unchanged.
    ''' </summary>
    Private Function ff_GetDropDownDataTable(ByVal tableName As String) As DataTable
        Dim strSQLstring As String = String.Empty
        Dim fb_filters As Boolean = chkFilters.Checked
        Dim cnTemp As OleDbConnection = Session("cnGlobal")
        Dim ls_UserID As String = UCase(Session("gs_UserID"))
        Dim iMaxRows As Integer = Session("MaximumRecords")

        Dim fb_SecurityOn As Boolean = Session("gb_SecurityOn")
        Select Case tableName
            Case "Project"
                Try
                    strSQLstring = "SELECT ProjectID as ID, ProjectName, ProjectConType, ProjectConAmt, ProjectConRetainer "
                    ' Employee control applies only when it is not skipped, the user is not
                    ' SUPERVISOR and security is on. An inner join then keeps just the projects
                    ' linked to the user with ControlType 1 in EmployeeControl.
                    If Session("giBS_SkipEmployeeControl") = False _
                    And ls_UserID <> "SUPERVISOR" And fb_SecurityOn = True Then
                        strSQLstring = strSQLstring & "FROM Project INNER JOIN "
                        strSQLstring = strSQLstring & "(SELECT ControlID FROM EmployeeControl WHERE EmployeeControl.ControlType = 1 "
                        strSQLstring = strSQLstring & "AND EmployeeControl.EmployeeID = '" & ls_UserID & "') ec "
                        strSQLstring = strSQLstring & "ON Project.ProjectID = ec.ControlID "
                    Else
                        strSQLstring = strSQLstring & "FROM Project "
                    End If
                    ' Recurring contract types and projects with status Main or Inactive are never
                    ' offered.
                    strSQLstring = strSQLstring & "WHERE  (ProjectConType <> 'Recurring') " & _
                       "AND (ProjectStatus <> 'Main') AND (ProjectConType <> 'Recurring With Cap') " & _
                       "And (ProjectStatus <> 'Inactive') And (ProjectConType <> 'Recurring + Expense') "

                    ' With filters checked, the user's saved comma-separated project list is read
                    ' and a trailing comma is removed, so the IN list does not end with an empty
                    ' item. An empty list adds no condition.
                    If fb_filters = True Then
                        Session("fs_ProjectFilterList") = gf_GetSettings(cnTemp, "PROJ_FILTERS", "", True, ls_UserID)
                        Dim ls_str As String = Session("fs_ProjectFilterList")
                        If ls_str.EndsWith(",") Then
                            ls_str = ls_str.Substring(0, ls_str.Length - 1)
                        End If
                        Session("fs_ProjectFilterList") = ls_str
                        If Session("fs_ProjectFilterList") <> "" Then
                            strSQLstring += " AND (ProjectID IN(" & Session("fs_ProjectFilterList") & ")) "
                        End If
                    End If
                    strSQLstring += "ORDER BY ProjectID;"
                    ' The result is stored in the page field dt, which is also what the function
                    ' returns.
                    dt = gf_GetDataTable(cnTemp, strSQLstring, 0, 10, iMaxRows, True)
                Catch ex As Exception
                End Try
            Case Else
        End Select
        Return dt
    End Function
    ''' <summary>
    ''' Control attributes are added at PreRender, after all event handlers have run, so the popup
    ''' URL reflects the filter checkbox and session flags as they stand when the page is sent.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub
    Private Sub fp_AddControlAttributes()
        ' Adding mouse events to LinkButtons, ImageButtons on the form.
        ' First set of Mouse events indicates mouse hovering, 
        ' second set of Mouse events indicates mouse moved away.
        txtProj.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'BillingSchProjectTableAJAX',true)")
        ' Turns off the browser's own autocomplete for this box, leaving suggestions to GetItems
        ' and lstMatch.
        txtProj.Attributes.Add("autocomplete", "off")
        txtProj.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProj')")
        ' When HiddenField1 is 1 (set by the list popup click), focusing the box posts back.
        ' Page_Load resets the field to 0, so this fires once per use of the popup.
        txtProj.Attributes.Add("onfocus", "javascript:if(document.getElementById('HiddenField1').value==1) __doPostBack('txtProject','');")
        cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/saveglow.gif')")
        cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/save.gif')")

        cmdPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/printglow.gif')")
        cmdPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/print.gif')")

        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")

        cmdRefresh.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/refreshglow.gif')")
        cmdRefresh.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/refresh.gif')")

        cmdNew.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/Newglow.gif')")
        cmdNew.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/New.gif')")

        cmdUpdate.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/Updateglow.gif')")
        cmdUpdate.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Update.gif')")

        ' While the pointer is over Delete, lnkDelete's z-index is raised to 116; it drops back to
        ' 16 on mouse out.
        cmdDelete.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/DeleteGlow.gif');document.getElementById('lnkDelete').style.zIndex=116;")
        cmdDelete.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Delete.gif');document.getElementById('lnkDelete').style.zIndex=16;")

        lstproj.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        lstproj.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' Both branches open the same list page and differ only in flts, which passes the filter
        ' checkbox state. SkipEmployeeControl carries the session flag as True or False, and
        ' reqtextbxName names txtProj.
        If chkFilters.Checked = True Then
            lstproj.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=22&ReqObj=1&reqtextbxName=txtProj&flts=True&SkipEmployeeControl=" & _
                                 Session("giBS_SkipEmployeeControl") & _
                                  "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');" & _
                                  "Nwnd.focus();document.getElementById('Hidden2').value=1;" & _
                                  "document.getElementById('HiddenField1').value=1;")
        Else
            lstproj.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=22&ReqObj=1&reqtextbxName=txtProj&flts=False&SkipEmployeeControl=" & _
                                 Session("giBS_SkipEmployeeControl") & _
                                  "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');" & _
                                  "Nwnd.focus();document.getElementById('Hidden2').value=1;" & _
                                  "document.getElementById('HiddenField1').value=1;")
        End If
        ' The keys passed to calculateValues match the Select Case keys in ff_CalculateValues,
        ' which the server reruns on the 'calTotalAmt' postback.
        txtAmtEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDAMOUNT');")
        txtRetEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDRETAINER');")
        txtPerCntAmtEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDPERCENT');")
        txtPerRetAmtEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDRETAINERAPPLIEDPERC');")

        'The below code is only use to not allow to user to enter Currency separator symbol
        txtAmtEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtAmtEdtble').value = currencyValidate( this.value,'" & Session("cultureSetting") & "');")
        txtRetEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtRetEdtble').value = currencyValidate( this.value,'" & Session("cultureSetting") & "');")
        txtPerCntAmtEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtPerCntAmtEdtble').value = currencyValidate( this.value,'" & Session("cultureSetting") & "');")
        txtPerRetAmtEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtPerRetAmtEdtble').value = currencyValidate( this.value,'" & Session("cultureSetting") & "');")
        ' All three date dropdowns run the same validation on change, whichever one the user
        ' touched.
        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
    End Sub
    ''' <summary>
    ''' Choosing another project clears the edit panel, then loads the contract figures before the
    ''' grid so the boxes match the new project. ff_Bindgrid already recomputes totals, so the last
    ''' call repeats that work.
    ''' </summary>
    Protected Sub txtProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProj.TextChanged
        fp_NewEL()
        fp_FillTextBoxes()
        ff_Bindgrid()
        ff_SummaryTotals()
    End Sub
    ''' <summary>
    ''' Loads contract type, contract amount and retainer for the project in txtProj through a
    ''' parameterized query on the shared session connection. Net billable is then contract minus
    ''' retainer rounded to 2 places, e.g. 10000 - 1500 = 8500. Empty amounts are stored as 0 so
    ''' later CDbl calls in ff_CalculateValues get a number.
    ''' </summary>
    Private Sub fp_FillTextBoxes()
        Dim ProjectID As String
        ProjectID = txtProj.Text
        ' The two tests are the same, so the body runs whenever txtProj is not empty.
        If ProjectID <> String.Empty Or ProjectID <> "" Then
            Dim command As New OleDbCommand
            Dim cn As OleDbConnection = Session("cnGlobal")
            Dim sqlstr As String
            sqlstr = "select ProjectConType , projectConAmt , ProjectconRetainer from Project WHERE ProjectID = ?"
            command.CommandText = sqlstr
            command.Parameters.AddWithValue("?", txtProj.Text)
            command.Connection = cn
            Dim dr As OleDbDataReader
            dr = command.ExecuteReader
            ' FieldCount counts columns, not rows, so this holds even when no project matches. In
            ' that case the boxes keep their previous values and net billable is recomputed from
            ' them.
            If dr.FieldCount <> 0 Then
                While dr.Read()
                    txtContractType.Text = dr("ProjectConType").ToString
                    txtContractAmt.Text = dr("projectConAmt").ToString
                    If txtContractAmt.Text = String.Empty Or txtContractAmt.Text = "" Then
                        txtContractAmt.Text = 0
                    End If
                    txtRetAmt.Text = dr("ProjectconRetainer").ToString
                    If txtRetAmt.Text = String.Empty Or txtRetAmt.Text = "" Then
                        txtRetAmt.Text = 0
                    End If
                End While
                dr.Close()
                txtNetBillable.Text = Math.Round(CDec(Val(txtContractAmt.Text) - CDec(Val(txtRetAmt.Text))), 2)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Colours each grid row blue when cell 16 holds status 'P' and black otherwise. The cell index
    ''' depends on the column order of gridBS.
    ''' </summary>
    Private Sub fp_SetGridRowColor()
        Dim i As Short
        Dim lsPStatus As String
        For i = 0 To gridBS.Items.Count - 1
            lsPStatus = gridBS.Items(i).Cells(16).Text
            If lsPStatus = "P" Then
                gridBS.Items(i).ForeColor = Blue
            Else
                gridBS.Items(i).ForeColor = Color.Black
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Selecting a row loads it into the edit panel, switches on New, Delete and Update, and then
    ''' lets fp_ImplementSecurities take back any the user lacks. Save is switched off because an
    ''' existing row is changed through Update.
    ''' </summary>
    Protected Sub gridBS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridBS.SelectedIndexChanged
        ff_FillControls()
        lnkDelete.Enabled = True
        lnkNew.Enabled = True
        lnkUpdate.Enabled = True
        cmdDelete.Enabled = True
        cmdNew.Enabled = True
        cmdUpdate.Enabled = True
        fp_ImplementSecurities()
        cmdSave.Enabled = False
        lnkSave.Enabled = False
    End Sub
    Private Sub ff_FillControls()
        ' Copies the selected row into the edit boxes by column position: 2 bill number, 3 amount,
        ' 4 retainer applied, 5 net bill, 8 percent, 9 retainer percent, 10 date and 11 notes. The
        ' checkboxes come from the template controls in the row.
        txtBill.Text = gridBS.SelectedItem.Cells(2).Text
        txtAmtEdtble.Text = gridBS.SelectedItem.Cells(3).Text
        txtRetEdtble.Text = gridBS.SelectedItem.Cells(4).Text
        txtNetBilEdble.Text = gridBS.SelectedItem.Cells(5).Text
        chkExp.Checked = CType(gridBS.SelectedItem.FindControl("ChkBSDInclExp"), CheckBox).Checked
        chkExt.Checked = CType(gridBS.SelectedItem.FindControl("ChkBSDInclExt"), CheckBox).Checked
        txtPerCntAmtEdtble.Text = gridBS.SelectedItem.Cells(8).Text
        txtPerRetAmtEdtble.Text = gridBS.SelectedItem.Cells(9).Text
        ' Empty bound cells render as '&nbsp;', so either that or an empty string means no date,
        ' and the dropdowns go back to their placeholders. Otherwise the text is parsed by CDate
        ' under the current culture.
        If (gridBS.SelectedItem.Cells(10).Text <> "") And (gridBS.SelectedItem.Cells(10).Text <> "&nbsp;") Then
            Dim dt1 As Date = CDate(gridBS.SelectedItem.Cells(10).Text)
            ddMonth.SelectedValue = dt1.Month
            ddDay.SelectedValue = dt1.Day
            ddYear.SelectedValue = dt1.Year
        Else
            ddMonth.SelectedValue = "MM"
            ddDay.SelectedValue = "DD"
            ddYear.SelectedValue = "YYYY"
        End If
        ' An '&nbsp;' cell means no notes, so the box is emptied rather than showing the entity.
        txtBSNotesEdtble.Text = IIf(gridBS.SelectedItem.Cells(11).Text = "&nbsp;", "", gridBS.SelectedItem.Cells(11).Text.Trim() & "")
        ChkShwNotes.Checked = CType(gridBS.SelectedItem.FindControl("ChkShwNotOnInv"), CheckBox).Checked

    End Sub
    ''' <summary>
    ''' Leaves edit mode: clears the panel and reloads the grid from the database.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click, lnkNew.Click
        fp_NewEL()
        ff_Bindgrid()
    End Sub
    ''' <summary>
    ''' Puts the edit panel into add mode: numeric boxes to 0, text empty, checkboxes off and dates
    ''' back to placeholders. Save is enabled only when a project is chosen, and security may then
    ''' turn it off again. New, Delete and Update are always off because no row is selected.
    ''' </summary>
    Private Sub fp_NewEL()
        Dim lb_boolean As Boolean = False
        txtAmtEdtble.Text = "0"
        txtRetEdtble.Text = "0"
        txtPerCntAmtEdtble.Text = "0"
        txtPerRetAmtEdtble.Text = "0"
        txtBill.Text = String.Empty
        txtNetBilEdble.Text = String.Empty
        txtBSNotesEdtble.Text = ""

        If txtProj.Text.Trim() = "" Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        Else
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            fp_ImplementSecurities()
        End If
        chkExp.Checked = False
        chkExt.Checked = False
        ChkShwNotes.Checked = False
        lnkDelete.Enabled = False
        lnkNew.Enabled = False
        lnkUpdate.Enabled = False
        cmdDelete.Enabled = False
        cmdNew.Enabled = False
        cmdUpdate.Enabled = False
        ddMonth.SelectedValue = "MM"
        ddDay.SelectedValue = "DD"
        ddYear.SelectedValue = "YYYY"
    End Sub
    ''' <summary>
    ''' Recomputes percentages and net from the typed amount and retainer first, so the checks and
    ''' the insert use current values. A net that is empty or '0' is refused; for example, amount
    ''' 1000 with retainer 1000 gives net 0 and no save. The project check comes second, and the
    ''' panel is cleared only after a successful insert.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ff_CalculateValues("BSDAMOUNT")
        ff_CalculateValues("BSDRETAINER")
        If txtNetBilEdble.Text = "" Or txtNetBilEdble.Text = "0" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), _
              "Alert Message", "<script language=Javascript> alert('Please enter amount first'); </script>")
            Exit Sub
        ElseIf txtProj.Text = String.Empty Or txtProj.Text = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), _
              "Alert Message", "<script language=Javascript> alert('Please Select the project first'); </script>")
            Exit Sub
        Else
            If fp_SaveRecord() Then
                fp_NewEL()
            End If
            ff_SummaryTotals()
        End If
    End Sub
    ''' <summary>
    ''' Inserts one schedule row for the project in txtProj and returns True on success. The bill
    ''' number is one more than the number of grid items, e.g. 3 rows give 4, and BSDCounter gets a
    ''' new GUID. On failure the handler is called and False is returned. The grid is rebound either
    ''' way.
    ''' </summary>
    Function fp_SaveRecord() As Boolean
        Dim newId As Integer
        Dim newCmd As String
        Try
            ' gridBS.Items holds the rows of the grid's current page.
            newId = gridBS.Items.Count + 1
            ' The SQL provider takes dates as quoted strings and GUIDs as quoted brace strings.
            ' The other branch uses #date# and {guid {...}} literals.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                Dim ls_DateOnForm As String = "'" & ff_DateOnFormText() & "'"
                ' LastUpdated is the current local time converted to UTC and formatted by
                ' MakeUSDATE.
                Dim cu_date As String = "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                newCmd = "INSERT INTO BillingScheduleDetail(BSDAmount, BSDPercent, "
                ' The date value is left out under the same test, so the column list and the value
                ' list stay aligned.
                newCmd = newCmd & IIf(ls_DateOnForm = "'MM/DD/YYYY'", "", "BSDDate,") 'BSDDate is left out when the user leaves the date empty
                newCmd = newCmd & "BSDInclExp, BSDInclExtra, BSDNotes,  BSDRetainerAppliedAmt, BSDRetainerAppliedPerc," & _
                                  "BSShowNotesonInv, calc_BSDNetBill, LastUpdated, ProjectID ,BSDCounter,BSDBillNum) "
                newCmd = newCmd & " VALUES (" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text.Trim()) & ", "
                newCmd = newCmd & gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text.Trim()) & ", "
                newCmd = newCmd & IIf(ls_DateOnForm = "'MM/DD/YYYY'", "", ls_DateOnForm & " , ")
                ' CInt of a Boolean gives -1 for True and 0 for False.
                newCmd = newCmd & CInt(chkExp.Checked) & ", " & CInt(chkExt.Checked) & ","
                newCmd = newCmd & "'" & gf_CleanString(txtBSNotesEdtble.Text.Trim()) & "',"
                newCmd = newCmd & gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim()) & ","
                newCmd = newCmd & gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim()) & ", "
                newCmd = newCmd & CInt(ChkShwNotes.Checked) & ", " & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", "
                newCmd = newCmd & cu_date & ", '" & txtProj.Text.Trim().Replace("'", "''") & "', "
                ' Values for BSDCounter and BSDBillNum come last, in the same order as their
                ' columns.
                newCmd = newCmd & "'{" & System.Guid.NewGuid.ToString & "}', "
                newCmd = newCmd & newId & ")"
            Else
                Dim ls_DateOnForm As String = "#" & ff_DateOnFormText() & "#"
                Dim cu_date As String = "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                newCmd = "INSERT INTO BillingScheduleDetail(BSDAmount, BSDPercent, "
                newCmd = newCmd & IIf(ls_DateOnForm = "#MM/DD/YYYY#", "", "BSDDate,") 'BSDDate is left out when the user leaves the date empty
                newCmd = newCmd & "BSDInclExp, BSDInclExtra, BSDNotes,  BSDRetainerAppliedAmt, BSDRetainerAppliedPerc," & _
                                  "BSShowNotesonInv, calc_BSDNetBill, LastUpdated, ProjectID ,BSDCounter,BSDBillNum) "
                newCmd = newCmd & " VALUES (" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text.Trim()) & ", "
                newCmd = newCmd & gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text.Trim()) & ", "
                newCmd = newCmd & IIf(ls_DateOnForm = "#MM/DD/YYYY#", "", ls_DateOnForm & " , ")
                newCmd = newCmd & CInt(chkExp.Checked) & ", " & CInt(chkExt.Checked) & ","
                newCmd = newCmd & "'" & gf_CleanString(txtBSNotesEdtble.Text.Trim()) & "',"
                newCmd = newCmd & gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim()) & ","
                newCmd = newCmd & gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim()) & ", "
                newCmd = newCmd & CInt(ChkShwNotes.Checked) & ", " & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", "
                newCmd = newCmd & cu_date & ", '" & txtProj.Text.Trim().Replace("'", "''") & "', "
                newCmd = newCmd & "{guid {" & System.Guid.NewGuid.ToString & "}}, "
                newCmd = newCmd & newId & ")"
            End If

            ' No Open call is made here, so the session connection must already be open.
            Dim newRecordCreate As New OleDbCommand(newCmd, Session("cnGlobal"))
            newRecordCreate.ExecuteNonQuery()
            newRecordCreate.Dispose()
        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Return False
        Finally
            ff_Bindgrid()
        End Try
        ' Reached only after a successful insert, since the Catch returns first.
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Billing Schedule", "New", txtProj.Text)
        Return True
    End Function
    ''' <summary>
    ''' Returns the sentinel 'MM/DD/YYYY' when all three dropdowns show placeholders, and the SQL
    ''' builders compare against it to leave the date out. Otherwise it returns month/day/year as
    ''' unpadded integers, e.g. month 3 and day 7 give '3/7/' followed by the year.
    ''' </summary>
    Private Function ff_DateOnFormText() As String
        If ddMonth.SelectedValue = "MM" AndAlso ddDay.SelectedValue = "DD" AndAlso ddYear.SelectedValue = "YYYY" Then
            Return "MM/DD/YYYY"
        End If
        Return CInt(ddMonth.SelectedValue) & "/" & CInt(ddDay.SelectedValue) & "/" & CInt(ddYear.SelectedValue)
    End Function
    ''' <summary>
    ''' Keeps each linked pair consistent: the key names the field just edited, its partner is
    ''' recomputed from it, and net bill becomes amount minus retainer applied. Keys are compared
    ''' upper-cased, and an unknown key only recomputes net. Results go straight into the text
    ''' boxes, so callers read them from there.
    ''' </summary>
    Private Sub ff_CalculateValues(ByVal txtboxvalue As String)
        Dim varCalValue As String
        Select Case txtboxvalue.ToUpper
            Case "BSDAMOUNT"
                varCalValue = txtAmtEdtble.Text
                If (varCalValue = "") Then
                    varCalValue = "0"
                    txtAmtEdtble.Text = "0"
                End If
                ' The string is compared with 0 by late-bound conversion. A negative amount is
                ' replaced by its absolute value, e.g. -250 becomes 250.
                If varCalValue < 0 Then
                    varCalValue = Math.Abs(CDbl(varCalValue))
                    txtAmtEdtble.Text = varCalValue
                End If
                If IsDBNull(txtContractAmt.Text) Then
                    txtContractAmt.Text = "0"
                End If
                ' Gives the percent of contract rounded to 4 places: amount 2500 on a contract of
                ' 10000 gives 25. A zero or empty contract amount sets it to 0.
                If (txtContractAmt.Text <> "") And (CDbl(txtContractAmt.Text) <> 0) Then
                    Try
                        txtPerCntAmtEdtble.Text = Math.Round((CDbl(varCalValue) / Val(txtContractAmt.Text) * 100), 4)
                    Catch ex As DivideByZeroException
                        txtPerCntAmtEdtble.Text = "0"
                    End Try

                Else
                    txtPerCntAmtEdtble.Text = "0"
                End If
            Case "BSDRETAINER"
                varCalValue = txtRetEdtble.Text.Trim() & ""
                If (varCalValue = "") Then
                    varCalValue = "0"
                End If
                ' Only the exact text '0' short-circuits. Unlike the amount case, a negative
                ' retainer is kept as typed.
                If varCalValue = "0" Then
                    txtPerRetAmtEdtble.Text = "0"
                    txtRetEdtble.Text = "0"
                Else
                    If IsDBNull(txtRetAmt.Text) Then
                        txtRetAmt.Text = "0"
                    End If
                    ' Gives the percent of the project retainer: 300 applied on a retainer of 1500
                    ' gives 20.
                    If txtRetAmt.Text <> 0 Then
                        txtPerRetAmtEdtble.Text = Math.Round((CDbl(varCalValue) / txtRetAmt.Text * 100), 4)
                    Else
                        txtPerRetAmtEdtble.Text = "0"
                    End If
                End If
            Case "BSDPERCENT"
                varCalValue = txtPerCntAmtEdtble.Text.Trim() & ""
                If (varCalValue = "") Then
                    varCalValue = "0"
                End If
                If varCalValue < 0 Then
                    varCalValue = Math.Abs(CDbl(varCalValue))
                    txtPerCntAmtEdtble.Text = varCalValue
                End If
                ' '0', the session decimal separator and '01' together spell 0.01 for the current
                ' culture, so CDbl parses it there. For example, 25 percent of a contract of 10000
                ' gives 25 x 0.01 x 10000 = 2500.
                txtAmtEdtble.Text = CDbl(varCalValue) * CDbl(("0" & Session("currencyDecimalSeparator") & "01")) * txtContractAmt.Text
            Case "BSDRETAINERAPPLIEDPERC"
                varCalValue = txtPerRetAmtEdtble.Text.Trim() & ""
                If (varCalValue = "") Then
                    varCalValue = "0"
                    txtPerRetAmtEdtble.Text = "0"
                End If
                If varCalValue < 0 Then
                    varCalValue = Math.Abs(CDbl(varCalValue))
                    txtPerRetAmtEdtble.Text = varCalValue
                End If
                ' Uses the same form for the retainer: 20 percent of a 1500 retainer gives 300.
                txtRetEdtble.Text = CDbl(varCalValue) * CDbl(("0" & Session("currencyDecimalSeparator") & "01")) * txtRetAmt.Text
        End Select

        ' With amount 2500 and retainer applied 300, net becomes 2200. If either box is not
        ' numeric, net keeps its previous value.
        Try
            txtNetBilEdble.Text = CDbl(txtAmtEdtble.Text) - CDbl(txtRetEdtble.Text)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same steps as lnkSave_Click, for the image button.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        ff_CalculateValues("BSDAMOUNT")
        ff_CalculateValues("BSDRETAINER")
        If txtNetBilEdble.Text = "" Or txtNetBilEdble.Text = "0" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), _
            "Alert Message", "<script language=Javascript> alert('Please enter amount first'); </script>")
            Exit Sub
        ElseIf txtProj.Text = String.Empty Or txtProj.Text = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), _
              "Alert Message", "<script language=Javascript> alert('Please Select the project first'); </script>")
            Exit Sub
        Else
            If fp_SaveRecord() Then
                fp_NewEL()
            End If
            ff_SummaryTotals()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected row, renumbers the rest and rebinds. fp_AfterRecordDelete already
    ''' binds, so the final call loads the grid once more.
    ''' </summary>
    Protected Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        ff_DeleteRecord()
        fp_AfterRecordDelete()
        ff_Bindgrid()
    End Sub
    ''' <summary>
    ''' Reloads the project's rows in bill-number order and rewrites BSDBillNum as 1, 2, 3 and so
    ''' on, closing the gap a delete leaves: bills 1, 2, 3, 4 with 2 removed become 1, 2, 3. Each
    ''' row is found by the GUID in cell 14 of the grid item with the same index.
    ''' </summary>
    Private Sub fp_AfterRecordDelete()
        Try
            Dim ds As Data.DataTable = New DataTable
            ' *** Refresh the Grid
            Dim ls_str As String = "SELECT BSDAmount, BSDBillNum, BSDBillSchedAmtPerc, " & _
            "BSDCounter, BSDDate, BSDInclExp, BSDInclExtra, BSDNotes, BSDPercent, BSDRetainerAppliedAmt, " & _
            "BSDRetainerAppliedPerc, BSDStatus, BSShowNotesonInv, calc_BSDNetBill, " & _
            "LastUpdated, ProjectID, TransactionID, TransNumOld FROM BillingScheduleDetail where projectID= '" & txtProj.Text.Replace("'", "''") & _
            "' order by BSDBillNum"
            ds = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_str)

            gridBS.DataSource = ds
            gridBS.DataBind()
            Dim iLoopValue As Integer
            For iLoopValue = 0 To ds.Rows.Count - 1
                Dim ls_UpdtCmd As String
                ' Here the provider test is for 'JET', which gets a quoted brace GUID; every other
                ' provider gets the GUID without braces. New Guid first puts the cell text into
                ' standard form.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    ls_UpdtCmd = "Update BillingScheduleDetail Set BSDBillNum = " & iLoopValue + 1 & " where BSDCounter = '{" & New Guid(gridBS.Items(iLoopValue).Cells(14).Text.Trim()).ToString() & "}'"
                Else
                    ls_UpdtCmd = "Update BillingScheduleDetail Set BSDBillNum = " & iLoopValue + 1 & " where BSDCounter = '" & New Guid(gridBS.Items(iLoopValue).Cells(14).Text.Trim()).ToString() & "'"
                End If
                Dim cmd_UpdtBillingSchd As New OleDbCommand
                cmd_UpdtBillingSchd = New OleDbCommand(ls_UpdtCmd, Session("cnGlobal"))
                ' Each update runs on its own. An error stops the loop, leaving later rows with
                ' their old numbers, and is passed to gp_ExceptionHandler.
                cmd_UpdtBillingSchd.ExecuteNonQuery()
            Next

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the row whose GUID is in cell 14 of the selected grid item, so a selection is
    ''' needed; the Delete buttons stay off until gridBS_SelectedIndexChanged turns them on. The
    ''' GUID is wrapped per provider: a quoted brace string for SQL, a {guid {...}} literal
    ''' otherwise. The panel is then reset and the delete logged.
    ''' </summary>
    Private Sub ff_DeleteRecord()
        Dim strCounter As String = New Guid(gridBS.SelectedItem.Cells(14).Text.Trim()).ToString()
        Dim strDelCmd As String
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            strDelCmd = "DELETE FROM BillingScheduleDetail WHERE BSDCounter ='{" & strCounter & "}'"
        Else
            strDelCmd = "DELETE FROM BillingScheduleDetail WHERE BSDCounter ={guid {" & strCounter & "}}"
        End If
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strDelCmd)
        fp_NewEL()
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Billing Schedule", "Delete", txtProj.Text)
    End Sub
    Protected Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        ff_DeleteRecord()
        fp_AfterRecordDelete()
        ff_Bindgrid()
    End Sub
    ''' <summary>
    ''' Adds up amount, percent, retainer applied, retainer percent and net bill from the displayed
    ''' grid cells, converting each cell's text to Double as it goes; amounts 1000 and 2500 give
    ''' 3500. An empty grid gives 0 in every total.
    ''' </summary>
    Private Sub ff_SummaryTotals()
        Dim i As Integer
        Dim Sumamt, sumPercent, sumRetAmt, sumRetPer, sumNetBill As Double

        For i = 0 To gridBS.Items.Count - 1
            Sumamt = Sumamt + gridBS.Items(i).Cells(3).Text
            sumPercent = sumPercent + gridBS.Items(i).Cells(8).Text
            sumRetAmt = sumRetAmt + gridBS.Items(i).Cells(4).Text
            sumRetPer = sumRetPer + gridBS.Items(i).Cells(9).Text
            sumNetBill = sumNetBill + gridBS.Items(i).Cells(5).Text
        Next i
        txtSumryBillAmount.Text = Sumamt
        txtSumryAmtPercnt.Text = sumPercent
        txtSumRetAmt.Text = sumRetAmt
        txtSumRetPer.Text = sumRetPer
        txtSumNetAmt.Text = sumNetBill
    End Sub
    Protected Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        ff_UpdateRecords()
    End Sub
    ''' <summary>
    ''' Recomputes the linked fields, then rewrites every editable column of the selected row, found
    ''' by the GUID in cell 14. The bill number comes from txtBill, so the user can renumber a row.
    ''' The date changes only when one is picked; otherwise the stored date stays. Logging and the
    ''' panel reset follow the Try whether or not the update succeeded.
    ''' </summary>
    Private Sub ff_UpdateRecords()
        ff_CalculateValues("BSDAMOUNT")
        ff_CalculateValues("BSDRETAINER")
        Try
            Dim upCmd As String
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                Dim ls_DateOnForm As String = "'" & ff_DateOnFormText() & "'"
                Dim cu_date As String = "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"

                upCmd = "UPDATE BillingScheduleDetail SET BSDAmount =" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text) & _
                ", "

                ' CLng needs a whole number in txtBill. Other text throws, and the error goes to
                ' the Catch.
                upCmd = upCmd & "BSDBillNum = " & CLng(txtBill.Text) & ", BSDPercent = " & gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text) & _
                ", "
                upCmd = upCmd & IIf(ls_DateOnForm = "'MM/DD/YYYY'", "", "BSDDate =" & ls_DateOnForm & ", ")
                upCmd = upCmd & "BSDInclExp =" & CInt(chkExp.Checked) & ", BSDInclExtra =" & CInt(chkExt.Checked) & _
             " , BSDNotes ='" & gf_CleanString(txtBSNotesEdtble.Text.Trim()) & "', "

                upCmd = upCmd & "BSDRetainerAppliedAmt =" & gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim()) & ", BSDRetainerAppliedPerc =" & gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim()) & _
                ", BSShowNotesonInv = " & CInt(ChkShwNotes.Checked()) & ","

                upCmd = upCmd & " calc_BSDNetBill = " & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", LastUpdated = " & cu_date & ", ProjectID = '" & txtProj.Text.Trim.Replace("'", "''") & "'"
                ' The SQL branch matches the row by its GUID as a quoted brace string.
                upCmd = upCmd & "  WHERE (BSDCounter = '{" & New Guid(gridBS.SelectedItem.Cells(14).Text.Trim()).ToString() & "}')"

            Else
                Dim ls_DateOnForm As String = "#" & ff_DateOnFormText() & "#"
                Dim cu_date As String = "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"

                upCmd = "UPDATE BillingScheduleDetail SET BSDAmount =" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text) & _
                ", "
                upCmd = upCmd & "BSDBillNum = " & CLng(txtBill.Text) & ", BSDPercent = " & gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text) & ", "
                upCmd = upCmd & IIf(ls_DateOnForm = "#MM/DD/YYYY#", "", "BSDDate =" & ls_DateOnForm & ", ")
                upCmd = upCmd & "BSDInclExp =" & CInt(chkExp.Checked) & ", BSDInclExtra =" & CInt(chkExt.Checked) & _
                " , BSDNotes ='" & gf_CleanString(txtBSNotesEdtble.Text.Trim()) & "', "

                upCmd = upCmd & "BSDRetainerAppliedAmt =" & gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim()) & ", BSDRetainerAppliedPerc =" & gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim()) & _
                ", BSShowNotesonInv = " & CInt(ChkShwNotes.Checked()) & ","

                upCmd = upCmd & " calc_BSDNetBill = " & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", LastUpdated = " & cu_date & ", ProjectID = '" & txtProj.Text.Trim.Replace("'", "''") & "'"
                ' The other provider's branch matches the row with a {guid {...}} literal.
                upCmd = upCmd & "  WHERE (BSDCounter = {guid {" & New Guid(gridBS.SelectedItem.Cells(14).Text.Trim()).ToString() & "}})"
            End If

            Dim cmd_UpdtBillingSchd As New OleDbCommand
            cmd_UpdtBillingSchd = New OleDbCommand(upCmd, Session("cnGlobal"))
            cmd_UpdtBillingSchd.ExecuteNonQuery()
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            ff_Bindgrid()
        End Try
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Billing Schedule", "Modify", txtProj.Text)
        fp_NewEL()
    End Sub
    Protected Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        ff_UpdateRecords()
    End Sub
    ''' <summary>
    ''' Reloads the grid from the database and clears the edit panel.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click, lnkRefresh.Click
        ff_Bindgrid()
        fp_NewEL()
    End Sub
    ''' <summary>
    ''' Stores the path the filter page returns to, then leaves this page.
    ''' </summary>
    Protected Sub lnkProjFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkProjFilter.Click
        Session("ReturnURL") = "Billing/BillingSchedule.aspx"
        Response.Redirect("../FilterPageProjectBI.aspx")
    End Sub
    ''' <summary>
    ''' Asks the browser to run LogoutNavigator. Both close controls register under the same script
    ''' key, so the block is added once per response.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), _
            "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), _
            "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Sorts by the clicked column: a second click on the same column flips between ascending and
    ''' descending, and a new column starts ascending. Field and order are kept in session, so they
    ''' carry across postbacks. Other reloads go through ff_Bindgrid, which always orders by bill
    ''' number, so the chosen sort lasts only until the next save, update or refresh.
    ''' </summary>
    Protected Sub gridBS_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridBS.SortCommand
        Try
            Dim ds As Data.DataTable = New DataTable
            ' *** Set the sort order
            Dim ls_SortOrderNew As String
            If Session("LastSortField_BS") = e.SortExpression.ToString Then
                ' *** If the sort order is the same reverse the sort order
                If Session("LastSortOrder_BS") = "ASC" Then
                    ls_SortOrderNew = e.SortExpression.ToString & " DESC"
                    Session("LastSortOrder_BS") = "DESC"
                Else
                    ls_SortOrderNew = e.SortExpression.ToString & " ASC"
                    Session("LastSortOrder_BS") = "ASC"
                End If
            Else
                ls_SortOrderNew = e.SortExpression.ToString & " ASC"
                Session("LastSortOrder_BS") = "ASC"
            End If
            ' *** Get the column to sort
            Session("LastSortField_BS") = e.SortExpression.ToString
            ' *** Refresh the Grid
            Dim ls_str As String = "SELECT BSDAmount, BSDBillNum, BSDBillSchedAmtPerc, " & _
             "BSDCounter, BSDDate, BSDInclExp, BSDInclExtra, BSDNotes, BSDPercent, BSDRetainerAppliedAmt, " & _
             "BSDRetainerAppliedPerc, BSDStatus, BSShowNotesonInv, calc_BSDNetBill, " & _
             "LastUpdated, ProjectID, TransactionID, TransNumOld FROM BillingScheduleDetail where projectID= '" & txtProj.Text.Replace("'", "''") & "'"
            ' The sort expression goes straight into ORDER BY, so it must be a column name from
            ' the grid's sort settings.
            ls_str = ls_str & " ORDER BY " & ls_SortOrderNew
            ds = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_str)

            gridBS.DataSource = ds
            gridBS.DataBind()
            ff_SummaryTotals()
        Catch ex As Exception
        End Try
        ' Colouring runs after the Try, so it applies even if the sorted query failed.
        fp_SetGridRowColor()
    End Sub
    ''' <summary>
    ''' Rebuilds the session project list with or without filters. PreRender then writes the
    ''' matching flts value into the popup link.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_FloodProjectDropDownCombos()
    End Sub
    ''' <summary>
    ''' Both print controls open the same 'Billing Schedule' report through gp_OpenReport with the
    ''' same arguments.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Billing Schedule", Session, Page, True, False)
    End Sub
    Protected Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Billing Schedule", Session, Page, True, False)
    End Sub
End Class
