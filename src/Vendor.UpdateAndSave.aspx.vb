' Edits records in the Employee table for the vendor page and checks its inputs before saving.
' Validation helpers register a browser alert under the shared key "Alert Message" and return
' False so the caller can stop. Click handlers copy the ID textbox into Session("txtEmpID") first,
' because the project check and the vendor-to-employee conversion read the ID back from that
' session value. Every query uses the OleDb connection in Session("cnGlobal"), which nothing here
' opens, so it must already be open. The security routine turns a pipe-delimited permission string
' into Boolean session flags, and the list routine caches a one-column listing in
' Session("VenManagerData").
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Vendor_Vendor
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True only when the ID, first name and last name all hold non-blank text. Otherwise
    ''' it queues the alert and returns False, so the caller can abandon the save.
    ''' </summary>
    Private Function ff_GeneralRequiredFieldsExists() As Boolean
        If Trim(txtEmpID.Text) = "" Or Trim(txtEmpFName.Text) = "" Or Trim(txtEmpLName.Text) = "" Then
            ' RegisterClientScriptBlock ignores a second block with the same type and key, so only
            ' the first "Alert Message" in a request reaches the browser. The ID and names are
            ' trimmed, so a value made only of spaces counts as blank.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Employee ID ,Last Name, First Name are required field and cannot be left blank.'); </script>")
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns True when no Project row carries the ID in Session("txtEmpID"), meaning the record
    ''' may be set to inactive. It returns False with an alert otherwise, so the session value must
    ''' be set before the call.
    ''' </summary>
    Private Function ff_IsEmpAssociatedWithProj() As Boolean
        Dim pv_SQLStr As String = String.Empty
        pv_SQLStr = "SELECT EmployeeID FROM Project WHERE  EmployeeID = ?;"
        Dim OleCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(pv_SQLStr, Session("cnGlobal"))
        ' OleDb binds "?" markers by position, not by name. The order of the AddWithValue calls
        ' must therefore match the order of the markers in the SQL.
        OleCmd.Parameters.AddWithValue("?", Convert.ToString(Session("txtEmpID")))
        ' ExecuteScalar returns Nothing when the query finds no row. In that case no project
        ' references the employee.
        If OleCmd.ExecuteScalar = Nothing Then
            Return True
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Employee ID Associated with Project. Cant be set to Inactive.'); </script>")
            Return False
        End If

    End Function

    ''' <summary>
    ''' Serves both the link and the button. It stores the current ID before updating, then reloads
    ''' the grid at its current page so the edited row shows.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click, cmdUpdate.Click
        Session("txtEmpID") = txtEmpID.Text
        fp_GeneralUpdate()
        fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' Runs the same first two steps as lnkSave_Click1 but has no Handles clause. It also leaves
    ''' the ID textbox and the New controls unchanged.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Session("txtEmpID") = txtEmpID.Text
        fp_SaveRecord()
    End Sub
    ''' <summary>
    ''' Runs its checks in a fixed order: a record is selected, a stored first name exists, a stored
    ''' last name exists, there are no vendor bills and there are no purchase orders. Each failed
    ''' check alerts and exits before any write. The bill and purchase-order checks use the trimmed
    ''' textbox ID, while the name lookups and the writes use Session("txtEmpID"), so both must name
    ''' the same record.
    ''' </summary>
    Protected Sub lnkCovertToEmp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCovertToEmp.Click
        Try
            Dim pv_SQLstr As String = String.Empty
            Dim pv_Name As String
            ' This test does not trim, so an ID made only of spaces gets past it.
            If txtEmpID.Text = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Please select a record before converting it to Employee.'); </script>")
                Exit Sub
            End If
            'fist name
            pv_SQLstr = "SELECT EmpFName FROM Employee WHERE EmployeeID = '" & Convert.ToString(Session("txtEmpID")).Replace("'", "''") & "';"
            ' Single quotes in the ID are doubled before concatenation, so the value stays inside
            ' the SQL string literal. An empty result stops the conversion.
            pv_Name = GeneralProcedures.gf_ExecuteQueryScalar(pv_SQLstr, Session("cnGlobal"))

            If pv_Name = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('First Name and Last Name are required for conversion.'); </script>")
                Exit Sub
            End If
            'last name
            pv_SQLstr = "SELECT EmpLName FROM Employee  WHERE EmployeeID = '" & Convert.ToString(Session("txtEmpID")).Replace("'", "''") & "';"
            pv_Name = GeneralProcedures.gf_ExecuteQueryScalar(pv_SQLstr, Session("cnGlobal"))

            If pv_Name = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('First Name and Last Name are required for conversion.'); </script>")
                Exit Sub
            End If

            'not allow if matched VendorID in VendorBill
            pv_SQLstr = "SELECT VendorID FROM VendorBill  WHERE VendorID = '" & txtEmpID.Text.Trim().Replace("'", "''") & "';"
            pv_Name = GeneralProcedures.gf_ExecuteQueryScalar(pv_SQLstr, Session("cnGlobal"))

            ' Any non-empty VendorID returned, meaning at least one bill exists, blocks the
            ' conversion.
            If Not pv_Name = "" Then
                ' JavaScriptStringEncode escapes the ID, so quotes or backslashes in it cannot end
                ' the alert's string literal early.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim()) & " cannot be converted to Employee because " & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim()) & " has some vendor bills associated.'); </script>")
                Exit Sub
            End If

            'not allow if matched VendorID in PO
            pv_SQLstr = "SELECT VendorID FROM PurchaseOrder  WHERE VendorID = '" & txtEmpID.Text.Trim().Replace("'", "''") & "';"
            pv_Name = GeneralProcedures.gf_ExecuteQueryScalar(pv_SQLstr, Session("cnGlobal"))

            If Not pv_Name = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim()) & " cannot be converted to Employee because " & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim()) & " has some purchase orders associated.'); </script>")
                Exit Sub
            End If

            ' The names written come from the textboxes, not from the stored names just checked.
            ' Clearing IsSub is what marks the record as an employee.
            pv_SQLstr = "Update Employee set IsSub = 0,EmpFName=?,EmpLName=? "

            pv_SQLstr = pv_SQLstr + " WHERE EmployeeID = ?;"

            ' The update, the delete and the group refresh are not wrapped in a transaction here.
            ' If a later step fails, the earlier writes stay applied and the Catch reports the
            ' error.
            Dim cmdSubUpdate As OleDb.OleDbCommand = New OleDb.OleDbCommand(pv_SQLstr, Session("cnGlobal"))
            cmdSubUpdate.Parameters.AddWithValue("?", txtEmpFName.Text)
            cmdSubUpdate.Parameters.AddWithValue("?", txtEmpLName.Text)
            cmdSubUpdate.Parameters.AddWithValue("?", Convert.ToString(Session("txtEmpID")))

            cmdSubUpdate.ExecuteNonQuery()

            'delete employee from subcontractor group
            pv_SQLstr = String.Empty
            ' Removes every group-detail row for the ID, so the record leaves its current groups
            ' before gp_UpdateGroupTables assigns it under "Employee".
            pv_SQLstr = "DELETE FROM EmployeeGroupDetail WHERE EmployeeID = ?"
            cmdSubUpdate = New OleDb.OleDbCommand(pv_SQLstr, Session("cnGlobal"))
            cmdSubUpdate.Parameters.AddWithValue("?", Convert.ToString(Session("txtEmpID")))
            cmdSubUpdate.ExecuteNonQuery()

            'update employee in emp group
            GeneralProcedures.gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("txtEmpID").ToString(), "Employee", Session("gs_DataProvider"), "")

            ' This alert is registered only after the group changes run, so a failed step does
            ' not report success.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Vendor Converted to Employee Sucessfully.'); </script>")

            ' The grid is reloaded only on success, so the converted row shows its new state.
            fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)

        Catch ex As Exception
            ' The exception text is JavaScript-encoded, so any quotes in the message cannot break
            ' the alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Vendor could not be converted to Employee: " & HttpUtility.JavaScriptStringEncode(ex.Message) & "'); </script>")
        End Try

    End Sub
    'to set new buttons enable
    Protected Sub lnkSave_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click, cmdSave.Click
        ' After saving, a non-empty ID locks the ID textbox so the saved key cannot be edited.
        ' Both New controls then take their state from Session("AllowAddNew_Vendor"), and a
        ' missing value converts to False, which disables them.
        Session("txtEmpID") = txtEmpID.Text
        fp_SaveRecord()

        If Not txtEmpID.Text = "" Then
            txtEmpID.Enabled = False
        End If
        cmdNew.Enabled = Session("AllowAddNew_Vendor")
        lnkNew.Enabled = Session("AllowAddNew_Vendor")

    End Sub
    ''' <summary>
    ''' Builds a one-column result named ID for the listing and caches it in session. Any exception
    ''' is swallowed, so after a failure the session keeps whatever table it held before.
    ''' </summary>
    Private Sub fp_FillList()
        'Populate the Employee Listing.

        Try
            Dim pv_EmpSQL As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' SQL Server's + yields NULL if any operand is NULL, so each name part is wrapped
                ' in coalesce. For example, ID E1, last name Smith, a null first name and middle
                ' initial, and title Mgr give "E1 |. Smith |.  |.  |. Mgr". A null EmployeeID
                ' still nulls the whole value.
                pv_EmpSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                ' The non-SQL branch uses the & operator. In Access, & treats Null as an empty
                ' string, so no coalesce is needed there.
                pv_EmpSQL = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"

            End If
            ' Lists only rows whose Status is Active or unset.
            pv_EmpSQL = pv_EmpSQL & " FROM Employee WHERE ( (Status IS NULL OR Status='Active')) "

            Dim pv_Filters As String = GeneralProcedures.gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If pv_Filters.EndsWith(",") Then
                pv_Filters = pv_Filters.Substring(0, pv_Filters.Length - 1)
            End If

            pv_EmpSQL = pv_EmpSQL & " ORDER BY EmployeeID;"


            Dim pv_DataSetEmployee As DataTable = GeneralProcedures.gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), pv_EmpSQL, 1, 10, Session("MaximumRecords"), True)
            Session("VenManagerData") = pv_DataSetEmployee

        Catch ex As Exception

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Sets every permission flag to True first, so with security off, or with slots the string
    ''' does not fill, the user keeps full rights. Only a parsed 0 clears a flag.
    ''' </summary>
    Private Sub fp_GetEmployeeSecurity(ByVal UID As String)

        Dim pv_EmployeModuleSecutiySettings As String

        Dim rl_Count As Short
        Dim pv_value_rl_count As Short

        Dim lv_enabledDisabled(13) As Byte

        Session("AllowToUse_Emp") = True
        Session("AllowUpdate_Emp") = True
        Session("AllowDelete_Emp") = True
        Session("AllowAddNew_Emp") = True
        Session("AllowReadUpdateDeleteAll_Emp") = True
        Session("AllowGroupToUse_Emp") = True
        Session("AllowGroupUpdate_Emp") = True
        Session("AllowGroupDelete_Emp") = True
        Session("AllowReminders_Emp") = True
        Session("AllowReadRate_Emp") = True
        Session("AllowReadUpdate_Emp_whomIManage") = True

        ' Assigning the string "1" to a Byte element converts it to 1. The array has 14 slots,
        ' indexes 0 to 13.
        For rl_Count = 0 To 13
            lv_enabledDisabled(rl_Count) = "1"
        Next
        If Session("gb_SecurityOn") = True Then
            pv_EmployeModuleSecutiySettings = GeneralProcedures.gf_GetSecuritySettings(9, UID, Session("cnGlobal"), True)

            '****** Employee Module Security Settings String*******
            pv_EmployeModuleSecutiySettings = pv_EmployeModuleSecutiySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' When the string starts with a pipe, Mid drops both the first and the last character,
            ' which assumes a trailing pipe. For example, "|1|0|1|" becomes "1|0|1".
            If Left(pv_EmployeModuleSecutiySettings, 1) = "|" Then
                pv_EmployeModuleSecutiySettings = Mid(pv_EmployeModuleSecutiySettings, 2, pv_EmployeModuleSecutiySettings.Length - 2)
            End If

            pv_value_rl_count = 0
            ' Reads every second character, skipping the separators, so "1|0|1" fills slots 0, 1
            ' and 2 with 1, 0 and 1. Each slot is reset to 1 before parsing. A non-digit character
            ' or an index past 13 throws inside the empty Catch, so the slot keeps 1 and the extra
            ' value is ignored.
            For rl_Count = 0 To Len(Trim(pv_EmployeModuleSecutiySettings)) - 1 Step 2
                Try
                    lv_enabledDisabled(pv_value_rl_count) = "1"
                Catch
                End Try

                Try
                    lv_enabledDisabled(pv_value_rl_count) = CByte(pv_EmployeModuleSecutiySettings.Substring(rl_Count, 1))
                Catch
                End Try
                pv_value_rl_count = pv_value_rl_count + 1
            Next

            '1 AllowToUse_Emp ;
            If lv_enabledDisabled(0) = 0 Then
                Session("AllowToUse_Emp") = False
            End If
            ' Denied users get a plain message, and Response.End stops the request. The flags
            ' below are then never evaluated for this request.
            If Session("AllowToUse_Emp") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()

            ElseIf Session("AllowToUse_Emp") = False And Session("AllowReadUpdate_Emp_whomIManage") = True Then
            End If
            '2 AllowUpdate_Emp ;
            If lv_enabledDisabled(1) = 0 Then
                Session("AllowUpdate_Emp") = False
            End If
            '3 AllowDelete_Emp ;
            If lv_enabledDisabled(2) = 0 Then
                Session("AllowDelete_Emp") = False
            End If
            '4 AllowAddNew_Emp ;
            If lv_enabledDisabled(3) = 0 Then
                Session("AllowAddNew_Emp") = False
            End If
            '5 AllowReadUpdateDeleteAll_Emp ;
            If lv_enabledDisabled(4) = 0 Then
                Session("AllowReadUpdateDeleteAll_Emp") = False
            End If
            '6 AllowGroupToUse_Emp ;
            If lv_enabledDisabled(5) = 0 Then
                Session("AllowGroupToUse_Emp") = False
            End If
            '7 AllowGroupUpdate_Emp ;
            If lv_enabledDisabled(6) = 0 Then
                Session("AllowGroupUpdate_Emp") = False
            End If
            '8 AllowGroupDelete_Emp;
            If lv_enabledDisabled(7) = 0 Then
                Session("AllowGroupDelete_Emp") = False
            End If
            '9 AllowReminders_Emp
            If lv_enabledDisabled(10) = 0 Then
                Session("AllowReminders_Emp") = False
            End If
            '10 AllowReadRate_Emp
            If lv_enabledDisabled(11) = 0 Then
                Session("AllowReadRate_Emp") = False
            End If
            '11 AllowReadUpdate_Emp_whomIManage
            If lv_enabledDisabled(12) = 0 Then
                Session("AllowReadUpdate_Emp_whomIManage") = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The two arrays are parallel, and each type name applies to the textbox at the same index. A
    ''' shorter type array throws, and the exception is rethrown. Blank boxes are skipped. The first
    ''' invalid box is cleared, an alert is queued and False is returned, so later boxes go
    ''' unchecked. Type names are compared in upper case, and unrecognised types accept any text.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther As TextBox(), ByVal othertype() As String) As Boolean
        Dim rl_Count As Short
        Try
            For rl_Count = 0 To txtOther.Length - 1
                If Not txtOther(rl_Count).Text = "" Then
                    Select Case othertype(rl_Count).ToUpper
                        Case "NUMERIC"
                            'Added check for number variable to enforce valid numeric characters.
                            If Not IsNumeric(txtOther(rl_Count).Text.Trim()) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(rl_Count).Text = ""
                                Return False
                            End If
                        Case "DATE"
                            'Added check for the date type for valid date format.
                            If Not IsDate(txtOther(rl_Count).Text.Trim()) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(rl_Count).Text = ""
                                Return False
                            End If
                        Case "CURRENCY"

                            Try
                                ' Parsing with NumberStyles.Currency under the current culture
                                ' accepts symbols and group separators. Under en-US, for example,
                                ' "$1,234.50" parses to 1234.5, and the text is then reformatted
                                ' as currency.
                                txtOther(rl_Count).Text = Convert.ToString(Double.Parse(txtOther(rl_Count).Text.Trim(), NumberStyles.Currency))
                                txtOther(rl_Count).Text = Format(txtOther(rl_Count).Text.Trim(), "Currency")

                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(rl_Count).Text = ""
                                Return False
                            End Try
                    End Select
                End If
            Next
            Return True

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Opens a file-attachment popup for the current ID, passing Type 5. Nothing is registered when
    ''' the ID is empty.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        Dim lc_EmployeeId As String
        lc_EmployeeId = txtEmpID.Text

        ' The ID is URL-encoded so it forms a valid query-string value. It is then
        ' JavaScript-encoded so it cannot close the quoted URL in the script.
        Dim scriptstring As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(lc_EmployeeId)) & "&Type=" & 5 & "'"
        If lc_EmployeeId <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "MyWin", scriptstring + ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub

End Class
