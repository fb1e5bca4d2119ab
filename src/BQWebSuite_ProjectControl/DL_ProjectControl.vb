Imports System.Data.OleDb
Imports WebSuite.BQENUMS

Namespace BQWebSuite_ProjectControl

    ''' <summary>
    ''' Reads the assignment lists and writes the control rows: ProjectControl (the employees,
    ''' activities and expenses of a project) and EmployeeControl (the projects, activities and
    ''' expenses of an employee).
    ''' </summary>
    Public Class DL_ProjectControl

        ''' <summary>
        ''' Opened only by GetConnection, and every insert and delete runs on it, so GetConnection
        ''' must be called before InsertPCItem, DeletePCItem, InsertECItem or DeleteECItem.
        ''' </summary>
        Private _Connection As OleDbConnection

        Public Property DatabaseType As DORVEDOR_DataBaseType
        Public Property ConnectionString As String = String.Empty
        Public Property ProjectID As String = String.Empty
        Public Property EmployeeID As String = String.Empty
        Public Property ControlType As DORVEDOR_ProjectControlType
        Public Property EControlType As DORVEDOR_EmployeeControlType
        ''' <summary>
        ''' Together with the owner ID and the control type, this value picks the one row that a
        ''' save or delete touches, so it is set before each call.
        ''' </summary>
        Public Property ControlID As String
        ''' <summary>"-1" when the item is billable on this control, else "0".</summary>
        Public Property Billable As String = "0"

        Public Sub GetConnection()
            _Connection = New OleDbConnection(ConnectionString)
            _Connection.Open()
        End Sub

        ''' <summary>One page of the query (pageSize rows from currentPage), or every row.</summary>
        Public Function GetDataTable(ByVal pConnection As OleDbConnection, ByVal pSQL As String, ByVal pCurrentPage As Integer, ByVal pPageSize As Integer, ByVal pGetAllRows As Boolean) As DataTable
            ' CShort narrows the page values, so a page number or page size above 32767 raises an
            ' OverflowException before any query runs.
            Return gf_GetDataTable(pConnection, pSQL, CShort(pCurrentPage), CShort(pPageSize), 0, pGetAllRows)
        End Function

        Public Sub InsertPCItem()
            ' The enum value is stored as its integer in the ControlType column, so one ControlID
            ' can have separate rows under different control types.
            fp_Save("ProjectControl", "ProjectID", ProjectID, CInt(ControlType))
        End Sub

        Public Sub DeletePCItem()
            fp_Delete("ProjectControl", "ProjectID", ProjectID, CInt(ControlType))
        End Sub

        Public Sub InsertECItem()
            fp_Save("EmployeeControl", "EmployeeID", EmployeeID, CInt(EControlType))
        End Sub

        Public Sub DeleteECItem()
            fp_Delete("EmployeeControl", "EmployeeID", EmployeeID, CInt(EControlType))
        End Sub

        ''' <summary>Adds the control row, or sets the billable flag of the one already there.</summary>
        Private Sub fp_Save(ByVal pTable As String, ByVal pOwnerField As String, ByVal pOwnerID As String, ByVal pControlType As Integer)
            ' Only "-1", "1" or "True" count as billable and are stored as -1. Any other text,
            ' including "0", "False" or an empty string, stores 0.
            Dim li_Billable As Integer = If(Billable = "-1" Or Billable = "1" Or Billable = "True", -1, 0)
            ' The update runs first and the insert runs only when the update matched no row.
            ' Saving an existing control therefore changes its Billable value instead of adding a
            ' duplicate. OleDb binds ? placeholders by position, so the AddWithValue order must
            ' follow the placeholder order.
            Using lcmd As New OleDbCommand("UPDATE " & pTable & " SET Billable = ? WHERE " & pOwnerField & " = ? AND ControlType = ? AND ControlID = ?", _Connection)
                lcmd.Parameters.AddWithValue("?", li_Billable)
                lcmd.Parameters.AddWithValue("?", pOwnerID)
                lcmd.Parameters.AddWithValue("?", pControlType)
                lcmd.Parameters.AddWithValue("?", ControlID)
                If lcmd.ExecuteNonQuery() > 0 Then Exit Sub
            End Using
            ' The values are added in the order of the column list: owner, control type, control
            ' ID, billable.
            Using lcmd As New OleDbCommand("INSERT INTO " & pTable & " (" & pOwnerField & ", ControlType, ControlID, Billable) VALUES (?, ?, ?, ?)", _Connection)
                lcmd.Parameters.AddWithValue("?", pOwnerID)
                lcmd.Parameters.AddWithValue("?", pControlType)
                lcmd.Parameters.AddWithValue("?", ControlID)
                lcmd.Parameters.AddWithValue("?", li_Billable)
                lcmd.ExecuteNonQuery()
            End Using
        End Sub

        Private Sub fp_Delete(ByVal pTable As String, ByVal pOwnerField As String, ByVal pOwnerID As String, ByVal pControlType As Integer)
            ' A delete that matches no row leaves the table unchanged and raises no error.
            Using lcmd As New OleDbCommand("DELETE FROM " & pTable & " WHERE " & pOwnerField & " = ? AND ControlType = ? AND ControlID = ?", _Connection)
                lcmd.Parameters.AddWithValue("?", pOwnerID)
                lcmd.Parameters.AddWithValue("?", pControlType)
                lcmd.Parameters.AddWithValue("?", ControlID)
                lcmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
