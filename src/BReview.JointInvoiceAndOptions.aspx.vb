' Part of a billing review page: it records joint-invoice edits, moves the details panel, opens
' the column chooser and handles two option checkboxes. fp_handleJointInvChange compares the form
' fields for the grid row stored in Session("RowID") against the matching row of the session table
' "dtBR". It writes each value into the JI_ModifiedBill array, which
' chkAutoApplyRetainer_CheckedChanged clears and resizes before it validates the input and
' regenerates the bills.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI

Partial Public Class BReview
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Does nothing unless joint invoice is checked; the cell 0 text of the selected grid row is
    ''' the Row key used to find its data row.
    ''' </summary>
    Private Sub fp_handleJointInvChange()
        If chkJointInvoice.Checked Then
            Dim DGRowNo As String = Session("RowID")
            Dim Dt_BR As System.Data.DataTable = Session("dtBR")
            If gridBR.Items.Count = 0 Then Exit Sub
            Dim Method As String = gridBR.Items(CInt(DGRowNo)).Cells(0).Text
            ' Rows(0) expects the filter to match at least one row.
            Dim Rows() As System.Data.DataRow = Dt_BR.Select("Row='" & Method & "'")
            ' Each field keeps its stored value when the text matches it, and otherwise takes the
            ' typed number; column 1 holds the amount.
            If Rows(0)("AmtNextDue") <> txtNetBill.Text Then
                JI_ModifiedBill(CInt(DGRowNo), 1) = Convert.ToDouble(txtNetBill.Text)
            Else
                JI_ModifiedBill(CInt(DGRowNo), 1) = Rows(0)("AmtNextDue")
            End If
            ' SelectedIndex is zero-based, so an invoice dated 15 March matches month index 2 and
            ' day index 14. If any part differs, the chosen date goes into column 2 of every row,
            ' so all bills share one invoice date.
            If CDate(Rows(0)("InvDate")).Month - 1 <> ddInvMonth.SelectedIndex Or CDate(Rows(0)("InvDate")).Day - 1 <> ddInvDay.SelectedIndex Or CDate(Rows(0)("InvDate")).Year <> CDbl(ddInvYear.SelectedValue) Then
                For i As Integer = 0 To JI_ModifiedBill.GetUpperBound(0)
                    JI_ModifiedBill(i, 2) = gf_ConvertDateToString(ddInvDay.SelectedValue, ddInvMonth.SelectedValue, ddInvYear.SelectedValue)
                Next
            Else
                JI_ModifiedBill(CInt(DGRowNo), 2) = CDate(Rows(0)("InvDate"))
                For i As Integer = 0 To JI_ModifiedBill.GetUpperBound(0)
                    JI_ModifiedBill(i, 2) = CDate(Rows(0)("InvDate"))
                Next
            End If
            If txtDiscount.Text = "" Then txtDiscount.Text = 0
            If txtRetainer.Text = "" Then txtRetainer.Text = 0
            If txtMST.Text = "" Then txtMST.Text = 0
            If txtMET.Text = "" Then txtMET.Text = 0
            If txtPerComplete.Text = "" Then txtPerComplete.Text = 0
            ' Columns 3 to 7 hold discount, retainer, service tax, expense tax and percent
            ' complete, each under the same rule.
            If Rows(0)("Discount") <> txtDiscount.Text Then
                JI_ModifiedBill(CInt(DGRowNo), 3) = Convert.ToDouble(txtDiscount.Text)
            Else
                JI_ModifiedBill(CInt(DGRowNo), 3) = Rows(0)("Discount")
            End If

            If Rows(0)("Retainer") <> txtRetainer.Text Then
                JI_ModifiedBill(CInt(DGRowNo), 4) = Convert.ToDouble(txtRetainer.Text)
            Else
                JI_ModifiedBill(CInt(DGRowNo), 4) = Rows(0)("Retainer")
            End If

            If Rows(0)("MainServiceTaxAmt") <> txtMST.Text Then
                JI_ModifiedBill(CInt(DGRowNo), 5) = Convert.ToDouble(txtMST.Text)
            Else
                JI_ModifiedBill(CInt(DGRowNo), 5) = Rows(0)("MainServiceTaxAmt")
            End If

            If Rows(0)("MainExpenseTaxAmt") <> txtMET.Text Then
                JI_ModifiedBill(CInt(DGRowNo), 6) = Convert.ToDouble(txtMET.Text)
            Else
                JI_ModifiedBill(CInt(DGRowNo), 6) = Rows(0)("MainExpenseTaxAmt")
            End If

            If Rows(0)("PercentComplete") <> txtPerComplete.Text Then
                JI_ModifiedBill(CInt(DGRowNo), 7) = Convert.ToDouble(txtPerComplete.Text)
            Else
                JI_ModifiedBill(CInt(DGRowNo), 7) = Rows(0)("PercentComplete")
            End If


            ' Memo and the change-percent flag are stored without comparison.
            JI_ModifiedBill(CInt(DGRowNo), 8) = txtMemo.Text
            JI_ModifiedBill(CInt(DGRowNo), 9) = chkChangePerChangeProj.Checked
        End If


    End Sub

    Private Sub fp_HideDetails()
        ' Hiding moves the toolbar and grid up by 192px into the space left by the main panel: 246
        ' becomes 54 and 298 becomes 106.
        pnlMain.Style("visibility") = "hidden"
        pnlTB.Style("top") = "54px"
        gridBR.Style("top") = "106px"
    End Sub

    Private Sub fp_ShowDetails()
        ' Restores the offsets used by fp_HideDetails.
        pnlMain.Style("visibility") = "visible"
        pnlTB.Style("top") = "246px"
        gridBR.Style("top") = "298px"
    End Sub

    Protected Sub LnkColChooser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkColChooser.Click
        ' Passes the headers of grid columns 4, 5, 6 and 15, joined with "|", under the key "BR".
        gp_OpenColumnChooser(gridBR, Session, Page, "BR", gridBR.Columns(4).HeaderText & "|" & gridBR.Columns(5).HeaderText & "|" & gridBR.Columns(6).HeaderText & "|" & gridBR.Columns(15).HeaderText)
    End Sub

    Protected Sub chkAutoApplyRetainer_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoApplyRetainer.CheckedChanged
        ' ReDim without Preserve discards earlier joint-invoice edits and gives rows 0 to 100 and
        ' columns 0 to 9.
        ReDim JI_ModifiedBill(100, 9)

        If chkJointInvoice.Checked = False Then
            ' The alert fires only when a combo has no selection and a range text box is also
            ' blank.
            If (cmbFrom.SelectedIndex < 0 Or ToRangeCombo.SelectedIndex < 0) And (txtFrom.Text = "" Or txtTo.Text = "") Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('You must enter FROM & TO before generating bills.'); </script>")
                Exit Sub
            End If
        Else
            ' A joint invoice covers the single client in txtFrom, so the To controls are turned
            ' off.
            If txtFrom.Text <> "" Then
                txtTo.Enabled = False
                LnkListTO.Enabled = False
                lblTo.Enabled = False
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> alert('Please choose a ClientID.'); </script>")
                Exit Sub
            End If
        End If
        Session("BR_ENTRIES_UPDATED") = ""
        fp_GenerateBills()
        fp_HideDetails()
    End Sub

    Protected Sub chkUseBillingScheduleReminderDate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseBillingScheduleReminderDate.CheckedChanged
      ' Reruns the refresh handler with no sender or event arguments.
      cmdRefresh_Click(Nothing, Nothing)
    End Sub

End Class
