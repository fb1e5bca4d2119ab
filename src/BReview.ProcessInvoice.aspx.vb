Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class BReview
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    'Notes==========================================================================
    'This screen represents the final review and process stage of the Bill creation
    '       process implemented by the project revisions to the
    '       Billing System.
    '
    '           FrmTEInquiry
    '               BR_WorkSheet
    '               BR_Import
    '               BE_TimeInq
    '               BReview
    '
    '   These screens all have certain elements in common.  The idea is that they
    '       can be run via tabs.
    '
    'Modification History=======================================================================================
    '   Date        Reason
    '   20030930    Give warning that Bill is created with 0.00 amount 
    '               notifying user to break down the transaction further.
    '   20031013    Fix problem in processing Joint Invoice More than once.
    '   20050804    Added code to this module for implementing Payment-In-Kind
    '================================================================================================================
#Region "Global Declarations"

    '   This variable will be used to store the Bill and Payment modifications.
    '   This module cannot descriminate between a saved Bill/Payment and an unsaved Bill/Payment.
    '   therefore modified gridBr entries are used - passed via session variable.
    '   If modifying from a JI screen - instead to the "session" variable - use this variable
#End Region

#Region "Form Declarations"
    '==============================================================================
    '   Functions in this Category:
    '
    ' 1.    Sub f_proUpdateLastInvNum(ByVal strInv() as string)
    ' 2.    Sub fp_CalcInvTotals  (ByRef transactionID As Guid, _
    '                              ByRef daTransaction As OleDbDataAdapter, _
    '                              ByVal projectID As String)
    ' 3.    Sub fp_ProcessInvoice()
    ' 4.    Sub fp_ProcessJointInv()
    ' 5.    Function ff_IsAnyJointInvSelected() As Boolean
    ' 6.    Sub fp_ShowExpDetails()
    ' 7.    Sub fp_ToggleJointNormalInv (IsJoint as Boolean)
    ' 8.    Sub fp_SetTemplateCellValue (Byval rowID as integer, _
    '                                Byval controlName as string, _
    '                                Byval value as object, _
    '                                optional Byval isCheckBox as boolean = false)
    ' 9.    Sub fp_ShowTimeDetails()
    ' 10.   Function ff_GetTemplateCellValue (Byval rowID as integer, _
    '                                Byval controlName as string, _
    '                                optional Byval isCheckBox as boolean = false)
    '==============================================================================
