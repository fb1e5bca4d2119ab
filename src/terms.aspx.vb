' Backs a web page that lists, adds, edits and deletes rows of TermsTable (Name, GraceDays)
' through the OleDb connection held in Session("cnGlobal"). Page_Load first checks the session and
' the page-level permission; on the first request it loads the user's permissions into session
' flags, applies them to the toolbar and binds the grid. Selecting a grid row loads that row into
' the textboxes and stores its TermID and Name in session, and update and delete act on those
' session values. Successful save and update, and every delete, cancel and new action, end in
' fp_clearTextBoxes, which puts the form back into add mode and re-applies the permission flags.
' Each toolbar action has an image button and a link button that run the same routine.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.text

''' <summary>
''' Marks the page as needing session state, since the login check, the permission flags, the
''' connection and the selected row's TermID and TermName all live in Session between postbacks.
''' </summary>
Public Class Terms
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' fp_editGrid reads the TermID of the selected row from cell index 1 of this grid, so the
    ''' grid's column layout must keep the id in that column.
    ''' </summary>
    Protected WithEvents gridTerm As System.Web.UI.WebControls.DataGrid
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents txtTermName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtGraceDays As System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator2 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RegularExpressionValidator1 As RegularExpressionValidator
    Protected WithEvents RegularExpressionValidator2 As RegularExpressionValidator
    Protected WithEvents pnlCtrls As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdDelete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdUpdate As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkUpdate As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblExample As System.Web.UI.WebControls.Label
    Protected WithEvents cmdFind As System.Web.UI.WebControls.Button
    Protected WithEvents txtFind As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel

