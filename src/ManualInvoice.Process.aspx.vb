Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.Web.UI.HtmlTextWriter
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.ReportAppServer.ClientDoc
Imports CrystalDecisions.ReportAppServer.DataDefModel
Imports CrystalDecisions.ReportAppServer.Controllers

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    Private Shared Property fs_CurrClientID As String
        Get
            Return DirectCast(HttpContext.Current.Session("MInvCurrClientID"), String)
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("MInvCurrClientID") = value
        End Set
    End Property
    'Usage : It used to become true when Manual invoice time and expense details link
    'Check this var. in the page-load event


    Private Sub AutoFill()

        If txtProjectID.Text.Trim = "" Then
            Return
        End If

        ddEstimate.SelectedValue = ""
        ddBudget.SelectedValue = ""
        myTable = CType(Session("MInvmyTable"), DataTable)
        myTable.Clear()
        Dim pstr_TempClientID As String
        Dim pstr_TempCliConID As String
        ' The client and contact IDs are saved before the reset and restored after it, so the same
        ' client stays current through the reload.
        pstr_TempClientID = fs_CurrClientID
        pstr_TempCliConID = fs_CurrCliConID
        fp_ResetGlobalVariables(True)
        fp_ShowAvailableRetainer()
        fs_CurrClientID = pstr_TempClientID
        fs_CurrCliConID = pstr_TempCliConID

        Try
            cmdRefresh.Enabled = False
            lnkRefresh.Enabled = False
            Session("BR_TEDProjectID") = Trim(txtProjectID.Text)
            If Session("BR_TEDProjectID") = "" Then
                Exit Sub
            End If


            Dim ps_DtFrom As String
            Dim ps_DtTo As String
            ps_DtFrom = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            ps_DtTo = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)

            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = 0

            ' CDate throws on a date string it cannot parse. The outer Catch then ends the reload
            ' with the grid already cleared.
            ps_DtFrom = MakeUSDATE(CDate(ps_DtFrom), False)
            ps_DtTo = MakeUSDATE(CDate(ps_DtTo), False)

            ' fb_IsTEELEdited is set just before redirecting to a details page. The reload after
            ' returning skips the status pass so edits made there are kept, and the flag is then
            ' cleared so the next reload runs the pass again.
            If fb_IsTEELEdited = False Then
                fp_ProcessTEELforN()
                ' -1 marks the L pass as done for this load. ff_process and the details links
                ' check for -1 so they do not run fp_CurrTEProcessedForL a second time.
                fi_CurrTEProcessed = -1
                fp_CurrTEProcessedForL(ps_DtFrom, ps_DtTo)
                fi_CurrExpProcessed = -1
                fp_CurrExpProcessedForL(ps_DtFrom, ps_DtTo)
            End If

            fb_IsTEELEdited = False

            '***populate the data grid with the time and expense entries in Grid Sizer N
            fp_PopupateGridTE(False)
            fp_PopupateGridEL(False)


            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1
            ' The page object is rebuilt on every request, so the grid table is put back in
            ' session for the next postback.
            Session("MInvmyTable") = myTable

            'row count of the Manualinvoice Gridview
            Dim li_LastRowNum As Integer = myTable.Rows.Count() - 1
            'if there are no 'billable' time or expense records to process
            'make sure they know that
            If fi_LastRowNum <= 0 Then
                Dim ps_Message As String
                ps_Message = CStr("There are no approved billable time or expense records for this " & Session("gs_Project_CusLabels_0"))
                ps_Message = ps_Message & " for the selected date range."
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & ps_Message & "') </script>")
            End If

            fp_CalcArrayTotsLoop()
            '(Vairable to ensure deletion performed only once)
            If fb_DeleteJournalEntries = True Then
                Dim ls_UpdateQuery As String = "DELETE FROM ProjectJournal WHERE LinkID Like 'ManInv{}'"
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_UpdateQuery)
                fb_DeleteJournalEntries = False
            End If


            cmdRefresh.Enabled = True
            lnkRefresh.Enabled = True
            mskMisc.Focus()
        Catch ex As Exception
        Finally
            ' The buttons are re-enabled here too, so an exception after they were disabled does
            ' not leave them switched off.
            cmdRefresh.Enabled = True
            lnkRefresh.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' The form below will handel the Process Button Click for the manual invoive.
    ''' </summary>
    ''' <param name="Sender"></param>
    ''' <param name="e">The System Event Arguments</param>
    Protected Sub cmdProcess_Click(ByVal Sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcess.Click
        ' If the  Bill Button is clicked without entering Project ID then
        'form will display the error message.from this point execution of code will be stop
        Dim ps_Message As String
        Try
            If txtProjectID.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", CStr("<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an invoice.')</script>"))
            ElseIf lblBalDue.Text.Trim <> "" AndAlso CDbl(lblBalDue.Text) <> 0 Then
                DiablePageControls(False)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' This is the main logic to process and create a draft invoice.
    ''' if the user opts for a custom invoice and if the custom invoice number is
    ''' lower than the least generated invoice number then this can be problematic
    ''' </summary>
    ''' <param name="ConfirmStatus">If false, the processing status of time and expense
    ''' entry record in the database is set to -1 so they do not get charted for a second time
    ''' it is set true when the entries are rejected or confirmed from the custom confirm windows</param>
    ''' <returns>true if Process is Completed</returns>
    ''' <remarks>The Invoice is created. The Tables updated and the Time Entry and Expense entries are set to -1</remarks>
    Private Function ff_process(ByVal ConfirmStatus As Boolean) As Object
        Dim li_RecCount As Integer
        Dim lb_IsRecAvailForM As Boolean

        Dim ld_TransID As Decimal
        Dim ls_InvNoUse As String
        Dim ls_UpdateQuery As String
        Dim ldtb_TempTable As DataTable
        Dim ls_Message As String
        Dim li_Count As Integer
        Dim lb_NewInv As Boolean
        Dim lb_Logged As Boolean


        ff_process = False
        ' ff_DupeInv returns True when the number already exists in TransactionTable, and also
        ' when the lookup throws, so a failed check is treated as a duplicate.
        If (ff_DupeInv() = True) Then


            ' A duplicate is accepted only when it is the invoice already selected in ddInvNum.
            ' That invoice is reversed first, and processing stops if the reversal fails. Any
            ' other existing number, or no selection at all, counts as a new invoice that
            ' collides.
            If ddInvNum.SelectedItem Is Nothing Then
                lb_NewInv = True
            ElseIf (txtInv.Text.Trim <> ddInvNum.SelectedItem.Text) Then
                lb_NewInv = True
            End If
            If (lb_NewInv = True) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script>" & "alert('Duplicate invoice number. Please enter a different invoice number.')" & "</script>")
                Exit Function
            ElseIf (fp_ReverseInvoice(txtInv.Text.Trim) = False) Then
                Exit Function
            End If
        End If


        If Trim(txtProjectID.Text) = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", CStr("<script>" & "alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an invoice.')" & "</script>"))
            Exit Function
        End If

        '------------------put te and el back to neutral if canceling confirmation-----------
        If ConfirmStatus = False Then
            fi_CurrTEProcessed = -1
            fi_CurrExpProcessed = -1

        End If

        '***
        '***we need to change the processing status for the time and expense records to 1 if we are
        '***going to process them.  otherwise we need to set the status to -1 so that they return
        '***to normal
        'if the time entries have not been processed then switch them from 0 to -1
        'if the time entries have been processed then switch them from 1 to 2
        If fi_CurrTEProcessed = 0 Then
            fp_CurrTEProcessedForL("", "")
            'when clicking from grid N to grid L and then to grid M and then clicking process before clicking the grid N or
            'grid L to process.then those entries in grid N are not set as -1
            'Usage: to handle the above scenaio even if user clicks on process the first time from grid M it handles setting the
            'status of grid N
            fi_CurrTEProcessed = -1
        End If
        'if we have been here before because the user is getting ready to process
        'the invoice then the status of each record will still have to be 1 so by
        'by reaching this code a second time we can set the records to 2 so that
        'we know they have been processed
        If fi_CurrExpProcessed = 0 Then
            fp_CurrExpProcessedForL("", "")
            fi_CurrExpProcessed = -1
        End If


        fp_AddNewInv()
        If fb_DeleteJournalEntries = True Then
            ' Journal rows staged under the placeholder LinkID 'ManInv{}' are relinked to the new
            ' invoice number. Quotes are doubled so the number stays inside the SQL literal.
            ls_UpdateQuery = "UPDATE ProjectJournal SET LinkID='" & txtInv.Text.Replace("'", "''") & "' WHERE LinkID='ManInv{}'"
            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_UpdateQuery) > 0 Then
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Manual Invoice", "Bill", txtProjectID.Text)
                lb_Logged = True
            End If
        End If
        ' The invoice is counted as processed once fp_AddNewInv and the relink have run. A failure
        ' in the event-log write below does not change this.
        ff_process = True

        If Session("CustomInvoiceNumber") = True Then
            ' The invoice counter advances only when the user kept the suggested number. For
            ' example, InvNoWithBraces "{1005}" with the text "1005" matches and updates the
            ' counter, while a hand-typed "2001" leaves it unchanged.
            If txtInv.Text.Trim = txtInv.Attributes("InvNoWithBraces").Replace("{", "").Replace("}", "").Trim Then
                ls_UpdateQuery = "Update Project Set InvNum='" & txtInv.Attributes("CustomInvoiceNumber").Replace("'", "''") & "' WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'"
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_UpdateQuery)
            End If
        Else
            If txtInv.Text.Trim = txtInv.Attributes("InvNoWithBraces").Replace("{", "").Replace("}", "").Trim Then
                gp_UpdateInvoiceNum(Session, "INV", txtInv.Attributes("InvNoWithBraces"))
            End If

        End If

        Try
            If lb_Logged = False Then
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Manual Invoice", "Bill", txtProjectID.Text)
            End If
        Catch ex As Exception

        End Try

    End Function
    ''Update time:5/11/05    62
    'Return true if Invoice number to be processed for bill is not a duplicate
    'Otherwise return false.
    Private Function ff_DupeInv() As Boolean
        Dim ipl_DupeInv As OleDbCommand
        Dim ipb_DupeInv As Boolean
        Dim ps_Message As String
        Dim ls_temp As String
        ipl_DupeInv = New OleDbCommand
        ipb_DupeInv = False
        Try
            ' This is set before the query runs, so an exception leaves the result True and the
            ' caller handles the number as a duplicate.
            ipb_DupeInv = True

            Dim ps_BillEntDupeInvCheckSQL As String
            ipl_DupeInv.Connection = CType(Session("cnGlobal"), OleDbConnection)
            ipl_DupeInv.CommandType = CommandType.Text
            ls_temp = Trim(txtInv.Text) + ""
            ' The query below reads txtInv again, so whatever GetNewInvNumberMI leaves in the box
            ' is the number that gets checked.
            If ls_temp = "" Then
                GetNewInvNumberMI()
            End If
            ps_BillEntDupeInvCheckSQL = "SELECT TransactionTable.TransactionInvNum FROM TransactionTable "
            ps_BillEntDupeInvCheckSQL = ps_BillEntDupeInvCheckSQL + "WHERE TransactionTable.TransactionInvNum = "
            ps_BillEntDupeInvCheckSQL = ps_BillEntDupeInvCheckSQL + "?;"
            ipl_DupeInv.CommandText = ps_BillEntDupeInvCheckSQL
            ' OleDb parameters are matched by position, not name. Values must be added in the same
            ' order as the ? marks.
            ipl_DupeInv.Parameters.AddWithValue("?", Trim(txtInv.Text))
            ls_temp = CStr(ipl_DupeInv.ExecuteScalar() & "")
            '-------beginning of M791-unable to use invoice number which is available but already applied on bill----
            If ls_temp <> "" Then
                ' When a typed number collides, the caller shows its own alert, so this one only
                ' appears when the box is still blank.
                If (txtInv.Text.Trim = "") Then
                    ps_Message = "You have entered a duplicate invoice number.\n"
                    ps_Message = ps_Message & "Please select a different invoice number. You can\n"
                    ps_Message = ps_Message & "leave the invoice number blank and Web Suite will\n"
                    ps_Message = ps_Message & "pick one for you automatically.\n\n"


                    '---Duplicate Invoice Alert
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & ps_Message & "'); </script>")
                    ipb_DupeInv = True
                Else
                    ipb_DupeInv = True
                End If
            Else
                ipb_DupeInv = False
            End If

            ipl_DupeInv.Dispose()
        Catch ex As Exception
        Finally
            ' The result is assigned in Finally, so it is returned even when the Catch swallows an
            ' error.
            ff_DupeInv = ipb_DupeInv
            ipl_DupeInv.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' recalculates the invoice when the retainer is changed or one of the subcharges is changed
    ''' </summary>
    ''' <param name="pControlName">The name of that one control</param>
    Private Sub fp_RecalcAmountDue(ByVal pControlName As String)

        ' Any statement that throws, such as a conversion of text that still is not numeric, is
        ' skipped and the next one runs. A bad value can leave a total unchanged instead of
        ' raising an error.
        On Error Resume Next

        Dim ldc_TotalAmountDue As Decimal
        Dim ls_message As String

        ' Values are converted to the local decimal format first, so the IsNumeric checks and CDbl
        ' below read them correctly.
        mskMisc.Text = gf_ConvertUSNumToGlobalDecimal(mskMisc.Text)

        mskDisc.Text = gf_ConvertUSNumToGlobalDecimal(mskDisc.Text)

        mskRetainer.Text = gf_ConvertUSNumToGlobalDecimal(mskRetainer.Text)

        txtRetainage.Text = gf_ConvertUSNumToGlobalDecimal(txtRetainage.Text)
        mskPaidToday.Text = gf_ConvertUSNumToGlobalDecimal(mskPaidToday.Text)
        ''++++++++++Initializing fields with default values if blank or not-numeric body start+++++++++++++++++++++++
        ''This is for error handling in case
        ''the user removes a value from any
        ''textbox,then recalc amount due (by clicking the retainer totals button maybe)
        Dim li_Retout As Double

        li_Retout = 0
        If Not IsNumeric(mskMisc.Text) Then mskMisc.Text = "0"
        If Not IsNumeric(mskDisc.Text) Then mskDisc.Text = "0"
        If Not IsNumeric(mskRetainer.Text) Then mskRetainer.Text = "0"
        If Not IsNumeric(txtRetainage.Text) Then txtRetainage.Text = "0"
        If Not IsNumeric(mskPaidToday.Text) Then mskPaidToday.Text = "0"

        ''++++++++++Initializing fields with default values if blank or not-numeric body end+++++++++++++++++++++++
        ' Set the number in the boxes to currency format

        mskMisc.Text = FormatCurrency(mskMisc.Text,,,,)

        mskDisc.Text = FormatCurrency(mskDisc.Text,,,,)

        mskRetainer.Text = FormatCurrency(mskRetainer.Text,,,,)

        txtRetainage.Text = FormatCurrency(txtRetainage.Text,,,,)
        mskPaidToday.Text = FormatCurrency(mskPaidToday.Text,,,,)

        ''+++++++ if client retainer and Project retainer availabe are blank +++++++++++++++++++++++++++
        ''++++++ set value to 0 then format as currency to avoid format colsole errs++++++++++++++++++++++

        If txtClientRetainer.Text.Trim = "" Then
            txtClientRetainer.Text = FormatCurrency("0",,,,)
        End If
        If txtRetAva.Text.Trim = "" Then
            txtRetAva.Text = FormatCurrency("0",,,,)
        End If

        '===============================
        Dim RefillRetainer As String
        'Check to see if the entered retainer is more than the scheduled amount
        'if it is then display a message to the user and reset the retainer amount to
        'the scheduled amount.
        If CDbl(mskRetainer.Text) > (CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text)) Then
            RefillRetainer = "The retainer amount available for this project is:" & FormatCurrency(CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text))
            RefillRetainer = RefillRetainer & "\nYou are trying to apply a retainer amount of:" & FormatCurrency(CDbl(mskRetainer.Text))
            RefillRetainer = RefillRetainer & "\nThis amount is greater than the available retaineramount."
            RefillRetainer = RefillRetainer & "\nWeb Suite will adjust your entry to match the available retainer amount."
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & RefillRetainer & "') </script>")
            mskRetainer.Text = CStr(CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text))
            mskRetainer.Text = Format(mskRetainer.Text, "Currency")
        End If
        '=========================================


        If CDbl(mskRetainer.Text) > CDbl(txtRetAva.Text) Then
            fi_CurrentPRA = CDbl(txtRetAva.Text)
            fi_CurrentCRA = CDbl(mskRetainer.Text) - fi_CurrentPRA

        Else
            fi_CurrentPRA = CDbl(mskRetainer.Text)
            fi_CurrentCRA = 0
        End If

        Dim tempSubTot As Decimal
        Dim tempTaxTot As Decimal
        Dim tempMiscTot As Decimal
        Dim tempDiscTot As Decimal
        Dim tempRetException As Decimal
        Dim tempRetainerTot As Decimal
        Dim tempRetainageTot As Decimal
        Dim tempPaidTodayTot As Decimal
        If lblsubtotal.Text <> "" Then
            tempSubTot = CDec(lblsubtotal.Text)
        Else
            tempSubTot = 0
        End If

        If lblTax.Text <> "" Then
            tempTaxTot = CDec(lblTaxTot.Text)
        Else
            tempTaxTot = 0
        End If
        If mskMisc.Text <> "" Then
            tempMiscTot = CDec(mskMisc.Text)
        Else
            tempMiscTot = 0
        End If
        If mskDisc.Text <> "" Then
            tempDiscTot = CDec(mskDisc.Text)
        Else
            tempDiscTot = 0
        End If
        If mskRetainer.Text <> "" Then
            tempRetainerTot = CDec(mskRetainer.Text)
        Else
            tempRetainerTot = 0
        End If
        If txtRetainage.Text <> "" Then
            tempRetainageTot = CDec(txtRetainage.Text)
        Else
            tempRetainageTot = 0
        End If
        If mskPaidToday.Text <> "" Then
            tempPaidTodayTot = CDec(mskPaidToday.Text)
        Else
            tempPaidTodayTot = 0
        End If

        ldc_TotalAmountDue = Decimal.Subtract(Decimal.Subtract(Decimal.Add(Decimal.Add(tempSubTot, tempTaxTot), tempMiscTot), tempDiscTot), tempRetainerTot)
        Dim ldc_TotalAmountMinusPaid As Decimal
        'amountDue = (subtotal + tax   +   misc   -    disc   -   retainer)
        'AmountDue_Paid = field_AmountDue - paidToday
        ldc_TotalAmountMinusPaid = Decimal.Subtract(ldc_TotalAmountDue, tempPaidTodayTot)
        lblTotal.Text = "" & FormatCurrency(ldc_TotalAmountDue,,,,)
        ' Balance due also subtracts retainage, which the total does not. Subtotal 1000, tax 80,
        ' misc 20, discount 50 and retainer 100 give a total of 950, and with 200 paid today and
        ' retainage 50 the balance is 700.
        lblBalDue.Text = "" & FormatCurrency(Decimal.Subtract(ldc_TotalAmountMinusPaid, tempRetainageTot),,,,)


        Select Case pControlName
            Case "calTotalAmt_Misc"
                If Trim(mskMisc.Text) = "" Then mskMisc.Text = 0
                mskMisc.Text = FormatCurrency(mskMisc.Text,,,,)
            Case "calTotalAmt_Disc"
                If Trim(mskDisc.Text) = "" Then mskDisc.Text = 0
                mskDisc.Text = FormatCurrency(mskDisc.Text,,,,)
            Case "calTotalAmt_Retainer"
                If Trim(mskRetainer.Text) = "" Then mskRetainer.Text = 0
                mskRetainer.Text = FormatCurrency(mskRetainer.Text,,,,)
            Case "calTotalAmt_PaidToday"
                If Trim(mskPaidToday.Text) = "" Then mskPaidToday.Text = 0
                mskPaidToday.Text = FormatCurrency(mskPaidToday.Text,,,,)
            Case "calTotalAmt_Retainage"
                If Trim(txtRetainage.Text) = "" Then txtRetainage.Text = 0
                txtRetainage.Text = FormatCurrency(txtRetainage.Text)
        End Select


    End Sub
    'When clicking on cell pertaining to expense/T&E (from Grid L/N to Grid M)
    Private Sub fp_TD_Click()
        fb_TEDetailsClicked = True
        On Error GoTo L0
        If txtProjectID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", CStr("<script language=Javascript> alert('Please Select a " & Session("gs_Project_CusLabels_0") & "  to view its Details'); </script>"))
            Exit Sub
        End If
        Session("BR_TEDProjectID") = Trim(txtProjectID.Text)
        ' Entries already marked -1 have had the L pass, so it is not repeated before opening the
        ' details page.
        If fi_CurrTEProcessed = -1 Then


        Else
            fp_CurrTEProcessedForL("", "") 'to pick T&E in Grid L to display
            fi_CurrTEProcessed = -1
        End If

        If Session("BR_TEDProjectID") IsNot Nothing Then
            ' The details page returns here. The session values below restore the project, invoice
            ' number, dates and retainers, since the controls lose their values on redirect.
            Session("ReturnURL") = "ManualInvoice.aspx"
            ' Set so that the reload after returning keeps the edits made on the details page.
            fb_IsTEELEdited = True
            Session("TEProjID") = txtProjectID.Text.Trim
            Session("TEInvNO") = txtInv.Text.Trim
            Session("TEInvNoBraces") = txtInv.Attributes("InvNoWithBraces")
            Dim ps_DtFrom As String = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            Dim ps_DtTo As String = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
            Session("TEdtFrom") = ps_DtFrom
            Session("TEdtTo") = ps_DtTo
            Session("Clientaddress") = lblClient.Text.Trim & ""
            Session("MIClientRet") = txtClientRetainer.Text.Trim
            Session("MIProjRetAva") = txtRetAva.Text.Trim
            Session("chkNonBilllableItems") = chkNonBilllableItems.Checked
            Session("chkShowDates") = chkShowDates.Checked
            Session("TransID") = ddInvNum.SelectedValue
            ' Redirect ends the current request, so no code after it runs on this path.
            Response.Redirect("TEDetails.aspx")
        End If
        Exit Sub
L0:
    End Sub

    Private Sub fp_ED_Click()
        fb_ELDetailsClicked = True
        On Error GoTo L0
        If txtProjectID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", CStr("<script language=Javascript> alert('Please Select a " & Session("gs_Project_CusLabels_0") & "  to view its Details'); </script>"))
            Exit Sub
        End If
        Session("BR_TEDProjectID") = Trim(txtProjectID.Text)

        If fi_CurrExpProcessed = -1 Then
        Else
            fp_CurrExpProcessedForL("", "")
            fi_CurrExpProcessed = -1
        End If

        If Session("BR_TEDProjectID") IsNot Nothing Then
            Session("ReturnURL") = "ManualInvoice.aspx"
            ' Set so that the reload after returning keeps the edits made on the expense details
            ' page.
            fb_IsTEELEdited = True
            Session("TEProjID") = txtProjectID.Text.Trim
            Session("TEInvNO") = txtInv.Text.Trim
            Session("TEInvNoBraces") = txtInv.Attributes("InvNoWithBraces")
            Dim ps_DtFrom As String = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            Dim ps_DtTo As String = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
            Session("TEdtFrom") = ps_DtFrom
            Session("TEdtTo") = ps_DtTo
            Session("Clientaddress") = lblClient.Text.Trim & ""
            Session("MIClientRet") = txtClientRetainer.Text.Trim
            Session("MIProjRetAva") = txtRetAva.Text.Trim
            Session("TransID") = ddInvNum.SelectedValue
            Session("chkNonBilllableItems") = chkNonBilllableItems.Checked
            Session("chkShowDates") = chkShowDates.Checked
            Response.Redirect("ExpDetails.aspx")
        End If
        Exit Sub
L0:
    End Sub


    Protected Sub lnkProcess_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProcess.Click
        ' The link shares the button's handler. cmdProcess_Click does not read its arguments, so
        ' Nothing is passed.
        cmdProcess_Click(Nothing, Nothing)
    End Sub

End Class
