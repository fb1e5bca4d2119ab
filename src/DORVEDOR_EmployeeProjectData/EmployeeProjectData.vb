Imports System.Data
Imports System.Data.OleDb

Namespace DORVEDOR_EmployeeProjectData
''' <summary>
''' The control hours (activities) and units (expenses) an employee may record on a project: the
''' rows of EmployeeProjectControl that the project control page lists, adds, updates and deletes.
''' An activity or expense group stands for each of its members.
''' </summary>
Public Class EmployeeProjectData

    ''' <summary>
    ''' The class never opens or closes this connection. Fill in GetEmployeeProjectData opens a
    ''' closed connection itself, but the ExecuteNonQuery, ExecuteScalar and ExecuteReader calls in
    ''' the other methods need it to be open already.
    ''' </summary>
    Private _Connection As OleDbConnection
    Private _databaseType As BQENUMS.DORVEDOR_DataBaseType
    Private _ConfirmationMessage As String = String.Empty

    Public Property EmployeeID As String = String.Empty
    Public Property ProjectID As String = String.Empty
    Public Property ExpenseID As String = String.Empty
    Public Property ActivityID As String = String.Empty
    ''' <summary>
    ''' When True, ActivityID names an activity group, and InsertRecord adds a row for each of its
    ''' members, read from ActivityGroupDetail by AGID.
    ''' </summary>
    Public Property IsGroup As Boolean
    ''' <summary>
    ''' When True, ExpenseID names an expense group, and its members are read from
    ''' ExpenseGroupDetail by XGID.
    ''' </summary>
    Public Property IsExpGroup As Boolean
    Public Property ControlHours As Double
    Public Property ControlUnits As Double
    ''' <summary>
    ''' UpdateRecord and DeleteRecord turn this into a Guid with New Guid, which throws when the
    ''' text is not a Guid.
    ''' </summary>
    Public Property LineID As String = String.Empty
    Public Property SortString As String = "ID"

    Public Sub New(ByVal pConnection As OleDbConnection, ByVal pDatabaseType As BQENUMS.DORVEDOR_DataBaseType)
        _Connection = pConnection
        _databaseType = pDatabaseType
    End Sub

    ''' <summary>What the last insert, update or delete did, for the page's alert.</summary>
    Public ReadOnly Property ConfirmationMessage As String
        Get
            Return _ConfirmationMessage
        End Get
    End Property

    ''' <summary>
    ''' The rows of the project (or, with no project, of the employee): LineID, EmployeeID,
    ''' ProjectID, ID (the activity or expense), Units (hours or units) and IsExpense.
    ''' </summary>
    Public Function GetEmployeeProjectData() As DataTable
        ' Expense rows report their ExpID and ControlUnits, and activity rows their ActivityID and
        ' ControlHours. For example, ExpID "X1" with ControlUnits 5 reads as ID X1, Units 5,
        ' IsExpense -1.
        Dim ls_SQL As String = "SELECT LineID, EmployeeID, ProjectID, COALESCE(ExpID, ActivityID) AS ID, " & _
            "CASE WHEN ExpID IS NULL THEN ControlHours ELSE ControlUnits END AS Units, " & _
            "CASE WHEN ExpID IS NULL THEN 0 ELSE -1 END AS IsExpense FROM EmployeeProjectControl WHERE "
        Dim lcmd As New OleDbCommand("", _Connection)
        ' A project filter takes precedence over the employee filter. When both are blank, the
        ' query matches EmployeeID = ''.
        If ProjectID.Trim <> "" Then
            ls_SQL &= "ProjectID = ?"
            lcmd.Parameters.AddWithValue("?", ProjectID.Trim)
        Else
            ls_SQL &= "EmployeeID = ?"
            lcmd.Parameters.AddWithValue("?", EmployeeID.Trim)
        End If
        lcmd.CommandText = ls_SQL
        Dim dt As New DataTable
        Using da As New OleDbDataAdapter(lcmd)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Adds a row for the activity (with ControlHours) and one for the expense (with ControlUnits),
    ''' one per member when either is a group. An item already controlled for the employee on the
    ''' project is left as it is.
    ''' </summary>
    Public Function InsertRecord() As Boolean
        ' An activity or an expense may be blank, but not both.
        If EmployeeID.Trim = "" Or ProjectID.Trim = "" Or (ActivityID.Trim = "" And ExpenseID.Trim = "") Then
            _ConfirmationMessage = "Employee, project and an activity or expense are required."
            Return False
        End If
        Dim ln_Added As Integer = 0
        Dim ln_Skipped As Integer = 0
        ' Both calls may run, so one insert can add activity rows and expense rows. The two
        ' counters add up across both calls.
        If ActivityID.Trim <> "" Then fp_InsertItems(fp_Members(ActivityID.Trim, IsGroup, "ActivityID", "ActivityGroupDetail", "AGID"), "ActivityID", "ControlHours", ControlHours, ln_Added, ln_Skipped)
        If ExpenseID.Trim <> "" Then fp_InsertItems(fp_Members(ExpenseID.Trim, IsExpGroup, "ExpID", "ExpenseGroupDetail", "XGID"), "ExpID", "ControlUnits", ControlUnits, ln_Added, ln_Skipped)
        ' This branch is also reached when a group has no members, since nothing is then added or
        ' skipped.
        If ln_Added = 0 Then
            _ConfirmationMessage = "This item is already controlled for the employee on this project."
            Return False
        End If
        ' Example: a group of three members with one already controlled gives "Record saved
        ' successfully. 1 item(s) were already controlled."
        _ConfirmationMessage = "Record saved successfully." & If(ln_Skipped > 0, " " & ln_Skipped & " item(s) were already controlled.", "")
        Return True
    End Function

    Public Function UpdateRecord() As Boolean
        ' A non-blank ExpenseID makes the row an expense row, and its activity and hours are
        ' written as NULL. Otherwise the expense and units are written as NULL. IsGroup and
        ' IsExpGroup play no part here.
        Dim lb_Expense As Boolean = (ExpenseID.Trim <> "")
        Using lcmd As New OleDbCommand("UPDATE EmployeeProjectControl SET EmployeeID = ?, ProjectID = ?, ActivityID = ?, ExpID = ?, ControlHours = ?, ControlUnits = ? WHERE LineID = ?", _Connection)
            ' OleDb binds "?" markers by position, so these Add calls must follow the column order
            ' of the statement.
            lcmd.Parameters.AddWithValue("?", EmployeeID.Trim)
            lcmd.Parameters.AddWithValue("?", ProjectID.Trim)
            lcmd.Parameters.AddWithValue("?", If(lb_Expense, CObj(DBNull.Value), ActivityID.Trim))
            lcmd.Parameters.AddWithValue("?", If(lb_Expense, ExpenseID.Trim, CObj(DBNull.Value)))
            lcmd.Parameters.AddWithValue("?", If(lb_Expense, CObj(DBNull.Value), ControlHours))
            lcmd.Parameters.AddWithValue("?", If(lb_Expense, ControlUnits, CObj(DBNull.Value)))
            lcmd.Parameters.AddWithValue("?", New Guid(LineID))
            ' Zero affected rows means that no row has this LineID.
            If lcmd.ExecuteNonQuery() = 0 Then
                _ConfirmationMessage = "The record was not found."
                Return False
            End If
        End Using
        _ConfirmationMessage = "Record updated successfully."
        Return True
    End Function

    Public Function DeleteRecord() As Boolean
        Using lcmd As New OleDbCommand("DELETE FROM EmployeeProjectControl WHERE LineID = ?", _Connection)
            lcmd.Parameters.AddWithValue("?", New Guid(LineID))
            If lcmd.ExecuteNonQuery() = 0 Then
                _ConfirmationMessage = "The record was not found."
                Return False
            End If
        End Using
        _ConfirmationMessage = "Record deleted successfully."
        Return True
    End Function

    ''' <summary>The item itself, or the members of the group it names.</summary>
    Private Function fp_Members(ByVal pItemID As String, ByVal pIsGroup As Boolean, ByVal pField As String, ByVal pGroupTable As String, ByVal pGroupKey As String) As List(Of String)
        Dim lo_Items As New List(Of String)
        ' A single item is returned as it is, without reading the database.
        If Not pIsGroup Then
            lo_Items.Add(pItemID)
            Return lo_Items
        End If
        ' The field, table and key names are joined into the text. Only the group id is sent as a
        ' parameter.
        Using lcmd As New OleDbCommand("SELECT " & pField & " FROM " & pGroupTable & " WHERE " & pGroupKey & " = ?", _Connection)
            lcmd.Parameters.AddWithValue("?", pItemID)
            Using lo_Reader As OleDbDataReader = lcmd.ExecuteReader()
                While lo_Reader.Read()
                    ' A group with no detail rows gives an empty list, and nothing is inserted for
                    ' it.
                    lo_Items.Add(lo_Reader(0).ToString)
                End While
            End Using
        End Using
        Return lo_Items
    End Function

    ''' <summary>
    ''' pAdded and pSkipped are passed ByRef, so the counts run on from InsertRecord's earlier call.
    ''' </summary>
    Private Sub fp_InsertItems(ByVal pItems As List(Of String), ByVal pField As String, ByVal pValueField As String, ByVal pValue As Double, ByRef pAdded As Integer, ByRef pSkipped As Integer)
        For Each ls_Item As String In pItems
            ' Each item is looked up by employee, project and the item's own field before it is
            ' inserted. An item already present is counted as skipped and is not added a second
            ' time.
            Using lcmd As New OleDbCommand("SELECT COUNT(*) FROM EmployeeProjectControl WHERE EmployeeID = ? AND ProjectID = ? AND " & pField & " = ?", _Connection)
                lcmd.Parameters.AddWithValue("?", EmployeeID.Trim)
                lcmd.Parameters.AddWithValue("?", ProjectID.Trim)
                lcmd.Parameters.AddWithValue("?", ls_Item)
                If CInt(lcmd.ExecuteScalar()) > 0 Then
                    pSkipped += 1
                    Continue For
                End If
            End Using
            ' Only the column named by pValueField is written. The other hours or units column is
            ' left out of the insert and takes whatever the table gives it.
            Using lcmd As New OleDbCommand("INSERT INTO EmployeeProjectControl (LineID, EmployeeID, ProjectID, " & pField & ", " & pValueField & ") VALUES (?, ?, ?, ?, ?)", _Connection)
                ' Each inserted row gets a fresh Guid as its LineID, which UpdateRecord and
                ' DeleteRecord later use as the key.
                lcmd.Parameters.AddWithValue("?", Guid.NewGuid())
                lcmd.Parameters.AddWithValue("?", EmployeeID.Trim)
                lcmd.Parameters.AddWithValue("?", ProjectID.Trim)
                lcmd.Parameters.AddWithValue("?", ls_Item)
                lcmd.Parameters.AddWithValue("?", pValue)
                lcmd.ExecuteNonQuery()
            End Using
            pAdded += 1
        Next
    End Sub

End Class
End Namespace
