' Shows the posted, still-unbilled ('L') time entries of the project held in session
' "BR_TEDProjectID" and lets the user exclude them, mark them billed or billable, and change
' hours, bill rates and memos. Page_Load checks the session and permissions and fills the grid
' once; the loaded DataTable is kept in session "TimeDetails". Sorting, row selection and saving
' all work on that cached table rather than querying again. Saving writes the changes back through
' an OleDbCommandBuilder and then reloads the grid. Page_LoadComplete runs after these events and
' locks rows dated on or before the closing date.
Option Explicit On

Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports System.Data.OleDb
Imports System.Text
Imports System.Data.SqlClient

Public Class TEDetails
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If Session("ID") <> Me.Session.SessionID Then
            ' The session ID stored at login must match the current one. Otherwise a message is
            ' written and Response.End stops the request, so nothing below runs.
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        ' Read access to this page depends on the ViewTD_BR flag set elsewhere in the session; it
        ' is checked on every request, postbacks included.
        If Session("ViewTD_BR") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If

        GeneralProcedures.gp_AddGlobalClientVar(Page)

        ' Binding, labels, button rollovers and security run only on the first request. Postbacks
        ' rely on view state and the cached session table.
        If Page.IsPostBack = False Then
            fp_PopulateGrid()
            fp_SetCustomLabels()

            cmdReturn.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
            cmdReturn.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")

            cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/saveglow.gif')")
            cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/save.gif')")

            ' Clears the memo tracker so the first selection change does not write the memo box
            ' into a row left over from an earlier visit.
            Session("PreviousTE") = Nothing

            ' Must run before the memo box is enabled below, because it sets giTEAllowMemo.
            fp_ApplySecurity(CStr(Session("gs_UserID")))

            ' Hiding the box through style keeps it rendered in the page, so client script can
            ' still read the time increment; 0.25 is the default passed to gf_GetSettings.
            txtSmallestTimeIncrement.Style.Item("visibility") = "hidden"
            txtSmallestTimeIncrement.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TIMEINCR", 0.25, False, "")
        End If

        txtTEMemo.Enabled = CBool(Session("giTEAllowMemo"))

        ' Save rights are applied on every request, so both save controls follow the current
        ' AllowUpdate_BR value.
        If Session("AllowUpdate_BR") = False Then
            Me.cmdSave.Enabled = False
            Me.lnkSave.Enabled = False
        Else
            Me.cmdSave.Enabled = True
            Me.lnkSave.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Memo editing starts allowed. Only non-SUPERVISOR users with security on are checked: field
    ''' 14 of the pipe-delimited settings for module 8 equal to 0 turns it off. A 15-field string
    ''' gives Length 15 &gt; 14, so field 14 is read; a string with 14 or fewer fields leaves memos
    ''' allowed.
    ''' </summary>
    Private Sub fp_ApplySecurity(ByVal UID As String)
        Session("giTEAllowMemo") = True

        If Session("gs_UserID").ToString().Trim().ToUpper() <> "SUPERVISOR" And Session("gb_SecurityOn") = True Then
            Dim sModuleSettings As String = gf_GetSecuritySettings(8, UID, CType(Session("cnGlobal"), OleDbConnection), True)
            If sModuleSettings.Split("|"c).Length > 14 Then
                If sModuleSettings.Split("|"c)(14) = 0 Then Session("giTEAllowMemo") = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Columns 5 to 7 must stay the project, employee and activity ID columns, because their
    ''' headers are built from the custom labels.
    ''' </summary>
    Private Sub fp_SetCustomLabels()

        gridTD.Columns(5).HeaderText = Session("gs_Project_CusLabels_0").ToString & " ID"
        gridTD.Columns(6).HeaderText = Session("gs_Employee_CusLabels_0").ToString & " ID"
        gridTD.Columns(7).HeaderText = Session("Activity_CustomLabel").ToString & " ID"
        gridTD.DataBind()

        Label2.Text = Session("TECustomLabel").ToString & " Details"

    End Sub

    Private Sub fp_PopulateGrid()

        Dim sbSQLString As New StringBuilder
        Dim loTable As New DataTable

        Try
            Dim sSQLString As String
            ' TEAmount is rate × hours × WUD plus the same product times the three tax percentages
            ' summed over 100. For example, rate 100, hours 2, WUD 1 and taxes 5, 0, 0 give 200 +
            ' 10 = 210.
            sSQLString = "SELECT TEID, TEDate, TEMemo, ProjectID, EmployeeID, ActivityID, TEHours, TEDescription, "
            sSQLString &= "ProjectName, TECostRate, TEBillRate, TEOT, TEXtraWork, TEBill, TEBillStatus, TEPosted, "
            sSQLString &= "TETax1, TETax2, TETax3, TEMemoExists, WUD "
            sSQLString &= ",((TEBillRate*TEHours*WUD )+" 'Including billrate and hours
            sSQLString &= "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
            sSQLString &= "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))) ) AS TEAmount "
            ' VendorBill is 1 when a vendor bill is linked. The SQL branch tests only for NULL,
            ' while the other provider's IIF also treats an empty string as no bill.
            If Session("gs_DataProvider").ToString().Trim().ToUpper() = "SQL" Then
                sSQLString &= ", CASE WHEN VendorBillID IS NULL THEN 0 ELSE 1 END "
            Else
                sSQLString &= ", IIF(VendorBillID IS NULL OR VendorBillID = '',0,1) "
            End If
            sSQLString &= "AS VendorBill FROM TimeEntry WHERE TEBillStatus='L' AND "

            ' Only posted (-1) entries still in status 'L' are loaded, so entries saved as 'N' or
            ' 'P' drop out when the grid is reloaded.
            sSQLString &= "ProjectID=? AND TEPosted=-1;"

            Dim loAdapter As New OleDbDataAdapter(sSQLString, CType(Session("cnGlobal"), OleDbConnection))
            ' OLE DB binds parameters by their position at "?", so the name given here does not
            ' matter.
            loAdapter.SelectCommand.Parameters.AddWithValue("@ProjectID", Session("BR_TEDProjectID").ToString())
            loAdapter.Fill(loTable)
            GeneralProcedures.BindGrid(gridTD, loTable)

            'Save Data into a Session variable
            Session("TimeDetails") = loTable

        Catch ex As Exception
            fp_ShowError("The time entry details could not be loaded.")
        Finally
            loTable.Dispose()
        End Try

    End Sub

    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click
        fp_Return()
    End Sub

    Private Sub LinkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkReturn.Click
        fp_Return()
    End Sub

    ''' <summary>
    ''' Clears the project-specific session keys so the next project opened starts clean, then
    ''' redirects to ReturnURL and ends this response.
    ''' </summary>
    Private Sub fp_Return()
        Session("BR_TEDProjectID") = Nothing
        Session("TimeDetails") = Nothing
        Session("BR_SelectedBillNo") = Nothing
        Session("BR_TEDProjectName") = Nothing
        Session("BR_TEDClientID") = Nothing

        MaintainScrollPositionOnPostBack = False
        Response.Redirect(CType(Session("ReturnURL"), String), True)
    End Sub

    ''' <summary>
    ''' Adds client handlers to each data row. The checkbox toggles receive the box's client ID and
    ''' the grid name. In the first row, Focus is called on txtBHrs and then on txtBillRate, and the
    ''' later call is the one that takes effect.
    ''' </summary>
    Private Sub gridTD_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridTD.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.AlternatingItem, ListItemType.Item, ListItemType.EditItem

                If Not e.Item.FindControl("chkExclude") Is Nothing Then
                    CType(e.Item.FindControl("chkExclude"), CheckBox).Attributes.Add("onclick", "javascript: toggleExcludeCheckBox('" & CType(e.Item.FindControl("chkExclude"), CheckBox).ClientID & "','gridTD');")
                    CType(e.Item.FindControl("chkMarkBilled"), CheckBox).Attributes.Add("onclick", "javascript: toggleBillCheckBox('" & CType(e.Item.FindControl("chkMarkBilled"), CheckBox).ClientID & "','gridTD');")
                End If

                If Not CType(e.Item.FindControl("txtBHrs"), TextBox) Is Nothing Then
                    If e.Item.ItemIndex = 0 Then
                        CType(e.Item.FindControl("txtBHrs"), TextBox).Focus()
                    End If
                    CType(e.Item.FindControl("txtBHrs"), TextBox).Attributes.Add("onblur", "javascript:ValidateData(this)")
                End If

                If Not CType(e.Item.FindControl("txtBillRate"), TextBox) Is Nothing Then
                    If e.Item.ItemIndex = 0 Then
                        CType(e.Item.FindControl("txtBillRate"), TextBox).Focus()
                    End If
                    CType(e.Item.FindControl("txtBillRate"), TextBox).Attributes.Add("onblur", "javascript:ValidateData(this)")
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Copies the grid's edits into the cached table and saves it. Nothing reaches the database
    ''' until every row has been read, so a bad value in any row stops the whole save.
    ''' </summary>
    Private Sub fp_UpdateTimeEntries()

        Dim lotempTable As DataTable
        lotempTable = CType(Session("TimeDetails"), DataTable)

        Dim sbSQLString As New StringBuilder
        Dim Adp As OleDbDataAdapter = Nothing
        Dim Cbl As OleDbCommandBuilder = Nothing

        Try
            'Get the last saved record
            sbSQLString.Append("SELECT TEID, TEBillStatus, TEBill, TEMemo, ")
            ' The command builder derives its UPDATE from this SELECT, so only these columns can
            ' be written back, and TEID identifies each row.
            sbSQLString.Append("TEHours, TEBillRate, TEMemoExists FROM TimeEntry ")

            Adp = New OleDbDataAdapter(sbSQLString.ToString, CType(Session("cnGlobal"), OleDbConnection))
            Cbl = New OleDbCommandBuilder(Adp)

            Dim dr() As DataRow
            Dim iCounter As Integer

            'Update the currently selected record
            If Not gridTD.SelectedItem Is Nothing Then
                ' The memo of the selected row is saved here, because the selection-change handler
                ' only stores a memo when the user moves to another row.
                dr = lotempTable.Select("TEID='" & gridTD.SelectedItem.Cells(1).Text & "'")
                If dr.Length > 0 Then
                    dr(0).BeginEdit()
                    dr(0)("TEMemo") = txtTEMemo.Text.Trim
                    If txtTEMemo.Text.Trim = "" Then
                        dr(0)("TEMemoExists") = 0
                    Else
                        dr(0)("TEMemoExists") = -1
                    End If
                    dr(0).EndEdit()
                End If
            End If


            For iCounter = 0 To gridTD.Items.Count - 1
                ' Cell 1 holds the TEID, which is used to find the matching cached row.
                Dim TEID As String = gridTD.Items(iCounter).Cells(1).Text
                dr = lotempTable.Select("TEID='" & TEID & "'")

                Dim bExcluded As Boolean = CBool(ff_GetTemplateCellValue(iCounter, "chkExclude"))
                Dim bBilled As Boolean = CBool(ff_GetTemplateCellValue(iCounter, "chkMarkBilled"))
                Dim bBillable As Boolean = CBool(ff_GetTemplateCellValue(iCounter, "chkBillable"))

                ' Exclude takes priority over billed: with both boxes checked the status becomes
                ' 'N'. Billed alone gives 'P', and neither gives 'L'.
                dr(0).BeginEdit()
                If bExcluded Then
                    dr(0)("TEBillStatus") = "N"
                ElseIf bBilled Then
                    dr(0)("TEBillStatus") = "P"
                Else
                    dr(0)("TEBillStatus") = "L"
                End If

                ' Flags are stored as -1/0, the same convention used for TEMemoExists and
                ' TEPosted.
                If bBillable Then dr(0)("TEBill") = -1 Else dr(0)("TEBill") = 0

                ' A missing textbox yields "0", so the value becomes 0. Text that cannot be
                ' converted throws and ends in the error alert before Update runs.
                dr(0)("TEHours") = CDbl(ff_GetTemplateCellValue(iCounter, "txtBHrs", True))
                dr(0)("TEBillRate") = CDbl(ff_GetTemplateCellValue(iCounter, "txtBillRate", True))

                dr(0).EndEdit()
            Next


            ' Update writes only rows whose state is modified. The grid is then reloaded from the
            ' database, so the session table is replaced by fresh data.
            Adp.Update(lotempTable)
            Session("TimeDetails") = lotempTable
            Session("BR_ENTRIES_UPDATED") = "ENTRYDETAILS_UPDATED"

            'Re-Populate the grid again
            fp_PopulateGrid()

        Catch ex As Exception
            fp_ShowError("The changes could not be saved. Please check the hours and rates and try again.")
        Finally
            lotempTable.Dispose()
            Adp.Dispose()
            Cbl.Dispose()
            sbSQLString = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Returns Checked for a checkbox or Text for a textbox. The default "0" means a control that
    ''' is not found reads as False through CBool and as 0 through CDbl.
    ''' </summary>
    Private Function ff_GetTemplateCellValue(ByVal rowID As Int32, ByVal controlName As String, Optional ByVal IsTextBox As Boolean = False) As Object

        Dim RetVal As Object = "0"
        Dim oControl As CheckBox
        Dim oTextBox As TextBox

        If Not IsTextBox Then
            oControl = CType(gridTD.Items(rowID).FindControl(controlName), CheckBox)
            If Not oControl Is Nothing Then RetVal = oControl.Checked
        Else
            oTextBox = CType(gridTD.Items(rowID).FindControl(controlName), TextBox)
            If Not oTextBox Is Nothing Then RetVal = oTextBox.Text
        End If

        Return RetVal

    End Function

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_UpdateTimeEntries()
    End Sub

    ''' <summary>
    ''' The message is also the script key, so the same message is registered once per request. The
    ''' text goes inside a single-quoted script string as is, so the messages passed in contain no
    ''' apostrophes.
    ''' </summary>
    Private Sub fp_ShowError(ByVal sMessage As String)
        ClientScript.RegisterStartupScript(Me.GetType(), sMessage, "alert('" & sMessage & "');", True)
    End Sub

    ''' <summary>
    ''' Clicking the same column again flips between ASC and DESC, while a new column starts at ASC.
    ''' For example, TEDate gives ASC, TEDate again gives DESC, then TEHours gives ASC. Sorting uses
    ''' the cached table, and errors are ignored.
    ''' </summary>
    Private Sub gridTD_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridTD.SortCommand

        Dim sSortString As String
        Dim loView As DataView = Nothing

        Try
            'Determine the sort order
            If Session("TDLastSortField") = e.SortExpression.ToString Then
                If Session("TDLastSortOrder") = "ASC" Then
                    sSortString = e.SortExpression.ToString & " DESC"
                    Session("TDLastSortOrder") = "DESC"
                Else
                    sSortString = e.SortExpression.ToString & " ASC"
                    Session("TDLastSortOrder") = "ASC"
                End If
            Else
                sSortString = e.SortExpression.ToString & " ASC"
                Session("TDLastSortOrder") = "ASC"
            End If

            loView = New DataView(CType(Session("TimeDetails"), DataTable))
            loView.Sort = sSortString

            gridTD.DataSource = loView
            gridTD.DataBind()

            'Save the current sorted field
            Session("TDLastSortField") = e.SortExpression.ToString

        Catch ex As Exception

        Finally
            loView.Dispose()
        End Try

    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_UpdateTimeEntries()
    End Sub

    ''' <summary>
    ''' The memo box holds text for the row that was selected before, so that text is written into
    ''' its cached row before the new row's memo is loaded. Changes stay in the session table until
    ''' a save.
    ''' </summary>
    Protected Sub gridTD_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTD.SelectedIndexChanged

        Try

            Dim lotempTable As DataTable
            Dim dr As DataRow = Nothing
            lotempTable = CType(Session("TimeDetails"), DataTable)

            'Update the previously selected record
            If Not Session("PreviousTE") Is Nothing Then
                ' PreviousTE holds the TEID of the previously selected row.
                Dim drPrevious() As DataRow = lotempTable.Select("TEID='" & Session("PreviousTE").ToString & "'")
                ' A missing TEID gives an empty array, which leaves dr Nothing and skips the
                ' write.
                If drPrevious.Length > 0 Then dr = drPrevious(0)
                If Not dr Is Nothing Then
                    dr.BeginEdit()
                    dr("TEMemo") = txtTEMemo.Text.Trim
                    If txtTEMemo.Text.Trim = "" Then
                        dr("TEMemoExists") = 0
                    Else
                        dr("TEMemoExists") = -1
                    End If
                    dr.EndEdit()
                End If
            End If

            If Not gridTD.SelectedItem Is Nothing Then
                'Save the current record for future updates
                Session("PreviousTE") = gridTD.SelectedItem.Cells(1).Text

                ' If the TEID is not found, indexing the empty result throws, and the inner Catch
                ' clears the memo box instead of raising the outer alert.
                Try
                    'Fill up the details of the selected rows
                    dr = lotempTable.Select("TEID='" & gridTD.SelectedItem.Cells(1).Text & "'")(0)
                    If Not dr Is Nothing Then
                        txtTEMemo.Text = CRTF2Text(dr("TEMemo").ToString.Trim)
                    End If
                    ' Empty bound text is rendered as "&nbsp;", so it is cleared here.
                    If txtTEMemo.Text = "&nbsp;" Then txtTEMemo.Text = ""
                Catch ex As Exception
                    txtTEMemo.Text = ""
                End Try

            End If

        Catch ex As Exception
            fp_ShowError("The memo of the previously selected entry could not be updated.")
        End Try

    End Sub
    ''' <summary>
    ''' Runs after the postback events, so rows bound by a save or sort are locked as well. Cell 4
    ''' holds the entry date. Because the check is &lt;=, an entry dated on the closing date is
    ''' locked too. No row is locked when the closing date is blank.
    ''' </summary>
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LoadComplete

        Dim iCounter As Integer
        For iCounter = 0 To gridTD.Items.Count - 1
            If gridTD.Items(iCounter).Cells(4).Text <> "" Then
                If Session("gs_ClosingDate").ToString.Trim <> "" Then
                    If CDate(gridTD.Items(iCounter).Cells(4).Text) <= CDate(Session("gs_ClosingDate")) Then
                        gridTD.Items(iCounter).Enabled = False
                    End If
                End If
            End If
        Next

    End Sub
End Class
