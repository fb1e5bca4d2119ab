Imports System.Data.SqlClient
Imports System.Data.OleDb


Partial Public Class Wbfrm_Find
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Holds the database table name mapped from the display name chosen in lb_DataTables, so "Time
    ''' Entry" becomes "TimeEntry". As a page field it lasts for one request only, and fp_FillCombo
    ''' and fp_FindValues each set it again before they use it.
    ''' </summary>
    Dim fs_Table As String = String.Empty 'This is the main table to use
    ''' <summary>
    ''' Schema-only table filled from a WHERE 1=2 query by ff_FilterAll and ff_MakeSQLCompatible.
    ''' Each call replaces it, so its columns describe whichever table was looked up last.
    ''' </summary>
    Dim dtCmbFields As DataTable
    ''' <summary>
    ''' Display name of the selected table. It is copied from TextBox1 before the Select Case blocks
    ''' compare it with names such as "Time Entry" and "Expense Log".
    ''' </summary>
    Dim getTable As String = String.Empty
    Dim dAdapter As OleDbDataAdapter
    Dim lArrayCombo() As String


    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
#End Region

    ''' <summary>
    ''' Runs before the control events on each request. The gate checks here therefore stop any
    ''' search handler from running when the session has expired or the user lacks find rights.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        ' A False permission flag ends the response with a message, so none of the first-load
        ' setup or search code below runs for that user.
        If Session("MainSecurity_Find") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>You don't have Websuite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If
        ' On the first request only, security flags, client script hooks, the column list and
        ' widths are set up. fp_FillCombo gets whatever TextBox1 holds at this point; if that text
        ' matches no table name, ddl_values keeps its markup items.
        If Page.IsPostBack = False Then
            fp_getUserSecurity()
            fp_ControlAttributes()
            fp_FillCombo(TextBox1.Text)
            fp_ControlStyles()
            Response.Write("<script language=javascript>window.resizeTo(640,450);</script>")
        End If
        ' Copies the selected table name into TextBox1 on every request, postbacks included.
        ' fp_FindValues reads TextBox1 rather than the list, so this keeps it in step before a
        ' search button fires later in the same request.
        TextBox1.Text = lb_DataTables.SelectedItem.Text

    End Sub

    ''' <summary>
    ''' Rebinds the column list when the user picks another table. The assignments mirror Page_Load
    ''' so that getTable and TextBox1 agree.
    ''' </summary>
    Private Sub lb_datatables_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_DataTables.SelectedIndexChanged
        TextBox1.Text = lb_DataTables.SelectedItem.Text
        getTable = TextBox1.Text
        fp_FillCombo(getTable)
    End Sub

    ''' <summary>
    ''' Maps a display name to its table and binds that table's column names to ddl_values for
    ''' single-column searches. These names must match the captions ff_MakeSQLCompatible reads from
    ''' its schema query, because it compares them without regard to case to build the criterion. A
    ''' name that matches no Case binds nothing and leaves the list as it was.
    ''' </summary>
    Private Sub fp_FillCombo(ByVal getTable As String)
        fs_Table = getTable
        Dim lArrayCombo() As String
        Select Case getTable

            Case "Activity"
                fs_Table = "Activity"
                ' In VB the bound is the upper index, so New String(3) holds four names at indexes
                ' 0 to 3, and New String(9) below holds ten.
                lArrayCombo = New String(3) {}
                lArrayCombo(0) = "ActivityID"
                lArrayCombo(1) = "ActivityDescription"
                lArrayCombo(2) = "AC_CostRate"
                lArrayCombo(3) = "AC_BillRate"
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
            Case "Expense"
                fs_Table = "Expense"
                lArrayCombo = New String(3) {}
                lArrayCombo(0) = "ExpID"
                lArrayCombo(1) = "ExpDescription"
                lArrayCombo(2) = "ExpCost"
                lArrayCombo(3) = "ExpMarkup"
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
            Case "Client"
                fs_Table = "Client"
                lArrayCombo = New String(9) {}
                lArrayCombo(0) = "ClientID"
                lArrayCombo(1) = "ClientCompany"
                lArrayCombo(2) = "ClientFName"
                lArrayCombo(3) = "ClientLName"
                lArrayCombo(4) = "ClientMainPhone"
                lArrayCombo(5) = "ClientMainFax"
                lArrayCombo(6) = "ClientEmail"
                lArrayCombo(7) = "ClientStreet"
                lArrayCombo(8) = "ClientCity"
                lArrayCombo(9) = "ClientZip"
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
            Case "Project"
                fs_Table = "Project"
                lArrayCombo = New String(9) {}
                lArrayCombo(0) = "ProjectID"
                lArrayCombo(1) = "ProjectName"
                lArrayCombo(2) = "ProjectStreet"
                lArrayCombo(3) = "ProjectCity"
                lArrayCombo(4) = "ProjectState"
                lArrayCombo(5) = "ProjectZip"
                lArrayCombo(6) = "ClientID"
                lArrayCombo(7) = "EmployeeID"
                lArrayCombo(8) = "FSID"
                lArrayCombo(9) = "ProjectConAmt"
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
            ' The display name contains a space, but the table name and the lookup key used later
            ' are "TimeEntry". "Expense Log" and "ExpenseLog" below split the same way.
            Case "Time Entry"
                fs_Table = "TimeEntry"
                lArrayCombo = New String(9) {}
                lArrayCombo(0) = "TEDate"
                lArrayCombo(1) = "EmployeeID"
                lArrayCombo(2) = "ProjectID"
                lArrayCombo(3) = "ActivityID"
                lArrayCombo(4) = "TEHours"
                lArrayCombo(5) = "aHours"
                lArrayCombo(6) = "TECostRate"
                lArrayCombo(7) = "TEBillRate"
                lArrayCombo(8) = "TEDescription"
                lArrayCombo(9) = "ProjectName"
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
            Case "Expense Log"
                fs_Table = "ExpenseLog"
                lArrayCombo = New String(7) {}
                lArrayCombo(0) = "ELDate"
                lArrayCombo(1) = "ExpID"
                lArrayCombo(2) = "EmployeeID"
                lArrayCombo(3) = "ProjectID"
                lArrayCombo(4) = "ELUnits"
                lArrayCombo(5) = "ELChgAmt"
                lArrayCombo(6) = "ELCost"
                lArrayCombo(7) = "ELDescription"
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
        End Select
    End Sub

    ''' <summary>
    ''' Turns up to five keyword rows into a WHERE clause and passes the query to the results page
    ''' through session. Each ticked row adds one parenthesised piece: either a test on the column
    ''' picked in ddl_values or, with chk_optall ticked, an OR across many columns. chk1 to chk4
    ''' join later rows with AND or OR. Nothing runs against the database here except the schema
    ''' lookups.
    ''' </summary>
    Private Sub fp_FindValues()
        Dim lb_FirstFilter As Boolean
        ' Always True, so each "Case lb_FirstFilter" arm below acts as "Case True": a ticked join
        ' box gives AND and an unticked one gives OR.
        lb_FirstFilter = True
        Dim ls_SQLTemp As String = String.Empty 'Shortened SQL statement
        Dim ls_Criteria As String = String.Empty 'Criteria Built'
        Dim ls_Piece As String = String.Empty 'Criteria Piece generated by method 'ff_MakeSQLCompatible'
        Dim fs_TableName As String = String.Empty 'Table name from case statement
        Dim ls_AdditionalClause As String = String.Empty 'Holds security text
        Dim ls_SortField As String = String.Empty 'Field used to sort datatable

        ' In SQL Server and Access LIKE patterns, "[" opens a character set, so it is removed from
        ' every keyword before the keywords go into patterns. The stripped text is also written
        ' back into the boxes the user sees.
        txt_keyword1.Text = txt_keyword1.Text.Replace("[", "")
        txt_keyword2.Text = txt_keyword2.Text.Replace("[", "")
        txt_keyword3.Text = txt_keyword3.Text.Replace("[", "")
        txt_keyword4.Text = txt_keyword4.Text.Replace("[", "")
        txt_keyword5.Text = txt_keyword5.Text.Replace("[", "")
        getTable = TextBox1.Text 'this is the name of the table 
        fs_Table = getTable
        ' Each table gets its own column list with display aliases, plus a sort field. The WHERE
        ' text is appended later, so these strings end at the FROM clause.
        Select Case getTable

            Case "Activity"
                fs_Table = "Activity"
                ls_SQLTemp = "SELECT ActivityID as ID, ActivityDescription as Description, AC_CostRate as CR,"
                ls_SQLTemp = ls_SQLTemp & "AC_BillRate as BR FROM Activity"
                ls_SortField = " ORDER BY ActivityID"
            Case "Expense"
                fs_Table = "Expense"
                ls_SQLTemp = "SELECT ExpID, ExpDescription as Description, "
                ls_SQLTemp = ls_SQLTemp & "ExpMarkup FROM Expense"
                ls_SortField = " ORDER BY ExpID"
            Case "Client"
                fs_Table = "Client"
                ls_SQLTemp = "SELECT ClientID as ID, ClientCompany as Company, ClientFName as First_Name, ClientLName as Last_Name, "
                ls_SQLTemp = ls_SQLTemp & "ClientMainPhone as Phone, ClientMainFax as Fax, ClientEmail as Email, "
                ls_SQLTemp = ls_SQLTemp & "ClientStreet as Street,ClientCity as City,"
                ls_SQLTemp = ls_SQLTemp & "ClientZip as Zip FROM Client"
                ls_SortField = " ORDER BY ClientID"
            Case "Project"
                fs_Table = "Project"
                ls_SQLTemp = "SELECT ProjectID as ID, ProjectName as Name, ProjectStreet as Street, ProjectCity as City, "
                ls_SQLTemp = ls_SQLTemp & "ProjectState as State, ProjectZip as Zip, ClientID, EmployeeID, "
                ls_SQLTemp = ls_SQLTemp & "FSID, ProjectConAmt as Contract_Amt "
                ls_SQLTemp = ls_SQLTemp & "FROM Project "
                ls_SortField = " ORDER BY ProjectID"
            Case "Time Entry"
                fs_Table = "TimeEntry"
                ls_SQLTemp = "SELECT TEDate, EmployeeID, ProjectID,"
                ls_SQLTemp = ls_SQLTemp & "ActivityID,TEHours as BHrs,aHours as AHrs, "
                ' The bill-rate column is projected only when the session flag for showing rates
                ' is on; otherwise the result grid never receives it.
                If Session("gi_TEShowBill_CostRates") = False Then
                    ls_SQLTemp = ls_SQLTemp & "TEDescription as Description, ProjectName FROM TimeEntry "
                Else
                    ls_SQLTemp = ls_SQLTemp & "TEBillRate as Bill_Rate,TEDescription as Description, ProjectName FROM TimeEntry "
                End If
                ls_SortField = " ORDER BY TEDate"
                If Session("gb_SecurityOn") = True Then
                    If Session("giTERUDNUrTEs") = False Then
                        ls_AdditionalClause = " AND (EmployeeID = '" & Session("gs_UserID") & "') "
                    End If
                End If
            Case "Expense Log"
                fs_Table = "ExpenseLog"
                ls_SQLTemp = "SELECT ELDate, ExpID, EmployeeID, ProjectID, ELUnits, "
                ls_SQLTemp = ls_SQLTemp & "ELChgAmt as Charge_Amt,ELDescription as Description FROM ExpenseLog"
                ls_SortField = " ORDER BY ELDate"
                ' Applies the same per-user limit to expense log rows, controlled by that table's
                ' own read-all flag.
                If Session("gb_SecurityOn") = True Then
                    If Session("giELReadAllEmpData") = False Then
                        ls_AdditionalClause = " AND (EmployeeID = '" & Session("gs_UserID") & "') "
                    End If
                End If

        End Select

        ' fs_TableName carries the mapped name, such as "TimeEntry", which is the key both
        ' criteria builders switch on. The display name would match none of their cases.
        fs_TableName = fs_Table
        ls_Criteria = ""
        ls_Piece = ""

        'For the first check box
        If ckb_1.Checked = True Then
            If ls_Criteria = "" Then
                ls_Criteria = " WHERE "
            End If
            ls_Piece = Trim(txt_keyword1.Text) & ""
            ' With chk_optall ticked, the keyword is tested against many columns of the table
            ' joined by OR, and the column chosen in ddl_values is ignored.
            If chk_optall.Items(0).Selected = True Then
                ls_Piece = ff_FilterAll(fs_TableName, Trim(txt_keyword1.Text), Trim(cmbMatch1.SelectedItem.Text))
            Else
                ' The trailing space stays in the field name passed on. ff_MakeSQLCompatible trims
                ' it before matching, and the non-SQL branch keeps it in front of the operator.
                ls_Piece = Trim(ddl_values.SelectedItem.Text) & " "
                ' The "SQL" provider goes through ff_MakeSQLCompatible, which can cast decimal
                ' columns or compare them as numbers; other providers get a direct text
                ' comparison. All three match types call the same function, which branches on the
                ' match type it receives.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch1.SelectedItem.Text
                            Case "Any Part of Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                            Case "Whole Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                            Case "Start of Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch1.SelectedItem.Text
                            Case "Any Part of Field"
                                ' Quotes in the keyword are doubled so the value stays one
                                ' literal. For example, ClientCity with keyword O'Hare and "Any
                                ' Part of Field" gives "ClientCity  LIKE '%O''Hare%'".
                                ls_Piece = ls_Piece & " LIKE '%" & Replace(txt_keyword1.Text, "'", "''") & "%'"
                            Case "Whole Field"
                                ls_Piece = ls_Piece & " = '" & Replace(txt_keyword1.Text, "'", "''") & "'"
                            Case "Start of Field"
                                ls_Piece = ls_Piece & " LIKE '" & Replace(txt_keyword1.Text, "'", "''") & "%'"
                        End Select
                End Select
            End If
            ' Each piece is wrapped in parentheses so an OR list from ff_FilterAll cannot mix with
            ' the AND or OR that joins the rows.
            ls_Criteria = ls_Criteria & "(" & ls_Piece & ")"
        End If

        'for the 2nd check box
        If ckb_2.Checked = True Then
            ' If row 1 was not ticked, this row opens the clause and takes no joiner. Whichever
            ' row is ticked first always starts the WHERE.
            If ls_Criteria = "" Then
                ls_Criteria = " WHERE "
            Else
                ' chk1 sets how row 2 joins the text before it: ticked means AND, unticked means
                ' OR. Joins run left to right with no extra grouping, so SQL's rule that AND binds
                ' tighter than OR applies to the combined text.
                Select Case chk1.Items(0).Selected
                    Case False
                        ls_Criteria = ls_Criteria & " OR "
                    Case lb_FirstFilter
                        ls_Criteria = ls_Criteria & " AND "
                End Select
            End If
            If chk_optall.Items(0).Selected = True Then
                ls_Piece = ff_FilterAll(fs_TableName, Trim(txt_keyword2.Text), Trim(cmbMatch2.SelectedItem.Text))
            Else
                ls_Piece = Trim(ddl_values.SelectedItem.Text) & " "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch2.SelectedItem.Text
                            Case "Any Part of Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                            Case "Whole Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                            Case "Start of Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch2.SelectedItem.Text
                            Case "Any Part of Field"
                                ls_Piece = ls_Piece & " LIKE '%" & Replace(txt_keyword2.Text, "'", "''") & "%'"
                            Case "Whole Field"
                                ls_Piece = ls_Piece & " = '" & Replace(txt_keyword2.Text, "'", "''") & "'"
                            Case "Start of Field"
                                ls_Piece = ls_Piece & " LIKE '" & Replace(txt_keyword2.Text, "'", "''") & "%'"
                        End Select
                End Select

            End If
            ls_Criteria = ls_Criteria & "(" & ls_Piece & ")"
        End If
        'for the 3rd check box
        If ckb_3.Checked = True Then
            If ls_Criteria = "" Then
                ls_Criteria = " WHERE "
            Else
                Select Case chk2.Items(0).Selected
                    Case False
                        ls_Criteria = ls_Criteria & " OR "
                    Case lb_FirstFilter
                        ls_Criteria = ls_Criteria & " AND "
                End Select
            End If
            If chk_optall.Items(0).Selected = True Then
                ls_Piece = ff_FilterAll(fs_TableName, Trim(txt_keyword3.Text), Trim(cmbMatch3.SelectedItem.Text))
            Else
                ls_Piece = Trim(ddl_values.SelectedItem.Text) & " "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch3.SelectedItem.Text
                            Case "Any Part of Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                            Case "Whole Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                            Case "Start of Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch3.SelectedItem.Text
                            Case "Any Part of Field"
                                ls_Piece = ls_Piece & " LIKE '%" & Replace(txt_keyword3.Text, "'", "''") & "%'"
                            Case "Whole Field"
                                ls_Piece = ls_Piece & " = '" & Replace(txt_keyword3.Text, "'", "''") & "'"
                            Case "Start of Field"
                                ls_Piece = ls_Piece & " LIKE '" & Replace(txt_keyword3.Text, "'", "''") & "%'"
                        End Select
                End Select

            End If
            ls_Criteria = ls_Criteria & "(" & ls_Piece & ")"
        End If

        'for the 4th check box
        If ckb_4.Checked = True Then
            If ls_Criteria = "" Then
                ls_Criteria = " WHERE "
            Else
                Select Case chk3.Items(0).Selected
                    Case False
                        ls_Criteria = ls_Criteria & " OR "
                    Case lb_FirstFilter
                        ls_Criteria = ls_Criteria & " AND "
                End Select
            End If
            If chk_optall.Items(0).Selected = True Then
                ls_Piece = ff_FilterAll(fs_TableName, Trim(txt_keyword4.Text), Trim(cmbMatch4.SelectedItem.Text))
            Else
                ls_Piece = Trim(ddl_values.SelectedItem.Text) & " "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch4.SelectedItem.Text
                            Case "Any Part of Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                            Case "Whole Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                            Case "Start of Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch4.SelectedItem.Text
                            Case "Any Part of Field"
                                ls_Piece = ls_Piece & " LIKE '%" & Replace(txt_keyword4.Text, "'", "''") & "%'"
                            Case "Whole Field"
                                ls_Piece = ls_Piece & " = '" & Replace(txt_keyword4.Text, "'", "''") & "'"
                            Case "Start of Field"
                                ls_Piece = ls_Piece & " LIKE '" & Replace(txt_keyword4.Text, "'", "''") & "%'"
                        End Select
                End Select

            End If
            ls_Criteria = ls_Criteria & "(" & ls_Piece & ")"
        End If

        'for the 5th check box
        If ckb_5.Checked = True Then
            If ls_Criteria = "" Then
                ls_Criteria = " WHERE "
            Else
                Select Case chk4.Items(0).Selected
                    Case False
                        ls_Criteria = ls_Criteria & " OR "
                    Case lb_FirstFilter
                        ls_Criteria = ls_Criteria & " AND "
                End Select
            End If
            If chk_optall.Items(0).Selected = True Then
                ls_Piece = ff_FilterAll(fs_TableName, Trim(txt_keyword5.Text), Trim(cmbMatch5.SelectedItem.Text))
            Else
                ls_Piece = Trim(ddl_values.SelectedItem.Text) & " "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch5.SelectedItem.Text
                            Case "Any Part of Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                            Case "Whole Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                            Case "Start of Field"
                                ls_Piece = ff_MakeSQLCompatible(fs_TableName, ls_Piece, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch5.SelectedItem.Text
                            Case "Any Part of Field"
                                ls_Piece = ls_Piece & " LIKE '%" & Replace(txt_keyword5.Text, "'", "''") & "%'"
                            Case "Whole Field"
                                ls_Piece = ls_Piece & " = '" & Replace(txt_keyword5.Text, "'", "''") & "'"
                            Case "Start of Field"
                                ls_Piece = ls_Piece & " LIKE '" & Replace(txt_keyword5.Text, "'", "''") & "%'"
                        End Select
                End Select
            End If
            ls_Criteria = ls_Criteria & "(" & ls_Piece & ")"
        End If


        ' If no row is ticked, the page stays and shows a prompt. No session values change, so the
        ' results page keeps any earlier query.
        If ls_Criteria = "" Then
            lblStatus1.Text = "Please select filters to search the data."
        Else
            ' Mid from position 8 drops the seven-character " WHERE ", so the whole criteria can
            ' be wrapped once more before the security clause and sort. For example, " WHERE (A)
            ' OR (B)" becomes " WHERE ((A) OR (B)) AND (EmployeeID = 'u1')  ORDER BY TEDate", so
            ' the user limit applies to every OR branch.
            ls_Criteria = " WHERE (" & Mid(ls_Criteria, 8) & ")" & ls_AdditionalClause & ls_SortField
            ' The SELECT text and the WHERE-plus-ORDER text are stored under separate keys for the
            ' results page to read.
            Session("sSQl") = ls_SQLTemp
            Session("ls_criteria") = ls_Criteria
            ' Response.Redirect ends the current response by default, so nothing after it runs on
            ' this request.
            Response.Redirect("Wbfrm_result.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Builds an OR list that compares one keyword with many columns of a table. Column names and
    ''' types come from a WHERE 1=2 query on the session connection, which returns the schema
    ''' without rows. tablewanted must be the mapped name such as "TimeEntry". The cost columns of
    ''' Activity, Expense and ExpenseLog are not listed here, so they are never searched in this
    ''' mode.
    ''' </summary>
    Private Function ff_FilterAll(ByVal tablewanted As String, ByVal ValToFind As String, ByVal matchtype As String) As String
        Dim FieldName As String = String.Empty
        Dim TempName As String = String.Empty
        Dim lSQLStr As String = String.Empty
        Dim lFFStr As String = ""
        ' Quotes are doubled once here, which covers every comparison below, since each one places
        ' ValToFind between single quotes.
        ValToFind = Replace(ValToFind, "'", "''")
        Select Case tablewanted
            Case "Activity"
                lSQLStr = "SELECT ActivityID, ActivityDescription, "
                lSQLStr = lSQLStr & "AC_BillRate FROM Activity WHERE 1=2;"
            Case "Expense"
                lSQLStr = "SELECT ExpID, ExpDescription, "
                lSQLStr = lSQLStr & "ExpMarkup FROM Expense WHERE 1=2;"
            Case "Client"
                lSQLStr = "SELECT ClientID, ClientCompany, ClientFName, ClientLName, "
                lSQLStr = lSQLStr & "ClientMainPhone, ClientMainFax, ClientEmail, "
                lSQLStr = lSQLStr & "ClientStreet,ClientCity,"
                lSQLStr = lSQLStr & "ClientZip FROM Client WHERE 1=2;"
            Case "ExpenseLog"
                lSQLStr = "SELECT ELDate, ExpID, EmployeeID, ProjectID, ELUnits, "
                lSQLStr = lSQLStr & "ELChgAmt,ELDescription FROM ExpenseLog WHERE 1=2;"
            Case "Project"
                lSQLStr = "SELECT Project.ProjectID, Project.ProjectName, Project.ProjectStreet, Project.ProjectCity, "
                lSQLStr = lSQLStr & "Project.ProjectState, Project.ProjectZip, Project.ClientID, Project.EmployeeID, "
                lSQLStr = lSQLStr & "Project.FSID, Project.ProjectConAmt FROM Project WHERE 1=2;"
            Case "TimeEntry"
                lSQLStr = "SELECT TimeEntry.TEDate, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ActivityID,TimeEntry.TEHours, "
                lSQLStr = lSQLStr & "TimeEntry.aHours, TimeEntry.TECostRate,TimeEntry.TEBillRate, TimeEntry.TEDescription, TimeEntry.ProjectName "
                lSQLStr = lSQLStr & "FROM TimeEntry WHERE 1=2; "
        End Select
        Dim dAdapter As New OleDbDataAdapter(lSQLStr, CType(Session("cnGlobal"), OleDbConnection))
        dtCmbFields = Nothing
        dtCmbFields = New DataTable("Fields")

        ' Filling from a WHERE 1=2 query reads only column definitions, leaving the DataTable with
        ' typed columns and zero rows.
        dAdapter.Fill(dtCmbFields)
        Dim ColumnsCount As Integer
        ColumnsCount = dtCmbFields.Columns.Count


        FieldName = ""
        For intFor As Integer = 0 To ColumnsCount - 1
            Dim FoundDataType As System.Type

            ' For Project and Client, only text and date columns are searched, plus TimeSpan on
            ' SQL. Any other type is skipped with Continue For, so numeric columns such as
            ' ProjectConAmt never appear in the list for these tables.
            If UCase(tablewanted) = "PROJECT" Or UCase(tablewanted) = "CLIENT" Then
                FoundDataType = dtCmbFields.Columns(intFor).DataType
                Select Case CStr(Session("gs_DataProvider")).ToUpper
                    Case "SQL"
                        Select Case FoundDataType
                            Case System.Type.GetType("System.TimeSpan"), System.Type.GetType("System.String"), System.Type.GetType("System.DateTime")
                            Case Else
                                Continue For
                        End Select
                    Case Else
                        Select Case FoundDataType
                            Case System.Type.GetType("System.DateTime"), System.Type.GetType("System.String")
                            Case Else
                                Continue For
                        End Select
                End Select
            End If

            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    ' On SQL, for these four tables, a Decimal column is cast to char(20) so LIKE
                    ' can match its digits as text. For example, AC_BillRate with "Start of Field"
                    ' and keyword 7 gives "CONVERT(char(20),[AC_BillRate]) LIKE '7%'". Continue
                    ' For then skips the plain comparison for that column.
                    If UCase(tablewanted) = "TIMEENTRY" Or UCase(tablewanted) = "EXPENSELOG" Or UCase(tablewanted) = "ACTIVITY" Or UCase(tablewanted) = "EXPENSE" Then
                        FoundDataType = dtCmbFields.Columns(intFor).DataType
                        Select Case FoundDataType
                            Case System.Type.GetType("System.Decimal")
                                If FieldName <> "" Then FieldName = FieldName & " OR "
                                TempName = dtCmbFields.Columns(intFor).Caption
                                TempName = "CONVERT(char(20),[" & Trim(TempName) & "])"
                                Select Case matchtype
                                    Case "Any Part of Field"
                                        TempName = TempName & " LIKE '%" & ValToFind & "%'"
                                    Case "Whole Field"
                                        TempName = TempName & " = '" & ValToFind & "'"
                                    Case "Start of Field"
                                        TempName = TempName & " LIKE '" & ValToFind & "%'"
                                End Select

                                FieldName = FieldName & TempName
                                ' Pieces stop being added once the string passes 1149 characters.
                                ' The last piece is kept whole, so the result can run past that
                                ' length by one piece.
                                If Len(FieldName) > 1149 Then Exit For
                                Continue For
                        End Select
                    End If
                Case Else
            End Select

            ' Every column that reaches this point, of any type, gets a text comparison on its
            ' caption, which is the column name when no caption was set. "Whole Field" here uses
            ' LIKE with no added wildcard, so it matches as equality unless the value itself holds
            ' wildcard characters.
            If FieldName <> "" Then FieldName = FieldName & " OR "
            TempName = dtCmbFields.Columns(intFor).Caption
            TempName = Trim(TempName) & " "
            Select Case matchtype
                Case "Any Part of Field"
                    TempName = TempName & " LIKE '%" & ValToFind & "%'"
                Case "Whole Field"
                    TempName = TempName & " LIKE '" & ValToFind & "'"
                Case "Start of Field"
                    TempName = TempName & " LIKE '" & ValToFind & "%'"
            End Select

            FieldName = FieldName & TempName
            ' Applies the same length cap as the decimal branch above.
            If Len(FieldName) > 1149 Then Exit For
        Next

        lFFStr = FieldName
        Return lFFStr

    End Function


    ''' <summary>
    ''' Builds the criterion for the single column chosen in ddl_values; fp_FindValues calls it only
    ''' for the "SQL" provider. It reads the table's schema with a WHERE 1=2 query, finds the column
    ''' whose caption equals FieldName ignoring case and spaces, and picks the comparison from that
    ''' column's data type. If no caption matches, it returns an empty string.
    ''' </summary>
    Private Function ff_MakeSQLCompatible(ByVal tablewanted As String, ByVal FieldName As String, ByVal ValToFind As String, ByVal matchtype As String) As String
        Dim FoundField As String = String.Empty
        Dim TempName As String = String.Empty
        Dim FoundDataType As System.Type
        Dim lSQLQuery As String = String.Empty
        Dim lFFStr As String = ""
        ' Quotes are doubled before any branch, so the numeric path below receives the same text
        ' as the quoted paths.
        ValToFind = Replace(ValToFind, "'", "''")
        Select Case tablewanted
            Case "Activity"
                lSQLQuery = "SELECT ActivityID, ActivityDescription, "
                lSQLQuery = lSQLQuery & "AC_CostRate, AC_BillRate FROM Activity WHERE 1=2;"
            Case "Expense"
                lSQLQuery = "SELECT ExpID, ExpDescription, "
                lSQLQuery = lSQLQuery & "ExpCost, ExpMarkup FROM Expense WHERE 1=2;"
            Case "Client"
                lSQLQuery = "SELECT ClientID, ClientCompany, ClientFName, ClientLName, "
                lSQLQuery = lSQLQuery & "ClientMainPhone, ClientMainFax, ClientEmail, "
                lSQLQuery = lSQLQuery & "ClientStreet,ClientCity,"
                lSQLQuery = lSQLQuery & "ClientZip FROM Client WHERE 1=2;"
            Case "ExpenseLog"
                lSQLQuery = "SELECT ELDate, ExpID, EmployeeID, ProjectID, ELUnits, "
                lSQLQuery = lSQLQuery & "ELChgAmt,ELCost,ELDescription FROM ExpenseLog WHERE 1=2;"
            Case "Project"
                lSQLQuery = "SELECT Project.ProjectID, Project.ProjectName, Project.ProjectStreet, Project.ProjectCity, "
                lSQLQuery = lSQLQuery & "Project.ProjectState, Project.ProjectZip, Project.ClientID, Project.EmployeeID, "
                lSQLQuery = lSQLQuery & "Project.FSID, Project.ProjectConAmt FROM Project WHERE 1=2;"
            Case "TimeEntry"
                lSQLQuery = "SELECT TimeEntry.TEDate, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ActivityID,TimeEntry.TEHours, "
                lSQLQuery = lSQLQuery & "TimeEntry.aHours, TimeEntry.TECostRate,TimeEntry.TEBillRate, TimeEntry.TEDescription, TimeEntry.ProjectName "
                lSQLQuery = lSQLQuery & "FROM TimeEntry WHERE 1=2; "
        End Select
        Dim dAdapterMake As New OleDbDataAdapter(lSQLQuery, CType(Session("cnGlobal"), OleDbConnection))
        dtCmbFields = Nothing
        dtCmbFields = New DataTable("Fields")
        dAdapterMake.Fill(dtCmbFields)

        Dim ColumnsCount As Integer
        ColumnsCount = dtCmbFields.Columns.Count
        FoundField = ""
        Dim gridLookup As String = String.Empty
        Dim gridUserID As String = String.Empty
        For intFor As Integer = 0 To ColumnsCount - 1
            ' FieldName arrives with a trailing space from fp_FindValues. It is trimmed and
            ' upper-cased before being compared with the upper-cased schema caption.
            If UCase(dtCmbFields.Columns(intFor).Caption) = Trim(UCase(FieldName)) Then

                ' For Project and Client, a text, date or TimeSpan column falls through to the
                ' plain comparison on SQL. On other providers, any other type is skipped, which
                ' produces no criterion.
                If UCase(tablewanted) = "PROJECT" Or UCase(tablewanted) = "CLIENT" Then
                    FoundDataType = dtCmbFields.Columns(intFor).DataType
                    Select Case CStr(Session("gs_DataProvider")).ToUpper
                        Case "SQL"
                            Select Case FoundDataType
                                Case System.Type.GetType("System.TimeSpan"), System.Type.GetType("System.String"), System.Type.GetType("System.DateTime")
                                Case Else
                                    ' A numeric field goes on to the SQL numeric criterion below.
                            End Select
                        Case Else
                            Select Case FoundDataType
                                Case System.Type.GetType("System.DateTime"), System.Type.GetType("System.String")
                                Case Else
                                    Continue For
                            End Select
                    End Select

                End If
                Select Case CStr(Session("gs_DataProvider")).ToUpper
                    Case "SQL"
                        ' On SQL, a Decimal column in any listed table takes this branch. "Any
                        ' Part" and "Start of Field" cast it to char(20) for LIKE. "Whole Field"
                        ' compares numerically when the keyword is numeric and compares the cast
                        ' text otherwise: AC_BillRate with "75" gives "AC_BillRate = 75", while
                        ' "7a" gives "CONVERT(char(20),[AC_BillRate]) = '7a'".
                        If UCase(tablewanted) = "TIMEENTRY" Or UCase(tablewanted) = "EXPENSELOG" Or UCase(tablewanted) = "ACTIVITY" Or UCase(tablewanted) = "EXPENSE" Or UCase(tablewanted) = "PROJECT" Or UCase(tablewanted) = "CLIENT" Then
                            FoundDataType = dtCmbFields.Columns(intFor).DataType
                            Select Case FoundDataType
                                Case System.Type.GetType("System.Decimal")
                                    If FoundField <> "" Then FoundField = FoundField & " OR "
                                    TempName = dtCmbFields.Columns(intFor).Caption
                                    Select Case matchtype
                                        Case "Any Part of Field"
                                            TempName = "CONVERT(char(20),[" & Trim(TempName) & "])"
                                            TempName = TempName & " LIKE '%" & ValToFind & "%'"
                                        Case "Whole Field"
                                            If FoundDataType Is System.Type.GetType("System.Decimal") And IsNumeric(ValToFind) Then
                                                TempName = TempName & " = " & ValToFind & ""
                                            Else
                                                TempName = "CONVERT(char(20),[" & Trim(TempName) & "])"
                                                TempName = TempName & " = '" & ValToFind & "'"
                                            End If
                                        Case "Start of Field"
                                            TempName = "CONVERT(char(20),[" & Trim(TempName) & "])"
                                            TempName = TempName & " LIKE '" & ValToFind & "%'"
                                    End Select

                                    FoundField = FoundField & TempName
                                    If Len(FoundField) > 1149 Then Exit For
                                    ' Skips the generic comparison, so a decimal column gets only
                                    ' the criterion built above.
                                    Continue For
                            End Select
                        End If
                    Case Else
                End Select
                ' Non-decimal columns get a quoted comparison. Unlike ff_FilterAll, "Whole Field"
                ' here uses "=" rather than LIKE, so wildcard characters in the keyword are taken
                ' literally.
                If FoundField <> "" Then FoundField = FoundField & " OR "
                TempName = dtCmbFields.Columns(intFor).Caption
                TempName = Trim(TempName) & " "
                Select Case matchtype
                    Case "Any Part of Field"
                        TempName = TempName & " LIKE '%" & ValToFind & "%'"
                    Case "Whole Field"

                        If FoundDataType Is System.Type.GetType("System.Decimal") And IsNumeric(ValToFind) Then
                            TempName = TempName & " = " & ValToFind & ""
                        Else
                            TempName = TempName & " = '" & ValToFind & "'"
                        End If
                    Case "Start of Field"
                        TempName = TempName & " LIKE '" & ValToFind & "%'"
                End Select

                FoundField = FoundField & TempName
                If Len(FoundField) > 1149 Then Exit For

            End If
        Next
        lFFStr = FoundField
        Return lFFStr

    End Function

    ''' <summary>
    ''' The text clear button and the image clear button share fp_clearValues.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        fp_clearValues()
    End Sub

    ''' <summary>
    ''' The text find button and the image find button both run the same search.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        fp_FindValues()

    End Sub
    ''' <summary>
    ''' Resets the five keyword rows: text, match type and tick box. The table list, column list,
    ''' chk_optall and the join boxes chk1 to chk4 keep their current state.
    ''' </summary>
    Private Sub fp_clearValues()
        txt_keyword1.Text = ""
        txt_keyword2.Text = ""
        txt_keyword3.Text = ""
        txt_keyword4.Text = ""
        txt_keyword5.Text = ""
        cmbMatch1.ClearSelection()
        cmbMatch2.ClearSelection()
        cmbMatch3.ClearSelection()
        cmbMatch4.ClearSelection()
        cmbMatch5.ClearSelection()
        ckb_1.Checked = False
        ckb_2.Checked = False
        ckb_3.Checked = False
        ckb_4.Checked = False
        ckb_5.Checked = False

    End Sub

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        fp_FindValues()
    End Sub

    Private Sub cmdClear2_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClear2.Click
        fp_clearValues()
    End Sub

    ''' <summary>
    ''' Attaches client-side handlers by name, so the page's script must define DisplayHelp,
    ''' CloseMe, CheckMe, CheckMe_ddl and the button hover functions. Attributes on web controls are
    ''' kept in view state, which is why this runs only on the first request.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("href", "javascript:DisplayHelp('/utilities/find.htm',true)")
        cmdClose.Attributes.Add("onclick", "javascript:CloseMe()")
        txt_keyword1.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword2.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword3.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword4.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword5.Attributes.Add("onblur", "javascript:CheckMe()")
        ddl_values.Attributes.Add("onchange", "javascript:CheckMe_ddl()")
        ' The hover handlers swap the image buttons between their plain and glowing pictures.
        cmdClear2.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/clearglow.gif')")
        cmdClear2.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/clear.gif')")
        cmdFind.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/findglow.gif')")
        cmdFind.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/Find.gif')")
    End Sub

    ''' <summary>
    ''' Widths are set once on first load. Like the attributes, control styles are kept in view
    ''' state across postbacks.
    ''' </summary>
    Private Sub fp_ControlStyles()
        lb_DataTables.Style.Add("width", "144px")
        txt_keyword1.Style.Add("width", "175px")
        txt_keyword2.Style.Add("width", "148px")
        txt_keyword3.Style.Add("width", "148px")
        txt_keyword4.Style.Add("width", "148px")
        txt_keyword5.Style.Add("width", "148px")

        cmbMatch1.Style.Add("width", "142px")
        cmbMatch2.Style.Add("width", "142px")
        cmbMatch3.Style.Add("width", "142px")
        cmbMatch4.Style.Add("width", "142px")
        cmbMatch5.Style.Add("width", "142px")
        ddl_values.Style.Add("width", "142px")
    End Sub

    ''' <summary>
    ''' Runs on every request, unlike the first-load hookups. It limits key presses in the first
    ''' keyword box only, through the client-side AlphaNumericOnly function.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        txt_keyword1.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
    End Sub

    ''' <summary>
    ''' Sets one ViewState flag per findable area from the user's stored permission string. Every
    ''' flag starts True and turns False only when security is on, the user is not SUPERVISOR, and
    ''' the matching slot reads 0.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim Indx As Int16
        Dim Pass As Int16
        ' Fifteen slots, indexes 0 to 14, in the same order as the flags below. Slot 14 is filled,
        ' but no flag reads it.
        Dim UseFndAp(14) As Byte

        ViewState("giFind_AllowActivity") = True
        ViewState("giFind_AllowBudget") = True
        ViewState("giFind_AllowClient") = True
        ViewState("giFind_AllowClientContact") = True
        ViewState("giFind_AllowEmployee") = True
        ViewState("giFind_AllowExpense") = True
        ViewState("giFind_AllowExpenseLog") = True
        ViewState("giFind_AllowFS") = True
        ViewState("giFind_AllowPayment") = True
        ViewState("giFind_AllowProject") = True
        ViewState("giFind_AllowTimeEntry") = True
        ViewState("giFind_AllowTransaction") = True
        ViewState("giFind_AllowEstimate") = True
        ViewState("giFind_AllowVendor") = True

        'Initialize the user permissions array to all active.
        For Indx = 0 To 14
            ' The string "1" converts to the byte 1, so every slot starts active.
            UseFndAp(Indx) = "1"
        Next
        Dim lsCurrentUserPermissions As String
        'Now read actual permissions and store in array.
        'Each 0=inactive, 1=active from above order.

        lsCurrentUserPermissions = GeneralProcedures.gf_GetSecuritySettings(27, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDbConnection), True)
        ' An empty entry shows up as "||". Replace works on non-overlapping matches, so one pass
        ' turns "1|||0" into "1|1||0" and a second pass gives "1|1|1|0". Repeating the call fills
        ' longer runs of empty entries with 1.
        lsCurrentUserPermissions = lsCurrentUserPermissions.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        Pass = 0
        ' Step 2 reads every other character, so "1|0|1" yields 1, 0 and 1 from indexes 0, 2 and
        ' 4. This lines up only when each value is one character and separators are single.
        For Indx = 0 To Len(Trim(lsCurrentUserPermissions)) - 1 Step 2
            ' A non-digit character makes CByte throw, and the slot keeps its default 1. Entries
            ' past the fifteenth throw on the array index and are likewise ignored.
            Try
                UseFndAp(Pass) = CByte(lsCurrentUserPermissions.Substring(Indx, 1))
            Catch
                'Just don't populate as there was an error.'
            End Try
            ' Pass advances even after a failed read, so later values still land in their own
            ' slots.
            Pass = Pass + 1
        Next
        'Now load array with permission settings.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' The ToUpper comparison makes the supervisor exemption case-insensitive, and an
            ' exempt user keeps every flag True whatever the string says.
            If UseFndAp(0) = 0 Then
                ViewState("giFind_AllowActivity") = False
            End If
            If UseFndAp(1) = 0 Then
                ViewState("giFind_AllowBudget") = False
            End If
            If UseFndAp(2) = 0 Then
                ViewState("giFind_AllowClient") = False
            End If
            If UseFndAp(3) = 0 Then
                ViewState("giFind_AllowClientContact") = False
            End If
            If UseFndAp(4) = 0 Then
                ViewState("giFind_AllowEmployee") = False
            End If
            If UseFndAp(5) = 0 Then
                ViewState("giFind_AllowExpense") = False
            End If
            If UseFndAp(6) = 0 Then
                ViewState("giFind_AllowExpenseLog") = False
            End If
            If UseFndAp(7) = 0 Then
                ViewState("giFind_AllowFS") = False
            End If
            If UseFndAp(8) = 0 Then
                ViewState("giFind_AllowPayment") = False
            End If
            If UseFndAp(9) = 0 Then
                ViewState("giFind_AllowProject") = False
            End If
            If UseFndAp(10) = 0 Then
                ViewState("giFind_AllowTimeEntry") = False
            End If
            If UseFndAp(11) = 0 Then
                ViewState("giFind_AllowTransaction") = False
            End If
            If UseFndAp(12) = 0 Then
                ViewState("giFind_AllowEstimate") = False
            End If
            If UseFndAp(13) = 0 Then
                ViewState("giFind_AllowVendor") = False
            End If


        End If

    End Function
End Class
