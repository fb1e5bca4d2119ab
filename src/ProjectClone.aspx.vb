' Clones a project record from the Project table through OleDb, either as a single row under a new
' code and phase or, when the phase option is ticked and the source is a 'Main' row, as a new main
' row plus copies of its phase rows. Page_Load checks the session, wires client scripts and loads
' the list of projects. Both save handlers call fp_CreateClone, which validates the new ID, checks
' for duplicates and copies rows through a data adapter and command builder. ff_GetAllChildNodes
' supplies the descendant IDs used to pick the phase rows. Session values hold the connection, the
' provider, permissions and the source ProjectID.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Data.OleDb

Partial Public Class ProjectClone
    Inherits System.Web.UI.Page
#Region "BillQuick Code"
    ' ======================================================================================================
    '               Form:ProjectClone
    ' ======================================================================================================

    Private f_dtProject As DataTable
    '   Global Dataset used for storing Reference Tables for Combos, ATL, etc.

#Region "Web Form Designer Generated Code"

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
    ''' Module-level adapter used only by fp_PopulateProjectDataTable, which changes its select text
    ''' before each fill.
    ''' </summary>
    Dim OleDbDataAdapter1 As New OleDb.OleDbDataAdapter
    '    Placed here so that Designer would not create it in Page.Load

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            'Checking to see that user is logged in if not then returning to the logon page
            If Session("ID") <> Session.SessionID Then
                ' A session ID that differs from the stored Session("ID") counts as expired;
                ' Response.End stops the request before any controls are set up.
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
                Response.End()
            End If


        If Page.IsPostBack = False Then
            'Only when NOT a Postback 
            '    This is necessary to retain Page Changes on Postbacks due to Master Detail Navigation buttons

            fp_ControlAttributes()

            ' Whether a clone can be entered and saved depends on the per-user AllowAddNew_Proj
            ' session flag; the text boxes and both save controls share it.
            txtCloneCode.Enabled = Session("AllowAddNew_Proj")
            txtClonePhase.Enabled = Session("AllowAddNew_Proj")
            txtCloneDescrpt.Enabled = Session("AllowAddNew_Proj")

            cmdSave.Enabled = Session("AllowAddNew_Proj")
            lnkSave.Enabled = Session("AllowAddNew_Proj")

            fp_MacSettings()
            fp_DisplayCustomLabels()
            fp_PopulateCloneCombo()

            ' Starts with the project currently selected in the session as the clone source, which
            ' the user may change through the list or autocomplete.
            txtProjClone.Text = CStr(Session("ProjectID"))
            txtCloneCode.Focus()
        End If

    End Sub
    ''' <summary>
    ''' Builds the labels from the custom project label in the session, e.g. "Job" gives "New Job"
    ''' and "Clone Job Phase also."; any error is ignored and the default text stays.
    ''' </summary>
    Private Sub fp_DisplayCustomLabels()
        Try
            lblPrj.Text = "New " & Session("gs_Project_CusLabels_0")
            chkClonePhase.Text = "Clone " & Session("gs_Project_CusLabels_0") & " Phase also."
        Catch err As Exception
        End Try
    End Sub

    Private Sub fp_MacSettings()
        txtCloneID.Style.Add("width", "266")
        txtCloneCode.Style.Add("width", "266")
        txtClonePhase.Style.Add("width", "266")
        txtCloneDescrpt.Style.Add("width", "266")
        chkClonePhase.Style.Add("width", "185")
    End Sub


    ''' <summary>
    ''' Client-side handlers: the change scripts run on code and phase edits, and RemoveInvalidChrs
    ''' runs on blur for all three inputs.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        txtCloneCode.Attributes.Add("onchange", "javascript:getValue();")
        txtClonePhase.Attributes.Add("onchange", "javascript:getValue2();")
        txtCloneCode.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtClonePhase.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
        txtCloneDescrpt.Attributes.Add("onblur", "javascript:RemoveInvalidChrs(this)")
    End Sub

    Private Sub fp_PopulateCloneCombo()

        Dim strSQL As String

        ' The display column is concatenated with + and coalesce for SQL Server, and with & for
        ' other providers. The ' |. ' separator matches the one passed to gf_HideListBox in
        ' Page_PreRender.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQL = "SELECT ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'') + ' |. ' +  ClientID + ' |. ' + EmployeeID as ID "
        Else
            strSQL = "SELECT ProjectID, ProjectID & ' |. ' & ProjectName & ' |. ' &  ClientID & ' |. ' & EmployeeID as ID "
        End If

        strSQL = strSQL & " FROM Project  "

        ' Restricts the list to projects linked to the user in EmployeeControl with ControlType 1.
        ' This applies only when security is on, employee control is not skipped and the user is
        ' not SUPERVISOR.
        If Session("giProject_SkipEmployeeControl") = False And _
        Session("gb_SecurityOn") = True And _
        Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            strSQL = strSQL & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            strSQL = strSQL & " ON Project.ProjectID = EC.ControlID "
        End If

        strSQL = strSQL & " ORDER BY ProjectID;"

        Dim dt As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, 1000, True)
        ' The table is kept in the session under ProjCloneData rather than bound to a control
        ' here.
        Session("ProjCloneData") = dt


    End Sub

    ''' <summary>
    ''' Both save controls share the same path and then clear ProjectMode.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_CreateClone()
        Session("ProjectMode") = ""
    End Sub

    Private Sub fp_CreateClone()
        'To create Clone
        'The code block below has intentionally duplicated 
        'to minimize flow of control and coding at this stage

        Dim strSql As String
        Dim odaCloneProj As OleDbDataAdapter
        Dim dt As DataTable
        Dim ocb As OleDbCommandBuilder
        Dim dr As DataRow
        Dim NewProjID As String
        Dim strParent As String
        Dim intCnt1 As Short
        Dim ParentCnt As Short
        Dim strOldID As String


        Try

            Dim strAnms As String = String.Empty

            ' The new ID is code, colon, phase: code "XYZ" with phase "01" gives "XYZ:01", and an
            ' empty phase gives "XYZ:". A quote or a period anywhere in it is rejected.
            txtCloneID.Text = txtCloneCode.Text & ":" & txtClonePhase.Text
            NewProjID = txtProjClone.Text
            ' The source ID is written to the session before validation, so it changes even when
            ' the clone stops early.
            Session("ProjectID") = NewProjID

            If Trim(txtCloneCode.Text) = "" Then
                ' Each alert is registered under the same type and key, so only the first
                ' registration in a request reaches the page.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('Project code cannot be left blank.') </script>")
                Exit Sub
            ElseIf InStr(txtCloneID.Text, "'") > 0 Or InStr(txtCloneID.Text, ".") > 0 Or txtCloneID.Text.Trim = "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('Status: Please type in a Valid ProjectID in the Clone.') </script>")
                Exit Sub
            End If
            If ff_IsDuplicateProjectID(txtCloneID.Text.Trim) Then Exit Sub
            ' Matches the source only when its status is 'Main'. Any other status, or no row,
            ' leaves the table empty and sends the code to the single-row clone below.
            strSql = "SELECT * FROM Project WHERE ProjectID='" & Replace(Trim(Session("ProjectID")), "'", "''") & "' And  ProjectStatus ='Main' "
            odaCloneProj = New OleDbDataAdapter(strSql, CType(Session("CnGlobal"), OleDbConnection))
            dt = New DataTable
            ' The command builder derives the INSERT used by Update from the select; Update then
            ' saves only the rows added to the table.
            ocb = New OleDbCommandBuilder(odaCloneProj)
            odaCloneProj.Fill(dt)
            ' Phase cloning first saves a new main row with ID "code:" and an empty phase, copied
            ' column by column from the source row.
            If chkClonePhase.Checked And dt.Rows.Count > 0 Then

                'Start of CloneCarrying child Phase 

                If ff_IsDuplicateProjectID(txtCloneCode.Text.Trim & ":") Then Exit Sub
                dr = dt.NewRow
                ' ItemArray copies every column value from the source row; the lines below
                ' override the identity fields and optionally the name and memo.
                dr.ItemArray = dt.Rows(0).ItemArray
                dr("ProjectID") = txtCloneCode.Text.Trim & ":"
                strAnms = txtCloneCode.Text
                dr("ProjectCode") = txtCloneCode.Text.Trim
                dr("ProjectPhase") = ""
                dr("ProjectStatus") = "Main"
                If txtCloneDescrpt.Text.Trim <> "" Then
                    dr("ProjectName") = txtCloneDescrpt.Text.Trim
                End If
                If chkSkipCopyingMemos.Checked = True Then
                    dr("ProjectMemo") = ""
                End If
                dt.Rows.Add(dr)
                odaCloneProj.Update(dt)
                gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), txtCloneCode.Text.Trim & ":", "Project", Session("gs_DataProvider"), "")

                Dim strNewPCloneID As String = Trim(Session("ProjectID").ToString)

                'Added condition (check clone phase - 12/21/2010)
                If chkClonePhase.Checked = True Then
                    ' The parent list is the source ID plus its descendants as quoted SQL
                    ' literals. When ff_GetAllChildNodes returns nothing, TrimEnd strips the
                    ' trailing comma and leaves only the source.
                    strParent = "'" & Replace(strNewPCloneID, "'", "''") & "',"
                    strParent = strParent & ff_GetAllChildNodes(strNewPCloneID)
                    strParent = strParent.TrimEnd(","c)
                Else
                    strParent = "'" & Replace(strNewPCloneID, "'", "''") & "'"
                End If

                ' Selects the phase rows (ProjectIsPhase = -1) whose parent is the source or one
                ' of its listed descendants.
                strSql = "SELECT * FROM Project WHERE (ParentProjectID IN(" & strParent & ")And ProjectIsPhase = -1 ) "

                ' Clears the saved main-row copy so the table holds only the phase rows before the
                ' new select; a new builder is made for the changed command text.
                dt.Clear()
                odaCloneProj.SelectCommand.CommandText = strSql
                ocb = New OleDbCommandBuilder(odaCloneProj)
                odaCloneProj.Fill(dt)
                Dim dicNewIDs As New Dictionary(Of String, String)
                Dim lstNewIDs As New List(Of String)
                For intCnt1 = 0 To dt.Rows.Count - 1
                    ' Maps each old phase ID to its new numbered ID in row order, so the first row
                    ' becomes "XYZ:1" and the third "XYZ:3". The + binds before &, so the number
                    ' is added first.
                    dicNewIDs(dt.Rows(intCnt1)("ProjectID").ToString) = txtCloneCode.Text & ":" & intCnt1 + 1
                Next
                ' The For bound is evaluated once, so the copies appended inside the loop are not
                ' visited again.
                For intCnt1 = 0 To dt.Rows.Count - 1
                    dr = dt.NewRow
                    dr.ItemArray = dt.Rows(intCnt1).ItemArray
                    ' Columns 0 and 1 of the SELECT * row take the numbered ID and the code,
                    ' matching the IDs recorded in the dictionary above.
                    dr(0) = txtCloneCode.Text & ":" & intCnt1 + 1
                    dr(1) = txtCloneCode.Text
                    strOldID = dt.Rows(intCnt1)("ParentProjectID").ToString
                    Dim VsLengthProj() As String

                    ' Splits the old parent ID on colons. "ABC:" gives "ABC" and an empty part, so
                    ' ParentCnt is 1. "ABC:2" gives two non-empty parts, so ParentCnt is 2. The
                    ' loop body runs only once.
                    VsLengthProj = strOldID.Split(CChar(":"))

                    For j As Short = 0 To VsLengthProj.Length - 1
                        If VsLengthProj(j + 1) = "" Then
                            ParentCnt = CType(VsLengthProj.Length - 1, Int16)
                            Exit For
                        End If
                        ParentCnt = CType(VsLengthProj.Length, Int16)
                        Exit For
                    Next j
                    ' A count of 1 means the parent was the main project, so the copy hangs under
                    ' "ABC:". Otherwise the parent becomes the new ID given to the copied parent
                    ' row, and the row keeps its own numbered ID.
                    If ParentCnt = 1 Then
                        dr("ParentProjectID") = strAnms & ":"
                    ElseIf dicNewIDs.ContainsKey(strOldID) Then
                        dr("ParentProjectID") = dicNewIDs(strOldID)
                    Else
                        ' For a parent that was not among the copied rows, the parent becomes
                        ' "XYZ:" plus the part count. The row ID takes that text plus "1", e.g.
                        ' "XYZ:21" under "XYZ:2".
                        dr("ParentProjectID") = txtCloneCode.Text & ":" & ParentCnt
                        dr(0) = txtCloneCode.Text & ":" & ParentCnt & CStr(1)

                    End If
                    ' Reset so the next row's count does not carry over.
                    ParentCnt = 0

                    If chkSkipCopyingMemos.Checked = True Then
                        dr("ProjectMemo") = ""
                    End If
                    dt.Rows.Add(dr)
                    ' New IDs are collected before saving so each can be passed to
                    ' gp_UpdateGroupTables once the rows are stored.
                    lstNewIDs.Add(dr(0).ToString)
                Next
                odaCloneProj.Update(dt)
                For Each strNewID As String In lstNewIDs
                    gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), strNewID, "Project", Session("gs_DataProvider"), "")
                Next
                dt.Clear()
            Else
                ' Single-row clone: fetched by ID with no status filter. A missing row makes
                ' Rows(0) throw, which is reported by the catch below.
                dt.Clear()
                strSql = "SELECT Project.* FROM Project WHERE ProjectID='" & Replace(Trim(Session("ProjectID")), "'", "''") & "'"
                odaCloneProj.SelectCommand.CommandText = strSql
                ocb = New OleDbCommandBuilder(odaCloneProj)
                odaCloneProj.Fill(dt)
                dr = dt.NewRow
                dr.ItemArray = dt.Rows(0).ItemArray
                dr("ProjectID") = txtCloneID.Text
                dr("ProjectCode") = txtCloneCode.Text.Trim
                dr("ProjectPhase") = txtClonePhase.Text.Trim
                ' A single-row copy is always stored as 'Active' with a UTC LastUpdated, unlike
                ' the phase path, which keeps 'Main' on its main row.
                dr("ProjectStatus") = "Active"
                dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                If txtCloneDescrpt.Text.Trim <> "" Then
                    dr("ProjectName") = txtCloneDescrpt.Text.Trim
                End If
                If chkSkipCopyingMemos.Checked = True Then
                    dr("ProjectMemo") = ""
                End If
                dt.Rows.Add(dr)
                odaCloneProj.Update(dt)
                gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), txtCloneID.Text, "Project", Session("gs_DataProvider"), "")
                ' Only this path records the new ID in the session under NewPCloneID.
                Session("NewPCloneID") = txtCloneID.Text.Trim
            End If
            ' Closes the popup and asks the opener to refresh through RefreshOpener if the opener
            ' defines it.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

        Catch err As Exception
            ' Any failure in the clone, including a missing source row, ends up here with the same
            ' message, after the error itself.
            gp_ExceptionHandler(err)
            ' The catch shows one fixed message whatever the failure, after gp_ExceptionHandler
            ' receives the exception.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('Status: Record used for Cloning is not available in the BillQuick Database. It may be deleted by another user.') </script>")
        Finally
            ' The Finally block also runs after the Exit Sub exits above, so failed validations
            ' clear the inputs too.
            txtCloneID.Text = ""
            txtCloneCode.Text = ""
            txtClonePhase.Text = ""
            txtCloneCode.Text = ""
            txtCloneDescrpt.Text = ""
        End Try

    End Sub

    ''' <summary>
    ''' Counts matching ProjectIDs with a parameterized query. A count above zero shows the
    ''' duplicate alert and returns True.
    ''' </summary>
    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String) As Boolean

        Dim cmd As New OleDb.OleDbCommand("SELECT Count(*) FROM Project WHERE ProjectID=?", CType(Session("cnGlobal"), OleDbConnection))
        cmd.Parameters.AddWithValue("@ProjectID", Trim(ProjID))

        Try
            If cmd.ExecuteScalar() > 0 Then
                'The message printed in alert box has intentionally not been saved in Resource file
                'to minimize flow of control and also, it is not perceived that this message 
                'would be giving intimation regarding duplication ID to multi-lingual User
                'Will bear some translation cost, yes, but will save some effort at this stage
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Project ID. Code and Phase combination must be unique.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' A failed query counts as no duplicate, so the clone goes ahead.
            Return False
        Finally
            cmd.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Loads the selected project into f_dtProject only when the table is empty or a reload is
    ''' forced.
    ''' </summary>
    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)

        If f_dtProject.Rows.Count < 1 Or FillTable Then
            'Only if Reload of Data is Called for

            OleDbDataAdapter1.SelectCommand.CommandText = "SELECT Project.* FROM Project WHERE ProjectID='" & Replace(CStr(Session("ProjectID")), "'", "''") & "'"
            OleDbDataAdapter1.Fill(f_dtProject)
        End If

    End Sub

