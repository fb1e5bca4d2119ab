' Lists the Employee rows flagged IsSub = -1 in a paged DataGrid as vendors, and prepares the
' vendor edit form around that list. Field captions and field types come from the CustomLabel
' table. Client-side script handlers are attached to inputs and buttons, and buttons are enabled
' from permission flags held in Session. Session is the shared state: it supplies the OleDb
' connection, the permission flags and the user ID, and it receives the captions, input masks and
' the SQL used for the grid. The grid's row count and one page of rows are read in two separate
' queries against the same connection.
Imports WebSuite.Usage_stats
Imports GeneralProcedures
Imports WebSuite.csTimeConvert
Imports WebSuite.CRConnectionInfo
Imports WebSuite.clsCountry

Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource.CrystalReportSource

Partial Public Class Vendor_Vendor
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Sets default captions first, then lets CustomLabel rows for the Vendor table override them,
    ''' and finally copies the ones that have on-screen labels onto the form.
    ''' </summary>
    Private Sub fp_GetVendorCustomLabel()
        '====================================================
        ' NAME: fp_GetVendorCustomLabel
        ' DESC: This function is used to initialise variable to store vendor custom labels
        '=====================================================
        Dim lcnCommand As OleDb.OleDbDataReader = Nothing

        ' These defaults are written before the query, so if there is no row, the caption is null,
        ' or the query throws, the caption stays as set here.
        Session("gs_Vendor_CusLabels_1") = "Custom 1"
        Session("gs_Vendor_CusLabels_2") = "Custom 2"
        Session("gs_Vendor_CusLabels_3") = "Custom 3"
        Session("gs_Vendor_CusLabels_4") = "Custom 4"
        Session("gs_Vendor_CusLabels_5") = "Custom 5"
        Session("gs_Vendor_CusLabels_6") = "Ded Amt 1"
        Session("gs_Vendor_CusLabels_7") = "Ded Amt 2"
        Session("gs_Vendor_CusLabels_8") = "Other Hours 1"
        Session("gs_Vendor_CusLabels_9") = "Other Hours 2"
        Session("gs_Vendor_CusLabels_10") = "State"
        Session("gs_Vendor_CusLabels_11") = "Zip"
        Session("gs_Vendor_CusLabels_12") = "Pension"

        ' The five type entries are cleared on every call, so a type read on an earlier request
        ' does not survive when its CustomLabel row is gone.
        Session("VenOther1Type") = ""
        Session("VenOther2Type") = ""
        Session("VenOther3Type") = ""
        Session("VenOther4Type") = ""
        Session("VenOther5Type") = ""
        Dim cusSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Vendor'"
        ' The command runs on the connection kept in Session("cnGlobal"); nothing here opens it,
        ' and ExecuteReader needs it to be open already.
        Dim cmd = New OleDb.OleDbCommand(cusSQL, Session("cnGlobal"))
        Try
            lcnCommand = cmd.ExecuteReader()
            Dim cFieldName As String

            While lcnCommand.Read()
                ' Upper-casing makes the match case-insensitive: a stored name "Other1" is handled
                ' as OTHER1. Names that match no Case are skipped.
                cFieldName = CStr(lcnCommand.Item("cFieldName")).ToUpper()

                Select Case cFieldName
                    Case "OTHER1"
                        ' A null caption keeps the default, so an OTHER1 row with no caption still
                        ' shows "Custom 1".
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_1") = lcnCommand.Item("cFieldCaption")
                        End If
                        ' The type is stored even when the caption is null. Concatenating with ""
                        ' turns a DBNull type into an empty string.
                        Session("VenOther1Type") = lcnCommand.Item("cFieldType") & ""
                    Case "OTHER2"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_2") = lcnCommand.Item("cFieldCaption")
                        End If
                        Session("VenOther2Type") = lcnCommand.Item("cFieldType") & ""
                    Case "OTHER3"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_3") = lcnCommand.Item("cFieldCaption")
                        End If
                        Session("VenOther3Type") = lcnCommand.Item("cFieldType") & ""
                    Case "OTHER4"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_4") = lcnCommand.Item("cFieldCaption")
                        End If
                        Session("VenOther4Type") = lcnCommand.Item("cFieldType") & ""
                    Case "OTHER5"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_5") = lcnCommand.Item("cFieldCaption")
                        End If
                        Session("VenOther5Type") = lcnCommand.Item("cFieldType") & ""
                    ' The deduction, hours, state, zip and pension rows set only a caption; no
                    ' type is stored for them.
                    Case "DEDUCT1AMT"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_6") = lcnCommand.Item("cFieldCaption")
                        End If
                    Case "DEDUCT2AMT"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_7") = lcnCommand.Item("cFieldCaption")
                        End If
                    Case "OTHERHRS1"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_8") = lcnCommand.Item("cFieldCaption")
                        End If
                    Case "OTHERHRS2"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_9") = lcnCommand.Item("cFieldCaption")
                        End If
                    ' The stored field name must include the space, as in "STATE LABEL", to match.
                    Case "STATE LABEL"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_10") = lcnCommand.Item("cFieldCaption")
                        End If
                    Case "ZIP LABEL"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_11") = lcnCommand.Item("cFieldCaption")

                        End If
                    Case "PENSIONPERC"
                        If IsDBNull(lcnCommand.Item("cFieldCaption")) = False Then
                            Session("gs_Vendor_CusLabels_12") = lcnCommand.Item("cFieldCaption")
                        End If
                End Select
            End While
        Catch myerror As Exception
        Finally
            ' Finally runs on success and on error, so the reader is always closed. An OleDb
            ' connection with an open reader cannot run other commands, such as the grid's count
            ' query.
            If lcnCommand IsNot Nothing Then lcnCommand.Close()
            lcnCommand = Nothing
            cmd.Dispose()
            cmd = Nothing
            cusSQL = Nothing

        End Try

        ' The ID caption is built from a separate session value: "Vendor" gives "Vendor ID". An
        ' unset value compares equal to "", so the markup text stays.
        If Session("VNDRCustonLabel") <> "" Then
            lblEmpID.Text = Session("VNDRCustonLabel") & " ID"
        End If

        ' Only captions 1 to 5, 10 and 11 are copied to labels here; captions 6 to 9 and 12 are
        ' only kept in Session.
        If Session("gs_Vendor_CusLabels_1") <> "" Then
            lblEmpOther1.Text = Session("gs_Vendor_CusLabels_1")
        End If
        If Session("gs_Vendor_CusLabels_2") <> "" Then
            lblEmpOther2.Text = Session("gs_Vendor_CusLabels_2")
        End If
        If Session("gs_Vendor_CusLabels_3") <> "" Then
            lblEmpOther3.Text = Session("gs_Vendor_CusLabels_3")
        End If
        If Session("gs_Vendor_CusLabels_4") <> "" Then
            lblEmpOther4.Text = Session("gs_Vendor_CusLabels_4")
        End If
        If Session("gs_Vendor_CusLabels_5") <> "" Then
            lblEmpOther5.Text = Session("gs_Vendor_CusLabels_5")
        End If

        If Session("gs_Vendor_CusLabels_10") <> "" Then
            lblEmpState.Text = Session("gs_Vendor_CusLabels_10")
        End If
        If Session("gs_Vendor_CusLabels_11") <> "" Then
            lblEmpZip.Text = Session("gs_Vendor_CusLabels_11")
        End If


    End Sub

    ''' <summary>
    ''' Sets the starting enabled state of the toolbar: edit actions are off, and clone and group
    ''' follow the session permission flags.
    ''' </summary>
    Private Sub fp_HideShowControls()
        'disable edits/deletes
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        ' The session flags are assigned straight to Enabled. An unset flag is Nothing, which
        ' converts to False and disables the control.
        cmdClone.Enabled = Session("AllowAddNew_Vendor")
        lnkClone.Enabled = Session("AllowAddNew_Vendor")
        cmdGroup.Enabled = Session("AllowGroupToUse_Emp")
        lnkGroup.Enabled = Session("AllowGroupToUse_Emp")

        ' UCase makes the user-ID match case-insensitive. This only ever enables the checkbox; for
        ' other users it keeps whatever state the markup gives it.
        Select Case UCase(Session("gs_UserID"))
            Case "SUPERVISOR"
                chkWebUser.Enabled = True
        End Select

        lnkCovertToEmp.Enabled = False

    End Sub

    ''' <summary>
    ''' Attaches client-side handlers and input masks. Most onclick scripts end in return false,
    ''' which stops the postback, so those buttons act only in the browser.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        'Apply Control Attributes
        btnEmpGeneral.Attributes.Add("onclick", "javascript: showGeneralPanel();return false;")
        btnEmpRate.Attributes.Add("onclick", "javascript: showRateAllowancePanel();return false;")
        btnEmpDetail.Attributes.Add("onclick", "javascript: showDetailPanel();return false;")
        ' Opening a window with a fixed name reuses one popup for repeated clicks, and focus()
        ' brings it to the front.
        cmdGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('VendorGroup.aspx','VendorGroup','status=0,top=100,left=250,toolbar=0,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('VendorGroup.aspx','VendorGroup','status=0,top=100,left=250,toolbar=0,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
        ' The button handles the click itself and returns false, while the link gets the same call
        ' through its href.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/vendor/vendor.htm',false);return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/vendor/vendor.htm',false);")
        txtFind.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return checkSpecialChar(this,event)")
        lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Vendor/VendorClone.aspx','VendorClone','status=0,top=300,left=250,toolbar=0,height=170,scrollbars=0,resizable=0, width=358');Nwnd.focus();return false;")
        cmdClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Vendor/VendorClone.aspx','VendorClone','status=0,top=300,left=250,toolbar=0,height=170,scrollbars=0,resizable=0, width=358');Nwnd.focus();return false;")
        ' The mask found for each field is stored in Session. When gf_SetMaskAttributes returns
        ' False, the box gets the checkPhoneFax keypress handler instead.
        Session("Ven_Zip") = gf_chkMask("Vendor", "Zip")
        If gf_SetMaskAttributes(txtEmpZip, Session("Ven_Zip")) = False Then txtEmpZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        txtEmpSS.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        Session("VenMobile") = gf_chkMask("Vendor", "Mobile")
        If gf_SetMaskAttributes(txtMobNo, Session("VenMobile")) = False Then txtMobNo.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        txtEmpPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        Session("VenPhone") = gf_chkMask("Vendor", "Phone")
        If gf_SetMaskAttributes(txtEmpPhone, Session("VenPhone")) = False Then txtEmpPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        Session("VenFax") = gf_chkMask("Vendor", "Fax")
        If gf_SetMaskAttributes(txtEmpFax, Session("VenFax")) = False Then txtEmpFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        txtEmpEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtEmpEmail.Attributes.Add("onblur", "javascript:validateEmail(this,false)")
        txtEmpEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtEmpEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtEmpEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")
        txtEmpExt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpExt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpExt')")
        txtEmpID.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpLName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpFName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpFName.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpLName.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtCompany.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpTitle.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpTitle.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpStreet.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpStreet.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpstreet2.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpstreet2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCity.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpCity.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCountry.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpCountry.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        ' Attributes.Add replaces an attribute that already has the same name. These two lines
        ' therefore keep the validateEmail onblur and the OpenDefaultEmailClient onkeypress set
        ' above, so the email box is not limited to letters and digits.
        txtEmpEmail.Attributes.Add("onblur", "javascript:validateEmail(this,false)")
        txtEmpEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtEmpOther1.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpOther2.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        ' All three hire-date dropdowns call validateDates2 with the same three control IDs, so
        ' changing any part checks the whole date.
        ddHireDay.Attributes.Add("onchange", "javascript:validateDates2('ddHireDay','ddHireMonth','ddHireYear')")
        ddHireMonth.Attributes.Add("onchange", "javascript:validateDates2('ddHireDay','ddHireMonth','ddHireYear')")
        ddHireYear.Attributes.Add("onchange", "javascript:validateDates2('ddHireDay','ddHireMonth','ddHireYear')")
        ' Each rate box gets three handlers: Focused on focus, RatesEdited on blur, and
        ' ValidateForNumerical on each keyup. The overhead multiplier uses chkOverHeadMult on blur
        ' instead of RatesEdited.
        txtEmpBR.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpBR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpBR')")
        txtEmpBR.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpBR')")

        txtOverHeadMult.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtOverHeadMult.Attributes.Add("onblur", "javascript:chkOverHeadMult('txtOverHeadMult')")
        txtOverHeadMult.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtOverHeadMult')")


        txtEmpBROT.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpBROT.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpBROT')")
        txtEmpBROT.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpBROT')")
        txtEmpCR.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCR')")
        txtEmpCR.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpCR')")
        txtEmpCROT.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCROT.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCROT')")
        txtEmpCROT.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpCROT')")
        txtEmpPh.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        txtEmpDetFName.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpRelation.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpRemindMess.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpOther3.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpOther4.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtEmpOther5.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        'Button MouseOvers
        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")
        cmdNew.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/newglow.gif')")
        cmdNew.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/new.gif')")
        cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/saveglow.gif')")
        cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/save.gif')")
        cmdUpdate.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/updateglow.gif')")
        cmdUpdate.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/update.gif')")
        cmdDelete.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/deleteglow.gif')")
        cmdDelete.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/delete.gif')")
        cmdPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/printglow.gif')")
        cmdPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/print.gif')")
        cmdGroup.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/groupsglow.gif')")
        cmdGroup.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/groups.gif')")
        cmdCancel.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/cancelglow.gif')")
        cmdCancel.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/cancel.gif')")
        cmdClone.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/cloneglow.gif')")
        cmdClone.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/clone.gif')")
        cmdHelp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/helpglow.gif')")
        cmdHelp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/help.gif')")
        ' This script does not return false, so the postback still happens and carries the value 1
        ' in Hidden3.
        cmdPrint.Attributes.Add("onclick", "javascript: document.getElementById('Hidden3').value=1;")
        ' Saving is blocked only when the ID box is exactly empty; a single space passes. The
        ' script finds the box by the ID 'txtEmpID', so it relies on the rendered id matching that
        ' ID.
        cmdSave.Attributes.Add("onclick", "javascript: if(document.getElementById('txtEmpID').value==''){alert('Employee ID is a required field and cannot be left blank.');return false;}")
        lnkSave.Attributes.Add("onclick", "javascript: if(document.getElementById('txtEmpID').value==''){alert('Employee ID is a required field and cannot be left blank.');return false;}")


    End Sub

    ''' <summary>
    ''' Counts the matching rows to size the pager, then fetches one page of rows and binds it. The
    ''' SQL is saved in Session along the way.
    ''' </summary>
    Private Sub fp_PopulateEmpGrid(Optional ByVal PageNumber As Integer = 0)
        ' Both branches end with the index equal to PageNumber. The index is zero-based, so page 3
        ' of the pager is PageNumber 2.
        If PageNumber = 0 Then
            gridEmp.CurrentPageIndex = 0
        Else
            gridEmp.CurrentPageIndex = PageNumber
        End If
        ' SelectedValue is a string and is converted to an integer here, so every entry in ddRows
        ' must be numeric.
        gridEmp.PageSize = ddRows.SelectedValue
        ' The count covers the IsSub = -1 rows with the same Active filter and own-record limit
        ' applied below, and the grid's pager is sized from it through VirtualItemCount.
        Dim lcSQL = "SELECT COUNT(*) FROM Employee WHERE IsSub =-1"
        ' Because of ElseIf, users limited to their own record ignore the Active checkbox; only
        ' unrestricted users can filter by status.
        If Session("AllowReadUpdateDel_For_Emp") = False Then
            lcSQL = lcSQL & " AND Employee.EmployeeID = ?"
        ElseIf chk_Status.Checked = True Then
            lcSQL = lcSQL & " AND Status = 'Active'"
        End If
        Dim lcCmd = New OleDb.OleDbCommand(lcSQL & ";", Session("cnGlobal"))
        ' OleDb binds parameters by position, so this single value fills the one ? placeholder
        ' added above.
        If Session("AllowReadUpdateDel_For_Emp") = False Then lcCmd.Parameters.AddWithValue("?", CStr(Session("gs_UserID")))
        Dim lnRecCount As Integer
        Dim lcClause As String
        Try

            ' ExecuteScalar runs twice: the first result is only tested for DBNull, and the second
            ' is the one stored.
            If Not IsDBNull(lcCmd.ExecuteScalar()) Then
                lnRecCount = lcCmd.ExecuteScalar()
            Else
                lnRecCount = 1
            End If

            lcCmd.Dispose()
            lcCmd = Nothing

            ' VirtualItemCount sets the total the pager works from: with 53 rows and 20 rows per
            ' page, it shows 3 pages even though each fetch returns only one page.
            gridEmp.VirtualItemCount = lnRecCount
            If lnRecCount > 0 Then
                gridEmp.Visible = True
            Else
                gridEmp.Visible = False
                'disable clone
                cmdClone.Enabled = False
                lnkClone.Enabled = False
            End If
            If Session("AllowReadUpdateDel_For_Emp") = False Then
                ' Here the user ID is written into the SQL text, with each quote doubled, so
                ' O'Neil becomes O''Neil inside the literal.
                lcSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status " & _
                                 "FROM Employee WHERE Employee.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND IsSub = -1 "
            Else
                lcSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status " & _
                                  "FROM Employee WHERE IsSub =-1 "
                If chk_Status.Checked = True Then
                    lcSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status " & _
                    "FROM Employee WHERE IsSub=-1 AND Status = 'Active' "
                End If
            End If


            ' The base SELECT is saved without an ORDER BY, separately from the full statement
            ' saved below.
            Session("fs_EmpSelect") = lcSQL

            ' The order clause is appended directly. Each SELECT above ends with a space, so "
            ' ORDER BY ..." joins cleanly; newest LastUpdated comes first by default.
            If Session("fs_EmpOrderBy") <> "" Then
                lcClause = Session("fs_EmpOrderBy")
            Else
                lcClause = " ORDER BY LastUpdated DESC"
            End If

            Session("fs_EmpsSQL") = lcSQL & lcClause & ";"

            ' The page number and page size are passed through so only one page of rows is
            ' fetched. On any error in this block the grid is hidden and the user is alerted.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("fs_EmpsSQL"), PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)
            GeneralProcedures.BindGrid(gridEmp, dt)

        Catch myerror As Exception
            gridEmp.Visible = False
            ' The script key "EmpGridLoadError" registers the alert once per page, and the final
            ' True adds the surrounding script tags.
            ClientScript.RegisterStartupScript(Me.GetType(), "EmpGridLoadError", "alert('The vendor list could not be loaded.');", True)
        Finally
            lcSQL = Nothing
            lcClause = Nothing
            lnRecCount = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Greys out and adds a tooltip to rows whose cell 4 reads exactly "Inactive". Cell 4 must hold
    ''' the status text, so reordering the grid columns breaks the match.
    ''' </summary>
    Protected Sub gridEmp_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmp.ItemDataBound
        If e.Item.Cells(4).Text = "Inactive" Then
            e.Item.ToolTip = "Inactive"
            ' FromArgb takes alpha first, so this is gray 128,128,128 with an alpha of 0.
            e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
        End If
    End Sub
End Class
