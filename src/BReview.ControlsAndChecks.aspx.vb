' Fills the bill review edit controls from the bill row that matches a grid row, resets them to
' defaults, shows errors and checks an invoice number against the transaction table. Filling
' depends on state shared through the session: the bill table, the parallel arrays of scheduled
' projects and their memos, the update permission and the joint-invoice flag. When joint invoicing
' is checked and the flag is set, per-row values held in JI_ModifiedBill win over the table's
' values. Filling writes the selected bill, project and client (and, for joint invoices, the row
' and flag) back to the session for later requests. It also rewrites every grid row's journal
' link, using an argument encoder so that values survive inside a javascript: URL.
Imports System.Web.UI.WebControls

Partial Public Class BReview
    Inherits System.Web.UI.Page

#Region " Local SPs "

    ''' <summary>
    ''' The rowIndex value drives both the table lookup and the JI_ModifiedBill row, while the
    ''' selected bill number saved to the session is read from the grid's SelectedIndex.
    ''' </summary>
    Private Sub fp_FloodControls(ByVal rowIndex As Integer)

        ' With no grid row selected, the controls keep whatever they already show.
        If gridBR.SelectedIndex < 0 Then Exit Sub

        ' A failing statement below, such as a bad cast or a missing column, ends the filling and
        ' its error is shown.
        On Error GoTo ErrorHandler
        ' The bill table must already be in the session; rows are matched on the Row column
        ' against the text of the grid row's first cell.
        Dim dt As DataTable = CType(Session("dtBR"), DataTable)
        Dim aryDRow() As DataRow

        'filter records in temp datatable
        aryDRow = dt.Select("Row='" & gridBR.Items(rowIndex).Cells(0).Text & "'")

        '2nd clicking and send
        Session("BR_SelectedBillNo") = gridBR.Items(gridBR.SelectedIndex).Cells(0).Text.Trim

        Session("BR_TEDProjectID") = aryDRow(0).Item("ProjectID")
        Session("BR_TEDProjectName") = aryDRow(0).Item("Description")
        Session("BR_TEDClientID") = aryDRow(0).Item("ClientID")
        ' Every control below is filled from the first matching row only.
        If aryDRow.Length > 0 Then

            ImgCover.Visible = False

            ' Only users allowed to update have the invoice number locked, and only while joint
            ' invoicing is checked.
            If Session("AllowUpdate_BR") = True Then
                txtInvNo.ReadOnly = chkJointInvoice.Checked
            End If

            If Not chkJointInvoice.Checked Then
                ' The month and day lists are indexed from zero, so a date of 15 March selects
                ' month index 2 and day index 14; the year is picked by its value.
                ddInvMonth.SelectedIndex = CDate(aryDRow(0).Item("InvDate")).Month - 1
                ddInvDay.SelectedIndex = CDate(aryDRow(0).Item("InvDate")).Day - 1
                ddInvYear.SelectedValue = CDate(aryDRow(0).Item("InvDate")).Year
            Else
                If Session("isJI") = True Then
                    ' A stored joint-invoice date wins only if it is set (an unset Date has year
                    ' 1) and differs from the table's date; otherwise the table's date is used.
                    If Not CDate(JI_ModifiedBill(rowIndex, 2)).Year = 1 And CDate(JI_ModifiedBill(rowIndex, 2)) <> CDate(aryDRow(0).Item("InvDate")) Then
                        ddInvMonth.SelectedIndex = CDate(JI_ModifiedBill(rowIndex, 2)).Month - 1
                        ddInvDay.SelectedIndex = CDate(JI_ModifiedBill(rowIndex, 2)).Day - 1
                        ddInvYear.SelectedValue = CDate(JI_ModifiedBill(rowIndex, 2)).Year
                    Else
                        ddInvMonth.SelectedIndex = CDate(aryDRow(0).Item("InvDate")).Month - 1
                        ddInvDay.SelectedIndex = CDate(aryDRow(0).Item("InvDate")).Day - 1
                        ddInvYear.SelectedValue = CDate(aryDRow(0).Item("InvDate")).Year
                    End If
                Else
                    ddInvMonth.SelectedIndex = CDate(aryDRow(0).Item("InvDate")).Month - 1
                    ddInvDay.SelectedIndex = CDate(aryDRow(0).Item("InvDate")).Day - 1
                    ddInvYear.SelectedValue = CDate(aryDRow(0).Item("InvDate")).Year
                End If
            End If

            'get next inv#
            txtInvNo.Text = Replace(Replace(f_funGetNextInvNo(aryDRow(0).Item("ProjectID").ToString), "{", ""), "}", "").Trim

            ' Appending an empty string turns a DBNull PO number into blank text.
            txtPONo.Text = aryDRow(0).Item("PO#") & ""
            If Not chkJointInvoice.Checked Then
                txtDiscount.Text = aryDRow(0).Item("Discount")
                txtRetainer.Text = aryDRow(0).Item("Retainer")
                txtMST.Text = aryDRow(0).Item("MainServiceTaxAmt")
                txtMET.Text = aryDRow(0).Item("MainExpenseTaxAmt")
                txtPerComplete.Text = aryDRow(0).Item("PercentComplete")
            Else
                If Session("isJI") = True Then
                    ' Slots of JI_ModifiedBill used here: 1 net bill, 2 date, 3 discount, 4
                    ' retainer, 5 service tax, 6 expense tax, 7 percent complete, 8 memo, 9 change
                    ' flag. A slot value of zero counts as not set, so a user-entered zero shows
                    ' the table value instead.
                    If JI_ModifiedBill(rowIndex, 3) <> 0 And JI_ModifiedBill(rowIndex, 3) <> aryDRow(0).Item("Discount") Then
                        txtDiscount.Text = JI_ModifiedBill(rowIndex, 3)
                    Else
                        txtDiscount.Text = aryDRow(0).Item("Discount")
                    End If

                    If JI_ModifiedBill(rowIndex, 4) <> 0 And JI_ModifiedBill(rowIndex, 4) <> aryDRow(0).Item("Retainer") Then
                        txtRetainer.Text = JI_ModifiedBill(rowIndex, 4)
                    Else
                        txtRetainer.Text = aryDRow(0).Item("Retainer")
                    End If

                    If JI_ModifiedBill(rowIndex, 5) <> 0 And JI_ModifiedBill(rowIndex, 5) <> aryDRow(0).Item("MainServiceTaxAmt") Then
                        txtMST.Text = JI_ModifiedBill(rowIndex, 5)
                    Else
                        txtMST.Text = aryDRow(0).Item("MainServiceTaxAmt")
                    End If

                    If JI_ModifiedBill(rowIndex, 6) <> 0 And JI_ModifiedBill(rowIndex, 6) <> aryDRow(0).Item("MainExpenseTaxAmt") Then
                        txtMET.Text = JI_ModifiedBill(rowIndex, 6)
                    Else
                        txtMET.Text = aryDRow(0).Item("MainExpenseTaxAmt")
                    End If

                    If JI_ModifiedBill(rowIndex, 7) <> 0 And JI_ModifiedBill(rowIndex, 7) <> aryDRow(0).Item("PercentComplete") Then
                        txtPerComplete.Text = JI_ModifiedBill(rowIndex, 7)
                    Else
                        txtPerComplete.Text = aryDRow(0).Item("PercentComplete")
                    End If
                End If
            End If

            If Not chkJointInvoice.Checked Then
                txtNetBill.Text = aryDRow(0).Item("AmtNextDue")
            Else
                If Session("isJI") = True Then
                    If JI_ModifiedBill(rowIndex, 1) <> 0 And JI_ModifiedBill(rowIndex, 1) <> aryDRow(0).Item("AmtNextDue") Then
                        txtNetBill.Text = JI_ModifiedBill(rowIndex, 1)
                    Else
                        txtNetBill.Text = aryDRow(0).Item("AmtNextDue")
                    End If
                Else
                    txtNetBill.Text = aryDRow(0).Item("AmtNextDue")
                End If
            End If

            If Not chkJointInvoice.Checked Then
                chkChangePerChangeProj.Checked = False
            Else
                If Session("isJI") = True Then
                    ' Slot 9 holds text; any non-empty value is converted to a Boolean for the
                    ' checkbox.
                    If JI_ModifiedBill(rowIndex, 9) <> "" Then
                        chkChangePerChangeProj.Checked = JI_ModifiedBill(rowIndex, 9)
                    Else
                        chkChangePerChangeProj.Checked = False
                    End If
                Else
                    chkChangePerChangeProj.Checked = False
                End If
            End If

            txtExpAmt.Text = aryDRow(0).Item("ExpAmt")
            txtExpTaxAmt.Text = aryDRow(0).Item("ExpTaxAmt")
            txtServiceAmt.Text = aryDRow(0).Item("ServiceAmt")
            txtServiceTaxAmt.Text = aryDRow(0).Item("ServiceTaxAmt")
            txtContractAmount.Text = aryDRow(0).Item("ContractAmount")
            ' This is the one amount here with a DBNull guard; it shows 0 when the column is null.
            If Not IsDBNull(aryDRow(0).Item("ServiceAmtBilledtoDate")) Then
                txtServiceAmtBilledtoDate.Text = aryDRow(0).Item("ServiceAmtBilledtoDate")
            Else
                txtServiceAmtBilledtoDate.Text = "0"
            End If

            txtRetAvail.Text = aryDRow(0).Item("RetAvail")
            txtClientRetAvail.Text = aryDRow(0).Item("ClientRetAvail")
            txtClientRetApplied.Text = aryDRow(0).Item("ClientRetApplied")
            txtWUD.Text = aryDRow(0).Item("WUD")
            txtMainExpenseTax.Text = aryDRow(0).Item("MainExpenseTax")
            txtMainServiceTax.Text = aryDRow(0).Item("MainServiceTax")
            txtActualServiceAmt.Text = aryDRow(0).Item("ActualServiceAmt")
            txtContractAmt.Text = aryDRow(0).Item("ContractAmount")
            txtExtraAmountBilledtoDate.Text = aryDRow(0).Item("ExtraAmountBilledToDate")
            txtExtraAmount.Text = aryDRow(0).Item("ExtraAmount")
            txtServiceTaxAmtBilledtoDate.Text = aryDRow(0).Item("ServiceTaxAmtBilledtoDate")
            txtExpenseAmountBilledToDate.Text = aryDRow(0).Item("ExpAmtBilledtoDate")
            txtExpenseTaxAmountBilledToDate.Text = aryDRow(0).Item("ExpTaxAmtBilledtoDate")
            txtExpensePartOfContract.Text = aryDRow(0).Item("ExpensePartOfContract")
            txtProjectFixedFee.Text = aryDRow(0).Item("ProjectFixedFee")
            ' A blank fixed fee is shown as 0.
            If txtProjectFixedFee.Text.Trim = "" Then
                txtProjectFixedFee.Text = "0"
            End If
            txtProjectContractType.Text = aryDRow(0).Item("ContractType")
            If txtProjectContractType.Text.Trim <> "" Then
                txtProjectContractType.Text = txtProjectContractType.Text.Trim.ToUpper
            End If
            txtExtraTaxAmount.Text = aryDRow(0).Item("ExtraTaxAmount")
            txtExtraTaxAmountBilledToDate.Text = aryDRow(0).Item("calcExtraTaxAmtBilledToDate")
            txtExtraExpAmount.Text = aryDRow(0).Item("ExtraExpAmount")
            txtExtraExpAmountBilledToDate.Text = aryDRow(0).Item("calcExtraExpAmountBilledToDate")
            txtExtraExpTaxAmount.Text = aryDRow(0).Item("ExtraExpTaxAmount")
            txtExtraExpTaxAmtBilledToDate.Text = aryDRow(0).Item("calcExtraExpTaxAmtBilledToDate")
            txtMSTExcludeItemTax.Text = aryDRow(0).Item("MSTExcludeItemTax")
            txtMETExcludeItemTax.Text = aryDRow(0).Item("METExcludeItemTax")

            ' The fixed fee is rounded to the session's number of decimals, e.g. 12.3456 with 2
            ' decimals shows 12.35.
            txtFixedFee.Text = Math.Round(CDbl(aryDRow(0).Item("FixedFee").ToString), Session("No_Decimals"))

            'bsd memos w/o Notes for the current Proj
            Dim aryUNBSDMemos() As String = Session("BR_BSDNotes")
            ' Memos and project IDs are parallel arrays: the memo at index j belongs to the
            ' project at index j, and when a project appears more than once the last match wins.
            Dim arysSched_ProjID() As String = Session("BR_BillSchedProjects")
            Dim sTemp As String = ""
            For j As Integer = 0 To arysSched_ProjID.Length - 1
                If arysSched_ProjID(j) = aryDRow(0).Item("ProjectID") Then
                    sTemp = aryUNBSDMemos(j) & ""
                End If
            Next

            ' For a single invoice, the scheduled memo is used first, and only an empty one falls
            ' back to the project's stored memo.
            If Not chkJointInvoice.Checked Then
                'load memo
                If sTemp.Length > 0 Then
                    txtMemo.Text = sTemp
                Else
                    txtMemo.Text = ""
                End If
                If sTemp.Length = 0 Then
                    Dim sProjID As String = Session("BR_TEDProjectID")
                    sTemp = GetProjectMemo(sProjID)
                    If sTemp.Length > 0 Then
                        txtMemo.Text = sTemp
                    Else
                        txtMemo.Text = ""
                    End If
                End If
            Else
                If Session("isJI") = True Then
                    'load memo
                    If JI_ModifiedBill(rowIndex, 8) <> "" Then
                        txtMemo.Text = JI_ModifiedBill(rowIndex, 8)
                    Else
                        Dim sProjID As String = Session("BR_TEDProjectID")
                        sTemp = GetProjectMemo(sProjID)
                        If sTemp.Length > 0 Then
                            txtMemo.Text = sTemp
                        Else
                            txtMemo.Text = ""
                        End If
                    End If
                Else
                    Dim sProjID As String = Session("BR_TEDProjectID")
                    sTemp = GetProjectMemo(sProjID)
                    If sTemp.Length > 0 Then
                        txtMemo.Text = sTemp
                    Else
                        txtMemo.Text = ""
                    End If
                End If
            End If

            aryUNBSDMemos = Nothing
            arysSched_ProjID = Nothing

            ' Remembering the row and setting the flag is what makes later fills of a joint
            ' invoice read JI_ModifiedBill; nothing in this code clears the flag.
            If chkJointInvoice.Checked Then
                Session("RowID") = rowIndex
                Session("isJI") = True
            End If

            'If you find the link button then add the href attribute to call the modal pop up window.
            If Session("AllowUpdate_BR") = True Then
                ' Every row gets its journal link rebuilt: the row being filled links by the
                ' invoice number now in the text box, and the other rows by their bill number
                ' followed by "{}".
                For iRow As Integer = 0 To gridBR.Items.Count - 1
                    Dim strInvTab2 As String
                    If iRow = rowIndex Then
                        strInvTab2 = Me.txtInvNo.Text
                    Else
                        strInvTab2 = gridBR.Items(iRow).Cells(0).Text & "{}"
                    End If
                    ' The project ID comes from the row's fifth cell; both query values pass
                    ' through ff_JournalArg before being placed in the quoted script string.
                    CType(gridBR.Items(iRow).FindControl("lstProjJournal"), LinkButton).Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & ff_JournalArg(gridBR.Items(iRow).Cells(4).Text) & "&jLinkID=" & ff_JournalArg(strInvTab2) & "&JType=1','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=804,height=240,scrollbars=0,resizable=0');Nwnd.focus();")
                Next
            End If

        End If

        Exit Sub
