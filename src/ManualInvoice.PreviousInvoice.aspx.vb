#Region " Imports "

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

#End Region

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Collection Definitions"

#End Region

#Region "Controls"

#End Region

    ''' <summary>
    ''' Loads a saved manual invoice into the page. The detail lines fill the per-line arrays and
    ''' the grid table, and the header row fills the project, date, amount and client controls.
    ''' Totals are recalculated at the end. Called from ddPrevInvoice_SelectedIndexChanged with the
    ''' TransactionID taken from the session invoice table.
    ''' </summary>
    Private Sub fp_GetOldInv(ByVal TransactionID As System.Guid)
        'this code is to display old invoice details.
        Dim dtInv As New DataTable("Trans")
        Dim myReader As OleDbDataReader = Nothing
        Dim OleCmd As New OleDbCommand

        Dim transID As Guid
        Dim strSQL As String
        Dim drInv() As DataRow
        Dim tRow As DataRow
        Try

            transID = TransactionID
            ' Joins each invoice to its ManInvDetail lines, so the header columns repeat on every
            ' line. It reads all invoices flagged -1 or 1 as manual, and the one wanted is picked
            ' out below.
            strSQL = "SELECT TransactionTable.TransactionID, TransactionTable.TransactionInvNum, "
            strSQL += "TransactionTable.InvoiceDate, TransactionTable.ProjectID,TransactionTable.TransactionManInv, "
            strSQL += "TransactionTable.TransactionManInvMiscAmt, TransactionTable.TransactionManInvPaidToday, "
            strSQL += "TransactionTable.TransactionInvBillAmt, TransactionTable.TransactionInvDiscount, ManInvDetail.ManInvDetailDesc, "
            strSQL += "ManInvDetail.ManInvDetailAmt, ManInvDetail.PercentComplete, ManInvDetail.ManInvDetailTaxPerc, "
            strSQL += "ManInvDetail.ManInvDetailTaxAmt, ManInvDetail.ManInvDetailTot, ManInvDetail.ManInvItemID, ManInvDetail.ManInvItemType,"
            strSQL += "TransactionTable.ServiceAmt, TransactionTable.ServiceTaxAmt, TransactionTable.ExpAmt, TransactionTable.ExpTaxAmt, "
            strSQL += "ManInvDetail.ExpFlag, ManInvDetail.ManInvLineNum, TransactionTable.TransactionMemo "
            strSQL += "FROM TransactionTable INNER JOIN ManInvDetail ON TransactionTable.TransactionID = ManInvDetail.TransactionID "
            strSQL += "WHERE (TransactionTable.TransactionManInv= -1 or TransactionTable.TransactionManInv = 1) ;"

            With OleCmd
                ' Runs on the connection kept in session under cnGlobal, which must already be
                ' open for ExecuteReader.
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                .CommandText = strSQL
            End With

            dtInv.Clear()
            dtInv.Load(OleCmd.ExecuteReader())

            drInv = dtInv.Select("TransactionID = '" & transID.ToString & "'", "ManInvLineNum ASC")

            'Don't allow to edit the return check ( invoice date is prior to closing date)
            If drInv.Length > 0 Then
                ' The first row is enough because the header columns repeat on each line. An empty
                ' invoice date, an empty closing date or no lines at all skips the check. A date
                ' equal to the closing date is also locked.
                If drInv(0)("InvoiceDate").ToString <> "" Then
                    If Session("gs_ClosingDate").ToString.Trim <> "" Then
                        If CDate(drInv(0)("InvoiceDate").ToString) <= CDate(Session("gs_ClosingDate")) Then
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('Invoice with date prior to the closing date cannot be updated.')</script>")
                            DisableManualInvoice(False)
                        End If
                    End If
                End If
            End If

            'Updates the Calc Arrays to reflect the current client
            fp_ResetGlobalVariables(False)
            ' The grid table lives in session between requests. It is cleared and refilled here,
            ' then written back after the loop.
            myTable = Session("MInvmyTable")
            'clear table view
            myTable.Clear()
            Dim I As Integer
            For I = 0 To drInv.Length - 1
                tRow = drInv(I)
                fp_AddListEntry()
                ' Appending "" turns a DBNull column into an empty string instead of failing the
                ' assignment.
                fs_MIDescription(I) = tRow("ManInvDetailDesc") & ""
                fs_ItemID(I) = tRow("ManInvItemID") & ""
                fs_ItemType(I) = tRow("ManInvItemType") & ""

                InvoiceItemAmounts(I) = tRow("ManInvDetailAmt") & ""
                ' CDbl of an empty string throws, so a null tax rate, tax amount or total stops
                ' the load through the Throw below.
                InvoiceItemTaxRates(I) = CDbl(tRow("ManInvDetailTaxPerc") & "")
                InvoiceItemTaxAmounts(I) = CDbl(tRow("ManInvDetailTaxAmt") & "")
                InvoiceItemTotals(I) = CDbl(tRow("ManInvDetailTot") & "")

                'Percentage is an optional field. If the  percentage is empty then ManInvDetailAmt will contain the total amount
                If (tRow("PercentComplete") & "" <> "") Then
                    ' The line's billed value is the amount scaled by the percent. For example, an
                    ' amount of 2000 at 25 percent gives 500.
                    fs_PercentComplete(I) = CDbl(tRow("PercentComplete") & "")
                    fd_MIPercentCompleteToTal(I) = CDbl(InvoiceItemAmounts(I)) * (CDbl(fs_PercentComplete(I)) / 100)
                Else
                    fs_PercentComplete(I) = ""
                    ' With no percent, the whole amount is billed, and an empty amount counts as
                    ' 0.
                    If (CStr(InvoiceItemAmounts(I)) & "" <> "") Then
                        fd_MIPercentCompleteToTal(I) = CDbl(InvoiceItemAmounts(I))
                    Else
                        fd_MIPercentCompleteToTal(I) = 0
                    End If
                End If

                ' CBool needs ExpFlag to hold True, False or numeric text. An empty value throws.
                fb_ExpFlag(I) = CBool(tRow("ExpFlag") & "")
                fb_Memo(I) = (tRow("TransactionMemo") & "")

                'populates the arraylist Grid
                Dim rNewRow As DataRow
                ' The grid row mirrors the arrays, and ArrayNum records which array index it
                ' belongs to.
                rNewRow = myTable.NewRow()

                rNewRow("Description") = tRow("ManInvDetailDesc")
                rNewRow("Amount") = tRow("ManInvDetailAmt") 'do not need to add in percent complete
                rNewRow("PercentComplete") = tRow("PercentComplete")
                rNewRow("Taxpercent") = tRow("ManInvDetailTaxPerc")
                rNewRow("TaxAmt") = tRow("ManInvDetailTaxAmt")
                rNewRow("TotalAmt") = tRow("ManInvDetailTot")
                rNewRow("ArrayNum") = I

                rNewRow("ExpFlag") = tRow("ExpFlag")
                ' When a line has no item type, it is derived from ExpFlag: expense lines get 0
                ' and other lines get 1.
                If IsDBNull(tRow("ManInvItemType")) Then
                    If tRow("ExpFlag") = True Then
                        rNewRow("ManInvItemType") = 0
                    Else
                        rNewRow("ManInvItemType") = 1
                    End If
                Else
                    rNewRow("ManInvItemType") = tRow("ManInvItemType")
                End If
                rNewRow("ManInvItemID") = tRow("ManInvItemID") & ""

                'deals with the fact that retrieved records do not have a value for this due to change
                Try
                    ' The memo is the same on every line, so the box ends with the converted memo
                    ' of the last line. A conversion error leaves the box as it was.
                    txtMemo.Text = CRTF2Text(tRow("TransactionMemo") & "")
                Catch ex As Exception

                End Try

                ' After the loop both counters equal the number of lines loaded. With no lines the
                ' loop body never runs, so they are not set here.
                fi_LastRowNum = I + 1
                fi_RowNum = I + 1

                myTable.Rows.Add(rNewRow)
            Next

            sortField = "" ' added to prevent a sort exception when loading a Maninv Invoice from database.
            ' Rebinds the grid from myTable with no row selected.
            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1

            Session("MInvmyTable") = myTable


            ' Reads the header row again for the columns the join does not return: ClientID,
            ' CliConID and RetainageAmount. After Clear, dtInv keeps its earlier columns, and Load
            ' adds any new ones.
            OleCmd.CommandText = "SELECT * FROM TransactionTable WHERE TransactionID ='" & transID.ToString & "';"
            dtInv.Clear()
            dtInv.Load(OleCmd.ExecuteReader())

            If dtInv.Rows.Count > 0 Then

                ' If no header row is found, the header controls keep whatever values they already
                ' held.
                txtProjectID.Text = dtInv.Rows(0)("ProjectID")
                txtInv.Text = dtInv.Rows(0)("TransactionInvNum") & ""

                'Invoice date
                Dim InvoiceDate As Date = dtInv.Rows(0)("InvoiceDate") & ""

                ddday.SelectedValue = InvoiceDate.Day
                ddMonth.SelectedValue = InvoiceDate.Month
                ddYear.SelectedValue = InvoiceDate.Year

                'Miscellaneous
                mskMisc.Text = Format(dtInv.Rows(0)("TransactionManInvMiscAmt") & "", "currency")
                ' Discount
                mskDisc.Text = Format(dtInv.Rows(0)("TransactionInvDiscount") & "", "currency")
                ' Paid Today
                mskPaidToday.Text = Format(dtInv.Rows(0)("TransactionManInvPaidToday") & "", "currency")

                'Retainage Amt
                Call fp_GetClientInfo(dtInv.Rows(0)("ClientID") & "", dtInv.Rows(0)("CliConID") & "")
                fs_CurrClientID = dtInv.Rows(0)("ClientID") & ""
                fs_CurrCliConID = dtInv.Rows(0)("CliConID") & ""
                txtRetainage.Text = Format(dtInv.Rows(0)("RetainageAmount") & "", "currency")

            End If

            ' A null ClientID leaves the ID empty, so the label shows a notice in place of client
            ' details.
            If fs_CurrClientID.Trim = "" Then
                lblClient.Text = " Missing Client Info"
            End If

            ' Recomputes the invoice totals from the arrays filled in the loop.
            fp_CalcArrayTotsLoop()

        Catch ex As Exception
            ' Rethrows with the original stack. Finally only drops the row references.
            Throw
        Finally
            tRow = Nothing
            drInv = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' PreRender runs after SelectedIndexChanged in the same request, so the lock is applied after
    ''' the invoice has loaded. The flag is then reset so the lock runs once per selection. Every
    ''' previously saved invoice is locked this way, not only those dated before the closing date.
    ''' </summary>
    Protected Sub ddPrevInvoice_PreRender(sender As Object, e As System.EventArgs) Handles ddPrevInvoice.PreRender
        If mblnEnableDisableControls Then
            DisableManualInvoice(False)
            mblnEnableDisableControls = False
        End If
    End Sub
    Protected Sub ddPrevInvoice_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddPrevInvoice.SelectedIndexChanged
        Dim rowInv() As DataRow
        ' A blank selection starts a new invoice. The typed project ID is saved before
        ' fp_NewMInvoice and put back afterwards.
        If Trim(ddPrevInvoice.SelectedValue) = "" Then

            Dim lCurrentProjectID As String = txtProjectID.Text.Trim
            fp_NewMInvoice()

            txtProjectID.Text = lCurrentProjectID

            ' Overrides the function done in DisableManualInvoice(False) because
            'enabling other fields must be done after validating that a Client was selected.
            mblnEnableDisableControls = False

        Else
            ' Finds the chosen number in the invoice table kept in session under MInvdtInvoice.
            ' The number must be in that table, or rowInv(0) throws.
            rowInv = CType(Session("MInvdtInvoice"), DataTable).Select("TransactionInvNum = '" & ddPrevInvoice.SelectedValue.Trim & "'")
            fp_GetOldInv(rowInv(0).Item("TransactionID"))

            'allows the invoice select box to know that manual invoice should be reloaded
            mblnEnableDisableControls = True

        End If

    End Sub

    ''' <summary>
    ''' True enables and False disables every invoicing control. Both values also clear the budget
    ''' and estimate selections and their flags.
    ''' </summary>
    Private Sub DisableManualInvoice(ByVal EnableDisable As Boolean)
        Dim strSQL As String

        ddBudget.SelectedValue = ""
        ddEstimate.SelectedValue = ""
        fb_IsInvByBudget = EnableDisable
        fb_IsInvByEstimate = EnableDisable
        cmdProcess.Enabled = EnableDisable
        cmdRefreshTE.Enabled = EnableDisable
        cmdRefresh.Enabled = EnableDisable
        grdManualInv.Enabled = EnableDisable
        cmdTD.Enabled = EnableDisable
        cmdExpDetails.Enabled = EnableDisable
        cmdPrint.Enabled = EnableDisable
        cmdProjJournal.Enabled = EnableDisable

        lnkProcess.Enabled = EnableDisable
        lnkRefreshTE.Enabled = EnableDisable
        lnkRefresh.Enabled = EnableDisable
        lnkTD.Enabled = EnableDisable
        lnkPrint.Enabled = EnableDisable
        lnkExpDetails.Enabled = EnableDisable
        lnkProjJournal.Enabled = EnableDisable
        ' Only False adds the client-side handlers. With them, link clicks return false so no
        ' postback fires, and the amount boxes cancel their blur handlers. A later call with True
        ' does not remove these attributes.
        If EnableDisable = False Then

            lnkProcess.Attributes.Add("onclick", "return false;")
            lnkRefreshTE.Attributes.Add("onclick", "return false;")
            lnkRefresh.Attributes.Add("onclick", "return false;")
            lnkTD.Attributes.Add("onclick", "return false;")
            lnkExpDetails.Attributes.Add("onclick", "return false;")
            lnkPrint.Attributes.Add("onclick", "return false;")
            lnkProjJournal.Attributes.Add("onclick", "return false;")

            lnkProjJournal.Attributes.Add("onclick", "return false;")
            mskMisc.Attributes.Add("onblur", "return false;")
            mskDisc.Attributes.Add("onblur", "return false;")
            mskRetainer.Attributes.Add("onblur", "return false;")
            mskPaidToday.Attributes.Add("onblur", "return false;")
            txtRetainage.Attributes.Add("onblur", "return false;")
        End If
        ' The memo box follows the same switch: read-only when disabled.
        txtMemo.ReadOnly = Not EnableDisable

        ' Deletes journal rows staged under the placeholder LinkID 'ManInv{}'. The flag is then
        ' cleared, so the delete runs once until something sets it again. ff_process relinks these
        ' same rows to the invoice number instead.
        If fb_DeleteJournalEntries = True Then
            strSQL = "DELETE FROM ProjectJournal WHERE LinkID Like 'ManInv{}'"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)

            fb_DeleteJournalEntries = False
        End If
    End Sub


    ''' <summary>
    ''' Marks the project's posted time entries as 'L' when their bill status is null, empty or 'N'.
    ''' The optional date range narrows the update. Callers set fi_CurrTEProcessed to -1 around this
    ''' call so the pass is not repeated.
    ''' </summary>
    Private Sub fp_CurrTEProcessedForL(Optional ByVal startDate As String = "", Optional ByVal endDate As String = "")
        Dim OleCmd As New OleDbCommand

        Dim strSQL As String

        Try
            'if done here causes the BillStatus to be marked as Processed even if the invoice is deleted.
            'Processes Project TimeEntries

            With OleCmd
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
            End With

            ' The SQL provider text has no table alias and tests posted as -1 or 1. Other
            ' providers alias the table and test True or 1.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = "UPDATE TimeEntry SET TEBillStatus = 'L' "
                    strSQL += "WHERE (((TEBillStatus) IS NULL Or (TEBillStatus)='' "
                    strSQL += "Or (TEBillStatus)='N') AND "
                    ' The date clause and its two placeholders are added only when startDate is
                    ' given, matching the parameters added below. Only startDate is tested, so
                    ' endDate is bound even when it is empty.
                    If startDate <> "" Then
                        strSQL += "((TEDate >= ?) AND (TEDate <= ?)) AND "
                    End If
                    strSQL += "((ProjectID)= ?) AND "
                    strSQL += "(TEPosted = -1 or TEPosted = 1));"
                Case Else
                    strSQL = "UPDATE TimeEntry AS TE SET TE.TEBillStatus = 'L' "
                    strSQL += "WHERE (((TE.TEBillStatus) Is Null Or (TE.TEBillStatus)='' "
                    strSQL += "Or (TE.TEBillStatus)='N') AND "
                    If startDate <> "" Then
                        strSQL += "((TEDate >= ?) AND (TEDate <= ?)) AND "
                    End If
                    strSQL += "((TE.ProjectID)= ?) AND "
                    strSQL += "((TE.TEPosted)=True or TE.TEPosted = 1));"
            End Select
            OleCmd.CommandText = strSQL
            If startDate <> "" Then
                OleCmd.Parameters.AddWithValue("@StartDate", startDate)
                OleCmd.Parameters.AddWithValue("@EndDate", endDate)
            End If
            ' OleDb binds parameters by position, so the project ID goes last to match the final
            ' placeholder.
            OleCmd.Parameters.AddWithValue("@ProjectID", txtProjectID.Text.Trim)
            OleCmd.ExecuteNonQuery()

        Catch ex As Exception
            Throw

        Finally
            ' Only the command is disposed. The session connection stays as it is for later calls.
            OleCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Does the same for the expense log: posted entries whose ELBilled is null, empty or 'N' are
    ''' set to 'L' for the project, with the same optional date range.
    ''' </summary>
    Private Sub fp_CurrExpProcessedForL(Optional ByVal startDate As String = "", Optional ByVal endDate As String = "")
        Dim OleCmd As New OleDbCommand
        Dim strSQL As String

        Try
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = "UPDATE ExpenseLog SET ELBilled = 'L' "
                    strSQL += "WHERE (((ELBilled) Is Null Or (ELBilled)='' "
                    strSQL += "Or (ELBilled)='N') AND "
                    If startDate <> "" Then
                        strSQL += "((ELDate >= ?) AND (ElDate <= ?)) AND "
                    End If
                    strSQL += "((ProjectID)= ?) AND "
                    strSQL += "((ELPosted)= -1 Or (ELPosted)=1 ));"
                Case Else
                    strSQL = "UPDATE ExpenseLog AS EL SET EL.ELBilled = 'L' "
                    strSQL += "WHERE (((EL.ELBilled) Is Null Or (EL.ELBilled)='' "
                    strSQL += "Or (EL.ELBilled)='N') AND "
                    If startDate <> "" Then
                        strSQL += "((ELDate >= ?) AND (ElDate <= ?)) AND "
                    End If
                    strSQL += "((EL.ProjectID)= ?) AND "
                    strSQL += "((EL.ELPosted)=True Or (EL.ELPosted)=1 ));"
            End Select


            ' Parameters follow the placeholder order: start date, end date, then project ID.
            With OleCmd
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                .CommandText = strSQL
                If startDate <> "" Then
                    .Parameters.AddWithValue("@StartDate", startDate)
                    .Parameters.AddWithValue("@EndDate", endDate)
                End If
                .Parameters.AddWithValue("@ProjectID", txtProjectID.Text.Trim)
            End With

            OleCmd.ExecuteNonQuery()

        Catch ex As Exception
            Throw

        Finally
            OleCmd.Dispose()

        End Try

    End Sub

End Class
