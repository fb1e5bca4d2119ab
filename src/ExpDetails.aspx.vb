' Lists the posted expense entries of one project whose billing status is 'L', and lets the user
' mark each entry as excluded, billed or billable, edit units, cost and markup, and keep a memo
' per entry. On the first request Page_Load queries the entries and caches the DataTable in
' Session("ExpenseDetails"). Sorting, memo selection and saving all work on that cached table
' rather than querying again. Saving copies the grid inputs into the cached rows, recomputes the
' charge amount, writes the changes through a command-builder adapter and then reloads the grid.
' Memo text typed in the text box is carried from one selected row to the next through
' Session("PreviousEL").
Imports System.Text
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Public Class ExpDetails
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    ''' <summary>
    ''' Both guards end the response with Response.End, so nothing below them runs for an expired
    ''' session or a user without the view flag. The memo and save-button states are set on every
    ''' request, postbacks included, from flags kept in session.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here


        '** Check Session Variable
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        '****************
        'Check secuirty.
        '****************
        If Session("ViewExpDetails_BR") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>You don't have  Web Suite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If

        'In each web form add the following global variable
        GeneralProcedures.gp_AddGlobalClientVar(Me.Page)

        If Not Page.IsPostBack Then

            'Populate the grid
            '-----------------
            fp_PopulateGrid()
            ' fp_SetCustomLabels binds the grid again, so it has to run after fp_PopulateGrid has
            ' filled it.
            fp_SetCustomLabels()

            cmdReturn.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
            cmdReturn.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")
            cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/saveglow.gif')")
            cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/save.gif')")
            ' PreviousEL is cleared so that the first selection on this visit does not write the
            ' text box into a row from an earlier visit.
            Session("PreviousEL") = Nothing

            fp_ApplySecurity(Session("gs_UserID"))

        End If

        ' giELAllowMemo is set by fp_ApplySecurity only on the first request. Postbacks reuse the
        ' stored value.
        txtELMemo.Enabled = Session("giELAllowMemo")

        If Session("AllowUpdate_BR") = False Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        Else
            cmdSave.Enabled = True
            lnkSave.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Columns 5 to 7 take their header text from custom labels kept in session. For example, a
    ''' project label of "Job" gives the header "Job ID".
    ''' </summary>
    Private Sub fp_SetCustomLabels()

        gridED.Columns(5).HeaderText = Session("gs_Project_CusLabels_0").ToString & " ID"
        gridED.Columns(6).HeaderText = Session("gs_Employee_CusLabels_0").ToString & " ID"
        gridED.Columns(7).HeaderText = Session("EC_CustomLabel").ToString & " ID"

        gridED.DataBind()

        Label1.Text = Session("EC_CustomLabel").ToString & " Details"

    End Sub
    ''' <summary>
    ''' Selects the entries with ELBilled = 'L' and ELPosted = -1 for the project in
    ''' Session("BR_TEDProjectID"), ordered by date. A VendorBill column of 0 or 1 is added to show
    ''' whether a vendor bill is linked.
    ''' </summary>
    Private Sub fp_PopulateGrid()

        Dim strFields As New StringBuilder          'declare new string builder
        Dim OAdp As OleDbDataAdapter = Nothing      'declare OleDbDataAdapter
        Dim dtRec As New DataTable                  'declare Datatable

        Try

            strFields.Append("SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, ELDescription, ELUnits, ")
            strFields.Append("ELCost, ELMarkup, ELTaxFlag, ELChgAmt, ElPosted, ELBillable, ")
            strFields.Append("ELBilled, ELTax1, ELTax2, ELTax3 , ELMemo ")
            ' The SQL provider gets a CASE expression. Any other provider gets IIF, where an empty
            ' VendorBillID also counts as having no bill.
            If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                strFields.Append(", CASE WHEN VendorBillID IS NULL THEN 0 ELSE 1 END ")
            Else
                strFields.Append(", IIF(VendorBillID IS NULL OR VendorBillID = '',0,1) ")
            End If
            strFields.Append("AS VendorBill, ELXtra, ELMemoFlag FROM ExpenseLog ")
            strFields.Append("WHERE (((ELBilled)='L') AND ")
            strFields.Append("((ProjectID)= ?) ")
            strFields.Append("AND ((ELPosted)=-1)) ")
            strFields.Append(" ORDER BY ELDate;")

            OAdp = New OleDbDataAdapter(strFields.ToString(), CType(Session("cnGlobal"), OleDbConnection))  'Initialize data adapter with selected data
            ' OleDb binds parameters by position, so this value fills the single ? and its name
            ' does not matter.
            OAdp.SelectCommand.Parameters.AddWithValue("@ProjectID", Session("BR_TEDProjectID").ToString)
            OAdp.Fill(dtRec)                                                        'fill data in dataset

            GeneralProcedures.BindGrid(gridED, dtRec)    'Bind the selcted data into datagrid

            ' Save, sort and memo selection all read this cached table, so it must be refreshed
            ' whenever the grid is reloaded.
            Session("ExpenseDetails") = dtRec

        Catch ex As Exception
            ' When loading fails, the cached table is left unchanged and the user only sees an
            ' alert.
            ClientScript.RegisterStartupScript(Me.GetType(), "LoadError", "alert('The entries could not be loaded.');", True)

        Finally
            strFields = Nothing
            OAdp.Dispose()
            dtRec.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Clears the project context kept in session, so that the next opening of this page starts
    ''' fresh, and then redirects to Session("ReturnURL").
    ''' </summary>
    Private Sub fp_Return()


        Session("BR_TEDProjectID") = Nothing
        Session("ExpenseDetails") = Nothing
        Session("BR_SelectedBillNo") = Nothing
        Session("BR_TEDProjectName") = Nothing
        Session("BR_TEDClientID") = Nothing
        Me.MaintainScrollPositionOnPostBack = False
        Response.Redirect(Session("ReturnURL"))

    End Sub

    Private Sub cmdReturn_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click

        fp_Return()

    End Sub

    ''' <summary>
    ''' The cached rows are edited in place and then handed to an adapter whose SELECT covers the
    ''' ExpenseLog columns. OleDbCommandBuilder builds the UPDATE from that SELECT, and it can do so
    ''' only when the SELECT returns a key or unique column.
    ''' </summary>
    Private Sub fp_UpdateExpenseEntries()

        'Get the expense entries from the session
        Dim dtRecords As DataTable = Session("ExpenseDetails")
        Dim strFields As New StringBuilder
        Dim OAdp As OleDbDataAdapter = Nothing
        Dim OBuild As OleDbCommandBuilder = Nothing

        Try

            strFields.Append("SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, ELDescription, ELUnits, ")
            strFields.Append("ELCost, ELMarkup, ELTaxFlag, ELChgAmt, ElPosted, ELBillable, ")
            strFields.Append("ELBilled, ELTax1, ELTax2, ELTax3, ELMemo, ELMemoFlag ")
            strFields.Append("FROM ExpenseLog;")

            OAdp = New OleDbDataAdapter(strFields.ToString(), CType(Session("cnGlobal"), OleDbConnection))
            OBuild = New OleDbCommandBuilder(OAdp)

            Dim drRecords() As DataRow

            ' The memo of the currently selected row is stored first, so text typed since the last
            ' selection is saved too. ELMemoFlag becomes -1 for a non-empty memo and 0 for an
            ' empty one.
            If Not gridED.SelectedItem Is Nothing Then

                drRecords = dtRecords.Select("ELID='" & gridED.SelectedItem.Cells(1).Text & "'")

                If drRecords.Length > 0 Then
                    drRecords(0).BeginEdit()
                    drRecords(0)("ELMemo") = txtELMemo.Text.Trim
                    If txtELMemo.Text.Trim = "" Then
                        drRecords(0)("ELMemoFlag") = 0
                    Else
                        drRecords(0)("ELMemoFlag") = -1
                    End If
                    drRecords(0).EndEdit()
                End If

            End If

            'Loop thru each row in the grid
            For counter As Integer = 0 To gridED.Items.Count() - 1
                'Get the datarow for the current Expense entry 
                Dim ELID As String = gridED.Items.Item(counter).Cells(1).Text
                ' Cells(1) holds the ELID, which matches the grid row to its cached row.
                drRecords = dtRecords.Select("ELID='" & ELID & "'")
                Dim boolExclude As Boolean = ff_GetTemplateCellValue(counter, "chkExclude", False)
                Dim boolBillMark As Boolean = ff_GetTemplateCellValue(counter, "chkMarkBilled", False)
                drRecords(0).BeginEdit()
                ' Exclude takes precedence: with both boxes checked the status becomes "N". With
                ' neither checked it stays "L".
                If boolExclude = True Then
                    drRecords(0)("ELBilled") = "N"
                ElseIf boolBillMark = True Then
                    drRecords(0)("ELBilled") = "P"
                Else
                    drRecords(0)("ELBilled") = "L"
                End If

                ' Flags follow the -1 (true) and 0 (false) convention used for ELPosted.
                If Convert.ToBoolean(ff_GetTemplateCellValue(counter, "chkBillable", False)) = True Then
                    drRecords(0)("ELBillable") = -1
                Else
                    drRecords(0)("ELBillable") = 0
                End If

                ' FormatNumber rounds the input to No_Decimals before it is parsed back, so with 2
                ' decimals "3" becomes "3.00" and is stored as 3. A missing text box yields "0".
                drRecords(0)("ELUnits") = CDbl(FormatNumber(ff_GetTemplateCellValue(counter, "txtUnits", True), Session("No_Decimals")))
                ' FormatCurrency adds the currency format, and CDec parses it back under the
                ' current culture.
                drRecords(0)("ELCost") = CDec(FormatCurrency(ff_GetTemplateCellValue(counter, "txtCost", True), Session("No_Decimals")))

                drRecords(0)("ELMarkup") = CDbl(FormatNumber(ff_GetTemplateCellValue(counter, "txtMU", True), Session("No_Decimals")))

                ' The charge is units × cost × (1 + markup/100). For example, 2 units at 50 with a
                ' markup of 10 gives 100 × 1.1 = 110.
                If drRecords(0)("ELUnits").ToString <> "" Then
                    drRecords(0)("ELChgAmt") = CDbl(drRecords(0)("ELUnits"))
                End If

                If drRecords(0)("ELCost").ToString <> "" Then
                    drRecords(0)("ELChgAmt") = CDbl(drRecords(0)("ELChgAmt")) * CDbl(drRecords(0)("ELCost"))
                End If

                If drRecords(0)("ELMarkup").ToString <> "" Then
                    drRecords(0)("ELChgAmt") = CDbl(drRecords(0)("ELChgAmt")) * (1 + (CDbl(drRecords(0)("ELMarkup")) / 100))
                End If

                'Make sure the taxes are added 
                Dim decTax As Double = 1

                ' Tax rates are read from the cached row, not from the grid, and they are summed
                ' rather than compounded. Rates of 5 and 2 give a factor of 1.07, so 110 becomes
                ' 117.7.
                If drRecords(0)("ELTax1").ToString <> "" Then
                    decTax += CDbl(drRecords(0)("ELTax1")) / 100
                End If

                If drRecords(0)("ELTax2").ToString <> "" Then
                    decTax += CDbl(drRecords(0)("ELTax2")) / 100
                End If

                If drRecords(0)("ELTax3").ToString <> "" Then
                    decTax += CDbl(drRecords(0)("ELTax3")) / 100
                End If

                ' The final charge is rounded to No_Decimals.
                drRecords(0)("ELChgAmt") = CDec(FormatCurrency(CDbl(drRecords(0)("ELChgAmt")) * decTax, Session("No_Decimals")))

                drRecords(0).EndEdit()

            Next

            ' Update sends only the rows whose state is modified, including the row whose memo
            ' changed.
            OAdp.Update(dtRecords)

            Session("ExpenseDetails") = dtRecords

            Session("BR_ENTRIES_UPDATED") = "ENTRYDETAILS_UPDATED"
            ' The reload replaces the cached table. Rows now marked "N" or "P" no longer match
            ' ELBilled = 'L', so they drop out of the grid.
            fp_PopulateGrid()

        Catch ex As Exception
            ' On failure the user gets an alert and the grid is not reloaded.
            ClientScript.RegisterStartupScript(Me.GetType(), "SaveError", "alert('The changes could not be saved.');", True)

        Finally

            dtRecords.Dispose()
            OAdp.Dispose()
            OBuild.Dispose()
            strFields = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Returns a checkbox's Checked value or a text box's Text. When the control is not found in
    ''' the row, the string "0" is returned.
    ''' </summary>
    Private Function ff_GetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String, Optional ByVal IsTextBox As Boolean = False) As Object

        'By default set the value 0.
        Dim oValue As Object = "0"

        If Not IsTextBox Then

            'Look for the checkbox control
            Dim boxControl As CheckBox = CType(gridED.Items(rowID).FindControl(controlName), CheckBox)

            If Not boxControl Is Nothing Then
                oValue = boxControl.Checked
            End If

        Else

            Dim boxControl As TextBox = CType(gridED.Items(rowID).FindControl(controlName), TextBox)

            If Not boxControl Is Nothing Then
                oValue = boxControl.Text
            End If

        End If

        ff_GetTemplateCellValue = oValue

    End Function



    ''' <summary>
    ''' For data rows, wires the exclude and mark-billed checkboxes to client toggle functions,
    ''' passing their ClientID and the grid ID, and makes the numeric boxes validate on blur.
    ''' </summary>
    Private Sub gridED_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridED.ItemDataBound

        Select Case e.Item.ItemType

            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem

                If e.Item.FindControl("chkExclude") IsNot Nothing Then

                    CType(e.Item.FindControl("chkExclude"), CheckBox).Attributes.Add("onclick", "javascript: toggleExcludeCheckBox('" & CType(e.Item.FindControl("chkExclude"), CheckBox).ClientID & "','gridED');")
                    ' chkMarkBilled is looked up without a null check, so a template that contains
                    ' chkExclude must also contain chkMarkBilled.
                    CType(e.Item.FindControl("chkMarkBilled"), CheckBox).Attributes.Add("onclick", "javascript: toggleBillCheckBox('" & CType(e.Item.FindControl("chkMarkBilled"), CheckBox).ClientID & "','gridED');")

                End If

                If CType(e.Item.FindControl("txtCost"), TextBox) IsNot Nothing Then
                    If e.Item.ItemIndex = 0 Then
                        ' On the first row each of the three boxes calls Focus. Each call replaces
                        ' the previous focus target, so the markup box ends up focused.
                        CType(e.Item.FindControl("txtCost"), TextBox).Focus()
                    End If
                    CType(e.Item.FindControl("txtCost"), TextBox).Attributes.Add("onblur", "javascript:ValidateData(this)")
                End If

                If CType(e.Item.FindControl("txtUnits"), TextBox) IsNot Nothing Then
                    If e.Item.ItemIndex = 0 Then
                        CType(e.Item.FindControl("txtUnits"), TextBox).Focus()
                    End If
                    CType(e.Item.FindControl("txtUnits"), TextBox).Attributes.Add("onblur", "javascript:ValidateData(this)")
                End If

                If CType(e.Item.FindControl("txtMU"), TextBox) IsNot Nothing Then
                    If e.Item.ItemIndex = 0 Then
                        CType(e.Item.FindControl("txtMU"), TextBox).Focus()
                    End If
                    CType(e.Item.FindControl("txtMU"), TextBox).Attributes.Add("onblur", "javascript:ValidateData(this)")
                End If

        End Select

    End Sub



    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        fp_UpdateExpenseEntries()

    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        fp_UpdateExpenseEntries()

    End Sub

    ''' <summary>
    ''' Clicking the same column as last time flips the order, and a new column starts at ASC. For
    ''' example, clicking ELDate twice gives "ELDate ASC" and then "ELDate DESC".
    ''' </summary>
    Private Sub gridED_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridED.SortCommand

        Dim strSortExpression As String
        Dim DV As DataView = Nothing

        Try

            If Session("EDLastSortField") = e.SortExpression.ToString Then
                If Session("EDLastSortOrder") = "ASC" Then
                    strSortExpression = e.SortExpression.ToString & " DESC"
                    Session("EDLastSortOrder") = "DESC"
                Else
                    strSortExpression = e.SortExpression.ToString & " ASC"
                    Session("EDLastSortOrder") = "ASC"
                End If
            Else
                strSortExpression = e.SortExpression.ToString & " ASC"
                Session("EDLastSortOrder") = "ASC"
            End If
            ' The sort works on the cached table. Rebinding rebuilds the grid rows from it, so
            ' values typed into the grid but not saved are replaced by the cached ones.
            DV = New DataView(CType(Session("ExpenseDetails"), DataTable))
            DV.Sort = strSortExpression

            gridED.DataSource = DV
            gridED.DataBind()

            ' The field is recorded only after a successful bind. Errors are ignored, and the grid
            ' keeps its previous state.
            Session("EDLastSortField") = e.SortExpression.ToString

        Catch ex As Exception

        Finally

            DV.Dispose()

        End Try


    End Sub

    Private Sub lnkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReturn.Click

        fp_Return()


    End Sub

    ''' <summary>
    ''' Memo edits change only the cached table. They reach the database on the next save.
    ''' </summary>
    Protected Sub gridED_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridED.SelectedIndexChanged

        Try

            Dim dtSelected As DataTable = Session("ExpenseDetails")
            Dim drSelected As DataRow = Nothing

            ' PreviousEL holds the ELID of the row whose memo is in the text box. That memo is
            ' stored into its row before the newly selected row's memo is loaded.
            If Not Session("PreviousEL") Is Nothing Then

                Dim drPrevious() As DataRow = dtSelected.Select("ELID='" & Session("PreviousEL").ToString & "'")
                If drPrevious.Length > 0 Then drSelected = drPrevious(0)

                If Not drSelected Is Nothing Then
                    drSelected.BeginEdit()
                    drSelected("ELMemo") = Me.txtELMemo.Text.Trim
                    If txtELMemo.Text.Trim = "" Then
                        drSelected("ELMemoFlag") = 0
                    Else
                        drSelected("ELMemoFlag") = -1
                    End If
                    drSelected.EndEdit()
                End If
            End If

            If Not gridED.SelectedItem Is Nothing Then

                Session("PreviousEL") = gridED.SelectedItem.Cells(1).Text

                'Populate the memo textbox from the selected row
                Try
                    ' When no row matches, the indexer throws and the inner Catch clears the memo
                    ' box.
                    drSelected = dtSelected.Select("ELID='" & gridED.SelectedItem.Cells(1).Text & "'")(0)
                    If Not drSelected Is Nothing Then
                        ' CRTF2Text converts the stored memo before it is shown in the text box.
                        txtELMemo.Text = GeneralProcedures.CRTF2Text(drSelected("ELMemo").ToString.Trim)
                    End If
                    ' An empty memo can come back as "&nbsp;". It is cleared so that this text is
                    ' not saved as the memo.
                    If txtELMemo.Text = "&nbsp;" Then
                        txtELMemo.Text = ""
                    End If
                Catch ex As Exception
                    txtELMemo.Text = ""
                End Try
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Memos are allowed by default. They are restricted only when security is on and the session
    ''' user is not SUPERVISOR. The supervisor test reads the session user ID, while the settings
    ''' lookup uses UID.
    ''' </summary>
    Private Sub fp_ApplySecurity(ByVal UID As String)

        'Set it to true as default.
        Session("giELAllowMemo") = True

        If Session("gs_UserID").ToString.Trim.ToUpper <> "SUPERVISOR" And Session("gb_SecurityOn") = True Then

            Dim ssecurity As String

            ' The settings come back as a pipe-separated string from area 10.
            ssecurity = GeneralProcedures.gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True)

            ' Field 16 is the seventeenth value. A string with 16 or fewer fields leaves memos
            ' allowed, and a value of 0 in field 16 turns them off.
            If ssecurity.Split("|"c).Length > 16 Then

                If ssecurity.Split("|"c)(16) = 0 Then
                    Session("giELAllowMemo") = False
                End If


            End If


        End If
    End Sub

    ''' <summary>
    ''' LoadComplete runs after the postback events, so the rows rebuilt by save or sort are also
    ''' checked. Any row whose date in cell 4 is on or before gs_ClosingDate is disabled. A blank
    ''' closing date or a blank cell disables nothing.
    ''' </summary>
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete

        'Disable grid items dated on or before the system closing date
        Dim intCounter As Integer

        For intCounter = 0 To gridED.Items.Count - 1

            If gridED.Items(intCounter).Cells(4).Text <> "" AndAlso Not Session("gs_ClosingDate").ToString.Trim = "" Then

                If CType(gridED.Items(intCounter).Cells(4).Text, DateTime) <= CType(Session("gs_ClosingDate"), DateTime) Then
                    gridED.Items(intCounter).Enabled = False
                End If
            End If

        Next intCounter

    End Sub

End Class
