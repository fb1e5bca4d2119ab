Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class Vendor_Vendor
    Inherits System.Web.UI.Page

#Region "Update Employee Data"
    ''' <summary>
    ''' Saves the vendor form over the Employee row whose ID is in Session("txtEmpID"). It then adds
    ''' or removes this vendor's WebUsers row to match the web-user box, saves security and writes
    ''' the event log. The two checks at the top can end the save before any SQL runs. The UPDATE is
    ''' built as one string, and only the employee ID is passed as a parameter.
    ''' </summary>
    Private Sub fp_GeneralUpdate()
        Dim lvt_SQLCommand As String = String.Empty
        Dim lvt_cmdNewEmp As OleDbCommand
        Dim lvi_NumOfPaidUsers As Int16

        Dim lvi_EmpRoleIndex As Int16 = ddEmpRole.SelectedIndex
        Dim lvi_SubmitToIndex As Int16 = ddSubmitTo.SelectedIndex

        ' Setting the status to Inactive needs ff_IsEmpAssociatedWithProj to return True; on False
        ' the save stops here and nothing is written.
        If ddEmpStatus.SelectedValue = "Inactive" Then
            If ff_IsEmpAssociatedWithProj() = False Then
                Exit Sub
            End If
        End If

        ' Field and Type are parallel five-item arrays: index i pairs the i-th Other box with
        ' Session("VenOther{i+1}Type"). Each of those session keys must be set, because ToString
        ' on a missing one throws here, outside the Try.
        Dim Field(4) As TextBox
        Dim Type(4) As String

        Field(0) = txtEmpOther1
        Field(1) = txtEmpOther2
        Field(2) = txtEmpOther3
        Field(3) = txtEmpOther4
        Field(4) = txtEmpOther5

        Type(0) = Session("VenOther1Type").ToString
        Type(1) = Session("VenOther2Type").ToString
        Type(2) = Session("VenOther3Type").ToString
        Type(3) = Session("VenOther4Type").ToString
        Type(4) = Session("VenOther5Type").ToString

        ' A False from the validation of the five Other fields stops the save before the UPDATE is
        ' built.
        If fp_ValidateProjectOther(Field, Type) = False Then Exit Sub

        Try
            lvt_SQLCommand = "UPDATE Employee SET "

            ' The date delimiter depends on the provider: JET takes #...#, and any other provider
            ' takes quotes. The stamp is the current local time converted to UTC.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lvt_SQLCommand = lvt_SQLCommand & "LastUpdated = " & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#, "
            Else
                lvt_SQLCommand = lvt_SQLCommand & "LastUpdated = " & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
            End If

            ' Every column fragment is passed "JET" whatever the provider, and every fragment is
            ' followed by a comma. This keeps the SET list open until EmpOther5, which has none.
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpSSN", gf_CleanString(txtEmpSS.Text), "String", "JET") & ","

            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpSalt", gf_CleanString(ddEmpName.SelectedValue), "String", "JET") & ","

            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpFName", gf_CleanString(txtEmpFName.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpMI", gf_CleanString(txtEmpMI.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpLName", gf_CleanString(txtEmpLName.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpCompany", gf_CleanString(txtCompany.Text), "String", "JET") & ","

            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpTitle", gf_CleanString(txtEmpTitle.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpStreet", gf_CleanString(txtEmpStreet.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpStreet2", gf_CleanString(txtEmpstreet2.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpCity", gf_CleanString(txtEmpCity.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpState", gf_CleanString(txtEmpState.Text), "String", "JET") & ","
            ' Zip and the phone-style fields go through gf_CleanPhoneNumber instead of
            ' gf_CleanString.
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpZip", gf_CleanPhoneNumber(txtEmpZip.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpCountry", gf_CleanString(txtEmpCountry.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpHPhone", gf_CleanPhoneNumber(txtEmpPhone.Text), "String", "JET") & ","

            lvt_SQLCommand += gf_AppendSQLUpdateString("MobileNumber", gf_CleanPhoneNumber(txtMobNo.Text), "String", "JET") & ","

            'start code added here for extension
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpExtension", gf_CleanString(txtEmpExt.Text), "String", "JET") & ","
            'end code added here for extension

            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpHFax", gf_CleanPhoneNumber(txtEmpFax.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpEmail", gf_CleanString(txtEmpEmail.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpOther1", gf_CleanString(txtEmpOther1.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpOther2", gf_CleanString(txtEmpOther2.Text), "String", "JET") & ","
            ' The status saved here is the same dropdown value that the Inactive check above
            ' tested.
            lvt_SQLCommand += gf_AppendSQLUpdateString("Status", gf_CleanString(ddEmpStatus.SelectedValue), "String", "JET") & ","


            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpManager", gf_CleanString(txtMangr.Text), "String", "JET") & ","

            ' The selected security text is also copied into Session("ddEmpSecurity") just below.
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpNSS", gf_CleanString(ddEmpSecurity.SelectedValue), "String", "JET") & ","

            'Added Code on 15-Jan-2006
            Session("ddEmpSecurity") = ddEmpSecurity.Text
            'Added Code on 15-Jan-2006

            lvt_SQLCommand = lvt_SQLCommand & "EmpRole =  " & ddEmpRole.SelectedIndex & ","
            ' EmpRole and SubmitTo store the selected position in the list, not its value.
            ' Reordering the list items changes what a stored number means, and loading reads the
            ' number back as an index.
            lvt_SQLCommand = lvt_SQLCommand & "SubmitTo = " & ddSubmitTo.SelectedIndex & ", "

            'Added Code on 15-Jan-2006
            lvt_SQLCommand = lvt_SQLCommand & "BQUser = " & CInt(chkEmpBQUser.Checked) & ", "
            'Added Code on 15-Jan-2006

            lvt_SQLCommand += "EmpBillRate =   " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpBR.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpBR.Text.Trim)))) & ", "
            ' A blank rate box falls back to Session("Decimal_Places"). The text then goes through
            ' CDbl and Math.Abs, so "-12.5" is saved as 12.5. Text that CDbl cannot read throws,
            ' and the outer Catch shows the error alert before anything is written.
            lvt_SQLCommand += "EmpOTBillRate = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpBROT.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpBROT.Text.Trim)))) & ", "
            lvt_SQLCommand += "EmpCostRate =   " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpCR.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpCR.Text.Trim)))) & ", "
            lvt_SQLCommand += "EmpOTCostRate = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpCROT.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpCROT.Text.Trim)))) & ", "
            ' Only the session copy changes from 0 to 1; the factor saved below is read from the
            ' text box.
            If Session("txtOverHeadMult") = "0" Then
                Session("txtOverHeadMult") = "1"
            End If
            ' A blank overhead box saves 1.0. A negative factor is saved as its absolute value,
            ' and this value is not passed through gf_ConvertNumToUSDecimal.
            lvt_SQLCommand = lvt_SQLCommand & "OverheadFactor = " & Math.Abs(CDbl(IIf(txtOverHeadMult.Text.Trim.Equals(String.Empty), 1.0, txtOverHeadMult.Text.Trim))) & ", "

            ' If any of the three hire lists is still on its placeholder, today's date is used, so
            ' EmpDateHired is never set to NULL.
            If (ddHireMonth.SelectedValue = "MM") Or (ddHireDay.SelectedValue = "DD") Or (ddHireYear.SelectedValue = "YYYY") Then
                ls_empHireDate = gf_ConvertDateToString(Date.Today().Day(), Date.Today().Month(), Date.Today().Year())
            Else
                ls_empHireDate = gf_ConvertDateToString(ddHireDay.SelectedItem.Text, ddHireMonth.SelectedItem.Text, ddHireYear.SelectedItem.Text)
            End If
            ' ls_empHireDate and the other ls_emp date strings are class fields, not locals of
            ' this method.
            lvt_SQLCommand = lvt_SQLCommand & "EmpDateHired = '" & MakeUSDATE(ls_empHireDate, False) & "', "

            ' The release, reminder and next dates become NULL if any one part is still a
            ' placeholder; for example, month "MM" with day 5 gives NULL. Otherwise the joined
            ' string is read with CDate before MakeUSDATE.
            If ddReleaseMonth.SelectedItem.Text = "MM" Or ddReleaseDay.SelectedItem.Text = "DD" Or ddReleaseYear.SelectedItem.Text = "YYYY" Then
                lvt_SQLCommand = lvt_SQLCommand + "EmpDateReleased = NULL, "
            Else
                ls_empReleaseDate = gf_ConvertDateToString(ddReleaseDay.SelectedItem.Text, ddReleaseMonth.SelectedItem.Text, ddReleaseYear.SelectedItem.Text)
                lvt_SQLCommand = lvt_SQLCommand & "EmpDateReleased = '" & MakeUSDATE(CDate(ls_empReleaseDate), False) & "', "
            End If

            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpContact", gf_CleanString(txtEmpDetFName.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpContactRelation", gf_CleanString(txtEmpRelation.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpContactPhone", gf_CleanPhoneNumber(txtEmpPh.Text), "String", "JET") & ","
            ' CInt of a checked box is -1 in VB and 0 when unchecked; loading treats any nonzero
            ' value as checked.
            lvt_SQLCommand = lvt_SQLCommand & "EmpReminderOnOff = " & CInt(chkEmpDate.Checked) & ", "
            If ddRemindMonth.SelectedItem.Text = "MM" Or ddRemindDay.SelectedItem.Text = "DD" Or ddRemindYear.SelectedItem.Text = "YYYY" Then
                lvt_SQLCommand = lvt_SQLCommand + "EmpReminderDate = NULL, "
            Else
                ls_empDate = gf_ConvertDateToString(ddRemindDay.SelectedItem.Text, ddRemindMonth.SelectedItem.Text, ddRemindYear.SelectedItem.Text)
                lvt_SQLCommand = lvt_SQLCommand & "EmpReminderDate = '" & MakeUSDATE(CDate(ls_empDate), False) & "', "
            End If
            If ddNxtRemindMonth.SelectedItem.Text = "MM" Or ddNxtRemindDay.SelectedItem.Text = "DD" Or ddNxtRemindYear.SelectedItem.Text = "YYYY" Then
                lvt_SQLCommand = lvt_SQLCommand + "EmpNextImpDate = NULL, "
            Else
                ls_empImpDate = gf_ConvertDateToString(ddNxtRemindDay.SelectedItem.Text, ddNxtRemindMonth.SelectedItem.Text, ddNxtRemindYear.SelectedItem.Text)
                lvt_SQLCommand = lvt_SQLCommand & "EmpNextImpDate = '" & MakeUSDATE(CDate(ls_empImpDate), False) & "', "
            End If
            lvt_SQLCommand = lvt_SQLCommand & "EmpLoadReminder = " & CInt(chkEmpRemind.Checked) & ", "
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpReminderMessage", gf_CleanString(txtEmpRemindMess.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpOther3", gf_CleanString(txtEmpOther3.Text), "String", "JET") & ","
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpOther4", gf_CleanString(txtEmpOther4.Text), "String", "JET") & ","
            ' This fragment ends without a comma, so the SET list closes before the WHERE clause.
            lvt_SQLCommand += gf_AppendSQLUpdateString("EmpOther5", gf_CleanString(txtEmpOther5.Text), "String", "JET") & ""
            lvt_SQLCommand += " WHERE EmployeeID = ?;"
            ' The command runs on the connection stored in Session("cnGlobal").
            lvt_cmdNewEmp = New OleDbCommand(lvt_SQLCommand, Session("cnGlobal"))
            lvt_cmdNewEmp.Parameters.AddWithValue("@EmployeeID", Convert.ToString(Session("txtEmpID")))
            lvt_cmdNewEmp.ExecuteNonQuery()

            ' When the web-user box is checked, the vendor gets a WebUsers row for
            ' Session("ProdCode"), provided one is missing and the paid limit allows it.
            If chkWebUser.Checked = True Then
                lvt_SQLCommand = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.Misc1 = ?;"
                lvt_cmdNewEmp = New OleDbCommand(lvt_SQLCommand, Session("cnGlobal"))
                lvt_cmdNewEmp.Parameters.AddWithValue("@Misc1", Convert.ToString(Session("ProdCode")))
                ' The count query runs twice: once for the DBNull test and once for the value.
                If Not IsDBNull(lvt_cmdNewEmp.ExecuteScalar()) Then
                    lvi_NumOfPaidUsers = lvt_cmdNewEmp.ExecuteScalar()
                End If

                lvt_SQLCommand = "SELECT EmployeeID FROM WebUsers WHERE  WebUsers.Misc1 = ? AND EmployeeID=?;"
                lvt_cmdNewEmp = New OleDbCommand(lvt_SQLCommand, Session("cnGlobal"))
                lvt_cmdNewEmp.Parameters.AddWithValue("@Misc1", Convert.ToString(Session("ProdCode")))
                lvt_cmdNewEmp.Parameters.AddWithValue("@EmployeeID", Convert.ToString(Session("txtEmpID")))

                ' No row yet for this vendor and product code, so the count of assigned users is
                ' compared with the paid limit first.
                If lvt_cmdNewEmp.ExecuteScalar = Nothing Then
                    'prj0068 Check for Maximum WEB Users
                    If lvi_NumOfPaidUsers >= Session("gvi_NumOfPaidWebUsers") Then
                        ' At or over the limit, nothing is inserted; the user is alerted and
                        ' Session("chkEmpWebUser") is set to "0".
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Status: You Cannot Mark Employee as BillQuick Web User as You have already assigned All Paid Users.'); </script>")
                        Session("chkEmpWebUser") = "0"
                    Else

                        lvt_SQLCommand = "INSERT INTO WebUsers (EmployeeID,Misc1) VALUES (?,?);"
                        lvt_cmdNewEmp = New OleDbCommand(lvt_SQLCommand, Session("cnGlobal"))
                        ' The ID is upper-cased when inserted, while both lookups pass it
                        ' unchanged.
                        lvt_cmdNewEmp.Parameters.AddWithValue("@EmployeeID", Convert.ToString(UCase(Session("txtEmpID"))))
                        lvt_cmdNewEmp.Parameters.AddWithValue("@Misc1", Convert.ToString(Session("ProdCode")))
                        lvt_cmdNewEmp.ExecuteNonQuery()
                    End If


                End If
            Else
                ' Unchecked: if a row exists for this vendor and product code, it is deleted
                ' through gf_DeleteRecord, which is given the EmployeeID only.
                lvt_SQLCommand = "SELECT EmployeeID FROM WebUsers WHERE  WebUsers.Misc1 = ? AND EmployeeID=?;"
                lvt_cmdNewEmp = New OleDbCommand(lvt_SQLCommand, Session("cnGlobal"))
                lvt_cmdNewEmp.Parameters.AddWithValue("@Misc1", Convert.ToString(Session("ProdCode")))
                lvt_cmdNewEmp.Parameters.AddWithValue("@EmployeeID", Convert.ToString(Session("txtEmpID")))
                If lvt_cmdNewEmp.ExecuteScalar <> Nothing Then
                    gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "WebUsers", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
                End If
            End If


            lvt_cmdNewEmp.Dispose()
            lvt_cmdNewEmp = Nothing

            ' EmpMode is set to Edit before gp_SaveEmployeeSecurity runs.
            Session("EmpMode") = "Edit"
            gp_SaveEmployeeSecurity()


            ' The separate Try means a logging failure goes to gp_ExceptionHandler without the
            ' save-error alert.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor", "Modify", txtEmpID.Text.Trim() & " ")
            Catch ex As Exception
                gp_ExceptionHandler(ex)
            End Try

        Catch ex As Exception
            ' Statements that ran before the failure stay in the database, because no transaction
            ' wraps them.
            gp_ExceptionHandler(ex)
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        End Try
    End Sub
#End Region

End Class
