' Saves a new vendor entered on the page: fp_SaveRecord validates the form, writes one Employee
' row marked IsSub through a data adapter, adds the vendor to the ALL V group, stores its security
' rows and, if asked, a web user row, then reloads the grid. Security rows come from
' gp_SaveEmployeeSecurity, which either takes per-module defaults through
' fp_AssignSecurityDefaults or copies a named template. Both paths write each module through
' ff_setSecuritySettings, which updates or inserts one SecurityTable row. All the methods share
' the open Session connection cnGlobal and session values such as txtEmpID and ddEmpSecurity, and
' fp_SaveRecord must set Session("ddEmpSecurity") before it calls gp_SaveEmployeeSecurity.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Web.Mail

Partial Class Vendor_Vendor
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns True only after the Employee row, group row, security rows and grid refresh all
    ''' succeed. It returns False on a blank ID, the reserved ID or a bad rate. When the ID is a
    ''' duplicate, an Other field fails validation or any later step throws, it exits and returns
    ''' the default False. The Employee row takes txtEmpID.Text, while the duplicate check, group,
    ''' web user and security rows are keyed by Session("txtEmpID"), so both must hold the same ID.
    ''' </summary>
    Public Function fp_SaveRecord() As Boolean
        '----- DESC: Insert a new record into the Employee table based on entries made by the user on
        '            the screen
        '---------------------------------------------------------------------------------------------- 
        Dim ls_sql, langID As String
        ' Despite its name this holds the hire date that goes into EmpDateHired.
        Dim ls_empBillDate As Date
        ' A Short local starts at 0, so it stays 0 when the count query returns DBNull.
        Dim ll_count As Short

        ' Trim makes an ID of only spaces count as blank.
        If Trim(txtEmpID.Text) = "" Then
            Page.ClientScript.RegisterStartupScript(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Vendor ID is a required field and cannot be left blank.'); </script>")
            Return False
        ElseIf ff_IsDuplicateEmployeeID(Session("txtEmpID")) Then
            fp_ClickNew()
            Exit Function
        Else
            ' Make sure 'supervisor' cannot be used as a vendor name
            If txtEmpID.Text.ToUpper = "SUPERVISOR" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Vendor ID cannot be Supervisor, It is reserved .'); </script>")
                ' The comparison above uses ToUpper, so 'supervisor' and 'Supervisor' are both
                ' rejected. The form is then reset before returning.
                fp_ClickNew()
                Return False
            End If

            ' Val reads only the leading number, so '12abc' counts as 12 and passes this check.
            ' Only a blank or negative rate is stopped here.
            If txtEmpBR.Text = "" Or Val(txtEmpBR.Text) < 0 Or txtEmpCR.Text = "" Or Val(txtEmpCR.Text) < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Bill Rate and Cost Rate are required fields and cannot be left blank .'); </script>")
                Return False
            Else
                ' An array bound of 4 gives five slots, 0 to 4, and each Other text box is paired
                ' with the type held at the same index in TypeArray.
                Dim TextBoxArray(4) As TextBox
                Dim TypeArray(4) As String

                TextBoxArray(0) = txtEmpOther1
                TextBoxArray(1) = txtEmpOther2
                TextBoxArray(2) = txtEmpOther3
                TextBoxArray(3) = txtEmpOther4
                TextBoxArray(4) = txtEmpOther5

                ' These session entries must be set before saving. ToString on a missing entry
                ' throws here, before the Try, so gp_ExceptionHandler does not handle it.
                TypeArray(0) = Session("VenOther1Type").ToString
                TypeArray(1) = Session("VenOther2Type").ToString
                TypeArray(2) = Session("VenOther3Type").ToString
                TypeArray(3) = Session("VenOther4Type").ToString
                TypeArray(4) = Session("VenOther5Type").ToString

                ' On False nothing has been written yet, and the function returns its default
                ' False.
                If fp_ValidateProjectOther(TextBoxArray, TypeArray) = False Then
                    Exit Function
                End If
            End If

            Try
                'do a try here incase database has corruption
                ls_sql = "SELECT Employee.* FROM Employee WHERE 1 = 2 ;"

                ' WHERE 1 = 2 returns no rows but still gives the adapter the full Employee
                ' schema, so NewRow has every column.
                Dim da As New OleDbDataAdapter(ls_sql, CType(Session("CnGlobal"), OleDbConnection))
                Dim cb As OleDbCommandBuilder
                Dim dt As New DataTable
                Dim dr As DataRow

                ' The command builder derives the INSERT that da.Update runs from the single-table
                ' SELECT *. It must exist before Update is called.
                cb = New OleDbCommandBuilder(da)

                ' Fill on the empty query loads only the column definitions into dt.
                da.Fill(dt)
                dr = dt.NewRow()

                dr("EmployeeID") = txtEmpID.Text
                dr("IsSub") = True 'we will use this the determin if it is a vendor or employee
                ' Each text column passes through gf_ValidateConstraints with the "String" type,
                ' and its result is stored as returned.
                dr("EmpSSN") = gf_ValidateConstraints(txtEmpSS.Text.Trim, "String")
                dr("EmpSalt") = gf_ValidateConstraints(ddEmpName.SelectedValue, "String")
                dr("EmpFName") = gf_ValidateConstraints(txtEmpFName.Text.Trim, "String")
                dr("EmpMI") = gf_ValidateConstraints(txtEmpMI.Text.Trim, "String")
                dr("EmpLName") = gf_ValidateConstraints(txtEmpLName.Text.Trim, "String")
                dr("EmpCompany") = gf_ValidateConstraints(txtCompany.Text.Trim, "String")
                dr("EmpTitle") = gf_ValidateConstraints(txtEmpTitle.Text.Trim, "String")
                dr("EmpStreet") = gf_ValidateConstraints(txtEmpStreet.Text.Trim, "String")
                dr("EmpManager") = gf_ValidateConstraints(txtMangr.Text.Trim, "String")
                dr("EmpStreet2") = gf_ValidateConstraints(txtEmpstreet2.Text.Trim, "String")
                dr("EmpCity") = gf_ValidateConstraints(txtEmpCity.Text.Trim, "String")
                dr("EmpState") = gf_ValidateConstraints(txtEmpState.Text.Trim, "String")
                'gf_CleanPhoneNumber strips formatting out of phone number for storage in back end
                dr("EmpZip") = gf_ValidateConstraints(GeneralProcedures.gf_CleanPhoneNumber(txtEmpZip.Text), "String")
                dr("EmpCountry") = gf_ValidateConstraints(txtEmpCountry.Text.Trim, "String")
                dr("EmpHPhone") = gf_ValidateConstraints(GeneralProcedures.gf_CleanPhoneNumber(txtEmpPhone.Text), "String")
                dr("EmpExtension") = gf_ValidateConstraints(txtEmpExt.Text.Trim, "String")
                dr("EmpHFax") = gf_ValidateConstraints(GeneralProcedures.gf_CleanPhoneNumber(txtEmpFax.Text), "String")
                dr("MobileNumber") = gf_ValidateConstraints(GeneralProcedures.gf_CleanPhoneNumber(txtMobNo.Text), "String")
                dr("EmpEmail") = gf_ValidateConstraints(txtEmpEmail.Text.Trim, "String")
                dr("EmpOther1") = gf_ValidateConstraints(txtEmpOther1.Text.Trim, "String")
                dr("EmpOther2") = gf_ValidateConstraints(txtEmpOther2.Text.Trim, "String")
                dr("Status") = gf_ValidateConstraints(ddEmpStatus.SelectedValue, "String")
                dr("EmpNSS") = gf_ValidateConstraints(ddEmpSecurity.SelectedValue, "String")

                ' gp_SaveEmployeeSecurity reads the security choice from this session entry, so it
                ' must be set here, before that call further down.
                Session("ddEmpSecurity") = dr("EmpNSS")
                dr("BQUser") = chkEmpBQUser.Checked
                ' EmpRole and SubmitTo store the dropdown index, not its value, so reordering
                ' those lists changes what saved rows mean.
                dr("EmpRole") = ddEmpRole.SelectedIndex
                dr("SubmitTo") = ddSubmitTo.SelectedIndex
                ' A blank overtime rate is stored as 0 and a blank overhead factor as 1. The
                ' default is written back into the text box first, so the page shows what was
                ' stored.
                dr("EmpBillRate") = Math.Abs(CDbl(txtEmpBR.Text))
                'Make sure something gets stored in Overtime bill rate
                If Trim(txtEmpBROT.Text) = "" Then txtEmpBROT.Text = "0"
                dr("EmpOTBillRate") = Math.Abs(CDbl(txtEmpBROT.Text))
                dr("EmpCostRate") = Math.Abs(CDbl(txtEmpCR.Text))
                'Make sure something gets stored in overtime cost rate
                If Trim(txtEmpCROT.Text) = "" Then txtEmpCROT.Text = "0"
                dr("EmpOTCostRate") = Math.Abs(CDbl(txtEmpCROT.Text))
                If Trim(txtOverHeadMult.Text) = "" Then txtOverHeadMult.Text = "1"
                dr("OverheadFactor") = Math.Abs(CDbl(txtOverHeadMult.Text))

                ' If any hire dropdown is still at its placeholder, today's date is used. For
                ' example, a month chosen with the day left at DD still gives today, not a partial
                ' date. gf_ConvertDateToString takes day, month and year in that order.
                If ddHireMonth.SelectedValue = "MM" Or ddHireDay.SelectedValue = "DD" Or ddHireYear.SelectedValue = "YYYY" Then
                    ls_empBillDate = GeneralProcedures.gf_ConvertDateToString(CStr(Date.Today.Day),
                                                       CStr(Date.Today.Month),
                                                       CStr(Date.Today.Year))
                Else
                    ls_empBillDate = GeneralProcedures.gf_ConvertDateToString(ddHireDay.SelectedItem.Text,
                                                       ddHireMonth.SelectedItem.Text,
                                                       ddHireYear.SelectedItem.Text)
                End If

                dr("EmpDateHired") = ls_empBillDate

                ' The hire check reads SelectedValue but this one reads SelectedItem.Text, so both
                ' the value and the text of the placeholder items must be MM, DD and YYYY. An
                ' incomplete release date is stored as DBNull, which the column must allow.
                If ddReleaseMonth.SelectedItem.Text = "MM" Or ddReleaseDay.SelectedItem.Text = "DD" Or ddReleaseYear.SelectedItem.Text = "YYYY" Then
                    dr("EmpDateReleased") = System.DBNull.Value
                Else
                    ls_empReleaseDate = GeneralProcedures.gf_ConvertDateToString(ddReleaseDay.SelectedItem.Text,
                                                      ddReleaseMonth.SelectedItem.Text,
                                                      ddReleaseYear.SelectedItem.Text)
                    dr("EmpDateReleased") = ls_empReleaseDate
                End If

                dr("EmpContact") = gf_ValidateConstraints(txtEmpDetFName.Text.Trim, "String")
                dr("EmpContactRelation") = gf_ValidateConstraints(txtEmpRelation.Text.Trim, "String")
                dr("EmpContactPhone") = gf_ValidateConstraints(GeneralProcedures.gf_CleanPhoneNumber(txtEmpPh.Text), "String")
                dr("EmpReminderOnOff") = chkEmpDate.Checked
                dr("EmpLoadReminder") = chkEmpRemind.Checked
                dr("EmpReminderMessage") = gf_ValidateConstraints(txtEmpRemindMess.Text.Trim, "String")
                dr("EmpOther3") = gf_ValidateConstraints(txtEmpOther3.Text.Trim, "String")
                dr("EmpOther4") = gf_ValidateConstraints(txtEmpOther4.Text.Trim, "String")
                dr("EmpOther5") = gf_ValidateConstraints(txtEmpOther5.Text.Trim, "String")
                ' LastUpdated is stored in UTC, converting the local Now with the machine's
                ' current time zone.
                dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                dt.Rows.Add(dr)

                ' Update sends the one added row through the builder's insert. A key or constraint
                ' error throws into the outer Catch before any group or security row exists.
                da.Update(dt)

                da.Dispose()
                da = Nothing
                dt.Dispose()
                dt = Nothing
                cb.Dispose()
                cb = Nothing
                dr = Nothing

                Dim gID As System.Guid
                ' The new GUID text becomes EGDetailID of the group row. It and the fixed group
                ' name are joined into the SQL, while the ID is bound as a parameter.
                gID = System.Guid.NewGuid()

                '   2. Save an entry into the EmployeeGroupDetail table that automatically
                '       assigns the new vendor to the default group ALL V

                Dim langIDVal As String

                langIDVal = "INSERT INTO EmployeeGroupDetail(EGDetailID, EmployeeID, EGID) VALUES('" & gID.ToString & "' , ?,'" & "ALL V" & "');"

                ' No Open call is made, so the Session connection must already be open for
                ' ExecuteNonQuery. It is passed as an Object and converted implicitly.
                Dim cmd As New OleDbCommand(langIDVal, Session("cnGlobal"))
                ' OLE DB binds parameters by position, so the @ names are only labels and the
                ' AddWithValue order must follow the ? marks. Appending "" turns a missing session
                ' value into an empty string.
                cmd.Parameters.AddWithValue("@EmployeeID", Session("txtEmpID") & "")
                cmd.ExecuteNonQuery()

                'clean up Command object
                cmd.Dispose()
                cmd = Nothing

                ' This runs after the Employee and group rows are written. If it throws, those
                ' rows stay and the outer Catch returns False.
                gp_SaveEmployeeSecurity()

                'Assign the Web User Privileges
                If chkWebUser.Checked = True Then
                    ' The product code in Session("ProdCode") is stored in Misc1, so this counts
                    ' the web users already assigned to that product.
                    langIDVal = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.Misc1 = ?;"

                    cmd = New OleDbCommand(langIDVal, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@Misc1", Session("ProdCode") & "")
                    If Not IsDBNull(cmd.ExecuteScalar) Then
                        ll_count = cmd.ExecuteScalar
                    End If


                    ' For example, a count of 3 with a paid limit of 3 takes this branch. No web
                    ' user row is added, but the vendor is already saved, as the alert says, and
                    ' the function still returns True.
                    If ll_count >= Session("gvi_NumOfPaidWebUsers") Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Status: You Cannot Mark Vendor as BillQuick User as You have already assigned All Paid Users. Record saved successfully'); </script>")
                    Else 'Else add theLogin information.
                        langIDVal = "INSERT INTO WebUsers (EmployeeID,Misc1) VALUES (?,?);"

                        cmd = New OleDbCommand(langIDVal, Session("cnGlobal"))
                        ' Only the web user row stores the ID upper-cased.
                        cmd.Parameters.AddWithValue("@EmployeeID", UCase(Session("txtEmpID")) & "")
                        cmd.Parameters.AddWithValue("@Misc1", Session("ProdCode") & "")


                        cmd.ExecuteNonQuery()

                        'clean up Command object
                        cmd.Dispose()
                        cmd = Nothing
                    End If
                End If

                'set this to clear all data when scrolling thur listing
                Session("EmpMode") = ""

                Session("NewECloneID") = Session("txtEmpID")

                ' The grid is reloaded at its current page, so the new vendor shows without a page
                ' change.
                fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)

                ' Logging has its own Try, so a failed log write is reported but does not turn a
                ' saved record into a False result.
                Try
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor", "Save", txtEmpID.Text.Trim & " ")
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                End Try

                Return True
            Catch ex As Exception
                ' Any failure after validation is reported here and the default False is returned.
                ' Rows written before the failure are not removed.
                gp_ExceptionHandler(ex)
                Exit Function
            Finally
                ls_sql = Nothing
                langID = Nothing
                ls_empBillDate = Nothing

            End Try
        End If

    End Function

    ''' <summary>
    ''' Counts matches on both the upper-cased and the entered ID. A database error is reported and
    ''' treated as a duplicate.
    ''' </summary>
    Private Function ff_IsDuplicateEmployeeID(ByVal NewEmpID As String) As Boolean
        'if ID is found return True, assuming NO duplicates for emp id
        Dim ls_SQL As String
        ' With 'abc' entered, the two parameters are 'ABC' and 'abc', so either stored form is
        ' found. Whether other mixed cases match depends on the database's comparison rules.
        ls_SQL = "SELECT Count(*) FROM Employee WHERE EmployeeID=? OR EmployeeID=?"

        Dim cmdEmpFound As New OleDbCommand(ls_SQL, Session("cnGlobal"))
        ' ToUpper on a missing Session("txtEmpID") throws here, before the Try, so that error goes
        ' to the caller instead of the Catch below. Trim drops surrounding spaces from both
        ' values.
        cmdEmpFound.Parameters.AddWithValue("@EmployeeIDUpper", Trim(Session("txtEmpID").ToUpper))
        cmdEmpFound.Parameters.AddWithValue("@EmployeeID", Trim(Session("txtEmpID")))
        Try
            ' The count comes back as an Object and is compared with 0 through late binding.
            If cmdEmpFound.ExecuteScalar() > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Vendor ID. Vendor ID must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            'Treat as duplicate so the save does not go ahead
            gp_ExceptionHandler(ex)
            Return True
        Finally
            cmdEmpFound.Dispose()
            cmdEmpFound = Nothing
            ls_SQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Any error inside the Try, including a failed security row write, is passed on to the
    ''' caller.
    ''' </summary>
    Public Sub gp_SaveEmployeeSecurity()
        'Purpose:   Saves the security settings of the vendor, either the defaults or
        '           the settings of the security template selected for the vendor.
        '           The entire settings strings are saved here and fixed up when the
        '           login user's security is loaded.

        If Session("ddEmpSecurity") = "Default" Then
            ' "Default" selects the per-module defaults. Any other value is treated as a
            ' SettingName in EmpSecurityTemplate.
            fp_AssignSecurityDefaults(Session("txtEmpID").ToString)
        Else
            ' assign new or modified security
            Dim lsSettingSpecs As String = String.Empty
            Dim ls_Message As String = String.Empty
            Dim lcmdGetSecuritySettingID As OleDbCommand = Nothing
            Dim lsSQL As String = String.Empty
            Dim lsUserSettings As String = String.Empty
            Dim da_SecurityTemplate As New DataTable
            Dim odda_SeuritySetting As OleDbDataAdapter = Nothing

            Try
                lsSQL = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 " & _
                                    "AND EmployeeID = ?"

                ' Only the module 0 row carries the per-employee first piece of the settings text.
                ' If no such row exists yet, as for a new vendor, that piece is built from
                ' DoEncrypt of the ID followed by '|'.
                lcmdGetSecuritySettingID = New OleDbCommand(lsSQL, Session("cnGlobal"))
                lcmdGetSecuritySettingID.Parameters.AddWithValue("@EmployeeID", Session("txtEmpID").ToString)
                lsUserSettings = lcmdGetSecuritySettingID.ExecuteScalar & ""
                If lsUserSettings.Trim = "" Then
                    'This is an employee without record in securityTbl - Genrate default setting string
                    lsUserSettings = DoEncrypt(Session("txtEmpID").ToString) & "|"

                Else
                    'Get the first part only
                    Dim spltString As String() = Split(lsUserSettings, "|")
                    ' Only the text before the first '|' is kept: a stored 'K|1|0' gives 'K|'.
                    lsUserSettings = spltString(0) & "|"


                End If

                'Now create fullSetting string
                lsSQL = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName=?;"
                ' Every module row of the chosen template is loaded. If the name matches no rows,
                ' no SecurityTable rows are written for this vendor.
                odda_SeuritySetting = New OleDbDataAdapter(lsSQL, CType(Session("cnGlobal"), OleDbConnection))
                odda_SeuritySetting.SelectCommand.Parameters.AddWithValue("@SettingName", Session("ddEmpSecurity") & "")
                odda_SeuritySetting.Fill(da_SecurityTemplate)

                For liRow As Int32 = 0 To da_SecurityTemplate.Rows.Count - 1
                    ' For module 0, the template's own first piece is replaced by the vendor's.
                    ' Template 'T|1|0' with prefix 'K|' gives 'K|1|0'. If the template text has no
                    ' '|', IndexOf returns -1 and Substring(0) keeps the whole text after 'K|'.
                    If CShort(da_SecurityTemplate.Rows(liRow)(0)) = 0 Then
                        'This is the module record
                        Dim Settngstring As String = da_SecurityTemplate.Rows(liRow)(1) & ""
                        'Remove the first part as it not needed - ID setting
                        Settngstring = Settngstring.Substring(Settngstring.IndexOf("|") + 1)
                        'Add two strings
                        lsSettingSpecs = lsUserSettings & Settngstring & ""

                    Else
                        'Write other module setings
                        lsSettingSpecs = da_SecurityTemplate.Rows(liRow)(1) & ""
                    End If

                    'ff_setSecuritySettings will add/update record in table as needed
                    If ff_setSecuritySettings(CType(da_SecurityTemplate.Rows(liRow)(0), Integer), Session("txtEmpID").ToString, lsSettingSpecs, ls_Message) <> 0 Then
                        ' The first module that fails stops the loop, and rows already written for
                        ' earlier modules remain.
                        Throw New Exception(ls_Message)
                    End If

                Next

            Catch ex As Exception
                ' A bare Throw rethrows with the original stack trace, so the caller's handler
                ' sees where the error arose.
                Throw
            Finally
                If Not odda_SeuritySetting Is Nothing Then
                    odda_SeuritySetting.Dispose()
                End If
                odda_SeuritySetting = Nothing
                da_SecurityTemplate.Dispose()
                da_SecurityTemplate = Nothing
                If Not lcmdGetSecuritySettingID Is Nothing Then
                    lcmdGetSecuritySettingID.Dispose()
                End If
                lcmdGetSecuritySettingID = Nothing

                ' This runs in Finally, so LastEmpSecurity takes the template name even when
                ' writing failed.
                Session("LastEmpSecurity") = Session("ddEmpSecurity")

            End Try


        End If
    End Sub

    ''' <summary>
    ''' Writes modules 0 through 46 inclusive, 47 rows, each built by gf_getDefaultSecuritySettings
    ''' from DoEncrypt of the ID and the "H" argument. The first failure throws its message and
    ''' leaves earlier modules written.
    ''' </summary>
    Public Sub fp_AssignSecurityDefaults(ByVal ls_EmpID As String)
        '---------------------------------------------------------------
        'PURPOSE:    Assigns the default security settings of each module
        '            to the given employee.
        'INPUTS:     ls_EmpID is Employee ID of security record to update  
        '------------------- End of specifications ---------------------
        Dim lsSecuritySettings As String = String.Empty
        Dim ls_Message As String = String.Empty

        For i As Int32 = 0 To 46
            lsSecuritySettings = gf_getDefaultSecuritySettings(DoEncrypt(ls_EmpID), "H", i)
            If ff_setSecuritySettings(i, ls_EmpID, lsSecuritySettings, ls_Message) <> 0 Then Throw New Exception(ls_Message)
        Next

    End Sub

    ''' <summary>
    ''' Returns 0 on success and 1 on failure, with the error text placed in strErrMsg. The callers
    ''' throw that text on failure. An existing row for the module and ID is updated; otherwise one
    ''' is inserted.
    ''' </summary>
    Function ff_setSecuritySettings(ByVal moduleID As Int32, ByVal EmpId As String, ByVal strSettings As String, ByRef strErrMsg As String) As Integer
        'Creates new row if one doesn't exist
        Dim lcmdGetSetting As OleDbCommand = Nothing
        Dim lrdr As OleDbDataReader = Nothing
        Dim lsSQL As String = String.Empty
        Dim lsSQLInsert As String = String.Empty
        Dim lsSQLUpdate As String = String.Empty

        ' A trailing '|' is added when missing, so 'a|b' is stored as 'a|b|' and an empty string
        ' as '|'.
        If Not strSettings.EndsWith("|") Then
            strSettings = strSettings + "|"
        End If
        ' moduleID is an integer, so it is joined into all three statements as digits. The
        ' employee ID and settings are bound as parameters.
        lsSQL = "Select * from SecurityTable where ModuleID="
        lsSQL = lsSQL & moduleID

        lsSQL = lsSQL + " and EmployeeId=?"

        lsSQLInsert = "Insert into SecurityTable(ModuleID,EmployeeID,Settings) values("
        lsSQLInsert = lsSQLInsert & moduleID & ","
        lsSQLInsert = lsSQLInsert + "?,"
        lsSQLInsert = lsSQLInsert + "?)"

        lsSQLUpdate = "Update SecurityTable set Settings="
        lsSQLUpdate = lsSQLUpdate + "? where EmployeeId="
        lsSQLUpdate = lsSQLUpdate + "? and ModuleID="
        lsSQLUpdate = lsSQLUpdate & moduleID & ""

        Try
            lcmdGetSetting = New OleDbCommand(lsSQL, Session("cnGlobal"))
            lcmdGetSetting.Parameters.AddWithValue("@EmployeeID", EmpId & "")
            lrdr = lcmdGetSetting.ExecuteReader()
            ' The reader is closed before the same command is reused for the write, because the
            ' connection stays busy while a reader is open.
            If lrdr.Read() Then
                lrdr.Close()
                lcmdGetSetting.CommandText = lsSQLUpdate
                ' Parameters are cleared and re-added in the order of the new SQL, Settings then
                ' EmployeeID for the update and EmployeeID then Settings for the insert, because
                ' OLE DB binds by position.
                lcmdGetSetting.Parameters.Clear()
                lcmdGetSetting.Parameters.AddWithValue("@Settings", strSettings)
                lcmdGetSetting.Parameters.AddWithValue("@EmployeeID", EmpId & "")
                Try
                    lcmdGetSetting.ExecuteNonQuery()
                    ff_setSecuritySettings = 0
                Catch e As Exception
                    ' A failed write is caught here, returning 1 with the message and stack trace
                    ' in strErrMsg. An error in the SELECT reaches the outer Catch, which does the
                    ' same.
                    ff_setSecuritySettings = 1
                    strErrMsg = e.Message + vbCrLf + "(" & e.StackTrace & ")" + vbCrLf
                End Try
            Else
                lrdr.Close()

                lcmdGetSetting.CommandText = lsSQLInsert
                lcmdGetSetting.Parameters.Clear()
                lcmdGetSetting.Parameters.AddWithValue("@EmployeeID", EmpId & "")
                lcmdGetSetting.Parameters.AddWithValue("@Settings", strSettings)
                Try
                    lcmdGetSetting.ExecuteNonQuery()
                    ff_setSecuritySettings = 0
                Catch e As Exception
                    ff_setSecuritySettings = 1
                    strErrMsg = e.Message + vbCrLf + "(" & e.StackTrace & ")" + vbCrLf
                End Try

            End If
            lcmdGetSetting = Nothing

        Catch e As Exception
            strErrMsg = e.Message + vbCrLf + "(" & e.StackTrace & ")" + vbCrLf
            Return 1
        Finally
            ' This closes the reader when the SELECT or Read threw before it was closed above.
            If Not lrdr Is Nothing Then
                lrdr.Close()
            End If
            If Not lcmdGetSetting Is Nothing Then
                lcmdGetSetting.Dispose()
            End If

        End Try
    End Function

End Class
