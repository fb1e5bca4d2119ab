Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web.UI.WebControls

Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Validates the entry form, works out every ExpenseLog column value from the form, session
    ''' settings, the Project and Expense tables and, when one is set, the project's fee schedule,
    ''' and then runs one UPDATE (pIsExisting True, row keyed by txtELID) or one INSERT (new Guid).
    ''' It returns True only when that statement runs without an exception. Every earlier exit
    ''' returns False, and most of them register a browser alert first.
    ''' </summary>
    Private Function fp_updateEL(ByVal pIsExisting As Boolean) As Boolean

        'Get info from form and update database with new values

        Dim lcSQLString As String
        Dim lcProjectID As String
        Dim lcEmployeeID As String
        Dim lcExpID As String
        Dim lcExpDesc As String
        ' The billable, approved and paid flags hold -1 for yes and 0 for no, the same value
        ' CInt(True) gives in VB. They are written into the SQL text as those numbers.
        Dim lcELBillable As Int16
        Dim lcELApproved As Int16
        Dim lcELPaid As Int16
        Dim lcELMemo As String = String.Empty
        Dim lcELID As String
        Dim lcELDate As String
        Dim lcApprovedBy As String = String.Empty
        Dim lcELTaxFlag As String = String.Empty
        Dim lcCostRate As Decimal
        Dim lcMarkUp As Decimal = 0
        Dim lcTax1 As Decimal
        Dim lcTax2 As Decimal
        Dim lcTax3 As Decimal
        Dim lcXtra As Int16 = 0
        Dim lcApprovalStatus As Int16 = 0
        Dim lcReimbursable As Int16 = 0
        Dim lcCurrentTaxRate As String = String.Empty
        Dim lcDatePaid As String = String.Empty
        Dim lclabel As String = String.Empty
        Dim lclabell As String = String.Empty
        Dim lcAmount As Decimal = 0
        ' The four lcPrevious values are fallbacks for the fee-schedule loop. When a fee-schedule
        ' column is DBNull and the expense or employee has changed, the loop uses these instead.
        ' They keep their default of 0 unless the Expense table or tax blocks set them first.
        Dim lcPreviousCostRate As Decimal
        Dim lcPreviousTax1Rate As Decimal
        Dim lcPreviousTax2Rate As Decimal
        Dim lcPreviousTax3Rate As Decimal
        Dim lcCurrentMarkup As Decimal
        ' True means no memo is stored: the UPDATE sets ELMemo to NULL with ELMemoFlag 0, and the
        ' INSERT writes flag 0 with no ELMemo column. False writes lclabel as the memo with flag
        ' -1.
        Dim lcNeverDisplayMsg As Boolean

        ' The command and reader are used only on the fee-schedule path. The reader is closed in
        ' that path's Finally block.
        Dim objFsCmd As OleDbCommand = Nothing
        Dim objFsReader As OleDbDataReader = Nothing
        Dim lcFSExpID As String = ""
        ' Problems found while parsing tax, markup and cost are appended to lcError without
        ' stopping. The collected text is shown in txtMsg, and the function returns before
        ' anything is written.
        Dim lcError As String = ""
        Dim lcErrorFound As Boolean = False

        'Set return value to False
        fp_updateEL = False

        'Ensure neccessary fields are not left blank
        If txtExpense.Text = String.Empty Or txtEmpProj.Text = String.Empty Or txtEmpProj2.Text = String.Empty Then
            ' Both the button and the link form of Save are disabled, so the user must change the
            ' form before saving again. The function returns False here.
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            fp_updateEL = False
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
            Exit Function
        End If

        'initialize variables

        lcSQLString = String.Empty
        lcProjectID = String.Empty
        lcEmployeeID = String.Empty
        lcExpID = String.Empty
        lcExpDesc = String.Empty
        lcELID = String.Empty
        lcELMemo = String.Empty
        lcELDate = String.Empty
        lcCostRate = 0
        lcMarkUp = 0
        lcTax1 = 0
        lcTax2 = 0
        lcTax3 = 0
        lcELBillable = 0
        lcReimbursable = 0
        lcELPaid = 0

        lcNeverDisplayMsg = False

        ' The ELID comes from a form textbox filled when a grid row was selected. For an update, a
        ' blank value only adds to lcError, so the user sees the message at the error check rather
        ' than here.
        lcELID = txtELID.Text

        If lcELID.Trim = "" And pIsExisting Then
            lcErrorFound = True
            lcError &= "Lost pointer to record. Select data again from grid." & vbCrLf
        End If

        Dim lcLockMessage As String = ""

        'Get Date from Textboxes
        lcELDate = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)

        ' This is the day difference from the entry date to today. CDate(Now.ToShortDateString)
        ' drops the time of day. Positive values are past dates and negative values are future
        ' ones: an entry three days ago gives 3, and one due in two days gives -2.
        Dim lcDateFlag As Integer = DateDiff(DateInterval.Day, CDate(lcELDate), CDate(Now.ToShortDateString))

        'check for date restrictions
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            ' The age limits are read from the session and applied only when the user is not
            ' allowed to go beyond the system date settings. CInt on a missing session value gives
            ' 0, which would reject every non-today date.
            Dim lcOlderDays As Integer = CInt(Session("DATE_ENT_OLDER_EXP"))
            Dim lcGreaterDays As Integer = CInt(Session("DATE_ENT_GREATER_EXP"))

            Select Case lcDateFlag
                Case 0
                'do nothing
                Case Is > 0
                    ' The limit is inclusive. With lcOlderDays = 30, an entry 30 days old passes
                    ' and one 31 days old is rejected. The "\n" inside lcMessage is a JavaScript
                    ' escape, so the alert shows two lines.
                    If lcDateFlag > lcOlderDays Then
                        Dim lcMessage As String
                        lcMessage = "Your securtiy settings restrict you from recording a expense entry \n"
                        lcMessage = lcMessage & "that is more than " & CStr(lcOlderDays) & " days old."

                        Page.ClientScript.RegisterStartupScript(GetType(ExpenseLogPage2), "Alert1Message", "<script language=Javascript>alert('" & lcMessage & "') </script>")

                        Return False
                    End If
                Case Is < 0
                    ' The negative difference is flipped to a positive count of days ahead. With
                    ' lcGreaterDays = 7, an entry 8 days in the future gives -8, and since 8 > 7
                    ' it is rejected.
                    If lcDateFlag * -1 > lcGreaterDays Then
                        Dim lcMessage As String
                        lcMessage = "Your securtiy settings restrict you from recording a expense entry \n"
                        lcMessage = lcMessage & "that is more than " & CStr(lcGreaterDays) & " days in advance."

                        Page.ClientScript.RegisterStartupScript(GetType(ExpenseLogPage2), "Alert1Message", "<script language=Javascript>alert('" & lcMessage & "') </script>")

                        Return False
                    End If
            End Select
        End If

        'Get values from the current row
        lcEmployeeID = ""
        lcProjectID = ""

        ' The meaning of the two textboxes depends on the view mode. Indexes 0 and 2 put the
        ' employee in txtEmpProj and the project in txtEmpProj2, and index 1 swaps them. Any other
        ' index leaves both IDs empty, so the next check returns False with no message.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            lcEmployeeID = txtEmpProj.Text
            lcProjectID = txtEmpProj2.Text
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lcEmployeeID = txtEmpProj2.Text
            lcProjectID = txtEmpProj.Text
        End If

        lcExpID = txtExpense.Text

        If lcEmployeeID = "" Or lcProjectID = "" Or lcExpID = "" Then
            Return False
        End If

        'escape quotes for use in SQL text
        Dim lcExpIDSql As String = Replace(lcExpID, "'", "''")
        Dim lcProjectIDSql As String = Replace(lcProjectID, "'", "''")
        Dim lcEmployeeIDSql As String = Replace(lcEmployeeID, "'", "''")
        Dim lcELIDSql As String = Replace(lcELID, "'", "''")

        'set billable conditions 
        If Session("giELAccesBillCol") = False Then ' if billable column is NOT available
            ' When the billable column is hidden, the flag comes from the Expense row. If the
            ' lookup throws, the entry defaults to billable (-1). The checkbox is then synced so
            ' later steps that read chkBillable see the same value.
            Try
                lcELBillable = gf_ExecuteQueryScalar("SELECT ExpBillable FROM Expense WHERE ExpID = '" & lcExpIDSql & "';", Session("CnGlobal"))
            Catch ex As Exception
                lcELBillable = -1
            End Try

            chkBillable.Checked = (lcELBillable <> 0)

        Else

            ' When the column is visible, an unchecked box leaves lcELBillable at 0 from the
            ' initialization above.
            If chkBillable.Checked = True Then 'if billable column is available
                lcELBillable = -1
            End If

        End If

        'Get value for Description
        Dim lcSQL As String


        If Session("gi_ELAllowDescriptionEdit") = True Then

            ' An editable description is cut to 100 characters before gf_CleanString runs, so the
            ' stored text can be shorter than 100 but not longer from this step. Otherwise the
            ' description is copied from the Expense row.
            lcExpDesc = txtELDescription.Text.Trim

            If lcExpDesc.Length > 100 Then
                lcExpDesc = lcExpDesc.Substring(0, 100)
            End If

            lcExpDesc = gf_CleanString(lcExpDesc)

        Else ' load description from epense

            lcSQL = "SELECT ExpDescription FROM Expense WHERE ExpID = '" & lcExpIDSql & "';"

            lcExpDesc = gf_ExecuteQueryScalar(lcSQL, Session("CnGlobal"))

        End If


        'set value for units 
        Dim lcELUnits As String = txtUnits.Text.Trim

        ' Blank units count as one unit. The text goes through gf_ConvertUSNumToGlobalDecimal
        ' before CDec, and the result is the quantity used in the charge formula and stored as
        ' ELUnits.
        If lcELUnits = "" Then lcELUnits = "1"

        lcAmount = CDec(gf_ConvertUSNumToGlobalDecimal(lcELUnits))


        '/// Check for Budget (project & employee) rule

        'if employee is not eligible to record expense againts this budget

        If ff_CheckBudgetedEmpsOnly(lcProjectID, lcEmployeeID) = False Then
            ' The alert text is built from session custom labels for project, employee and budget.
            ' The entry is refused before any unit, tax or cost work is done.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "BudgetMessage", "<script language=Javascript>alert('You are not allowed to record expense(s) against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to expense entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted.') </script>")
            Return False
        End If

        Dim lcTotalRecordedUnits As Double = 0.0

        'for checking project unit rule
        Dim lcCurrentCustomUnits As Double = Convert.ToDouble(lcAmount)
        ' gp_CheckControlHoursUnits receives the project, employee, expense and ELID. The
        ' condition below then reads lcTotalRecordedUnits, lcControlValue and lcReturnValue after
        ' that call.
        Dim lcControlValue As Double = 0.0
        Dim lcReturnValue As Boolean, lcStopAtLimit As String, lcMsg As String

        'set control value for employee

        gp_CheckControlHoursUnits(Session, lcProjectID, lcEmployeeID, _
                                  lcExpID, -1, lcTotalRecordedUnits, lcControlValue, lcReturnValue, lcELID)

        ' The limit is only tested when a positive control value applies. Example: with a control
        ' of 10, 8 units already recorded and 3 entered, 10 - (8 + 3) = -1, which is over the
        ' limit by 1 unit.
        If lcReturnValue = True AndAlso lcControlValue > 0 AndAlso (lcControlValue - (lcTotalRecordedUnits + lcCurrentCustomUnits)) < 0 Then

            lcStopAtLimit = gf_ExecuteQueryScalar("SELECT StopatCtrlExp FROM Project WHERE ProjectID = '" & lcProjectIDSql & "';", Session("cnGlobal"))

            ' Going over the limit only blocks the save when the project's StopatCtrlExp is "-1".
            ' Otherwise the entry proceeds with no warning.
            If lcStopAtLimit = "-1" Then
                lcMsg = "By recording this expense you have exceeded the assigned " & lcControlValue.ToString & " units "
                lcMsg += "by " & (lcTotalRecordedUnits + lcCurrentCustomUnits - lcControlValue) & " units.\n"
                lcMsg += "The settings for this " & Session("gs_Project_CusLabels_0") & " prevent you from recording expenses beyond the "
                lcMsg += "assigned units. Please contact your supervisor.\n"
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('" & lcMsg & "'); </script>")
                Return False
            End If
        End If

        'AutoApprove=1 if automatically set approved, =0 if No Approval Required

        If pIsExisting = False Then

            ' Only new entries read the project's AutoApproveEL. For updates lcApprovalStatus
            ' stays 0, so the approval checkbox alone decides.
            lcSQL = "SELECT AutoApproveEL FROM Project WHERE ProjectID = '" & lcProjectIDSql & "';"

            lcApprovalStatus = gf_ExecuteQueryScalar(lcSQL, Session("CnGlobal"))

        End If

        ' Any nonzero auto-approve value forces approval. Approved entries get ELPosted = -1 and
        ' ApprovalStatus = 2, and unapproved ones get 0 and 0.
        If lcApprovalStatus = 0 Then 'Auto approval not set

            If chkApproved.Checked = True Then
                lcApprovalStatus = -1
                lcELApproved = 2
            Else
                lcApprovalStatus = 0
                lcELApproved = 0
            End If

        Else

            lcApprovalStatus = -1

            lcELApproved = 2

        End If


        'set value for Reimbursable

        'IF Reimbursable clumn is not available
        If chkReimb.Enabled = False Then

            ' A disabled Reimbursable checkbox means the user cannot set it, so the Expense row
            ' supplies the value. An empty result is stored as 0.
            lcSQLString = "SELECT Reimbursable FROM Expense WHERE ExpID = '" & lcExpIDSql & "';"
            lcSQL = gf_ExecuteQueryScalar(lcSQLString, Session("cnGlobal"))

            'Loads Reimbursable value if Reimbursable checkbox is hidden from the form
            If lcSQL <> "" Then
                lcReimbursable = lcSQL
            Else
                lcReimbursable = 0
            End If

        Else
            ' Assigning the Boolean to an Int16 gives -1 for checked and 0 for unchecked.
            lcReimbursable = chkReimb.Checked
        End If

        If chkPaid.Checked = True Then
            ' A paid entry is always marked reimbursable, whatever the checkbox or Expense row
            ' said. The fee-schedule loop below can still change this.
            lcELPaid = -1
            lcReimbursable = -1
        End If

        'Set Approver name in case of auto approve
        If lcApprovalStatus = -1 Then
            ' The approver is recorded for both auto-approved and manually checked entries,
            ' because both set lcApprovalStatus to -1.
            lcApprovedBy = UCase(Session("gs_UserID"))
        End If

        lcCostRate = 0
        lcTax1 = 0
        lcTax2 = 0
        lcTax3 = 0

        lcSQLString = "SELECT NoTax FROM Project WHERE ProjectID='" & lcProjectIDSql & "';"
        ' When the project's NoTax value is "-1", the three tax blocks below end with zero taxes.
        ' The exception is new entries, which take the tax textboxes as typed.
        Dim lcNoTax As String = gf_ExecuteQueryScalar(lcSQLString, Session("cnGlobal"))

        'Fetch Tax1
        Try
            ' For a new entry on a NoTax project, each tax rate is read from its textbox, with
            ' blank counting as 0. The Tax2 and Tax3 blocks below have empty branches for this
            ' case, so these values stand.
            If (lcNoTax = "-1") AndAlso (pIsExisting = False) Then

                lcTax1 = IIf(txtELTax1.Text.Trim = "", 0, CDec(gf_ConvertUSNumToGlobalDecimal(txtELTax1.Text)))
                lcTax2 = IIf(txtELTax2.Text.Trim = "", 0, CDec(gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text)))
                lcTax3 = IIf(txtELTax3.Text.Trim = "", 0, CDec(gf_ConvertUSNumToGlobalDecimal(txtELTax3.Text)))

            Else

                ' Visible Tax1 field: the typed rate is taken first. A blank box is then set to
                ' "0", and a zero rate means a new entry takes the Expense table's Tax1_Rate while
                ' an existing entry gets 0. A nonzero typed rate is converted only when the
                ' Expense rate is nonzero; otherwise the raw text assigned at the top of the block
                ' is kept.
                If Session("ShowTax1FieldforEE") = True Then
                    If txtELTax1.Text.Trim <> "" Then
                        lcTax1 = txtELTax1.Text
                    End If
                    lcCurrentTaxRate = gf_ExecuteQueryScalar("SELECT Tax1_Rate FROM Expense WHERE ExpID = '" & lcExpIDSql & "';", Session("cnGlobal"))

                    If txtELTax1.Text.Trim = "" Then 'Reload Tax Rate from Expense Table if txtELTax1 Textbox is empty
                        txtELTax1.Text = 0
                    End If
                    If txtELTax1.Text.Trim = "" Or gf_ConvertUSNumToGlobalDecimal(txtELTax1.Text) = 0 Then
                        'Load value form Expense Table

                        If pIsExisting = False Then 'new record
                            lcTax1 = lcCurrentTaxRate
                        Else
                            lcTax1 = 0
                        End If

                    ElseIf lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                        lcTax1 = gf_ConvertUSNumToGlobalDecimal(txtELTax1.Text)
                    End If

                    ' If the session's previous expense or employee differs from the current one,
                    ' the typed value is discarded. The Expense rate is used instead, or 0 when
                    ' NoTax is "-1".
                    If Not Session("PreviousExpID") Is Nothing Then 'Expense Id changes
                        If Session("PreviousExpID") <> lcExpID Then
                            lcTax1 = IIf(lcNoTax = "-1", 0, lcCurrentTaxRate)
                        End If
                    End If

                    If Not Session("PreviousEmpID") Is Nothing Then 'Employee ID changes
                        If Session("PreviousEmpID") <> lcEmployeeID Then
                            lcTax1 = IIf(lcNoTax = "-1", 0, lcCurrentTaxRate)
                        End If
                    End If

                    ' NoTax overrides every assignment above, so on such projects an existing
                    ' entry always gets Tax1 = 0.
                    If lcNoTax = "-1" Then
                        lcTax1 = 0
                    End If

                ElseIf pIsExisting = False Then
                    ' Hidden Tax1 field on a new entry: the Expense rate is used unless it is
                    ' empty or "0", in which case lcTax1 stays 0.
                    lcCurrentTaxRate = gf_ExecuteQueryScalar("SELECT Tax1_Rate FROM Expense WHERE ExpID = '" & lcExpIDSql & "';", Session("cnGlobal"))
                    If lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                        lcTax1 = gf_ConvertUSNumToGlobalDecimal(lcCurrentTaxRate)
                    End If
                Else
                    ' Hidden Tax1 field on an existing entry: the stored ELTax1 is reread. The
                    ' GUID literal depends on the provider: '{...}' for SQL and {guid {...}} for
                    ' any other provider.
                    lcSQLString = "SELECT ELTax1 FROM ExpenseLog WHERE " ' Load values from ExpenseLog values 

                    If Session("gs_DataProvider") = "SQL" Then
                        lcSQLString = lcSQLString & " ELID = '{" & lcELIDSql & "}';"
                    Else
                        lcSQLString = lcSQLString & " ELID = {guid {" & lcELIDSql & "}};"
                    End If

                    lcCurrentTaxRate = gf_ExecuteQueryScalar(lcSQLString, Session("cnGlobal"))

                    If lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                        lcTax1 = gf_ConvertUSNumToGlobalDecimal(lcCurrentTaxRate)
                    End If

                End If

                'to get the Taxes
                lcPreviousTax1Rate = lcCurrentTaxRate


            End If

        Catch ex As Exception
            ' Any exception in the block lands here. It is reported only when the textbox is
            ' non-blank and does not convert to a number. Otherwise the error is ignored, and
            ' lcTax1 keeps whatever was assigned before the throw.
            If txtELTax1.Text.Trim <> "" AndAlso Not IsNumeric(gf_ConvertUSNumToGlobalDecimal(txtELTax1.Text)) Then
                lcErrorFound = True
                lcError &= "Invalid value for Tax field." & vbCrLf
            End If
        End Try


        'Tax2

        Try

            ' This branch is empty because new NoTax entries already took their Tax2 from
            ' txtELTax2 in the Tax1 block.
            If (lcNoTax = "-1") AndAlso (pIsExisting = False) Then

            Else

                If Session("ShowTax2FieldforEE") = True Then
                    If txtELTax2.Text.Trim <> "" Then
                        ' Same flow as Tax1. Here the typed value is converted with
                        ' gf_ConvertUSNumToGlobalDecimal, and the Expense rate is read after a
                        ' blank box has been set to "0".
                        lcTax2 = gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text)
                    End If
                    If txtELTax2.Text.Trim = "" Then 'Reload Tax Rate from Expense Table if txtELTax2 Textbox is empty
                        txtELTax2.Text = 0
                    End If

                    lcCurrentTaxRate = gf_ExecuteQueryScalar("SELECT Tax2_Rate FROM Expense WHERE ExpID = '" & lcExpIDSql & "';", Session("cnGlobal"))

                    If txtELTax2.Text.Trim = "" Or gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text) = 0 Then
                        If pIsExisting = False Then
                            lcTax2 = lcCurrentTaxRate
                        Else
                            lcTax2 = 0
                        End If
                    ElseIf lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                        lcTax2 = gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text)
                    End If

                    If Not Session("PreviousExpID") Is Nothing Then 'Expense Id changes
                        If Session("PreviousExpID") <> lcExpID Then
                            lcTax2 = IIf(lcNoTax = "-1", 0, lcCurrentTaxRate)
                        End If
                    End If

                    If Not Session("PreviousEmpID") Is Nothing Then 'Employee id changes
                        If Session("PreviousEmpID") <> lcEmployeeID Then
                            lcTax2 = IIf(lcNoTax = "-1", 0, lcCurrentTaxRate)
                        End If
                    End If
                    If lcNoTax = "-1" Then
                        lcTax2 = 0
                    End If
                ElseIf pIsExisting = False Then
                    lcCurrentTaxRate = gf_ExecuteQueryScalar("SELECT Tax2_Rate FROM Expense WHERE ExpID = '" & lcExpIDSql & "';", Session("cnGlobal"))

                    If lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                        lcTax2 = gf_ConvertUSNumToGlobalDecimal(lcCurrentTaxRate)
                    End If
                Else
                    lcSQLString = "SELECT ELTax2 FROM ExpenseLog WHERE " ' Load values from ExpenseLog values 

                    If Session("gs_DataProvider") = "SQL" Then
                        lcSQLString = lcSQLString & " ELID = '{" & lcELIDSql & "}';"
                    Else
                        lcSQLString = lcSQLString & " ELID = {guid {" & lcELIDSql & "}};"
                    End If

                    lcCurrentTaxRate = gf_ExecuteQueryScalar(lcSQLString, Session("cnGlobal"))
                    If lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                        lcTax2 = gf_ConvertUSNumToGlobalDecimal(lcCurrentTaxRate)
                    End If

                End If

                'to get the Taxes
                lcPreviousTax2Rate = gf_ConvertUSNumToGlobalDecimal(lcCurrentTaxRate)

            End If

        Catch ex As Exception
            If txtELTax2.Text.Trim <> "" AndAlso Not IsNumeric(gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text)) Then
                lcErrorFound = True
                lcError &= "Invalid value for Tax field." & vbCrLf
            End If
        End Try

        'Tax3
        Try

            If (lcNoTax = "-1") AndAlso (pIsExisting = False) Then

            Else

                ' Same flow as Tax1 and Tax2. The zero test uses CDec on the text directly, and
                ' assignments take the text or rate string without the global-decimal conversion.
                If Session("ShowTax3FieldforEE") = True Then
                    If txtELTax3.Text.Trim <> "" Then
                        lcTax3 = txtELTax3.Text
                    End If
                    If txtELTax3.Text.Trim = "" Then 'Reload Tax Rate from Expense Table if txtELTax3 Textbox is empty
                        txtELTax3.Text = 0
                    End If
                    lcCurrentTaxRate = gf_ExecuteQueryScalar("SELECT Tax3_Rate FROM Expense WHERE ExpID = '" & lcExpIDSql & "';", Session("cnGlobal"))
                    If txtELTax3.Text.Trim = "" Or CDec(txtELTax3.Text) = 0 Then
                        If pIsExisting = False Then
                            lcTax3 = lcCurrentTaxRate
                        Else
                            lcTax3 = 0
                        End If
                    ElseIf lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                        lcTax3 = txtELTax3.Text
                    End If
                    If Not Session("PreviousExpID") Is Nothing Then 'Expense Id Changes
                        If Session("PreviousExpID") <> lcExpID Then
                            lcTax3 = IIf(lcNoTax = "-1", 0, lcCurrentTaxRate)
                        End If
                    End If

                    If Not Session("PreviousEmpID") Is Nothing Then 'Employee Id Changes
                        If Session("PreviousEmpID") <> lcEmployeeID Then
                            lcTax3 = IIf(lcNoTax = "-1", 0, lcCurrentTaxRate)
                        End If
                    End If
                    If lcNoTax = "-1" Then
                        lcTax3 = 0
                    End If
                ElseIf pIsExisting = False Then
                    lcCurrentTaxRate = gf_ExecuteQueryScalar("SELECT Tax3_Rate FROM Expense WHERE ExpID = '" & lcExpIDSql & "';", Session("cnGlobal"))

                    If lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                        lcTax3 = lcCurrentTaxRate
                    End If

                Else
                    lcSQLString = "SELECT ELTax3 FROM ExpenseLog WHERE " ' Load values from ExpenseLog values 

                    If Session("gs_DataProvider") = "SQL" Then
                        lcSQLString = lcSQLString & " ELID = '{" & lcELIDSql & "}';"
                    Else
                        lcSQLString = lcSQLString & " ELID = {guid {" & lcELIDSql & "}};"
                    End If

                    lcCurrentTaxRate = gf_ExecuteQueryScalar(lcSQLString, Session("cnGlobal"))

                    If lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                        lcTax3 = lcCurrentTaxRate
                    End If
                End If

                'to get the Taxes
                lcPreviousTax3Rate = lcCurrentTaxRate

            End If

        Catch ex As Exception
            ' Tax3 parse problems add the same message as Tax1 and Tax2, so one bad field can
            ' produce up to three identical lines.
            If txtELTax3.Text.Trim <> "" AndAlso Not IsNumeric(gf_ConvertUSNumToGlobalDecimal(txtELTax3.Text)) Then
                lcErrorFound = True
                lcError &= "Invalid value for Tax field." & vbCrLf
            End If
        End Try

        '/////////////

        If (lcTax1 = 0) And (lcTax2 = 0) And (lcTax3 = 0) Then
            ' The flag is "0" only when all three rates are zero. For example, Tax1 = 5 with Tax2
            ' = Tax3 = 0 gives "-1".
            lcELTaxFlag = "0"
        Else
            lcELTaxFlag = "-1"
        End If

        'Fetch MarkUP

        Dim lcMarkUpValue As String = txtMU.Text.Trim

        Try

            ' This is a first parse of the typed markup. A blank or non-numeric value throws, the
            ' exception is ignored, and lcMarkUp stays 0 for the checks that follow.
            lcMarkUp = CDec(lcMarkUpValue)
            lcCurrentMarkup = lcMarkUp

        Catch

        End Try

        Try ' Values from Expense table

            ' A blank markup is treated as 0, and the textbox shows it so later CDec calls on
            ' txtMU.Text do not fail.
            If lcMarkUpValue = "" Then

                lcMarkUpValue = "0"
                txtMU.Text = "0"

            End If


            ' A markup that differs from the session's PreviousMarkUP is taken from the textbox.
            ' Otherwise the textbox value is used as given.
            If Not Session("PreviousMarkUP") Is Nothing AndAlso Session("PreviousMarkUP") <> lcMarkUpValue Then 'Markup changes

                lcMarkUp = txtMU.Text.Trim
                lcCurrentMarkup = lcMarkUp

            ElseIf txtMU.Text.Trim = "" Then

                lcSQLString = "SELECT ExpMarkup FROM Expense WHERE ExpID = '" & lcExpIDSql & "';"

                lcSQL = gf_ExecuteQueryScalar(lcSQLString, Session("cnGlobal"))

                If lcSQL = "" Then
                    lcSQL = "0"
                End If

                lcMarkUpValue = lcSQL
                lcMarkUp = lcMarkUpValue
                lcCurrentMarkup = lcMarkUp

            Else

                lcMarkUp = lcMarkUpValue
                lcCurrentMarkup = lcMarkUp

            End If

        Catch ex As OverflowException
            ' Overflow and invalid cast are caught separately so the message can say whether the
            ' markup was too large or not a number. Any other exception type is not caught here.
            lcErrorFound = True
            lcError &= "Value is too large for Mark Up field." & vbCrLf
        Catch ex As InvalidCastException
            lcErrorFound = True
            lcError &= "Invalid value for Mark Up field." & vbCrLf
        End Try

        'Check if Expense Sheet available, else proceed normally

        lcFSExpID = String.Empty

        ' A non-empty FSExpID means the project has a fee schedule. The cost, markup, tax and
        ' reimbursable values are then resolved from matching fee-schedule rows instead of only
        ' the Expense table.
        lcFSExpID = gf_ExecuteQueryScalar("SELECT FSExpID FROM Project WHERE ProjectID='" & lcProjectIDSql & "';", Session("cnGlobal"))


        'Fetch Cost Rate

        lcLockMessage = String.Empty
        Dim lcCostRateValue As String = txtCost.Text.Trim

        If lcFSExpID <> "" Then

            ' A fee-schedule row matches when its expense is the current one directly or through
            ' an expense group, and its employee is the current one directly or through an
            ' employee group. The LEFT JOINs keep rows that have no group.
            Dim lcSql1 As String = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
            lcSql1 += "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
            lcSql1 += "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
            lcSql1 += " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            lcSql1 += "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            lcSql1 += "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            lcSql1 += "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            lcSql1 += "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "

            lcSql1 &= " WHERE ((FSExpID = ?) "
            lcSql1 &= " AND ((fsd.ExpID = ? OR "
            lcSql1 &= "ExpenseGroupDetail.ExpID = ?) AND "
            lcSql1 &= "(fsd.EmployeeID = ? OR "
            lcSql1 &= "EmployeeGroupDetail.EmployeeID = ?)));"

            objFsCmd = New OleDbCommand(lcSql1, Session("CnGlobal"))
            ' OleDb binds "?" placeholders by position, not by name. The expense and employee IDs
            ' are therefore each added twice, in the same order as the five placeholders in the
            ' WHERE clause.
            objFsCmd.Parameters.AddWithValue("@FSExpID", lcFSExpID)
            objFsCmd.Parameters.AddWithValue("@ExpID1", Trim(lcExpID))
            objFsCmd.Parameters.AddWithValue("@ExpID2", Trim(lcExpID))
            objFsCmd.Parameters.AddWithValue("@EmployeeID1", Trim(lcEmployeeID))
            objFsCmd.Parameters.AddWithValue("@EmployeeID2", Trim(lcEmployeeID))

            objFsReader = objFsCmd.ExecuteReader

            Try
            If objFsReader.HasRows Then
                ' Each matching row is processed in turn, and each assigns its values to the same
                ' variables. With several matches, the values assigned by a later row replace
                ' those from earlier rows.
                Do While objFsReader.Read()
                    ' For an existing entry the cost comes from the textbox, with blank or "0"
                    ' meaning 0. For a new entry the fee schedule's ExpCost is used. If ExpCost is
                    ' DBNull, the Expense table rate is used and kept as the fallback for the
                    ' resets below.
                    If pIsExisting Then
                        If txtCost.Text.Trim = "" Or txtCost.Text = "0" Then
                            lcCostRate = 0
                            txtCost.Text = "0"
                        ElseIf lcCostRateValue.Trim <> "" And lcCostRateValue.Trim <> "0" Then
                            lcCostRate = txtCost.Text.Trim
                        End If
                    Else
                        If IsDBNull(objFsReader("ExpCost")) = False Then
                            If objFsReader("ExpCost") & "" <> "" Then
                                lcCostRate = objFsReader("ExpCost") & ""
                            End If
                        Else
                            lcCostRate = Me.ff_GetRatesFromExpenseTable(lcExpID)
                            lcPreviousCostRate = lcCostRate
                        End If

                    End If
                    'reset variable if previous expenditure type id does not match with current expenditure type id
                    If Session("PreviousExpID") <> lcExpID Then
                        ' If the expense or employee has changed since the last load, the
                        ' fee-schedule cost replaces whatever was chosen above. When that cost is
                        ' DBNull, the fallback is used; it is 0 unless a DBNull row already loaded
                        ' it.
                        lcCostRate = IIf(IsDBNull(objFsReader("ExpCost")), lcPreviousCostRate, objFsReader("ExpCost"))
                    End If

                    'reset variable if previous employee id does not match with current employee id
                    If Session("PreviousEmpID") <> lcEmployeeID Then
                        lcCostRate = IIf(IsDBNull(objFsReader("ExpCost")), lcPreviousCostRate, objFsReader("ExpCost"))
                    End If

                    If txtCost.Text.Trim = "" Then
                        txtCost.Text = 0
                    End If

                    ' On a new entry, a positive typed cost wins over the fee schedule. For
                    ' example, fee schedule 25 with 30 typed gives 30.
                    If pIsExisting = False And CDbl(txtCost.Text) > 0 Then
                        lcCostRate = txtCost.Text.Trim
                    End If

                    ' Markup follows the cost rules. Existing entries use the textbox; new entries
                    ' use FSExpMarkup when present. An expense or employee change resets it to
                    ' FSExpMarkup, falling back to the markup parsed earlier when that column is
                    ' DBNull.
                    If pIsExisting Then
                        If txtMU.Text.Trim = "" Or txtMU.Text = "0" Then
                            lcMarkUp = 0
                            txtMU.Text = "0"
                        ElseIf lcMarkUpValue <> "" And lcMarkUpValue <> "0" Then
                            lcMarkUp = txtMU.Text.Trim
                        End If
                    Else
                        If IsDBNull(objFsReader("FSExpMarkup")) = False Then
                            If objFsReader("FSExpMarkup") & "" <> "" Then
                                lcMarkUp = objFsReader("FSExpMarkup") & ""
                            End If
                        End If
                    End If

                    'reset variable if previous expenditure type id does not match with current expenditure type id
                    If Session("PreviousExpID") <> lcExpID Then
                        lcMarkUp = IIf(IsDBNull(objFsReader("FSExpMarkup")), lcCurrentMarkup, objFsReader("FSExpMarkup"))
                    End If

                    'reset variable if previous employee id does not match with current employee id
                    If Session("PreviousEmpID") <> lcEmployeeID Then
                        lcMarkUp = IIf(IsDBNull(objFsReader("FSExpMarkup")), lcCurrentMarkup, objFsReader("FSExpMarkup"))
                    End If

                    If txtMU.Text.Trim = "" Then
                        txtMU.Text = 0
                    End If

                    ' On a new entry with no PreviousMarkUP in the session, a typed markup that
                    ' differs from the Expense table's ExpMarkup replaces the fee-schedule value.
                    ' For example, ExpMarkup 10 with 15 typed gives 15.
                    If Session("PreviousMarkUP") Is Nothing And pIsExisting = False Then
                        lcSQL = gf_ExecuteQueryScalar("SELECT ExpMarkup FROM Expense WHERE ExpID = '" & lcExpIDSql & "';", Session("cnGlobal"))
                        If lcSQL = "" Then
                            lcSQL = "0"
                        End If
                        If lcSQL <> CDec(txtMU.Text.Trim) Then
                            lcMarkUp = txtMU.Text.Trim
                        End If
                    End If


                    ' The fee-schedule tax rates apply only when the project is not NoTax. In this
                    ' loop, lcCurrentTaxRate still holds the value last read by the Tax3 block
                    ' above, and it gates all three typed rates on existing entries.
                    If lcNoTax <> "-1" Then
                        If pIsExisting Then 'Tax1
                            If txtELTax1.Text.Trim = "" Or txtELTax1.Text = "0" Then
                                lcTax1 = 0
                            ElseIf lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                                lcTax1 = txtELTax1.Text
                            End If
                        Else
                            If objFsReader("Tax1_Rate") & "" <> "" Then
                                lcTax1 = objFsReader("Tax1_Rate") & ""
                            End If
                        End If
                        'reset variable if previous expenditure type id does not match with current expenditure type id
                        If Session("PreviousExpID") <> lcExpID Then
                            lcTax1 = IIf(IsDBNull(objFsReader("Tax1_Rate")), lcPreviousTax1Rate, objFsReader("Tax1_Rate"))
                        End If

                        'reset variable if previous employee id does not match with current employee id
                        If Session("PreviousEmpID") <> lcEmployeeID Then
                            lcTax1 = IIf(IsDBNull(objFsReader("Tax1_Rate")), lcPreviousTax1Rate, objFsReader("Tax1_Rate"))
                        End If

                        If txtELTax1.Text.Trim = "" Then
                            txtELTax1.Text = 0
                        End If

                        ' As with cost, a positive typed rate on a new entry wins over the fee
                        ' schedule's Tax1_Rate. The Tax2 and Tax3 sections below repeat this
                        ' pattern.
                        If pIsExisting = False And CDbl(txtELTax1.Text) > 0 Then
                            lcTax1 = txtELTax1.Text.Trim
                        End If


                        If pIsExisting Then 'Tax2
                            If txtELTax2.Text.Trim = "" Or txtELTax2.Text = "0" Then
                                lcTax2 = 0
                            ElseIf lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                                lcTax2 = txtELTax2.Text
                            End If
                        Else
                            If objFsReader("Tax2_Rate") & "" <> "" Then
                                lcTax2 = objFsReader("Tax2_Rate") & ""
                            End If
                        End If
                        'reset variable if previous expenditure type id does not match with current expenditure type id
                        If Session("PreviousExpID") <> lcExpID Then
                            lcTax2 = IIf(IsDBNull(objFsReader("Tax2_Rate")), lcPreviousTax2Rate, objFsReader("Tax2_Rate"))
                        End If

                        'reset variable if previous employee id does not match with current employee id
                        If Session("PreviousEmpID") <> lcEmployeeID Then
                            lcTax2 = IIf(IsDBNull(objFsReader("Tax2_Rate")), lcPreviousTax2Rate, objFsReader("Tax2_Rate"))
                        End If

                        If txtELTax2.Text.Trim = "" Then
                            txtELTax2.Text = 0
                        End If

                        If pIsExisting = False And CDbl(txtELTax2.Text) > 0 Then
                            lcTax2 = txtELTax2.Text.Trim
                        End If


                        If pIsExisting Then 'Tax3
                            If txtELTax3.Text.Trim = "" Or txtELTax3.Text = "0" Then
                                lcTax3 = 0
                            ElseIf lcCurrentTaxRate <> "" And lcCurrentTaxRate <> "0" Then
                                lcTax3 = txtELTax3.Text
                            End If
                        Else
                            If objFsReader("Tax3_Rate") & "" <> "" Then
                                lcTax3 = objFsReader("Tax3_Rate") & ""
                            End If
                        End If
                        'reset variable if previous expenditure type id does not match with current expenditure type id
                        If Session("PreviousExpID") <> lcExpID Then
                            lcTax3 = IIf(IsDBNull(objFsReader("Tax3_Rate")), lcPreviousTax3Rate, objFsReader("Tax3_Rate"))
                        End If

                        'reset variable if previous employee id does not match with current employee id
                        If Session("PreviousEmpID") <> lcEmployeeID Then
                            lcTax3 = IIf(IsDBNull(objFsReader("Tax3_Rate")), lcPreviousTax3Rate, objFsReader("Tax3_Rate"))
                        End If

                        If txtELTax3.Text.Trim = "" Then
                            txtELTax3.Text = 0
                        End If

                        If pIsExisting = False And CDbl(txtELTax3.Text) > 0 Then
                            lcTax3 = txtELTax3.Text.Trim
                        End If

                    End If

                    'if the feesceduledetails isn't NULL grab the value
                    If IsDBNull(objFsReader("Reimbursable")) = False Then
                        If objFsReader("Reimbursable") & "" <> "" Then
                            lcReimbursable = objFsReader("Reimbursable") & ""

                            'if entering existing entry


                            If pIsExisting = True Then

                                If chkReimb.Checked = True Then
                                    lcReimbursable = -1
                                Else
                                    lcReimbursable = 0
                                End If

                            End If

                            If lcReimbursable = -1 Then
                                chkPaid.Checked = True
                            Else
                                lcELPaid = 0
                                chkPaid.Checked = False
                            End If

                        End If
                    End If


                    ' Inside the loop, billable always follows the checkbox. This replaces the
                    ' Expense-table value read earlier when the billable column is hidden,
                    ' although that path also synced the checkbox.
                    If chkBillable.Checked = True Then
                        lcELBillable = -1
                    Else
                        lcELBillable = 0
                    End If

                Loop

                If Not objFsReader Is Nothing Then
                    objFsReader.Close()
                End If

            Else 'no fee schedule entry for this expense and employee

                ' With no matching fee-schedule row, a blank or "0" cost gives 0 for an existing
                ' entry and the Expense table rate for a new one. Any other typed cost is used as
                ' entered.
                If lcCostRateValue = "" Or lcCostRateValue = "0" Then
                    lcCostRateValue = "0"
                    If pIsExisting Then
                        lcCostRate = 0
                        lcCostRateValue = "0"
                    Else
                        lcCostRate = Me.ff_GetRatesFromExpenseTable(lcExpID)
                    End If
                Else
                    lcCostRate = lcCostRateValue
                End If
                If pIsExisting Then
                    ' On an existing entry, a cost that differs from the session's PreviousELCost
                    ' keeps the typed value. If the cost is unchanged but the expense or employee
                    ' differs, the Expense table rate is reloaded and shown in the textbox.
                    If Session("PreviousELCost") <> lcCostRate Then

                        Try

                            lcCostRate = lcCostRateValue

                        Catch ex As OverflowException
                            lcErrorFound = True
                            lcError &= "Value is too large for Cost Rate field." & vbCrLf
                        End Try

                    ElseIf Session("PreviousExpID") <> lcExpID OrElse Session("PreviousEmpID") <> lcEmployeeID Then
                        lcCostRate = Me.ff_GetRatesFromExpenseTable(lcExpID)
                        txtCost.Text = CStr(lcCostRate)
                    End If

                End If

            End If

            Finally
                ' The Finally block closes the reader on every path out of the fee-schedule block,
                ' including exceptions.
                If Not objFsReader Is Nothing Then
                    objFsReader.Close()
                End If
            End Try

        Else 'The view is without FS

            ' Without a fee schedule, the session records the current expense ID. The comparison
            ' further down reads this value back.
            Session("OldExp") = lcExpID.ToString

            If lcCostRateValue = "" Then
                lcCostRateValue = "0"
            End If

            ' A zero or blank cost is replaced by the Expense table's ExpCost, with an empty
            ' result meaning 0. The textbox is updated so the user sees the rate used.
            If CDec(lcCostRateValue.Trim) = 0 Or lcCostRateValue = "" Then

                lcSQLString = "SELECT ExpCost FROM Expense WHERE ExpID = '" & lcExpIDSql & "';"
                lcSQL = gf_ExecuteQueryScalar(lcSQLString, Session("cnGlobal"))

                If lcSQL = "" Then
                    lcSQL = "0"
                End If

                lcCostRate = CDec(lcSQL)
                txtCost.Text = CStr(lcCostRate)

            Else

                ' A nonzero typed cost is converted with CDec. A value too large for Decimal is
                ' reported through lcError instead of being thrown.
                Try

                    If Session("OldExp") = txtExpense.Text Then
                        lcCostRate = CDec(lcCostRateValue)
                    Else
                        lcSQLString = "SELECT ExpCost FROM Expense WHERE ExpID = '" & lcExpIDSql & "';"
                        lcSQL = gf_ExecuteQueryScalar(lcSQLString, Session("cnGlobal"))

                        If lcSQL = "" Then
                            lcSQL = "0"
                        End If

                        lcCostRate = CDec(lcSQL)
                        txtCost.Text = CStr(lcCostRate)
                    End If

                Catch ex As OverflowException
                    lcErrorFound = True
                    lcError &= "Value is too large for Cost Rate field." & vbCrLf
                End Try

            End If

        End If


        'Calculate Change Amount

        Dim lcCalc As String = lcCostRate * lcAmount * (1 + (lcMarkUp / 100)) * (1 + ((lcTax1 + lcTax2 + lcTax3) / 100))
        ' lcCalc is a String, so the product is converted to text and back with CDec. The charge
        ' is cost × units × (1 + markup/100) × (1 + total tax/100). Example: cost 50, units 2,
        ' markup 10, taxes 5/0/0 gives 50 × 2 × 1.1 × 1.05 = 115.5.
        Dim lcChgAmt As Decimal = CDec(lcCalc)

        ' The charge is rounded to the session's No_Decimals setting, then it and the final tax
        ' rates are written back to the form.
        lcChgAmt = Math.Round(lcChgAmt, Session("No_Decimals"))


        txtchgAmt.Text = lcChgAmt
        txtELTax1.Text = lcTax1
        txtELTax2.Text = lcTax2
        txtELTax3.Text = lcTax3

        ' Projects whose ProjectConType is "marketing" or "overhead", in any letter case, can
        ' never hold billable entries. The flag and checkbox are cleared.
        If lcELBillable = -1 Then

            'check for marketing project

            lcSQLString = "SELECT ProjectConType FROM PROJECT WHERE ProjectID = '" & lcProjectIDSql & "';"

            lcSQL = gf_ExecuteQueryScalar(lcSQLString, Session("cnGlobal"))

            Select Case lcSQL.ToLower
                Case "marketing", "overhead"
                    lcELBillable = 0
                    chkBillable.Checked = False
            End Select

        End If


        'set value for memo

        lcELMemo = String.Empty

        ' Memo rules for a new entry: a typed memo is used; if none is typed, the Expense table's
        ' Exp_Memo is used; if both are empty, no memo is stored. All memo text passes through
        ' gf_CleanString.
        lcNeverDisplayMsg = True

        lclabel = ""

        lcELMemo = txtELMemo.Text.Trim

        If Not pIsExisting Then

            If lcELMemo <> "" Then
                lcNeverDisplayMsg = False
                lclabel = gf_CleanString(lcELMemo)

            Else

                Dim lcSql5 As String = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & lcExpIDSql & "';"

                Dim lcSql6 As String = gf_ExecuteQueryScalar(lcSql5, Session("cnGlobal"))

                If lcSql6 <> "" Then
                    lcNeverDisplayMsg = False
                    lclabel = gf_CleanString(lcSql6)
                Else
                    lcNeverDisplayMsg = True
                    lclabel = ""
                End If

            End If


        Else

            ' For an existing entry, the posted field Hidden1 equal to "true" reloads the memo
            ' from the Expense row. If that memo is empty, lcNeverDisplayMsg stays True and the
            ' stored memo is cleared.
            Dim lcSql4 As String = Request.Form("Hidden1") & ""

            If lcSql4 = "true" Then

                Dim lcSql5 As String = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & lcExpIDSql & "';"

                Dim lcSql6 As String = gf_ExecuteQueryScalar(lcSql5, Session("cnGlobal"))

                If lcSql6 <> "" Then
                    lcNeverDisplayMsg = False
                    lclabel = gf_CleanString(lcSql6)
                End If

            ElseIf lcELMemo <> "" Then
                lcNeverDisplayMsg = False
                lclabel = gf_CleanString(lcELMemo)
            Else
                lcNeverDisplayMsg = True
                lclabel = ""
            End If

        End If


        ' This is the single point where the collected tax, markup and cost errors stop the save.
        ' It comes after the form has already been updated with the computed values.
        If lcErrorFound Then
            txtMsg.Text = lcError
            txtMsg.Visible = True
            Return False
        Else
            txtMsg.Visible = False
        End If

        'validation for custom fields
        Dim lcCustomBoxes(2) As TextBox

        ' The three custom textboxes and their session type settings are paired by index and
        ' validated together. On failure, Exit Function returns the False set at the start, and
        ' focus moves to the first box.
        lcCustomBoxes(0) = TxtCstm1
        lcCustomBoxes(1) = TxtCstm2
        lcCustomBoxes(2) = TxtCstm3

        Dim lcCustomFields(2) As String

        lcCustomFields(0) = Session("Other1TypeExpens").ToString
        lcCustomFields(1) = Session("Other2TypeExpens").ToString
        lcCustomFields(2) = Session("Other3TypeExpens").ToString

        Dim lcCustOK As Boolean = fp_ValidateExpense_CustomFields(lcCustomBoxes, lcCustomFields)

        If lcCustOK = False Then
            TxtCstm1.Focus()
            Exit Function
        End If

        'strip bad characters from other fields
        Dim lcOther1 As String = gf_CleanString(TxtCstm1.Text)
        Dim lcOther2 As String = gf_CleanString(TxtCstm2.Text)
        Dim lcOther3 As String = gf_CleanString(TxtCstm3.Text)

        Try

            ' A blank cost textbox forces a zero cost even if a rate was derived above.
            If txtCost.Text.Trim = "" Then
                lcCostRate = 0
            End If

            ' When the cost includes the project's MainExpenseTax, that tax is removed: cost / (1
            ' + tax/100), rounded to the culture's currency digits. Example: 113 with 13% gives
            ' 100. Existing entries are adjusted only when a PreviousELCost exists and differs.
            ' The charge is then recomputed with the same formula.
            If chkCostIncludesMET.Checked Then

                Dim lcMainExpenseTax As String = gf_ExecuteQueryScalar("SELECT MainExpenseTax FROM Project WHERE ProjectID ='" & lcProjectIDSql & "'", Session("cnGlobal"))

                Dim lcValue As Double
                If lcMainExpenseTax.Trim = "" Then
                    lcValue = 0
                Else
                    lcValue = Convert.ToDouble(lcMainExpenseTax) / 100
                End If

                Dim lcNewCostRate As Double = Math.Round(Convert.ToDouble(lcCostRate) / (1 + lcValue), System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)

                If pIsExisting Then
                    If Not Session("PreviousELCost") Is Nothing AndAlso Session("PreviousELCost") <> lcCostRate Then
                        lcCostRate = lcNewCostRate
                        txtCost.Text = CStr(lcCostRate)
                    End If
                Else
                    lcCostRate = lcNewCostRate
                    txtCost.Text = CStr(lcCostRate)
                End If

                ' An OverflowException here leaves lcCostRate and lcChgAmt as they were, and the
                ' save continues.
                lcChgAmt = Convert.ToDecimal(lcCostRate * lcAmount * (1 + (lcMarkUp / 100)) * (1 + ((lcTax1 + lcTax2 + lcTax3) / 100)))
                lcChgAmt = Math.Round(lcChgAmt, Session("No_Decimals"))
                txtchgAmt.Text = lcChgAmt

            End If

        Catch ex As OverflowException
            'no action
        End Try

        'set values for ELExtra and billable 

        If pIsExisting Then

            ' When expenses are not part of the contract, lcXtra mirrors billable (-1 or 0).
            ' Otherwise it follows chkELXtra. For new entries outside a contract, billable is also
            ' reset from its checkbox here.
            If Session("ExpPartofContract") = False Then
                If lcELBillable = 0 Then
                    lcXtra = 0
                Else
                    lcXtra = -1
                End If
            Else
                If chkELXtra.Checked = True Then
                    lcXtra = -1
                Else
                    lcXtra = 0
                End If
            End If

        Else
            If Session("ExpPartofContract") = False Then
                If chkBillable.Checked = True Then
                    lcELBillable = -1
                    lcXtra = -1
                Else
                    lcXtra = 0
                    lcELBillable = 0
                End If
            Else
                If chkELXtra.Checked = True Then
                    lcXtra = -1
                Else
                    lcXtra = 0
                End If
            End If

        End If

        ' The slot order of params (cost, units, markup, three taxes, extra, billable) is the
        ' order ff_ContractAmountSpentByCurrentEntry receives. Changing it changes what each slot
        ' means to that call.
        Dim params(7) As Object

        params(0) = lcCostRate
        params(1) = lcAmount
        params(2) = lcMarkUp
        params(3) = lcTax1
        params(4) = lcTax2
        params(5) = lcTax3
        params(6) = lcXtra
        params(7) = lcELBillable

        Dim lcEAmt As Double = 0
        lcEAmt = ff_ContractAmountSpentByCurrentEntry(Session("ExpPartofContract"), params)

        Dim lcLockValue As Boolean
        ' gf_CheckLockContractAmount receives the amount this entry spends, the session's original
        ' total and lcLockMessage. The session flags checked below decide whether the entry is
        ' refused.
        lcLockValue = gf_CheckLockContractAmount(Session, lcProjectID, CType(Session("CnGlobal"), OleDbConnection), lcEAmt, Session("ELOriginalTotalAmount"), lcELBillable, lcLockMessage, lcFSExpID)

        If lcLockValue Then

            ' The save is blocked only when both the stop-at-limit and contract-over flags are
            ' True. Both flags are reset so the next save starts clean.
            If Session("ELStopAtLimit") = True And Session("IsContractAmtOver") = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('" & lcLockMessage & "'); </script>")
                Session("ELStopAtLimit") = False
                Session("IsContractAmtOver") = False
                Return False
            End If

            If Session("PreventEL") = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('" & lcLockMessage & "'); </script>")
                fp_updateEL = False
                Session("PreventEL") = False
                Exit Function
            End If
        End If

        'initialize variables

        lcSQLString = String.Empty
        Dim lcSQLValues As String = String.Empty
        ' A new Guid is created every time, but it becomes the ELID only on the INSERT path.
        Dim lcNewGuid As Guid = Guid.NewGuid()
        Dim lcUpdateMessage As String = ""
        Dim objCmd1 As New OleDbCommand()

        'Update existing entry

        If pIsExisting = True Then

            lcSQLString = "UPDATE ExpenseLog SET "

            ' JET takes #...# date literals and other providers take quoted strings. Both go
            ' through MakeUSDATE, and LastUpdated is stored in universal time.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lcSQLString = lcSQLString & "ELDate = #" & MakeUSDATE(lcELDate) & "#, "
                lcSQLString = lcSQLString & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "

                If lcELPaid = -1 Then
                    ' The paid date is assembled day-first unless the current culture's short date
                    ' pattern is exactly "M/d/yyyy". This keeps the string's order matching the
                    ' culture before it is converted.
                    If CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
                        lcDatePaid = ddDayPaid.SelectedValue & "/" & ddMonthPaid.SelectedValue & "/" & ddYearPaid.SelectedValue
                    Else
                        lcDatePaid = ddMonthPaid.SelectedValue & "/" & ddDayPaid.SelectedValue & "/" & ddYearPaid.SelectedValue
                    End If

                    lcSQLString = lcSQLString & "DatePaid = #" & MakeUSDATE(lcDatePaid) & "#, "
                End If

            Else
                lcSQLString = lcSQLString & "ELDate = '" & MakeUSDATE(lcELDate) & "', "
                lcSQLString = lcSQLString & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "

                If lcELPaid = -1 Then
                    If CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
                        lcDatePaid = ddDayPaid.SelectedValue & "/" & ddMonthPaid.SelectedValue & "/" & ddYearPaid.SelectedValue
                    Else
                        lcDatePaid = ddMonthPaid.SelectedValue & "/" & ddDayPaid.SelectedValue & "/" & ddYearPaid.SelectedValue
                    End If

                    ' Outside JET the paid date is a parameter. Every AddWithValue must follow the
                    ' same order as the "?" marks it fills, because OleDb binds them by position.
                    lcSQLString = lcSQLString & "DatePaid = ?, "
                    objCmd1.Parameters.AddWithValue("@DatePaid", lcDatePaid)
                End If

            End If

            lcSQLString = lcSQLString & "EmployeeID = ?, "
            objCmd1.Parameters.AddWithValue("@EmployeeID", lcEmployeeID)
            lcSQLString = lcSQLString & "ProjectID = ?, "
            objCmd1.Parameters.AddWithValue("@ProjectID", lcProjectID)
            lcSQLString = lcSQLString & "ExpID = ?, "
            objCmd1.Parameters.AddWithValue("@ExpID", lcExpID)
            lcSQLString = lcSQLString & "ELDescription = ?, "
            objCmd1.Parameters.AddWithValue("@ELDescription", lcExpDesc & "")

            ' ApprovedBy is written only when the entry is approved. An unapproved update leaves
            ' any earlier approver in the row.
            If lcApprovedBy <> String.Empty Then
                lcSQLString = lcSQLString & "ApprovedBy = ?, "
                objCmd1.Parameters.AddWithValue("@ApprovedBy", lcApprovedBy)
            End If

            If lcNeverDisplayMsg = False Then
                lcSQLString = lcSQLString & "ELMemo = ?, "
                objCmd1.Parameters.AddWithValue("@ELMemo", lclabel & "")
                lcSQLString = lcSQLString & "ELMemoFlag = -1, "
            Else
                lcSQLString = lcSQLString & "ELMemo=NULL,"
                lcSQLString = lcSQLString & "ELMemoFlag = 0, "

            End If

            ' Numeric values are inlined as text through gf_ConvertNumToUSDecimal, so the SQL gets
            ' the same decimal format whatever the server culture is.
            lcSQLString = lcSQLString & "ELUnits = " & gf_ConvertNumToUSDecimal(lcAmount) & ", "
            lcSQLString = lcSQLString & "ELCost = " & gf_ConvertNumToUSDecimal(lcCostRate) & ", "
            lcSQLString = lcSQLString & "ELMarkUP = " & gf_ConvertNumToUSDecimal(lcMarkUp) & ", "
            lcSQLString = lcSQLString & "ElchgAmt = " & gf_ConvertNumToUSDecimal(lcChgAmt) & ", "
            lcSQLString = lcSQLString & "ELTax1 = " & gf_ConvertNumToUSDecimal(lcTax1) & ", "
            lcSQLString = lcSQLString & "ELTax2 = " & gf_ConvertNumToUSDecimal(lcTax2) & ", "
            lcSQLString = lcSQLString & "ELTax3 = " & gf_ConvertNumToUSDecimal(lcTax3) & ", "
            lcSQLString = lcSQLString & "ELTaxFlag = " & lcELTaxFlag & ", "
            lcSQLString = lcSQLString & "ELBillable = " & CStr(lcELBillable) & ", "
            lcSQLString = lcSQLString & "ELPosted = " & CStr(lcApprovalStatus) & ", "
            lcSQLString = lcSQLString & "Reimbursable = " & CStr(lcReimbursable) & ", "
            lcSQLString = lcSQLString & "ELPaid = " & CStr(lcELPaid) & ", "
            lcSQLString = lcSQLString & "Other1 = ?,"
            objCmd1.Parameters.AddWithValue("@Other1", lcOther1 & "")
            lcSQLString = lcSQLString & "Other2 = ?,"
            objCmd1.Parameters.AddWithValue("@Other2", lcOther2 & "")
            lcSQLString = lcSQLString & "Other3 = ?,"
            objCmd1.Parameters.AddWithValue("@Other3", lcOther3 & "")
            lcSQLString = lcSQLString & "ELXtra = '" & CStr(lcXtra) & "',"
            lcSQLString = lcSQLString & "ELFlag1 = '" & IIf(chkFlag1.Checked = True, -1, 0) & "',"
            lcSQLString = lcSQLString & "ELFlag2 = '" & IIf(chkFlag2.Checked = True, -1, 0) & "',"
            lcSQLString = lcSQLString & "ELFlag3 = '" & IIf(chkFlag3.Checked = True, -1, 0) & "',"
            lcSQLString = lcSQLString & "ShowMemoOnInvoice = '" & CInt(chkShowELMemoOnInvoice.Checked) & "',"
            lcSQLString = lcSQLString & "ShowMemoOnJournal = '" & CInt(chkShowELMemoOnJournal.Checked) & "',"
            lcSQLString = lcSQLString & "ApprovalStatus = " & CStr(lcELApproved) & " "

            ' The row is matched by ELID, using each provider's GUID literal syntax.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lcSQLString = lcSQLString & " WHERE ELID = {guid {" & lcELIDSql & "}};"
            Else
                lcSQLString = lcSQLString & " WHERE ELID = '{" & lcELIDSql & "}';"
            End If
            ' lclabell carries the entry's ID to fp_AddJournal after the write.
            lclabell = lcELID.ToString
            lcUpdateMessage = "Data Updated Successfully"


        Else

            'Insert into ExpenseLog table
            lcSQLString = "INSERT INTO ExpenseLog("

            If UCase(Session("gs_DataProvider")) = "JET" Then

                ' Columns and values are built in two parallel strings. Each column name must be
                ' appended together with its value and, for "?" values, its parameter in that same
                ' order.
                lcSQLString = lcSQLString & "ELID,"
                lcSQLValues = "{guid {" & lcNewGuid.ToString & "}},"

                lclabell = lcNewGuid.ToString

                lcSQLString = lcSQLString & "LastUpdated,"
                lcSQLValues = lcSQLValues & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#,"

                lcSQLString = lcSQLString & "ELDate,"
                lcSQLValues = lcSQLValues & "#" & MakeUSDATE(lcELDate) & "#,"

                If lcELPaid = -1 Then
                    If CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
                        lcDatePaid = ddDayPaid.SelectedValue & "/" & ddMonthPaid.SelectedValue & "/" & ddYearPaid.SelectedValue
                    Else
                        lcDatePaid = ddMonthPaid.SelectedValue & "/" & ddDayPaid.SelectedValue & "/" & ddYearPaid.SelectedValue
                    End If

                    lcSQLString = lcSQLString & "DatePaid,"
                    lcSQLValues = lcSQLValues & "#" & MakeUSDATE(lcDatePaid) & "#, "
                End If

            Else

                lcSQLString = lcSQLString & "ELID,"
                lcSQLValues = "'{" & lcNewGuid.ToString & "}',"

                lclabell = lcNewGuid.ToString

                lcSQLString = lcSQLString & "LastUpdated,"
                lcSQLValues = lcSQLValues & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"

                lcSQLString = lcSQLString & "ELDate,"
                lcSQLValues = lcSQLValues & "'" & MakeUSDATE(lcELDate) & "',"

                If lcELPaid = -1 Then
                    ' Outside JET the paid date comes from gf_ConvertDateToString, the same helper
                    ' used for the entry date, instead of the culture-based assembly used on the
                    ' JET path.
                    lcDatePaid = gf_ConvertDateToString(ddDayPaid.SelectedValue, ddMonthPaid.SelectedValue, ddYearPaid.SelectedValue)
                    lcSQLString = lcSQLString & "DatePaid,"
                    lcSQLValues = lcSQLValues & "'" & MakeUSDATE(lcDatePaid) & "', "
                End If

            End If

            lcSQLString = lcSQLString & "EmployeeID,"
            lcSQLValues = lcSQLValues & "?,"
            objCmd1.Parameters.AddWithValue("@EmployeeID", lcEmployeeID)
            lcSQLString = lcSQLString & "ProjectID,"
            lcSQLValues = lcSQLValues & "?,"
            objCmd1.Parameters.AddWithValue("@ProjectID", lcProjectID)
            lcSQLString = lcSQLString & "ExpID,"
            lcSQLValues = lcSQLValues & "?,"
            objCmd1.Parameters.AddWithValue("@ExpID", lcExpID)
            lcSQLString = lcSQLString & "ELDescription,"
            lcSQLValues = lcSQLValues & "?,"
            objCmd1.Parameters.AddWithValue("@ELDescription", lcExpDesc & "")

            If lcApprovedBy <> String.Empty Then
                lcSQLString = lcSQLString & "ApprovedBy,"
                lcSQLValues = lcSQLValues & "?,"
                objCmd1.Parameters.AddWithValue("@ApprovedBy", lcApprovedBy)
            End If
            ' New entries always start with ELBilled set to 'N'.
            lcSQLString = lcSQLString & "ELBilled,"
            lcSQLValues = lcSQLValues & "'" & "N" & "',"


            If lcNeverDisplayMsg = False Then

                lcSQLString = lcSQLString & "ELMemo,"
                lcSQLValues = lcSQLValues & "?,"
                objCmd1.Parameters.AddWithValue("@ELMemo", lclabel & "")


                lcSQLString = lcSQLString & "ELMemoFlag,"
                lcSQLValues = lcSQLValues & "-1,"

            Else

                lcSQLString = lcSQLString & "ELMemoFlag,"
                lcSQLValues = lcSQLValues & "0,"

            End If

            lcSQLString = lcSQLString & "ELUnits,"
            lcSQLValues = lcSQLValues & gf_ConvertNumToUSDecimal(lcAmount) & ","

            lcSQLString = lcSQLString & "ELCost,"
            lcSQLValues = lcSQLValues & gf_ConvertNumToUSDecimal(lcCostRate) & ","

            lcSQLString = lcSQLString & "ELMarkup,"
            lcSQLValues = lcSQLValues & gf_ConvertNumToUSDecimal(lcMarkUp) & ","

            lcSQLString = lcSQLString & "ELchgAmt,"
            lcSQLValues = lcSQLValues & gf_ConvertNumToUSDecimal(lcChgAmt) & ","

            lcSQLString = lcSQLString & "ELTax1,"
            lcSQLValues = lcSQLValues & gf_ConvertNumToUSDecimal(lcTax1) & ","

            lcSQLString = lcSQLString & "ELTax2,"
            lcSQLValues = lcSQLValues & gf_ConvertNumToUSDecimal(lcTax2) & ","

            lcSQLString = lcSQLString & "ELTax3,"
            lcSQLValues = lcSQLValues & gf_ConvertNumToUSDecimal(lcTax3) & ","

            lcSQLString = lcSQLString & "ELTaxFlag,"
            lcSQLValues = lcSQLValues & lcELTaxFlag & ","

            lcSQLString = lcSQLString & "ELBillable,"
            lcSQLValues = lcSQLValues & CStr(lcELBillable) & ","

            lcSQLString = lcSQLString & "ApprovalStatus,"
            lcSQLValues = lcSQLValues & CStr(lcELApproved) & ","

            lcSQLString = lcSQLString & "Reimbursable,"
            lcSQLValues = lcSQLValues & CStr(lcReimbursable) & ","

            lcSQLString = lcSQLString & "ELPaid,"
            lcSQLValues = lcSQLValues & CStr(lcELPaid) & ","

            lcSQLString = lcSQLString & "ShowMemoOnInvoice,"
            lcSQLValues = lcSQLValues & CInt(chkShowELMemoOnInvoice.Checked) & ","

            lcSQLString = lcSQLString & "ShowMemoOnJournal,"
            lcSQLValues = lcSQLValues & CInt(chkShowELMemoOnJournal.Checked) & ","

            lcSQLString = lcSQLString & "Other1,"
            lcSQLValues = lcSQLValues & "?,"
            objCmd1.Parameters.AddWithValue("@Other1", lcOther1 & "")
            lcSQLString = lcSQLString & "Other2,"
            lcSQLValues = lcSQLValues & "?,"
            objCmd1.Parameters.AddWithValue("@Other2", lcOther2 & "")
            lcSQLString = lcSQLString & "Other3,"
            lcSQLValues = lcSQLValues & "?,"
            objCmd1.Parameters.AddWithValue("@Other3", lcOther3 & "")
            lcSQLString = lcSQLString & "ELXtra,"
            lcSQLValues = lcSQLValues & "'" & CStr(lcXtra) & "',"

            lcSQLString = lcSQLString & "ELFlag1,"
            lcSQLValues = lcSQLValues & "'" & IIf(chkFlag1.Checked = True, -1, 0) & "',"
            lcSQLString = lcSQLString & "ELFlag2,"
            lcSQLValues = lcSQLValues & "'" & IIf(chkFlag2.Checked = True, -1, 0) & "',"
            lcSQLString = lcSQLString & "ELFlag3,"
            lcSQLValues = lcSQLValues & "'" & IIf(chkFlag3.Checked = True, -1, 0) & "',"


            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then

                lcSQLString = lcSQLString & "CreatedOn,"
                lcSQLValues = lcSQLValues & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "

            Else

                lcSQLString = lcSQLString & "CreatedOn,"
                lcSQLValues = lcSQLValues & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "

            End If

            ' ELPosted is the last column and value, with no trailing comma, so the lists close
            ' cleanly before ") VALUES(".
            lcSQLString = lcSQLString & "ELPosted"
            lcSQLValues = lcSQLValues & CStr(lcApprovalStatus) & ""

            lcSQLString = lcSQLString & ") VALUES(" & lcSQLValues & ");"
            lcUpdateMessage = "Data Saved Successfully"

        End If

        objCmd1.CommandText = lcSQLString
        ' The command runs on the session's shared connection.
        objCmd1.Connection = Session("cnGlobal")

        'Execute lcSQLString
        Try

            ' An existing entry is written only when its date is after the session closing date.
            ' Otherwise the user is alerted and the function returns False.
            If pIsExisting Then

                'remove access to before/after closing date

                If CDate(lcELDate) > Session("gs_ClosingDate") Then

                    objCmd1.ExecuteNonQuery()
                    fp_updateEL = True

                    ' The journal entry and the event-log line follow only a successful
                    ' ExecuteNonQuery. True tells fp_AddJournal that this was an update.
                    Call fp_AddJournal(lclabell, lcNeverDisplayMsg, True)

                    WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Log", "Modify", txtEmpProj.Text)


                Else 'add access to before/after closing date

                    fp_updateEL = False
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Expense Log entries with date prior to " & _
                    "the closing date cannot be updated.'); </script>")

                End If

            Else

                ' A new entry is refused when its date is on or before the closing date. The
                ' comparisons with CDate(Nothing), the default Date value, mean an unset closing
                ' date blocks nothing.
                If CDate(lcELDate) <> CDate(Nothing) AndAlso CDate(Session("gs_ClosingDate")) <> CDate(Nothing) AndAlso CDate(lcELDate) <= CDate(Session("gs_ClosingDate")) Then
                    fp_updateEL = False
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Expense entry date cannot be set to a date older than the closing date.'); </script>")
                Else

                    objCmd1.ExecuteNonQuery()
                    fp_updateEL = True

                    Call fp_AddJournal(lclabell, lcNeverDisplayMsg, False)

                    WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Log", "New", txtEmpProj.Text)

                End If

            End If

        Catch ex As Exception

            ' Any failure during the write or journaling goes to gp_ExceptionHandler and returns
            ' False. The grid refresh below still runs.
            gp_ExceptionHandler(ex)
            fp_updateEL = False

        End Try

        'Refresh the grid with stored value of CurrentIndex
        Call fp_Refresh(gridEL.CurrentPageIndex)

        ' The grid selection is cleared after every attempt, so a following save needs a new row
        ' selection to update.
        gridEL.SelectedIndex = -1

        If pIsExisting = False Then
            ' After an insert, the entry date is remembered in the session, the filter dropdowns
            ' move to that date, and the grid reloads from its first page.
            Session("EL_LastELDate") = lcELDate
            ddMonth.SelectedValue = Month(lcELDate)
            ddDay.SelectedValue = Day(lcELDate)
            ddYear.SelectedValue = Year(lcELDate)
            fp_Refresh(0)
        Else
            fp_Refresh(gridEL.CurrentPageIndex)
        End If

        ' A session value of -1 shows the success text in the browser status bar instead of an
        ' alert. Nothing is shown when the save failed.
        If fp_updateEL = True And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript>window.status='" & lcUpdateMessage & "' </script>")
        ElseIf fp_updateEL = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript>alert('" & lcUpdateMessage & "') </script>")
        End If

    End Function

End Class