#Region " Web Form Designer Generated Code "

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Shadows the base Profile so it returns Context.Profile cast to the typed DefaultProfile.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Checks run on every request, and Response.End stops the request at once, so no later handler
    ''' runs when a check fails.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '-- Check if seesion value is still valid.
        If Session("ID") <> Session.SessionID Then
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        '-- Check if seesion value is still valid.

        '--- Security Check for WebSuite ----
        If Session("MainSecurity_Terms") = False Then
            ' Turned off before writing the message so that only the plain error text is sent
            ' back.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>You don't have Websuite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If
        '--- Security Check for WebSuite ----

        If Not Page.IsPostBack Then
            ' Runs only on the first request: the flags stay in session across postbacks. They
            ' must be loaded before fp_ImplementSecurities, which reads them.
            fp_getUserSecurityTerms(Session("gs_UserID")) 'get the users permisions
            fp_ImplementSecurities() 'implement the security settings
            BindGrid()
            ' With no row selected yet, New, Update and Delete start disabled. Save is left as the
            ' permission check set it, so the form opens ready to add a term.
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            cmdDelete.Enabled = False
            cmdUpdate.Enabled = False
            lnkDelete.Enabled = False
            lnkUpdate.Enabled = False
        End If

        ' The named client functions must exist in the page's script; they filter keystrokes in
        ' the browser before any postback.
        txtFind.Attributes.Add("onkeypress", "javascript:return myAlphaNumericOnly(event)")
        txtTermName.Attributes.Add("onkeypress", "javascript:return myAlphaNumericOnly(event)")
        txtGraceDays.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        ' Only the link button asks for confirmation; cmdDelete posts back and deletes without a
        ' prompt.
        lnkDelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete?')")

    End Sub

    ''' <summary>
    ''' Removes the onclick attribute from lnkNew, not from cmdNew, and then clears the form into
    ''' add mode.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_clearTextBoxes()
        lnkNew.Attributes.Remove("onclick")
    End Sub

    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_saveTerm()
    End Sub

    ''' <summary>
    ''' The order matters. Every edit button is enabled first, fp_ImplementSecurities then disables
    ''' those the user may not use, and Save is disabled last so a selected row can only be updated
    ''' or deleted, not saved again as new.
    ''' </summary>
    Protected Sub gridTerm_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridTerm.SelectedIndexChanged
        cmdUpdate.Enabled = True
        lnkUpdate.Enabled = True
        cmdDelete.Enabled = True
        lnkDelete.Enabled = True
        cmdNew.Enabled = True
        lnkNew.Enabled = True
        fp_ImplementSecurities()
        fp_editGrid()
        cmdSave.Enabled = False
        lnkSave.Enabled = False
    End Sub

    ''' <summary>
    ''' Only ever disables controls, so callers enable buttons before calling it. A missing read
    ''' permission ends the response instead. Add-new permission also governs Save.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Session("giTR_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<CENTER><br><br><br><br><br><br><br><br><br><FONT Face= 'Verdana' Color ='Navy'>You don't have Websuite permissions to access this page.</B></FONT><br><P><P><FONT Face= 'Verdana' Color ='Navy' size='2'>Contact your administrator.<BR>Thank You!</FONT></CENTER>")
            Response.End()
        End If

        If Session("giTR_AllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If

        If Session("giTR_AllowDelete") = False Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If

        If Session("giTR_AllowAddNew") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If

        If Session("giTR_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' sortfield is appended as-is after the table name, so callers pass either an ORDER BY clause
    ''' or a WHERE clause, e.g. cmdFind with "net" gives SELECT * FROM TermsTable  where [Name] like
    ''' '%net%' order by Name. Errors are swallowed.
    ''' </summary>
    Private Sub BindGrid(Optional ByVal sortfield As String = "ORDER BY Name;")
        Try
            Dim dtTemp As DataTable = New DataTable
            Dim sSql As String = String.Empty
            Dim daTemp As OleDbDataAdapter
            sSql = "SELECT * FROM TermsTable " & sortfield
            daTemp = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
            daTemp.Fill(dtTemp)

            gridTerm.DataSource = dtTemp
            gridTerm.DataBind()
        Catch ex As Exception
        Finally
            ' Hides the grid when it holds no items; cmdFind relies on this as its "not found"
            ' signal.
            If gridTerm.Items.Count > 0 Then
                gridTerm.Visible = True
            Else
                gridTerm.Visible = False
            End If
        End Try

    End Sub

    '''--------------------------------------------------------------------------------
    ''''' <summary>
    '''''''   FUNCTION:   fp_getUserSecurityTerms()
    ''''''
    '''''''   PURPOSE: Gets the users security permissions for this table/options 
    '''''''            Must be changed to suit
    ''''''
    '''''''   PARAMETERS:     UID - User ID (log in) 
    ''''''
    '''''''   RETURNS:        None
    ''''''
    '''''''--------------------------------------------------------------------------------
    Private Function fp_getUserSecurityTerms(ByVal UID As String) As Boolean

        ' The code fills six slots but reads only indices 0 to 4: 0 read, 1 update, 2 delete, 3
        ' add-new, 4 print. This differs from the order named in the trailing comment.
        Dim ByteArray(5) As Byte   'AddNew,  Modify,  Delete,  View ,updatedDate
        Dim sPermissions As String


        Dim i As Int16

        '- Initialise all permissions to allow if there's no security record
        Session("giTR_AllowRead") = True
        ' Every flag starts as allowed, so a user with no security record, or with security off,
        ' gets full access.
        Session("giTR_AllowUpdate") = True
        Session("giTR_AllowDelete") = True
        Session("giTR_AllowAddNew") = True
        Session("giTR_AllowPrint") = True

        ' Each "1" string is converted to the byte value 1, meaning allowed.
        For i = 0 To 5
            ByteArray(i) = "1"
        Next i


        '-- Retrieve and String together all Permissions for the current table
        sPermissions = gf_GetSecuritySettings(38, Session("gs_UserID"), Session("cnGlobal"), True)

        '--- Replace NULL Values
        sPermissions = sPermissions.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


        '-- Loop through all permissions and assign to global array ByteArray()
        i = 0
        ' Steps by 2 because values are single characters separated by one delimiter, after empty
        ' fields have become "1" through the "||" replacements. For example "1|0|1|1|1" gives
        ' positions 0, 2, 4, 6 and 8, which yields 1,0,1,1,1, so only update is denied.
        For bpos As Int16 = 0 To Len(Trim(sPermissions)) - 1 Step 2
            Try
                ' A non-digit character, or a seventh value past the array's end, throws here; the
                ' empty Catch keeps the slot's default of 1 and the loop goes on.
                ByteArray(i) = sPermissions.Substring(bpos, 1)
            Catch ex As Exception
            End Try
            i = i + 1
        Next bpos

        '-- Now assign boolean session variables
        If Session("gb_SecurityOn") = True Then
            '-- For security to be on for this table & user, the general user setting must be ON as well as there not bring a
            '-- Restriction on the table
            'giTR_AllowRead
            If ByteArray(0) = 0 Then Session("giTR_AllowRead") = False
            ' These denials apply only when gb_SecurityOn is True; otherwise the defaults of True
            ' set above remain.
            If ByteArray(1) = 0 Then Session("giTR_AllowUpdate") = False
            If ByteArray(2) = 0 Then Session("giTR_AllowDelete") = False
            If ByteArray(3) = 0 Then Session("giTR_AllowAddNew") = False
            If ByteArray(4) = 0 Then Session("giTR_AllowPrint") = False
        End If

    End Function

    ''' <summary>
    ''' Returns the form to add mode. Save is enabled before the permission pass so the user's
    ''' add-new right decides it. New, Update and Delete are disabled afterwards regardless of
    ''' permissions, since no row is selected any more.
    ''' </summary>
    Public Sub fp_clearTextBoxes()
        txtTermName.Text = ""
        txtGraceDays.Text = ""
        '-- Clear find textbox
        txtFind.Text = ""

        '-- Enable and Enable Menus
        cmdSave.Enabled = True
        lnkSave.Enabled = True
        fp_ImplementSecurities()

        cmdNew.Enabled = False
        lnkNew.Enabled = False
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False

        lnkDelete.Attributes.Remove("OnClientClick")
    End Sub

    ''' <summary>
    ''' Validates the grace days, rejects a duplicate name, then inserts one row with a fresh GUID
    ''' as TermID and the current UTC time as LastUpdated. The grid is refreshed and the form
    ''' cleared only when the insert succeeds.
    ''' </summary>
    Private Sub fp_saveTerm()
        ' The text is compared to numbers by VB's implicit conversion: "400" gives 400 > 365, so
        ' the alert shows, the box is cleared and focused, and nothing is saved.
        If txtGraceDays.Text > 365 Or txtGraceDays.Text < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Value Should  be between 0 to 365') ; </script>")
            txtGraceDays.Text = ""
            txtGraceDays.Focus()
        Else
            If Not ff_IsDuplicateTermName(txtTermName.Text) Then
                Try
                    ' WHERE 1=0 returns no rows but still gives the table's columns. NewRow then
                    ' has every field, and the command builder can derive the INSERT.
                    Dim sSql As String = "SELECT * FROM TermsTable where 1=0;"
                    Dim daTemp As OleDbDataAdapter
                    Dim dtTemp As DataTable
                    Dim cb As OleDbCommandBuilder
                    daTemp = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
                    dtTemp = New DataTable
                    ' The builder has to be attached to the adapter before Update, which uses the
                    ' INSERT it generates.
                    cb = New OleDbCommandBuilder(daTemp)
                    daTemp.Fill(dtTemp)
                    '--- Add a blank row into the DataReader.
                    Dim drTemp As DataRow
                    drTemp = dtTemp.NewRow
                    Dim sGuid As String = String.Empty
                    sGuid = System.Guid.NewGuid.ToString()

                    drTemp.Item("TermID") = sGuid
                    drTemp.Item("Name") = txtTermName.Text

                    drTemp.Item("GraceDays") = txtGraceDays.Text.Trim

                    ' If Lastupdated is null then update
                    ' it to present date.
                    drTemp.Item("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    dtTemp.Rows.Add(drTemp)
                    ' The table holds only the one Added row, so Update sends a single INSERT.
                    daTemp.Update(dtTemp)

                Catch ex As Exception
                    ' Exiting here skips the success message, the log entry, the grid refresh and
                    ' the clearing, so the user's entries stay on the form.
                    gp_ExceptionHandler(ex)
                    Exit Sub
                End Try
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Saved Successfully.' ; </script>")
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Terms", "New", txtTermName.Text)

                BindGrid()
                cmdUpdate.Enabled = True
                cmdDelete.Enabled = True
                fp_clearTextBoxes()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The typed name is matched exactly against Name with quotes doubled. It returns True, and
    ''' registers an alert, when any row matches. If the query throws, the function ends without a
    ''' Return and yields False, so the caller goes on.
    ''' </summary>
    Private Function ff_IsDuplicateTermName(ByVal NewTermName As String) As Boolean
        Try
            If gf_ExecuteQueryScalar("SELECT Count(*) FROM TermsTable WHERE Name='" & Replace(NewTermName, "'", "''") & "'", Session("CnGlobal")) = "0" Then
                Return False
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('" & ff_JsStringEncode(NewTermName) & "' +' already exists.' ); </script>")
                Return True
            End If
        Catch ex As Exception
        End Try
    End Function

    Private Shared Function ff_JsStringEncode(ByVal value As String) As String
        Dim sb As New StringBuilder()
        If value Is Nothing Then Return String.Empty
        For Each c As Char In value
            If Char.IsLetterOrDigit(c) OrElse c = " "c Then
                sb.Append(c)
            Else
                sb.Append("\u" & AscW(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Loads the selected row by TermID. The SQL provider gets the id as a quoted braced string,
    ''' the other providers get the {guid {...}} literal form. TermID and Name are kept in session
    ''' for fp_termUpdate and fp_termDelete. Errors are swallowed and the fields are left unchanged.
    ''' </summary>
    Public Sub fp_editGrid()
        Try
            ' SelectedIndex is -1 when no row is selected.
            If gridTerm.SelectedIndex < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Select the record from grid'); </script>")
                Exit Sub
            End If
            Dim sSql As String
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSql = "SELECT * FROM TermsTable WHERE (TermID = '{" & gridTerm.SelectedItem.Cells(1).Text.Trim & "}')"
            Else
                sSql = "SELECT * FROM TermsTable WHERE (TermID = {guid {" & gridTerm.SelectedItem.Cells(1).Text.Trim & "}})"
            End If
            Dim objCmd As OleDbCommand = New OleDbCommand(sSql, CType(Session("CnGlobal"), OleDbConnection))
            Dim drTemp As OleDbDataReader = objCmd.ExecuteReader
            While drTemp.Read
                ' Appending "" turns a DBNull column into an empty string.
                txtTermName.Text = drTemp("Name") & ""
                txtGraceDays.Text = drTemp("GraceDays") & ""
                Session("TermID") = drTemp("TermID").ToString & ""
                Session("TermName") = drTemp("Name") & ""
            End While

            drTemp.Close()
            drTemp = Nothing

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the textbox values back to the row whose TermID is held in session. CLng throws on
    ''' non-numeric grace days, and the empty Catch then leaves the row, the grid and the form
    ''' untouched.
    ''' </summary>
    Private Sub fp_termUpdate()
        Try
            Dim sSql As StringBuilder = New StringBuilder
            sSql.Append("UPDATE TermsTable SET ")
            sSql.Append("Name='" & txtTermName.Text.Trim.Replace("'", "''") & "',")
            sSql.Append("GraceDays=" & CLng(txtGraceDays.Text.Trim) & ",")
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                ' The two branches differ only in date delimiters (quotes or #) and in the GUID
                ' literal form, matching the ones used in fp_editGrid.
                sSql.Append("LastUpdated='" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'")
                sSql.Append(" WHERE (TermID = '{" & Session("TermID").Trim & "}')")
            Else
                sSql.Append("LastUpdated=#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#")
                sSql.Append(" WHERE (TermID = {guid {" & Session("TermID").Trim & "}})")
            End If

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSql.ToString)
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Updated Successfully.' ; </script>")
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Terms", "Modify", txtTermName.Text)

            BindGrid()
            ' Clearing the stored id and name leaves update and delete with no target until
            ' another row is selected.
            Session("TermID") = ""
            Session("TermName") = ""
            fp_clearTextBoxes()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by Name, not by TermID, so every row with that name is removed; the duplicate checks
    ''' on save and update keep names unique. The grid is rebound only when a row was affected.
    ''' </summary>
    Private Sub fp_termDelete()
        Try
            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM TermsTable WHERE Name='" & Replace(CStr(Session("TermName")), "'", "''") & "'") > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Deleted Successfully.' ; </script>")
                BindGrid()
            End If
        Catch ex As Exception
        End Try
        ' Outside the Try, so the log entry and the reset to add mode happen whether or not the
        ' delete succeeded.
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Terms", "Delete", Session("TermName"))
        fp_clearTextBoxes()
        lnkNew.Enabled = False
        cmdNew.Enabled = False
    End Sub

    ''' <summary>
    ''' If the name is unchanged apart from case, the duplicate check is skipped, since it would
    ''' only find this same row: for example "Net 30" edited to "net 30" updates directly.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        If txtTermName.Text.ToLower = Session("TermName").ToString.ToLower Then
            fp_termUpdate()
        Else
            If Not ff_IsDuplicateTermName(txtTermName.Text) Then
                fp_termUpdate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' LogoutNavigator is a client-side function; the server only registers the call.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        fp_termDelete()
    End Sub

    ''' <summary>
    ''' Rebinding without arguments also drops any Find filter and goes back to the full list sorted
    ''' by name.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        fp_clearTextBoxes()
        BindGrid()
    End Sub

    ''' <summary>
    ''' An empty box lists everything. Otherwise it filters by substring with single quotes doubled.
    ''' When nothing matches, the grid is hidden, so the user is alerted and the full list is bound
    ''' again to show the grid.
    ''' </summary>
    Protected Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        If txtFind.Text = "" Then
            BindGrid()
        Else
            BindGrid(" where [Name] like '%" & txtFind.Text.Replace("'", "''") & "%' order by Name")
        End If
        If gridTerm.Visible = False Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Term seems not to be in the list' ;alert('Term seems not to be in the list'); </script>")
            BindGrid()
        End If
    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_termDelete()
    End Sub

    Protected Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_clearTextBoxes()
        cmdNew.Enabled = False
        lnkNew.Enabled = False
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_saveTerm()
    End Sub

    ''' <summary>
    ''' Same rule as cmdUpdate_Click: a name unchanged apart from case skips the duplicate check.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        If txtTermName.Text.ToLower = Session("TermName").ToString.ToLower Then
            fp_termUpdate()
        Else
            If Not ff_IsDuplicateTermName(txtTermName.Text) Then
                fp_termUpdate()
            End If
        End If
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_clearTextBoxes()
        BindGrid()
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Sets the help link's href on every render, so it points to the client help page whatever
    ''' happened during the postback.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/client/terms.htm',1);")
    End Sub

    ''' <summary>
    ''' Both print controls open the same "Terms" report through gp_OpenReport, passing the session
    ''' and the page.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Terms", Session, Page, False, False)
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Terms", Session, Page, False, False)
    End Sub
End Class
