' Lets the user pick discrete items for four report filter slots through one shared, paged
' DataGrid shown in a floating panel. Each btnSelectItemsN button goes to fp_ShowFilterGrid, which
' closes the panel, switches it to another slot, or loads that slot's item list. It runs a query
' through gf_GetDataTable_NoDataSet only when the session DataSet "ds_Filters" has no table
' "_SelectItemN" yet. Session "CurrentCombo" records which slot the grid shows, and
' fp_FinalizeSelection copies the grid's ticks into that slot's table before the grid closes or
' changes slot. The OptDiscrete and OptRange handlers switch each slot between discrete and range
' entry, and choosing a range discards the slot's table through fp_RemoveDataTbl.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills a new DataTable from pSQL over pConn and returns it. Fill opens the connection itself
    ''' if it is closed and closes it again afterwards, and it leaves an open connection open. When
    ''' any step throws, the exception is swallowed and the function returns Nothing, so callers
    ''' must expect Nothing.
    ''' </summary>
    Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, ByRef pConn As OleDbConnection) As DataTable
        Dim da As OleDbDataAdapter
        Dim dt As DataTable
        Try
            dt = New DataTable
            da = New OleDbDataAdapter(pSQL, pConn)
            ' BeginLoadData turns off notifications, index upkeep and constraint checks while Fill
            ' adds the rows, and EndLoadData turns them back on.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            gf_GetDataTable_NoDataSet = dt
        Catch ex As Exception
        Finally
            da.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs when the user changes page in the grid. It finds the slot's cached table from Session
    ''' "CurrentCombo" (1 to 4, set by fp_ShowFilterGrid), rebuilds the bound columns and binds
    ''' again at the new page index. With On Error Resume Next, any statement that fails is skipped
    ''' and the following ones still run.
    ''' </summary>
    Protected Sub Grid_SelectItems_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridSI.PageIndexChanged
        Dim lstr_Table As String

        On Error Resume Next

        Select Case Session("CurrentCombo").ToString
            Case "1"
                lstr_Table = "_SelectItem1"
            Case "2"
                lstr_Table = "_SelectItem2"
            Case "3"
                lstr_Table = "_SelectItem3"
            Case "4"
                lstr_Table = "_SelectItem4"
        End Select
        ' The new page index must be set before binding so that the grid renders that page of the
        ' table.
        gridSI.CurrentPageIndex = e.NewPageIndex
        ' Columns are cleared first because fp_MakeGridColumns only appends. Columns that are not
        ' BoundColumns, such as the one fp_FinalizeSelection reads the CheckBox from, stay in
        ' place.
        fp_ClearGridColumns()
        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables(lstr_Table))
        BindGrid(gridSI, CType(Session("ds_Filters"), DataSet).Tables(lstr_Table))
        ' Setting -1 clears any highlighted row carried over from the previous page.
        gridSI.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Each of the four Select Items buttons passes itself to fp_ShowFilterGrid, which uses the
    ''' last character of the button's ID to pick the slot.
    ''' </summary>
    Protected Sub btnSelectItems1_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems1.Click
        fp_ShowFilterGrid(sender)
    End Sub
    ''' <summary>
    ''' Opens, closes or switches the shared item grid for the slot named by the last digit of the
    ''' sender's ID. Slot n works with the controls numbered n+2. For example, btnSelectItems2 uses
    ''' cmbField4, cmbFrom4, cmbTo4 and the table _SelectItem2. A slot whose field combo text is
    ''' empty or "None" does nothing.
    ''' </summary>
    Sub fp_ShowFilterGrid(ByVal Sender As Object)
        Dim pstr_Id As String
        Dim pstr_AxisOp As String
        Dim pblnNewGrid As Boolean
        Dim pstr_Field As String
        Dim pstr_FieldId As String
        Dim pstr_Table As String
        Dim intTop As Integer

        ' Sender is late bound here. For example, the ID "btnSelectItems3" gives "3". Only IDs
        ' ending in 1 to 4 match a case below.
        pstr_Id = Sender.ID.Substring(Sender.ID.Length - 1, 1)
        Select Case pstr_Id
            Case "1"
                If cmbField3.Text = "" Or cmbField3.Text = "None" Then Exit Sub
            Case "2"
                If cmbField4.Text = "" Or cmbField4.Text = "None" Then Exit Sub
            Case "3"
                If cmbField5.Text = "" Or cmbField5.Text = "None" Then Exit Sub
            Case "4"
                If cmbField6.Text = "" Or cmbField6.Text = "None" Then Exit Sub
        End Select

        ' pblnNewGrid is True when the clicked button belongs to a different slot than the one
        ' last shown. With CurrentCombo 2, btnSelectItems3 gives True and btnSelectItems2 gives
        ' False. Before any slot has been shown, it keeps its default of False.
        If Not Session("CurrentCombo") Is Nothing Then
            pblnNewGrid = Not Sender.ID.ToString.EndsWith(Session("CurrentCombo").ToString)
        End If
        ' Clicking the same button again while the grid is open closes it and saves the ticks. A
        ' different button saves the ticks, keeps the grid open and swaps its contents.
        If pnlgrid.Visible And pblnNewGrid = False Then
            pnlgrid.Visible = False
            fp_FinalizeSelection(Sender.ID)
            Exit Sub
        Else
            ' The previous slot's ticks are saved under that slot's own button ID before the grid
            ' is reloaded for the new slot.
            If pnlgrid.Visible Then fp_FinalizeSelection("btnSelectItems" & Session("CurrentCombo").ToString)
            pnlgrid.Visible = True
        End If

        ' Places the panel 10 pixels below the clicked button, so the button's inline top must be
        ' in pixels. For example, "120px" gives LastIndexOf("p") = 3 and Substring "120", so
        ' intTop is 130. A missing top, or a top in another unit, throws here, outside the Try
        ' below.
        intTop = CInt(Sender.Style.Item("top").ToString.Substring(0, Sender.Style.Item("top").ToString.LastIndexOf("p"))) + 10
        pnlgrid.Style.Add("Top", intTop.ToString & "px")
        If Request.Browser.Browser.ToUpper = "IE" Then
            If Request.Browser.MajorVersion < 7 Then
                pnlgrid.Style.Add("Left", "610px")                                              'IE Version 6 Problems
            End If
        End If

        ' The grid loses its source and its bound columns before either the cached table or a
        ' fresh query fills it.
        gridSI.DataSource = Nothing
        fp_ClearGridColumns()
        Dim pstr_SQLs(4) As String
        Select Case pstr_Id
            Case "1"
                ' From here on, pstr_Id holds the field combo number (3 to 6), and it is passed in
                ' that form to fp_SetSQL.
                pstr_Id = "3"
                pstr_AxisOp = cmbField3.SelectedItem.Text.Trim
                pstr_FieldId = cmbField3.ID
                pstr_Table = "_SelectItem1"

                '-> Set Grid Source to the _SelectItem Table
                Session("CurrentCombo") = 1
                ' When this slot's table is already cached, the grid shows it with its saved Sel
                ' values and no query runs. CurrentCombo is stored as an Integer, and comparisons
                ' elsewhere use ToString, so it still matches "1".
                If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") Is Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case "2"
                pstr_Id = "4"
                pstr_AxisOp = cmbField4.SelectedItem.Text.Trim
                pstr_FieldId = cmbField4.ID
                pstr_Table = "_SelectItem2"

                '-> Set Grid Source to the _SelectItem Table
                Session("CurrentCombo") = 2
                If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") Is Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case "3"
                pstr_Id = "5"
                pstr_AxisOp = cmbField5.SelectedItem.Text.Trim
                pstr_FieldId = cmbField5.ID
                pstr_Table = "_SelectItem3"

                '-> Set Grid Source to the _SelectItem Table
                Session("CurrentCombo") = 3
                If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") Is Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case "4"
                pstr_Id = "6"
                pstr_AxisOp = cmbField6.SelectedItem.Text.Trim
                pstr_FieldId = cmbField6.ID
                pstr_Table = "_SelectItem4"

                '-> Set Grid Source to the _SelectItem Table
                Session("CurrentCombo") = 4
                If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") Is Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
        End Select

        Try
            ' Reached only when the slot's table is not cached. An empty selected text ends the
            ' load here with the panel still visible.
            If pstr_AxisOp = "" Then Exit Sub

            Dim pstr_SQL As String
            Dim pstr_FieldCode As String
            Dim pblnIsWithoutAll As Boolean
            Dim pblnIsNumeric As Boolean
            Dim pstr_ormField As String
            Dim dt As DataTable
            Dim objGrid_Column As BoundColumn
            Dim dbiCol As Integer
            Dim pobjCombo_From, pobjCombo_To As DropDownList

            '-> Get the Access sql for the pstr_AxisOp
            pstr_SQLs = fp_SetSQL(pstr_AxisOp, pstr_Id)
            ' Elements of the returned array: 0 is the SQL, 1 the field code, 2 the without-all
            ' flag and 3 the numeric flag. CBool needs "True", "False" or numeric text in elements
            ' 2 and 3, otherwise it throws and the Catch below ends the load with a message.
            pstr_SQL = pstr_SQLs(0)
            pstr_FieldCode = pstr_SQLs(1)
            pblnIsWithoutAll = CBool(pstr_SQLs(2))
            pblnIsNumeric = CBool(pstr_SQLs(3))

            ' Picks the slot's From and To combos by the field combo's ID. They stay disabled
            ' while a discrete list is in use, and the OptRange handlers enable them again.
            Select Case pstr_FieldId.ToUpper
                Case "CMBFIELD3"
                    pobjCombo_From = cmbFrom3
                    pobjCombo_To = cmbTo3
                Case "CMBFIELD4"
                    pobjCombo_From = cmbFrom4
                    pobjCombo_To = cmbTo4
                Case "CMBFIELD5"
                    pobjCombo_From = cmbFrom5
                    pobjCombo_To = cmbTo5
                Case "CMBFIELD6"
                    pobjCombo_From = cmbFrom6
                    pobjCombo_To = cmbTo6
            End Select
            pobjCombo_From.Enabled = False
            pobjCombo_To.Enabled = False

            pstr_ormField = "NA"
            pstr_Field = gf_GetReportFieldName(cmbField3.Text.Trim, pstr_ormField)       'Get DB field name 

            ' If the query fails, the helper returns Nothing and setting TableName throws, which
            ' the Catch turns into the alert. fp_FinalizeSelection, the page handler and
            ' fp_RemoveDataTbl all find the table by this name.
            dt = gf_GetDataTable_NoDataSet(pstr_SQL, CType(Session("cnGlobal"), OleDbConnection))
            dt.TableName = pstr_Table

            ' The session DataSet is created on first use and holds at most one table per slot.
            If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                Session("ds_Filters") = New DataSet
            End If
            ' This Add cannot meet a duplicate name, because a cached table of this name would
            ' have been shown and returned earlier. DataTableCollection.Add throws on a duplicate
            ' name.
            CType(Session("ds_Filters"), DataSet).Tables.Add(dt)

            ' Builds the same columns as fp_MakeGridColumns. Every column except the one captioned
            ' Sel becomes a BoundColumn, and ComboOrder, CustomValues and IsNumericValue are bound
            ' but hidden. Sel gets no bound column, because fp_FinalizeSelection writes it from
            ' the CheckBox in cell 0.
            For dbiCol = 0 To dt.Columns.Count - 1
                If Not dt.Columns(dbiCol).Caption = "Sel" Then
                    objGrid_Column = New BoundColumn
                    objGrid_Column.HeaderText = dt.Columns(dbiCol).Caption
                    objGrid_Column.DataField = dt.Columns(dbiCol).ColumnName
                    If dt.Columns(dbiCol).ColumnName = "ComboOrder" Or dt.Columns(dbiCol).ColumnName = "CustomValues" Or _
                       dt.Columns(dbiCol).ColumnName = "IsNumericValue" Then
                        objGrid_Column.Visible = False
                    Else
                        objGrid_Column.Visible = True
                    End If

                    gridSI.Columns.Add(objGrid_Column)
                End If
            Next
            ' Binds to the table held in the session DataSet, which is the same object as dt.
            gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables(pstr_Table)
            gridSI.DataBind()

            ' Index 2 counts the columns declared in the page markup as well as the bound columns
            ' added above, so which column it hides depends on how many markup columns come first.
            If pblnIsWithoutAll = True Then
                'Remove the 'All' Column header
                gridSI.Columns(2).Visible = False           'Removing got More Errors
            End If

        Catch ex As Exception
            ' Any failure during the load hides the panel and registers a client alert that runs
            ' when the page loads.
            pnlgrid.Visible = False
            ClientScript.RegisterStartupScript(Me.GetType(), "ItemLoadError", "alert('The item list could not be loaded.');", True)
        End Try
    End Sub
    ''' <summary>
    ''' Copies checkbox states from the grid into the Sel column of the slot's cached table, row by
    ''' row at the matching index for the current page. Sender is a button ID, not a control.
    ''' </summary>
    Sub fp_FinalizeSelection(ByVal Sender As String)
        Dim pintCntr As Integer
        Dim pblnCheck As Boolean
        Dim dr() As DataRow


        Select Case Sender
            Case "btnSelectItems1"
                If Not Session("ds_Filters") Is Nothing Then
                    ' The row index in the full table is the page index times the page size plus
                    ' the item's position on the page. On page 2 with PageSize 10, the fourth item
                    ' (pintCntr 3) writes row 23. The second control in cell 0 must be a CheckBox,
                    ' or the cast throws outside the Try.
                    For pintCntr = 0 To gridSI.Items.Count - 1
                        pblnCheck = CType(gridSI.Items(pintCntr).Cells(0).Controls(1), CheckBox).Checked
                        ' A missing table or an out-of-range row is ignored for that item, and the
                        ' loop goes on.
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + pintCntr).Item("Sel") = pblnCheck
                        Catch ex As Exception

                        End Try
                    Next

                    ' The lookup by name returns Nothing when the DataSet has no table of that
                    ' name.
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") Is Nothing Then

                        'Now Get Filter Name Display
                        dr = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1").Select("Sel" & " <> 0")
                        '-> If no rows in dr, there are no checks in the datagrid
                        If dr.Length > 0 Then
                            txtDiscrete1.Text = dr.Length & " Items Selected"
                            '-> Check Radio Buttons for Field1
                            chk3.Checked = True
                        Else
                            txtDiscrete1.Text = "Select Items"
                            ' With no ticks the cached table is dropped, so the next time this
                            ' slot is opened the query runs again.
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        End If
                    End If
                End If

            ' Slots 2 to 4 repeat these steps with their own table, caption text box and chk
            ' control.
            Case "btnSelectItems2"
                If Not Session("ds_Filters") Is Nothing Then
                    For pintCntr = 0 To gridSI.Items.Count - 1
                        pblnCheck = CType(gridSI.Items(pintCntr).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + pintCntr).Item("Sel") = pblnCheck
                        Catch ex As Exception

                        End Try
                    Next

                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") Is Nothing Then

                        'Now Get Filter Name Display
                        dr = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2").Select("Sel" & " <> 0")
                        '-> If no rows in dr, there are no checks in the datagrid
                        If dr.Length > 0 Then
                            txtDiscrete2.Text = dr.Length & " Items Selected"
                            '-> Check Radio Buttons for Field2
                            chk4.Checked = True
                        Else
                            txtDiscrete2.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        End If
                    End If
                End If

            Case "btnSelectItems3"
                If Not Session("ds_Filters") Is Nothing Then
                    For pintCntr = 0 To gridSI.Items.Count - 1
                        pblnCheck = CType(gridSI.Items(pintCntr).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + pintCntr).Item("Sel") = pblnCheck
                        Catch ex As Exception

                        End Try
                    Next

                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") Is Nothing Then

                        'Now Get Filter Name Display
                        dr = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3").Select("Sel" & " <> 0")
                        '-> If no rows in dr, there are no checks in the datagrid
                        If dr.Length > 0 Then
                            txtDiscrete3.Text = dr.Length & " Items Selected"
                            '-> Check Radio Buttons for Field3
                            chk5.Checked = True
                        Else
                            txtDiscrete3.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        End If
                    End If
                End If

            Case "btnSelectItems4"
                If Not Session("ds_Filters") Is Nothing Then
                    For pintCntr = 0 To gridSI.Items.Count - 1
                        pblnCheck = CType(gridSI.Items(pintCntr).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + pintCntr).Item("Sel") = pblnCheck
                        Catch ex As Exception

                        End Try
                    Next

                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") Is Nothing Then

                        'Now Get Filter Name Display
                        dr = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4").Select("Sel" & " <> 0")
                        '-> If no rows in dr, there are no checks in the datagrid
                        If dr.Length > 0 Then
                            txtDiscrete4.Text = dr.Length & " Items Selected"
                            '-> Check Radio Buttons for Field4
                            chk6.Checked = True
                        Else
                            txtDiscrete4.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem4")
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Appends one BoundColumn for each column of dt except the one captioned Sel, keeping
    ''' ComboOrder, CustomValues and IsNumericValue bound but hidden. It removes nothing, so callers
    ''' run fp_ClearGridColumns first, or else the columns appear twice.
    ''' </summary>
    Sub fp_MakeGridColumns(ByVal dt As DataTable)
        Dim objGrid_Column As BoundColumn
        Dim dbiCol As Integer

        For dbiCol = 0 To dt.Columns.Count - 1
            If Not dt.Columns(dbiCol).Caption = "Sel" Then
                objGrid_Column = New BoundColumn
                objGrid_Column.HeaderText = dt.Columns(dbiCol).Caption
                objGrid_Column.DataField = dt.Columns(dbiCol).ColumnName
                If dt.Columns(dbiCol).ColumnName = "ComboOrder" Or dt.Columns(dbiCol).ColumnName = "CustomValues" Or _
                   dt.Columns(dbiCol).ColumnName = "IsNumericValue" Then
                    objGrid_Column.Visible = False
                Else
                    objGrid_Column.Visible = True
                End If

                gridSI.Columns.Add(objGrid_Column)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes only BoundColumn entries, leaving the columns declared in the markup, including the
    ''' one whose cell 0 holds the CheckBox.
    ''' </summary>
    Private Sub fp_ClearGridColumns()
        Dim intCol As Integer

        ' Walking backwards from the end keeps RemoveAt from shifting the indexes that are still
        ' to be visited.
        For intCol = gridSI.Columns.Count - 1 To 0 Step -1
            If TypeOf gridSI.Columns(intCol) Is BoundColumn Then gridSI.Columns.RemoveAt(intCol)
        Next
    End Sub

    Protected Sub btnSelectItems2_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems2.Click
        fp_ShowFilterGrid(sender)
    End Sub

    Protected Sub btnSelectItems3_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems3.Click
        fp_ShowFilterGrid(sender)
    End Sub

    Protected Sub btnSelectItems4_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems4.Click
        fp_ShowFilterGrid(sender)
    End Sub

    ''' <summary>
    ''' Switches slot 1 toward discrete entry when checked: the range text boxes are disabled, and
    ''' the item caption and button are enabled. The two option controls are kept opposite by hand,
    ''' and the list image buttons are disabled whichever way the option changes.
    ''' </summary>
    Protected Sub OptDiscrete1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete1.CheckedChanged
        TxtFrom1.Enabled = Not OptDiscrete1.Checked
        TxtTo1.Enabled = Not OptDiscrete1.Checked
        ImgListFrom1.Enabled = False
        ImgListTo1.Enabled = False

        OptRange1.Checked = Not OptDiscrete1.Checked

        txtDiscrete1.Enabled = OptDiscrete1.Checked
        btnSelectItems1.Enabled = OptDiscrete1.Checked
    End Sub

    ''' <summary>
    ''' Slots 2 to 4 repeat slot 1's handler for their own controls.
    ''' </summary>
    Protected Sub OptDiscrete2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete2.CheckedChanged
        TxtFrom2.Enabled = Not OptDiscrete2.Checked
        TxtTo2.Enabled = Not OptDiscrete2.Checked
        ImgListFrom2.Enabled = False
        ImgListTo2.Enabled = False

        OptRange2.Checked = Not OptDiscrete2.Checked

        txtDiscrete2.Enabled = OptDiscrete2.Checked
        btnSelectItems2.Enabled = OptDiscrete2.Checked
    End Sub

    Protected Sub OptDiscrete3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete3.CheckedChanged
        TxtFrom3.Enabled = Not OptDiscrete3.Checked
        TxtTo3.Enabled = Not OptDiscrete3.Checked
        ImgListFrom3.Enabled = False
        ImgListTo3.Enabled = False

        OptRange3.Checked = Not OptDiscrete3.Checked

        txtDiscrete3.Enabled = OptDiscrete3.Checked
        btnSelectItems3.Enabled = OptDiscrete3.Checked
    End Sub

    Protected Sub OptDiscrete4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete4.CheckedChanged
        TxtFrom4.Enabled = Not OptDiscrete4.Checked
        TxtTo4.Enabled = Not OptDiscrete4.Checked
        ImgListFrom4.Enabled = False
        ImgListTo4.Enabled = False

        OptRange4.Checked = Not OptDiscrete4.Checked

        txtDiscrete4.Enabled = OptDiscrete4.Checked
        btnSelectItems4.Enabled = OptDiscrete4.Checked
    End Sub

    ''' <summary>
    ''' Switches slot 1 to range entry. It discards the slot's cached selection through
    ''' fp_RemoveDataTbl, ticks chk3, and enables cmbFrom3 and cmbTo3 again after fp_ShowFilterGrid
    ''' disabled them. These last steps run whether the option became checked or unchecked.
    ''' </summary>
    Protected Sub OptRange1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange1.CheckedChanged
        TxtFrom1.Enabled = OptRange1.Checked
        TxtTo1.Enabled = OptRange1.Checked
        ImgListFrom1.Enabled = True
        ImgListTo1.Enabled = True

        OptDiscrete1.Checked = Not OptRange1.Checked

        txtDiscrete1.Enabled = OptDiscrete1.Checked
        btnSelectItems1.Enabled = OptDiscrete1.Checked
        fp_RemoveDataTbl("1")

        chk3.Checked = True
        cmbFrom3.Enabled = True
        cmbTo3.Enabled = True

    End Sub

    ''' <summary>
    ''' Same steps for slot 2, whose field controls are numbered 4.
    ''' </summary>
    Protected Sub OptRange2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange2.CheckedChanged
        TxtFrom2.Enabled = OptRange2.Checked
        TxtTo2.Enabled = OptRange2.Checked
        ImgListFrom2.Enabled = True
        ImgListTo2.Enabled = True

        OptDiscrete2.Checked = Not OptRange2.Checked

        txtDiscrete2.Enabled = OptDiscrete2.Checked
        btnSelectItems2.Enabled = OptDiscrete2.Checked
        fp_RemoveDataTbl("2")

        chk4.Checked = True
        cmbFrom4.Enabled = True
        cmbTo4.Enabled = True

    End Sub

    ''' <summary>
    ''' Same steps for slot 3, whose field controls are numbered 5.
    ''' </summary>
    Protected Sub OptRange3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange3.CheckedChanged
        TxtFrom3.Enabled = OptRange3.Checked
        TxtTo3.Enabled = OptRange3.Checked
        ImgListFrom3.Enabled = True
        ImgListTo3.Enabled = True

        OptDiscrete3.Checked = Not OptRange3.Checked

        txtDiscrete3.Enabled = OptDiscrete3.Checked
        btnSelectItems3.Enabled = OptDiscrete3.Checked
        fp_RemoveDataTbl("3")

        chk5.Checked = True
        cmbFrom5.Enabled = True
        cmbTo5.Enabled = True

    End Sub

    ''' <summary>
    ''' Same steps for slot 4, whose field controls are numbered 6.
    ''' </summary>
    Protected Sub OptRange4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange4.CheckedChanged
        TxtFrom4.Enabled = OptRange4.Checked
        TxtTo4.Enabled = OptRange4.Checked
        ImgListFrom4.Enabled = True
        ImgListTo4.Enabled = True

        OptDiscrete4.Checked = Not OptRange4.Checked

        txtDiscrete4.Enabled = OptDiscrete4.Checked
        btnSelectItems4.Enabled = OptDiscrete4.Checked
        fp_RemoveDataTbl("4")

        chk6.Checked = True
        cmbFrom6.Enabled = True
        cmbTo6.Enabled = True

    End Sub

    ''' <summary>
    ''' Drops the cached table for slot pTblId ("1" to "4") and resets that slot's caption to
    ''' "Select Items". Whenever the session DataSet exists, the grid panel is hidden, even if that
    ''' slot had no table or the grid was showing another slot. Nothing happens when ds_Filters is
    ''' missing.
    ''' </summary>
    Sub fp_RemoveDataTbl(ByRef pTblId As String)
        If Not Session("ds_Filters") Is Nothing Then
            Select Case pTblId
                Case "1"
                    ' Tables.Remove throws for a name that is not in the collection, so the table
                    ' is looked up first.
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        txtDiscrete1.Text = "Select Items"
                    End If
                Case "2"
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        txtDiscrete2.Text = "Select Items"
                    End If
                Case "3"
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        txtDiscrete3.Text = "Select Items"
                    End If
                Case "4"
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem4")
                        txtDiscrete4.Text = "Select Items"
                    End If
            End Select
            pnlgrid.Visible = False
        End If
    End Sub

End Class
