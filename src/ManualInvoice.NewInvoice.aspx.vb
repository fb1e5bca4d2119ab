' Resets or restores a manual invoice entry page and fills its lookup lists. Lookup tables are
' cached in Session under "MInv..." keys. fp_FillInvCombo queries the database only when its key
' is empty, so both fp_NewMInvoice and fp_getLastSettings clear the keys before calling the
' populate routines. fp_NewMInvoice blanks every field, sets dates to today, gets a new invoice
' number and enables controls from session permission flags. fp_getLastSettings instead restores
' the project, invoice number, options and date range from session values. Time entries and
' expense logs flagged 'L' are set back to 'N' when their details were opened or their processed
' counter is -1.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Session caches are cleared before the populate calls because fp_FillInvCombo reuses a cached
    ''' table whenever its key is set. Reversing the order would rebind stale invoice rows.
    ''' </summary>
    Private Sub fp_NewMInvoice()
        Try
            Session("MInvdtBudget") = Nothing
            Session("MInvdtProject") = Nothing
            Session("MInvdtEstimate") = Nothing
            Session("MInvdtInvoice") = Nothing
            Session("MInvdtItems") = Nothing
            Session("MInvdtBS") = Nothing

            fp_PopulateComboProject()
            fp_PopulateComboBudget()
            fp_PopulateComboEstimate()
            fp_FillInvCombo()
            fp_PopulateComboitems()

            txtProjectID.Text = ""
            ddBudget.SelectedValue = ""
            ddEstimate.SelectedValue = ""
            ' The empty value matches the blank row that fp_FillInvCombo appends. If a setter here
            ' throws, the outer Catch skips every later step, including the permission settings.
            ddPrevInvoice.SelectedValue = ""
            fb_IsInvByBudget = False
            fb_IsInvByEstimate = False
            txtInv.Text = ""
            ' Each call sets one month/day/year triple of drop-downs to today's date.
            fp_SetDateToToday(ddMonth, ddday, ddYear)
            fp_SetDateToToday(ddTEMonthFrom, ddTEDayFrom, ddTEYearFrom)
            fp_SetDateToToday(ddTEMonthTo, ddTEDayTo, ddTEYearTo)

            txtProjectID.Text = ""
            lblClient.Text = ""
            ddPrevInvoice.SelectedValue = ""
            lblTotal.Text = FormatCurrency("0")
            lblsubtotal.Text = FormatCurrency("0")
            lblTaxTot.Text = FormatCurrency("0")
            mskMisc.Text = ""
            mskDisc.Text = ""
            mskPaidToday.Text = ""
            mskRetainer.Text = ""
            txtRetAva.Text = ""
            txtClientRetainer.Text = ""
            txtServiceAmt.Text = ""
            txtExpAmt.Text = ""
            lblBalDue.Text = ""
            txtMemo.Text = ""

            ' If the session holds no table, there is nothing to clear and the reset continues
            ' with the permission and journal steps below.
            myTable = CType(Session("MInvmyTable"), DataTable)
            If myTable IsNot Nothing Then myTable.Clear()

            fp_ResetGlobalVariables(False)

            fp_PopulateManualInvoiceGrid(0, False)

            grdManualInv.SelectedIndex = -1

            ' Stores back the same table, now emptied, or Nothing if the session held none.
            Session("MInvmyTable") = myTable

            ' Both processed counters are zeroed before fp_ProcessTEELforN runs below. Its "-1"
            ' tests are therefore false here, so only the details-clicked flags decide whether it
            ' updates rows.
            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = 0

            'Allow User to modify invoice # if the user has access rights
            Try
                ' A failure is ignored so the permission steps still run, and txtInv then keeps
                ' the empty text set above.
                GetNewInvNumberMI()
            Catch ex As Exception

            End Try
            ' CBool of a missing session value gives False, so a permission flag that was never
            ' set leaves its control disabled.
            txtInv.Enabled = CBool(Session("AllowUpdate_BR"))


            cmdProcess.Enabled = CBool(Session("AllowToBill_BR"))
            lnkProcess.Enabled = CBool(Session("AllowToBill_BR"))

            grdManualInv.Enabled = CBool(Session("AllowUpdate_BR"))

            cmdTD.Enabled = CBool(Session("ViewTD_BR"))
            lnkTD.Enabled = CBool(Session("ViewTD_BR"))

            cmdExpDetails.Enabled = CBool(Session("ViewExpDetails_BR"))
            lnkExpDetails.Enabled = CBool(Session("ViewExpDetails_BR"))


            ' The refresh buttons are enabled whatever the user's permission flags are.
            cmdRefreshTE.Enabled = True
            lnkRefreshTE.Enabled = True

            cmdRefresh.Enabled = True
            lnkRefresh.Enabled = True

            fp_ProcessTEELforN()

            ' The flag is cleared after the delete, so later resets skip this step until the flag
            ' is set again.
            If fb_DeleteJournalEntries Then

                Dim ls_sql As String
                ls_sql = "DELETE FROM ProjectJournal WHERE LinkID Like 'ManInv{}'"
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql)
                fb_DeleteJournalEntries = False
            End If

        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Each UPDATE has no filter other than the status, so it changes every 'L' row in its table.
    ''' Each runs only when its details flag is True or its processed counter is -1.
    ''' </summary>
    Private Sub fp_ProcessTEELforN()
        If fb_TEDetailsClicked = True Or fi_CurrTEProcessed = -1 Then
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE TimeEntry SET TEBillStatus= 'N' WHERE TEBillStatus = 'L';")
        End If

        If fb_ELDetailsClicked = True Or fi_CurrExpProcessed = -1 Then
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE ExpenseLog SET ELBilled= 'N' WHERE ELBilled = 'L';")
        End If
    End Sub

    ''' <summary>
    ''' Values are unpadded strings; for example, the fifth of March gives "3" and "5", so the list
    ''' item values must use that form.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
        ddMM.SelectedValue = Today.Month.ToString
        ddDD.SelectedValue = Today.Day.ToString
        ddYY.SelectedValue = Today.Year.ToString
    End Sub

    ''' <summary>
    ''' When the cache is filled, the query is skipped and the cached table is only refiltered for
    ''' the current project.
    ''' </summary>
    Private Sub fp_FillInvCombo()
        Dim lreader As OleDbDataReader = Nothing
        Dim lcmd As OleDbCommand = New OleDbCommand
        Dim ls_sql As String
        If Session("MInvdtInvoice") Is Nothing Then
            ls_sql = "SELECT TransactionID,TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "

            'Display only project based on security 
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ls_sql &= "FROM TransactionTable "
                ls_sql += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType=1 AND EmployeeControl.EmployeeID = ?) EC "
                lcmd.Parameters.AddWithValue("@EmployeeID", CStr(Session("gs_UserID")))
                ls_sql = ls_sql & "ON TransactionTable.ProjectID = EC.ControlID "
            Else
                ls_sql &= "FROM TransactionTable "
            End If

            ' Only rows whose TransactionManInv is -1 or 1 are listed.
            ls_sql &= "WHERE (TransactionManInv = -1 or TransactionManInv = 1) "
            ls_sql = ls_sql & "ORDER BY TransactionInvNum;"

            Try
                With lcmd
                    .Connection = CType(Session("cnGlobal"), OleDbConnection)
                    .CommandType = CommandType.Text
                    .CommandText = ls_sql
                End With

                lreader = lcmd.ExecuteReader
                dtInvoice.Clear()
                dtInvoice.Load(lreader)

                ' This blank row survives the filter below through its "OR ProjectID =''" clause.
                ' It gives the list the empty entry that the final SelectedValue = "" picks.
                dtInvoice.Rows.Add(System.Guid.NewGuid, "", Nothing, "", Nothing)

                Session("MInvdtInvoice") = dtInvoice

            Catch Ex As Exception
            End Try
        End If

        Dim dvInvoice As DataView = CType(Session("MInvdtInvoice"), DataTable).DefaultView
        ' Quotes are doubled for the filter syntax; for example, O'Neil becomes 'O''Neil'.
        dvInvoice.RowFilter = "ProjectId='" & Replace(txtProjectID.Text, "'", "''") & "' OR ProjectID =''"
        With ddPrevInvoice
            .DataSource = Nothing
            .DataSource = dvInvoice
            .DataTextField = "TransactionInvNum"
            .DataValueField = "TransactionInvNum"
            .DataBind()
        End With
        ddPrevInvoice.SelectedValue = ""
    End Sub

    ''' <summary>
    ''' Lists the project's billing schedule lines whose BSDStatus is null, 'N' or 'L', ordered by
    ''' BSDBillNum. It binds them to ddBillingSchedule and caches the table in Session("MInvdtBS").
    ''' </summary>
    Private Sub FillBillingScheduleCombo(ByVal ProjectID As String)
        Try

            Dim ls_SQL = "SELECT BSDCounter, ProjectID, BSDBillNum, BSDPercent, BSDAmount, BSDDate, TransactionID, BSDStatus, TransNumOld, BSDRetainerAppliedAmt, BSDInclExp, "
            ls_SQL = ls_SQL & "BSDInclExtra, BSDRetainerAppliedPerc, BSDBillSchedAmtPerc, calc_BSDNetBill, BSShowNotesonInv, BSDNotes, LastUpdated FROM BillingScheduleDetail "
            ls_SQL = ls_SQL & "WHERE ((BillingScheduleDetail.BSDStatus Is Null) OR (BillingScheduleDetail.BSDStatus ='N') OR (BillingScheduleDetail.BSDStatus ='L')) AND "
            ls_SQL = ls_SQL & "ProjectID = '" & Replace(ProjectID, "'", "''") & "' ORDER BY BSDBillNum"

            dtBS.Clear()
            dtBS = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 0, 0, True)

            ' The row inserted at index 0 with a null bill number makes the first list item blank,
            ' so no schedule line starts selected.
            Dim lnewrow As DataRow = dtBS.NewRow
            lnewrow.Item("BSDBillNum") = DBNull.Value
            dtBS.Rows.InsertAt(lnewrow, 0)

            With ddBillingSchedule
                .DataSource = dtBS
                .DataTextField = "BSDBillNum"
                .DataValueField = "BSDBillNum"
                .DataBind()
            End With

            Session("MInvdtBS") = dtBS
        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unlike fp_NewMInvoice, this leaves Session("MInvdtItems") and MInvmyTable untouched and sets
    ''' fb_IsTEELEdited to True.
    ''' </summary>
    Private Sub fp_getLastSettings()
        Try
            Session("MInvdtBudget") = Nothing
            Session("MInvdtProject") = Nothing
            Session("MInvdtEstimate") = Nothing
            Session("MInvdtInvoice") = Nothing
            Session("MInvdtBS") = Nothing

            fp_PopulateComboProject()
            fp_PopulateComboBudget()
            fp_PopulateComboEstimate()
            fp_FillInvCombo()
            fp_PopulateComboitems()

            ddBudget.SelectedValue = ""
            ddEstimate.SelectedValue = ""
            ddPrevInvoice.SelectedValue = ""
            fp_ResetGlobalVariables(False)
            fb_IsTEELEdited = True

            txtProjectID.Text = CStr(Session("TEProjID"))
            txtInv.Text = CStr(Session("TEInvNO"))
            Try
                ' An invoice id that is not in ddInvNum is ignored, so the restore continues.
                ddInvNum.SelectedValue = CStr(Session("TransID"))
            Catch ex As Exception

            End Try
            txtInv.Attributes("InvNoWithBraces") = CStr(Session("TEInvNoBraces"))

            Try
                If Session("chkNonBilllableItems") IsNot Nothing Then chkNonBilllableItems.Checked = CBool(Session("chkNonBilllableItems"))
            Catch ex As Exception

            End Try

            Try
                If Session("chkShowDates") IsNot Nothing Then chkShowDates.Checked = CBool(Session("chkShowDates"))
            Catch ex As Exception

            End Try

            ' These conversions sit outside any inner Try, so a session value that is not a date
            ' ends the rest of the restore at the outer Catch.
            Dim ldt_From As Date = CDate(Session("TEdtFrom"))
            Dim ldt_TO As Date = CDate(Session("TEdtTo"))

            ' Appending "" turns a missing session value into an empty string.
            lblClient.Text = Session("Clientaddress") & ""
            txtClientRetainer.Text = Session("MIClientRet") & ""
            txtRetAva.Text = Session("MIProjRetAva") & ""
            ddMonth.SelectedValue = Today.Month.ToString
            ddday.SelectedValue = Today.Day.ToString
            ddYear.SelectedValue = Today.Year.ToString
            ' Selections apply in order; a value missing from its list throws and skips the
            ' remaining selections in this block only.
            Try
                ddTEDayFrom.SelectedValue = ldt_From.Day.ToString
                ddTEMonthFrom.SelectedValue = ldt_From.Month.ToString
                ddTEYearFrom.SelectedValue = ldt_From.Year.ToString
                ddTEDayTo.SelectedValue = ldt_TO.Day.ToString
                ddTEMonthTo.SelectedValue = ldt_TO.Month.ToString
                ddTEYearTo.SelectedValue = ldt_TO.Year.ToString
            Catch ex As Exception

            End Try
            ddPrevInvoice.SelectedValue = ""
            lblTotal.Text = FormatCurrency("0")
            lblsubtotal.Text = FormatCurrency("0")
            lblTaxTot.Text = FormatCurrency("0")
            mskMisc.Text = ""
            mskDisc.Text = ""
            mskPaidToday.Text = ""
            mskRetainer.Text = ""
            txtServiceAmt.Text = ""
            txtExpAmt.Text = ""
            lblBalDue.Text = ""
            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"

        Catch Ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Reads the user's MI_DisplaySettings as comma-separated "from,to" dates for the time-entry
    ''' range lists.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Try
            Dim lsUser As String = UCase(Session("gs_UserID"))
            Dim ls_settings As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MI_DisplaySettings", ("0"), True, lsUser)
            Dim astr As String() = Split(ls_settings, ",")
            ' UBound above 0 means at least two parts, so a setting with no comma, including an
            ' empty one, leaves the lists unchanged.
            If UBound(astr) > 0 Then
                Dim ldt_From As Date = CDate(astr(0))
                Dim ldt_TO As Date = CDate(astr(1))
                ddTEDayFrom.SelectedValue = ldt_From.Day.ToString
                ddTEMonthFrom.SelectedValue = ldt_From.Month.ToString
                ddTEYearFrom.SelectedValue = ldt_From.Year.ToString
                ddTEDayTo.SelectedValue = ldt_TO.Day.ToString
                ddTEMonthTo.SelectedValue = ldt_TO.Month.ToString
                ddTEYearTo.SelectedValue = ldt_TO.Year.ToString
            End If
        Catch ex As Exception
            'Error
        End Try

    End Sub

    Private Sub GetNewInvNumberMI()
        Dim ls_newInvNum As String
        ' The number is capped at 95 characters. The braced form is kept in the InvNoWithBraces
        ' attribute and shown with braces removed; for example, "{A}12" displays as "A12".
        ls_newInvNum = gf_AutoIncrement(Session, Session("LastInvNum").ToString(), "LastInvNum", False, "INV_NEXT")
        If ls_newInvNum <> "" Then
            If ls_newInvNum.Length > 95 Then ls_newInvNum = ls_newInvNum.Substring(0, 95)
        End If
        txtInv.Attributes.Add("InvNoWithBraces", ls_newInvNum)
        'remove {} from Invoice Number
        ls_newInvNum = Replace(Replace(ls_newInvNum, "{", ""), "}", "")
        txtInv.Text = ls_newInvNum

        Session("CustomInvoiceNumber") = False

        ' fp_NewMInvoice empties the project box before calling this, so this branch is skipped
        ' there. Rows(0) requires the project to exist, or an exception leaves the method.
        If txtProjectID.Text.Trim() <> "" Then
            Dim drNew As DataRow = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT UseCustomInvNum, InvPrefix, InvNum, InvPostFix, UseProjectMemoOnInv, ProjectMemo  FROM Project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim(), "'", "''") & "'", 0, 0, 0, True).Rows(0)
            ' A custom number is prefix + (InvNum + 1) + postfix; for example, "P-", 41 and ""
            ' give "P-42". The bare 42 goes to the CustomInvoiceNumber attribute.
            If drNew("UseCustomInvNum").ToString.Trim() = "-1" Then
                ls_newInvNum = drNew("InvPrefix") & String.Concat("", (Convert.ToInt64(drNew("InvNum")) + 1).ToString()) & ("") + drNew("InvPostfix") & ""
                txtInv.Attributes("CustomInvoiceNumber") = (Convert.ToInt64(drNew("InvNum")) + 1).ToString()
                txtInv.Text = ls_newInvNum.Trim()
                txtInv.Attributes("InvNoWithBraces") = txtInv.Text
                Session("CustomInvoiceNumber") = True
            End If
            ' When UseProjectMemoOnInv is "-1", the project memo is passed through
            ' GeneralProcedures.CRTF2Text into txtMemo.
            If drNew("UseProjectMemoOnInv").ToString.Trim() = "-1" Then
                txtMemo.Text = GeneralProcedures.CRTF2Text(drNew("ProjectMemo").ToString() & "")
                ' A memo that converts to just "&nbsp;" is treated as empty.
                If txtMemo.Text = "&nbsp;" Then txtMemo.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only clears the grid selection; no fields or session values are reset.
    ''' </summary>
    Private Sub fp_Addnew()
        grdManualInv.SelectedIndex = -1
    End Sub

End Class
