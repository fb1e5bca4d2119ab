Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Web.Mail
Imports Microsoft.VisualBasic
Imports System.Web.UI
Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState, ICallbackEventHandler

#Region "Functions"

#Region "DB Functions"

    ''' <summary>
    ''' Looks up the default cost of an expense, shows it in txtCost and returns it. An empty result
    ''' counts as 0, and a value such as "12.50" passes through Decimal to 12.5.
    ''' </summary>
    Private Function ff_GetRatesFromExpenseTable(ByVal pExpenseID As String) As Double
        Dim ls_SQL As String = "SELECT ExpCost FROM Expense WHERE ExpID = '" & pExpenseID.Trim.Replace("'", "''") & "';"
        Dim ls_Cost As String = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
        If ls_Cost = "" Then ls_Cost = "0"
        Dim ldb_Cost As Double = Convert.ToDouble(CDec(ls_Cost))
        txtCost.Text = ldb_Cost
        Return ldb_Cost
    End Function

#End Region

#Region "Refresh Functions"


    ''' <summary>
    ''' True uncovers the edit panel by hiding ImgCover and showing the date, expense, employee or
    ''' project, and description controls. False only shows ImgCover and leaves those controls as
    ''' they were, so the cover is what hides the panel.
    ''' </summary>
    Private Sub ShowHideEditPanel(ByVal bln_Show As Boolean)
        With Me
            If bln_Show Then
                .ImgCover.Visible = False
                .ddDay2.Visible = True
                .ddMonth2.Visible = True
                .ddYear2.Visible = True
                .txtExpense.Visible = True
                .txtEmpProj2.Visible = True
                .txtProjectName.Visible = True
                .txtELDescription.Visible = True
                .lnkExpenseFilters.Visible = True
                .lblExpenseID.Visible = True
                .lblEmpProj2.Visible = True
                .lblProjectName.Visible = True
                .lnkNextDay2.Visible = True
                .lnkPreviousDay2.Visible = True
                .lnkToday2.Visible = True
                .lblTEDate.Visible = True
            Else
                .ImgCover.Visible = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Clears the edit panel for a new entry and sets the buttons for adding. If the grid holds no
    ''' records, it is first refreshed from page 0.
    ''' </summary>
    Private Sub fp_NewEL()
        Dim bln_MailActionAfterDelete As Boolean = False
        If gridEL.VirtualItemCount = 0 Then
            fp_Refresh(0)
        End If
        Me.ShowHideEditPanel(True)
        With Me
            .txtEmpProj2.Text = String.Empty
            .txtProjectName.Text = String.Empty
            .txtExpense.Text = String.Empty
            .txtELDescription.Text = ""
            ' The defaults are one unit, zero taxes and billable ticked; everything else starts
            ' empty or unticked.
            .txtUnits.Text = "1"
            .txtCost.Text = ""
            .txtMU.Text = ""
            .txtchgAmt.Text = ""
            .txtELTax1.Text = "0"
            .txtELTax2.Text = "0"
            .txtELTax3.Text = "0"
            .chkSubmit.Checked = False
            .chkApproved.Checked = False
            .chkELXtra.Checked = False
            .chkPaid.Checked = False
            .txtELMemo.Text = ""
            .txtELID.Text = ""
            .TxtCstm1.Text = ""
            .TxtCstm2.Text = ""
            .TxtCstm3.Text = ""
            .cmdSave.Enabled = True
            .lnkSave.Enabled = True
            .chkBillable.Checked = True
        End With
        ' fp_SetSecurity runs after Save is enabled and before the lines below. Those lines then
        ' turn off Update, Delete and New whatever the permissions say, and turn on Cancel.
        fp_SetSecurity()
        Me.cmdUpdate.Enabled = False
        Me.lnkUpdate.Enabled = False
        Me.cmdDelete.Enabled = False
        Me.lnkDelete.Enabled = False
        Me.cmdCancelAll.Enabled = True
        Me.lnkCancelAll.Enabled = True
        Me.cmdNew.Enabled = False
        Me.lnkNew.Enabled = False
        Dim ls_SQL As String
        ' txtProjectName was cleared above, so for any view other than 0 and 2 the project name is
        ' looked up whenever txtEmpProj holds an ID. Views 0 and 2 leave it empty.
        If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
            Me.txtProjectName.Text = ""
        Else
            If Me.txtEmpProj.Text.Trim <> "" And Me.txtProjectName.Text.Trim = "" Then
                ls_SQL = "SELECT ProjectName FROM Project WHERE ProjectID = '" & txtEmpProj.Text.Trim.Replace("'", "''") & "';"
                Me.txtProjectName.Text = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
            End If
        End If
        ' Tax text is reset to 0 only for fields that are shown. A missing session flag does not
        ' equal True, so its field and label are hidden.
        If Session("ShowTax1FieldforEE") = True Then
            Me.txtELTax1.Text = "0"
            txtELTax1.Visible = True
            lblELTax1.Visible = True

        Else
            txtELTax1.Visible = False
            lblELTax1.Visible = False
        End If
        If Session("ShowTax2FieldforEE") = True Then
            Me.txtELTax2.Text = "0"
            txtELTax2.Visible = True
            ExpenseTaxLabel2.Visible = True

        Else
            txtELTax2.Visible = False
            ExpenseTaxLabel2.Visible = False
        End If

        If Session("ShowTax3FieldforEE") = True Then
            Me.txtELTax3.Text = "0"
            txtELTax3.Visible = True
            ExpenseTaxLabel3.Visible = True

        Else
            txtELTax3.Visible = False
            ExpenseTaxLabel3.Visible = False
        End If
        ' The Previous* values written by GetExpenseEntryDetails are removed so nothing from the
        ' last loaded entry carries over to the new one.
        Session.Remove("PreviousEmpID")
        Session.Remove("PreviousExpID")
        Session.Remove("PreviousELUnits")
        Session.Remove("PreviousELCost")
        Session.Remove("PreviousMarkUP")
        ' The memo options take their defaults from settings. The strings convert to Boolean, so
        ' "-1" ticks a box and "0" clears it.
        Me.chkShowELMemoOnInvoice.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
        Me.chkShowELMemoOnJournal.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")
        Me.ViewByImage.Visible = False
        Me.ViewByLabel.Visible = False
        Me.ViewByImage.Attributes.Remove("onclick")
        Me.chkFlag1.Checked = False
        Me.chkFlag2.Checked = False
        Me.chkFlag3.Checked = False
    End Sub
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        Call fp_NewEL()
    End Sub

    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        Call fp_NewEL()
    End Sub

    ''' <summary>
    ''' Both results of fp_updateEL lead to the same steps. In add-new mode the form is cleared for
    ''' the next entry; otherwise the panel is covered and only New stays active.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Dim bnlnewstatus As Boolean
        bnlnewstatus = fp_updateEL(False)
        If bnlnewstatus = False Then
            If Session("RBAddNewModeEE") = True Then
                Me.fp_NewEL()
            Else
                Me.ImgCover.Visible = True
                Me.cmdCancelAll.Enabled = False
                Me.lnkCancelAll.Enabled = False

                Me.cmdDelete.Enabled = False
                Me.lnkDelete.Enabled = False

                Me.lnkUpdate.Enabled = False
                Me.cmdUpdate.Enabled = False
                Me.cmdSave.Enabled = False
                Me.lnkSave.Enabled = False
                Me.cmdNew.Enabled = True
                Me.lnkNew.Enabled = True
            End If

        Else
            If Session("RBAddNewModeEE") = True Then
                Me.fp_NewEL()
            Else
                Me.ImgCover.Visible = True
                Me.cmdCancelAll.Enabled = False
                Me.lnkCancelAll.Enabled = False

                Me.cmdDelete.Enabled = False
                Me.lnkDelete.Enabled = False

                Me.lnkUpdate.Enabled = False
                Me.cmdUpdate.Enabled = False
                Me.cmdSave.Enabled = False
                Me.lnkSave.Enabled = False
                Me.cmdNew.Enabled = True
                Me.lnkNew.Enabled = True

            End If
        End If


    End Sub

    ''' <summary>
    ''' This handler repeats lnkSave_Click for the image button, so a change to one needs the same
    ''' change in the other.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim bnlnewstatus As Boolean
        bnlnewstatus = fp_updateEL(False)
        If bnlnewstatus = False Then
            If Session("RBAddNewModeEE") = True Then
                Me.fp_NewEL()
            Else
                Me.ImgCover.Visible = True
                Me.cmdCancelAll.Enabled = False
                Me.lnkCancelAll.Enabled = False

                Me.cmdDelete.Enabled = False
                Me.lnkDelete.Enabled = False

                Me.lnkUpdate.Enabled = False
                Me.cmdUpdate.Enabled = False
                Me.cmdSave.Enabled = False
                Me.lnkSave.Enabled = False
                Me.cmdNew.Enabled = True
                Me.lnkNew.Enabled = True
            End If

        Else
            If Session("RBAddNewModeEE") = True Then
                Me.fp_NewEL()
            Else
                Me.ImgCover.Visible = True
                Me.cmdCancelAll.Enabled = False
                Me.lnkCancelAll.Enabled = False

                Me.cmdDelete.Enabled = False
                Me.lnkDelete.Enabled = False

                Me.lnkUpdate.Enabled = False
                Me.cmdUpdate.Enabled = False
                Me.cmdSave.Enabled = False
                Me.lnkSave.Enabled = False
                Me.cmdNew.Enabled = True
                Me.lnkNew.Enabled = True

            End If
        End If


    End Sub


    ''' <summary>
    ''' Saves the display settings, records EL1.aspx as the return target and leaves for a filter
    ''' page. In views 0 and 2 this link goes to the project filter and the other link to the
    ''' employee filter; other views swap them. The settings must be saved before Response.Redirect,
    ''' which by default ends the current response.
    ''' </summary>
    Private Sub lnkEmpProj2Filters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEmpProj2Filters.Click
        Session("ReturnURL") = "TimeExpense/EL1.aspx"
        If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
            fp_SaveDisplaySettings()
            Response.Redirect("../FilterPageProjectBI.aspx")
        Else
            fp_SaveDisplaySettings()
            Response.Redirect("../FilterPageEmployee.aspx")
        End If
    End Sub

    Private Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click
        Session("ReturnURL") = "TimeExpense/EL1.aspx"
        If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
            fp_SaveDisplaySettings()
            Response.Redirect("../FilterPageEmployee.aspx")
        Else
            fp_SaveDisplaySettings()
            Response.Redirect("../FilterPageProjectBI.aspx")
        End If
    End Sub
    Private Sub lnkExpenseFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkExpenseFilters.Click
        Session("ReturnURL") = "TimeExpense/EL1.aspx"
        fp_SaveDisplaySettings()
        Response.Redirect("../FilterPageExpense.aspx")

    End Sub

    Private Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        Dim lbln_Temp As Boolean

        On Error Resume Next
        lbln_Temp = chkFilters.Checked
        Call fp_GetCurrentIDs()


    End Sub
    ''' <summary>
    ''' Copies the current project, employee and expense IDs into their Last* session values,
    ''' overwriting the earlier ones.
    ''' </summary>
    Private Sub fp_GetCurrentIDs()


        Session("EL_LastProjectID") = Session("EL_CurrentProjectID")
        Session("EL_LastEmployeeID") = Session("EL_CurrentEmployeeID")
        Session("EL_LastExpenseID") = Session("EL_CurrentExpenseID")

    End Sub

    ''' <summary>
    ''' With rViewBy2 checked, the picked date goes to the edit panel's dropdowns, which
    ''' fp_AddJournal reads; otherwise it goes to ddMonth, ddDay and ddYear. The values are numbers
    ''' as strings, so the 5th gives "5".
    ''' </summary>
    Private Sub Calendar1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Calendar1.SelectionChanged
        Dim ldt_Date As Date = Calendar1.SelectedDate
        If Me.rViewBy2.Checked = True Then
            Me.ddMonth2.SelectedValue = Month(ldt_Date)
            Me.ddDay2.SelectedValue = Day(ldt_Date)
            Me.ddYear2.SelectedValue = Year(ldt_Date)
        Else
            Me.ddMonth.SelectedValue = Month(ldt_Date)
            Me.ddDay.SelectedValue = Day(ldt_Date)
            Me.ddYear.SelectedValue = Year(ldt_Date)
        End If
    End Sub
    ''' <summary>
    ''' fp_DeleteEL ends by showing the panel controls, and the call after it shows the cover again,
    ''' so the panel ends up covered.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        Call fp_DeleteEL()
        Me.ShowHideEditPanel(False)
    End Sub

    ''' <summary>
    ''' Deletes each ticked grid row unless a rule protects it. The rules are checked against a
    ''' fresh read of all ExpenseLog rows. One alert at the end reports whether any row was skipped,
    ''' and then the grid may be reloaded.
    ''' </summary>
    Private Sub fp_DeleteEL()
        Dim liRowsAffected As Short
        Dim blnAlert As Boolean = False
        Dim ls_AlertString As String = String.Empty
        Dim dt_Time As New DataTable
        Dim ls_SQL As String = ""

        ' All rows are read once so each selected ELID can be found with DataTable.Select instead
        ' of a query per row.
        ls_SQL = "SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, ELUnits, ELCost, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, ELMemoFlag, VendorBillID, CreatedOn FROM ExpenseLog;"
        Try
            dt_Time = gf_GetDataTable2(Session("cnGlobal"), ls_SQL)

            If gridEL.Items.Count > 0 Then
                If gridEL.SelectedItem Is Nothing Then
                    gridEL.SelectedIndex = 0
                End If
            End If

            Dim idx As Integer = 0
            ' The array starts with one slot per grid row and is trimmed to the ticked count, so 5
            ' rows with 2 ticked become slots 0 to 1. With none ticked, ReDim to -1 leaves an
            ' empty array and the alert below ends the method.
            Dim lsa_ELIDs(gridEL.Items.Count - 1) As String
            Dim dgi As DataGridItem
            Dim chkSelectedRecord As CheckBox
            For Each dgi In gridEL.Items
                chkSelectedRecord = CType(dgi.Cells(1).Controls(1), CheckBox)
                If chkSelectedRecord.Checked = True Then
                    lsa_ELIDs(idx) = dgi.Cells(2).Text
                    idx += 1
                End If
            Next
            ReDim Preserve lsa_ELIDs(idx - 1)

            If lsa_ELIDs.Length < 1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('None of the expense records have been selected for deletion.'); </script>")
                Exit Sub
            End If

            Dim ls_ELID As String = ""
            For Each ls_ELID In lsa_ELIDs


                Dim foundRows As DataRow() = dt_Time.Select("ELID='" & ls_ELID.ToString & "'")
                ' An ELID not found in the table is passed over without deleting and without an
                ' alert.
                If foundRows.Length > 0 Then
                    If Not IsDBNull(foundRows(0).Item("ELBilled")) Then
                        ' Billed status "P" or "B" blocks deletion unless gi_ELAllowBilledEdit is
                        ' set.
                        If Not IsDBNull(foundRows(0).Item("ELBilled")) AndAlso (foundRows(0).Item("ELBilled") = "P" Or foundRows(0).Item("ELBilled") = "B") Then
                            If Session("gi_ELAllowBilledEdit") = False Then
                                blnAlert = True
                                Continue For
                            End If
                        End If
                    End If
                    If foundRows(0).Item("ELPosted") Then
                        ' A posted entry is blocked unless posted editing is allowed, but only
                        ' when ELBilled holds a value other than "P" or "B". A posted row with a
                        ' null ELBilled passes this check.
                        If Not IsDBNull(foundRows(0).Item("ELBilled")) AndAlso (foundRows(0).Item("ELBilled") <> "P" And foundRows(0).Item("ELBilled") <> "B") Then
                            If Session("gi_ELAllowPostedEdit") = False Then
                                blnAlert = True
                                Continue For
                            End If
                        End If
                    End If

                    ' Rows carrying a VendorBillID are skipped and raise the alert.
                    If Not IsDBNull(foundRows(0).Item("VendorBillID")) Then
                        If foundRows(0).Item("VendorBillID") IsNot String.Empty Then
                            blnAlert = True
                            Continue For
                        End If
                    End If

                    ' If ELDate is null, l_date keeps its default of 1 January 0001. That is
                    ' before any closing date, so such a row is blocked whenever a closing date is
                    ' set.
                    Dim l_date As Date
                    If Not IsDBNull(foundRows(0).Item("ELDate")) Then
                        l_date = CType(foundRows(0).Item("ELDate"), Date)
                    End If
                    If Not (Session("gs_ClosingDate") Is Nothing) Then
                        If Session("gs_ClosingDate").ToString.Trim <> "" Then
                            If Date.Compare(l_date, CType(Session("gs_ClosingDate"), Date)) <= 0 Then
                                blnAlert = True
                                Continue For
                            End If
                        End If
                    End If
                    Dim date_diff As Integer
                    ' date_diff counts days from the entry date to today: positive for past
                    ' entries, negative for future ones. With DATE_ENT_OLDER_EXP at 7, an entry 10
                    ' days old gives 10 > 7 and is skipped. One 3 days ahead gives -3 and is
                    ' checked against DATE_ENT_GREATER_EXP. This window applies only when
                    ' giTEAdjustDateBeyondSystemSettings is False or missing.
                    date_diff = DateDiff(DateInterval.Day, l_date, CDate(Now.ToShortDateString))

                    If Session("giTEAdjustDateBeyondSystemSettings") = False Then
                        Dim date_ent_older_exp As Integer = CInt(Session("DATE_ENT_OLDER_EXP"))
                        Dim date_ent_greater_exp As Integer = CInt(Session("DATE_ENT_GREATER_EXP"))
                        Select Case date_diff
                            Case 0
                            Case Is > 0 ' older
                                If date_diff <= date_ent_older_exp Then
                                Else
                                    blnAlert = True
                                    Continue For
                                End If
                            Case Is < 0 ' newer

                                If System.Math.Abs(date_diff) <= date_ent_greater_exp Then
                                Else
                                    blnAlert = True
                                    Continue For
                                End If
                        End Select
                    End If

                    ' liRowsAffected keeps the result of the last delete attempted; skipped rows
                    ' leave it unchanged.
                    liRowsAffected = gf_DeleteRecord(ls_ELID, "GUID", "ELID", "ExpenseLog", Session("gs_DataProvider"), Session("cnGlobal"))
                End If
                foundRows = Nothing
            Next
            ' One event log line is written for the whole batch, using the ID box chosen by view,
            ' whether or not any row was deleted.
            If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
                WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Log", "Delete", txtEmpProj.Text.Trim)
            Else
                WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Log", "Delete", txtEmpProj2.Text.Trim)
            End If
            ls_AlertString = "Some of the row(s) cannot be deleted because any of the following reason(s):\n\n"

            ls_AlertString += "1. They are linked to " & Session("VNDRCustonLabel") & " bill(s) or\n"
            ls_AlertString += "2. They are Billed/Approved or\n"
            ls_AlertString += "3. May have date prior to the closing date or\n"
            ls_AlertString += "4. Do not have proper delete permissions or\n"
            ls_AlertString += "5. Your securtiy settings restrict you from deleting an expense record(s) \n"
            ls_AlertString += "whose entry date falls before and after the specified date range as set in Global Settings."

            ' A single flag covers every skip reason, so the alert lists all possible causes
            ' rather than the one that applied.
            If blnAlert = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript>alert('" + ls_AlertString + "') </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript>alert('Selected row(s) deleted succesfully') </script>")
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex)
            ' Setting 1 after an exception keeps the refresh below from running.
            liRowsAffected = 1
        Finally
            'Clean - up
            dt_Time = Nothing

        End Try

        ' liRowsAffected starts at 0, so the current page is reloaded when no delete was attempted
        ' or when the last one reported 0; the selection is then cleared.
        If liRowsAffected = 0 Then
            Call fp_Refresh(gridEL.CurrentPageIndex)
            gridEL.SelectedIndex = -1
        End If
        Me.ShowHideEditPanel(True)
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        Call fp_DeleteEL()
        Me.ShowHideEditPanel(False)
    End Sub


