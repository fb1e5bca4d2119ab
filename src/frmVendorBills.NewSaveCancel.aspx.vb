' Loads the vendor and project pick lists into session, switches the vendor bill page between
' browsing and new-bill modes, picks the next free bill number and saves line items. A save runs
' in a fixed order: header checks, writing the bill header through fp_AddinVendorBillTable, the
' closed-bill and closing-date checks, then deleting the selected line's old time or expense row
' before adding its replacement. Button states follow the session permission flags
' giVB_AllowAddNew, giVB_AllowDelete and giVB_AllowUpdate. The selected grid line is tracked by
' the ls_GridGuid session value, which fp_ClickNew clears so that the next save adds a line
' instead of replacing one.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing.Color
Imports System.Web.UI.WebControls
#End Region

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds two lookup tables, subcontractor employees and projects, and stores them in session
    ''' as VendorBillsVendor and VendorBillsProject. Each row has one ID column that joins the
    ''' fields with " |. ". If an exception is raised, any table not yet built keeps its earlier
    ''' session value.
    ''' </summary>
    Private Sub fp_FillList()
        Dim SqlStmt As String
        Dim dtLookUp As DataTable
        Try
            ' The SQL provider joins text with + and wraps nullable columns in coalesce. Other
            ' providers use the & operator.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                SqlStmt = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                SqlStmt = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If
            SqlStmt = SqlStmt & " FROM Employee WHERE ( IsSub = -1 AND (Status IS NULL OR Status='Active')) "

            'REM ***  Vendor Filters ***
            Dim ls_Filters As String
            ' The per-user EMP_FILTERS setting is a comma list of employee IDs. A trailing comma
            ' is dropped before the list is quoted.
            ls_Filters = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If ls_Filters.EndsWith(",") Then
                ls_Filters = ls_Filters.Substring(0, ls_Filters.Length - 1)
            End If
            ' The saved filter narrows the list only while chkFilters is checked. A list that
            ' quotes down to nothing adds no IN clause.
            If chkFilters.Checked = True Then
                ls_Filters = ff_QuoteIdList(ls_Filters)
                If ls_Filters <> "" Then
                    SqlStmt = SqlStmt & " AND EmployeeID IN (" & ls_Filters & ") "
                End If
            End If
            SqlStmt = SqlStmt & " ORDER BY EmployeeID;"
            dtLookUp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SqlStmt, 1, 10, Session("MaximumRecords"), True)
            Session("VendorBillsVendor") = dtLookUp
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                SqlStmt = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') AS ID FROM Project "
            Else
                SqlStmt = "SELECT ProjectID & "" |. ""  & ProjectName AS ID FROM Project "
            End If

            ' Projects are limited to those linked to the user in EmployeeControl with ControlType
            ' 1. The limit is skipped when giVB_SkipEmployeeControl is set, when security is off,
            ' or for the SUPERVISOR user.
            If (Session("giVB_SkipEmployeeControl") = False) And (Session("gb_SecurityOn") = True) And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                SqlStmt += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                SqlStmt = SqlStmt & " ON Project.ProjectID = EC.ControlID "
            End If
            SqlStmt = SqlStmt & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

            'REM *** Project Filter ***
            Dim ls_Projects As String
            ' PROJ_FILTERS follows the same trailing-comma and checkbox rules as the employee
            ' filter above.
            ls_Projects = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))

            If ls_Projects.EndsWith(",") Then
                ls_Projects = ls_Projects.Substring(0, ls_Projects.Length - 1)
            End If
            If chkFilters.Checked = True Then
                ls_Projects = ff_QuoteIdList(ls_Projects)
                If ls_Projects <> "" Then
                    SqlStmt = SqlStmt & "AND ProjectID IN(" & ls_Projects & ") "
                End If
            End If
            SqlStmt = SqlStmt & "  ORDER BY ProjectID;"
            dtLookUp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SqlStmt, 1, 10, Session("MaximumRecords"), True)
            Session("VendorBillsProject") = dtLookUp
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Turns a comma list into SQL string literals. Items already wrapped in single or double
    ''' quotes are unwrapped and their doubled quotes undone, then each item is re-quoted with
    ''' embedded apostrophes doubled. Blank items are dropped, so an empty input returns "". For
    ''' example, A1, 'B''2', "C" becomes 'A1','B''2','C'.
    ''' </summary>
    Private Function ff_QuoteIdList(ByVal ls_List As String) As String
        Dim ls_Items As New System.Collections.Generic.List(Of String)
        For Each ls_Item As String In ls_List.Split(","c)
            Dim ls_Value As String = ls_Item.Trim()
            If ls_Value.Length >= 2 AndAlso ls_Value.StartsWith("'") AndAlso ls_Value.EndsWith("'") Then
                ls_Value = ls_Value.Substring(1, ls_Value.Length - 2).Replace("''", "'")
            ElseIf ls_Value.Length >= 2 AndAlso ls_Value.StartsWith("""") AndAlso ls_Value.EndsWith("""") Then
                ls_Value = ls_Value.Substring(1, ls_Value.Length - 2).Replace("""""", """")
            End If
            If ls_Value <> "" Then
                ls_Items.Add("'" & ls_Value.Replace("'", "''") & "'")
            End If
        Next
        Return String.Join(",", ls_Items.ToArray())
    End Function

    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        MaintainScrollPositionOnPostBack = False
        ' ASP.NET emits only the first block registered under a given type and key in a request.
        ' The key "Alert Message" is shared by every alert on this page.
        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Returns the toolbar to browse state. Delete and Cancel are disabled, Save is enabled, and
    ''' New depends on giVB_AllowAddNew.
    ''' </summary>
    Public Sub fp_CancelVB()
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        lnkSave.Enabled = True
        cmdSave.Enabled = True
    End Sub
    Protected Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        Dim ls_VBid As String
        fp_CancelVB()
        fp_ClearControls()
        ' Without an ORDER BY, the bill shown is whichever VendorBill row the database returns
        ' first. Its number then drives the details, the ID lookup and the grid refill.
        txtBillNo.Text = gf_ExecuteQueryScalar("select top 1 BillNumber from VendorBill ", Session("cnGlobal")).ToString
        Call fp_VBDetails(txtBillNo.Text)
        ls_VBid = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal"))
        fp_fillGrid(ls_VBid)
        ViewVendorBillLink.Text = "Create New Bill"
        ' Turns the bill-number box back into a search box that suggests matches as the user
        ' types. The vendor is locked so it cannot be edited while browsing.
        txtBillNo.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsID',true)")
        txtBillNo.Attributes.Add("autocomplete", "off")
        txtBillNo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtBillNo')")
        txtVendorID.Enabled = False
    End Sub
    ''' <summary>
    ''' Unlike the image button, the link only resets the toolbar and clears the controls. It does
    ''' not reload a bill or restore the search behaviour.
    ''' </summary>
    Protected Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_CancelVB()
        fp_ClearControls()
    End Sub
    ''' <summary>
    ''' Puts the form into new-bill mode. It assigns the next free bill number and sets the bill and
    ''' due dates to today. Clearing the grid selection and both GUID session values means the
    ''' delete step in fp_SaveChanges matches no row, so the next save adds a line rather than
    ''' replacing one.
    ''' </summary>
    Private Sub fp_ClickNew()
        txtVendorID.Enabled = True
        imgListVendorID.Visible = True
        cmdSave.Enabled = True
        lnkSave.Enabled = True
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        lnkNew.Enabled = False
        cmdNew.Enabled = False
        cmdPrint.Enabled = False
        lnkPrint.Enabled = False
        txtBillNo.Text = ff_getVBNum()
        ddday.SelectedValue = Today.Day
        ddMonth.SelectedValue = Today.Month
        ddYear.SelectedValue = Today.Year
        ddDueDay.SelectedValue = Today.Day
        ddDuemonth.SelectedValue = Today.Month
        ddDueYear.SelectedValue = Today.Year
        lnklistProjJournal.Enabled = False
        gridVendorBills.SelectedIndex = -1
        Session("ls_GridGuid") = Nothing
        Session("ls_GridVBGuid") = Nothing
    End Sub
    Protected Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_ClearControls()
        fp_ClickNew()
        ' The search handlers are removed so that the bill number, which can now be typed, is not
        ' treated as a lookup.
        txtBillNo.Attributes.Remove("onkeyup")
        txtBillNo.Attributes.Remove("autocomplete")
        txtBillNo.Attributes.Remove("onblur")
        txtVendorID.Enabled = True
        imgListVendorID.Visible = True
        fp_isAddNewMode("E")
        ' fp_ClickNew disables New. It is re-enabled here according to the add permission.
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
    End Sub
    Protected Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_ClearControls()
        fp_ClickNew()
        txtBillNo.Attributes.Remove("onkeyup")
        txtBillNo.Attributes.Remove("autocomplete")
        txtBillNo.Attributes.Remove("onblur")
        txtVendorID.Enabled = True
        imgListVendorID.Visible = True
        fp_isAddNewMode("E")
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
    End Sub
    ''' <summary>
    ''' Reads VB_LASTVBNUM, adds one, then steps upward until no VendorBill row has that number. For
    ''' example, a stored 1005 with bills 1006 and 1007 already present yields 1008. A value that
    ''' fails to convert restarts the count at 10000. Any error returns "".
    ''' </summary>
    Private Function ff_getVBNum() As String

        Dim ll_settingValue As Object
        Dim ls_SQLString As String
        Dim ll_count As Object
        Try
            ll_settingValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", "1000", False, "")
            ' When the setting is empty, 1000 is written back as the last number and 1001 is used.
            If ll_settingValue Is String.Empty Then
                ll_settingValue = 1000
                gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", ll_settingValue, False, "")
                ll_settingValue = ll_settingValue + 1
            Else
                Try
                    ll_settingValue = Replace(ll_settingValue, "-", ".")
                    ll_settingValue = CInt(ll_settingValue) + 1
                Catch ex As Exception
                    ll_settingValue = 10000
                End Try
            End If

            While True
                ls_SQLString = "SELECT COUNT(*) FROM VendorBill WHERE BillNumber='" & ll_settingValue.ToString & "'"
                ll_count = gf_ExecuteQueryScalar(ls_SQLString, Session("cnGlobal"))
                ' An empty or zero count means the number is free.
                If (ll_count.ToString = "" Or ll_count.ToString = "0") Then
                    Exit While
                End If
                ll_settingValue = CInt(ll_settingValue) + 1
            End While

            ff_getVBNum = ll_settingValue
        Catch ex As Exception
            ff_getVBNum = ""
        End Try


    End Function

    ''' <summary>
    ''' Set to True only when fp_SaveChanges runs through to its end. cmdSave_Click uses it to
    ''' decide whether to clear the line-item area.
    ''' </summary>
    Private mb_LineSaved As Boolean = False

    Private Sub fp_SaveChanges()
        Dim ls_DeleteStmt As String = String.Empty
        Dim ls_Msg As String = String.Empty
        mb_LineSaved = False
        ' The vendor and bill number are required before the header is written.
        If (txtVendorID.Text = "" Or txtBillNo.Text = "") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Please Enter Vendor Id and Bill No '); </script>")
            Exit Sub
        End If
        fp_AddinVendorBillTable()  ' CALL Function to ADD in VB Table
        ' blnIsClosed is read after fp_AddinVendorBillTable. A closed bill stops the save before
        ' any line-item work.
        If blnIsClosed = True Then 'IF Bill has been Closed EXIT
            Exit Sub
        End If

        If txtProj.Text = "" Or txtActivity.Text = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Please Enter Project Id and Activity Id for New Line Item'); </script>")
            Exit Sub
        End If

        If gridVendorBills.SelectedIndex <> -1 Then
            ' Column 16 of the selected grid row holds the line date. A line dated on or before
            ' the closing date cannot be replaced.
            If CDate(gridVendorBills.SelectedItem.Cells(16).Text.Trim) <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Cannot Update! ,Line item date cannot be older than the closing date.'); </script>")
                Exit Sub
            End If
        End If
        ' When checked, the selected line's old ExpenseLog row is deleted if it was not a service
        ' line, and fp_AddNew2TE is called. When unchecked, the old TimeEntry row of a service
        ' line is deleted and fp_AddNew2EL is called. The delete followed by the add replaces an
        ' edited line.
        If chkdServiceOrExp.Checked = True Then     '  Expense Log
            If Session("fs_isService") = "False" Then
                Try
                    If Session("ls_GridGuid") Is Nothing Then
                        Session("ls_GridGuid") = ""
                    End If
                    ' Without update permission the save ends before anything is deleted. On this
                    ' branch the check runs only when fs_isService is "False".
                    If Session("giVB_AllowUpdate") = False Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have  permissions to Update Record, Please contact your System Administrator.'); </script>")
                        Exit Sub
                    Else
                        If Session("gs_DataProvider") = "JET" Then
                            ' JET stores the GUID key in braces, so the braces are added to the
                            ' literal. Other providers compare the bare value.
                            ls_DeleteStmt = "Delete from ExpenseLog where ELID='{" & Replace(Session("ls_GridGuid").ToString, "'", "''") & "}'"
                        Else
                            ls_DeleteStmt = "Delete from ExpenseLog where ELID='" & Replace(Session("ls_GridGuid").ToString, "'", "''") & "'"
                        End If
                        ls_Msg = gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), ls_DeleteStmt)
                        ' A non-empty message from gf_ExecuteQuery clears ls_GridVBGuid.
                        If ls_Msg <> "" Then
                            Session("ls_GridVBGuid") = ""
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            fp_AddNew2TE()
        Else
            If Session("fs_isService") = "True" Then
                Try
                    If Session("ls_GridGuid") Is Nothing Then
                        Session("ls_GridGuid") = ""
                    End If
                    If Session("giVB_AllowUpdate") = False Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have  permissions to Update Record, Please contact your System Administrator.'); </script>")
                        Exit Sub
                    End If
                    If Session("gs_DataProvider") = "JET" Then
                        ls_DeleteStmt = "Delete from TimeEntry where TEID='{" & Replace(Session("ls_GridGuid").ToString, "'", "''") & "}'"
                    Else
                        ls_DeleteStmt = "Delete from TimeEntry where TEID='" & Replace(Session("ls_GridGuid").ToString, "'", "''") & "'"
                    End If

                    ls_Msg = gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), ls_DeleteStmt)
                    If ls_Msg <> "" Then
                        Session("ls_GridVBGuid") = ""
                    End If
                Catch ex As Exception
                End Try
            End If
            fp_AddNew2EL()
        End If
        mb_LineSaved = True
        WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor Bills", "New", txtVendorID.Text)
    End Sub
    ''' <summary>
    ''' Whether or not the line saved, the New and Delete buttons are reset from the permission
    ''' flags. The grid is then refilled by looking up the VendorBillID for the current bill number.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim ls_VBid As String
        fp_SaveChanges()  ' Function to Save
        If mb_LineSaved Then
            fp_ClearLineItem()  ' CLears the Linr Item Area
        End If
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        cmdDelete.Enabled = Session("giVB_AllowDelete")
        lnkDelete.Enabled = Session("giVB_AllowDelete")
        ls_VBid = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal"))
        fp_fillGrid(ls_VBid)
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Delegates to the image-button handler. That handler does not read sender or e, so
        ' Nothing is passed for both.
        cmdSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Counts bills with the given number and shows an alert when one exists. OleDb binds ? by
    ''' position, so the parameter name has no effect, and a Nothing argument is sent as "". If an
    ''' exception is raised, the function returns False.
    ''' </summary>
    Private Function ff_IsDuplicateVBID(ByVal NewEmpID As String) As Boolean
        Dim SqlString As String
        Dim myCmd1 As OleDbCommand
        SqlString = "SELECT Count(*) FROM VendorBill where BillNumber=?;"
        myCmd1 = New OleDbCommand(SqlString, Session("cnGlobal"))
        myCmd1.Parameters.AddWithValue("@BillNumber", If(NewEmpID, ""))
        Try
            If myCmd1.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Bill ID. Bill ID must be a unique value.'); </script>")
                ff_IsDuplicateVBID = True
            Else
                ff_IsDuplicateVBID = False
            End If
        Catch ex As Exception
        Finally
            myCmd1.Dispose()
            myCmd1 = Nothing
            SqlString = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the bill-date fragment for a SQL statement and also stores it in ls_VBdate. If any
    ''' dropdown still shows its placeholder (MM, DD or YYYY), the result is " NULL". Otherwise JET
    ''' gets " #date#, " and other providers get "'date',". Here the date is rendered as text by
    ''' CDate under the current culture.
    ''' </summary>
    Private Function VBill_Date() As String
        If ddMonth.SelectedValue = "MM" Or ddday.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY" Then
            ls_VBdate = " NULL"
        Else
            ls_VBdate = gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_VBdate = " #" & CDate(ls_VBdate) & "#, "
            Else
                ls_VBdate = "'" & CDate(ls_VBdate) & "',"
            End If
        End If
        Return ls_VBdate
    End Function

#Region " Controls "

#End Region
End Class
