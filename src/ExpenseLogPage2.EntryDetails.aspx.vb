#Region "Imports"
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
#End Region

Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page

#Region "Variables List"

#End Region

#Region "Page Methods"
    ''' <summary>
    ''' Loads the entry selected in gridEL into the edit panel and decides which actions the user
    ''' may take on it. The checks run in a fixed order: fp_SetSecurity first, then the billed and
    ''' posted locks. Because of that order, the locks can disable buttons that security enabled.
    ''' </summary>
    Private Sub GetExpenseEntryDetails()
        ShowHideEditPanel(True)

        '---- If txtEmpProj is empty the grid is not visible.
        If txtEmpProj.Text = String.Empty Then
            gridEL.Visible = False
            txtMsg.Visible = True
            Exit Sub
        End If

        '----- Set the pagesize
        If gridEL.Items.Count > 0 Then
            ' Falls back to the first row when none is selected, because the ELID is read from the
            ' selected row's third cell just below.
            If gridEL.SelectedItem Is Nothing Then
                gridEL.SelectedIndex = 0
            End If
        End If
        ' SelectedValue is a string converted implicitly to the page size, so "25" gives 25 rows
        ' per page.
        gridEL.PageSize = Me.ddRows.SelectedValue

        Dim sELID As String = gridEL.SelectedItem.Cells(2).Text

        '---- Bind Values to TextBoxes Dropdowns and CheckBoxes
        If sELID <> String.Empty Then
            Dim dt As New DataTable
            Dim sMemo As String = String.Empty
            Dim sTmp As String = String.Empty
            Dim sSQL As String = ""
            ' Parsing through Guid normalises the ID to the hyphenated 32-digit form without
            ' braces, and the braces are added in the SQL. Text that is not a GUID makes this
            ' constructor throw.
            Dim sELIDValue As String = New Guid(sELID).ToString("D")

            ' The GUID literal differs by provider: JET gets the {guid {...}} syntax and every
            ' other provider gets a quoted '{...}' string. Both queries put Project.ProjectName
            ' first, so it is column 0 of the row, and the numeric indices below count the
            ' ExpenseLog columns that follow from *.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = "SELECT Project.ProjectName, * FROM ExpenseLog " & _
                        "INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID " & _
                        "WHERE ExpenseLog.ELID={guid {" & sELIDValue & "}};"
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, Session("MaximumRecords"), False)
            Else
                sSQL = "SELECT Project.ProjectName, * FROM ExpenseLog " & _
                        "INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID " & _
                        "WHERE ExpenseLog.ELID='{" & sELIDValue & "}';"
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, Session("MaximumRecords"), False)
            End If

            ' txtELID keeps the ID as it appeared in the grid cell, not the normalised form used
            ' in the query.
            Me.txtELID.Text = sELID

            '---- Bind Dropdown for date
            Dim dDate As Date = dt.Rows(0).Item(12)

            ' The date parts are assigned as numbers converted to strings, so March gives "3" and
            ' the dropdowns need items with those values.
            Me.ddMonth2.SelectedValue = dDate.Month()
            Me.ddDay2.SelectedValue = dDate.Day()
            Me.ddYear2.SelectedValue = dDate.Year()

            ' A null in column 37 puts the paid-date dropdowns on their MM, DD and YYYY
            ' placeholder items instead of a date.
            If Not IsDBNull(dt.Rows(0).Item(37)) Then
                Dim dDate1 As Date = dt.Rows(0).Item(37)
                ddMonthPaid.SelectedValue = dDate1.Month()
                ddDayPaid.SelectedValue = dDate1.Day()
                ddYearPaid.SelectedValue = dDate1.Year()
            Else
                ddMonthPaid.SelectedValue = "MM"
                ddDayPaid.SelectedValue = "DD"
                ddYearPaid.SelectedValue = "YYYY"
            End If

            '---- Bind Textboxes
            sTmp = dt.Rows(0).Item(3)

            ' In views 0 and 2, column 3 goes to txtEmpProj2 and column 2 to txtEmpProj, and any
            ' other view swaps them. fp_AddJournal reads the boxes back the same way, taking the
            ' project from txtEmpProj2 and the employee from txtEmpProj in views 0 and 2. So
            ' column 2 is the employee ID, which Session("PreviousEmpID") also records.
            If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
                txtEmpProj2.Text = dt.Rows(0).Item(3)
                txtProjectName.Text = dt.Rows(0).Item(0)
                txtEmpProj.Text = dt.Rows(0).Item(2)
            Else
                txtEmpProj2.Text = dt.Rows(0).Item(2)
                txtEmpProj.Text = dt.Rows(0).Item(3)
                txtProjectName.Text = dt.Rows(0).Item(0)
            End If

            ' The Previous* session values keep the loaded employee, expense, units, cost and
            ' markup; fp_NewEL removes them when a new entry is started.
            Session("PreviousEmpID") = dt.Rows(0).Item(2)
            txtExpense.Text = dt.Rows(0).Item(4)
            Session("PreviousExpID") = dt.Rows(0).Item(4)
            txtELDescription.Text = dt.Rows(0).Item(5)
            txtUnits.Text = dt.Rows(0).Item("ELUnits")
            Session("PreviousELUnits") = dt.Rows(0).Item("ELUnits")
            txtCost.Text = dt.Rows(0).Item(6)
            Session("PreviousELCost") = dt.Rows(0).Item("ELCost")
            txtMU.Text = dt.Rows(0).Item("ELMarkup")
            Session("PreviousMarkUP") = dt.Rows(0).Item("ELMarkup")
            txtchgAmt.Text = dt.Rows(0).Item("ELChgAmt")
            txtELTax1.Text = dt.Rows(0).Item("ELTax1")
            txtELTax2.Text = dt.Rows(0).Item("ELTax2")
            txtELTax3.Text = dt.Rows(0).Item("ELTax3")
            ' Concatenating with an empty string turns a null memo into "", so the conversion
            ' below is skipped for it.
            sMemo = CType(dt.Rows(0).Item("ELMemo") & "", String)

            If sMemo <> "" Then
                sMemo = CRTF2Text(sMemo)
            End If

            Me.txtELMemo.Text = sMemo

            ' Each flag checkbox is changed only when its column is not null; a null leaves the
            ' box as the previous entry or postback left it.
            If Not IsDBNull(dt.Rows(0).Item("ELBillable")) Then
                chkBillable.Checked = CType(dt.Rows(0).Item("ELBillable"), Boolean)
            End If
            If Not IsDBNull(dt.Rows(0).Item("ELPosted")) Then
                chkApproved.Checked = CType(dt.Rows(0).Item("ELPosted"), Boolean)
            End If
            If Not IsDBNull(dt.Rows(0).Item("Reimbursable")) Then
                chkReimb.Checked = CType(dt.Rows(0).Item("Reimbursable"), Boolean)
            End If
            If Not IsDBNull(dt.Rows(0).Item("ELPaid")) Then
                chkPaid.Checked = CType(dt.Rows(0).Item("ELPaid"), Boolean)
            End If
            If Not IsDBNull(dt.Rows(0).Item("ELFlag1")) Then
                chkFlag1.Checked = dt.Rows(0).Item("ELFlag1")
            End If
            If Not IsDBNull(dt.Rows(0).Item("ELFlag2")) Then
                chkFlag2.Checked = dt.Rows(0).Item("ELFlag2")
            End If
            If Not IsDBNull(dt.Rows(0).Item("ELFlag3")) Then
                chkFlag3.Checked = dt.Rows(0).Item("ELFlag3")
            End If


            ' A paid entry gets its Reimbursable box locked. fp_SetSecurity runs afterwards and,
            ' with security on, sets chkReimb.Enabled from giELAllowRemb, which can override this.
            If chkPaid.Checked Then
                chkReimb.Enabled = False
            Else
                chkReimb.Enabled = True
            End If


            If Not IsDBNull(dt.Rows(0).Item("ApprovalStatus")) Then
                chkSubmit.Checked = CType(dt.Rows(0).Item("ApprovalStatus"), Boolean)
            Else
                chkSubmit.Checked = False
            End If

            ' Security is applied before the billed and posted checks so that those checks have
            ' the last word on Update and Delete. Their enabling branches only turn buttons on, so
            ' a button disabled here stays off unless the billed-edit permission turns it on.
            fp_SetSecurity()
            'This section enables or disables Delete/Update controls if Entry is Locked/Posted
            If Not IsDBNull(dt.Rows(0).Item("ELBilled")) Then
                ' An ELBilled value of "P" ticks chkBillStatus and, unless gi_ELAllowBilledEdit is
                ' set, blocks Update and Delete. Any other value, or null, falls back to the plain
                ' update and delete permissions.
                If dt.Rows(0).Item("ELBilled") = "P" Then
                    chkBillStatus.Checked = True
                    If Session("gi_ELAllowBilledEdit") = False Then
                        cmdUpdate.Enabled = False
                        lnkUpdate.Enabled = False
                        cmdDelete.Enabled = False
                        lnkDelete.Enabled = False
                    Else
                        cmdUpdate.Enabled = True
                        lnkUpdate.Enabled = True
                        cmdDelete.Enabled = True
                        lnkDelete.Enabled = True
                    End If
                Else
                    chkBillStatus.Checked = False
                    If Session("giELAllowUpdate") = True Then
                        cmdUpdate.Enabled = True
                        lnkUpdate.Enabled = True
                    End If
                    If Session("giELAllowDelete") = True Then
                        cmdDelete.Enabled = True
                        lnkDelete.Enabled = True
                    End If
                End If
            Else
                If Session("giELAllowUpdate") = True Then
                    cmdUpdate.Enabled = True
                    lnkUpdate.Enabled = True
                End If
                If Session("giELAllowDelete") = True Then
                    cmdDelete.Enabled = True
                    lnkDelete.Enabled = True
                End If
            End If
            ' The posted lock runs after the billed check, so a posted entry is locked even when
            ' billed editing is allowed, unless gi_ELAllowPostedEdit is set.
            If chkApproved.Checked Then
                If Session("gi_ELAllowPostedEdit") = False Then
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                End If
            End If

            ' A missing session value compares equal to False here, so each tax field and its
            ' label stay hidden unless its flag is set.
            If Session("ShowTax1FieldforEE") = False Then
                txtELTax1.Visible = False
                lblELTax1.Visible = False
            Else
                txtELTax1.Visible = True
                lblELTax1.Visible = True
            End If

            If Session("ShowTax2FieldforEE") = False Then
                txtELTax2.Visible = False
                ExpenseTaxLabel2.Visible = False
            Else
                txtELTax2.Visible = True
                ExpenseTaxLabel2.Visible = True
            End If

            If Session("ShowTax3FieldforEE") = False Then
                txtELTax3.Visible = False
                ExpenseTaxLabel3.Visible = False
            Else
                txtELTax3.Visible = True
                ExpenseTaxLabel3.Visible = True
            End If

            If Not IsDBNull(dt.Rows(0).Item("ELBillable")) Then
                chkBillable.Checked = dt.Rows(0).Item("ELBillable") & ""
            End If

            ' Null custom fields show as empty text through the & "" concatenation.
            TxtCstm1.Text = dt.Rows(0).Item("Other1") & ""
            TxtCstm2.Text = dt.Rows(0).Item("Other2") & ""
            TxtCstm3.Text = dt.Rows(0).Item("Other3") & ""

            Try
                ' Only the exact text "0" clears these boxes. A null becomes "" and therefore
                ' ticks the box, as does any other value such as "1".
                If dt.Rows(0).Item("ELXtra") & "" = "0" Then
                    chkELXtra.Checked = False
                Else
                    chkELXtra.Checked = True
                End If

                If dt.Rows(0).Item("ShowMemoOnInvoice") & "" = "0" Then
                    chkShowELMemoOnInvoice.Checked = False
                Else
                    chkShowELMemoOnInvoice.Checked = True
                End If
                If dt.Rows(0).Item("ShowMemoOnJournal") & "" = "0" Then
                    chkShowELMemoOnJournal.Checked = False
                Else
                    chkShowELMemoOnJournal.Checked = True
                End If

                ' The stored amount is cleared first so that, if the calculation throws, the empty
                ' Catch leaves it as Nothing rather than the previous entry's figure. A failure
                ' anywhere in this block does not stop the rest of the entry from loading.
                Session("ELOriginalTotalAmount") = Nothing
                Dim aValue As Object() = {dt.Rows(0).Item("ELCost"), dt.Rows(0).Item("ELUnits"), dt.Rows(0).Item("ELMarkup"), dt.Rows(0).Item("ELTax1"), dt.Rows(0).Item("ELTax2"), dt.Rows(0).Item("ELTax3"), dt.Rows(0).Item("ELXtra"), dt.Rows(0).Item("ELBillable")}
                ' CBool turns a missing ExpPartofContract value into False before it reaches the
                ' amount calculation.
                Session("ELOriginalTotalAmount") = ff_ContractAmountSpentByCurrentEntry(CBool(Session("ExpPartofContract")), aValue)
            Catch ex As Exception
            End Try

            dt.Dispose()
            dt = Nothing

            '---Disable Save Command
            cmdSave.Enabled = False
            ' Together with cmdSave above, Save stays off while an existing entry is shown;
            ' fp_NewEL turns both Save controls back on.
            lnkSave.Enabled = False

            '----select checkbox in grid.
            Dim objChk As CheckBox
            ' The row's chkSelected box in cell 0 is ticked so the grid shows which entry is
            ' loaded.
            objChk = gridEL.SelectedItem.Cells(0).FindControl("chkSelected")
            objChk.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Writes the entry memo to ProjectJournal as a note tied to the entry through LinkID. With
    ''' pIsExisting, every note already linked is deleted first. So an update with the journal
    ''' option off, or with pNoELMemo set, leaves the entry with no note.
    ''' </summary>
    Private Sub fp_AddJournal(ByVal pELID As String, ByVal pNoELMemo As Boolean, Optional ByVal pIsExisting As Boolean = False)
        Dim sSQL As String
        Dim sValue As String

        ' The journal date comes from the edit panel's day, month and year dropdowns, not from the
        ' stored entry.
        sValue = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)

        If pIsExisting = True Then
            'Object exists - so update it 
            sSQL = "DELETE FROM ProjectJournal WHERE LinkID = '" & Replace(pELID, "'", "''") & "';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
        End If

        If chkShowELMemoOnJournal.Checked = True And pNoELMemo = False Then
            Dim sProjectID As String = ""
            Dim sEmpID As String = ""

            ' This uses the same view mapping as GetExpenseEntryDetails: views 0 and 2 hold the
            ' project in txtEmpProj2 and the employee in txtEmpProj, and view 1 holds them the
            ' other way round. Any other index leaves both IDs empty.
            If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
                sProjectID = txtEmpProj2.Text.Trim
            ElseIf Me.cmbViewBy.SelectedIndex = 1 Then
                sProjectID = txtEmpProj.Text.Trim
            End If

            If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
                sEmpID = Me.txtEmpProj.Text
            ElseIf Me.cmbViewBy.SelectedIndex = 1 Then
                sEmpID = Me.txtEmpProj2.Text
            End If

            Dim pkID As String = Guid.NewGuid.ToString

            sSQL = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
            sSQL &= "LinkID,LastUpdated) VALUES("

            ' Literal syntax depends on the provider. The GUID uses the JET {guid {...}} form or a
            ' quoted string, and the date is quoted for SQL but wrapped in # for all others. A
            ' provider that is neither JET nor SQL therefore gets a quoted GUID with a #date#.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                sSQL &= " {guid {" & pkID & "}},'"
            Else
                sSQL &= " '{" & pkID & "}','"
            End If
            sSQL &= Replace(sProjectID, "'", "''") & "',"

            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSQL &= "'" & MakeUSDATE(CType(sValue, Date), False) & "','"
            Else
                sSQL &= "#" & MakeUSDATE(CType(sValue, Date), False) & "#,'"
            End If

            sSQL &= Replace(sEmpID, "'", "''") & "','"
            ' The memo goes through gf_CleanString while the IDs only have single quotes doubled;
            ' Status and JType are fixed at -1 and 8.
            sSQL &= GeneralProcedures.gf_CleanString(Me.txtELMemo.Text.Trim) & "',-1,8,'"
            sSQL &= Replace(pELID, "'", "''") & "',"

            ' LastUpdated is an ISO date string for SQL and the gf_GetDecimalDate number for the
            ' other providers.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSQL &= "'" & gf_ConvertDateToISOFormat(Now) & "')"
            Else
                sSQL &= gf_GetDecimalDate(Now) & ")"
            End If

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
        End If
    End Sub
