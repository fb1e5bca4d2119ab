Imports System.Data.OleDb

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Holds the bill date text from gf_ConvertDateToString. On the update path it is later
    ''' rewrapped with the provider's date delimiters. On the insert path it is still the bare
    ''' string, which is what CDate parses.
    ''' </summary>
    Private ls_VBdate As String

#Region "Web Form Designer Generated Code"

    Protected WithEvents txtVendorID As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddday As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtBillNo As System.Web.UI.WebControls.TextBox

    Protected WithEvents txtrate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUnits As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProj As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtActivity As System.Web.UI.WebControls.TextBox

    Protected WithEvents TxtDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNewMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkXtra As System.Web.UI.WebControls.CheckBox
    Protected WithEvents gridVendorBills As System.Web.UI.WebControls.DataGrid
#End Region



#Region " Code from less Used Functions "

    Private Sub fp_AddNew2TE()
        '=========================================================
        '   PURPOSE:    Add to the TE table
        '=========================================================

        Try
            Dim currentPosting As String
            Dim ls_SQLstring As String
            ' An activity entry may carry a "|." suffix, and only the text before it is kept.
            ' IndexOf > 0 means a separator at position 0 is not stripped, because that would
            ' leave an empty ID.
            If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then
                txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|."))
            End If
            ' The grid keys from the Session are turned into SQL literals, and the result is
            ' written back into the Session. For a key k, JET gets " {k} " and other providers get
            ' "'k' ". ls_GridGuid is wrapped only when ls_GridVBGuid is present.
            Select Case UCase(Session.Item("gs_DataProvider"))
                Case "JET"
                    If (Session("ls_GridVBGuid") IsNot Nothing) Then
                        Session("ls_GridVBGuid") = " {" & Session("ls_GridVBGuid").ToString & "} "
                        If (Session("ls_GridGuid") IsNot Nothing) Then
                            Session("ls_GridGuid") = "{" & Session("ls_GridGuid").ToString & "}"
                        End If
                    End If
                Case Else
                    If (Session("ls_GridVBGuid") IsNot Nothing) Then
                        Session("ls_GridVBGuid") = "'" & Session("ls_GridVBGuid").ToString & "' "
                        If (Session("ls_GridGuid") IsNot Nothing) Then
                            Session("ls_GridGuid") = "'{" & Session("ls_GridGuid").ToString & "}' "
                        End If
                    End If
            End Select
            ' The project suffix separator here is " |. " with spaces, not the activity's "|.".
            ' Text without that exact form is used unchanged.
            If txtProj.Text.Length > 0 And txtProj.Text.IndexOf(" |. ") > 0 Then
                txtProj.Text = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
            End If
            ' AutoApproveTE for the project, as text. The value "-1" decides the approval fields
            ' on both the update and insert paths below.
            currentPosting = gf_ExecuteQueryScalar("SELECT AutoApproveTE FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            '--------------------------------------------------------------------------
            ' get the bill date from the drop-down lists

            If (ddMonth.SelectedValue = "MM" Or ddday.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY") Then
                ls_VBdate = gf_ConvertDateToString(Today.Day, Today.Month, Today.Year)
            Else
                ls_VBdate = gf_ConvertDateToString(ddday.SelectedItem.Text, ddMonth.SelectedItem.Text, ddYear.SelectedItem.Text)
            End If

            ' set the filter - different for New Record and Update
            ls_SQLstring = String.Empty

            'Tr1502 ---------------------------------------------
            ls_SQLstring = "SELECT TEID from TimeEntry WHERE VendorBillID=" & Session("ls_GridVBGuid") & ";"
            ' A non-empty TEID means a time entry already exists for the selected bill key. That
            ' sends the method down the UPDATE path, and an empty result sends it down the insert
            ' path.
            Dim result As String = gf_ExecuteQueryScalar(ls_SQLstring, Session("cnGlobal"))
            If result.Trim <> "" Then
                ls_SQLstring = "SELECT * FROM TimeEntry WHERE  VendorBillID=" & Session("ls_GridVBGuid") & ";"
            Else
                ' "1 = 2" returns no rows but still loads the TimeEntry schema. That gives NewRow
                ' its columns and lets the command builder generate the INSERT.
                ls_SQLstring = "SELECT * FROM TimeEntry WHERE 1 = 2 ;"
            End If
            '-----------------------------------------------------------------
            Dim da As New OleDbDataAdapter(ls_SQLstring, CType(Session("cnGlobal"), OleDbConnection))
            Dim dt As New DataTable
            Dim dr As DataRow
            ' The builder derives its INSERT from the adapter's SELECT * on a single table, which
            ' is why the empty-result query above still names TimeEntry.
            Dim cb As New OleDbCommandBuilder(da)
            da.Fill(dt)

            ' The row is created before the branch. On the update path it is never used, because
            ' every exit in that path leaves the Sub.
            dr = dt.NewRow
            '-------------------------------------------------------
            ' Import data from the Screen TE DB;

            If result.Trim <> "" Then
                Select Case UCase(Session.Item("gs_DataProvider"))
                    Case "JET"
                        ' Date literals differ by provider: JET uses #...#, and the others use a
                        ' quoted string.
                        ls_VBdate = " #" & MakeUSDATE(ls_VBdate, False) & "# "
                    Case Else
                        ls_VBdate = "'" & MakeUSDATE(ls_VBdate, False) & "'"
                End Select
                'OT--
                Select Case UCase(Session.Item("gs_DataProvider"))

                    Case "JET"

                        ls_SQLstring = "UPDATE TimeEntry SET "
                        ls_SQLstring &= "EmployeeID = '" & txtVendorID.Text.Replace("'", "''") & "', "
                        ls_SQLstring &= "TEDescription = '" & gf_CleanString(TxtDescription.Text) & "', "
                        ls_SQLstring &= "ActivityID = '" & gf_CleanString(txtActivity.Text) & "', "
                        ' A non-zero rate is written as a number, and an empty or zero rate is
                        ' written as 0. A value that matches neither branch leaves TECostRate out
                        ' of the SET list. Text that CDbl cannot convert throws into the outer
                        ' Catch and shows the save alert.
                        If txtrate.Text <> "" AndAlso CDbl(txtrate.Text) <> 0.0 And txtrate.Text <> "Infinity" Then
                            If IsNumeric(CDec(txtrate.Text)) Then
                                ls_SQLstring &= "TECostRate = " & CDec(txtrate.Text) & ", "
                            End If
                        ElseIf txtrate.Text = "" OrElse CDbl(txtrate.Text) = 0.0 Then
                            ls_SQLstring &= "TECostRate = 0 , "

                        End If

                        ls_SQLstring &= "TEHours = '" & gf_CleanString(txtUnits.Text) & "', "
                        ls_SQLstring &= "TEDate = " & ls_VBdate & ", "
                        ls_SQLstring &= "isSub ='-1',"
                        ' CInt(True) is -1 in VB, so a checked box stores '-1' and an unchecked
                        ' one stores '0'.
                        ls_SQLstring &= "TEXtraWork ='" & CInt(chkXtra.Checked) & "',"
                        ' The bill key is looked up by bill number, not taken from the Session. It
                        ' is wrapped as '{...}' for this column.
                        ls_SQLstring &= "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal")).Replace("'", "''") & "}', "
                        ls_SQLstring &= "ProjectID = '" & txtProj.Text.Replace("'", "''") & "', "
                        ls_SQLstring &= "ProjectName = '" & gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal")).Replace("'", "''") & "', "
                        ' For an auto-approving project ("-1"), the approval fields are left as
                        ' they are. Otherwise cell 15 of the selected grid row decides them, so a
                        ' row must be selected or the outer Catch runs.
                        If currentPosting.Trim = "-1" Then
                        ElseIf gridVendorBills.SelectedItem.Cells(15).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(15).Text.Trim = "0" Then
                            ' Cell 15 shown as "&nbsp;" or blank gives ApprovalStatus '1', and "0"
                            ' gives '0'. Any other value skips these three assignments entirely.
                            ls_SQLstring += "ApprovalStatus = '" & CStr(IIf(gridVendorBills.SelectedItem.Cells(15).Text.Trim.Replace("&nbsp;", "") = "", 1, gridVendorBills.SelectedItem.Cells(15).Text.Trim)).Replace("'", "''") & "', "
                            ls_SQLstring &= "ApprovedBy = '" & gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal")).Replace("'", "''") & "', "
                            ls_SQLstring += "TEPosted = " & 0 & " , "
                        End If
                        If txtNewMemo.Text.Trim <> "" Then
                            ls_SQLstring &= "TEMemo = '" & txtNewMemo.Text.Replace("'", "''") & "', "
                            ls_SQLstring &= "TEMemoExists ='-1',"
                        Else
                            ls_SQLstring &= "TEMemo = '', "
                            ls_SQLstring &= "TEMemoExists ='0',"
                        End If
                        ' LastUpdated is the server's local time converted to UTC. It is formatted
                        ' by MakeUSDATE with True, while TEDate above is formatted with False.
                        ls_SQLstring &= "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        ' The JET key was wrapped as "{k}", so the quotes here give '{k}'. The
                        ' other branch adds no quotes because its key already became "'{k}' ".
                        ls_SQLstring &= " WHERE TEID ='" & Session.Item("ls_GridGuid").ToString & "';"


                    Case Else
                        '129-> to change the date time format here the String "'" & MakeUSDATE(ls_VBdate, FALSE) & "'"
                        ' is same for both the US format  
                        ' dont make the date as universal time here - igonore the times & just make sure dates are same from both 
                        ' the provider types

                        ls_SQLstring = "UPDATE TimeEntry SET "
                        ls_SQLstring &= "EmployeeID = '" & txtVendorID.Text.Replace("'", "''") & "', "
                        ls_SQLstring &= "TEDescription = '" & gf_CleanString(TxtDescription.Text) & "', "
                        ls_SQLstring &= "ActivityID = '" & gf_CleanString(txtActivity.Text) & "', "
                        If txtrate.Text <> "" AndAlso CDbl(txtrate.Text) <> 0.0 And txtrate.Text <> "Infinity" Then
                            If IsNumeric(CDec(txtrate.Text)) Then
                                ls_SQLstring &= "TECostRate = " & CDec(txtrate.Text) & ", "
                            End If
                        ElseIf txtrate.Text = "" OrElse CDbl(txtrate.Text) = 0.0 Then
                            ls_SQLstring &= "TECostRate = 0 , "

                        End If

                        ls_SQLstring &= "TEHours = '" & gf_CleanString(txtUnits.Text) & "', "
                        ls_SQLstring &= "TEDate = " & ls_VBdate & ", "
                        ls_SQLstring &= "TEXtraWork ='" & CInt(chkXtra.Checked) & "',"
                        ls_SQLstring &= "isSub ='-1',"
                        ls_SQLstring &= "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal")).Replace("'", "''") & "}', "
                        ls_SQLstring &= "ProjectID = '" & txtProj.Text.Replace("'", "''") & "', "
                        ls_SQLstring &= "ProjectName = '" & gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal")).Replace("'", "''") & "', "
                        ' Same approval rule as the JET branch. An auto-approving project keeps
                        ' its approval fields, and otherwise cell 15 of the selected row sets
                        ' them.
                        If currentPosting.Trim = "-1" Then
                        ElseIf gridVendorBills.SelectedItem.Cells(15).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(15).Text.Trim = "0" Then
                            ls_SQLstring += "ApprovalStatus = '" & CStr(IIf(gridVendorBills.SelectedItem.Cells(15).Text.Trim.Replace("&nbsp;", "") = "", 1, gridVendorBills.SelectedItem.Cells(15).Text.Trim)).Replace("'", "''") & "' , "
                            ls_SQLstring &= "ApprovedBy = '" & gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal")).Replace("'", "''") & "', "
                            ls_SQLstring += "TEPosted = " & 0 & " , "
                        End If
                        If txtNewMemo.Text.Trim <> "" Then
                            ls_SQLstring &= "TEMemo = '" & txtNewMemo.Text.Replace("'", "''") & "', "
                            ls_SQLstring &= "TEMemoExists ='-1',"
                        Else
                            ls_SQLstring &= "TEMemo = '', "
                            ls_SQLstring &= "TEMemoExists ='0',"
                        End If
                        ls_SQLstring &= "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        ' No quotes are added here, because ls_GridGuid already holds the quoted,
                        ' braced literal built at the top.
                        ls_SQLstring &= " WHERE TEID =" & Session.Item("ls_GridGuid").ToString & ";"

                End Select
                'OT end

                Try
                    ' Without update permission the method returns silently. A missing Session
                    ' value compares equal to False, so that case returns too. No row is written
                    ' in either case.
                    If Session("giVB_AllowUpdate") = False Then
                        Exit Sub
                    End If
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQLstring)
                    ' Every path in this Try exits the Sub, so the insert code below runs only
                    ' when no existing entry was found.
                    Exit Sub

                Catch oExcept As Exception
                    ' Only failures of the UPDATE reach this alert. Errors while building the
                    ' statement go to the outer Catch.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('The record could not be updated. Please try again.'); </script>")
                    Exit Sub
                End Try
            Else
                ' A new row gets a fresh GUID key. This is the only column the If branch sets,
                ' since the update path never returns here.
                dr("TEID") = System.Guid.NewGuid
            End If

            dr("EmployeeID") = txtVendorID.Text

            If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then
                txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|."))
            End If

            dr("ActivityID") = txtActivity.Text
            ' Each of the three tax rates is read by its own scalar query against the same
            ' activity.
            dr("TETax1") = gf_ExecuteQueryScalar("SELECT Tax1_Rate FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            dr("TETax2") = gf_ExecuteQueryScalar("SELECT Tax2_Rate FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            dr("TETax3") = gf_ExecuteQueryScalar("SELECT Tax3_Rate FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "';", Session("cnGlobal"))

            dr("TEDescription") = TxtDescription.Text

            dr("TEBillRate") = txtrate.Text
            ' Both rates start from the typed rate. TEBillRate may then be replaced by the rate
            ' returned from fp_getRatesfromSFS.
            dr("TECostRate") = txtrate.Text

            ' call sfs in get rates only when the record is on Save Add and not on Enter
            Dim sfs As Boolean = False
            Dim sfs_billRate As Double
            Dim sfs_BillOT As Double

            ' fp_getRatesfromSFS fills sfs_billRate through its reference argument. Its Boolean
            ' result decides whether that value replaces the typed rate.
            sfs = fp_getRatesfromSFS(txtProj.Text, dr("EmployeeID"), dr("ActivityID"), sfs_billRate, sfs_BillOT)
            If sfs Then
                dr("TEBillRate") = sfs_billRate
            Else
                dr("TEBillRate") = txtrate.Text
            End If

            ' Stores "0" for a non-billable activity and "-1" otherwise, as fp_getBillableStatus
            ' maps it.
            dr("TEBill") = fp_getBillableStatus("ActivityBillable", "Activity", "ActivityID", txtActivity.Text)

            ' ls_VBdate is still the unwrapped date string here, because delimiters are added only
            ' on the update path.
            dr("TEDate") = CDate(ls_VBdate)

            dr("aHours") = txtUnits.Text
            dr("TEHours") = txtUnits.Text
            dr("isSub") = -1
            dr("VendorBillID") = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            dr("ProjectID") = txtProj.Text
            dr("ProjectName") = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            dr("LastUpdated") = Date.UtcNow
            dr("TEXtraWork") = CInt(chkXtra.Checked)
            dr("WUD") = 1
            ' This condition is never true here, since the update path has already exited. The
            ' Else always runs.
            If result.Trim <> "" Then

            Else


                dr("TEBillStatus") = "N"
                ' An auto-approving project posts the entry at once (-1), approved by the current
                ' user. Otherwise it is approved by the project's EmployeeID and left unposted
                ' (0). ApprovalStatus is 1 in both cases.
                If currentPosting = "-1" Then
                    dr("ApprovalStatus") = 1
                    dr("ApprovedBy") = Session("gs_UserID")
                    dr("TEPosted") = -1
                Else
                    dr("ApprovalStatus") = 1
                    dr("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))
                    dr("TEPosted") = 0
                End If
            End If
            If txtNewMemo.Text.Trim <> "" Then
                dr("TEMemo") = txtNewMemo.Text
                dr("TEMemoExists") = -1
            Else
                ' With no memo, TEMemo is not assigned and stays at the new row's default.
                dr("TEMemoExists") = 0
            End If
            dr("TEOT") = 0
            dr("TEFlag1") = 0
            dr("TEFlag2") = 0
            dr("TEFlag3") = 0
            dr("TECompTime") = 0
            dr("CreatedOn") = Now
            dt.Rows.Add(dr)
            ' Sends the single added row through the builder's INSERT. Any failure here lands in
            ' the outer Catch with the save alert.
            da.Update(dt)
            da.Dispose()
            dt.Dispose()


        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('The record could not be saved. Please try again.'); </script>")
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Reads returnField from tbl where the column pID equals value. The result is reduced to "0"
    ''' or "-1".
    ''' </summary>
    Private Function fp_getBillableStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String

        Try
            Dim cVal As String = ""
            ' Only value is quote-escaped. The field, table and key names are spliced into the SQL
            ' as given.
            Dim sQry As String = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            cVal = gf_ExecuteQueryScalar(sQry, Session("cnGlobal"))
            ' Any result other than "0" becomes "-1", including an empty result when no row
            ' matches. For example, "1" gives "-1" and "0" stays "0". An exception leaves the
            ' function returning Nothing.
            If cVal <> "0" Then
                cVal = -1
            End If
            Return cVal
        Catch ex As Exception

        End Try

    End Function
#End Region


End Class