#Region "Form References to WebControls in GridBR Template"
#End Region

    ''' <summary>
    ''' Finds the highest number among strInv and stores it inside the braces of
    ''' Session("LastInvNum") when it is larger; the value is not incremented here. All-digit
    ''' entries convert whole. Other entries contribute only the digit run covering their middle
    ''' character, or 0.
    ''' </summary>
    Private Sub f_proUpdateLastInvNum(ByVal strInv() As String)
        '================================================
        '   This procedure updates the last invoice number
        '       based on incrementing the last value.
        '   It is called from the BReview page to set the
        '       lstInv value
        '================================================

        Dim liLInv(strInv.GetUpperBound(0)) As Long

        Try

            Dim liCtr As Int32
            Dim liStartbill As Integer = 0
            Dim liBound As Integer = strInv.GetUpperBound(0)

            For liCtr = liStartbill To liBound
                Dim bIsStringWithNumbers As Boolean = False
                ' An empty entry skips this loop and counts as all digits. The conversion below
                ' then throws, which ends the whole procedure through fp_ExceptionHandler.
                For i As Integer = 0 To strInv(liCtr).Length - 1
                    ' Codes 48 to 57 are the characters "0" to "9".
                    Dim s As Integer = Asc(strInv(liCtr).Substring(i, 1))

                    If (s < 48) Or (s > 57) Then
                        bIsStringWithNumbers = True
                        Exit For
                    End If
                Next
                If bIsStringWithNumbers = False Then
                    liLInv(liCtr) = Convert.ToInt64(strInv(liCtr).Trim)

                Else
                    ' The "/" result is rounded to Integer with banker's rounding. Length 6 gives
                    ' 2.5, which becomes 2; length 8 gives 3.5, which becomes 4.
                    Dim liMid As Integer = (strInv(liCtr).Length - 1) / 2
                    ' -1 means no non-digit was found at or left of the middle. After the +1
                    ' below, the run starts at index 0.
                    Dim liEndIndex As Integer = -1
                    For liLeft As Integer = liMid To 0 Step -1
                        Dim s As Integer = Asc(strInv(liCtr).Substring(liLeft, 1))

                        If (s < 48) Or (s > 57) Then
                            liEndIndex = liLeft
                            Exit For
                        End If
                    Next
                    Dim liMaxOnlyDigitsFromLeft As Integer = 0
                    For j As Integer = liMid To (strInv(liCtr).Length - 1)
                        Dim s As Integer = Asc(strInv(liCtr).Substring(j, 1))

                        If (s < 48) Or (s > 57) Then
                            liMaxOnlyDigitsFromLeft = j
                            Exit For
                        End If
                    Next
                    ' Example: "AB123CD" has middle index 3. The left scan stops at "B" (index 1)
                    ' and the right scan at "C" (index 5), so the start becomes 2 and the
                    ' substring (2, 3) is "123".
                    liEndIndex = liEndIndex + 1
                    ' If no non-digit lies right of the middle, the end stays 0 and the run is
                    ' taken to the end of the string. If the middle character is itself a
                    ' non-digit, the run starts after it and also ends at the string's end; any
                    ' letters there make the conversion fail, and the entry counts as 0.
                    If (liMaxOnlyDigitsFromLeft < liEndIndex) Then
                        liMaxOnlyDigitsFromLeft = strInv(liCtr).Length
                    End If
                    If (liMaxOnlyDigitsFromLeft < liEndIndex) Then
                        liLInv(liCtr) = 0
                    Else
                        Try
                            ' A value beyond the Int64 range, or one with stray characters, throws
                            ' here and counts as 0 instead of stopping the loop.
                            liLInv(liCtr) = Convert.ToInt64(strInv(liCtr).Substring(liEndIndex, liMaxOnlyDigitsFromLeft - liEndIndex))
                        Catch ex As Exception
                            'Most probably input string is not of int64
                            liLInv(liCtr) = 0
                        End Try
                    End If
                End If
            Next

            ' An empty strInv leaves liLInv with no elements, so this read throws and nothing is
            ' saved.
            Dim lastMaxNumber As Int64 = liLInv(0)
            For liCtr = 0 To liLInv.GetUpperBound(0)
                If (lastMaxNumber < liLInv(liCtr)) Then
                    lastMaxNumber = liLInv(liCtr)
                End If
            Next

            Dim hold As String = ""
            Dim strPrefix As String = ""
            Dim strPostFix As String = ""
            Dim strFinal As String

            ' Session("LastInvNum") must hold a "{digits}" section. For "INV{00045}-A", hold =
            ' "INV", strPrefix = "00045" and strPostFix = "-A". Without braces strPrefix stays
            ' empty, CLng below throws, and nothing is saved.
            Dim FinalNumStart As Integer = Session("LastInvNum").IndexOf("{")
            If FinalNumStart >= 0 Then
                Dim FinalNumEnd As Integer = Session("LastInvNum").IndexOf("}", FinalNumStart)
                If FinalNumEnd > 0 And FinalNumEnd > FinalNumStart Then
                    hold = Session("LastInvNum").Substring(0, FinalNumStart)
                    strPrefix = Session("LastInvNum").Substring(FinalNumStart + 1, FinalNumEnd - FinalNumStart - 1)
                    strPostFix = Session("LastInvNum").Substring(FinalNumEnd + 1)
                End If
            End If

            ' The stored number only moves up. An equal or smaller maximum writes the current
            ' value back unchanged.
            If (lastMaxNumber > CLng(strPrefix)) Then
                'Need to add zeros
                Dim padZeros As String = ""
                ' Padding keeps the stored width, so width 5 with 123 gives "00123". A longer
                ' number gets no padding and is never truncated.
                Dim liZeros As Int16 = strPrefix.Length - Convert.ToString(lastMaxNumber).Length
                For liZeroCtr As Int16 = 0 To (liZeros - 1)
                    padZeros = padZeros + "0"
                Next
                strFinal = hold + "{" + padZeros + CStr(lastMaxNumber) + "}" + strPostFix
            Else
                strFinal = hold + "{" + strPrefix + "}" + strPostFix
            End If

            'Update InvoiceNumber in database.
            GeneralProcedures.gp_UpdateInvoiceNum(Session, "INV", strFinal)
            ' Shows the session value as it stands at this point with the braces removed, so
            ' "INV{00045}-A" shows as "INV00045-A".
            lblInvNum.Text = Replace(Replace(Session("LastInvNum"), "{", ""), "}", "")

        Catch ex As Exception
            ' Errors are handled here and not rethrown, so the caller cannot tell whether the
            ' number was saved.
            fp_ExceptionHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes the to-date totals from every other invoiced row of the project and writes them
    ''' onto this transaction's own row. daTransaction belongs to the caller. Its SelectCommand text
    ''' is replaced here and stays replaced after return, and the final Update uses whatever update
    ''' command the caller gave it.
    ''' </summary>
    Private Sub fp_CalcInvTotals _
        (ByRef transactionID As Guid, _
         ByRef daTransaction As OleDbDataAdapter, _
         ByVal projectID As String)
        '==========================================================================================
        'This sub will calculate the invoice totals from the invoice table
        '   and will also retrieve and save the labor and expenses hours and billing rates.
        '   This function will give the correct totals to be saved in transaction table
        '   This procedure is being called from fp_ProcessInvoice procedure once BR_WorkSheet is
        '           called.
        '==========================================================================================
        'This function was moved from BR_WorkSheet Page.  It is being called from
        '       the fp_ProcessInvoice procedure which is executed on the BReview page.
        '=========================================================================================
        Dim cmdGetInvoices As New OleDbCommand
        Dim strSQL As String = String.Empty
        Dim dtInvoices As New DataTable
        Dim dtLoadTransaction As New DataTable
        Dim dtPayments As New DataTable
        Dim strTemp1 As String
        Dim dblAmtBilledtoDate As Double
        Dim dblAmtPaidtoDate As Double
        Dim dblAmtCreditedtoDate As Double
        Dim dblAmtWriteOfftoDate As Double
        Dim dblAmtOwedToDate As Double
        Dim dblHoursWorked As Double
        Dim dblLastBillAmt As Double
        Dim dblLastBillPayAmt As Double
        Dim strLastBillDate As String
        'Calculate the total retainer amount
        Dim sngRetainerAmt As Double
        Dim dblAmtBillabletoDate As Double
        Dim strLastBillInvNum As String
        Dim strPayMethod As String
        Dim strLastPayDate As String
        Dim strLastInvDate As String
        Dim strPayID As String
        Dim strPayDate As String
        Dim i As Int32
        Dim lngAmount As Long
        Dim payGuid As Guid
        Dim lastPayId As Guid
        Dim rows As DataRow()
        Try
            'Get the Invoice Information for this ClientID
            strTemp1 = String.Empty
            dblAmtBilledtoDate = 0
            dblAmtPaidtoDate = 0
            dblAmtCreditedtoDate = 0
            dblAmtWriteOfftoDate = 0
            dblAmtOwedToDate = 0
            dblHoursWorked = 0
            dblLastBillAmt = 0
            dblLastBillPayAmt = 0
            strLastBillDate = 0
            sngRetainerAmt = 0
            dblAmtBillabletoDate = 0
            strLastBillInvNum = 0
            strPayMethod = String.Empty
            strLastPayDate = String.Empty
            strLastInvDate = String.Empty
            strPayID = String.Empty
            strPayDate = String.Empty
            i = -1
            strPayMethod = "5"                                'Payment Type is always "cash" for 0 balance
            strLastBillInvNum = 0
            ' "1/1/1800" is earlier than any real date, so the first bill row and the first
            ' payment always replace these.
            strLastPayDate = "1/1/1800"
            strLastInvDate = "1/1/1800"
            ' Stays empty when no bill row is found, which leaves calcLastBillDate unchanged on
            ' the saved row.
            strLastBillDate = ""

            'Get the needed information from the Payment table for this PayID
            strSQL = "SELECT PayID, PayMethod, PayDate FROM Payment;"
            Dim cmdPayments As New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            ' A failed fill is ignored and leaves dtPayments empty. Payment rows then keep an
            ' empty pay date, the date comparison below throws, and nothing is saved.
            Try
                cmdPayments.Fill(dtPayments)
            Catch
            Finally
                cmdPayments.Dispose()
            End Try

            'Query the transaction table for the other invoices of this project
            strSQL = "SELECT * FROM TransactionTable"
            strSQL = strSQL + " WHERE ProjectID = ? And "
            ' The "?" marker is positional in OleDb, so the parameter name is ignored. Rows with
            ' invoice number '0' and the transaction being recalculated are left out of the
            ' totals.
            strSQL = strSQL + "(TransactionID <> '{" + transactionID.ToString + "}') And TransactionInvNum <> '0';"
            daTransaction.SelectCommand.CommandText = strSQL
            daTransaction.SelectCommand.Parameters.Clear()
            daTransaction.SelectCommand.Parameters.AddWithValue("ProjectID", If(projectID, ""))
            daTransaction.Fill(dtInvoices)
            ' Cleared again so the later single-row query on the same adapter runs with no
            ' parameters.
            daTransaction.SelectCommand.Parameters.Clear()

            With dtInvoices
                For i = 0 To .Rows.Count - 1
                    ' A row without a PayID is a bill and adds to the billed total. A row with one
                    ' is a payment entry and adds to the retainer and payment totals.
                    If IsDBNull(.Rows(i).Item("PayID")) = True Then
                        strPayID = ""
                    Else
                        payGuid = CType(.Rows(i).Item("PayID"), Guid)
                        strPayID = payGuid.ToString
                    End If
                    Select Case strPayID
                        Case "", "0"
                            'Accumulate Bill Amount
                            strTemp1 = .Rows(i).Item("TransactionInvBillAmt") & ""
                            If strTemp1 = "" Then
                                strTemp1 = "0"
                            End If
                            dblAmtBilledtoDate += CDbl(strTemp1)

                            'See if Bill is the latest so far.
                            'This algorithm will save the amount billed to the client
                            '   on the last bill for a given transaction
                            If CDate(strLastInvDate) < .Rows(i).Item("InvoiceDate") _
                                    Or strLastInvDate = .Rows(i).Item("InvoiceDate") _
                                    And UCase(strLastBillInvNum) <= UCase(.Rows(i).Item("TransactionInvNum")) Then
                                'Then save everything away to variables
                                strLastBillInvNum = CType(.Rows(i).Item("TransactionInvNum"), String)
                                strLastInvDate = CType(.Rows(i).Item("InvoiceDate"), String)
                                'Get the last Bill Amt for Client/Liable party the invoice was billed for
                                strTemp1 = .Rows(i).Item("TransactionInvBillAmt") & ""
                                If strTemp1 = "" Then
                                    strTemp1 = "0"
                                End If
                                dblLastBillAmt = CType(strTemp1, Double)
                                strLastBillDate = strLastInvDate
                            End If


                        Case Else
                            'Accumulate Retainer Amount
                            strTemp1 = .Rows(i).Item("InvRetainerAmtApplied") & ""
                            If strTemp1 = "" Then
                                strTemp1 = "0"
                            End If
                            sngRetainerAmt += CDbl(strTemp1)

                            'Go Find the Pay Type for this entry
                            'and determine the Type of PayType for the Bill
                            If lastPayId.Equals(.Rows(i).Item("PayID")) = False Then
                                lastPayId = CType(.Rows(i).Item("PayID"), Guid)

                                rows = dtPayments.Select("PayID = '" + lastPayId.ToString + "'")
                                If rows.Length > 0 Then
                                    strPayMethod = CStr(rows(0).Item("PayMethod") & "")
                                    If strPayMethod = "" Then
                                        strPayMethod = "5"
                                    End If
                                    strPayDate = CStr(rows(0).Item("PayDate"))
                                End If
                            End If

                            ' Because of "<=", when two payments share a date, the later one in
                            ' row order supplies dblLastBillPayAmt.
                            If CDate(strLastPayDate) <= CDate(strPayDate) Then
                                ' in this case New payment is after last payment. So take payment amount of that payment.
                                strLastPayDate = strPayDate
                                lastPayId = CType(.Rows(i).Item("PayID"), Guid)
                                dblLastBillPayAmt = If(IsDBNull(.Rows(i).Item("TransactionPayAmtApplied")), 0, CDbl(.Rows(i).Item("TransactionPayAmtApplied")))
                            End If


                            'Accumulate Payment Amount
                            strTemp1 = .Rows(i).Item("TransactionPayAmtApplied") & ""
                            If strTemp1 = "" Then
                                strTemp1 = "0"
                            End If
                            ' A method code not listed here adds to none of the three totals,
                            ' though its retainer amount above is still counted.
                            Select Case strPayMethod
                                Case "1", "2", "5", "7", "8", "9"
                                    dblAmtPaidtoDate += CDbl(strTemp1)

                                    'Type of Payment is abate last bill
                                Case "3"
                                    dblAmtCreditedtoDate += CDbl(strTemp1)

                                    'Type of Payment is write off amount
                                Case "4"
                                    dblAmtWriteOfftoDate += CDbl(strTemp1)

                                    'Type of Payment is abate last bill plus new payment
                                Case "6"
                                    dblAmtPaidtoDate += CDbl(strTemp1)
                            End Select
                    End Select

                Next
            End With
            'Calculate amount owed to date
            dblAmtOwedToDate = dblAmtBilledtoDate _
                                - (dblAmtPaidtoDate + _
                                    dblAmtCreditedtoDate + _
                                    dblAmtWriteOfftoDate)
            'Now we have to re-calculate the time, expense and billed to date amounts
            'This could be a time-consuming span of code
            'Get the Hours worked for this Client and Estimate.
            lngAmount = 0
            strSQL = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours "
            strSQL += "From Timeentry "
            strSQL = strSQL + "WHERE (((TimeEntry.TransactionID)= '" + transactionID.ToString() + "') AND "
            strSQL += "((TimeEntry.TEBillStatus)='P'));"

            strTemp1 = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp1 <> "" Then
                ' The hours are stored with their fraction. Only entries with bill status 'P'
                ' count, and an empty result leaves the total at 0.
                dblHoursWorked = CDbl(strTemp1)
            End If

            'Now get the amount billed to date for time
            strSQL = "SELECT Sum(TEHours*TEBillRate) AS AmtBillabletoDate "
            strSQL += "From TimeEntry "
            strSQL = strSQL + "WHERE (((TimeEntry.TransactionID)= '" + transactionID.ToString() + "') AND "
            strSQL += "((TimeEntry.TEBillStatus)='P'));"

            strTemp1 = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp1 <> "" Then
                ' The billable time amount is rounded to a whole number.
                lngAmount = CLng(strTemp1)
                dblAmtBillabletoDate = lngAmount
            End If
            'add expense log values to amount billed to date
            strSQL = "SELECT Sum(ELChgAmt) AS AmtBillabletoDate "
            strSQL += "From ExpenseLog "
            strSQL = strSQL + "WHERE (((ExpenseLog.TransactionID)= '" + transactionID.ToString() + "') AND "
            strSQL += "((ExpenseLog.ElBilled)='P'));"

            strTemp1 = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strTemp1 <> "" Then
                ' The expense total is rounded the same way before it is added.
                lngAmount = CLng(strTemp1)
                dblAmtBillabletoDate += lngAmount
            End If


            'At the last, adjust the values in the invoice table per the values received from
            '   this program.

            'Get the Client's transaction to update the proper amounts in the table.
            daTransaction.SelectCommand.CommandText = _
                "SELECT TransactionTable.* FROM TransactionTable " + _
                "WHERE TransactionID='" + transactionID.ToString + "'"
            daTransaction.Fill(dtLoadTransaction)
            ' When no row matches, nothing is written and no message is given.
            If dtLoadTransaction.Rows.Count > 0 Then
                With dtLoadTransaction
                    .Rows(0).BeginEdit()
                    .Rows(0).Item("calcAmtBilledtoDate") = dblAmtBilledtoDate
                    .Rows(0).Item("calcAmtPaidtoDate") = dblAmtPaidtoDate
                    .Rows(0).Item("calcAmtCreditedtoDate") = dblAmtCreditedtoDate
                    .Rows(0).Item("calcAmtWriteOfftoDate") = dblAmtWriteOfftoDate
                    .Rows(0).Item("calcAmtOwedToDate") = dblAmtOwedToDate
                    .Rows(0).Item("calcHoursWorked") = dblHoursWorked
                    .Rows(0).Item("calcLastBillAmt") = dblLastBillAmt
                    .Rows(0).Item("calcLastBillPayAmt") = dblLastBillPayAmt
                    If strLastBillDate <> "" Then
                        .Rows(0).Item("calcLastBillDate") = CDate(strLastBillDate)
                    End If
                    .Rows(0).Item("calcTotRetAmtApplied") = sngRetainerAmt
                    .Rows(0).Item("calcLastBillInvNum") = strLastBillInvNum
                    .Rows(0).EndEdit()
                    daTransaction.Update(dtLoadTransaction)
                End With
            End If

        Catch ex As Exception
            ' Errors stop the recalculation at whatever step failed. They are not rethrown, so the
            ' caller proceeds as if the totals were saved.
            fp_ExceptionHandler(ex)
        Finally
            rows = Nothing
            dtLoadTransaction.Dispose()
        End Try


    End Sub

    Private Sub fp_ProcessInvoice()
        '=============================================================================
        'This procedure will call the Worksheet.aspx screen in a hidden frame.
        '   It will also call the process function in the page_load of the worksheet.aspx
        '   screen
        '=============================================================================
        If gridBR.Items.Count = 0 Then Exit Sub
        Try
            If gridBR.SelectedIndex < 0 Then
                ' Every alert on this page uses the same type and the key "Alert Message". A
                ' second registration with that pair in one request is ignored.
                Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('No Bill is selected for Processing.'); </script>")
                Exit Sub
            End If
            ' "0" is the invoice number that fp_CalcInvTotals treats as not invoiced, so it is
            ' refused here. A blank number only skips the duplicate check.
            If txtInvNo.Text.Trim = "0" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('Invoice No. cannot be 0." + "\n" + "Please type a Valid Invoice No.'); </script>")
                Exit Sub
            End If
            If txtInvNo.Text.Trim <> "" Then

                If ff_IsDuplicateInvNo(txtInvNo.Text.Trim) = True Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('This Invoice No. is associated with an existing Invoice.." + "\n" + "Please try another Invoice No.'); </script>")
                    Exit Sub
                End If
            End If

            'Do the Regular Bill Processing
            fp_ProcessBills(fbIsDraftInv, False)
            Session("BR_ENTRIES_UPDATED") = ""  'Prepare the screens for next processing session.
            fp_GenerateBills()
            fp_ClearControls()          'Empty the Inv No so cant reprocess without a new No.

            'Select the First Row
            If gridBR.Items.Count > 0 Then
                gridBR.SelectedIndex = 0
                ' Setting SelectedIndex in code does not raise SelectedIndexChanged, so the
                ' handler is called directly.
                gridBR_SelectedIndexChanged(gridBR, New System.EventArgs)
            End If

            Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('Selected Bill was Successfully Processed.'); </script>")

        Catch ex As Exception
            fp_ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub fp_ProcessJointInv()
        '==========================================================================================
        'This sub will process and save the Joint Invoice.
        '   If a payment has been made it will reflect that payment information for the joint invoice.
        '==========================================================================================

        'Make sure That at least one Joint bill is checked before processing
        If ff_IsAnyJointInvSelected() = False Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('No Bill is selected for processing.'); </script>")
            Exit Sub
        End If
        ' Reads the number that ff_IsAnyJointInvSelected just stored, so that call must come
        ' first.
        If ff_IsDuplicateInvNo(fs_JointInvNo) = True Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('This Invoice No. is associated with an existing Invoice.." + "\n" + "Please try another Invoice No.'); </script>")
            Exit Sub
        End If

        'Process the Billing Invoices
        fp_ProcessBills(fbIsDraftInv, True)

        'Prepare the screens for next processing session.
        Session("BR_ENTRIES_UPDATED") = ""
        Session("BR_ENTRIES_UPDATED") = ""
        fp_GenerateBills()

        If gridBR.Items.Count > 0 Then
            gridBR.SelectedIndex = 0
        End If

        Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('Joint Invoice was Successfully Processed.'); </script>")
    End Sub

    ''' <summary>
    ''' Returns True at the first checked row and False for an empty grid. The joint number comes
    ''' from the first row with a non-empty txtJInvNo, up to and including that checked row; later
    ''' rows are not read. fs_JointInvNo must not be Nothing, since Trim is called on it.
    ''' </summary>
    Private Function ff_IsAnyJointInvSelected() As Boolean
        '=======================================================================================
        'This function checks through all of the rows in the grid to see if any JointBills are 
        '   selected.  It is used to determine whether or not to process a joint invoice to the
        '   database or not.  It also assigns the Joint Invoice Number used for the entire 
        '   Joint Billing Process, storing the value in fs_JointInvNo.
        '========================================================================================
        Dim itmCounter As Int32
        For itmCounter = 0 To gridBR.Items.Count - 1
            If fs_JointInvNo.Trim = "" Then
                fs_JointInvNo = ff_GetTemplateCellValue(itmCounter, "txtJInvNo")
            End If
            ff_IsAnyJointInvSelected = ff_GetTemplateCellValue(itmCounter, "chkJoint", True)
            If ff_IsAnyJointInvSelected = True Then Exit For
        Next

    End Function

    ''' <summary>
    ''' Requires a selected row and Session("BR_TEDProjectID"). Session("ReturnURL") is set before
    ''' leaving the page.
    ''' </summary>
    Private Sub fp_ShowExpDetails()
        '=======================================================================================
        'This procedure is called when the user clicks on the ShowExpenseDetails button.
        '   It will display the Expense Details.  Since this particular screen has the same 
        '   layout, no real modification is made to the screen since the screen holds the 
        '   hours at the record level.
        '   
        '14October2003
        'Updated: 1. Current Modifications are now saved to session variables before calling the FrmTeInq screen.
        '              2. Multiple sessions can now be opened and perform modifications at the same time.
        '              3. Code was added to the submitPage function in the HTML code to make sure that modifications made in a session will
        '                        not accidently be used in a different session.
        '========================================================================================
        If gridBR.SelectedIndex >= 0 And Session("BR_TEDProjectID") IsNot Nothing Then
            'Save all modifications made to the current session variable 
            fp_SaveDisplaySettings()    'Saves all modifications made by user to session variable BR_ENTRIES

            Session("isJI") = False

            'Reset JI_ModifiedBill 1D-101, 2D-10
            ReDim JI_ModifiedBill(100, 9)

            Session("ReturnURL") = "BReview.aspx"
            Me.MaintainScrollPositionOnPostBack = False
            ' Redirect with a single argument ends the response, so nothing after it runs on this
            ' request. That is why edits are saved to session first.
            Response.Redirect("ExpDetails.aspx")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('Nothing Selected.'); </script>")
        End If
    End Sub

    Private Sub fp_ToggleJointNormalInv(ByVal IsJoint As Boolean)
        '=======================================================================================
        'This function toggles the screen between joint and normal invoice view.
        'It makes sure that (at any point of time)only necessary labels/textboxes are 
        '                   visible/enabled.
        '=======================================================================================

        If IsJoint = True Then
            ' The old index is read before the list is cleared. The from/to lists are refilled
            ' only when it was not 0.
            Dim selectedIndex As Integer = cmbViewBy.SelectedIndex
            cmbViewBy.Items.Clear()
            cmbViewBy.Items.Add("Client")
            cmbViewBy.SelectedIndex = 0
            If (selectedIndex <> 0) Then
                fp_FillFromToCombos()
            End If

            lblFrom.Text = "Client"
            lblTo.Enabled = False
            ToRangeCombo.Enabled = False
            txtTo.Enabled = False
            LnkListTO.Enabled = False
            lblTo.Enabled = False

            ' Columns 2 and 3 are visible only in the joint view.
            gridBR.Columns(2).Visible = True
            gridBR.Columns(3).Visible = True
            ImgCover.Visible = True
        Else
            lblTo.Enabled = True

            ToRangeCombo.Enabled = True

            ' The typed range is copied before the combos are refilled and written back
            ' afterwards, so the refill does not lose it.
            Dim toText As String = txtTo.Text
            Dim fromText As String = txtFrom.Text

            fp_FillViewByCombo()
            If (Session("AllowBillOtherMgrs_BR") = False) Then
                ' Index 2 requires fp_FillViewByCombo to have added at least three items. An unset
                ' session value compares equal to False here.
                cmbViewBy.SelectedIndex = 2
            End If
            fp_FillFromToCombos()
            fp_ToggleLabels()

            gridBR.Columns(2).Visible = False
            gridBR.Columns(3).Visible = False

            txtTo.Enabled = True
            LnkListTO.Enabled = True

            txtTo.Text = toText
            txtFrom.Text = fromText

        End If
        fp_GenerateBills()
    End Sub

    ''' <summary>
    ''' Uses the same row-to-ID mapping as ff_GetTemplateCellValue. A missing control is skipped
    ''' without any message.
    ''' </summary>
    Private Sub fp_SetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String, ByVal value As Object, Optional ByVal isCheckBox As Boolean = False)
        '=================================================================================================
        'This Sub is the same as the one in BR_WorkSheet screen.  It is not called anywhere on this page.
        '=================================================================================================
        'rowID starts with 0
        'controlName = txtTEHrs; txtTEUnits
        If isCheckBox = True Then
            Dim strIDStart As String
            ' Item rows are named from ctl03 upward: rowID 0 gives "03", 6 gives "09" and 7 gives
            ' "10". The leading zero is added only below two digits.
            If rowID <= 6 Then
                strIDStart = "0" & rowID + 3
            Else
                strIDStart = rowID + 3
            End If

            Dim oChk As CheckBox
            oChk = CType(FindControl("gridBr$ctl" & strIDStart & "$" & controlName), CheckBox)
            If Not oChk Is Nothing Then
                oChk.Checked = CType(value, Boolean)
            End If

        Else
            Dim strIDStart As String
            If rowID <= 6 Then
                strIDStart = "0" & rowID + 3
            Else
                strIDStart = rowID + 3
            End If

            Dim oText As TextBox
            oText = CType(FindControl("gridBr$ctl" & strIDStart & "$" & controlName), TextBox)
            If Not oText Is Nothing Then
                oText.Text = CType(value, String)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Follows the same save-then-redirect order as fp_ShowExpDetails, going to TEDetails.aspx.
    ''' </summary>
    Private Sub fp_ShowTimeDetails()
        '=================================================================================================
        'This procedure is called when the user clicks on the ShowTimeDetails button.

        '14October2003

        'Note: 1. We cannot show the details of the main bill, Joint Bill if it doesn't exist

        'Updated: 1. Current Modifications are now saved to session variables before calling the FrmTeInq screen.
        '              2. Multiple sessions can now be opened and perform modifications at the same time.
        '              3. Code was added to the submitPage function in the HTML code to make sure that modifications made in a session will
        '                        not accidently be used in a different session.
        '=================================================================================================
        If gridBR.SelectedIndex >= 0 And Session("BR_TEDProjectID") IsNot Nothing Then
            'Save all modifications made to the current session variable
            fp_SaveDisplaySettings()    'Saves all modifications made by user to session variable BR_ENTRIES

            Session("isJI") = False

            'Reset JI_ModifiedBill 1D-101, 2D-10
            ReDim JI_ModifiedBill(100, 9)

            Session("ReturnURL") = "BReview.aspx"
            Me.MaintainScrollPositionOnPostBack = False
            ' Passing True ends the response here, the same as the one-argument form.
            Response.Redirect("TEDetails.aspx", True)
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('Nothing Selected.'); </script>")
        End If

    End Sub


    ''' <summary>
    ''' Returns Object: a Boolean for a checkbox, trimmed text for a text box, and String.Empty when
    ''' no control matches in either mode.
    ''' </summary>
    Private Function ff_GetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String, Optional ByVal isCheckBox As Boolean = False)
        '=================================================================================================
        'This function is the same as the similar one contained in BR_WorkSheet screen.
        '=================================================================================================
        'rowID starts with 0
        'controlName = txtTEHrs; txtTEUnits
        If isCheckBox = True Then
            Dim oChk As CheckBox
            oChk = CType(gridBR.Items(rowID).FindControl(controlName), CheckBox)
            If Not oChk Is Nothing Then
                ff_GetTemplateCellValue = oChk.Checked
                Exit Function
            End If

        Else
            Dim oText As TextBox
            oText = CType(gridBR.Items(rowID).FindControl(controlName), TextBox)
            If Not oText Is Nothing Then
                ff_GetTemplateCellValue = oText.Text.Trim
                Exit Function
            End If

        End If

        ff_GetTemplateCellValue = String.Empty

    End Function


#End Region
End Class