#End Region

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()
        Session("ProjectMode") = ""
    End Sub


    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The list button opens frmList in a popup that writes its choice into txtProjClone and
        ' passes on the employee-control skip flag.
        imgList.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&CRul=True&reqtextbxName=txtProjClone&flts=False&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0')")
        ' Typing a '[' clears the box; otherwise each key calls the autocomplete lookup.
        txtProjClone.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsProjClone(this,event)")
        txtProjClone.Attributes.Add("autocomplete", "off")
        txtProjClone.Attributes.Add("onblur", "javascript:gf_HideListBox('lstMatch',this.id,'ProjectClone.aspx',' |. ')")
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        cmdCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
    End Sub

    ''' <summary>
    ''' Returns the descendants of the given ID as a comma-separated list of quoted, quote-escaped
    ''' literals with no trailing comma, or an empty string. For "ABC:" with children "ABC:1" and
    ''' "ABC:2", where "ABC:1" has child "ABC:3", the result is 'ABC:1','ABC:3','ABC:2'.
    ''' </summary>
    Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String
        Dim strSelect As String
        Dim strOutID As String = String.Empty
        Dim drChildren As OleDbDataReader = Nothing
        Dim drChildren1 As OleDbDataReader = Nothing
        Dim CommandX As New OleDbCommand
        Dim FullInCTe As String

        FullInCTe = pSelectedAccID.Trim
        Dim build As New StringBuilder()

        Dim i As Integer = 1
        Dim ArrayAcIDlist As New ArrayList()

        ArrayAcIDlist.Add(FullInCTe)
        Try
            ' Reads the direct children of the first list entry and, for each child, its own
            ' children, so two levels below the starting ID are collected.
            Do While (ArrayAcIDlist.Count >= i)
                strSelect = "SELECT ProjectID from Project WHERE ParentProjectID = '" & Replace(ArrayAcIDlist(i - 1).ToString, "'", "''") & "';"
                CommandX.CommandText = strSelect
                CommandX = New OleDbCommand(strSelect, CType(Session("cnGlobal"), OleDbConnection))
                drChildren = CommandX.ExecuteReader()

                Do While drChildren.Read()
                    ArrayAcIDlist.Add(drChildren("ProjectID"))

                    build.Append("'" & Replace(drChildren("ProjectID").ToString, "'", "''") & "',")
                    strSelect = " SELECT ProjectID from Project WHERE ParentProjectID = '" & Replace(drChildren("ProjectID").ToString, "'", "''") & "';"
                    CommandX.CommandText = strSelect
                    CommandX = New OleDbCommand(strSelect, CType(Session("cnGlobal"), OleDbConnection))
                    drChildren1 = CommandX.ExecuteReader()
                    If drChildren1.HasRows Then
                        Do While drChildren1.Read()
                            ArrayAcIDlist.Add(drChildren1("ProjectID"))

                            build.Append("'" & Replace(drChildren1("ProjectID").ToString, "'", "''") & "',")
                        Loop
                    End If
                    drChildren1.Close()
                Loop
                ' The list is cleared and i reset to 1, so the Do condition fails and the outer
                ' loop ends after its first pass.
                i = 1
                drChildren.Close()
                ArrayAcIDlist.Clear()
            Loop

            If build.Length <> 0 Then
                ' Drops the trailing comma left by the last append.
                build = build.Remove(build.Length - 1, 1)
            End If
            strOutID = build.ToString()
            Return strOutID
        Catch ex As Exception
            ' Errors are rethrown to the caller after the Finally block closes any open readers.
            Throw
        Finally
            If Not drChildren Is Nothing Then
                If Not drChildren.IsClosed Then drChildren.Close()
            End If
            If Not drChildren1 Is Nothing Then
                If Not drChildren1.IsClosed Then drChildren1.Close()
            End If
            CommandX = Nothing
        End Try
   
    End Function

End Class
