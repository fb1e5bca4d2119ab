Imports System.Web.UI.WebControls

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' This works out the tax, billable share and total for one grid row. It stores them in the
    ''' parallel arrays at idx and in the session table, updating the row in edit mode or appending
    ''' a new one. Any exception is caught and ignored.
    ''' </summary>
    Private Sub fp_CalcRowTot(Optional ByVal isRowUpdate As Boolean = False, Optional ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs = Nothing)
        Try
            Dim strtotAmt As String
            Dim strAmount As String
            Dim strTaxPerc As String
            Dim strTaxAmt As String
            Dim idx As Int32
            Dim strPerComp As String

            'load the datatable that holds changes to grid
            strPerComp = "0"
            myTable = CType(Session("MInvmyTable"), DataTable)

            If isRowUpdate = True Then
                If grdManualInv.EditItemIndex <> -1 Then
                    ' The grid index is relative to the current page, so the page offset is added
                    ' to reach the row of the table's view, which a header click may have sorted.
                    ' For example, page 2 with a page size of 10 and edit index 3 gives row 23.
                    idx = myTable.Rows.IndexOf(myTable.DefaultView(grdManualInv.EditItemIndex + (grdManualInv.CurrentPageIndex * grdManualInv.PageSize)).Row)
                End If
            Else
                ' The row count is taken before the row is appended, so idx equals the position
                ' the new row will have. ArrayNum then matches both the table position and the
                ' array slot.
                idx = myTable.Rows.Count
                fp_AddListEntry()
            End If

            'save last row number
            fi_LastRowNum = idx

            ' Without grid event data, only the row index is recorded. No totals are calculated
            ' and the table is not changed.
            If e Is Nothing Then
                'do nothing
            Else
                'calculate totals from grid
                If grdManualInv.EditItemIndex <> -1 Then
                    strPerComp = "0"
                    strAmount = CType(e.Item.FindControl("txtEditAmount"), TextBox).Text & ""
                    ' The edit fields are not parsed here. fp_Save has already converted them and
                    ' replaced non-numeric text before calling this routine, and an empty value
                    ' becomes 0 so CDbl does not fail.
                    If strAmount = gc_EmptyString Then
                        strAmount = "0"
                    End If
                    strTaxPerc = CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Text & ""
                    If strTaxPerc = gc_EmptyString Then
                        strTaxPerc = "0"
                    End If
                    If Not IsDBNull(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text) And CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text <> "" Then
                        ' Tax is charged on the billable share only. For example, amount 1000, tax
                        ' 8 and percent complete 50 give a billable share of 500 and tax of 40.
                        ' With percent complete blank the tax is 80.
                        strTaxAmt = CStr(CDbl(strTaxPerc) * 0.01 * (CDbl(strAmount) * (CDbl(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text) / 100)))
                    Else
                        strTaxAmt = CStr(CDbl(strTaxPerc) * 0.01 * CDbl(strAmount))
                    End If
                    ' TaxAmt shows the tax of the row calculated most recently.
                    InvoiceItemTaxAmounts(idx) = CDbl(strTaxAmt)
                    TaxAmt.Text = CDbl(strTaxAmt)

                    'determine what percentage of amount is billable.
                    If Not IsDBNull(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text) And CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text <> gc_EmptyString Then
                        ' The total is the billable share plus its tax. Using the figures above,
                        ' 500 + 40 = 540, and with percent complete blank it is 1000 + 80 = 1080.
                        strtotAmt = CStr(CDbl(strAmount) * (CDbl(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text) / 100) + CDbl(strTaxAmt))
                        strPerComp = CStr(CDbl(strAmount) * (CDbl(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text) / 100))
                    Else
                        strtotAmt = CStr(CDbl(strAmount) + CDbl(strTaxAmt))
                        strPerComp = CStr(CDbl(strAmount))
                    End If

                    'adjust for values
                    InvoiceItemTotals(idx) = CDbl(strtotAmt)
                    ' This array holds the billable amount before tax, not the percent itself. In
                    ' the example above it holds 500.
                    fd_MIPercentCompleteToTal(idx) = CDbl(strPerComp)
                    'assign passed values to their array positions
                    fs_MIDescription(idx) = CType(e.Item.FindControl("txtEditDescription"), TextBox).Text
                    fs_ItemID(idx) = CType(e.Item.FindControl("txtEditItemID"), TextBox).Text & ""
                    InvoiceItemAmounts(idx) = CType(e.Item.FindControl("txtEditAmount"), TextBox).Text
                    fs_PercentComplete(idx) = CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text
                    InvoiceItemTaxRates(idx) = CDbl(strTaxPerc)
                    InvoiceItemTaxAmounts(idx) = CDbl(strTaxAmt) 'keep for calc's only
                    InvoiceItemTotals(idx) = strtotAmt
                    ' An unchecked expense box marks the line as not an expense.
                    If CType(e.Item.FindControl("chkEditIsExpense"), CheckBox).Checked <> True Then
                        fb_ExpFlag(idx) = False
                    Else
                        fb_ExpFlag(idx) = True
                    End If
                Else
                    'validate numeric fields in dataGrid before adding to totals - START
                    Dim dblnumValue As Double = 0
                    ' A missing control is skipped. A non-numeric amount becomes 0 and the
                    ' calculation goes on.
                    If Not e.Item.FindControl("txtNewAmount") Is Nothing Then
                        ' The text is converted to the global decimal format first, because
                        ' Double.TryParse reads it using the current culture.
                        CType(e.Item.FindControl("txtNewAmount"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtNewAmount"), TextBox).Text)
                        'if the new amount is not a numeric, assign a zero value and let the code proceed                        
                        If Double.TryParse(CType(e.Item.FindControl("txtNewAmount"), TextBox).Text, dblnumValue) = False Then CType(e.Item.FindControl("txtNewAmount"), TextBox).Text = "0" 'NOTE: modify text box property
                    End If

                    If Not e.Item.FindControl("txtNewTaxPerc") Is Nothing Then
                        CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Text)
                        'if the new amount is not a numeric, assign a zero value and let the code proceed                        
                        If Double.TryParse(CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Text, dblnumValue) = False Then CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Text = "0" 'NOTE: modify text box property
                    End If

                    If Not e.Item.FindControl("txtNewPercentComplete") Is Nothing Then
                        CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text)
                        'if the new amount is not a numeric, assign a zero value and let the code proceed                        
                        If Double.TryParse(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text, dblnumValue) = False Then CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text = gc_EmptyString 'NOTE: modify text box property
                    End If
                    'validate numeric fields in datagrid before adding to totals - END


                    strPerComp = "0"
                    ' The amount is read after the check above, so it is numeric or empty.
                    strAmount = CType(e.Item.FindControl("txtNewAmount"), TextBox).Text & ""
                    If strAmount = gc_EmptyString Then
                        strAmount = "0"
                    End If
                    strTaxPerc = CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Text & ""
                    If strTaxPerc = gc_EmptyString Then
                        strTaxPerc = "0"
                    End If
                    If Not IsDBNull(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text) And CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text <> gc_EmptyString Then
                        strTaxAmt = CStr(CDbl(strTaxPerc) * 0.01 * (CDbl(strAmount) * (CDbl(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text) / 100)))
                    Else
                        strTaxAmt = CStr(CDbl(strTaxPerc) * 0.01 * CDbl(strAmount))
                    End If
                    InvoiceItemTaxAmounts(idx) = CDbl(strTaxAmt)
                    TaxAmt.Text = CDbl(strTaxAmt)

                    'determine what percentage of amount is billable.
                    If Not IsDBNull(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text) And CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text <> gc_EmptyString Then
                        strtotAmt = CStr(CDbl(strAmount) * (CDbl(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text) / 100) + CDbl(strTaxAmt))
                        strPerComp = CStr(CDbl(strAmount) * (CDbl(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text) / 100))
                    Else
                        strtotAmt = CStr(CDbl(strAmount) + CDbl(strTaxAmt))
                        strPerComp = CStr(CDbl(strAmount))
                    End If

                    'adjust for values
                    InvoiceItemTotals(idx) = CDbl(strtotAmt)
                    fd_MIPercentCompleteToTal(idx) = CDbl(strPerComp)
                    'assign passed values to their array positions
                    fs_MIDescription(idx) = CType(e.Item.FindControl("txtNewDescription"), TextBox).Text
                    fs_ItemID(idx) = CType(e.Item.FindControl("txtNewItemID"), TextBox).Text & ""
                    InvoiceItemAmounts(idx) = CType(e.Item.FindControl("txtNewAmount"), TextBox).Text
                    fs_PercentComplete(idx) = CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text
                    InvoiceItemTaxRates(idx) = CDbl(strTaxPerc)
                    InvoiceItemTaxAmounts(idx) = CDbl(strTaxAmt) 'keep for calc's only
                    ' This overwrites the numeric total stored above with the string form of the
                    ' same value.
                    InvoiceItemTotals(idx) = strtotAmt

                    If CType(e.Item.FindControl("chkNewIsExpense"), CheckBox).Checked <> True Then
                        fb_ExpFlag(idx) = False
                    Else
                        fb_ExpFlag(idx) = True
                    End If
                End If

                'add or update row in datatable
                If isRowUpdate = True Then
                    'update row that was edited
                    myTable.Rows(idx).Item("Description") = fs_MIDescription(idx) & ""
                    myTable.Rows(idx).Item("ManInvItemID") = fs_ItemID(idx) & ""
                    If fb_ExpFlag(idx) = True Then
                        ' An expense line gets item type "0" and any other line gets "1".
                        fs_ItemType(idx) = "0"
                    Else
                        fs_ItemType(idx) = "1"
                    End If
                    myTable.Rows(idx).Item("ManInvItemType") = fs_ItemType(idx) & ""
                    myTable.Rows(idx).Item("Amount") = InvoiceItemAmounts(idx)

                    ' PercentComplete is written only when the text is not blank. A blank value
                    ' does not touch the column.
                    If fs_PercentComplete(idx) & "" <> gc_EmptyString Then myTable.Rows(idx).Item("PercentComplete") = CDbl(fs_PercentComplete(idx) & "")

                    myTable.Rows(idx).Item("Taxpercent") = InvoiceItemTaxRates(idx)
                    myTable.Rows(idx).Item("TaxAmt") = InvoiceItemTaxAmounts(idx)
                    If strtotAmt.Trim = gc_EmptyString Then
                        myTable.Rows(idx).Item("TotalAmt") = 0
                    Else
                        myTable.Rows(idx).Item("TotalAmt") = CDbl(strtotAmt)
                    End If
                    ' ArrayNum links the table row back to its slot in the parallel arrays.
                    myTable.Rows(idx).Item("ArrayNum") = idx
                    myTable.Rows(idx).Item("ExpFlag") = fb_ExpFlag(idx)
                    ' The changed table is written back to the session so later postbacks see it.
                    Session("MInvmyTable") = myTable
                Else
                    Dim newInvItem As DataRow = myTable.NewRow
                    newInvItem.Item("Description") = fs_MIDescription(idx) & ""
                    newInvItem.Item("ManInvItemID") = fs_ItemID(idx) & ""
                    If fb_ExpFlag(idx) = True Then
                        fs_ItemType(idx) = "0"
                    Else
                        fs_ItemType(idx) = "1"
                    End If
                    newInvItem.Item("ManInvItemType") = fs_ItemType(idx) & ""
                    newInvItem.Item("Amount") = InvoiceItemAmounts(idx)

                    If fs_PercentComplete(idx) & "" <> gc_EmptyString Then newInvItem.Item("PercentComplete") = CDbl(fs_PercentComplete(idx) & "")

                    newInvItem.Item("Taxpercent") = InvoiceItemTaxRates(idx)
                    newInvItem.Item("TaxAmt") = InvoiceItemTaxAmounts(idx)
                    newInvItem.Item("TotalAmt") = CDbl(strtotAmt)
                    newInvItem.Item("ArrayNum") = idx
                    newInvItem.Item("ExpFlag") = fb_ExpFlag(idx)
                    fi_LastRowNum = idx
                    ' fi_RowNum is set only when a row is appended.
                    fi_RowNum = idx
                    myTable.Rows.Add(newInvItem)
                    Session("MInvmyTable") = myTable
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' e must not be Nothing, because its Item is read straight away. The routine converts and
    ''' validates the edit fields, recalculates the row and the array totals, then leaves edit mode
    ''' and rebinds the grid.
    ''' </summary>
    Private Sub fp_Save(Optional ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs = Nothing)
        myTable = CType(Session("MInvmyTable"), DataTable)

        Dim dblnumValue As Double = 0

        'validate numeric fields in datagrid before adding to totals - START
        If Not e.Item.FindControl("txtEditAmount") Is Nothing Then
            CType(e.Item.FindControl("txtEditAmount"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtEditAmount"), TextBox).Text)
            'if the new amount is not a numeric, assign a zero value and let the code proceed            
            If Double.TryParse(CType(e.Item.FindControl("txtEditAmount"), TextBox).Text, dblnumValue) = False Then CType(e.Item.FindControl("txtEditAmount"), TextBox).Text = "0" 'NOTE: modify text box property
        End If

        If Not e.Item.FindControl("txtEditTaxPerc") Is Nothing Then
            CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Text)
            'if the new amount is not a numeric, assign a zero value and let the code proceed            
            If Double.TryParse(CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Text, dblnumValue) = False Then CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Text = "0" 'NOTE: modify text box property
        End If

        If Not e.Item.FindControl("txtEditPercentComplete") Is Nothing Then
            CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text)
            'if the new amount is not a numeric, assign a zero value and let the code proceed            
            If Double.TryParse(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text, dblnumValue) = False Then CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text = gc_EmptyString 'NOTE: modify text box property
        End If
        'validate numeric fields in datagrid before adding to totals - END

        'recalc row
        If grdManualInv.EditItemIndex <> -1 Then
            ' A row in edit mode is updated in place. Otherwise a new row is appended.
            fp_CalcRowTot(True, e)
        Else
            fp_CalcRowTot(False, e)
        End If

        'recalc array totals
        fp_CalcArrayTotsLoop()

        ' Edit mode is cleared only after fp_CalcRowTot has run, because that routine reads
        ' EditItemIndex both to pick the edit branch and to work out the row index.
        grdManualInv.EditItemIndex = -1
        ' The grid is rebound starting again from the first page.
        fp_PopulateManualInvoiceGrid(0, False)
    End Sub
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        'New Manual Invoice Code 
        fp_NewMInvoice()
    End Sub
    Private Sub fp_AddControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/billing_and_payments/manual_invoice.htm',false)")

        'invoice details
        cmdNew.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/newglow.gif')")
        cmdNew.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/new.gif')")
        cmdPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/printglow.gif')")
        cmdPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/print.gif')")
        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")

        cmdRefresh.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/refreshglow.gif')")
        cmdRefresh.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/refresh.gif')")
        cmdProcess.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ProcessGlow.gif')")
        cmdProcess.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Process.gif')")
        cmdTD.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/TimeDetailsGlow.gif')")
        cmdTD.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/TimeDetails.gif')")
        cmdExpDetails.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ExpenseDetailsGlow.gif')")
        cmdExpDetails.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/ExpenseDetails.gif')")

        ' ChangeDate2 receives the ids of the day, month and year dropdowns followed by the action
        ' to apply.
        lnkdtToday.Attributes.Add("href", "javascript:ChangeDate2('ddday','" & "ddMonth" & "','" & "ddYear" & "','" & "today" & "')")
        lnkdtNext.Attributes.Add("href", "javascript:ChangeDate2('ddday','" & "ddMonth" & "','" & "ddYear" & "','" & "next" & "')")
        lnkdtPrev.Attributes.Add("href", "javascript:ChangeDate2('ddday','" & "ddMonth" & "','" & "ddYear" & "','" & "previous" & "')")

        lnkTEFromToday.Attributes.Add("href", "javascript:ChangeDate2('" & "ddTEDayFrom" & "','" & "ddTEMonthFrom" & "','" & "ddTEYearFrom" & "','" & "today" & "')")
        lnkTEFromNext.Attributes.Add("href", "javascript:ChangeDate2('" & "ddTEDayFrom" & "','" & "ddTEMonthFrom" & "','" & "ddTEYearFrom" & "','" & "next" & "')")
        lnkTEFromPrev.Attributes.Add("href", "javascript:ChangeDate2('" & "ddTEDayFrom" & "','" & "ddTEMonthFrom" & "','" & "ddTEYearFrom" & "','" & "previous" & "')")

        lnkTEToToday.Attributes.Add("href", "javascript:ChangeDate2('" & "ddTEDayTo" & "','" & "ddTEMonthTo" & "','" & "ddTEYearTo" & "','" & "today" & "')")
        lnkTEToNext.Attributes.Add("href", "javascript:ChangeDate2('" & "ddTEDayTo" & "','" & "ddTEMonthTo" & "','" & "ddTEYearTo" & "','" & "next" & "')")
        lnkTEToPrev.Attributes.Add("href", "javascript:ChangeDate2('" & "ddTEDayTo" & "','" & "ddTEMonthTo" & "','" & "ddTEYearTo" & "','" & "previous" & "')")

        ' These keypress filters act only in the browser. The server still converts and parses the
        ' values.
        lblClient.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        mskDisc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskMisc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskPaidToday.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskRetainer.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtInv.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        'Listbox for ProjectID
        txtProjectID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'" & "MInvdtProject" & "',true)")
        ' Browser autocomplete is turned off so its suggestions do not compete with the lstMatch
        ' list.
        txtProjectID.Attributes.Add("autocomplete", "off")
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('" & "lstMatch" & "','txtProjectID')")
        imgListProjectID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListProjectID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        ' Leaving any of these fields posts back with its own event target name, so the server can
        ' tell which amount changed.
        mskMisc.Attributes.Add("onblur", "__doPostBack('" & "calTotalAmt_Misc" & "','');")
        mskDisc.Attributes.Add("onblur", "__doPostBack('" & "calTotalAmt_Disc" & "','');")
        mskRetainer.Attributes.Add("onblur", "__doPostBack('" & "calTotalAmt_Retainer" & "','');")
        mskPaidToday.Attributes.Add("onblur", "__doPostBack('" & "calTotalAmt_PaidToday" & "','');")
        txtRetainage.Attributes.Add("onblur", "__doPostBack('" & "calTotalAmt_Retainage" & "','');")

        Dim sConfirmationMessage As String = gc_EmptyString

        Try
            'attach refresh warning message only if data was retrieved and user proceeds to refresh the data
            Dim blnDataShown As Boolean
            'non-zero values are accepted only because of a timing problem
            'cases were encountered where an exception occurred when accessing the dollar amount during delete operations
            If lblTotal.Text = gc_EmptyString OrElse Not (CDbl(lblTotal.Text) > 0) Then
                blnDataShown = False
            Else
                blnDataShown = True
            End If

            ' The confirmation is attached only when the invoice shows a positive total and no
            ' previous invoice is selected.
            If blnDataShown = True And fb_WarningDisplayed = False And ddPrevInvoice.Text.Trim = gc_EmptyString Then
                ' note that the following message is referenced in time_and_expense.js - displayConfirmationMessage routine
                sConfirmationMessage = _
                    "Creating a Manual Invoice from Time and Expense data will\n" & _
                           "delete the contents of this invoice and fill it with matching " & _
                           "time and expense data.\n" & _
                           "Are you sure you want to do that?"

                ' Once fb_WarningDisplayed is True this branch is skipped, and the Else removes
                ' the confirmation from both controls.
                fb_WarningDisplayed = True

                'attach confirmation message and submit actions - clicking the cancel button on the
                'confirmation message box results in stopping the requested postback action
                cmdRefreshTE.Attributes.Add("onclick", "return confirm('" & sConfirmationMessage & "')")
                ' The message sits inside a single-quoted JavaScript string, so it must not
                ' contain an apostrophe. Its \n sequences are JavaScript line breaks.
                lnkRefreshTE.Attributes.Add("onclick", "return confirm('" & sConfirmationMessage & "')")

            Else
                'remove attributes if they are set
                cmdRefreshTE.Attributes.Remove("onclick")
                lnkRefreshTE.Attributes.Remove("onclick")

                'disabling the manual invoice in order to support changes to project id

                If ddPrevInvoice.Text.Trim <> gc_EmptyString Then
                    Me.DisableManualInvoice(False)
                End If

            End If

        Catch ex As Exception

        End Try

        ' The session date-time pattern is placed inside a single-quoted JavaScript string.
        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtMemo','" & Session("ShortDateTimePattern") & "')")

        'using onfocus event to check if the user selects the List button - used to disregard the refresh message, otherwise
        'user will be disrupted when a new project is selected in the control
        txtProjectID.Attributes.Add("onfocus", "if( document.getElementById('" & "Hidden2" & "').value==1) __doPostBack('" & "txtProjectID" & "','');")
        ' The two calls differ only in the flts value. Hidden2 is set to 1 when the list window
        ' opens, so the onfocus handler on txtProjectID posts back once a project has been picked.
        If chkFilters.Checked = True Then
            imgListProjectID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&flts=True&SkipEmployeeControl=" & Session("giBR_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('" & "Hidden2" & "').value=1;")
        Else
            imgListProjectID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&flts=False&SkipEmployeeControl=" & Session("giBR_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('" & "Hidden2" & "').value=1;")
        End If

        'attach client click event to show project journal entries
        If txtProjectID.Text <> gc_EmptyString Then
            Dim sInvNo As String
            If txtInv.Text.Trim = gc_EmptyString Then
                ' "ManInv{}" is passed as the link id when no invoice number has been entered.
                sInvNo = "ManInv{}"
            Else
                sInvNo = txtInv.Text.Trim
            End If

            Dim sProjParam As String = fs_UrlValue(txtProjectID.Text)
            Dim sInvParam As String = fs_UrlValue(sInvNo)

            ' Returning false stops the button from also posting the page back.
            cmdProjJournal.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & _
               sProjParam & "&jLinkID=" & sInvParam & _
               "&JType=5','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=804,height=240,scrollbars=0,resizable=0');Nwnd.focus();return false;")

            'javascript: urls in href are percent-decoded by the browser before running, so escape the percent signs once more
            lnkProjJournal.Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & _
                     sProjParam.Replace("%", "%25") & "&jLinkID=" & sInvParam.Replace("%", "%25") & _
                      "&JType=5','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=804,height=240,scrollbars=0,resizable=0');Nwnd.focus();")

        End If

    End Sub
    ''' <summary>
    ''' This does the same as the New button.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewMInvoice()
    End Sub
    ''' <summary>
    ''' UrlEncode leaves apostrophes as they are, so they are turned into %27 to keep the value from
    ''' closing the single-quoted JavaScript strings it is placed in. For example, "O'Neil" becomes
    ''' "O%27Neil". A Nothing value is treated as empty.
    ''' </summary>
    Private Shared Function fs_UrlValue(ByVal sValue As String) As String
        Return System.Web.HttpUtility.UrlEncode(sValue & "").Replace("'", "%27")
    End Function
End Class