ErrorHandler:
        ' Err.GetException supplies the exception behind the error that jumped here.
        gp_ExceptionHandler(Err.GetException())
    End Sub

    ''' <summary>
    ''' Resets the invoice fields to blanks and today's date; fixed fee, memo and the extra and
    ''' billed-to-date amounts set by the filling routine are not reset here.
    ''' </summary>
    Private Sub fp_ClearControls()

        txtInvNo.Text = ""
        ddInvMonth.SelectedIndex = Date.Now.Month - 1
        ddInvDay.SelectedIndex = Date.Now.Day - 1
        ddInvYear.SelectedValue = Date.Now.Year
        txtDiscount.Text = ""
        txtRetainer.Text = ""
        txtMET.Text = ""
        txtMST.Text = ""
        txtNetBill.Text = ""
        txtPerComplete.Text = ""
        txtPONo.Text = ""
        chkChangePerChangeProj.Checked = False
        txtExpAmt.Text = ""
        txtExpTaxAmt.Text = ""
        txtServiceAmt.Text = ""
        txtServiceTaxAmt.Text = ""
        txtContractAmount.Text = ""
        txtServiceAmtBilledtoDate.Text = ""
        txtRetAvail.Text = ""
        txtClientRetAvail.Text = ""
        txtClientRetApplied.Text = ""
        txtWUD.Text = ""
        txtMainExpenseTax.Text = ""
        txtMainServiceTax.Text = ""
        txtActualServiceAmt.Text = ""
        txtContractAmt.Text = ""

    End Sub

    ''' <summary>
    ''' Shows the exception's message followed by its stack trace in the message box.
    ''' </summary>
    Private Sub fp_ExceptionHandler(ByVal ex As Exception)

        txtMsg.Visible = True
        txtMsg.Text = ex.Message & vbCrLf & ex.StackTrace

    End Sub

    ''' <summary>
    ''' Appending an empty string turns Nothing into blank text. UrlEncode makes the value fit a
    ''' query string, and JavaScriptStringEncode escapes it for the quoted script string. Each % is
    ''' then doubled to %25 because the browser percent-decodes a javascript: URL once before
    ''' running it. For example, A&amp;B becomes A%26B, then A%2526B, and the script sees A%26B
    ''' again.
    ''' </summary>
    Private Shared Function ff_JournalArg(ByVal value As String) As String

        'query value inside a quoted script string of a javascript: link
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(value & "")).Replace("%", "%25")

    End Function

    ''' <summary>
    ''' Single quotes are doubled so that a number such as O'Neil stays inside the SQL literal. Any
    ''' non-empty scalar means a transaction already uses the number, and an empty result means it
    ''' is free.
    ''' </summary>
    Private Function ff_IsDuplicateInvNo(ByVal invNo As String) As Boolean

        Dim sTmp As String

        sTmp = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & Replace(invNo, "'", "''") & "';", Session("cnGlobal"))

        If sTmp = "" Then

            Return False

        Else
            Return True

        End If

    End Function

#End Region

End Class