#End Region

#Region "Sort Command, Page Index Changed"

    ''' <summary>
    ''' Clicking the column that was sorted last flips its direction, and any other column starts
    ''' ascending. For example, clicking ELDate twice gives "ELDate ASC" and then "ELDate DESC".
    ''' </summary>
    Private Sub gridEL_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEL.SortCommand
        Dim sTmp As String
        If Me.Session("EL_LastSortField") = e.SortExpression.ToString() Then
            If Me.Session("EL_LastSortOrder") = "ASC" Then
                sTmp = e.SortExpression.ToString() & " DESC"
                Me.Session("EL_LastSortOrder") = "DESC"
            Else
                sTmp = e.SortExpression.ToString() & " ASC"
                Me.Session("EL_LastSortOrder") = "ASC"
            End If
        Else
            sTmp = e.SortExpression.ToString() & " ASC"
            Me.Session("EL_LastSortOrder") = "ASC"
        End If
        '---Get the sort command and put it in a session variable
        Me.Session("EL_OrderByEL") = "ORDER BY " & sTmp
        ' The query is rebuilt from the stored select, where and employee-filter parts plus the
        ' new ORDER BY. It is kept in EL_sSQL so that paging reruns it with the same order.
        Me.Session("EL_sSQL") = Me.Session("EL_Select") & Me.Session("EL_Where") & Me.Session("gs_EmpFilter") & Me.Session("EL_OrderByEL") & ";"

        '-- Load Grid
        _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CStr(Session("EL_sSQL")), CShort(gridEL.CurrentPageIndex), CShort(Me.ddRows.SelectedValue), CInt(Me.Session("MaximumRecords")), False)

        BindGrid(Me.gridEL, _dataTable)
        Me.fp_Bind_VendorBillImage()
        Me.fp_ColorCoding()
        ' The last sort field is recorded only after the reload. The selection is cleared because
        ' the row order has changed, and the chosen sort is then saved as the user's
        ' ELGRID_SORTFLD setting.
        Me.Session("EL_LastSortField") = e.SortExpression.ToString()
        gridEL.SelectedIndex = -1

        '-- Save layout settings.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ELGRID_SORTFLD", sTmp, True, CStr(Session("gs_UserID").ToUpper))
    End Sub

    ''' <summary>
    ''' Paging reruns the stored EL_sSQL with the new page index, so the current sort and filters
    ''' carry over. The selection is cleared because the old index would point at a row on the new
    ''' page.
    ''' </summary>
    Private Sub gridEL_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridEL.PageIndexChanged
        Me.gridEL.CurrentPageIndex = e.NewPageIndex
        _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CStr(Session("EL_sSQL")), e.NewPageIndex, CShort(Me.ddRows.SelectedValue), CInt(Me.Session("MaximumRecords")), False)
        BindGrid(Me.gridEL, _dataTable)
        Me.fp_Bind_VendorBillImage()
        Me.fp_ColorCoding()
        gridEL.SelectedIndex = -1
    End Sub

#End Region
End Class
