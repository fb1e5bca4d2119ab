Imports System.data
Imports System.Data.OleDb
''' <summary>
''' Code-behind for a popup page that works on named security templates for the user held in
''' Session("SUser"). It can save that user's per-module SecurityTable rows as a template, apply a
''' template to that user, or delete a template. It relies on the session values "ID", "SUser",
''' "gs_DataProvider" and the open OleDb connection stored under "cnGlobal".
''' </summary>
Public Class SecuritySettingsPage
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lbl_first As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_three As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_four As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkLoad As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnDel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmbLoad As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents pannelTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdTemplate As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Every method that reads data declares its own local reader named dr, which hides this field
    ''' inside those methods.
    ''' </summary>
    Dim dr As OleDbDataReader
    ''' <summary>
    ''' Page fields do not survive between requests, so Page_Load sets this from Session("SUser") on
    ''' every request. The save, load and delete methods all key their queries on it.
    ''' </summary>
    Dim l_user As String = String.Empty
    Dim lsTemp As String = String.Empty

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If the stored ID is missing or belongs to another session, the comparison is true.
        ' Response.End then stops the request, so no click handler below runs.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        ' The setup here runs only on the first request. On a postback the dropdown is not
        ' re-bound, so the template chosen in the posted form is kept.
        If Not Page.IsPostBack Then
            Call control_Attributes()
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/security/named_security_settings.htm',false)")
            l_user = Session("SUser")
            ' The user name is appended only on the first request, so it appears once in the
            ' label.
            lbl_three.Text = lbl_three.Text + "  " + l_user
            fp_PopulateNSSCombo()
        Else
            l_user = Session("SUser")
        End If
        ' The hover attributes are re-added on every request, first load and postback alike.
        Call AddControlAttributes()
    End Sub

    ''' <summary>
    ''' Builds an employee list for Session("EmpCloneData") and excludes rows whose IsSub is -1. The
    ''' SQL branch joins text with + and coalesce, and the other branch joins it with &amp;. For
    ''' employee E1 Smith Ann, each branch gives "E1 |. Smith |. Ann".
    ''' </summary>
    Private Sub fp_PopulateCloneCombo()
        Dim sSQL As String
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSQL = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'')  + ' |. ' + coalesce(EmpFName,'') as ID "
        Else
            sSQL = "SELECT EmployeeID, EmployeeID & ' |. ' & EmpLName  & ' |. ' & EmpFName as ID "
        End If
        sSQL = sSQL + " FROM Employee WHERE IsSub <>-1  "
        Session("EmpCloneData") = fp_GetDataTable(sSQL)
    End Sub
    ''' <summary>
    ''' Fills a table through the shared session connection and returns Nothing on any exception.
    ''' Callers must cope with a Nothing result: fp_PopulateNSSCombo then fails on NewRow and ends
    ''' up in its own empty Catch.
    ''' </summary>
    Private Function fp_GetDataTable(ByVal SQL As String) As DataTable
        Dim sqlAdp As OleDbDataAdapter, dt As DataTable
        sqlAdp = New OleDbDataAdapter(SQL, CType(Session("CnGlobal"), OleDbConnection))
        dt = New DataTable
        Try
            sqlAdp.Fill(dt)
            Return dt
        Catch myerror As Exception
            Return Nothing
        Finally
            sqlAdp.Dispose()
            dt.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Copies each SecurityTable row of l_user into EmpSecurityTemplate under the name in
    ''' cmdTemplate. It updates the Settings of an existing row for that module and name, or adds a
    ''' new row. The SUPERVISOR check is case-insensitive, and any exception is swallowed without a
    ''' message.
    ''' </summary>
    Private Sub fp_SaveTemp()
        Dim MyConnect As OleDbConnection
        Dim cmdt As OleDbCommand
        Dim sSQL As String, dr As OleDbDataReader
        Dim da As OleDbDataAdapter, cb As OleDbCommandBuilder, dt As DataTable
        Dim myRow As DataRow
        Dim myRows As DataRow()
        cmdt = New OleDbCommand
        'Nothing is saved for the 'SUPERVISOR' user
        If l_user.ToString.ToUpper = "SUPERVISOR" Then
            Exit Sub
        Else
            Try
                'Open the connection
                MyConnect = New OleDbConnection
                cmdt.Connection = Session("cnGlobal")
                sSQL = "SELECT SecurityTable.* FROM SecurityTable WHERE EmployeeID=?;"
                cmdt.CommandText = sSQL
                cmdt.Parameters.AddWithValue("@EmployeeID", l_user)
                dr = cmdt.ExecuteReader()

                sSQL = "SELECT EmpSecurityTemplate.* FROM EmpSecurityTemplate"
                da = New OleDbDataAdapter(sSQL, CType(Session("CnGlobal"), OleDbConnection))
                dt = New DataTable
                cb = New OleDbCommandBuilder(da)
                da.Fill(dt)
                'Insert data into the 'Security Template' table...
                While dr.Read
                    ' The DataTable filter needs single quotes doubled. For module 3 and the
                    ' template Mgr's, the filter reads ModuleID=3 and SettingName='Mgr''s'.
                    myRows = dt.Select("ModuleID=" & dr("ModuleId") & " and SettingName='" & Replace(cmdTemplate.Text.Trim(), "'", "''") & "'")
                    ' Only the first matching row is updated.
                    If myRows.Length > 0 Then
                        myRows(0)("Settings") = dr("Settings")
                    Else
                        myRow = dt.NewRow
                        ' The new row is filled by position, so it assumes EmpSecurityTemplate's
                        ' columns come in the order ModuleID, SettingName, Settings.
                        myRow(0) = dr("ModuleID")
                        myRow(1) = cmdTemplate.Text.Trim()
                        myRow(2) = dr("Settings")
                        dt.Rows.Add(myRow)
                    End If
                End While
                ' The command builder derives INSERT and UPDATE statements from the SELECT, so
                ' both added and changed rows are written in this one call.
                da.Update(dt)
            Catch ex As Exception
            Finally
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Sets a client-side onclick on the close image button so the browser window closes. It is
    ''' called only on the first request.
    ''' </summary>
    Sub control_Attributes()
        btnClose.Attributes.Add("onclick", "javascript:window.close()")
        btnClose.Attributes.Add("onclick", "javascript:window.close()")
    End Sub
    ''' <summary>
    ''' btnSave and lnkSave both call fp_SaveTemp, so the image and the link save the same way.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        Call fp_SaveTemp()
    End Sub
    ''' <summary>
    ''' Applies the template selected in cmdTemplate to l_user. It copies each template module's
    ''' Settings into SecurityTable and then records the template name in Employee.EmpNSS. On
    ''' success it registers a script that closes the popup and refreshes the opener.
    ''' </summary>
    Sub fp_LoadTemp()
        Dim MyConnect As OleDbConnection
        Dim cmdt As OleDbCommand
        Dim sSQL As String, dr As OleDbDataReader
        Dim da As OleDbDataAdapter, cb As OleDbCommandBuilder, dt As DataTable
        Dim myRow As DataRow
        Dim myRows As DataRow()
        cmdt = New OleDbCommand
        Dim UserSec As String = String.Empty
        Dim ModSec As String = String.Empty
        'Checking the USERID and not allows the user to update authority for SUPERVOSR.
        If l_user.ToString.ToUpper = "SUPERVISOR" Then
            Page.MaintainScrollPositionOnPostBack = False
            Page.ClientScript.RegisterClientScriptBlock(GetType(SecuritySettingsPage), "Alert Message", "<script language=Javascript> alert('Cannot Change Security for SUPERVISOR.'); </script>")
            Page.ClientScript.RegisterClientScriptBlock(GetType(SecuritySettingsPage), "Logout Message", "<script language=Javascript> LogoutNavigator(); </script>")
        Else
            'Open the connection and update the user's records in 'SecurityTable' and 'Employee' tables.
            Try
                MyConnect = New OleDbConnection
                cmdt.Connection = Session("cnGlobal")
                sSQL = "SELECT EmpSecurityTemplate.* FROM EmpSecurityTemplate WHERE SettingName=?;"
                cmdt.CommandText = sSQL
                cmdt.Parameters.AddWithValue("@SettingName", cmdTemplate.Text)
                sSQL = String.Empty
                dr = cmdt.ExecuteReader()
                sSQL = "SELECT SecurityTable.* FROM SecurityTable"
                da = New OleDbDataAdapter(sSQL, CType(Session("CnGlobal"), OleDbConnection))
                dt = New DataTable
                cb = New OleDbCommandBuilder(da)
                da.Fill(dt)
                'Insert data into the Security table based on module id...
                While dr.Read
                    myRows = dt.Select("ModuleID=" & dr("ModuleId") & " and EmployeeID='" & Replace(l_user, "'", "''") & "'")
                    If myRows.Length > 0 Then
                        ' Module 0 keeps the user's own prefix and takes the rest from the
                        ' template. With user Settings "ABC|x|y" and template "T|p|q", UserSec is
                        ' "ABC" and ModSec is "|p|q", so the result is "ABC|p|q". A value without
                        ' "|" makes IndexOf return -1, Substring or Remove then throws, and the
                        ' Catch shows the load-failure alert.
                        If dr("ModuleId") = 0 Then
                            If Not myRows(0)("Settings") = "" Then
                                UserSec = myRows(0)("Settings").Substring(0, myRows(0)("Settings").IndexOf("|"))
                            End If
                            If Not dr("Settings") = "" Then
                                ModSec = dr("Settings")
                                ModSec = ModSec.Remove(0, ModSec.IndexOf("|"))
                            End If
                            myRows(0)("Settings") = UserSec + ModSec
                        Else
                            ' Every other module takes the template's Settings unchanged.
                            myRows(0)("Settings") = dr("Settings")
                        End If
                    Else
                        ' The new row is filled by position, so it assumes SecurityTable's columns
                        ' are ModuleID, EmployeeID, Settings.
                        myRow = dt.NewRow
                        myRow(0) = dr("ModuleID")
                        myRow(1) = l_user
                        myRow(2) = dr("Settings")
                        dt.Rows.Add(myRow)
                    End If
                End While
                da.Update(dt)
                ' The reader is closed before cmdt runs the Employee update, because an open
                ' reader ties up the command's connection.
                dr.Close()
                'Update while loading template for updating users security templae name also
                sSQL = String.Empty
                sSQL = "Update Employee SET EmpNSS=? WHERE EmployeeID=?;"
                cmdt.CommandText = sSQL
                ' OleDb binds ? placeholders by position. Without Clear, the leftover SettingName
                ' parameter would be bound to the first placeholder.
                cmdt.Parameters.Clear()
                cmdt.Parameters.AddWithValue("@EmpNSS", cmdTemplate.Text.Trim)
                cmdt.Parameters.AddWithValue("@EmployeeID", l_user)
                cmdt.ExecuteNonQuery()
            Catch ex As Exception
                ' On any failure the page shows an alert and exits, so the close-and-refresh
                ' script below is not registered.
                Page.MaintainScrollPositionOnPostBack = False
                Page.ClientScript.RegisterClientScriptBlock(GetType(SecuritySettingsPage), "Alert Message", "<script language=Javascript> alert('Unable to load the Security Template.'); </script>")
                Exit Sub
            Finally
                ' Closes the reader left open when an exception occurs before the close above.
                If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            End Try
            Page.MaintainScrollPositionOnPostBack = False
            ' The call to the opener's RefreshOpener is wrapped in try/catch, so a closed or
            ' unrelated opener does not raise a script error.
            Page.ClientScript.RegisterClientScriptBlock(GetType(SecuritySettingsPage), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

        End If
    End Sub

    ''' <summary>
    ''' Deletes the template named in cmdTemplate. It then resets l_user's SecurityTable rows from
    ''' the "Default" template and moves every employee whose EmpNSS was the deleted name to
    ''' "Default".
    ''' </summary>
    Sub fp_deleteSecTempl()

        Dim sSQL As String, intCnt As Integer, i As Integer
        Dim StrModuleId As String, gmod_DeptUserSec As String
        ' dont allow to delete standard ones...
        Select Case cmdTemplate.Text.Trim().ToUpper
            ' The name is trimmed and upper-cased first, so " full access " still matches and is
            ' refused.
            Case "BILLING ONLY", "DEFAULT", "FULL ACCESS", "MANAGER LEVEL ACCESS", "PRINCIPAL", "TIME AND EXPENSE ONLY", "TIME ENTRY ONLY"
                Page.ClientScript.RegisterClientScriptBlock(GetType(SecuritySettingsPage), "Alert Message", "<script language=Javascript> alert('Cannot delete the standard Security Template .'); </script>")
            Case String.Empty
                Page.ClientScript.RegisterClientScriptBlock(GetType(SecuritySettingsPage), "Alert Message", "<script language=Javascript> alert('Please select a Security Template you want to delete.'); </script>")
            Case Else
                Dim cmdt As OleDbCommand
                Dim da As OleDbDataAdapter
                Dim dt As DataTable
                Dim DefTemplate As String = "Default"
                Dim DefUsrSec As String, DefModSec As String, strUsrSec As String
                Dim Determine() As String
                cmdt = New OleDbCommand
                dt = New DataTable
                Try
                    'Open the connection
                    cmdt.Connection = Session("cnGlobal")
                    sSQL = "SELECT COUNT(*) FROM EmpSecurityTemplate WHERE SettingName=?;"
                    cmdt.CommandText = sSQL
                    cmdt.Parameters.Clear()
                    cmdt.Parameters.AddWithValue("@SettingName", cmdTemplate.Text)
                    ' Each pass runs the same DELETE with the SettingName parameter still bound. A
                    ' count of 0 runs no DELETE at all.
                    intCnt = cmdt.ExecuteScalar
                    For i = 0 To intCnt - 1
                        sSQL = "DELETE FROM EmpSecurityTemplate WHERE SettingName=?;"
                        cmdt.CommandText = sSQL
                        cmdt.ExecuteNonQuery()
                    Next
                    gmod_DeptUserSec = String.Empty
                    StrModuleId = String.Empty
                    strUsrSec = ""
                    sSQL = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = ?"
                    cmdt.CommandText = sSQL
                    cmdt.Parameters.Clear()
                    cmdt.Parameters.AddWithValue("@EmployeeID", l_user)
                    ' Appending "" turns a missing row (Nothing) or a DBNull value into an empty
                    ' string.
                    strUsrSec = cmdt.ExecuteScalar & ""
                    ' With no stored module 0 settings, the prefix is DoEncrypt(l_user) followed
                    ' by "|". Otherwise only the text before the first "|" is kept, so "ABC|x"
                    ' becomes "ABC|".
                    If strUsrSec.Trim = "" Then
                        strUsrSec = DoEncrypt(l_user) & "|"
                    Else
                        Determine = Split(strUsrSec, "|")
                        strUsrSec = Determine(0) & "|"
                    End If
                    sSQL = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName='" & DefTemplate & "';" ' to get the user security as default
                    da = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
                    da.Fill(dt)
                    For i = 0 To dt.Rows.Count - 1
                        ' A module 0 template value "T|p|q" becomes "p|q" after its first "|",
                        ' which gives "ABC|p|q" for the prefix above. Other modules take the
                        ' Default value as it is.
                        If dt.Rows(i)(0) = "0" Then
                            Dim tmpSec As String = dt.Rows(i)(1) & "" ' Update data into the table..
                            tmpSec = tmpSec.Substring(tmpSec.IndexOf("|") + 1)
                            gmod_DeptUserSec = strUsrSec & tmpSec & ""
                        Else
                            gmod_DeptUserSec = dt.Rows(i)(1) & "" ' Update data into the table..
                        End If
                        sSQL = String.Empty
                        ' This is an UPDATE only, so a module with no existing SecurityTable row
                        ' for the user is left without one. Quotes in the text values are doubled,
                        ' and the ModuleID is placed unquoted as a number.
                        sSQL = "UPDATE SecurityTable SET Settings='" & Replace(gmod_DeptUserSec, "'", "''") & "' WHERE ModuleID=" & dt.Rows(i)(0) & "  AND EmployeeID='" & Replace(l_user, "'", "''") & "';"
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                    Next
                    sSQL = String.Empty
                    ' Parameters are positional, so "Default" must be added first for SET and the
                    ' deleted name second for WHERE. All employees on the deleted template are
                    ' switched, not only l_user.
                    sSQL = "UPDATE Employee SET EmpNSS=? WHERE  EmpNSS=?;"
                    cmdt.CommandText = sSQL
                    cmdt.Parameters.Clear()
                    cmdt.Parameters.AddWithValue("@DefTemplate", DefTemplate)
                    cmdt.Parameters.AddWithValue("@SettingName", cmdTemplate.Text)
                    cmdt.ExecuteNonQuery()
                Catch ex As Exception
                    ' Failures at any step above show this single alert. Statements that ran
                    ' before the failure are not undone here.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(SecuritySettingsPage), "Alert Message", "<script language=Javascript> alert('Unable to delete the Security Template.'); </script>")
                Finally
                    da = Nothing
                    dt.Dispose()
                    dt = Nothing
                    cmdt.Dispose()
                    cmdt = Nothing
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' btnClose and lnkClose both hand control to the client-side LogoutNavigator.
    ''' </summary>
    Protected Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click
        Page.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(SecuritySettingsPage), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Call fp_SaveTemp()
    End Sub

    ''' <summary>
    ''' Fills cmdTemplate with the distinct template names and puts "Custom" at index 0. Both
    ''' provider branches use the same query. It then selects "Full Access" for SUPERVISOR, or the
    ''' user's stored EmpNSS for anyone else.
    ''' </summary>
    Sub fp_PopulateNSSCombo()
        Dim sSQL As String = ""
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = "SELECT DISTINCT SettingName as myText FROM EmpSecurityTemplate "
            Else
                sSQL = "SELECT DISTINCT SettingName as myText FROM EmpSecurityTemplate "
            End If
            Dim table As DataTable = fp_GetDataTable(sSQL)
            'add the item "Custom" at the top of the source table
            Dim newRow As DataRow = table.NewRow()
            newRow(0) = "Custom"
            table.Rows.InsertAt(newRow, 0)
            cmdTemplate.DataSource = table
            cmdTemplate.DataTextField = "myText"
            cmdTemplate.DataValueField = "myText"
            cmdTemplate.DataBind()
        Catch myerror As Exception

        End Try
        Try
            If l_user.ToUpper.Trim = "SUPERVISOR" Then
                ' Setting SelectedValue to a value missing from the list throws. The empty Catch
                ' then leaves the first item, "Custom", selected.
                cmdTemplate.SelectedValue = "Full Access"
            Else
                sSQL = "SELECT EmpNSS FROM Employee WHERE EmployeeID=?"
                Dim cmd As New OleDbCommand(sSQL, Session("cnGlobal"))
                cmd.Parameters.AddWithValue("@EmployeeID", l_user.Trim)
                Dim str As String = String.Empty
                ' ExecuteScalar runs twice, once for the DBNull test and once for the value, so a
                ' null EmpNSS leaves the selection unchanged.
                If Not IsDBNull(cmd.ExecuteScalar) Then
                    str = cmd.ExecuteScalar
                    cmdTemplate.SelectedValue = str
                End If
                cmd.Dispose()
                cmd = Nothing
            End If
        Catch myerror As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Swaps each image button's picture on hover through the client functions btn_onmouseover and
    ''' btn_onmouseout. btnDel uses the Refresh images and cmbLoad uses the Cancel images.
    ''' </summary>
    Sub AddControlAttributes()
        'Add touchtone effect to all the buttons
        btnClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
        btnClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')")
        btnDel.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/Refreshglow.gif')")
        btnDel.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Refresh.gif')")
        cmbLoad.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/Cancelglow.gif')")
        cmbLoad.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Cancel.gif')")
    End Sub

    ''' <summary>
    ''' lnkDel and btnDel both call fp_deleteSecTempl, which carries out the checks for standard and
    ''' empty names.
    ''' </summary>
    Protected Sub lnkDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDel.Click
        Call fp_deleteSecTempl()
    End Sub

    Protected Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDel.Click
        Call fp_deleteSecTempl()
    End Sub

    ''' <summary>
    ''' cmbLoad and lnkLoad both call fp_LoadTemp, which applies the selected template to l_user.
    ''' </summary>
    Protected Sub cmbLoad_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbLoad.Click
        Call fp_LoadTemp()
    End Sub

    Protected Sub lnkLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkLoad.Click
        Call fp_LoadTemp()
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(SecuritySettingsPage), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
End Class
