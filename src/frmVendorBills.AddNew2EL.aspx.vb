Option Strict Off
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Saves one expense line for the selected vendor bill. If an ExpenseLog row already exists for
    ''' the grid's bill GUID, it is changed with a hand-built UPDATE. Otherwise a new row is filled
    ''' and inserted through a data adapter and command builder.
    ''' </summary>
    Private Sub fp_AddNew2EL()
        Dim ls_Select As String
        Dim ll_Rate As Double = 0
        Dim ll_Markup As Double = 0
        Dim ll_Tax1 As Double = 0
        Dim ll_Tax2 As Double = 0
        Dim ll_Tax3 As Double = 0
        Dim ll_Tax As Double = 0
        Dim ll_Units As Double = 0

        Try

            ' The grid GUIDs are rewritten in the session itself. Jet gets braces; other providers
            ' get quotes with a trailing space, and the line GUID also gets braces. Because the
            ' session values change in place, every call wraps them again.
            If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                If Session.Item("ls_GridVBGuid") IsNot Nothing Then
                    Session.Item("ls_GridVBGuid") = "{" & Session.Item("ls_GridVBGuid").ToString() & "}"
                    If Session.Item("ls_GridGuid") IsNot Nothing Then
                        Session.Item("ls_GridGuid") = "{" & Session.Item("ls_GridGuid").ToString() & "}"
                    End If
                End If
            Else
                If Session.Item("ls_GridVBGuid") IsNot Nothing Then
                    Session.Item("ls_GridVBGuid") = "'" & Session.Item("ls_GridVBGuid").ToString() & "' "
                    If Session.Item("ls_GridGuid") IsNot Nothing Then
                        Session.Item("ls_GridGuid") = "'{" & Session.Item("ls_GridGuid").ToString() & "}' "
                    End If
                End If
            End If

            ' Drops the picker suffix from the project text. For example, "P100 |. Office" becomes
            ' "P100". A separator at position 0 is left alone because IndexOf must be above zero.
            If ((txtProj.Text.Length > 0) And txtProj.Text.IndexOf(" |. ") > 0) Then
                txtProj.Text = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
            End If
            ' The activity is cut at "|." with no leading space, so "E5 |. Taxi" becomes "E5 " and
            ' keeps its trailing space.
            If ((txtActivity.Text.Length > 0) And txtActivity.Text.IndexOf("|.") > 0) Then
                txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|."))
            End If

            ' A placeholder in any date list falls back to today. Otherwise the selected item Text
            ' is used, whereas the due date uses SelectedValue.
            If ddMonth.SelectedValue = "MM" Or ddday.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY" Then
                ls_VBdate = gf_ConvertDateToString(DateTime.Today.Day, DateTime.Today.Month, DateTime.Today.Year)
            Else
                ls_VBdate = gf_ConvertDateToString(ddday.SelectedItem.Text, ddMonth.SelectedItem.Text, ddYear.SelectedItem.Text)
            End If

            Dim Project_AutoApproveEL As String = gf_ExecuteQueryScalar("SELECT AutoApproveEL FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session.Item("cnGlobal"))

            ' exist holds the first ELID found for this bill, or an empty string. It picks the
            ' UPDATE path or the INSERT path below.
            Dim cmExist As String = "SELECT ELID from ExpenseLog WHERE VendorBillID=" & Session.Item("ls_GridVBGuid") & ";"
            Dim exist As String
            exist = gf_ExecuteQueryScalar(cmExist, Session.Item("cnGlobal"))

            If exist.Trim() <> "" Then
                ls_Select = "SELECT * FROM ExpenseLog WHERE  VendorBillID=" & Session.Item("ls_GridVBGuid") & ";"
            Else
                ' A condition that is never true returns no rows but still loads the ExpenseLog
                ' schema. That gives NewRow its columns and lets the command builder produce the
                ' INSERT.
                ls_Select = "SELECT * FROM ExpenseLog WHERE 1 = 2 ;"
            End If

            Dim adExpLog As New OleDbDataAdapter(ls_Select, CType(Session.Item("cnGlobal"), OleDbConnection))
            Dim dtExpLog As New DataTable()
            Dim dt_current As New DataTable()
            Dim cbExpLog As New OleDbCommandBuilder(adExpLog)

            adExpLog.Fill(dtExpLog)
            Dim drNewExpLogRow As DataRow = dtExpLog.NewRow

            If exist.Trim() <> "" Then

                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    ' The date is wrapped as a literal only for the UPDATE text. This path always
                    ' leaves before the CDate further down, so the wrapped form never reaches it.
                    ls_VBdate = " #" & MakeUSDATE(ls_VBdate) & "# "
                Else
                    ls_VBdate = "'" & MakeUSDATE(ls_VBdate) & "'"
                End If

                '*** Get ExpenseLog's ELMarkup to calculate ELChgAmt
                ll_Markup = gf_ExecuteQueryScalar("SELECT ELMarkup FROM ExpenseLog WHERE  VendorBillID=" & Session.Item("ls_GridVBGuid") & ";", Session.Item("cnGlobal"))
                ll_Markup = 1 + (ll_Markup / 100)
                Dim ll_ELCost, ll_Unit, ll_ELChgAmt As Double
                ' Val reads only leading digits, and text that is not numeric gives 0.
                ll_ELCost = Val(txtrate.Text)
                ll_Unit = Val(txtUnits.Text)
                ' Each tax is queried twice: once to test for empty, which becomes 0, and once for
                ' its value. The three percents are then added and turned into one factor.
                ll_Tax1 = IIf(gf_ExecuteQueryScalar("SELECT ELTax1 FROM ExpenseLog WHERE  VendorBillID=" & Session.Item("ls_GridVBGuid") & ";", Session.Item("cnGlobal")) = "", 0, gf_ExecuteQueryScalar("SELECT ELTax1 FROM ExpenseLog WHERE  VendorBillID=" & Session.Item("ls_GridVBGuid") & ";", Session.Item("cnGlobal")))
                ll_Tax2 = IIf(gf_ExecuteQueryScalar("SELECT ELTax2 FROM ExpenseLog WHERE  VendorBillID=" & Session.Item("ls_GridVBGuid") & ";", Session.Item("cnGlobal")) = "", 0, gf_ExecuteQueryScalar("SELECT ELTax2 FROM ExpenseLog WHERE  VendorBillID=" & Session.Item("ls_GridVBGuid") & ";", Session.Item("cnGlobal")))
                ll_Tax3 = IIf(gf_ExecuteQueryScalar("SELECT ELTax3 FROM ExpenseLog WHERE  VendorBillID=" & Session.Item("ls_GridVBGuid") & ";", Session.Item("cnGlobal")) = "", 0, gf_ExecuteQueryScalar("SELECT ELTax3 FROM ExpenseLog WHERE  VendorBillID=" & Session.Item("ls_GridVBGuid") & ";", Session.Item("cnGlobal")))
                ll_Tax = (ll_Tax1 + ll_Tax2 + ll_Tax3)
                ll_Tax = 1 + (ll_Tax / 100)
                ' For example, rate 10, units 3, markup 15 and taxes 5, 2 and 0 give 10 × 3 × 1.15
                ' × 1.07 = 36.915.
                ll_ELChgAmt = ll_ELCost * ll_Unit * ll_Markup * ll_Tax

                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    ls_Select = "UPDATE ExpenseLog SET "
                    ls_Select = ls_Select & "EmployeeID = '" & txtVendorID.Text.Replace("'", "''") & "', "
                    ls_Select = ls_Select & "ELDescription = '" & gf_CleanString(TxtDescription.Text) & "', "
                    ls_Select = ls_Select & "ExpID = '" & gf_CleanString(txtActivity.Text) & "', "

                    ' ELCost is set to the rate only when the rate is numeric, not zero and not
                    ' "Infinity". A blank or zero rate writes 0. Any other text leaves ELCost out
                    ' of the SET list, so the stored cost is unchanged.
                    If IsNumeric(Me.txtrate.Text) AndAlso Me.txtrate.Text <> 0 And Me.txtrate.Text <> "Infinity" Then
                        If IsNumeric(CDec(Me.txtrate.Text)) Then
                            ls_Select = ls_Select & "ELCost = " & CDec(Me.txtrate.Text) & ", "
                        End If
                    ElseIf Me.txtrate.Text.Trim() = "" OrElse (IsNumeric(Me.txtrate.Text) AndAlso Me.txtrate.Text = 0) Then
                        ls_Select += "ELCost = 0 , "
                    End If

                    ls_Select = ls_Select & "ELUnits = '" & gf_CleanString(txtUnits.Text) & "', "

                    ls_Select = ls_Select & "isSub ='-1',"
                    ' The bill GUID is looked up again by bill number and wrapped in braces inside
                    ' the quotes.
                    ls_Select = ls_Select & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session.Item("cnGlobal")) & "}', "

                    ls_Select = ls_Select & "ExpType ='0',"
                    ls_Select = ls_Select & "ProjectID = '" & txtProj.Text.Replace("'", "''") & "', "
                    ' Jet receives the charge as quoted text; the other branch sends a bare
                    ' decimal.
                    ls_Select = ls_Select & "ELChgAmt = '" & ll_ELChgAmt & "', "

                    ' Auto-approved projects leave the approval fields alone. Otherwise approval
                    ' is reset to status 1, with the project's EmployeeID as approver, only when
                    ' grid cell 15 of the selected row is blank, &nbsp; or 0.
                    If Project_AutoApproveEL.Trim() = "-1" Then
                    ElseIf gridVendorBills.SelectedItem.Cells(15).Text.Trim().Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(15).Text.Trim() = "0" Then
                        ls_Select = ls_Select & "ApprovalStatus ='1',"
                        ls_Select = ls_Select & "ApprovedBy = '" & gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session.Item("cnGlobal")) & "', "
                        ls_Select = ls_Select & "ELPosted ='0',"
                    End If


                    If txtNewMemo.Text.Trim() <> "" Then
                        ls_Select = ls_Select & "ELMemo = '" & txtNewMemo.Text.Replace("'", "''") & "', "
                        ls_Select = ls_Select & "ELMemoFlag ='-1',"
                    Else
                        ls_Select = ls_Select & "ELMemo = '', "
                        ls_Select = ls_Select & "ELMemoFlag ='0',"
                    End If
                    ' CInt of a Boolean gives -1 for True and 0 for False.
                    ls_Select = ls_Select & "ELXtra = '" & CInt(chkXtra.Checked) & "', "
                    ls_Select = ls_Select & "ELDate = " & ls_VBdate & ", "
                    ls_Select = ls_Select & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    ' The session GUID already carries braces from the wrapping above, so quotes
                    ' are added here. The non-Jet WHERE adds none because its session value is
                    ' already quoted.
                    ls_Select = ls_Select & " WHERE ELID ='" & Session.Item("ls_GridGuid").ToString() & "';"

                Else
                    ls_Select = "UPDATE ExpenseLog SET "
                    ls_Select = ls_Select & "EmployeeID = '" & txtVendorID.Text.Replace("'", "''") & "', "
                    ls_Select = ls_Select & "ELDescription = '" & gf_CleanString(TxtDescription.Text) & "', "
                    ls_Select = ls_Select & "ExpID = '" & gf_CleanString(txtActivity.Text) & "', "

                    If IsNumeric(Me.txtrate.Text) AndAlso Me.txtrate.Text <> 0 And Me.txtrate.Text <> "Infinity" Then
                        If IsNumeric(CDec(Me.txtrate.Text)) Then
                            ls_Select = ls_Select & "ELCost = " & CDec(Me.txtrate.Text) & ", "
                        End If
                    ElseIf Me.txtrate.Text.Trim() = "" OrElse (IsNumeric(Me.txtrate.Text) AndAlso Me.txtrate.Text = 0) Then
                        ls_Select += "ELCost = 0 , "
                    End If

                    ls_Select = ls_Select & "ELUnits = '" & gf_CleanString(txtUnits.Text) & "', "

                    ls_Select = ls_Select & "isSub ='-1',"
                    ls_Select = ls_Select & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session.Item("cnGlobal")) & "}', "

                    ls_Select = ls_Select & "ExpType ='0',"
                    ls_Select = ls_Select & "ProjectID = '" & txtProj.Text.Replace("'", "''") & "', "
                    ls_Select = ls_Select & "ELChgAmt = " & CDec(ll_ELChgAmt) & ", "


                    If Project_AutoApproveEL.Trim() = "-1" Then
                    ElseIf gridVendorBills.SelectedItem.Cells(15).Text.Trim().Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(15).Text.Trim() = "0" Then
                        ls_Select = ls_Select & "ApprovalStatus ='1',"
                        ls_Select = ls_Select & "ApprovedBy = '" & gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session.Item("cnGlobal")) & "', "
                        ls_Select = ls_Select & "ELPosted ='0',"
                    End If

                    'Memo
                    If txtNewMemo.Text.Trim() <> "" Then
                        ls_Select = ls_Select & "ELMemo = '" & txtNewMemo.Text.Replace("'", "''") & "', "
                        ls_Select = ls_Select & "ELMemoFlag ='-1',"
                    Else
                        ls_Select = ls_Select & "ELMemo = '', "
                        ls_Select = ls_Select & "ELMemoFlag ='0',"
                    End If
                    'End Memo
                    ls_Select = ls_Select & "ELXtra = '" & CInt(chkXtra.Checked) & "', "
                    ls_Select = ls_Select & "ELDate = " & ls_VBdate & ", "
                    ls_Select = ls_Select & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    ls_Select = ls_Select & " WHERE ELID =" & Session.Item("ls_GridGuid").ToString() & ";"

                End If
                Try
                    ' The permission check comes before execution. A denial, a success and a
                    ' failure all leave the method, so the code below runs only for new lines.
                    If Session.Item("giVB_AllowUpdate") = False Then
                        Dim strMsg0 As String = "<script language=Javascript> alert('You do not have  permissions to Update Record, Please contact your System Administrator.'); </script>"
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", strMsg0)
                        Exit Sub
                    End If
                    gf_ExecuteQuery(CType(Session.Item("cnGlobal"), OleDbConnection), ls_Select)
                    Exit Sub
                Catch ex As Exception
                    Dim strMsg1 As String = "<script language=Javascript> alert('The record could not be updated. Please try again.'); </script>"
                    Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", strMsg1)
                    Exit Sub
                End Try
            Else
                ' A new line gets a fresh GUID as its ELID.
                drNewExpLogRow("ELID") = Guid.NewGuid()
            End If

            drNewExpLogRow("EmployeeID") = txtVendorID.Text
            drNewExpLogRow("ExpID") = txtActivity.Text
            drNewExpLogRow("ELDescription") = TxtDescription.Text
            ' The rate and units are assigned as text, and the DataTable converts them to the
            ' column types. Text that cannot be converted throws and lands in the outer alert.
            drNewExpLogRow("ELCost") = txtrate.Text
            drNewExpLogRow("ELBillable") = fp_getBillableStatus("ExpBillable", "Expense", "ExpID", txtActivity.Text)

            ' On this path ls_VBdate is still the plain converted string, so CDate parses it
            ' directly.
            drNewExpLogRow("ELDate") = CDate(ls_VBdate)
            drNewExpLogRow("ELUnits") = txtUnits.Text
            drNewExpLogRow("isSub") = -1
            ' The bill GUID comes from the bill number, so the VendorBill row has to be saved
            ' before this line.
            drNewExpLogRow("VendorBillID") = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session.Item("cnGlobal"))

            drNewExpLogRow("ExpType") = 0
            drNewExpLogRow("ProjectID") = txtProj.Text
            ' LastUpdated is stored as UTC, while CreatedOn below uses local time.
            drNewExpLogRow("LastUpdated") = DateTime.UtcNow
            If exist.Trim() <> "" Then

                If Project_AutoApproveEL.Trim() = "-1" Then
                ElseIf (gridVendorBills.SelectedItem.Cells(15).Text.Trim().Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(15).Text.Trim() = "0") Then
                    drNewExpLogRow("ApprovalStatus") = 1
                    drNewExpLogRow("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session.Item("cnGlobal"))
                    drNewExpLogRow("ELPosted") = 0
                End If
            Else
                drNewExpLogRow("ELBilled") = "N"
                ' An auto-approved project makes the line approved (status 2) by the current user
                ' and posted (-1). Otherwise it waits at status 1 for the project's EmployeeID.
                If Project_AutoApproveEL.Trim() = "-1" Then
                    drNewExpLogRow("ApprovalStatus") = 2
                    drNewExpLogRow("ApprovedBy") = Session.Item("gs_UserID")
                    drNewExpLogRow("ELPosted") = -1
                Else
                    drNewExpLogRow("ApprovalStatus") = 1
                    drNewExpLogRow("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session.Item("cnGlobal"))
                    drNewExpLogRow("ELPosted") = 0
                End If
            End If



            If txtNewMemo.Text.Trim() <> "" Then
                drNewExpLogRow("ELMemo") = txtNewMemo.Text
                drNewExpLogRow("ELMemoFlag") = -1
            Else
                ' Without a memo, ELMemo is left unassigned and only the flag is cleared.
                drNewExpLogRow("ELMemoFlag") = 0
            End If

            ' This replaces the 0 set above with the type stored for the expense, or 0 when none
            ' is found.
            drNewExpLogRow("ExpType") = fp_getExpenseType(txtActivity.Text)
            Try
                ' Any error setting ELXtra is ignored, and the row is saved without it.
                drNewExpLogRow("ELXtra") = IIf(chkXtra.Checked = True, -1, 0)
            Catch Exc As Exception
            End Try

            '''**** Update EFS 2720: Expense Log Markup:
            Dim lb_HasEFS As Boolean = False
            Dim ll_EFS_ExpenseCost As Double = 0
            Dim ll_EFS_ExpenseRate As Double = 0
            Dim ll_EFS_ExpenseMarkup As Double = 0
            Dim ll_EFS_ExpenseTax1 As Double = 0
            Dim ll_EFS_ExpenseTax2 As Double = 0
            Dim ll_EFS_ExpenseTax3 As Double = 0
            Dim ln_EFS_Reimbursable As Integer
            ' When this returns True, the markup, reimbursable flag and three taxes in the ll_EFS_
            ' and ln_EFS_ variables after the call are used. Otherwise they are read from the
            ' Expense row for this ExpID.
            lb_HasEFS = fp_getRatesfromEFS(txtProj.Text, CStr(drNewExpLogRow("EmployeeID")), CStr(drNewExpLogRow("ExpID")), ll_EFS_ExpenseCost, ll_EFS_ExpenseRate, ll_EFS_ExpenseMarkup, ll_EFS_ExpenseTax1, ll_EFS_ExpenseTax2, ll_EFS_ExpenseTax3, ln_EFS_Reimbursable)
            If lb_HasEFS Then
                drNewExpLogRow("ELMarkup") = ll_EFS_ExpenseMarkup
                drNewExpLogRow("Reimbursable") = ln_EFS_Reimbursable
                drNewExpLogRow("ELTax1") = ll_EFS_ExpenseTax1
                drNewExpLogRow("ELTax2") = ll_EFS_ExpenseTax2
                drNewExpLogRow("ELTax3") = ll_EFS_ExpenseTax3
            Else
                drNewExpLogRow("ELMarkup") = fp_getELMarkup("ExpMarkup", "Expense", "ExpID", drNewExpLogRow("ExpID"))
                drNewExpLogRow("Reimbursable") = fp_getBillableStatus("Reimbursable", "Expense", "ExpID", drNewExpLogRow("ExpID"))

                drNewExpLogRow("ELTax1") = fp_getELMarkup("Tax1_Rate", "Expense", "ExpID", drNewExpLogRow("ExpID"))
                drNewExpLogRow("ELTax2") = fp_getELMarkup("Tax2_Rate", "Expense", "ExpID", drNewExpLogRow("ExpID"))
                drNewExpLogRow("ELTax3") = fp_getELMarkup("Tax3_Rate", "Expense", "ExpID", drNewExpLogRow("ExpID"))
            End If

            ' The charge uses the same formula as the UPDATE path: rate × units × (1 + markup/100)
            ' × (1 + taxes/100).
            ll_Markup = drNewExpLogRow("ELMarkup")
            ll_Markup = 1 + (ll_Markup / 100)

            ll_Rate = drNewExpLogRow("ELCost")
            ll_Units = drNewExpLogRow("ELUnits")
            ' Late binding, with Option Strict Off, adds the three column values as numbers.
            ll_Tax = drNewExpLogRow("ELTax1") + drNewExpLogRow("ELTax2") + drNewExpLogRow("ELTax3")
            ll_Tax = 1 + (ll_Tax / 100)
            drNewExpLogRow("ELChgAmt") = ll_Rate * ll_Units * ll_Markup * ll_Tax

            drNewExpLogRow("ELFlag1") = 0
            drNewExpLogRow("ELFlag2") = 0
            drNewExpLogRow("ELFlag3") = 0
            drNewExpLogRow("CreatedOn") = Now()

            dtExpLog.Rows.Add(drNewExpLogRow)


            ' The command builder's INSERT sends the one added row.
            adExpLog.Update(dtExpLog)

            ' These disposals run only after a successful update. An exception skips them and goes
            ' straight to the alert.
            adExpLog.Dispose()
            dtExpLog.Dispose()

        Catch ex As Exception
            Dim strMsg2 As String = "<script language=Javascript> alert('The record could not be saved. Please try again.'); </script>"
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", strMsg2)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the expense type text for an ExpID. An empty lookup returns 0, which is converted to
    ''' "0".
    ''' </summary>
    Private Function fp_getExpenseType(ByVal expID As String) As String
        Dim query As String = "select expType from expense where ExpID='" & Replace(expID, "'", "''") & "';"
        Dim tempType As Object = gf_ExecuteQueryScalar(query, Session.Item("cnGlobal"))

        If tempType = String.Empty Then
            Return 0
        Else
            Return CStr(tempType)
        End If

    End Function ''fp_getExpenseType 

    ''' <summary>
    ''' Builds the lookup from a field, table and key column name given by the caller; only the key
    ''' value has its quotes doubled. An empty or missing value gives 0, and any exception is
    ''' swallowed so the function returns 0.
    ''' </summary>
    Private Function fp_getELMarkup(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As Double
        Try
            Dim ls_cmdStr As String = ""
            ls_cmdStr = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            Dim ldbl_MU As String = gf_ExecuteQueryScalar(ls_cmdStr, Session.Item("cnGlobal"))
            ' A field whose name contains "Other" returns the raw text without the empty check, so
            ' that text must convert to Double on return.
            If returnField.Contains("Other") Then
                Return ldbl_MU
            End If
            ' The Nothing check has to come before Trim, which would otherwise fail on a missing
            ' value.
            If ldbl_MU Is Nothing Then ldbl_MU = 0
            If ldbl_MU.Trim() = "" Then ldbl_MU = 0
            Return CDbl(ldbl_MU)
        Catch ex As Exception

        End Try
    End Function ''fp_getELMarkup
    
End Class
