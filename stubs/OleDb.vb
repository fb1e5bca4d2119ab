' Stand-in for the OLE DB provider (System.Data.OleDb) and the SQL Server behind it.
' Mono implements no OleDb, so these classes, compiled into the application, take the place of
' System.Data's and hand every statement on to PostgreSQL through Npgsql. Only the members that
' the application calls are here. The text rewrites below are only those that PostgreSQL cannot
' be taught by stubs/tsql-compat.sql.
Imports System.Data.Common
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Nothing here overrides Dispose, so disposing this connection does not close the PostgreSQL
    ''' connection it holds; the OleDb connection closes when it is disposed.
    ''' </summary>
    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        Private _connectionString As String = ""
        Private _pg As NpgsqlConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ' The OLE DB keys (Data Source=host[,port], Initial Catalog, User ID, Password) are
        ' read into their Npgsql equivalents.
        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(ByVal value As String)
                _connectionString = value
                ' Only these four keys are read and a Provider key is not required, while OleDb
                ' throws when the connection string names no provider.
                Dim lo_In As New DbConnectionStringBuilder()
                lo_In.ConnectionString = value
                Dim lo_Out As New NpgsqlConnectionStringBuilder()
                Dim lo_Value As Object = Nothing
                If lo_In.TryGetValue("Data Source", lo_Value) Then
                    Dim ls_Parts() As String = CStr(lo_Value).Split(","c)
                    lo_Out.Host = ls_Parts(0).Trim()
                    If ls_Parts.Length > 1 Then lo_Out.Port = CInt(ls_Parts(1))
                End If
                If lo_In.TryGetValue("Initial Catalog", lo_Value) Then lo_Out.Database = CStr(lo_Value)
                If lo_In.TryGetValue("User ID", lo_Value) Then lo_Out.Username = CStr(lo_Value)
                If lo_In.TryGetValue("Password", lo_Value) Then lo_Out.Password = CStr(lo_Value)
                ' Npgsql's pool stops at 100 (at most 1024) open connections; OLE DB sets no such
                ' limit, so connections are not pooled here and the server's limit holds.
                lo_Out.Pooling = False
                _pg = New NpgsqlConnection(lo_Out.ConnectionString)
            End Set
        End Property

        Friend ReadOnly Property Pg As NpgsqlConnection
            Get
                Return _pg
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return _pg.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return _pg.Host
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return _pg.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If _pg Is Nothing Then Return ConnectionState.Closed
                Return _pg.State
            End Get
        End Property

        Public Overrides Sub Open()
            ' With no connection string set, _pg is still Nothing and this throws
            ' NullReferenceException, where OleDb throws InvalidOperationException because the
            ' connection string has not been initialized.
            _pg.Open()
        End Sub

        Public Overrides Sub Close()
            If _pg IsNot Nothing Then _pg.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            _pg.ChangeDatabase(databaseName)
        End Sub

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            ' This hands back Npgsql's transaction object, not an OleDbTransaction, so a cast to
            ' OleDbTransaction fails.
            Return _pg.BeginTransaction(isolationLevel)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        ' OLE DB's "Tables" rowset against SQL Server: the database's tables and views, the name in
        ' column 2 and TABLE or VIEW in column 3. PostgreSQL keeps unquoted names in lower case, so
        ' each name is given back as the application's schema (App_Data\schema.sql) creates it.
        Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
            If collectionName <> "Tables" Then Return _pg.GetSchema(collectionName)
            ' This table has only four columns, where OLE DB's Tables rowset has more (among them
            ' TABLE_GUID and DESCRIPTION); any other collection name gets Npgsql's schema
            ' collections, not OLE DB's.
            Dim lo_Tables As New DataTable("Tables")
            For Each ls_Column As String In New String() {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE"}
                lo_Tables.Columns.Add(ls_Column)
            Next
            Dim ls_Schema As String = IO.File.ReadAllText(IO.Path.Combine(Global.System.Web.HttpRuntime.AppDomainAppPath, "App_Data", "schema.sql"))
            Using lo_Command As New NpgsqlCommand("SELECT table_catalog, table_schema, table_name, CASE table_type WHEN 'VIEW' THEN 'VIEW' ELSE 'TABLE' END " & _
                                                  "FROM information_schema.tables WHERE table_schema = current_schema() ORDER BY table_name", _pg)
                Using lo_Reader As NpgsqlDataReader = lo_Command.ExecuteReader()
                    While lo_Reader.Read()
                        Dim lo_Name As Match = Regex.Match(ls_Schema, "CREATE (?:TABLE|VIEW) (" & Regex.Escape(lo_Reader.GetString(2)) & ")\b", RegexOptions.IgnoreCase)
                        lo_Tables.Rows.Add(lo_Reader.GetString(0), lo_Reader.GetString(1), If(lo_Name.Success, lo_Name.Groups(1).Value, lo_Reader.GetString(2)), lo_Reader.GetString(3))
                    End While
                End Using
            End Using
            Return lo_Tables
        End Function
    End Class

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand

        ' Only a holder for the parameters the caller adds; their names are ignored, as OLE DB
        ' binds "?" markers by position.
        Private ReadOnly _params As NpgsqlParameterCollection = New NpgsqlCommand().Parameters
        Private _connection As OleDbConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String)
            Me.CommandText = commandText
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Me.CommandText = commandText
            _connection = connection
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        ''' <summary>
        ''' The command type is stored but never read, so a StoredProcedure command runs its text as
        ''' plain SQL, unlike OleDb, which calls the procedure.
        ''' </summary>
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        ' Set on the commands a command builder makes: their Yes/No values come from table rows,
        ' where a True became 1; SQL Server's bit columns read 1 as the -1 the statements test for.
        Friend Property RowYesAsMinusOne As Boolean

        Public Shadows Property Connection As OleDbConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As OleDbConnection)
                _connection = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As DbConnection)
                _connection = CType(value, OleDbConnection)
            End Set
        End Property

        ''' <summary>
        ''' The transaction set here is never given to the PostgreSQL command, and no check is made;
        ''' OleDb throws when a command on a connection with a pending local transaction has no
        ''' matching Transaction.
        ''' </summary>
        Protected Overrides Property DbTransaction As DbTransaction

        Public Shadows ReadOnly Property Parameters As NpgsqlParameterCollection
            Get
                Return _params
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _params
            End Get
        End Property

        ''' <summary>
        ''' This does nothing, unlike OleDb, which prepares the command on the provider.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        ''' <summary>
        ''' This does nothing, unlike OleDb, which tries to cancel the running command.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            ' This gives an NpgsqlParameter, not an OleDbParameter, so there is no OleDbType to
            ' set.
            Return New NpgsqlParameter()
        End Function

        ' Builds the command PostgreSQL runs: the rewritten text, and the parameters renamed
        ' p1..pn in the order they were added. Strings go as untyped values, so that PostgreSQL
        ' reads them as the column's type (uuid, smallint, citext, timestamp), and without
        ' trailing blanks, which SQL Server's comparisons ignore and PostgreSQL's do not.
        Private Function fp_PgCommand() As NpgsqlCommand
            Dim lo_Cmd As New NpgsqlCommand(SqlRewriter.Rewrite(CommandText), _connection.Pg)
            lo_Cmd.CommandTimeout = CommandTimeout
            Dim li_Index As Integer = 0
            For Each lo_Param As NpgsqlParameter In _params
                li_Index += 1
                Dim lo_Value As Object = lo_Param.Value
                Dim lo_New As New NpgsqlParameter("p" & li_Index, If(lo_Value, DBNull.Value))
                If TypeOf lo_Value Is String OrElse TypeOf lo_Value Is Guid Then
                    lo_New.NpgsqlDbType = NpgsqlDbType.Unknown
                    lo_New.Value = lo_Value.ToString().TrimEnd(" "c)
                ElseIf TypeOf lo_Value Is Boolean Then
                    ' Yes/No columns hold -1 for True, as the SQL text writes them.
                    lo_New.Value = If(CBool(lo_Value), CShort(-1), CShort(0))
                ElseIf RowYesAsMinusOne AndAlso TypeOf lo_Value Is Short AndAlso CShort(lo_Value) = 1 Then
                    lo_New.Value = CShort(-1)
                ElseIf TypeOf lo_Value Is Date Then
                    ' Date/time columns keep milliseconds (timestamp(3)), as SQL Server's datetime keeps its
                    ' own steps: a value goes as the column stores it, so that an update's check of a row's
                    ' original value finds the row that was inserted with it.
                    lo_New.Value = New Date(((CDate(lo_Value).Ticks \ 10 + 500) \ 1000) * 10000, CDate(lo_Value).Kind)
                End If
                lo_Cmd.Parameters.Add(lo_New)
            Next
            Return lo_Cmd
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using lo_Cmd As NpgsqlCommand = fp_PgCommand()
                Return lo_Cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using lo_Reader As OleDbDataReader = ExecuteReader()
                If lo_Reader.Read() Then Return lo_Reader(0)
                Return Nothing
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return CType(ExecuteDbDataReader(CommandBehavior.Default), OleDbDataReader)
        End Function

        ' The whole result is read at once, so the shared connection is free again before the
        ' caller reads the first row: the application runs other commands inside its read loops.
        ' A computed numeric wider than Decimal is read again as text and rounded to fit, as
        ' SQL Server rounds its results to at most 38 digits.
        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Dim lo_Table As DataTable = Nothing
            Dim lo_Schema As DataTable = Nothing
            Dim li_Affected As Integer
            Using lo_Cmd As NpgsqlCommand = fp_PgCommand()
                Dim lb_Numeric() As Boolean = Nothing
                Try
                    li_Affected = fp_Read(lo_Cmd, behavior, lo_Table, lo_Schema, lb_Numeric, False)
                Catch ex As OverflowException
                    lo_Cmd.UnknownResultTypeList = lb_Numeric
                    li_Affected = fp_Read(lo_Cmd, behavior, lo_Table, lo_Schema, lb_Numeric, True)
                End Try
            End Using
            Return New OleDbDataReader(lo_Table, lo_Schema, li_Affected)
        End Function

        Private Function fp_Read(ByVal command As NpgsqlCommand, ByVal behavior As CommandBehavior, ByRef table As DataTable, ByRef schema As DataTable, _
                                 ByRef numeric() As Boolean, ByVal numericAsText As Boolean) As Integer
            table = New DataTable()
            ' Only the KeyInfo flag is passed on, so other behaviors such as CloseConnection and
            ' SingleRow are ignored, unlike OleDb, which closes the connection with the reader
            ' when CloseConnection is asked.
            Using lo_Pg As NpgsqlDataReader = command.ExecuteReader(behavior And CommandBehavior.KeyInfo)
                If (behavior And CommandBehavior.KeyInfo) <> 0 Then schema = lo_Pg.GetSchemaTable()
                ReDim numeric(lo_Pg.FieldCount - 1)
                For li_Col As Integer = 0 To lo_Pg.FieldCount - 1
                    Dim ls_Name As String = SqlRewriter.CaseFromText(lo_Pg.GetName(li_Col), CommandText)
                    Dim ls_Unique As String = ls_Name
                    Dim li_Suffix As Integer = 1
                    While table.Columns.Contains(ls_Unique)
                        ls_Unique = ls_Name & li_Suffix
                        li_Suffix += 1
                    End While
                    numeric(li_Col) = lo_Pg.GetDataTypeName(li_Col) = "numeric"
                    table.Columns.Add(ls_Unique, If(numeric(li_Col), GetType(Decimal), lo_Pg.GetFieldType(li_Col)))
                Next
                Dim lo_Values(lo_Pg.FieldCount - 1) As Object
                While lo_Pg.Read()
                    lo_Pg.GetValues(lo_Values)
                    If numericAsText Then
                        For li_Col As Integer = 0 To lo_Values.Length - 1
                            If numeric(li_Col) AndAlso TypeOf lo_Values(li_Col) Is String Then
                                lo_Values(li_Col) = Decimal.Parse(CStr(lo_Values(li_Col)), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
                            End If
                        Next
                    End If
                    table.Rows.Add(lo_Values)
                End While
                Return lo_Pg.RecordsAffected
            End Using
        End Function
    End Class

    ''' <summary>A reader over a result that was read whole.</summary>
    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly _rows As DataTableReader
        Private ReadOnly _schema As DataTable
        Private ReadOnly _affected As Integer
        Private ReadOnly _hasRows As Boolean

        Friend Sub New(ByVal table As DataTable, ByVal schema As DataTable, ByVal affected As Integer)
            _rows = table.CreateDataReader()
            _schema = schema
            _affected = affected
            _hasRows = table.Rows.Count > 0
        End Sub

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return _rows(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return _rows(name)
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _rows.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _hasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _rows.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _affected
            End Get
        End Property

        Public Overrides Sub Close()
            _rows.Close()
        End Sub

        Public Overrides Function Read() As Boolean
            Return _rows.Read()
        End Function

        ''' <summary>
        ''' Only the first result of a batch is read, so this always gives False, where OleDb moves
        ''' on to the batch's next result.
        ''' </summary>
        Public Overrides Function NextResult() As Boolean
            Return False
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            If _schema IsNot Nothing Then Return _schema
            Return _rows.GetSchemaTable()
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return _rows.GetBoolean(ordinal)
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return _rows.GetByte(ordinal)
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _rows.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return _rows.GetChar(ordinal)
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _rows.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return _rows.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return _rows.GetDateTime(ordinal)
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return _rows.GetDecimal(ordinal)
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return _rows.GetDouble(ordinal)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _rows.GetEnumerator()
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return _rows.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return _rows.GetFloat(ordinal)
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return _rows.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return _rows.GetInt16(ordinal)
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return _rows.GetInt32(ordinal)
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return _rows.GetInt64(ordinal)
        End Function

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return _rows.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return _rows.GetOrdinal(name)
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return _rows.GetString(ordinal)
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return _rows.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Return _rows.GetValues(values)
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return _rows.IsDBNull(ordinal)
        End Function
    End Class

    Public NotInheritable Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            Me.SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            Me.SelectCommand = New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString))
        End Sub

        ' An OleDbCommandBuilder builds the commands that Update runs as each row comes up. As with
        ' OLE DB, a builder attached later replaces the earlier one (POClone reuses its adapter).
        Private _rowUpdating As EventHandler(Of RowUpdatingEventArgs)
        Public Custom Event RowUpdating As EventHandler(Of RowUpdatingEventArgs)
            AddHandler(ByVal value As EventHandler(Of RowUpdatingEventArgs))
                If TypeOf value.Target Is OleDbCommandBuilder AndAlso _rowUpdating IsNot Nothing Then
                    For Each lo_Handler As [Delegate] In _rowUpdating.GetInvocationList()
                        If TypeOf lo_Handler.Target Is OleDbCommandBuilder Then _rowUpdating = CType([Delegate].Remove(_rowUpdating, lo_Handler), EventHandler(Of RowUpdatingEventArgs))
                    Next
                End If
                _rowUpdating = CType([Delegate].Combine(_rowUpdating, value), EventHandler(Of RowUpdatingEventArgs))
            End AddHandler
            RemoveHandler(ByVal value As EventHandler(Of RowUpdatingEventArgs))
                _rowUpdating = CType([Delegate].Remove(_rowUpdating, value), EventHandler(Of RowUpdatingEventArgs))
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As RowUpdatingEventArgs)
                If _rowUpdating IsNot Nothing Then _rowUpdating(sender, e)
            End RaiseEvent
        End Event

        Protected Overrides Sub OnRowUpdating(ByVal value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, value)
        End Sub

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return CType(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Builds the INSERT, UPDATE and DELETE of a single-table SELECT from the key columns that
    ''' PostgreSQL reports, with "?" markers, as the OLE DB builder does.
    ''' </summary>
    Public NotInheritable Class OleDbCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            DataAdapter = adapter
        End Sub

        Public Shadows Function GetInsertCommand() As OleDbCommand
            Return CType(MyBase.GetInsertCommand(), OleDbCommand)
        End Function

        Public Shadows Function GetUpdateCommand() As OleDbCommand
            Return CType(MyBase.GetUpdateCommand(), OleDbCommand)
        End Function

        ''' <summary>
        ''' This leaves each parameter as the base builder made it, where OleDb's builder sets each
        ''' parameter's OleDbType, size, precision and scale from the schema.
        ''' </summary>
        Protected Overrides Sub ApplyParameterInfo(ByVal parameter As DbParameter, ByVal row As DataRow, ByVal statementType As StatementType, ByVal whereClause As Boolean)
        End Sub

        Protected Overrides Function GetParameterName(ByVal parameterOrdinal As Integer) As String
            Return "p" & parameterOrdinal
        End Function

        Protected Overrides Function GetParameterName(ByVal parameterName As String) As String
            Return parameterName
        End Function

        Protected Overrides Function GetParameterPlaceholder(ByVal parameterOrdinal As Integer) As String
            Return "?"
        End Function

        Protected Overrides Sub SetRowUpdatingHandler(ByVal adapter As DbDataAdapter)
            If adapter Is DataAdapter Then
                RemoveHandler CType(adapter, OleDbDataAdapter).RowUpdating, AddressOf fp_RowUpdating
            Else
                AddHandler CType(adapter, OleDbDataAdapter).RowUpdating, AddressOf fp_RowUpdating
            End If
        End Sub

        Private Sub fp_RowUpdating(ByVal sender As Object, ByVal e As RowUpdatingEventArgs)
            RowUpdatingHandler(e)
            If TypeOf e.Command Is OleDbCommand Then CType(e.Command, OleDbCommand).RowYesAsMinusOne = True
        End Sub
    End Class

    ''' <summary>
    ''' The T-SQL that PostgreSQL cannot be taught by functions and operators, rewritten outside
    ''' quoted literals and identifiers.
    ''' </summary>
    Friend NotInheritable Class SqlRewriter
        Private Shared ReadOnly TopPattern As New Regex("^\s*SELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s", RegexOptions.IgnoreCase)
        Private Shared ReadOnly ConvertPattern As New Regex("\bCONVERT\s*\(\s*N?(VAR)?CHAR\s*(\(\s*\d+\s*\))?\s*,", RegexOptions.IgnoreCase)
        Private Shared ReadOnly UpdateSetPattern As New Regex("^(\s*UPDATE\s.*?\bSET\b)(.*?)(\bWHERE\b.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly QualifiedTargetPattern As New Regex("(^|,)\s*\w+\.(\w+)\s*=")

        Public Shared Function Rewrite(ByVal sql As String) As String
            Dim lo_Out As New StringBuilder()
            Dim li_Param As Integer = 0
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                If c = "'"c OrElse c = """"c Then
                    ' A quoted literal or identifier is copied as it is; a doubled quote stays inside.
                    Dim j As Integer = i + 1
                    While j < sql.Length
                        If sql(j) = c Then
                            If j + 1 < sql.Length AndAlso sql(j + 1) = c Then
                                j += 1
                            Else
                                Exit While
                            End If
                        End If
                        j += 1
                    End While
                    lo_Out.Append(sql, i, Math.Min(j + 1, sql.Length) - i)
                    i = j + 1
                    Continue While
                ElseIf c = "?"c Then
                    li_Param += 1
                    lo_Out.Append("@p").Append(li_Param)
                ElseIf c = "["c Then
                    ' [Name] loses its brackets; a name with blanks becomes a quoted identifier.
                    Dim j As Integer = sql.IndexOf("]"c, i)
                    Dim ls_Name As String = sql.Substring(i + 1, j - i - 1)
                    lo_Out.Append(If(ls_Name.Contains(" "), """" & ls_Name & """", ls_Name))
                    i = j
                Else
                    lo_Out.Append(c)
                End If
                i += 1
            End While
            Dim ls_Sql As String = lo_Out.ToString().TrimEnd()
            If ls_Sql.EndsWith(";") Then ls_Sql = ls_Sql.Substring(0, ls_Sql.Length - 1)
            ' CONVERT(VARCHAR(n), x) becomes a function call; the columns an UPDATE sets lose their table prefix.
            ls_Sql = ConvertPattern.Replace(ls_Sql, "tsql_convert_text(")
            ls_Sql = UpdateSetPattern.Replace(ls_Sql, Function(m As Match) m.Groups(1).Value & QualifiedTargetPattern.Replace(m.Groups(2).Value, "$1 $2 =") & m.Groups(3).Value)
            Dim lo_Top As Match = TopPattern.Match(ls_Sql)
            If lo_Top.Success Then
                ls_Sql = "SELECT " & lo_Top.Groups(1).Value & ls_Sql.Substring(lo_Top.Length) & " LIMIT " & lo_Top.Groups(2).Value
            End If
            Return ls_Sql
        End Function

        ' PostgreSQL folds unquoted names to lower case; a column keeps the spelling that the
        ' statement gave it.
        Public Shared Function CaseFromText(ByVal name As String, ByVal sql As String) As String
            Dim lo_Match As Match = Regex.Match(sql, "\b" & Regex.Escape(name) & "\b", RegexOptions.IgnoreCase)
            Return If(lo_Match.Success, lo_Match.Value, name)
        End Function
    End Class
End Namespace
