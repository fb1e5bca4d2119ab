Option Strict Off
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private Sub fp_ExpProcessedForB()
        'this is for expense log records from ICM that are processed after the related transaction has been posted

        Dim cmd As New OleDbCommand
        Dim ssql As String
        Try

            ' Marks the project's expense log rows still flagged 'L' and posted as 'P' and ties
            ' them to the current transaction. The SQL branch tests ELPosted for -1 or 1, and the
            ' Jet branch tests True or 1, so both ways a posted flag can be stored match.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ssql = "UPDATE ExpenseLog SET ELBilled = 'P', "
                ssql = ssql & "TransactionID = '" & fg_CurrTransID.ToString & "'"
                ssql = ssql & " WHERE (((ELBilled)='L') AND "
                ssql = ssql & "((ProjectID) = '" & Replace(Trim(txtProjectID.Text.Trim), "'", "''") & "') And "
                ssql = ssql & "((ELPosted) =-1  or (ELPosted) = 1));"
            Else
                ssql = "UPDATE ExpenseLog AS EL SET EL.ELBilled = 'P', "
                ssql = ssql & "EL.TransactionID = '" & fg_CurrTransID.ToString & "'"
                ssql = ssql & " WHERE (((EL.ELBilled)='L') AND "
                ssql = ssql & "((EL.ProjectID) = '" & Replace(Trim(txtProjectID.Text.Trim), "'", "''") & "') And "
                ssql = ssql & "((EL.ELPosted)=True OR (EL.ELPosted)=1 ));"
            End If
            ' The command uses the shared session connection, and only the command is disposed in
            ' Finally. Any failure is swallowed silently, so the caller never learns whether the
            ' rows were marked.
            cmd.Connection = Session("cnGlobal")
            cmd.CommandType = CommandType.Text
            cmd.CommandText = ssql
            cmd.ExecuteNonQuery()

            Dim da As OleDbDataAdapter
            Dim DT As DataTable
            Dim cb As OleDbCommandBuilder

            ' Each provider needs its own GUID literal: SQL Server takes a quoted string in
            ' braces, and Jet takes the {guid {...}} form. The same distinction appears in
            ' ff_Reverse.
            ssql = "SELECT * FROM ExpenseLog WHERE TransactionID = " & IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            ssql = ssql & " ORDER BY CreatedOn;"
            da = New OleDbDataAdapter(ssql, CType(Session("cnGlobal"), OleDbConnection))
            ' The command builder generates the UPDATE that da.Update needs. Without it, the
            ' LineNumber changes made below could not be written back.
            cb = New OleDbCommandBuilder(da)
            DT = New DataTable
            da.Fill(DT)
            Dim lintCount As Integer = 1
            Dim dr2 As DataRow
            ' Renumbers every expense line of the transaction from 1 in CreatedOn order, including
            ' rows linked earlier. For example, three rows become 1, 2 and 3.
            For Each dr2 In DT.Rows
                dr2("LineNumber") = lintCount
                lintCount += 1
            Next
            da.Update(DT)
            da.Dispose()
            DT.Dispose()


        Catch ex As Exception
        Finally
            cmd.Dispose()
        End Try


    End Sub
    Protected Sub cmdRefreshTE_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefreshTE.Click
        AutoFill()
    End Sub

    Protected Sub lnkRefreshTE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefreshTE.Click
        AutoFill()
    End Sub

    Private Sub grdManaulInv_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdManualInv.SortCommand
        Try
            ' The new sort expression is kept in sortField, and the grid is rebound at its current
            ' page. The selection is cleared because the selected index would now point at a
            ' different row.
            sortField = e.SortExpression
            fp_PopulateManualInvoiceGrid(grdManualInv.CurrentPageIndex, False)
            grdManualInv.SelectedIndex = -1
        Catch ex As Exception
        End Try

    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            ' A new page size can leave fewer pages, so the grid is rebound from the first page.
            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Changing the project reloads the retainers, grid, estimate or budget lines, client address,
    ''' combos, security state and a new invoice number. Any exception stops the rest of the chain
    ''' without a message.
    ''' </summary>
    Protected Sub txtProjectID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged
        Try
            Dim DoOnceFlg As Boolean = True
            Dim FoundRow() As DataRow
            fp_ShowAvailableRetainer()
            fp_PopulateManualInvoiceGrid(0, False)
            ' DoOnceFlg turns False when an estimate or budget invoice is built here. In that case
            ' fp_CalcArrayTotsLoop is not called again further down.
            If ddEstimate.Text <> "" Then
                fp_CreateInvFromEstimate(ddEstimate.Text)
                DoOnceFlg = False
            End If
            If ddBudget.Text <> "" Then
                fp_CreateInvFromBudget(ddBudget.Text)
                DoOnceFlg = False
            End If
            FoundRow = CType(Session("MInvdtProject"), DataTable).Select("ProjectID = '" & Replace(Trim(txtProjectID.Text), "'", "''") & "'")
            ' The exempt tax field is reset to 0 first, so a project missing from the cached table
            ' leaves no value from the previous project.
            Me.txtExemptItemTax.Text = "0"
            If FoundRow.Length > 0 Then
                ' Passing an empty CliConID makes fp_GetClientInfo show the client's main address
                ' rather than a contact's.
                fp_GetClientInfo(Trim(FoundRow(0)("ClientID")), "")
                fi_CurrTEProcessed = 0
                fi_CurrExpProcessed = 0
                fi_CurrBSProcessed = 0
                fs_CurrClientID = Trim(FoundRow(0)("ClientID"))
                fs_CurrCliConID = FoundRow(0)("CliConID") & ""
                fp_PopulateComboitems()
                If DoOnceFlg = True Then
                    fp_CalcArrayTotsLoop()
                End If
                Me.txtExemptItemTax.Text = FoundRow(0)("NoTax")
                ' When billing other managers' projects is not allowed, only the project's own
                ' employee keeps Process and Print enabled, and others get both disabled. When it
                ' is allowed, neither branch runs and fp_ImplementSecurity is not called here.
                If Session("AllowBillOtherMgrs_BR") = False Then
                    If Session("gs_UserID").ToString <> FoundRow(0)("EmployeeID").ToString Then
                        cmdProcess.Enabled = False
                        cmdPrint.Enabled = False
                        lnkPrint.Enabled = False
                        lnkProcess.Enabled = False
                    Else
                        fp_ImplementSecurity()
                    End If
                End If

            End If
            ' These three steps run even when the project is not found in the cached table.
            FillBillingScheduleCombo(txtProjectID.Text.Trim)
            fp_FillInvCombo()
            GetNewInvNumberMI()
        Catch ex As Exception
        End Try

    End Sub

    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_NewMInvoice() 'Free up Filter settings for new MInvoice 
    End Sub

    Protected Sub lnkTD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkTD.Click
        fp_TD_Click()
    End Sub

    Protected Sub cmdTD_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTD.Click
        fp_TD_Click()
    End Sub

    Protected Sub cmdExpDetails_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdExpDetails.Click
        fp_ED_Click()
    End Sub

    Protected Sub lnkExpDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkExpDetails.Click
        fp_ED_Click()
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_SaveDisplaySettings()
        ' Scroll position is not kept, and LogoutNavigator, a client-side function, runs when the
        ' page loads in the browser. lnkClose_Click does the same steps.
        MaintainScrollPositionOnPostBack = False
        Dim cs As ClientScriptManager = Page.ClientScript
        cs.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_SaveDisplaySettings()
        MaintainScrollPositionOnPostBack = False
        Dim cs As ClientScriptManager = Page.ClientScript
        cs.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Private Sub fp_DeleteRecord(Optional ByVal e As DataGridCommandEventArgs = Nothing)
        ' The method needs the grid event for the row index. With no event, or an empty table,
        ' nothing is removed.
        If e Is Nothing Then Exit Sub
        myTable = CType(Session("MInvmyTable"), DataTable)
        If myTable.Rows.Count = 0 Then
            Exit Sub
        End If
        ' The grid shows the table's view, which a header click may have sorted.
        Dim lint_row As Integer = myTable.Rows.IndexOf(myTable.DefaultView(e.Item.ItemIndex + (grdManualInv.CurrentPageIndex * grdManualInv.PageSize)).Row)
        ' The table row and every parallel list lose the same index. These are the same lists that
        ' fp_AddListEntry appends to, so they stay aligned with each other and with the table.
        myTable.Rows.RemoveAt(lint_row)
        fs_MIDescription.RemoveAt(lint_row)
        fs_ItemID.RemoveAt(lint_row)
        fs_ItemType.RemoveAt(lint_row)
        InvoiceItemAmounts.RemoveAt(lint_row)
        fs_PercentComplete.RemoveAt(lint_row)
        InvoiceItemTaxRates.RemoveAt(lint_row)
        InvoiceItemTaxAmounts.RemoveAt(lint_row)
        InvoiceItemTotals.RemoveAt(lint_row)
        fd_MIPercentCompleteToTal.RemoveAt(lint_row)
        fb_ExpFlag.RemoveAt(lint_row)
        fb_Memo.RemoveAt(lint_row)
        ' Both row pointers move to the row before the deleted one, so deleting the first row sets
        ' them to -1.
        fi_LastRowNum = lint_row - 1
        fi_RowNum = lint_row - 1
        'Reset the ProjLab ArrayNum back into sync with the datatable rows.
        For lint_row = 0 To myTable.Rows.Count - 1
            myTable.Rows(lint_row)("ArrayNum") = lint_row
        Next
        ' Totals are recalculated before the table goes back to the session. The grid then rebinds
        ' on page 0 with edit mode cleared.
        fp_CalcArrayTotsLoop()
        Session("MInvmyTable") = myTable
        grdManualInv.EditItemIndex = -1
        fp_PopulateManualInvoiceGrid(0, False)

    End Sub
    Public Sub fp_PopulateComboitems(ByVal InvoiceOnly As Boolean)
        'Fill list of Invoice Numbers drop down list
        Try
            Dim ssql As String
            ssql = "SELECT TransactionID,TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "
            ' Lists manual invoices, with TransactionManInv accepting either true encoding, -1 or
            ' 1. Rows flagged 'B' by fp_MarkInvPrinted are excluded, so printed invoices drop out
            ' of the list. Under SQL rules, a NULL flag fails the <> test as well.
            ssql = ssql & "FROM TransactionTable WHERE (TransactionManInv = -1 or TransactionManInv = 1) AND TransactionInvSendBillFlag <>'B'"
            ssql = ssql & " ORDER BY TransactionInvNum;"
            ddInvNum.DataSource = Nothing
            ' The dropdown shows the invoice number and returns the TransactionID. Errors leave
            ' the list as it was before, without any message.
            ddInvNum.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ssql, 0, 0, 0, True)
            ddInvNum.DataTextField = "TransactionInvNum"
            ddInvNum.DataValueField = "TransactionID"
            ddInvNum.DataBind()
        Catch
        Finally
        End Try
    End Sub
    Protected Sub ddInvNum_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddInvNum.SelectedIndexChanged
        ' The selected value is the TransactionID bound in fp_PopulateComboitems. PrevInvoice is
        ' set in the session after the invoice is loaded.
        fp_CreateInvFromExistingInv(ddInvNum.SelectedValue)
        Session("PrevInvoice") = 1
    End Sub
    Public Sub do_Insert(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdManualInv.ItemCommand
        ' ItemCommand fires for every grid command, so only Insert is handled here. Edit, update,
        ' cancel and delete have their own handlers.
        If e.CommandName = "Insert" Then

            fp_Save(e)
            grdManualInv.Columns.Item(1).Visible = True

        End If
    End Sub

    Public Sub do_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdManualInv.EditCommand
        ' While a row is in edit mode, the footer and column 1 are hidden. do_Update and do_Cancel
        ' show both again, and do_Insert restores only the column.
        grdManualInv.ShowFooter = False
        grdManualInv.EditItemIndex = e.Item.ItemIndex
        grdManualInv.Columns.Item(1).Visible = False
        fp_PopulateManualInvoiceGrid(grdManualInv.CurrentPageIndex, False)

    End Sub

    Public Sub do_Cancel(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdManualInv.CancelCommand
        grdManualInv.ShowFooter = True
        grdManualInv.EditItemIndex = -1
        grdManualInv.Columns.Item(1).Visible = True
        fp_PopulateManualInvoiceGrid(grdManualInv.CurrentPageIndex, False)

    End Sub
    Protected Sub do_Update(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles grdManualInv.UpdateCommand
        If e.CommandName = "Update" Then

            fp_Save(e)
            grdManualInv.Columns.Item(1).Visible = True
            grdManualInv.ShowFooter = True

        End If

    End Sub

    Protected Sub do_Delete(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles grdManualInv.DeleteCommand
        If e.CommandName = "Delete" Then
            fp_DeleteRecord(e)
            grdManualInv.ShowFooter = True
        End If

    End Sub

    Private Sub fp_MarkInvPrinted()
        'Marks an Invoice as (B)illed =Signifies a printed / imaged print Invoice
        Dim cmd As New OleDbCommand
        Try

            cmd.CommandType = CommandType.Text
            cmd.Connection = Session("cnGlobal")

            Dim ssql As String
            ssql = "UPDATE TransactionTable "
            ssql = ssql & "SET TransactionTable.TransactionInvSendBillFlag = 'B' "
            ' Every transaction carrying this invoice number is flagged 'B', not just one row.
            ssql = ssql & " WHERE (TransactionTable.TransactionInvNum = '" & Replace(Trim(txtInv.Text), "'", "''") & "');"

            cmd.CommandText = ssql

            cmd.ExecuteNonQuery()

        Catch ex As Exception
        Finally
            cmd.Dispose()
        End Try

    End Sub

    Private Sub fp_PrintManualInv(ByVal PrintPreview As String)
        Try

            ' Printing or previewing needs a project, because the report file lookup below is
            ' keyed on it.
            If txtProjectID.Text.Trim = "" Then
                Dim cs As ClientScriptManager = Page.ClientScript
                cs.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing/Previewing an invoice.')</script>")
                Return
            End If

            If PrintPreview = "Print" Then
                ' Print saves the invoice first through ff_process, and a result of 0 stops
                ' printing.
                Dim IsStored As Integer = ff_process(True)
                If IsStored = 0 Then Exit Sub
            End If

            Dim ReportFile As String = ""

            'Look for a custom report name first
            Dim ssql As String
            Dim FoundTheFile As String
            ssql = "SELECT ProjectMIFile FROM Project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "' AND ProjectMIType = 'Custom';"
            FoundTheFile = gf_ExecuteQueryScalar(ssql, Session("cnGlobal"))
            If FoundTheFile <> "" Then
                ' Keeps only the file name after the last backslash, since Mid is 1-based and
                ' LastIndexOf is 0-based. For example, "C:\R\Inv.rpt" has its backslash at index
                ' 4, and Mid from 6 gives "Inv.rpt". With no backslash, LastIndexOf is -1 and the
                ' whole string is kept.
                ReportFile = Mid(FoundTheFile, FoundTheFile.LastIndexOf("\") + 2)
            End If

            'No Custom Report // Get Default from Settings
            If ReportFile = "" Then
                ' The report name is taken first from the project's custom file, then from the
                ' MODULE_REPORTS_MANUALINV setting, and finally from the built-in name.
                ReportFile = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_REPORTS_MANUALINV", "", False, "") & ""
                If ReportFile = "" Then
                    ReportFile = "Manual Invoice.rpc"
                Else
                    ReportFile = Mid(ReportFile, ReportFile.LastIndexOf("\") + 2)
                End If

            End If

            ' The report name and invoice number are placed in the session before gp_OpenReport is
            ' called.
            Session("MI_ProjectInvoiceFile") = ReportFile
            Session("MI_InvNum") = txtInv.Text.Trim

            'Set to Billed Print / Preview / Process
            If PrintPreview = "Print" Then
                ' Print flags the invoice as billed and resets the form before the report is
                ' opened.
                fp_MarkInvPrinted()
                fp_NewMInvoice()
                gp_OpenReport("Manual Invoice", Session, Page, True, False)
            End If
            If PrintPreview = "Preview" Then

                ssql = "SELECT TransactionTable.TransactionInvNum FROM TransactionTable "
                ssql = ssql & "WHERE (TransactionTable.TransactionInvNum = '" & Replace(Trim(txtInv.Text), "'", "''") & "');"
                Dim InvRecCheck As String
                InvRecCheck = gf_ExecuteQueryScalar(ssql, Session("cnGlobal"))
                ' Preview runs only for an invoice number that already exists in TransactionTable.
                ' Otherwise the user is alerted and no report opens.
                If InvRecCheck = "" Then
                    Dim TheMsg As String
                    TheMsg = "Please Select an Existing  Invoice to Preview. "
                    Dim cs As ClientScriptManager = Page.ClientScript
                    cs.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('" & TheMsg & "'); </script>")
                    Exit Sub
                End If
                gp_OpenReport("Manual Invoice", Session, Page, True, False)

            End If

        Catch ex As Exception
        End Try
    End Sub
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintManualInv("Print")
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintManualInv("Print")
    End Sub

    Private Function fp_ReverseInvoice(ByVal pInvNum As String) As Boolean
        Dim CheckPayment As Integer = 0
        Dim dtIR As DataTable
        dtIR = CType(Session("dtIR"), DataTable)

        Dim ssql As String
        Dim GetTransID As String
        ' The lookup uses the number in txtInv and finds only unpaid manual transactions. If none
        ' is found, the function returns its default, False.
        ssql = "SELECT TransactionID FROM TransactionTable WHERE (TransactionInvNum = '" & Replace(txtInv.Text.Trim, "'", "''") & "') "
        ssql = ssql & "AND (PAYID IS NULL) AND (TransactionManInv = -1 or TransactionManInv = 1);"
        GetTransID = gf_ExecuteQueryScalar(ssql, Session("cnGlobal"))

        If GetTransID = "" Then Exit Function

        Dim InvNum As String = txtInv.Text.Trim
        Dim TransactionID As String = GetTransID
        Dim Joint As String = "0"
        ' The string "0" converts to False for Joint, and "-1" converts to True. The reversal
        ' therefore uses the single transaction and also deletes its ManInvDetail rows.
        Dim IsManualInv As Boolean = "-1"
        CheckPayment = 0
        If ff_Reverse(CheckPayment, InvNum, TransactionID, Joint, IsManualInv) = False Then

            Return False
        Else

            Return True

        End If

    End Function

    Private Function ff_Reverse(ByVal CheckPayment As Integer, ByVal InvNum As String, ByVal TransactionID As String, ByVal Joint As Boolean, ByVal IsManualInv As Boolean) As Boolean
        ' The result starts as False. From here on, any runtime error jumps to Smack, which
        ' returns False.
        ff_Reverse = False
        On Error GoTo Smack

        Dim ssql, sMsg, sTrans, sJoin As String
        ssql = String.Empty
        sMsg = String.Empty
        sTrans = String.Empty
        sJoin = String.Empty
        Dim RsTemp As OleDbDataReader = Nothing
        Dim cmdTemp As OleDbCommand = Nothing

        'We can not delete Transferred, partial Paid invoices that have been printed.
        'If otherwise it is OK to delete
        ssql = "SELECT TransactionTable.PayID FROM TRansactionTable "

        ' The SQL provider converts PayID to text so the comparison with an empty string can be
        ' made.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ssql = ssql & " WHERE ((CONVERT(VARCHAR(40),TransactionTable.PayID) <> '') AND (TransactionTable.PayID Is Not Null) "
        Else
            ssql = ssql & " WHERE ((TransactionTable.PayID <> '') AND (TransactionTable.PayID Is Not Null) "
        End If
        ssql = ssql & " AND (TransactionTable.TransactionInvNum = '" & Replace(InvNum.Trim, "'", "''") & "'));"

        cmdTemp = New OleDbCommand(ssql, Session("cnGlobal"))

        RsTemp = cmdTemp.ExecuteReader()
        ' Any payment recorded against the invoice number blocks the reversal. The user is alerted
        ' and the function returns False.
        If RsTemp.Read() Then
            sMsg = "Invoice #:" & InvNum.Trim & " can not be edited because there are payments "
            sMsg = sMsg & "associated with this invoice."
            Dim cs As ClientScriptManager = Page.ClientScript
            cs.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('" & sMsg & "'); </script>")
            RsTemp.Close()
            RsTemp = Nothing
            cmdTemp = Nothing
            Exit Function
        End If

        RsTemp.Close()
        RsTemp = Nothing

        ' The transaction filter goes into sJoin, using the provider's GUID literal. In the joint
        ' case, sJoin ORs together every transaction carrying the invoice number.
        If Not Joint Then
            If Session("gs_DataProvider") = "JET" Then
                sJoin = " (TransactionID = {guid {" + TransactionID.Trim + "}})"
                sTrans = " WHERE (TransactionTable.TransactionID = {guid {" + TransactionID.Trim + "}}) "
            Else
                sJoin = " (TransactionID = '{" + TransactionID.Trim + "}')"
                sTrans = " WHERE (TransactionTable.TransactionID = '{" + TransactionID.Trim + "}') "
            End If
        Else
            If Joint = True Then
                ssql = "SELECT TransactionTable.TransactionID FROM TransactionTable WHERE TransactionInvNum = '" + Replace(InvNum.Trim, "'", "''") + "';"

                cmdTemp.CommandText = ssql
                RsTemp = cmdTemp.ExecuteReader()
                While RsTemp.Read
                    If Not sJoin = "" Then sJoin = sJoin + " OR "
                    sJoin = sJoin + "(TransactionID = '{" & RsTemp.Item("TransactionID").ToString & "}')"
                End While
                RsTemp.Close()
                RsTemp = Nothing
                sTrans = " WHERE (TransactionTable.TransactionInvNum = '" + Replace(Trim(InvNum), "'", "''") + "' "
                sTrans = sTrans + " AND (TransactionTable.PayID is Null))"
            End If
        End If

        If IsManualInv Then
            ' The detail rows are deleted, then the transaction. Billing schedule lines, expense
            ' logs and time entries linked to it are then released back to an unbilled state.
            ssql = "DELETE FROM ManInvDetail " & " WHERE " & sJoin & ";"
            cmdTemp.CommandText = ssql
            cmdTemp.ExecuteNonQuery()
        End If
        ' These statements run one by one with no transaction, so if a later statement fails, the
        ' earlier deletes and updates stay in effect.
        ssql = "DELETE FROM TransactionTable " & " WHERE " & sJoin & ";"
        cmdTemp.CommandText = ssql
        cmdTemp.ExecuteNonQuery()

        ssql = "UPDATE BillingScheduleDetail "
        ssql = ssql & " SET TransactionID = Null, BSDStatus = Null "
        ssql = ssql & " WHERE (" & sJoin & ");"
        cmdTemp.CommandText = ssql
        cmdTemp.ExecuteNonQuery()

        ssql = "UPDATE ExpenseLog "
        ssql = ssql & " SET ELBilled = 'N', TransactionID = Null "
        ssql = ssql & " WHERE (" & sJoin & ");"
        cmdTemp.CommandText = ssql
        cmdTemp.ExecuteNonQuery()

        ssql = "UPDATE TimeEntry "
        ssql = ssql & " SET TEBillStatus = 'N', TransactionID = Null "
        ssql = ssql & " WHERE (" & sJoin & ");"
        cmdTemp.CommandText = ssql
        cmdTemp.ExecuteNonQuery()

        ' Journal entries linked to the invoice are relinked under a REV- prefix. For example,
        ' LinkID 1001 becomes REV-1001.
        ssql = "UPDATE ProjectJournal Set LinkID='" & "REV-" + Replace(InvNum.Trim, "'", "''") & "' WHERE LinkID='" & Replace(InvNum, "'", "''") & "'"

        cmdTemp.CommandText = ssql
        cmdTemp.ExecuteNonQuery()

        Dim sLast As String
        ' Braces are stripped and case is ignored when comparing with the last invoice number.
        ' gf_AutoIncrement is called for the LastInvNum counter only when the reversed invoice
        ' carries that number.
        sLast = Replace(Replace(Session("LastInvNum").ToString, "{", ""), "}", "")
        If sLast.ToUpper = InvNum.ToUpper Then
            gf_AutoIncrement(Session, Session("LastInvNum"), "LastInvNum", True, "INV")
        End If
        ff_Reverse = True
        cmdTemp = Nothing

        Exit Function
' Resume Next lets the cleanup go on even when no reader was opened. The result stays False.
Smack:
        On Error Resume Next
        If RsTemp.IsClosed = False Then RsTemp.Close()
        ff_Reverse = False
    End Function

    Protected Sub cmdPreview_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPreview.Click
        fp_PrintManualInv("Preview")
    End Sub

    Protected Sub lnkPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPreview.Click
        fp_PrintManualInv("Preview")
    End Sub

    Protected Sub ddBillingSchedule_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddBillingSchedule.SelectedIndexChanged
        ' A billing schedule invoice is built only when both a schedule and a project are chosen.
        ' fi_CurrBSProcessed is set to -1 before it is built.
        If Not (ddBillingSchedule.Text.Trim = "" Or txtProjectID.Text.Trim = "") Then
            fi_CurrBSProcessed = -1
            CreateInvoiceFromBS(ddBillingSchedule.Text.Trim, txtProjectID.Text.Trim)
        End If


    End Sub
End Class