#End Region
#Region "Display Functions"

    ''' <summary>
    ''' Applies the session permissions to buttons, checkboxes and grid columns, but only when
    ''' gb_SecurityOn is set. A missing permission value compares equal to False and disables its
    ''' control. With security off, only print, submit and approval are enabled, and every other
    ''' control is left as it was.
    ''' </summary>
    Private Sub fp_SetSecurity()
        If Session("gb_SecurityOn") = True Then
            If Session("MainSecurity_Find") = False Then
                Me.lnkFind.Enabled = False
                Me.cmdFind.Disabled = True
            Else
                Me.lnkFind.Enabled = True
                Me.cmdFind.Disabled = False

            End If
            If Session("giELAllowUpdate") = False Then
                Me.lnkUpdate.Enabled = False
                Me.cmdUpdate.Enabled = False
                Me.lnkSubmit.Enabled = False
                Me.cmdSubmit.Enabled = False
            Else
                Me.lnkUpdate.Enabled = True
                Me.cmdUpdate.Enabled = True
                Me.lnkSubmit.Enabled = True
                Me.cmdSubmit.Enabled = True
            End If
            If Session("giELAllowDelete") = False Then
                Me.lnkDelete.Enabled = False
                Me.cmdDelete.Enabled = False
            Else
                Me.lnkDelete.Enabled = True
                Me.cmdDelete.Enabled = True
            End If
            If Session("giELAllowPost") = False Then
                Me.chkApproved.Enabled = False
            Else
                Me.chkApproved.Enabled = True
            End If
            If Session("giELAccesBillCol") = False Then
                Me.chkBillable.Enabled = False
            Else
                Me.chkBillable.Enabled = True
            End If
            ' Without print permission only lnkPrintEL is disabled; lnkPrint and cmdPrint keep
            ' whatever state they had.
            If Session("giELAllowPrint") = False Then
                Me.lnkPrintEL.Enabled = False
            Else
                Me.lnkPrint.Enabled = True
                Me.cmdPrint.Enabled = True
                Me.lnkPrintEL.Enabled = True
            End If
            If Session("giELAllowMemo") = False Then
                Me.txtELMemo.Enabled = False
            Else
                Me.txtELMemo.Enabled = True
            End If
            If Session("giELAllowAddNew") = False Then
                Me.lnkNew.Enabled = False
                Me.cmdNew.Enabled = False
            Else
                Me.lnkNew.Enabled = True
                Me.cmdNew.Enabled = True
            End If
            If Session("giELAllowRemb") = False Then
                Me.chkReimb.Enabled = False
            Else
                Me.chkReimb.Enabled = True
            End If
            If Session("giELAllowMarkPaid") = False Then
                Me.chkPaid.Enabled = False
            Else
                Me.chkPaid.Enabled = True
            End If
            If Session("gi_ELAllowDescriptionEdit") = False Then
                Me.txtELDescription.ReadOnly = True
            Else
                Me.txtELDescription.ReadOnly = False
            End If
            If Session("gi_ELShowMarkup") = False Then
                Me._markupLabel.Visible = False
                Me.txtMU.Visible = False
            Else
                Me._markupLabel.Visible = True
                Me.txtMU.Visible = True
            End If
            ' Grid columns 10 and 9 are hidden and shown together with the charge amount and cost
            ' fields.
            If Session("gi_ELShowChargeAmount") = False Then
                Me.gridEL.Columns(10).Visible = False
                Me.lblchgAmt.Visible = False
                Me.txtchgAmt.Visible = False
            Else
                Me.lblchgAmt.Visible = True
                Me.txtchgAmt.Visible = True
                Me.gridEL.Columns(10).Visible = True
            End If
            If Session("gi_ELShowCostAmount") = False Then
                Me.gridEL.Columns(9).Visible = False
                Me.lblCost.Visible = False
                Me.txtCost.Visible = False
            Else
                Me.gridEL.Columns(9).Visible = True
                lblCost.Visible = True
                txtCost.Visible = True
            End If
        Else
            Me.cmdPrint.Enabled = True
            Me.lnkPrint.Enabled = True
            Me.cmdSubmit.Enabled = True
            Me.lnkSubmit.Enabled = True
            Me.chkApproved.Enabled = True
        End If
    End Sub

#End Region
#End Region

End Class
