Imports System.Data.OleDb

Partial Public Class Vendor_Vendor
    Inherits System.Web.UI.Page

    ''' <summary>The text boxes of the vendor form, by the Employee column each one shows.</summary>
    Private Function ff_VendorTextFields() As Dictionary(Of String, TextBox)
        ' Keys are Employee column names. Clearing the form and loading a vendor both walk this
        ' map, while the update method lists its columns separately.
        Return New Dictionary(Of String, TextBox) From {
            {"EmpSSN", txtEmpSS}, {"EmpFName", txtEmpFName}, {"EmpMI", txtEmpMI}, {"EmpLName", txtEmpLName},
            {"EmpCompany", txtCompany}, {"EmpTitle", txtEmpTitle}, {"EmpStreet", txtEmpStreet}, {"EmpStreet2", txtEmpstreet2},
            {"EmpCity", txtEmpCity}, {"EmpState", txtEmpState}, {"EmpZip", txtEmpZip}, {"EmpCountry", txtEmpCountry},
            {"EmpHPhone", txtEmpPhone}, {"MobileNumber", txtMobNo}, {"EmpExtension", txtEmpExt}, {"EmpHFax", txtEmpFax},
            {"EmpEmail", txtEmpEmail}, {"EmpOther1", txtEmpOther1}, {"EmpOther2", txtEmpOther2}, {"EmpOther3", txtEmpOther3},
            {"EmpOther4", txtEmpOther4}, {"EmpOther5", txtEmpOther5}, {"EmpManager", txtMangr}, {"EmpBillRate", txtEmpBR},
            {"EmpOTBillRate", txtEmpBROT}, {"EmpCostRate", txtEmpCR}, {"EmpOTCostRate", txtEmpCROT}, {"OverheadFactor", txtOverHeadMult},
            {"EmpContact", txtEmpDetFName}, {"EmpContactRelation", txtEmpRelation}, {"EmpContactPhone", txtEmpPh},
            {"EmpReminderMessage", txtEmpRemindMess}}
    End Function

    ''' <summary>Shows a date in its month, day and year lists; no date shows MM, DD and YYYY.</summary>
    Private Sub fp_SetDateLists(ByVal ddMonth As DropDownList, ByVal ddDay As DropDownList, ByVal ddYear As DropDownList, ByVal pDate As Object)
        ' Null or DBNull shows the placeholders. When the form is saved, these become NULL for the
        ' release and reminder dates and today for the hire date.
        If IsDBNull(pDate) OrElse pDate Is Nothing Then
            ddMonth.SelectedValue = "MM" : ddDay.SelectedValue = "DD" : ddYear.SelectedValue = "YYYY"
        Else
            ' Month and day are set by value, so those lists need items whose values are the plain
            ' numbers such as "3"; DropDownList throws for a value it lacks. The year goes through
            ' gf_HandleMissingComboItem instead.
            ddMonth.SelectedValue = CDate(pDate).Month : ddDay.SelectedValue = CDate(pDate).Day
            gf_HandleMissingComboItem(ddYear, CDate(pDate).Year.ToString)
        End If
    End Sub

    ''' <summary>Empties the form for a new vendor.</summary>
    Private Sub fp_ClickNew()
        For Each lo_Box As TextBox In ff_VendorTextFields().Values
            lo_Box.Text = ""
        Next
        txtEmpID.Text = ""
        txtEmpID.Enabled = True
        ' Rates start at 0 and the overhead factor at 1, matching the fallback the save uses for a
        ' blank factor.
        txtEmpBR.Text = "0" : txtEmpBROT.Text = "0" : txtEmpCR.Text = "0" : txtEmpCROT.Text = "0" : txtOverHeadMult.Text = "1"
        ddEmpName.SelectedIndex = 0 : ddEmpStatus.SelectedValue = "Active" : ddEmpSecurity.SelectedIndex = 0
        ddEmpRole.SelectedIndex = 0 : ddSubmitTo.SelectedIndex = 0
        chkEmpBQUser.Checked = False : chkWebUser.Checked = False : chkEmpDate.Checked = False : chkEmpRemind.Checked = False
        ' A new vendor's hire date shows today; the other three dates show placeholders.
        fp_SetDateLists(ddHireMonth, ddHireDay, ddHireYear, Today)
        fp_SetDateLists(ddReleaseMonth, ddReleaseDay, ddReleaseYear, Nothing)
        fp_SetDateLists(ddRemindMonth, ddRemindDay, ddRemindYear, Nothing)
        fp_SetDateLists(ddNxtRemindMonth, ddNxtRemindDay, ddNxtRemindYear, Nothing)
        ' An empty Session("txtEmpID") makes Delete refuse, and clearing EmpMode ends edit mode.
        Session("txtEmpID") = ""
        Session("EmpMode") = ""
        gridEmp.SelectedIndex = -1
        ' Save follows the add permission; Update, Delete and convert stay off until a vendor is
        ' loaded.
        cmdSave.Enabled = Session("AllowAddNew_Vendor")
        lnkSave.Enabled = Session("AllowAddNew_Vendor")
        cmdCancel.Enabled = True : lnkCancel.Enabled = True
        cmdUpdate.Enabled = False : lnkUpdate.Enabled = False
        cmdDelete.Enabled = False : lnkDelete.Enabled = False
        lnkCovertToEmp.Enabled = False
    End Sub

    ''' <summary>Shows a vendor in the form, ready to update or delete. False when there is no such vendor.</summary>
    Private Function fp_FillVendor(ByVal pVendorID As String) As Boolean
        Dim lo_Table As DataTable
        ' Only rows whose IsSub is -1 are read; the ID is bound by position to the single "?".
        Using lo_Adapter As New OleDbDataAdapter("SELECT * FROM Employee WHERE EmployeeID = ? AND IsSub = -1", CType(Session("cnGlobal"), OleDbConnection))
            lo_Adapter.SelectCommand.Parameters.AddWithValue("?", pVendorID)
            lo_Table = New DataTable
            lo_Adapter.Fill(lo_Table)
        End Using
        ' When no row matches, the method returns False and leaves the form as it was.
        If lo_Table.Rows.Count = 0 Then Return False
        Dim lo_Row As DataRow = lo_Table.Rows(0)
        For Each lo_Field As KeyValuePair(Of String, TextBox) In ff_VendorTextFields()
            ' Appending "" turns a DBNull column into an empty string.
            lo_Field.Value.Text = lo_Row(lo_Field.Key) & ""
        Next
        txtEmpID.Text = lo_Row("EmployeeID") & ""
        txtEmpID.Enabled = False
        gf_HandleMissingComboItem(ddEmpName, lo_Row("EmpSalt") & "")
        ' An empty status shows Active, and empty security shows Default.
        gf_HandleMissingComboItem(ddEmpStatus, If(lo_Row("Status") & "" = "", "Active", lo_Row("Status") & ""))
        gf_HandleMissingComboItem(ddEmpSecurity, If(lo_Row("EmpNSS") & "" = "", "Default", lo_Row("EmpNSS") & ""))
        ' Val of an empty value is 0, and the index is clamped to the last item; for example, a
        ' stored 7 with five items selects index 4.
        ddEmpRole.SelectedIndex = Math.Min(Val(lo_Row("EmpRole") & ""), ddEmpRole.Items.Count - 1)
        ddSubmitTo.SelectedIndex = Math.Min(Val(lo_Row("SubmitTo") & ""), ddSubmitTo.Items.Count - 1)
        ' Any nonzero value checks the box, which matches the -1 the save writes.
        chkEmpBQUser.Checked = Val(lo_Row("BQUser") & "") <> 0
        chkEmpDate.Checked = Val(lo_Row("EmpReminderOnOff") & "") <> 0
        chkEmpRemind.Checked = Val(lo_Row("EmpLoadReminder") & "") <> 0
        ' This WebUsers lookup uses the EmployeeID alone, with single quotes doubled, and checks
        ' the box when it gets a non-empty result.
        chkWebUser.Checked = gf_ExecuteQueryScalar("SELECT EmployeeID FROM WebUsers WHERE EmployeeID = '" & pVendorID.Replace("'", "''") & "'", Session("cnGlobal")) <> ""
        fp_SetDateLists(ddHireMonth, ddHireDay, ddHireYear, lo_Row("EmpDateHired"))
        fp_SetDateLists(ddReleaseMonth, ddReleaseDay, ddReleaseYear, lo_Row("EmpDateReleased"))
        fp_SetDateLists(ddRemindMonth, ddRemindDay, ddRemindYear, lo_Row("EmpReminderDate"))
        fp_SetDateLists(ddNxtRemindMonth, ddNxtRemindDay, ddNxtRemindYear, lo_Row("EmpNextImpDate"))
        Session("txtEmpID") = txtEmpID.Text
        ' The vendor history window shows this vendor's bills and purchase orders.
        Session("VendorID") = txtEmpID.Text
        ' Edit mode tells the rest of the page that the loaded vendor exists.
        Session("EmpMode") = "Edit"
        cmdSave.Enabled = False : lnkSave.Enabled = False
        cmdCancel.Enabled = True : lnkCancel.Enabled = True
        ' Update and Delete follow the vendor permissions read into session.
        cmdUpdate.Enabled = Session("AllowUpdate_Vendor") : lnkUpdate.Enabled = Session("AllowUpdate_Vendor")
        cmdDelete.Enabled = Session("AllowDelete_Vendor") : lnkDelete.Enabled = Session("AllowDelete_Vendor")
        lnkCovertToEmp.Enabled = True
        Return True
    End Function

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") must equal the current session ID; otherwise the page writes an expiry
        ' message and Response.End stops the request.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        ' fs_MaxRecords is re-read on every request, including postbacks.
        fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        ' On first load, security and settings are read before fp_ImplementVendorSecurity applies
        ' them, and the lists are filled before the grid's first page is shown.
        If Not IsPostBack Then
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_GetEmployeeSecurity(Session("gs_UserID").ToString)
            fp_GetEmployeeSettings()
            fp_GetVendorCustomLabel()
            fp_ImplementVendorSecurity()
            fp_HideShowControls()
            fp_ControlAttributes()
            fp_FillList()
            fp_PopulateEmpGrid(0)
            ' The history window reads Session("VendorID"), which fp_FillVendor sets.
            lnkProjHistory.Attributes.Add("href", "javascript:var Nwnd= window.open('frmVendorHistory.aspx','VendorHistory','status=0,toolbar=0,width=760,height=560,scrollbars=1,resizable=1');Nwnd.focus();")
        End If
    End Sub

    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNew.Click, lnkNew.Click
        fp_ClickNew()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click, lnkCancel.Click
        ' Cancel is the same as New, followed by fp_HideShowControls.
        fp_ClickNew()
        fp_HideShowControls()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click, lnkDelete.Click
        If Session("txtEmpID") & "" = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Please select a record before deleting it.'); </script>")
            Exit Sub
        End If
        Dim ls_VendorID As String = Session("txtEmpID").ToString
        ' A 0 from gf_DeleteRecord is taken as success; only then are the group and web-user rows
        ' removed, the delete logged and the form and grid reset. Any other result does nothing
        ' further.
        If gf_DeleteRecord(ls_VendorID, "EmployeeID", "Employee", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection)) = 0 Then
            gf_DeleteRecord(ls_VendorID, "EmployeeID", "EmployeeGroupDetail", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
            gf_DeleteRecord(ls_VendorID, "EmployeeID", "WebUsers", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor", "Delete", ls_VendorID & " ")
            fp_ClickNew()
            fp_HideShowControls()
            fp_PopulateEmpGrid(0)
        End If
    End Sub

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        ' The trimmed text must match an ID exactly, among rows with IsSub -1.
        If Not fp_FillVendor(txtFind.Text.Trim) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('No vendor was found with this ID.'); </script>")
        End If
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrint.Click, lnkPrint.Click
        ' Hidden3 is reset to "0" before the report opens.
        Hidden3.Value = "0"
        gp_OpenReport("Vendor List", Session, Page, False, False)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click, lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Private Sub gridEmp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEmp.SelectedIndexChanged
        ' The grid's data key for the selected row is the vendor ID passed to the load.
        fp_FillVendor(gridEmp.DataKeys(gridEmp.SelectedIndex).ToString)
    End Sub

    Private Sub gridEmp_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridEmp.PageIndexChanged
        ' The selection is cleared on a page change because the same index would point at a
        ' different row.
        gridEmp.SelectedIndex = -1
        fp_PopulateEmpGrid(e.NewPageIndex)
    End Sub

    ''' <summary>Sorts by the column, reversing the order when it is clicked again, and keeps the order as the user's setting.</summary>
    Private Sub gridEmp_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridEmp.SortCommand
        ' A column sorts DESC only when the current order is exactly "ORDER BY col ASC", and ASC
        ' otherwise. Three clicks on EmpLName give ASC, then DESC, then ASC again.
        Dim ls_Order As String = e.SortExpression & If(Session("fs_EmpOrderBy") = "ORDER BY " & e.SortExpression & " ASC", " DESC", " ASC")
        Session("fs_EmpOrderBy") = "ORDER BY " & ls_Order
        ' The order is saved as a setting for the upper-cased user ID and is also kept in session
        ' for the grid.
        gf_WriteSettings(Session("cnGlobal"), "EMP_GRID_SORTFLD", ls_Order, True, Session("gs_UserID").ToUpper)
        gridEmp.SelectedIndex = -1
        fp_PopulateEmpGrid(0)
    End Sub

    ''' <summary>
    ''' Changing the rows per page returns to the first page with nothing selected.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        gridEmp.SelectedIndex = -1
        fp_PopulateEmpGrid(0)
    End Sub

    Private Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
        ' The setting is stored as "-1" when checked and "0" when unchecked, because CInt(True) is
        ' -1.
        gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_VENDOR", CStr(CInt(chk_Status.Checked)), True, Session("gs_UserID").ToUpper)
        gridEmp.SelectedIndex = -1
        fp_PopulateEmpGrid(0)
    End Sub

End Class
