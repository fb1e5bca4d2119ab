' Keeps one expense-log entry in memory and moves it between the ExpenseLog table and the caller
' through an OleDb connection to either an Access or a SQL database. GetExpenseEntryDetails loads
' a stored row into the private fields, the properties expose them, and InsertExpenseLog,
' UpdateExpenseEntry and DeleteExpenseEntry write changes back. Before saving, an entry is shaped
' by project rules read from ProjectTable and by defaults read from ExpenseTable and the fee
' schedule (fp_FeeSchedCheck). It is then priced by fp_CalcELChgAmt and screened against the
' contract budget by LockAtContractAmount. Each write also goes through fp_RedoProjectAmtsChg,
' which takes the entry's stored amounts out of the PROJECT running totals and adds the new ones,
' and memo text can be mirrored into ProjectJournal. ProjectTable and ExpenseTable must hold their
' rows before inserting or updating, and pricing reads the current request's session.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web


Namespace BQExpenseLog
''' <summary>
''' One instance holds one entry at a time: insert, update and delete all work on the same fields,
''' so loading another entry overwrites the values already held.
''' </summary>
Public Class ExpenseEntry

#Region "Private Variables"
    ''' <summary>
    ''' Text form of the entry's GUID. GetExpenseEntryDetails does not set it, so callers set ELID,
    ''' or the Delete overload that takes a parameter sets it. SaveRecord fills it with the new
    ''' row's GUID.
    ''' </summary>
    Private _ELID As String = String.Empty
    ''' <summary>
    ''' Public flag passed by InsertExpenseLog to fp_FeeSchedCheck. When True, the entered cost is
    ''' kept unless it still equals the expense table's default cost.
    ''' </summary>
    Public _ELNewEntry As Boolean = False
    Private _EmployeeID As String = String.Empty
    Private _ProjectID As String = String.Empty
    Private _ExpID As String = String.Empty
    Private _ELDescription As String = String.Empty
    Private _ELCost As Double = 0.0
    Private _ELMarkup As Double = 0.0
    Private _ELBillable As Integer = 0
    Private _ELChgAmt As Double = 0.0
    Private _ELMemo As String = String.Empty
    Private _ELBilled As String = String.Empty
    Private _ELDate As Date
    Private _TransactionID As String = String.Empty
    Private _ELUnits As Double = 0.0
    Private _TransNumOld As String = String.Empty
    ''' <summary>
    ''' -1 when a memo is present and 0 when not; the Memo setter keeps it in step, and insert and
    ''' update recompute it before saving.
    ''' </summary>
    Private _ELMemoFlag As Integer = 0
    Private _ELPosted As Integer = 0
    Private _ELFlag1 As Integer = 0
    Private _ELFlag2 As Integer = 0
    Private _ELFlag3 As Integer = 0
    Private _ELTax1 As Double = 0.0
    Private _ELTax2 As Double = 0.0
    Private _ELTax3 As Double = 0.0
    ''' <summary>
    ''' fp_CalcELChgAmt adds tax only when this is nonzero, so a rate without the flag adds nothing
    ''' to the charge.
    ''' </summary>
    Private _ELTaxFlag As Integer = 0
    ''' <summary>
    ''' When set by fp_FeeSchedCheck it is 0 or negative, because that method forces the sign with
    ''' Abs times -1.
    ''' </summary>
    Private _Reimbursable As Integer = 0
    Private _ELPaid As Double = 0.0
    Private _isSub As Integer = 0
    Private _IsProduct As Integer = 0
    Private _LastUpdated As Date
    Private _QBLinkID As String = String.Empty
    Private _ApprovedBy As String = String.Empty
    Private _ApprovalStatus As Integer = 0
    ''' <summary>
    ''' Starts at 1.0 for new entries but becomes 0, not 1.0, when a loaded row has a null WUD;
    ''' SaveRecord writes it unchanged.
    ''' </summary>
    Private _WUD As Double = 1.0
    Private _SBALinkID As String = String.Empty
    Private _PTLinkID As String = String.Empty
    Private _MYOBLinkID As Integer
    Private _DatePaid As New Date
    ''' <summary>
    ''' 99 marks "not set": SaveRecord leaves the ShowMemoOnInvoice/ShowMemoOnJournal column
    ''' unassigned while the value is 99. The Boolean properties read 99 as True and store only 0 or
    ''' -1.
    ''' </summary>
    Private _ShowMemoOnInvoice As Integer = 99
    Private _ShowMemoOnJournal As Integer = 99
    Private _VendorBillID As String = String.Empty
    Private _ExpType As String
    Private _Other1 As String = String.Empty
    Private _Other2 As String = String.Empty
    Private _Other3 As String = String.Empty
    Private _CreatedOn As New Date
    Private _LineNumber As Integer = 0
    ''' <summary>
    ''' Defaults to -1, which keeps the entry out of the budget sums that require ELXtra to be 0.
    ''' LockAtContractAmount may also set it to -1.
    ''' </summary>
    Private _ELXtra As Integer = -1

#End Region

