Imports System.Data.OleDb
Imports WebSuite.BQENUMS

Namespace BQWebSuite_ProjectControl

    ''' <summary>
    ''' What BL_ProjectControl works from: the project or employee whose control rows are shown,
    ''' the list filters, paging and the database it reads through its connection string.
    ''' </summary>
    Public Class Variables_ProjectControl

        ''' <summary>
        ''' The protected fields back the properties below and can be reached directly by derived
        ''' classes. _SqlQuery has no property in this class.
        ''' </summary>
        Protected _SqlQuery As String = String.Empty
        Protected _ProjectID As String = String.Empty
        Protected _EmployeeID As String = String.Empty
        ''' <summary>
        ''' _DatabaseType has no property in this class.
        ''' </summary>
        Protected _DatabaseType As DORVEDOR_DataBaseType
        Protected _ConnectionString As String = String.Empty
        ''' <summary>
        ''' The two list filters are separate flags with no check between them, and both default to
        ''' False.
        ''' </summary>
        Protected _ShowOnlyAssigned As Boolean
        Protected _ShowOnlyUnAssigned As Boolean
        ''' <summary>
        ''' The paging values stay 0 until a caller sets them.
        ''' </summary>
        Protected _CurrentPage As Integer
        Protected _PageSize As Integer
        Protected _GetAllRows As Boolean
        ''' <summary>
        ''' Kept private and filled only by GetConnection.
        ''' </summary>
        Private _Connection As OleDbConnection

        Public Property ProjectID As String
            Get
                Return _ProjectID
            End Get
            Set(ByVal value As String)
                _ProjectID = value
            End Set
        End Property

        Public Property EmployeeID As String
            Get
                Return _EmployeeID
            End Get
            Set(ByVal value As String)
                _EmployeeID = value
            End Set
        End Property

        ''' <summary>
        ''' Changing this after GetConnection has been read does not affect the connection already
        ''' opened.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                _ConnectionString = value
            End Set
        End Property

        Public Property ShowOnlyAssigned As Boolean
            Get
                Return _ShowOnlyAssigned
            End Get
            Set(ByVal value As Boolean)
                _ShowOnlyAssigned = value
            End Set
        End Property

        Public Property ShowOnlyUnAssigned As Boolean
            Get
                Return _ShowOnlyUnAssigned
            End Get
            Set(ByVal value As Boolean)
                _ShowOnlyUnAssigned = value
            End Set
        End Property

        Public Property CurrentPage As Integer
            Get
                Return _CurrentPage
            End Get
            Set(ByVal value As Integer)
                _CurrentPage = value
            End Set
        End Property

        Public Property PageSize As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal value As Integer)
                _PageSize = value
            End Set
        End Property

        Public Property GetAllRows As Boolean
            Get
                Return _GetAllRows
            End Get
            Set(ByVal value As Boolean)
                _GetAllRows = value
            End Set
        End Property

        ''' <summary>"Project" lists a project's controls, "Employee" an employee's.</summary>
        Public Property ControlStatus As String = String.Empty

        ''' <summary>The connection opened from ConnectionString, kept for later calls.</summary>
        Public ReadOnly Property GetConnection As OleDbConnection
            Get
                ' The first read creates and opens the connection from _ConnectionString, so
                ' ConnectionString must be set before that read.
                If _Connection Is Nothing Then
                    _Connection = New OleDbConnection(_ConnectionString)
                    _Connection.Open()
                End If
                ' Every read after the first returns this same instance, whatever its state.
                Return _Connection
            End Get
        End Property

    End Class

End Namespace