#Region "Data Objects"
    ''' <summary>
    ''' Used by every query here. The class never opens or closes it, and ExecuteReader and
    ''' ExecuteNonQuery need it already open.
    ''' </summary>
    Private _Connection As System.Data.OleDb.OleDbConnection = Nothing
    ''' <summary>
    ''' Chooses the literal syntax: Access gets {guid {...}} GUIDs and #-delimited dates, SQL gets
    ''' '{...}' GUIDs and quoted dates.
    ''' </summary>
    Private _databaseType As DataBaseType = DataBaseType.MSAccess

    ''EL_Data
    Private _ds_EL As DataSet = Nothing
    ''' <summary>
    ''' Working table for ExpenseLog rows. Each Fill through GetELDataTableSchema adds rows to it
    ''' rather than clearing it, and SaveRecord and UpdateExpenseEntry write it back through _da_EL.
    ''' </summary>
    Private _dt_EL As DataTable = Nothing
    ''' <summary>
    ''' Rebuilt with a command builder by GetELDataTableSchema and without one by
    ''' GetExpenseEntryDetails. Both save paths call GetELDataTableSchema first, so Update has
    ''' generated commands.
    ''' </summary>
    Private _da_EL As OleDbDataAdapter = Nothing
    Private _cb_EL As OleDbCommandBuilder = Nothing
    ''' <summary>
    ''' Source of the project rules: PreventTEEL, AutoApproveEL, NoTax, ProjectConType, FSExpID,
    ''' StopatLimit, SkipELEVal and the budget columns are all read from Rows(0).
    ''' </summary>
    Private _ProjectTable As DataTable = Nothing
    Private _ExpenseTable As DataTable = Nothing
    Private _EmployeeTable As DataTable = Nothing
#End Region

#Region "Properties"
    ''' <summary>
    ''' _ErrorMessage receives exception text from fp_FeeSchedCheck, SaveRecord and
    ''' LockAtContractAmount. _ReturnMessage carries the outcome or the reason a rule refused the
    ''' entry. Neither is cleared between calls.
    ''' </summary>
    Private _ErrorMessage As String = String.Empty
    Private _ReturnMessage As String = String.Empty
    Public Property Other1() As String
        Get
            Other1 = _Other1
        End Get
        Set(ByVal value As String)
            _Other1 = value
        End Set
    End Property
    Public Property Other2() As String
        Get
            Other2 = _Other2
        End Get
        Set(ByVal value As String)
            _Other2 = value
        End Set
    End Property
    Public Property Other3() As String
        Get
            Other3 = _Other3
        End Get
        Set(ByVal value As String)
            _Other3 = value
        End Set
    End Property
    ''' <summary>
    ''' The code treats -1 as billable and 0 as not. CType to Boolean in fp_CalcELChgAmt and CBool
    ''' in fp_RedoProjectAmtsChg read any nonzero value as billable.
    ''' </summary>
    Public Property Billable() As Integer
        Get
            Billable = _ELBillable
        End Get
        Set(ByVal value As Integer)
            _ELBillable = value
        End Set
    End Property
    ''' <summary>
    ''' Setting the table also takes _ProjectID from its first row, so the table must hold at least
    ''' one row or Rows(0) throws.
    ''' </summary>
    Public Property ProjectTable As System.Data.DataTable
        Get
            ProjectTable = _ProjectTable
        End Get
        Set(ByVal value As System.Data.DataTable)
            _ProjectTable = value
            _ProjectID = CType(_ProjectTable.Rows(0)("ProjectID"), String)
        End Set
    End Property
    ''' <summary>
    ''' An empty table is ignored, which leaves the previous ExpenseTable and _ExpID in place;
    ''' otherwise _ExpID comes from the first row.
    ''' </summary>
    Public Property ExpenseTable As System.Data.DataTable
        Get
            ExpenseTable = _ExpenseTable
        End Get
        Set(ByVal value As System.Data.DataTable)
            If value.Rows.Count > 0 Then
                _ExpenseTable = value
                _ExpID = CType(_ExpenseTable.Rows(0)("ExpID"), String)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Also sets _EmployeeID from the first row, which must exist.
    ''' </summary>
    Public Property EmployeeTable As System.Data.DataTable
        Get
            EmployeeTable = _EmployeeTable
        End Get
        Set(ByVal value As System.Data.DataTable)
            _EmployeeTable = value
            _EmployeeID = CType(_EmployeeTable.Rows(0)("EmployeeID"), String)
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = _ELDescription
        End Get
        Set(ByVal Value As String)
            _ELDescription = Value
        End Set
    End Property
    Public Property ELID() As String
        Get
            ELID = _ELID
        End Get
        Set(ByVal Value As String)
            _ELID = Value
        End Set
    End Property
    Public Property EmployeeID() As String
        Get
            EmployeeID = _EmployeeID
        End Get
        Set(ByVal Value As String)
            _EmployeeID = Value
        End Set
    End Property
    Public Property ProjectID() As String
        Get
            ProjectID = _ProjectID
        End Get
        Set(ByVal Value As String)
            _ProjectID = Value
        End Set
    End Property
    Public Property ExpenseID() As String
        Get
            ExpenseID = _ExpID
        End Get
        Set(ByVal Value As String)
            _ExpID = Value
        End Set
    End Property
    Public Property ELDate() As Date
        Get
            ELDate = _ELDate
        End Get
        Set(ByVal Value As Date)
            _ELDate = Value
        End Set
    End Property
    Public Property CreatedOn() As Date
        Get
            CreatedOn = _CreatedOn
        End Get
        Set(ByVal Value As Date)
            _CreatedOn = Value
        End Set
    End Property
    Public Property DatePaid() As Date
        Get
            DatePaid = _DatePaid
        End Get
        Set(ByVal Value As Date)
            _DatePaid = Value
        End Set
    End Property
    ''' <summary>
    ''' Any non-empty text sets the memo flag to -1 and empty text sets it to 0. The setter reads
    ''' .Length, so clearing takes an empty string rather than Nothing.
    ''' </summary>
    Public Property Memo() As String
        Get
            Memo = _ELMemo
        End Get
        Set(ByVal Value As String)
            _ELMemo = Value
            If _ELMemo.Length > 0 Then
                _ELMemoFlag = -1
            Else
                _ELMemoFlag = 0
            End If
        End Set
    End Property
    Public Property Flag1() As Integer
        Get
            Flag1 = _ELFlag1
        End Get
        Set(ByVal Value As Integer)
            _ELFlag1 = Value
        End Set
    End Property
    Public Property Flag2() As Integer
        Get
            Flag2 = _ELFlag2
        End Get
        Set(ByVal Value As Integer)
            _ELFlag2 = Value
        End Set
    End Property
    Public Property Flag3() As Integer
        Get
            Flag3 = _ELFlag3
        End Get
        Set(ByVal Value As Integer)
            _ELFlag3 = Value
        End Set
    End Property
    Public Property Tax1() As Double
        Get
            Tax1 = _ELTax1
        End Get
        Set(ByVal Value As Double)
            _ELTax1 = Value
        End Set
    End Property
    Public Property Tax2() As Double
        Get
            Tax2 = _ELTax2
        End Get
        Set(ByVal Value As Double)
            _ELTax2 = Value
        End Set
    End Property
    Public Property Tax3() As Double
        Get
            Tax3 = _ELTax3
        End Get
        Set(ByVal Value As Double)
            _ELTax3 = Value
        End Set
    End Property
    Public Property ApprovedBy() As String
        Get
            ApprovedBy = _ApprovedBy
        End Get
        Set(ByVal Value As String)
            _ApprovedBy = Value
        End Set
    End Property
    Public Property ApprovalStatus() As Integer
        Get
            ApprovalStatus = _ApprovalStatus
        End Get
        Set(ByVal Value As Integer)
            _ApprovalStatus = Value
        End Set
    End Property
    Public Property ShowMemoOnInvoice() As Boolean
        Get
            ShowMemoOnInvoice = If(_ShowMemoOnInvoice = 0, False, True)
        End Get
        Set(ByVal Value As Boolean)
            _ShowMemoOnInvoice = If(Value = False, 0, -1)
        End Set
    End Property
    Public Property ShowMemoOnJournal() As Boolean
        Get
            ShowMemoOnJournal = If(_ShowMemoOnJournal = 0, False, True)
        End Get
        Set(ByVal Value As Boolean)
            _ShowMemoOnJournal = If(Value = False, 0, -1)
        End Set
    End Property
    Public Property VendorBillID() As String
        Get
            VendorBillID = _VendorBillID
        End Get
        Set(ByVal Value As String)
            _VendorBillID = Value
        End Set
    End Property
    Public Property IsSub() As Integer
        Get
            IsSub = _isSub
        End Get
        Set(ByVal Value As Integer)
            _isSub = Value
        End Set
    End Property
    Public ReadOnly Property ErrorMessage() As String
        Get
            ErrorMessage = _ErrorMessage
        End Get
    End Property
    Public ReadOnly Property ReturnMessage() As String
        Get
            ReturnMessage = _ReturnMessage
        End Get
    End Property
    ''' <summary>
    ''' Comma-separated ELIDs created by InsertExpenseLog, which resets it to empty at the start of
    ''' each insert.
    ''' </summary>
    Private _InsertedGUIDArray As String = String.Empty
    Public Property InsertedGUIDArray() As String
        Get
            InsertedGUIDArray = _InsertedGUIDArray
        End Get
        Set(ByVal Value As String)
            _InsertedGUIDArray = Value
        End Set
    End Property
    Public Property ELCost() As Double
        Get
            ELCost = _ELCost
        End Get
        Set(ByVal Value As Double)
            _ELCost = Value
        End Set
    End Property
    Public Property ELChargrAmt() As Double
        Get
            ELChargrAmt = _ELChgAmt
        End Get
        Set(ByVal Value As Double)
            _ELChgAmt = Value
        End Set
    End Property
    Public Property Markup() As Double
        Get
            Markup = _ELMarkup
        End Get
        Set(ByVal Value As Double)
            _ELMarkup = Value
        End Set
    End Property
    Public Property Units() As Double
        Get
            Units = _ELUnits
        End Get
        Set(ByVal Value As Double)
            _ELUnits = Value
        End Set
    End Property
    Public Property ELBilled() As String
        Get
            ELBilled = _ELBilled
        End Get
        Set(ByVal Value As String)
            _ELBilled = Value
        End Set
    End Property
    Public Property ELPosted() As Integer
        Get
            ELPosted = _ELPosted
        End Get
        Set(ByVal Value As Integer)
            _ELPosted = Value
        End Set
    End Property
    Public Property Reimbursable() As Integer
        Get
            Reimbursable = _Reimbursable
        End Get
        Set(ByVal Value As Integer)
            _Reimbursable = Value
        End Set
    End Property
    ''' <summary>
    ''' The amount is stored as Double but exposed as Integer, so the getter rounds with CType,
    ''' which uses banker's rounding (2.5 reads back as 2, 3.5 as 4).
    ''' </summary>
    Public Property ELPaid() As Integer
        Get
            ELPaid = CType(_ELPaid, Integer)
        End Get
        Set(ByVal Value As Integer)
            _ELPaid = Value
        End Set
    End Property
    Public Property IsProduct() As Integer
        Get
            IsProduct = _IsProduct
        End Get
        Set(ByVal Value As Integer)
            _IsProduct = Value
        End Set
    End Property
    Public Property ExpType() As String
        Get
            ExpType = _ExpType
        End Get
        Set(ByVal Value As String)
            _ExpType = Value
        End Set
    End Property
    Public Property LineNumber() As Integer
        Get
            LineNumber = _LineNumber
        End Get
        Set(ByVal Value As Integer)
            _LineNumber = Value
        End Set
    End Property
    Public Property ELXtra() As Integer
        Get
            ELXtra = _ELXtra
        End Get
        Set(ByVal Value As Integer)
            _ELXtra = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as Boolean but exposed as Integer. The getter returns -1 for True, by VB's conversion,
    ''' and 0 for False; the setter treats any nonzero value as True. When True, the budget sums
    ''' count billable entries only.
    ''' </summary>
    Private _EvaluateTEBillableOnly As Boolean = False
    Public Property EvaluateTEBillableOnly() As Integer
        Get
            EvaluateTEBillableOnly = CType(_EvaluateTEBillableOnly, Integer)
        End Get
        Set(ByVal Value As Integer)
            _EvaluateTEBillableOnly = IIf(Value = 0, False, True)
        End Set
    End Property

    ''' <summary>
    ''' Set True when LockAtContractAmount blocks an insert or update; nothing here resets it.
    ''' </summary>
    Public lb_NeedsRefresh As Boolean = False
    ''' <summary>
    ''' When True, fp_FeeSchedCheck keeps the markup already in _ELMarkup instead of taking
    ''' ExpMarkup from the expense table.
    ''' </summary>
    Public _EL_FromMobile As Boolean = False

#End Region

#Region "Constructors"

    ''' <summary>
    ''' WHERE 1=2 matches no row, so this load only gives _dt_EL the ExpenseLog columns and readies
    ''' a command builder before any row is added.
    ''' </summary>
    Public Sub New(ByVal Connection As System.Data.OleDb.OleDbConnection, ByVal DatabaseType As DataBaseType)
        _Connection = Connection
        _databaseType = DatabaseType
        _ds_EL = New DataSet
        _dt_EL = New DataTable
        GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE 1=2")
    End Sub

    ''' <summary>
    ''' Replaces the adapter and builder for the given query and fills _dt_EL. OverwriteChanges
    ''' makes the generated UPDATE and DELETE match on the primary key alone, so other columns
    ''' changed in the database do not stop the write. Fill appends, so rows from earlier calls stay
    ''' in _dt_EL.
    ''' </summary>
    Private Sub GetELDataTableSchema(ByVal sql As String)
        _da_EL = New OleDbDataAdapter(sql, _Connection)
        _da_EL.Fill(_dt_EL)
        _cb_EL = New OleDbCommandBuilder(_da_EL)
        _cb_EL.ConflictOption = ConflictOption.OverwriteChanges
    End Sub

#End Region

#Region "Method and Function"


    ''' <summary>
    ''' Loads the row first so fp_RedoProjectAmtsChg can subtract its stored amounts from the
    ''' project totals while the row still exists. If no row matches, ReturnMessage says so and
    ''' nothing is deleted.
    ''' </summary>
    Public Sub DeleteExpenseEntry(ByVal ELID As Object)
        Dim cmdDeleteExpenseEntry As OleDb.OleDbCommand
        If GetExpenseEntryDetails(CType(ELID, String)) = False Then
            Exit Sub
        End If
        ' fp_RedoProjectAmtsChg looks up the stored row by _ELID, and GetExpenseEntryDetails does
        ' not set it, so it must be assigned before the totals are adjusted.
        _ELID = CType(ELID, String)
        ' isNewEntry False subtracts the stored amounts, and lb_Delete True skips adding new ones,
        ' so the totals lose this entry entirely.
        fp_RedoProjectAmtsChg(False, True)
        If _databaseType = DataBaseType.MSAccess Then
            ' fp_GuidText reduces the ELID to a canonical GUID before it goes into the Access
            ' {guid {...}} literal; the SQL branch wraps it as a quoted braced string instead.
            cmdDeleteExpenseEntry = New OleDb.OleDbCommand("DELETE FROM ExpenseLog WHERE ELID={guid {" & fp_GuidText(CType(ELID, String)) & "}};", Me._Connection)
        ElseIf _databaseType = DataBaseType.SQL Then
            cmdDeleteExpenseEntry = New OleDb.OleDbCommand("DELETE FROM ExpenseLog WHERE ELID='{" & fp_GuidText(CType(ELID, String)) & "}'", Me._Connection)
        End If
        cmdDeleteExpenseEntry.ExecuteNonQuery()
        _ReturnMessage = "Data deleted successfully."
    End Sub

    ''' <summary>
    ''' Same steps as the overload above, but uses the ELID already set on the object.
    ''' </summary>
    Public Sub DeleteExpenseEntry()
        Dim cmdDeleteExpenseEntry As OleDb.OleDbCommand
        If GetExpenseEntryDetails(Me.ELID) = False Then
            Exit Sub
        End If
        fp_RedoProjectAmtsChg(False, True)
        If _databaseType = DataBaseType.MSAccess Then
            cmdDeleteExpenseEntry = New OleDb.OleDbCommand("DELETE FROM ExpenseLog WHERE ELID={guid {" & fp_GuidText(_ELID) & "}};", Me._Connection)
        ElseIf _databaseType = DataBaseType.SQL Then
            cmdDeleteExpenseEntry = New OleDb.OleDbCommand("DELETE FROM ExpenseLog WHERE ELID='{" & fp_GuidText(_ELID) & "}'", Me._Connection)
        End If
        cmdDeleteExpenseEntry.ExecuteNonQuery()
        _ReturnMessage = "Data deleted successfully."
    End Sub

    ''' <summary>
    ''' Fills cost, markup, tax rates, the reimbursable sign and the memo for the current expense.
    ''' Values come first from the matching ExpenseTable row and then from each fee-schedule row
    ''' that matches. Each reader row overwrites the same fields, so the last matching row wins. An
    ''' exception is caught into ErrorMessage and leaves the fields as far as they had been set.
    ''' </summary>
    Private Sub fp_FeeSchedCheck(Optional ByVal lb_NewEntry As Boolean = False)
        Dim cmdGetFees As New OleDb.OleDbCommand
        Dim cmdGetFeesReader As OleDb.OleDbDataReader = Nothing
        Try
            Dim ls_EmployeeID As String = _EmployeeID
            Dim ls_ProjectID As String = _ProjectID
            Dim ls_ExpID As String = _ExpID
            Dim strSQL As String
            ' A fee-schedule row matches when its FSExpID is the project's schedule and both of
            ' these fit: the expense directly or through an expense group, and the employee
            ' directly or through an employee group.
            strSQL = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
            strSQL += "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
            strSQL += "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
            strSQL += " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            strSQL += "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            strSQL += "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            strSQL += "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            strSQL += "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
            strSQL += " WHERE ((FSExpID = ?) "
            strSQL += " AND ((fsd.ExpID = ? OR "
            strSQL += "ExpenseGroupDetail.ExpID = ?) AND "
            strSQL += "(fsd.EmployeeID = ? OR "
            strSQL += "EmployeeGroupDetail.EmployeeID = ?)));"

            With cmdGetFees
                .CommandType = CommandType.Text
                .Connection = _Connection
                .CommandText = strSQL
                .CommandTimeout = 90
                ' OleDb binds ? placeholders by position, not by name, so these five values must
                ' stay in the order of the ? marks in the WHERE clause. The expense and employee
                ' IDs are each passed twice, once for the direct match and once for the group
                ' match.
                .Parameters.AddWithValue("@FSExpID", _ProjectTable.Rows(0)("FSExpID") & "")
                .Parameters.AddWithValue("@ExpID", Trim(ls_ExpID))
                .Parameters.AddWithValue("@GroupExpID", Trim(ls_ExpID))
                .Parameters.AddWithValue("@EmployeeID", Trim(ls_EmployeeID))
                .Parameters.AddWithValue("@GroupEmployeeID", Trim(ls_EmployeeID))
                cmdGetFeesReader = .ExecuteReader
            End With
            ' DataTable.Select filter expressions also escape quotes by doubling them, so
            ' fp_SqlText makes the ID safe for this filter.
            Dim ExpenseRows() As Data.DataRow = _ExpenseTable.Select("ExpID = '" & fp_SqlText(_ExpID) & "'")
            If ExpenseRows.Length > 0 Then
                ''Label and Executed only for HTML/Manual Entries. 
                ''HTMl/Manual Entries send markup from browser but Mobile entry only supplies expense ID to codebehind.  So, needs
                ''to Use from ExpID from Expense table
                'Added the markup condition check only to PDA, REF--PDAEntries_9_16_10---
                If (Not _EL_FromMobile) AndAlso (Not IsDBNull(ExpenseRows(0)("ExpMarkup"))) Then ''08/10/10
                    ' The IsDBNull test above excludes a null markup; appending "" turns the value
                    ' into text before CDbl parses it.
                    _ELMarkup = CDbl(ExpenseRows(0)("ExpMarkup") & "")
                End If
                ' For an existing entry the cost is reset to the expense table's default, while a
                ' new entry keeps the cost the user entered.
                If Not lb_NewEntry Then
                    _ELCost = CDbl(IIf(IsDBNull(ExpenseRows(0)("ExpCost")) = True, "0", ExpenseRows(0)("ExpCost")))
                End If
                ' A tax-exempt project zeroes all three rates. Otherwise null rates become 0, and
                ' any positive rate sets _ELTaxFlag to -1, which fp_CalcELChgAmt needs before it
                ' adds tax. A zero rate does not clear a flag that is already set.
                If gf_IsProjectTaxExempted(_ProjectID) = True Then
                    _ELTax1 = 0
                    _ELTax2 = 0
                    _ELTax3 = 0
                Else
                    _ELTax1 = CDbl(IIf(IsDBNull(ExpenseRows(0)("Tax1_Rate")) = True, "0", ExpenseRows(0)("Tax1_Rate")))
                    _ELTax2 = CDbl(IIf(IsDBNull(ExpenseRows(0)("Tax2_Rate")) = True, "0", ExpenseRows(0)("Tax2_Rate")))
                    _ELTax3 = CDbl(IIf(IsDBNull(ExpenseRows(0)("Tax3_Rate")) = True, "0", ExpenseRows(0)("Tax3_Rate")))
                    If _ELTax1 > 0 Or _ELTax2 > 0 Or _ELTax3 > 0 Then _ELTaxFlag = -1
                End If
                ''Reimbursible COlumn Value Sign Differences
                If IsDBNull(ExpenseRows(0)("Reimbursable")) Then
                    ' A null Reimbursable gives 0. Otherwise Abs times -1 forces the value to zero
                    ' or below, so 1 and -1 both become -1 and 0 stays 0.
                    _Reimbursable = 0
                Else
                    'To display in (-) in Reimbursable boxes in the table
                    _Reimbursable = CInt(Math.Abs(ExpenseRows(0)("Reimbursable")) * -1)
                End If
                ' The expense's default memo is used only when no memo was entered.
                If _ELMemo = "" Then _ELMemo = ExpenseRows(0)("Exp_Memo") & ""

            End If

            ' Each fee-schedule row overrides the expense-table defaults set above; when several
            ' rows match, the last one read decides.
            Do While cmdGetFeesReader.Read()
                ''This is Added for the task REF--ChangeRateAfterCreatingHVL_9_17_10---
                '' This check is actually deals with Fee Schedule Detail Expenses tab. If we select row from the tab then entered expense Cost 
                '' should not change by the existing cost in the Expense table.
                If Not lb_NewEntry Or _ELCost = CDbl(IIf(IsDBNull(ExpenseRows(0)("ExpCost")) = True, "0", ExpenseRows(0)("ExpCost"))) Then
                    _ELCost = CDbl(cmdGetFeesReader("ExpCost") & "")
                End If
                _ELMarkup = CDbl(cmdGetFeesReader("FSExpMarkup") & "")
                If gf_IsProjectTaxExempted(_ProjectID) = True Then
                    _ELTax1 = 0
                    _ELTax2 = 0
                    _ELTax3 = 0
                Else
                    _ELTax1 = CDbl(IIf(IsDBNull(cmdGetFeesReader("Tax1_Rate")) = True, "0", cmdGetFeesReader("Tax1_Rate")))
                    _ELTax2 = CDbl(IIf(IsDBNull(cmdGetFeesReader("Tax2_Rate")) = True, "0", cmdGetFeesReader("Tax2_Rate")))
                    _ELTax3 = CDbl(IIf(IsDBNull(cmdGetFeesReader("Tax3_Rate")) = True, "0", cmdGetFeesReader("Tax3_Rate")))
                    If _ELTax1 > 0 Or _ELTax2 > 0 Or _ELTax3 > 0 Then _ELTaxFlag = -1
                End If
                ' Same sign rule as above: the schedule's value is stored as zero or negative.
                _Reimbursable = CInt(System.Math.Abs(cmdGetFeesReader("Reimbursable")) * -1)  ''8/23/10
            Loop
            Exit Sub
        Catch ex As Exception
            _ErrorMessage = ex.Message
        Finally
            ' The reader is closed before the command is disposed, also when the query throws.
            If cmdGetFeesReader IsNot Nothing Then cmdGetFeesReader.Close()
            cmdGetFees.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the project's NoTax value is 0 and True for any other number, such as -1.
    ''' If the query or the conversion throws, the exception is swallowed and the function returns
    ''' its default, False.
    ''' </summary>
    Function gf_IsProjectTaxExempted(ByVal strProjectID As String) As Boolean
        Dim strSQL As String
        Dim strResult As String
        Try
            ' The project ID is trimmed and its quotes doubled before it is concatenated into the
            ' SQL.
            strSQL = "SELECT NoTax FROM Project WHERE ProjectID='" & fp_SqlText(strProjectID.Trim) & "';"
            strResult = GeneralProcedures.gf_ExecuteQueryScalar(strSQL, Me._Connection)
            '-1 = True which means it is tax exempted.
            If CDbl(strResult) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Applies the project and expense rules to the fields, prices the entry, saves it as a new row
    ''' with a fresh GUID, then adds it to the project totals. Returns False with ReturnMessage set
    ''' when a project rule blocks it, or with ErrorMessage set when SaveRecord fails. Later steps
    ''' depend on values set by earlier ones, so the order below matters.
    ''' </summary>
    Public Function InsertExpenseLog() As Boolean

        Dim strELID As String = ""
        _InsertedGUIDArray = ""
        Dim li_Expense_ChargeAmount As Double
        Dim li_Expense_Units As Double
        Dim lb_AllowOverLimit As Boolean
        Dim ls_ContractDollars As String
        Dim ls_LimitToBudget As String
        ' PreventTEEL -1 blocks any new entry for the project before anything else is computed.
        If _ProjectTable.Rows(0)("PreventTEEL") = -1 Then
            _ReturnMessage = "Prevent Expense Entry rule has been set for this project. Expense Entry will not be saved."
            Return False
        End If
        'Check for Expense Budget Being reached.
        li_Expense_Units = _ELUnits
        li_Expense_ChargeAmount = 0
        Dim ll_ControlExp As Double
        ' After this call, the check below reads li_Expense_ChargeAmount, ll_ControlExp and
        ' lb_AllowOverLimit, which start at 0, 0 and False.
        GeneralProcedures.gp_CheckControlHoursUnits(HttpContext.Current.Session, _ProjectID, _EmployeeID, _ExpID, -1, li_Expense_ChargeAmount, ll_ControlExp, lb_AllowOverLimit, Me._ELID)

        If lb_AllowOverLimit = True Then
            'We need to consider the units as the control hours is based on the unit value
            'its a form field value and we should deal it that way.


            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '-- 9/22/05
            '-- Check the Project to see if we should stop the entry
            '-- if it is greater than the project available budget.
            '-- The first control check is at the employee level
            '-- the second check is at the Project level.
            '-- The following code riplaces all that.
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If ll_ControlExp > 0 Then
                ' Example: with a control limit of 10 units, 8 units entered and a charge amount
                ' of 3, 10 - (8 + 3) = -1. The project's StopatCtrlExp is then looked up, and if
                ' it is -1 the entry is refused with a message that it exceeds the 10 units by 1.
                If (ll_ControlExp - (li_Expense_Units + li_Expense_ChargeAmount) < 0) Then
                    ' This lookup runs on the connection held in Session("cnGlobal"), not on
                    ' _Connection. In VB the "\n" below is the two characters backslash and n, not
                    ' a line break, so the message carries them literally.
                    ls_LimitToBudget = GeneralProcedures.gf_ExecuteQueryScalar("SELECT StopatCtrlExp FROM Project WHERE ProjectID = '" & fp_SqlText(_ProjectID) & "';", HttpContext.Current.Session("cnGlobal"))
                    If ls_LimitToBudget = "-1" Then
                        ls_ContractDollars = "By recording this expense you have exceeded the assigned " & ll_ControlExp.ToString & " units "
                        ls_ContractDollars = ls_ContractDollars & "by " & CType(li_Expense_Units + li_Expense_ChargeAmount - ll_ControlExp, String) & " units." & "\n"
                        ls_ContractDollars = ls_ContractDollars & "The settings for this " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " prevent you from recording expenses beyond the "
                        ls_ContractDollars = ls_ContractDollars & "assigned units. Please contact your supervisor." & "\n"
                        _ReturnMessage = ls_ContractDollars
                        Return False
                    End If
                End If
            End If

        End If

        ''If Project AutoApproveEL rule  is ON, then Status = Approved --- 8/12/10
        If _ProjectTable.Rows(0)("AutoApproveEL") = -1 Then
            ' An auto-approve project posts the entry; further down, a posted entry gets its
            ' ApprovedBy upper-cased and ApprovalStatus 2.
            _ELPosted = -1
        End If
        ' Marketing and overhead projects cannot take billable entries: a -1 is turned into 0,
        ' whatever the caller set.
        If _ELBillable = -1 Then
            Select Case CType(_ProjectTable.Rows(0)("ProjectConType"), String).ToUpper
                Case "MARKETING", "OVERHEAD"
                    _ELBillable = 0
            End Select
        End If
        ' An entered memo wins. Otherwise the expense's Exp_Memo becomes the memo, with null read
        ' as empty, and the flag follows the resulting text.
        If _ELMemo.Length > 0 Then
            _ELMemoFlag = -1
        Else
            _ELMemo = IIf(Not _ExpenseTable.Rows(0)("Exp_Memo") Is DBNull.Value, _ExpenseTable.Rows(0)("Exp_Memo").ToString, "")
            If _ELMemo.Length > 0 Then
                _ELMemoFlag = -1
            Else
                _ELMemoFlag = 0
            End If
        End If
        ' Each zero rate is filled from the expense table when that rate is neither empty (null)
        ' nor "0"; rates already set are left alone.
        If _ELTax1 = 0 AndAlso _ExpenseTable.Rows(0)("Tax1_Rate").ToString <> "" AndAlso _ExpenseTable.Rows(0)("Tax1_Rate").ToString <> "0" Then
            _ELTax1 = CType(_ExpenseTable.Rows(0)("Tax1_Rate"), Double)
        End If
        If _ELTax2 = 0 AndAlso _ExpenseTable.Rows(0)("Tax2_Rate").ToString <> "" AndAlso _ExpenseTable.Rows(0)("Tax2_Rate").ToString <> "0" Then
            _ELTax2 = CType(_ExpenseTable.Rows(0)("Tax2_Rate"), Double)
        End If
        If _ELTax3 = 0 AndAlso _ExpenseTable.Rows(0)("Tax3_Rate").ToString <> "" AndAlso _ExpenseTable.Rows(0)("Tax3_Rate").ToString <> "0" Then
            _ELTax3 = CType(_ExpenseTable.Rows(0)("Tax3_Rate"), Double)
        End If
        ' A NoTax project clears the flag and all three rates. When all rates are 0 the flag is
        ' cleared, so no tax is added; a nonzero rate does not set the flag here.
        If _ProjectTable.Rows(0)("NoTax") = -1 Then
            _ELTaxFlag = 0
            _ELTax1 = 0
            _ELTax2 = 0
            _ELTax3 = 0
        ElseIf _ELTax1 = 0 And _ELTax2 = 0 And _ELTax3 = 0 Then
            _ELTaxFlag = 0
        End If

        ' A posted entry counts as approved: ApprovedBy is stored upper-case and ApprovalStatus
        ' becomes 2. An unposted entry drops any approver.
        If _ELPosted = -1 Then
            _ApprovedBy = _ApprovedBy.ToUpper
            _ApprovalStatus = 2
        Else
            _ApprovedBy = String.Empty
        End If

        ''Nothing is preset so we use what is in Expense table. 6/20/09
        If _ELDescription.Length <= 0 Then
            ' When no description was given, the expense's ExpDescription is used.
            _ELDescription = CType(_ExpenseTable.Rows(0)("ExpDescription"), String)
        End If
        ' fp_FeeSchedCheck must run before fp_CalcELChgAmt, because it may change the cost, markup
        ' and tax rates the charge is computed from.
        fp_FeeSchedCheck(_ELNewEntry)
        fp_CalcELChgAmt()

        ' LockAtContractAmount sees the priced entry. Besides blocking, it may make the entry
        ' billable and extra, and SaveRecord then stores those values.
        If LockAtContractAmount() = True Then
            _ReturnMessage = "Settings for this project prevents Expense entries when over-budget."
            lb_NeedsRefresh = True
            Return False

        Else
            ' The GUID is created here so it can be reported through InsertedGUIDArray and handed
            ' to SaveRecord, which uses it as the ELID.
            strELID = System.Guid.NewGuid.ToString()
            If _InsertedGUIDArray = "" Then
                _InsertedGUIDArray = strELID
            Else
                _InsertedGUIDArray = _InsertedGUIDArray & "," & strELID
            End If
            ' SaveRecord returns False when the row is not saved; the reason is in ErrorMessage.
            If SaveRecord(strELID) = False Then
                Return False
            End If
            ' True adds the saved entry's cost and charge to the project totals without
            ' subtracting anything, because no stored row existed before.
            fp_RedoProjectAmtsChg(True)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Reloads the stored row for ELID and reapplies the rules for whatever changed: project,
    ''' expense or memo. It then reprices the entry, adjusts the project totals and journal, and
    ''' writes the row back. Returns False when the row is missing or a rule blocks the change;
    ''' ReturnMessage is set in the rule cases.
    ''' </summary>
    Public Function UpdateExpenseEntry() As Boolean
        Dim li_Expense_Units As Double
        Dim li_Expense_ChargeAmount As Double
        Dim lb_AllowOverLimit As Boolean
        Dim ls_ContractDollars As String
        Dim ls_LimitToBudget As String

        ' The stored row is fetched through GetELDataTableSchema so _da_EL has a command builder
        ' for the final Update. Rows already in _dt_EL stay there, and Rows(0) is taken as the
        ' entry.
        If (_databaseType = DataBaseType.MSAccess) Then
            GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE ELID = {guid {" & fp_GuidText(Me.ELID) & "}};")
        ElseIf (_databaseType = DataBaseType.SQL) Then
            GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE ELID = '{" & fp_GuidText(Me.ELID) & "}';")

        End If
        If (_dt_EL.Rows.Count <= 0) Then
            Return False
        End If
        Dim dr As DataRow
        dr = _dt_EL.Rows(0)
        ' Here PreventTEEL is checked only when the entry moves to another project.
        ' LockAtContractAmount checks the same flag again on every update.
        If dr("ProjectID") <> _ProjectID Then
            If _ProjectTable.Rows(0)("PreventTEEL") = -1 Then
                _ReturnMessage = "Prevent Expense Entry rule has been set for this project. Expense Entry will not be saved."
                Return False
            End If
        End If

        'Check for Expense Budget Being reached.
        li_Expense_Units = _ELUnits
        li_Expense_ChargeAmount = 0
        Dim ll_ControlExp As Double
        ' Same control-units check as InsertExpenseLog. It runs before any field or row is
        ' changed, so a refused update leaves everything as loaded.
        GeneralProcedures.gp_CheckControlHoursUnits(HttpContext.Current.Session, _ProjectID, _EmployeeID, _ExpID, -1, li_Expense_ChargeAmount, ll_ControlExp, lb_AllowOverLimit, Me._ELID)


        If lb_AllowOverLimit = True Then
            'We need to consider the units as the control hours is based on the unit value
            'its a form field value and we should deal it that way.


            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '-- 9/22/05
            '-- Check the Project to see if we should stop the entry
            '-- if it is greater than the project available budget.
            '-- The first control check is at the employee level
            '-- the second check is at the Project level.
            '-- The following code riplaces all that.
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If ll_ControlExp > 0 Then
                If (ll_ControlExp - (li_Expense_Units + li_Expense_ChargeAmount) < 0) Then
                    ls_LimitToBudget = GeneralProcedures.gf_ExecuteQueryScalar("SELECT StopatCtrlExp FROM Project WHERE ProjectID = '" & fp_SqlText(_ProjectID) & "';", HttpContext.Current.Session("cnGlobal"))
                    If ls_LimitToBudget = "-1" Then
                        ls_ContractDollars = "By recording this expense you have exceeded the assigned " & ll_ControlExp.ToString & " units "
                        ls_ContractDollars = ls_ContractDollars & "by " & CType(li_Expense_Units + li_Expense_ChargeAmount - ll_ControlExp, String) & " units." & "\n"
                        ls_ContractDollars = ls_ContractDollars & "The settings for this " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " prevent you from recording expenses beyond the "
                        ls_ContractDollars = ls_ContractDollars & "assigned units. Please contact your supervisor." & "\n"
                        _ReturnMessage = ls_ContractDollars
                        Return False
                    End If
                End If
            End If
        End If

        If _ELBillable = -1 Then
            Select Case CType(_ProjectTable.Rows(0)("ProjectConType"), String).ToUpper
                Case "MARKETING", "OVERHEAD"
                    _ELBillable = 0
            End Select
        End If

        ' Tax rates are refilled from the expense table only when the expense changed; otherwise
        ' the caller's rates stand.
        If _ExpID <> dr("ExpID") & "" Then
            If _ELTax1 = 0 AndAlso _ExpenseTable.Rows(0)("Tax1_Rate").ToString <> "" AndAlso _ExpenseTable.Rows(0)("Tax1_Rate").ToString <> "0" Then
                _ELTax1 = CType(_ExpenseTable.Rows(0)("Tax1_Rate"), Double)
            End If
            If _ELTax2 = 0 AndAlso _ExpenseTable.Rows(0)("Tax2_Rate").ToString <> "" AndAlso _ExpenseTable.Rows(0)("Tax2_Rate").ToString <> "0" Then
                _ELTax2 = CType(_ExpenseTable.Rows(0)("Tax2_Rate"), Double)
            End If
            If _ELTax3 = 0 AndAlso _ExpenseTable.Rows(0)("Tax3_Rate").ToString <> "" AndAlso _ExpenseTable.Rows(0)("Tax3_Rate").ToString <> "0" Then
                _ELTax3 = CType(_ExpenseTable.Rows(0)("Tax3_Rate"), Double)
            End If

        End If

        ' The NoTax rule is applied only when the project changed.
        If dr("ProjectID") <> _ProjectID Then
            If _ProjectTable.Rows(0)("NoTax") = -1 Then
                _ELTaxFlag = 0
                _ELTax1 = 0
                _ELTax2 = 0
                _ELTax3 = 0
            ElseIf _ELTax1 = 0 And _ELTax2 = 0 And _ELTax3 = 0 Then
                _ELTaxFlag = 0
            End If

        End If

        ' The fee schedule is rerun with lb_NewEntry False when the project or expense changed.
        ' The cost is then reset from the expense table and schedule instead of kept from the
        ' caller.
        If dr("ProjectID") <> _ProjectID Or _ExpID <> dr("ExpID") & "" Then
            fp_FeeSchedCheck()
        End If

        ''If Project AutoApproveEL rule  is ON, then Status = Approved --- 8/12/10
        If _ProjectTable.Rows(0)("AutoApproveEL") = -1 Then
            _ELPosted = -1
        End If

        If _ELPosted = -1 Then
            _ApprovedBy = _ApprovedBy.ToUpper
            _ApprovalStatus = 2
        Else
            _ApprovedBy = String.Empty
        End If
        ' Memo defaults are applied only when the memo differs from the stored one; an unchanged
        ' memo keeps _ELMemoFlag as it stands.
        If (dr("ELMemo") & "" <> _ELMemo) Then
            If _ELMemo.Length > 0 Then
                _ELMemoFlag = -1
            Else
                _ELMemo = IIf(Not _ExpenseTable.Rows(0)("Exp_Memo") Is DBNull.Value, _ExpenseTable.Rows(0)("Exp_Memo").ToString, "")
                If _ELMemo.Length > 0 Then
                    _ELMemoFlag = -1
                Else
                    _ELMemoFlag = 0
                End If
            End If
        End If
        ' Priced after the fee-schedule and tax rules above, so the new charge reflects them.
        fp_CalcELChgAmt()
        ' The row is edited before LockAtContractAmount runs. If that blocks, the method returns
        ' without EndEdit or Update, and the edit stays pending in _dt_EL.
        dr.BeginEdit()
        dr("ProjectID") = _ProjectID

        ''Wrong one MarkupAmt - corrected ELMarkup .. 6/15/06
        dr("ExpID") = _ExpID
        dr("ELDescription") = _ELDescription
        dr("ELCost") = _ELCost
        dr("ELMarkup") = _ELMarkup
        dr("ELBillable") = _ELBillable
        dr("ELChgAmt") = _ELChgAmt
        dr("ELMemo") = _ELMemo
        dr("ELUnits") = _ELUnits
        dr("ELMemoFlag") = _ELMemoFlag
        dr("ELTax1") = _ELTax1
        dr("ELTax2") = _ELTax2
        dr("ELTax3") = _ELTax3
        dr("ELTaxFlag") = _ELTaxFlag
        dr("Reimbursable") = _Reimbursable
        dr("IsProduct") = _IsProduct

        ''Update the following check .. 5/3/06
        ''08/29/08
        If _ExpType <> "" Then dr("ExpType") = _ExpType Else dr("ExpType") = DBNull.Value
        ' Empty Other1 to Other3 values, like an empty ExpType above, are stored as NULL rather
        ' than empty text.
        dr("Other1") = Me._Other1
        dr("Other2") = Me._Other2
        dr("Other3") = Me._Other3
        If dr("Other1") = "" Then
            dr("Other1") = DBNull.Value
        End If
        If dr("Other2") = "" Then
            dr("Other2") = DBNull.Value
        End If
        If dr("Other3") = "" Then
            dr("Other3") = DBNull.Value
        End If
        dr("ELPosted") = _ELPosted
        dr("ShowMemoOnInvoice") = _ShowMemoOnInvoice
        dr("ShowMemoOnJournal") = _ShowMemoOnJournal
        ' ApprovedBy is written only when non-empty, so an unposted update leaves the approver
        ' already in the row.
        If _ApprovedBy <> "" Then dr("ApprovedBy") = _ApprovedBy
        dr("ApprovalStatus") = _ApprovalStatus
        ' LastUpdated is stored in UTC, converted from the server's local time.
        dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now()) 'Fix the time zone -- 6/2/2009
        ' Billable and extra are saved before the lock check, so any change it makes can be
        ' detected and written below.
        Dim li_BillableBeforeLock As Integer = _ELBillable
        Dim li_XtraBeforeLock As Integer = _ELXtra

        If LockAtContractAmount() = True Then
            _ReturnMessage = "You cannot update Expense Entry to this Project.Lock at contract amount Rule has been set to this Project."
            lb_NeedsRefresh = True
            Return False

        Else
            Dim strSQL As String
            ' Must run before _da_EL.Update, because it reads the amounts still stored for this
            ' ELID, subtracts them, and then adds the new ones.
            fp_RedoProjectAmtsChg(False, False)
            ' Journal rows linked to the entry are deleted and, when needed, recreated, so the
            ' journal follows the current memo.
            strSQL = "DELETE FROM ProjectJournal WHERE LinkID='"
            strSQL = strSQL & fp_SqlText(_ELID)
            strSQL = strSQL & "';"
            GeneralProcedures.gf_ExecuteQuery(Me._Connection, strSQL)

            ' Recreated only when the entry has a memo and ShowMemoOnJournal is nonzero; the unset
            ' value 99 counts as nonzero.
            If Not _ELMemoFlag = 0 And Not _ShowMemoOnJournal = 0 Then
                Dim pGuid As System.Guid = System.Guid.NewGuid
                Dim strTempGUID As String

                strTempGUID = pGuid.ToString

                ' Status -1 and JType 8 are written as given, and both dates go through MakeUSDATE
                ' with the delimiters of the current database.
                strSQL = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                strSQL = strSQL & "LinkID,LastUpdated) VALUES("

                If (_databaseType = DataBaseType.MSAccess) Then
                    strSQL = strSQL & " {guid {" & strTempGUID & "}},'"
                Else
                    strSQL = strSQL & " '{" & strTempGUID & "}','"
                End If
                strSQL = strSQL & fp_SqlText(_ProjectID) & "',"
                If (_databaseType = DataBaseType.SQL) Then
                    strSQL = strSQL & "'" & GeneralProcedures.MakeUSDATE(_ELDate) & "','"
                Else
                    strSQL = strSQL & "#" & GeneralProcedures.MakeUSDATE(_ELDate) & "#,'"
                End If
                strSQL = strSQL & fp_SqlText(_EmployeeID) & "','"
                ' The memo's quotes are doubled with Replace, the same escaping fp_SqlText
                ' applies.
                strSQL = strSQL & Replace(_ELMemo, "'", "''") & "',-1,8,'"
                strSQL = strSQL & fp_SqlText(_ELID) & "',"
                If (_databaseType = DataBaseType.SQL) Then
                    strSQL = strSQL & "'" & GeneralProcedures.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime((Now())), True) & "')"
                Else
                    strSQL = strSQL & "#" & GeneralProcedures.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime((Now())), True) & "#)"
                End If

                GeneralProcedures.gf_ExecuteQuery(Me._Connection, strSQL)

            End If

            ' Billable and extra are written back only if LockAtContractAmount changed them, since
            ' they were already copied into the row above.
            If _ELBillable <> li_BillableBeforeLock Or _ELXtra <> li_XtraBeforeLock Then
                dr("ELBillable") = _ELBillable
                dr("ELXtra") = _ELXtra
            End If
            dr.EndEdit()
            ' Update sends the edited row through the command builder's UPDATE, which matches on
            ' the key because of OverwriteChanges.
            _da_EL.Update(_dt_EL)
            _ReturnMessage = "Data updated successfully."

            Return True
        End If

    End Function

    ''' <summary>
    ''' Loads one ExpenseLog row into the fields, using the given ELID or, when that is empty, the
    ''' ELID already on the object. Returns False with ReturnMessage set when no row matches.
    ''' </summary>
    Public Function GetExpenseEntryDetails(Optional ByVal ELID As String = "") As Boolean
        Dim DtbExpEntry As DataTable

        If ELID = "" Then
            If _databaseType = DataBaseType.SQL Then
                ' The adapter built here has no command builder. Anything that later saves through
                ' _da_EL must rebuild it with GetELDataTableSchema first, as SaveRecord and
                ' UpdateExpenseEntry do.
                _da_EL = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM ExpenseLog WHERE ELID='{" & fp_GuidText(Me._ELID) & "}'", Me._Connection)
            Else
                _da_EL = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM ExpenseLog WHERE ELID={guid {" & fp_GuidText(Me._ELID) & "}}", Me._Connection)

            End If
        Else
            If _databaseType = DataBaseType.SQL Then
                _da_EL = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM ExpenseLog WHERE ELID='{" & fp_GuidText(ELID) & "}'", Me._Connection)
            Else
                _da_EL = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM ExpenseLog WHERE ELID={guid {" & fp_GuidText(ELID) & "}}", Me._Connection)
            End If
        End If

        DtbExpEntry = New DataTable
        ' Fill adds to the ExpenseEntryDetails table kept in _ds_EL, and the fields are read from
        ' its first row.
        _da_EL.Fill(_ds_EL, "ExpenseEntryDetails")
        DtbExpEntry = _ds_EL.Tables("ExpenseEntryDetails")
        If DtbExpEntry.Rows.Count <= 0 Then
            _ReturnMessage = "This Expense Entry does not exist."
            Return False

        Else
            With DtbExpEntry.Rows(0)
                _EmployeeID = .Item("EmployeeID") & ""
                _ProjectID = .Item("ProjectID") & ""
                _ExpID = .Item("ExpID") & ""

                If Not IsDBNull(.Item("ELCost")) Then
                    _ELCost = CDbl(.Item("ELCost"))
                Else
                    _ELCost = 0
                End If
                If Not IsDBNull(.Item("ELUnits")) Then
                    _ELUnits = CDbl(.Item("ELUnits"))
                Else
                    _ELUnits = 0
                End If
                _ELDescription = .Item("ELDescription") & ""
                ' ELDate has no null fallback, so the stored row must have a date.
                _ELDate = CDate(.Item("ELDate"))
                If Not IsDBNull(.Item("ELBilled")) Then
                    _ELBilled = CStr(.Item("ELBilled"))
                Else
                    ' A null ELBilled is read as the text "0".
                    _ELBilled = CStr(0)
                End If
                If Not IsDBNull(.Item("ELBillable")) Then
                    _ELBillable = CInt(.Item("ELBillable"))
                Else
                    _ELBillable = 0
                End If
                If Not IsDBNull(.Item("ELChgAmt")) Then
                    _ELChgAmt = CDbl(.Item("ELChgAmt"))
                Else
                    _ELChgAmt = 0

                End If
                ' A null memo becomes empty text, and a null markup becomes 0.
                _ELMemo = IIf(IsDBNull(.Item("ELMemo")) = True, "", .Item("ELMemo") & "") 'Error fix 1/3/05
                _ELMarkup = IIf(IsDBNull(.Item("ELMarkup")) = True, 0, .Item("ELMarkup"))

                If Not IsDBNull(.Item("ELMemoFlag")) Then
                    _ELMemoFlag = CInt(.Item("ELMemoFlag"))
                Else
                    _ELMemoFlag = 0
                End If
                If Not IsDBNull(.Item("ELTax1")) Then
                    _ELTax1 = CDbl(.Item("ELTax1"))
                Else
                    _ELTax1 = 0
                End If
                If Not IsDBNull(.Item("ELTax2")) Then
                    _ELTax2 = CDbl(.Item("ELTax2"))
                Else
                    _ELTax2 = 0

                End If
                If Not IsDBNull(.Item("ELTax3")) Then
                    _ELTax3 = CDbl(.Item("ELTax3"))
                Else
                    _ELTax3 = 0
                End If
                If Not IsDBNull(.Item("ELFlag1")) Then
                    _ELFlag1 = CInt(.Item("ELFlag1"))
                Else
                    _ELFlag1 = 0
                End If
                If Not IsDBNull(.Item("ELFlag2")) Then
                    _ELFlag2 = CInt(.Item("ELFlag2"))
                Else
                    _ELFlag2 = 0
                End If
                If Not IsDBNull(.Item("ELFlag3")) Then
                    _ELFlag3 = CInt(.Item("ELFlag3"))
                Else
                    _ELFlag3 = 0
                End If

                If Not IsDBNull(.Item("ELPosted")) Then
                    _ELPosted = CInt(.Item("ELPosted"))
                Else
                    _ELPosted = 0
                End If
                If Not IsDBNull(.Item("IsSub")) Then
                    _isSub = CInt(.Item("IsSub"))
                Else
                    _isSub = 0
                End If
                _Other1 = .Item("Other1") & ""
                _Other2 = .Item("Other2") & ""
                _Other3 = .Item("Other3") & ""
                If Not IsDBNull(.Item("DatePaid")) Then
                    _DatePaid = CDate(.Item("DatePaid"))
                Else
                    ' A null date becomes New Date, the default and minimum DateTime value.
                    _DatePaid = New Date
                End If
                If Not IsDBNull(.Item("CreatedOn")) Then
                    _CreatedOn = CDate(.Item("CreatedOn"))
                Else
                    _CreatedOn = New Date
                End If
                If Not IsDBNull(.Item("LastUpdated")) Then
                    _LastUpdated = CDate(.Item("LastUpdated"))
                Else
                    ' A null LastUpdated becomes the current UTC time.
                    _LastUpdated = TimeZone.CurrentTimeZone.ToUniversalTime((Now()))
                End If
                ' Nothing converts to 0 for the Integer field.
                _LineNumber = IIf(IsDBNull(.Item("LineNumber")), Nothing, .Item("LineNumber"))
                If Not IsDBNull(.Item("ELXtra")) Then
                    _ELXtra = CInt(.Item("ELXtra"))
                Else
                    ' A null ELXtra becomes -1, the same default a new entry has.
                    _ELXtra = -1
                End If

                _ApprovedBy = IIf(IsDBNull(.Item("ApprovedBy")), "", .Item("ApprovedBy"))
                If Not IsDBNull(.Item("ApprovalStatus")) Then
                    _ApprovalStatus = CInt(.Item("ApprovalStatus"))
                Else
                    _ApprovalStatus = 0
                End If

                If Not IsDBNull(.Item("ExpType")) Then
                    _ExpType = CStr(.Item("ExpType"))
                Else
                    _ExpType = Nothing
                End If

                If Not IsDBNull(.Item("ShowMemoOnInvoice")) Then
                    _ShowMemoOnInvoice = CInt(.Item("ShowMemoOnInvoice"))
                Else
                    ' A null ShowMemoOnInvoice reads as -1, while a null ShowMemoOnJournal reads
                    ' as 0.
                    _ShowMemoOnInvoice = -1
                End If
                If Not IsDBNull(.Item("ShowMemoOnJournal")) Then
                    _ShowMemoOnJournal = CInt(.Item("ShowMemoOnJournal"))
                Else
                    _ShowMemoOnJournal = 0
                End If

                If Not IsDBNull(.Item("ELTaxFlag")) Then
                    _ELTaxFlag = CInt(.Item("ELTaxFlag"))
                Else
                    _ELTaxFlag = 0
                End If

                If Not IsDBNull(.Item("WUD")) Then
                    _WUD = CDbl(.Item("WUD"))
                Else
                    ' A null WUD becomes 0, not the 1.0 a new entry starts with.
                    _WUD = 0
                End If

                If Not IsDBNull(.Item("IsProduct")) Then
                    _IsProduct = CInt(.Item("IsProduct"))
                Else
                    _IsProduct = 0
                End If

                If Not IsDBNull(.Item("Reimbursable")) Then
                    _Reimbursable = CInt(.Item("Reimbursable"))
                Else
                    _Reimbursable = 0
                End If
            End With
            Return True
        End If

    End Function

    ''' <summary>
    ''' Computes the charge as cost × units, raised by the markup percentage, plus tax on the
    ''' marked-up amount when _ELTaxFlag is set, and stores it through ELChargrAmt. Example: cost
    ''' 10, units 3 and markup 20 give 30 × 1.2 = 36. With the flag set and rates 5, 0, 0 the tax is
    ''' 36 × 0.05 = 1.8, and the charge is 37.8, rounded to Session("No_Decimals") places.
    ''' </summary>
    Private Sub fp_CalcELChgAmt()
        ' Any exception, such as a missing session value, is swallowed and leaves _ELChgAmt as it
        ' was.
        Try
            ''Added the mathround fn as the calculations are diff from the webexpense.asp file with the same calculations.
            ''June'22'07
            Dim pUnits As Double = _ELUnits
            Dim pCost As Double = _ELCost
            ' Markup and tax are held as percentages, hence the 0.01 factors; a negative tax rate
            ' counts as 0.
            Dim pMarkup As Double = _ELMarkup * 0.01
            Dim pELBillable As Boolean
            Dim pTax1 As Double
            Dim pTax2 As Double
            Dim pTax3 As Double

            pELBillable = CType(_ELBillable, Boolean)
            pTax1 = If(_ELTax1 > 0, _ELTax1 * 0.01, 0)
            pTax2 = If(_ELTax2 > 0, _ELTax2 * 0.01, 0)
            pTax3 = If(_ELTax3 > 0, _ELTax3 * 0.01, 0)

            ''Decimal place is converted as the Rounding in Sql and Ms Access is based on the LAste digit whether is greater 
            ''than 5 or not
            Dim li_CalcChg_Amt As Decimal   'Changed to decimal for round off
            Dim CalcChg_Amt As Decimal
            Dim li_Tax_Amt As Decimal

            'question is what does the contract consider for a tax
            'is the pre-tax a base for the tax i.e. tax equals tax rate x pre-tax amt? If yes
            'then the above is good
            'if no, the tax is computed from the entry i.e. the value of the sales, fees etc. and then 
            'the tax should equal tax rate x sales, fee etc.
            'Updated the below method Bcoz Tax should be calculated using tax rates
            'Earlier Expense Entry uses only Taxrate for calculation which is wrong 
            'Verify below method with ClsFeeHdrDetails.CalculateChgAmount function
            Dim li_MarkupAmt As Decimal
            CalcChg_Amt = CDec(pCost * pUnits)
            li_MarkupAmt = CalcChg_Amt
            li_MarkupAmt = CDec(li_MarkupAmt * (1 + pMarkup))
            ' With the flag at 0 no tax is added and the amount is not rounded; rounding happens
            ' only in the taxed branch.
            If _ELTaxFlag = 0 Then
                li_Tax_Amt = 0
                CalcChg_Amt = li_MarkupAmt
            Else
                li_Tax_Amt = CDec(li_MarkupAmt * (pTax1 + pTax2 + pTax3))
                CalcChg_Amt = li_MarkupAmt + li_Tax_Amt

                ' AwayFromZero rounds a midpoint up in size, for example 37.845 to 37.85 at two
                ' places, rather than to the even digit.
                CalcChg_Amt = CDec(Math.Round(CalcChg_Amt, HttpContext.Current.Session("No_Decimals"), MidpointRounding.AwayFromZero))
                li_Tax_Amt = CDec(Math.Round(li_Tax_Amt, HttpContext.Current.Session("No_Decimals"), MidpointRounding.AwayFromZero))
            End If

            ELChargrAmt = CalcChg_Amt


        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new ExpenseLog row from the fields and inserts it through the command builder,
    ''' using pGUID as ELID when given and a new GUID otherwise. Returns False with the exception
    ''' text in ErrorMessage when any step throws, for example a VendorBillID that is not a GUID.
    ''' </summary>
    Private Function SaveRecord(Optional ByVal pGUID As String = "") As Boolean
        Dim dr As DataRow
        Dim strSQL As String
        Dim strTempGUID As String
        Try


            ' Rebuilds the adapter and builder on an empty result, so Update has an INSERT command
            ' whatever GetExpenseEntryDetails did to _da_EL before.
            GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE 1=2;")
            dr = _dt_EL.NewRow
            If pGUID <> "" Then
                dr.Item("ELID") = New System.Guid(pGUID)
            Else
                dr.Item("ELID") = System.Guid.NewGuid
            End If
            ' _ELID takes the GUID's text, so the journal link below and the later
            ' fp_RedoProjectAmtsChg call refer to the saved row.
            _ELID = dr.Item("ELID").ToString
            dr.Item("EmployeeID") = _EmployeeID
            dr.Item("ProjectID") = _ProjectID
            dr.Item("ExpID") = _ExpID
            If _ELDescription <> "" Then
                dr.Item("ELDescription") = _ELDescription
            End If
            dr.Item("ELDate") = _ELDate
            dr.Item("ELTax1") = _ELTax1
            dr.Item("ELTax2") = _ELTax2
            dr.Item("ELTax3") = _ELTax3
            dr.Item("ELTaxFlag") = _ELTaxFlag
            dr.Item("IsSub") = _isSub
            ' An empty billed status is saved as "N".
            If _ELBilled = "" Then _ELBilled = "N"
            dr.Item("ELBilled") = _ELBilled
            dr.Item("ELBillable") = _ELBillable
            dr.Item("ELPosted") = _ELPosted
            dr.Item("ELCost") = _ELCost
            dr.Item("ELChgAmt") = _ELChgAmt
            dr.Item("ELUnits") = _ELUnits
            'The Markup value populated after saving the Entry -- 9/13/10
            dr.Item("ELMarkup") = _ELMarkup
            dr.Item("ELMemoFlag") = _ELMemoFlag
            ' Columns still at the unset value 99 are left unassigned in the new row.
            If _ShowMemoOnInvoice <> 99 Then dr.Item("ShowMemoOnInvoice") = _ShowMemoOnInvoice
            If _ShowMemoOnJournal <> 99 Then dr.Item("ShowMemoOnJournal") = _ShowMemoOnJournal
            If _ELMemo <> "" Then
                dr.Item("ELMemo") = _ELMemo
                ' A journal note mirrors the memo unless ShowMemoOnJournal is 0, and it is linked
                ' to the entry through LinkID = _ELID. It is inserted by its own command, before
                ' the ExpenseLog row is written by Update at the end.
                If _ShowMemoOnJournal <> 0 Then
                    Dim journalGuid As System.Guid = System.Guid.NewGuid
                    strTempGUID = journalGuid.ToString
                    strSQL = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                    strSQL = strSQL & "LinkID,LastUpdated) VALUES("
                    If (_databaseType = DataBaseType.MSAccess) Then
                        strSQL = strSQL & " {guid {" & strTempGUID & "}},'"
                    Else
                        strSQL = strSQL & " '{" & strTempGUID & "}','"
                    End If
                    strSQL = strSQL & fp_SqlText(_ProjectID) & "',"
                    If (_databaseType = DataBaseType.SQL) Then
                        strSQL = strSQL & "'" & GeneralProcedures.MakeUSDATE(_ELDate) & "','"
                    Else
                        strSQL = strSQL & "#" & GeneralProcedures.MakeUSDATE(_ELDate) & "#,'"
                    End If
                    strSQL = strSQL & fp_SqlText(_EmployeeID) & "','"
                    strSQL = strSQL & Replace(_ELMemo, "'", "''") & "',-1,8,'"
                    ' _ELID here is the text of a Guid, which has no quotes, so it is placed
                    ' without escaping.
                    strSQL = strSQL & _ELID & "',"

                    'Access date is getting updated wrongly, so the UTC date is formatted for each database
                    If (_databaseType = DataBaseType.MSAccess) Then
                        strSQL = strSQL & "#" & GeneralProcedures.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime((Now())), True) & "#)"
                    Else
                        strSQL = strSQL & "'" & GeneralProcedures.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime((Now())), True) & "')"
                    End If

                    GeneralProcedures.gf_ExecuteQuery(Me._Connection, strSQL)
                End If
            End If
            ' The vendor bill ID is parsed into a Guid; text that does not parse throws and ends
            ' in the catch below.
            If _VendorBillID <> "" Then dr.Item("VendorBillID") = New System.Guid(_VendorBillID)
            dr.Item("WUD") = _WUD
            ' LastUpdated and CreatedOn both take the current UTC time.
            dr.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime((Now()))
            If _ApprovedBy <> "" Then dr.Item("ApprovedBy") = _ApprovedBy
            dr.Item("ApprovalStatus") = _ApprovalStatus
            dr.Item("ELFlag1") = _ELFlag1
            dr.Item("ELFlag2") = _ELFlag2
            dr.Item("ELFlag3") = _ELFlag3
            dr.Item("ELPaid") = _ELPaid
            dr.Item("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime((Now()))
            If Not _ExpType Is Nothing Then dr.Item("ExpType") = _ExpType
            dr.Item("Other1") = _Other1
            dr.Item("Other2") = _Other2
            dr.Item("Other3") = _Other3
            ' Empty Other values are stored as NULL.
            If dr.Item("Other1") = "" Then
                dr.Item("Other1") = DBNull.Value
            End If
            If dr.Item("Other2") = "" Then
                dr.Item("Other2") = DBNull.Value
            End If
            If dr.Item("Other3") = "" Then
                dr.Item("Other3") = DBNull.Value
            End If
            dr.Item("IsProduct") = _IsProduct
            dr.Item("Reimbursable") = _Reimbursable
            dr.Item("ELXtra") = _ELXtra
            _dt_EL.Rows.Add(dr)
            ' Update inserts the rows in the Added state; rows left in _dt_EL from earlier fills
            ' are unchanged and are not sent again.
            _da_EL.Update(_dt_EL)
            _ReturnMessage = "Data saved successfully."
        Catch ex As Exception
            _ErrorMessage = "Error:--- " & ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Keeps the PROJECT running totals in step with this entry. It loads the project's six total
    ''' columns, subtracts the stored entry's amounts when isNewEntry is False, adds the current
    ''' field values unless lb_Delete is True, and writes the row back. Which columns change depends
    ''' on the billable flag. Errors inside are swallowed, so a failed adjustment leaves the totals
    ''' unchanged without telling the caller.
    ''' </summary>
    Private Sub fp_RedoProjectAmtsChg(Optional ByVal isNewEntry As Boolean = True, Optional ByVal lb_Delete As Boolean = False)
        Dim li_BillPartContract As Boolean
        Dim ls_ExpID As String
        Dim li_EntryBillable As Boolean
        Dim ls_EntryBilled As String
        Dim lb_BilledEntry As Boolean
        Dim curChgAmt As Double
        Dim curOrigChgAmt As Double = 0
        Dim curELID As String
        Dim li_ELChgAmt As Decimal

        Dim dBillableFlag As Boolean
        Dim strBillableFlag As String
        Dim lb_BillPart_of_Contract As Boolean = True
        Dim li_ELBillable As Short
        Dim li_Units As Double
        Dim li_ELCost As Decimal
        li_ELBillable = _ELBillable
        li_Units = _ELUnits
        li_ELCost = _ELCost
        li_ELChgAmt = _ELChgAmt
        Dim ds_exp As DataSet
        Dim da_exp As OleDbDataAdapter
        Dim cb_exp As OleDbCommandBuilder
        Dim lc_Units As Double
        Dim ldb_ChgAmt As Double
        Dim Strsql As String
        Dim lc_ProjectCost As String    '- Project.ProjectCost -- WP - WBS1
        Dim lc_TotalExpBillAmt As String    '- Project.calc_TotalExpBillAmt
        Dim lc_TotalAmtBillable As String   '- Project.calc_TotalAmtBillable
        Dim lc_TotalExpCostAmt As String
        Dim lc_TotNonReimbExpCost As String
        Dim lc_TotReimbExpCost As String
        Dim projRows() As System.Data.DataRow
        ds_exp = New DataSet
        Strsql = "SELECT ProjectID,calc_TotNonReimbExpCost,calc_TotReimbExpCost,calc_TotalExpCostAmt,calc_TotalExpBillAmt,ProjectCost,calc_TotalAmtBillable FROM PROJECT WHERE ProjectID = ?;"
        da_exp = New OleDbDataAdapter(Strsql, _Connection)
        ' The ? placeholder takes the project ID by position. The command builder over this
        ' adapter supplies the UPDATE used at the end.
        da_exp.SelectCommand.Parameters.AddWithValue("@ProjectID", _ProjectID & "")
        cb_exp = New OleDbCommandBuilder(da_exp)

        ' Fill runs outside the Try, so a failure here reaches the caller. A missing project row
        ' makes Rows(0) below throw inside the Try, which leaves the totals untouched.
        da_exp.Fill(ds_exp, "Proj")
        Try
            ' Starting totals come from the PROJECT row just filled into ds_exp, which also
            ' receives the results.
            lc_TotNonReimbExpCost = CType(CDbl(ds_exp.Tables("Proj").Rows(0)("calc_TotNonReimbExpCost")), String)
            lc_TotReimbExpCost = CType(CDbl(ds_exp.Tables("Proj").Rows(0)("calc_TotReimbExpCost")), String)
            lc_TotalExpCostAmt = CType(CDbl(ds_exp.Tables("Proj").Rows(0)("calc_TotalExpCostAmt")), String)
            lc_ProjectCost = CType(CDbl(ds_exp.Tables("Proj").Rows(0)("ProjectCost")), String)
            lc_TotalExpBillAmt = CType(CDbl(ds_exp.Tables("Proj").Rows(0)("calc_TotalExpBillAmt")), String)
            lc_TotalAmtBillable = CType(CDbl(ds_exp.Tables("Proj").Rows(0)("calc_TotalAmtBillable")), String)

            ' Any nonzero billable value counts as billable.
            dBillableFlag = CBool(li_ELBillable)
            strBillableFlag = CType(li_Units, String)

            ' Converting a Double to String never gives empty text, so lc_Units takes the entered
            ' units.
            If strBillableFlag = "" Then
                lc_Units = 1.0
            Else
                lc_Units = li_Units
            End If
            ' Cost part of the new amount: units × cost rounded to Session("No_Decimals") places,
            ' so 2 units at 12.5 give 25.
            ldb_ChgAmt = CDbl(FormatNumber(lc_Units * CDbl(li_ELCost), HttpContext.Current.Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
            If isNewEntry = False Then
                ' Reads the stored ELBillable, ELCost × ELUnits and ELChgAmt for this ELID, so it
                ' must run before the row is changed or deleted. When no row matches, nothing is
                ' read, and zero is taken from the non-billable columns.
                Dim strOriginalSQL As String = "SELECT ELBillable,(ELCost*ELUnits) AS OrginalAmount,ELChgAmt FROM ExpenseLog WHERE "
                If (_databaseType = DataBaseType.MSAccess) Then
                    strOriginalSQL = strOriginalSQL & "ELID={guid {" & fp_GuidText(_ELID) & "}};"
                ElseIf (_databaseType = DataBaseType.SQL) Then
                    strOriginalSQL = strOriginalSQL & "ELID='{" & fp_GuidText(_ELID) & "}';"
                End If
                Dim cmdGetDataV1 As New OleDbCommand(strOriginalSQL, Me._Connection)
                Dim DtbGetDataV1 As OleDbDataReader = cmdGetDataV1.ExecuteReader
                Try
                    While DtbGetDataV1.Read
                        lb_BilledEntry = CBool(DtbGetDataV1(0))
                        ' The stored cost amount is rounded to No_Decimals by formatting it as
                        ' currency and parsing it back.
                        curChgAmt = CDbl(FormatCurrency(CDbl(DtbGetDataV1(1)), HttpContext.Current.Session("No_Decimals")))
                        If Not IsDBNull(DtbGetDataV1(2)) Then curOrigChgAmt = CDbl(DtbGetDataV1(2))
                    End While
                Finally
                    DtbGetDataV1.Close()
                    cmdGetDataV1.Dispose()
                End Try
                ' A stored billable entry had its cost in the reimbursable, total-cost and
                ' project-cost columns and its charge in the two bill totals. A non-billable one
                ' had its cost in the non-reimbursable, total-cost and project-cost columns. The
                ' same amounts are taken back out here.
                Select Case lb_BilledEntry
                    Case lb_BillPart_of_Contract
                        'subtract original amount from CostToProject and BillAmount fields
                        lc_TotNonReimbExpCost = lc_TotNonReimbExpCost
                        lc_TotReimbExpCost = CType(CDbl(lc_TotReimbExpCost) - curChgAmt, String) 'ISSUE2.7
                        lc_TotalExpCostAmt = CType(CDbl(lc_TotalExpCostAmt) - curChgAmt, String) 'ISSUE2.7
                        lc_ProjectCost = CType(CDbl(lc_ProjectCost) - curChgAmt, String) 'ISSUE2.7
                        lc_TotalExpBillAmt = CType(CDbl(lc_TotalExpBillAmt) - curOrigChgAmt, String) 'ISSUE2.7
                        lc_TotalAmtBillable = CType(CDbl(lc_TotalAmtBillable) - curOrigChgAmt, String) 'ISSUE2.7

                    Case False
                        'subtract original amount from CostToProject fields
                        lc_TotNonReimbExpCost = CType(CDbl(lc_TotNonReimbExpCost) - curChgAmt, String) 'ISSUE2.7
                        lc_TotReimbExpCost = lc_TotReimbExpCost
                        lc_TotalExpCostAmt = CType(CDbl(lc_TotalExpCostAmt) - curChgAmt, String) 'ISSUE2.7
                        lc_ProjectCost = CType(CDbl(lc_ProjectCost) - curChgAmt, String) 'ISSUE2.7
                        lc_TotalExpBillAmt = lc_TotalExpBillAmt
                        lc_TotalAmtBillable = lc_TotalAmtBillable
                End Select

            End If

            ' Adds the new amounts with the same split. Example: a billable entry stored at cost
            ' 20 and charge 24, updated to cost 30 and charge 36, raises calc_TotReimbExpCost,
            ' calc_TotalExpCostAmt and ProjectCost by 10 and the two bill totals by 12.
            If lb_Delete = False Then
                Select Case dBillableFlag
                    Case lb_BillPart_of_Contract
                        'add new amount to BillAmt and CostAmt fields
                        lc_TotNonReimbExpCost = lc_TotNonReimbExpCost
                        lc_TotReimbExpCost = CType(CDbl(lc_TotReimbExpCost) + ldb_ChgAmt, String)
                        lc_TotalExpCostAmt = CType(CDbl(lc_TotalExpCostAmt) + ldb_ChgAmt, String)
                        lc_ProjectCost = CType(CDbl(lc_ProjectCost) + ldb_ChgAmt, String)
                        lc_TotalExpBillAmt = CType(CDbl(lc_TotalExpBillAmt) + li_ELChgAmt, String)
                        lc_TotalAmtBillable = CType(CDbl(lc_TotalAmtBillable) + li_ELChgAmt, String)

                    Case False
                        lc_TotNonReimbExpCost = CType(CDbl(lc_TotNonReimbExpCost) + ldb_ChgAmt, String)
                        lc_TotReimbExpCost = lc_TotReimbExpCost
                        lc_TotalExpCostAmt = CType(CDbl(lc_TotalExpCostAmt) + ldb_ChgAmt, String)
                        lc_ProjectCost = CType(CDbl(lc_ProjectCost) + ldb_ChgAmt, String)
                        lc_TotalExpBillAmt = lc_TotalExpBillAmt
                        lc_TotalAmtBillable = lc_TotalAmtBillable
                End Select
            End If
            ' The totals, held as text, are written into the filled row and saved; a failure of
            ' the Update is swallowed.
            projRows = ds_exp.Tables("Proj").Select("ProjectID = '" & fp_SqlText(_ProjectID) & "'")
            If projRows.Length > 0 Then
                projRows(0).BeginEdit()
                projRows(0)("calc_TotNonReimbExpCost") = lc_TotNonReimbExpCost
                projRows(0)("calc_TotReimbExpCost") = lc_TotReimbExpCost
                projRows(0)("calc_TotalExpCostAmt") = lc_TotalExpCostAmt
                projRows(0)("ProjectCost") = lc_ProjectCost
                projRows(0)("calc_TotalExpBillAmt") = lc_TotalExpBillAmt
                projRows(0)("calc_TotalAmtBillable") = lc_TotalAmtBillable
                projRows(0).EndEdit()
                Try
                    da_exp.Update(ds_exp.Tables("Proj"))
                Catch ex As Exception

                End Try
            End If

            Exit Sub
        Catch ex As Exception
        Finally
            projRows = Nothing
        End Try
    End Sub

    ''Created the below fn to check the Budget depending on StopAtLimit and StopatLimit flag SkipELEVal--
    ''09/15/08
    Private Function LockAtContractAmount() As Boolean

        'This fn is prevent entries when over hours budget only ,when the flag on project "contract at hours/expense". 
        'We are not dealing with amounts in this fn.

        Try
            ' Returns True to block the entry when PreventTEEL is set, or when the nonzero
            ' contract budget ProjectConAmt is exceeded and StopatLimit is nonzero. If the project
            ' is over budget and neither stops nor skips validation, and expenses are not part of
            ' the contract, the entry is made billable and extra. An exception is stored in
            ' ErrorMessage and, like any other path that reaches the end, returns False.
            Dim amtTotLaborBillAmtWOExtra As Double
            If Not IsDBNull(_ProjectTable.Rows(0)("calc_TotalLaborBillAmtWOExtra")) Then
                amtTotLaborBillAmtWOExtra = CType(_ProjectTable.Rows(0)("calc_TotalLaborBillAmtWOExtra"), Double)
            Else
                amtTotLaborBillAmtWOExtra = 0
            End If
            Dim amtTotNonReimbExpCost As Double
            If Not IsDBNull(_ProjectTable.Rows(0)("calc_TotNonReimbExpCost")) Then
                amtTotNonReimbExpCost = CType(_ProjectTable.Rows(0)("calc_TotNonReimbExpCost"), Double)
            Else
                amtTotNonReimbExpCost = 0
            End If
            Dim amtBudget As Double 'Project.ProjectConAmt
            If Not IsDBNull(_ProjectTable.Rows(0)("ProjectConAmt")) Then
                amtBudget = CType(_ProjectTable.Rows(0)("ProjectConAmt"), Double)
            Else
                amtBudget = 0
            End If
            Dim amtTotReimbExpCost As Double
            If Not IsDBNull(_ProjectTable.Rows(0)("calc_TotReimbExpCost")) Then
                amtTotReimbExpCost = CType(_ProjectTable.Rows(0)("calc_TotReimbExpCost"), Double)
            Else
                amtTotReimbExpCost = 0
            End If

            ' PreventTEEL is checked here as well, so even an update within the same project is
            ' blocked by it.
            If _ProjectTable.Rows(0)("PreventTEEL") = -1 Then
                _ReturnMessage = "You cannot record entries, because Prevent TE/EL rule is set ON for the selected project."
                Return True
            End If

            'Analysis budget must be exceeded to enforce flag
            ''Only check Expense amounts for limits if it applies to the ExpPartOfContract...otherwise it doesn't
            'Note: these variables are calculated for nonMarketing and marketing items.
            ' mtotbillamtept includes the sum of the billable and nonbillable amts
            ' so EvaluateTEBillableOnly=0 indicates bill + nonbill amounts are counted
            If amtBudget <> 0 Then
                ' Spending = the project's amount from gp_ContractAmountSpent, plus this entry
                ' from ff_ContractAmountSpentByCurrentEntry, minus this entry's stored amount from
                ' fp_OriginalAmount, so an update is not counted twice. Example: budget 1000,
                ' spent 950, entry 80 and stored 30 give 1000, which is not over; with nothing
                ' stored, the same entry gives 1030, which is over.
                Dim amtltdCur As Double
                Dim am_ltdExtras As Double
                GeneralProcedures.gp_ContractAmountSpent(CType(_ProjectTable.Rows(0)("ProjectID"), String), _EvaluateTEBillableOnly, CType(_ProjectTable.Rows(0)("ExpPartofContract"), Boolean), amtltdCur, am_ltdExtras)
                amtltdCur = amtltdCur + ff_ContractAmountSpentByCurrentEntry(CType(_ProjectTable.Rows(0)("ExpPartofContract"), Boolean))
                amtltdCur = amtltdCur - fp_OriginalAmount(CType(_ProjectTable.Rows(0)("ProjectID"), String), CType(_ProjectTable.Rows(0)("ExpPartofContract"), Boolean), Me._ELID)
                If amtBudget < amtltdCur Then
                    ' Any nonzero StopatLimit blocks an over-budget entry.
                    If _ProjectTable.Rows(0)("StopatLimit") <> 0 Then
                        _ReturnMessage = "Settings for this project prevent entries when over-budget."
                        Return True
                    End If

                    ' With no stop and validation not skipped, entries outside the contract are
                    ' made billable and, once billable, are marked extra with ELXtra -1, which
                    ' drops them from the ELXtra=0 budget sums.
                    If (_ProjectTable.Rows(0)("StopatLimit") = 0) And (_ProjectTable.Rows(0)("SkipELEVal") = 0) Then
                        If _ProjectTable.Rows(0)("ExpPartofContract") = 0 Then
                            If _ELBillable = 0 Then
                                _ELBillable = -1
                            End If
                            If _ELBillable = -1 Then
                                _ELXtra = -1
                            End If
                        End If
                        Return False

                    End If
                    If (_ProjectTable.Rows(0)("StopatLimit") = 0) And (_ProjectTable.Rows(0)("SkipELEVal") <> 0) Then
                        Return False

                    End If
                End If
            End If

        Catch ex As Exception
            _ErrorMessage = ex.Message
        End Try

    End Function

    ''Made public fn to access it from the ExpHistory.aspx.vb file
    Public Function fp_OriginalAmount(ByVal ls_ProjectID As String, ByVal lb_ExpPartOfContractAmt As Boolean, ByVal ls_CurELID As String) As Double
        ' Returns the stored amount of one entry as it counts toward the contract. It applies the
        ' same rules as ff_ContractAmountSpentByCurrentEntry, so LockAtContractAmount can cancel
        ' the entry's old share. Outside the contract the amount is ELCost × ELUnits of a
        ' non-extra row, further limited to billable rows when EvaluateTEBillableOnly is set.
        ' Inside the contract, billable non-extra rows also get markup and tax.
        Dim ls_AddandMkpAndTax As String
        Dim ManageLoss As Double = 0
        ' Both IDs are escaped or canonicalised here because they are concatenated into the SQL.
        ls_ProjectID = fp_SqlText(ls_ProjectID)
        ls_CurELID = fp_GuidText(ls_CurELID)
        ''Add cost + markup and reimb. and non-reimb. because cost/charge amouts
        If lb_ExpPartOfContractAmt = False Then
            If _EvaluateTEBillableOnly = False Then
                ls_AddandMkpAndTax = " SELECT SUM(ELCost*ELUnits) as Amount"
                ls_AddandMkpAndTax &= " From ExpenseLog"
                ls_AddandMkpAndTax &= " Where ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"
                If (_databaseType = DataBaseType.MSAccess) Then
                    ls_AddandMkpAndTax &= " AND ELID={guid {" & ls_CurELID & "}};"
                Else
                    ls_AddandMkpAndTax &= " AND ELID='{" & ls_CurELID & "}';"
                End If

            Else
                ls_AddandMkpAndTax = " SELECT SUM(ELCost*ELUnits) as Amount"
                ls_AddandMkpAndTax &= " From ExpenseLog"
                ls_AddandMkpAndTax &= " Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"
                If (_databaseType = DataBaseType.MSAccess) Then
                    ls_AddandMkpAndTax &= " AND ELID={guid {" & ls_CurELID & "}};"
                Else
                    ls_AddandMkpAndTax &= " AND ELID='{" & ls_CurELID & "}';"
                End If
            End If
            ''Just read the result
            Dim ls_Result As String = GeneralProcedures.gf_ExecuteQueryScalar(ls_AddandMkpAndTax, Me._Connection)

            ' An empty result string gives 0; any other text must parse as a number.
            If ls_Result <> "" Then
                ManageLoss = CType(ls_Result, Double)
            Else
                ManageLoss = 0
            End If

        Else
            If _EvaluateTEBillableOnly = False Then

                ' UNION ALL keeps both partial sums, the non-billable cost and the billable cost
                ' with markup and tax, and the outer SUM adds them. A part with no matching row
                ' contributes NULL, which SUM skips.
                ls_AddandMkpAndTax = " SELECT SUM(U.Amount) AS TotalAmount FROM (SELECT SUM(ELCost*ELUnits)  as Amount"
                ls_AddandMkpAndTax &= " From ExpenseLog"
                ls_AddandMkpAndTax &= " Where ELBillable=0 AND ProjectID='" & ls_ProjectID & "'"
                If _databaseType = DataBaseType.MSAccess Then
                    ls_AddandMkpAndTax &= " AND ELID={guid {" & ls_CurELID & "}}"
                Else
                    ls_AddandMkpAndTax &= " AND ELID='{" & ls_CurELID & "}'"

                End If
                ls_AddandMkpAndTax &= " UNION ALL"
                ' Per row: cost × units, plus the markup percent of that, plus the summed tax
                ' percent of the marked-up amount. For example, cost 10, units 3, markup 20 and
                ' taxes 5, 0, 0 give 30 + 6 + 1.8 = 37.8.
                ls_AddandMkpAndTax &= " SELECT SUM((ELCost*ELUnits) + (ELCost*ELUnits*(ELMarkup/100)) + (((ELCost*ELUnits)+ (ELCost*ELUnits*(ELMarkup/100)))*((ELTax1+ELTax2+ELTax3)/100))  )  as Amount"
                ls_AddandMkpAndTax &= " From ExpenseLog"
                ls_AddandMkpAndTax &= " Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"
                If _databaseType = DataBaseType.MSAccess Then
                    ls_AddandMkpAndTax &= " AND ELID={guid {" & ls_CurELID & "}}) AS U;"
                Else
                    ls_AddandMkpAndTax &= " AND ELID='{" & ls_CurELID & "}') AS U;"
                End If

                ''Just read the result
                Dim ls_Result As String = GeneralProcedures.gf_ExecuteQueryScalar(ls_AddandMkpAndTax, Me._Connection)
                If ls_Result <> "" Then
                    ManageLoss = CType(ls_Result, Double)
                Else
                    ManageLoss = 0
                End If
            Else

                ls_AddandMkpAndTax = " SELECT SUM((ELCost*ELUnits) + (ELCost*ELUnits*(ELMarkup/100)) + (((ELCost*ELUnits)+ (ELCost*ELUnits*(ELMarkup/100)))*((ELTax1+ELTax2+ELTax3)/100))  )  as Amount"
                ls_AddandMkpAndTax &= " From ExpenseLog Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"
                If _databaseType = DataBaseType.MSAccess Then
                    ls_AddandMkpAndTax &= " AND ELID={guid {" & ls_CurELID & "}};"
                Else
                    ls_AddandMkpAndTax &= " AND ELID='{" & ls_CurELID & "}';"

                End If
                ''Just read the result
                Dim ls_Result As String = GeneralProcedures.gf_ExecuteQueryScalar(ls_AddandMkpAndTax, Me._Connection)

                If ls_Result <> "" Then
                    ManageLoss = CType(ls_Result, Double)
                Else
                    ManageLoss = 0
                End If

            End If
        End If
        Return ManageLoss
    End Function

    ''Create this fn To calculate the BUdget spent by the current entry.---
    ''Include markup and Tax in project budget summary amount totals---10/13/10
    Private Function ff_ContractAmountSpentByCurrentEntry(ByVal lb_ExpPartOfContractAmt As Boolean) As Double
        ' Prices the in-memory entry the way fp_OriginalAmount prices the stored one. Unlike
        ' fp_CalcELChgAmt, it adds tax whenever rates are set without looking at _ELTaxFlag, and
        ' it rounds nothing.
        Dim lb_HideInvoice As Boolean
        Dim ManageLoss As Double = 0
        ''Add cost + markup and reimb. and non-reimb. because cost/charge amouts
        If lb_ExpPartOfContractAmt = False Then
            If _EvaluateTEBillableOnly = False Then
                ' Outside the contract only cost × units counts, and only for non-extra entries
                ' (ELXtra 0), further limited to billable ones when EvaluateTEBillableOnly is set.
                ' The default _ELXtra of -1 contributes 0.
                If _ELXtra = 0 Then
                    ManageLoss = (_ELCost * _ELUnits)
                End If
            Else
                If _ELBillable = -1 And _ELXtra = 0 Then
                    ManageLoss = (_ELCost * _ELUnits)
                End If
            End If

        Else
            If _EvaluateTEBillableOnly = False Then
                ' Inside the contract a non-billable entry counts at cost whatever its ELXtra,
                ' while a billable non-extra entry counts with markup and tax, as in the example
                ' at fp_OriginalAmount.
                If _ELBillable = 0 Then
                    ManageLoss = (_ELCost * _ELUnits)
                ElseIf _ELBillable = -1 And _ELXtra = 0 Then
                    ManageLoss = (_ELCost * _ELUnits) + (_ELCost * _ELUnits * (_ELMarkup / 100)) + (((_ELCost * _ELUnits) + (_ELCost * _ELUnits * (_ELMarkup / 100))) * ((_ELTax1 + _ELTax2 + _ELTax3) / 100))
                End If
            Else
                If _ELBillable = -1 And _ELXtra = 0 Then
                    ManageLoss = (_ELCost * _ELUnits) + (_ELCost * _ELUnits * (_ELMarkup / 100)) + (((_ELCost * _ELUnits) + (_ELCost * _ELUnits * (_ELMarkup / 100))) * ((_ELTax1 + _ELTax2 + _ELTax3) / 100))
                End If
            End If
        End If

        Return ManageLoss
    End Function

    ''' <summary>
    ''' Doubles single quotes for both SQL literals and DataTable filter expressions; a Nothing
    ''' value becomes empty text through the &amp; "" step.
    ''' </summary>
    Private Shared Function fp_SqlText(ByVal value As String) As String
        Return Replace(value & "", "'", "''")
    End Function

    ''' <summary>
    ''' Returns the GUID in its standard hyphenated form without braces, which the callers wrap in
    ''' {guid {...}} or '{...}'. Text that does not parse as a GUID gives an empty string.
    ''' </summary>
    Private Shared Function fp_GuidText(ByVal value As String) As String
        Dim parsed As System.Guid
        If System.Guid.TryParse(value, parsed) Then
            Return parsed.ToString()
        End If
        Return String.Empty
    End Function

#End Region

End Class
End Namespace
