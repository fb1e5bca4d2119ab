Imports System.Data
Imports System.Data.OleDb
Imports System.Web


Namespace DORVEDOR_TimeEntry
''' <summary>
''' One time entry (a row of TimeEntry). It loads, inserts, updates and deletes the row, fills bill
''' and cost rates the caller left at 0 (RatesForTimeEntry), rounds the bill hours up to the
''' minimum time increment, and refuses hours beyond the control hours set for the employee on
''' the project and activity when the project stops at its control limits.
''' </summary>
Public Class TimeEntry

#Region "Private Variables"
    Private _TEID As String = String.Empty
    Private _EmployeeID As String = String.Empty
    Private _ProjectID As String = String.Empty
    Private _ProjectName As String = String.Empty
    Private _ActivityID As String = String.Empty
    Private _TEDate As Date
    Private _TEDescription As String = String.Empty
    Private _TEHours As Double = 0.0
    Private _aHours As Double = 0.0
    Private _TEBillRate As Double = 0.0
    Private _TECostRate As Double = 0.0
    Private _TETax1 As Double = 0.0
    Private _TETax2 As Double = 0.0
    Private _TETax3 As Double = 0.0
    Private _TEBill As Integer = 0
    Private _TEOT As Integer = 0
    Private _TEXtraWork As Integer = 0
    Private _TECompTime As Integer = 0
    Private _TEPosted As Integer = 0
    Private _TEBillStatus As String = String.Empty
    Private _TEMemo As String = String.Empty
    Private _TEFlag1 As Integer = 0
    Private _TEFlag2 As Integer = 0
    Private _TEFlag3 As Integer = 0
    Private _Other1 As String = String.Empty
    Private _Other2 As String = String.Empty
    Private _Other3 As String = String.Empty
    Private _TEOther1 As String = String.Empty
    ''' <summary>
    ''' A Date, or DBNull when the entry has no start (stop) time.
    ''' </summary>
    Private _StartTime As Object = DBNull.Value
    Private _StopTime As Object = DBNull.Value
    Private _isSub As Integer = 0
    Private _ApprovedBy As String = String.Empty
    Private _ApprovalStatus As Integer = 0
    ''' <summary>
    ''' 99 marks "not set", as in ExpenseEntry. The Boolean properties read it as True, and the
    ''' column is written as NULL while it is 99.
    ''' </summary>
    Private _ShowMemoOnInvoice As Integer = 99
    Private _ShowMemoOnJournal As Integer = 99
    ''' <summary>
    ''' True once a caller assigns TEHours; only then are the bill hours kept as given instead of
    ''' being taken from aHours.
    ''' </summary>
    Private _TEHoursSet As Boolean = False
    Private _aHoursSet As Boolean = False
    ''' <summary>
    ''' Employee, project and activity of the row as GetTimeEntryDetails read it, so an update can
    ''' tell whether the hours move to another control limit.
    ''' </summary>
    Private _LoadedKey As String = String.Empty
#End Region

#Region "Data Objects"
    Private _Connection As System.Data.OleDb.OleDbConnection = Nothing
    Private _databaseType As BQENUMS.DORVEDOR_DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess
    Private _ProjectTable As DataTable = Nothing
    Private _EmployeeTable As DataTable = Nothing
    Private _ActivityTable As DataTable = Nothing
    Private _GeneralTimeEntry As GeneralTimeEntry = Nothing
    Private _GetCorrectRates As RatesForTimeEntry = Nothing
#End Region

#Region "Properties"
    Private _ReturnMessage As String = String.Empty
    Private _InsertedGUIDArray As String = String.Empty
    Private _SSTimeIncr As String = "15"
    Private _MinimumTimeIncrement As Decimal = 0D
    Private _AllowOverTime As Boolean = True
    Private _EvaluateTEBillableOnly As Boolean = False
    Private _EvaluateApplyToBHoursOnly As Boolean = False
    Private _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False

    Public Property TEID() As String
        Get
            TEID = _TEID
        End Get
        Set(ByVal Value As String)
            _TEID = Value & ""
        End Set
    End Property
    ''' <summary>
    ''' Comes from the stored row or from EmployeeTable.
    ''' </summary>
    Public ReadOnly Property EmployeeID() As String
        Get
            EmployeeID = _EmployeeID
        End Get
    End Property
    ''' <summary>
    ''' Comes from the stored row or from ProjectTable.
    ''' </summary>
    Public ReadOnly Property ProjectID() As String
        Get
            ProjectID = _ProjectID
        End Get
    End Property
    Public ReadOnly Property ProjectName() As String
        Get
            ProjectName = _ProjectName
        End Get
    End Property
    ''' <summary>
    ''' Comes from the stored row or from ActivityTable.
    ''' </summary>
    Public ReadOnly Property ActivityID() As String
        Get
            ActivityID = _ActivityID
        End Get
    End Property
    Public Property EmployeeTable As System.Data.DataTable
        Get
            EmployeeTable = _EmployeeTable
        End Get
        Set(ByVal value As System.Data.DataTable)
            _EmployeeTable = value
            ' Also overwrites EmployeeID from the first row; a missing or empty table keeps it.
            If fp_HasRow(_EmployeeTable) Then
                _EmployeeID = _EmployeeTable.Rows(0)("EmployeeID") & ""
            End If
        End Set
    End Property
    Public Property ProjectTable As System.Data.DataTable
        Get
            ProjectTable = _ProjectTable
        End Get
        Set(ByVal value As System.Data.DataTable)
            _ProjectTable = value
            ' Also overwrites ProjectID and ProjectName from the first row.
            If fp_HasRow(_ProjectTable) Then
                _ProjectID = _ProjectTable.Rows(0)("ProjectID") & ""
                _ProjectName = _ProjectTable.Rows(0)("ProjectName") & ""
            End If
        End Set
    End Property
    Public Property ActivityTable As System.Data.DataTable
        Get
            ActivityTable = _ActivityTable
        End Get
        Set(ByVal value As System.Data.DataTable)
            _ActivityTable = value
            ' Also overwrites ActivityID from the first row.
            If fp_HasRow(_ActivityTable) Then
                _ActivityID = _ActivityTable.Rows(0)("ActivityID") & ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Tells the general activities (vacation, sick, holiday, comp time) apart for the overtime
    ''' rate rule.
    ''' </summary>
    Public Property GeneralTimeEntry() As GeneralTimeEntry
        Get
            GeneralTimeEntry = _GeneralTimeEntry
        End Get
        Set(ByVal Value As GeneralTimeEntry)
            _GeneralTimeEntry = Value
        End Set
    End Property
    ''' <summary>
    ''' When set, rates left at 0 are filled in by it on insert and update.
    ''' </summary>
    Public Property GetCorrectRates() As RatesForTimeEntry
        Get
            GetCorrectRates = _GetCorrectRates
        End Get
        Set(ByVal Value As RatesForTimeEntry)
            _GetCorrectRates = Value
        End Set
    End Property
    ''' <summary>
    ''' Actual hours.
    ''' </summary>
    Public Property aHours() As Double
        Get
            aHours = _aHours
        End Get
        Set(ByVal Value As Double)
            _aHours = Value
            _aHoursSet = True
        End Set
    End Property
    ''' <summary>
    ''' Bill hours. Left unset, they are aHours rounded up to MinimumTimeIncrement.
    ''' </summary>
    Public Property TEHours() As Double
        Get
            TEHours = _TEHours
        End Get
        Set(ByVal Value As Double)
            _TEHours = Value
            _TEHoursSet = True
        End Set
    End Property
    Public Property TEDate() As Date
        Get
            TEDate = _TEDate
        End Get
        Set(ByVal Value As Date)
            _TEDate = Value
        End Set
    End Property
    ''' <summary>
    ''' TEBill: -1 billable, 0 not.
    ''' </summary>
    Public Property Billable() As Integer
        Get
            Billable = _TEBill
        End Get
        Set(ByVal Value As Integer)
            _TEBill = Value
        End Set
    End Property
    ''' <summary>
    ''' TEPosted: -1 approved (posted), 0 not.
    ''' </summary>
    Public Property IsApproved() As Integer
        Get
            IsApproved = _TEPosted
        End Get
        Set(ByVal Value As Integer)
            _TEPosted = Value
        End Set
    End Property
    ''' <summary>
    ''' 0 not submitted, 1 submitted, 2 approved.
    ''' </summary>
    Public Property ApprovalStatus() As Integer
        Get
            ApprovalStatus = _ApprovalStatus
        End Get
        Set(ByVal Value As Integer)
            _ApprovalStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept, upper-cased, only on an approved entry, as in ExpenseEntry.
    ''' </summary>
    Public Property ApprovedBy() As String
        Get
            ApprovedBy = _ApprovedBy
        End Get
        Set(ByVal Value As String)
            _ApprovedBy = Value & ""
        End Set
    End Property
    Public Property BillRate() As Double
        Get
            BillRate = _TEBillRate
        End Get
        Set(ByVal Value As Double)
            _TEBillRate = Value
        End Set
    End Property
    Public Property CostRate() As Double
        Get
            CostRate = _TECostRate
        End Get
        Set(ByVal Value As Double)
            _TECostRate = Value
        End Set
    End Property
    Public Property Tax1() As Double
        Get
            Tax1 = _TETax1
        End Get
        Set(ByVal Value As Double)
            _TETax1 = Value
        End Set
    End Property
    Public Property Tax2() As Double
        Get
            Tax2 = _TETax2
        End Get
        Set(ByVal Value As Double)
            _TETax2 = Value
        End Set
    End Property
    Public Property Tax3() As Double
        Get
            Tax3 = _TETax3
        End Get
        Set(ByVal Value As Double)
            _TETax3 = Value
        End Set
    End Property
    Public Property Flag1() As Integer
        Get
            Flag1 = _TEFlag1
        End Get
        Set(ByVal Value As Integer)
            _TEFlag1 = Value
        End Set
    End Property
    Public Property Flag2() As Integer
        Get
            Flag2 = _TEFlag2
        End Get
        Set(ByVal Value As Integer)
            _TEFlag2 = Value
        End Set
    End Property
    Public Property Flag3() As Integer
        Get
            Flag3 = _TEFlag3
        End Get
        Set(ByVal Value As Integer)
            _TEFlag3 = Value
        End Set
    End Property
    ''' <summary>
    ''' Left empty on insert, it is the activity's description.
    ''' </summary>
    Public Property Description() As String
        Get
            Description = _TEDescription
        End Get
        Set(ByVal Value As String)
            _TEDescription = Value & ""
        End Set
    End Property
    Public Property Memo() As String
        Get
            Memo = _TEMemo
        End Get
        Set(ByVal Value As String)
            _TEMemo = Value & ""
        End Set
    End Property
    Public Property Other1() As String
        Get
            Other1 = _Other1
        End Get
        Set(ByVal value As String)
            _Other1 = value & ""
        End Set
    End Property
    Public Property Other2() As String
        Get
            Other2 = _Other2
        End Get
        Set(ByVal value As String)
            _Other2 = value & ""
        End Set
    End Property
    Public Property Other3() As String
        Get
            Other3 = _Other3
        End Get
        Set(ByVal value As String)
            _Other3 = value & ""
        End Set
    End Property
    ''' <summary>
    ''' The time entry's own custom field (Session("HasCustomField1")).
    ''' </summary>
    Public Property TEOther1() As String
        Get
            TEOther1 = _TEOther1
        End Get
        Set(ByVal value As String)
            _TEOther1 = value & ""
        End Set
    End Property
    ''' <summary>
    ''' TEXtraWork: -1 extra work, 0 not.
    ''' </summary>
    Public Property ExtraWork() As Integer
        Get
            ExtraWork = _TEXtraWork
        End Get
        Set(ByVal Value As Integer)
            _TEXtraWork = Value
        End Set
    End Property
    ''' <summary>
    ''' TEOT. Only kept when AllowOverTime is True.
    ''' </summary>
    Public Property IsOverTime() As Boolean
        Get
            IsOverTime = (_TEOT <> 0)
        End Get
        Set(ByVal Value As Boolean)
            _TEOT = If(Value, -1, 0)
        End Set
    End Property
    Public ReadOnly Property IsCompTime() As Boolean
        Get
            IsCompTime = (_TECompTime <> 0)
        End Get
    End Property
    ''' <summary>
    ''' TEBillStatus: "N" not billed (a new entry), "L" in a bill review, "P" billed.
    ''' </summary>
    Public ReadOnly Property BillStatus() As String
        Get
            BillStatus = _TEBillStatus
        End Get
    End Property
    ''' <summary>
    ''' A Date, or DBNull when there is none. Takes a Date or date text; Nothing, "" and the bare
    ''' time #12:00:00 AM# (Date.MinValue) mean no time.
    ''' </summary>
    Public Property StartTime() As Object
        Get
            StartTime = _StartTime
        End Get
        Set(ByVal Value As Object)
            _StartTime = fp_TimeValue(Value)
        End Set
    End Property
    Public Property StopTime() As Object
        Get
            StopTime = _StopTime
        End Get
        Set(ByVal Value As Object)
            _StopTime = fp_TimeValue(Value)
        End Set
    End Property
    ''' <summary>
    ''' The minute step of the start and stop time lists (Session("SSTimeIncr")). The times are
    ''' stored as given.
    ''' </summary>
    Public Property SSTimeIncr() As String
        Get
            SSTimeIncr = _SSTimeIncr
        End Get
        Set(ByVal Value As String)
            _SSTimeIncr = Value & ""
        End Set
    End Property
    ''' <summary>
    ''' The hour step bill hours are rounded up to; 0 means no rounding.
    ''' </summary>
    Public Property MinimumTimeIncrement() As Decimal
        Get
            MinimumTimeIncrement = _MinimumTimeIncrement
        End Get
        Set(ByVal Value As Decimal)
            _MinimumTimeIncrement = Value
        End Set
    End Property
    ''' <summary>
    ''' Whether the user may record overtime (Session("gi_TEAllow_OT")). When False the entry is
    ''' saved as regular time.
    ''' </summary>
    Public Property AllowOverTime() As Boolean
        Get
            AllowOverTime = _AllowOverTime
        End Get
        Set(ByVal Value As Boolean)
            _AllowOverTime = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting FRMTIMECARD_EVALTEBILLABLEHRSONLY: only billable entries are held to the control
    ''' hours.
    ''' </summary>
    Public Property EvaluateTEBillableOnly() As Boolean
        Get
            EvaluateTEBillableOnly = _EvaluateTEBillableOnly
        End Get
        Set(ByVal Value As Boolean)
            _EvaluateTEBillableOnly = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting FRMTIMECARD_B_HOURS_ONLY: the minimum time increment is applied to billable
    ''' entries only; a non-billable entry keeps its actual hours as bill hours.
    ''' </summary>
    Public Property EvaluateApplyToBHoursOnly() As Boolean
        Get
            EvaluateApplyToBHoursOnly = _EvaluateApplyToBHoursOnly
        End Get
        Set(ByVal Value As Boolean)
            _EvaluateApplyToBHoursOnly = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, overtime on a general activity (GEN:COMP/VAC/SICK/HOL) is charged at the
    ''' regular rates.
    ''' </summary>
    Public Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
        Get
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
        End Get
        Set(ByVal Value As Boolean)
            _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = Value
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
    ''' <summary>
    ''' -1 when the employee is a subcontractor, 0 otherwise.
    ''' </summary>
    Public Property IsSub() As Integer
        Get
            IsSub = _isSub
        End Get
        Set(ByVal Value As Integer)
            _isSub = Value
        End Set
    End Property
    Public ReadOnly Property ReturnMessage() As String
        Get
            ReturnMessage = _ReturnMessage
        End Get
    End Property
    ''' <summary>
    ''' The TEID of the row the last InsertTimeEntry wrote.
    ''' </summary>
    Public Property InsertedGUIDArray() As String
        Get
            InsertedGUIDArray = _InsertedGUIDArray
        End Get
        Set(ByVal Value As String)
            _InsertedGUIDArray = Value
        End Set
    End Property
#End Region

#Region "Constructors"

    Public Sub New(ByVal Connection As System.Data.OleDb.OleDbConnection, ByVal DatabaseType As BQENUMS.DORVEDOR_DataBaseType)
        _Connection = Connection
        _databaseType = DatabaseType
    End Sub

#End Region

#Region "Method and Function"

    ''' <summary>
    ''' Loads the stored entry into the properties; an empty TEID means the current TEID is used.
    ''' Returns False with ReturnMessage set when no row matches. Nulls read as 0 or empty, except
    ''' ShowMemoOnInvoice (-1) and ShowMemoOnJournal (0), as in ExpenseEntry.
    ''' </summary>
    Public Function GetTimeEntryDetails(Optional ByVal TEID As String = "") As Boolean
        Dim lg_TEID As System.Guid
        If Not System.Guid.TryParse(If(TEID = "", _TEID, TEID), lg_TEID) Then
            _ReturnMessage = "This Time Entry does not exist."
            Return False
        End If

        Dim strSQL As String
        strSQL = "SELECT TEID, TEDate, EmployeeID, ProjectID, ProjectName, ActivityID, TEDescription, TEHours, aHours, "
        strSQL += "TEBillRate, TECostRate, TETax1, TETax2, TETax3, TEBill, TEOT, TEXtraWork, TECompTime, TEPosted, "
        strSQL += "TEBillStatus, TEMemo, ShowMemoOnInvoice, ShowMemoOnJournal, TEFlag1, TEFlag2, TEFlag3, "
        strSQL += "Other1, Other2, Other3, TEOther1, StartTime, StopTime, isSub, ApprovalStatus, ApprovedBy "
        strSQL += "FROM TimeEntry WHERE TEID = ?;"
        Dim DtbTimeEntry As New DataTable
        Using cmdGetTimeEntry As OleDbCommand = fp_Command(strSQL, lg_TEID)
            Using daGetTimeEntry As New OleDbDataAdapter(cmdGetTimeEntry)
                daGetTimeEntry.Fill(DtbTimeEntry)
            End Using
        End Using
        If DtbTimeEntry.Rows.Count <= 0 Then
            _ReturnMessage = "This Time Entry does not exist."
            Return False
        End If

        With DtbTimeEntry.Rows(0)
            _TEID = lg_TEID.ToString
            _TEDate = If(IsDBNull(.Item("TEDate")), New Date, CDate(.Item("TEDate")))
            _EmployeeID = .Item("EmployeeID") & ""
            _ProjectID = .Item("ProjectID") & ""
            _ProjectName = .Item("ProjectName") & ""
            _ActivityID = .Item("ActivityID") & ""
            _TEDescription = .Item("TEDescription") & ""
            _TEHours = fp_Double(.Item("TEHours"))
            _aHours = fp_Double(.Item("aHours"))
            _TEBillRate = fp_Double(.Item("TEBillRate"))
            _TECostRate = fp_Double(.Item("TECostRate"))
            _TETax1 = fp_Double(.Item("TETax1"))
            _TETax2 = fp_Double(.Item("TETax2"))
            _TETax3 = fp_Double(.Item("TETax3"))
            _TEBill = fp_Integer(.Item("TEBill"), 0)
            _TEOT = fp_Integer(.Item("TEOT"), 0)
            _TEXtraWork = fp_Integer(.Item("TEXtraWork"), 0)
            _TECompTime = fp_Integer(.Item("TECompTime"), 0)
            _TEPosted = fp_Integer(.Item("TEPosted"), 0)
            _TEBillStatus = .Item("TEBillStatus") & ""
            _TEMemo = .Item("TEMemo") & ""
            _ShowMemoOnInvoice = fp_Integer(.Item("ShowMemoOnInvoice"), -1)
            _ShowMemoOnJournal = fp_Integer(.Item("ShowMemoOnJournal"), 0)
            _TEFlag1 = fp_Integer(.Item("TEFlag1"), 0)
            _TEFlag2 = fp_Integer(.Item("TEFlag2"), 0)
            _TEFlag3 = fp_Integer(.Item("TEFlag3"), 0)
            _Other1 = .Item("Other1") & ""
            _Other2 = .Item("Other2") & ""
            _Other3 = .Item("Other3") & ""
            _TEOther1 = .Item("TEOther1") & ""
            _StartTime = fp_TimeValue(.Item("StartTime"))
            _StopTime = fp_TimeValue(.Item("StopTime"))
            _isSub = fp_Integer(.Item("isSub"), 0)
            _ApprovalStatus = fp_Integer(.Item("ApprovalStatus"), 0)
            _ApprovedBy = .Item("ApprovedBy") & ""
        End With
        ' Values read from the row are not caller-set hours.
        _TEHoursSet = False
        _aHoursSet = False
        _LoadedKey = fp_ControlKey()
        Return True
    End Function

    ''' <summary>
    ''' Saves the entry as a new row with a new TEID. Employee, project and activity come from the
    ''' tables the caller set. Order: overtime permission, rates left at 0 (GetCorrectRates), bill
    ''' hours, then the control-hours limit. Returns False with ReturnMessage set when the entry is
    ''' refused or cannot be saved; on success ReturnMessage is "Data Saved Successfully." and
    ''' InsertedGUIDArray and TEID hold the new id.
    ''' </summary>
    Public Function InsertTimeEntry() As Boolean
        _InsertedGUIDArray = ""
        If _EmployeeID = "" OrElse _ProjectID = "" OrElse _ActivityID = "" Then
            _ReturnMessage = "Please select the employee, project and activity of the time entry."
            Return False
        End If

        fp_PrepareEntry(True)
        If fp_ExceedsControlHours(True) Then
            Return False
        End If

        ''Nothing is preset so we use what is in Activity table.
        If _TEDescription.Length <= 0 AndAlso fp_HasRow(_ActivityTable) Then
            _TEDescription = _ActivityTable.Rows(0)("ActivityDescription") & ""
        End If

        Dim strTEID As String = System.Guid.NewGuid.ToString()
        Dim lo_Fields As List(Of KeyValuePair(Of String, Object)) = fp_FieldValues()
        lo_Fields.Insert(0, New KeyValuePair(Of String, Object)("TEID", New System.Guid(strTEID)))
        ' A new entry is not billed yet, carries the full write-up/down factor of 1, and is dated
        ' in UTC like ExpenseEntry's rows.
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEBillStatus", "N"))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("WUD", 1.0))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("CreatedOn", fp_DateValue(TimeZone.CurrentTimeZone.ToUniversalTime(Now()))))

        Dim strColumns As String = String.Empty
        Dim strMarkers As String = String.Empty
        Dim lo_Values As New List(Of Object)
        For Each lo_Field As KeyValuePair(Of String, Object) In lo_Fields
            strColumns &= If(strColumns = "", "", ", ") & lo_Field.Key
            strMarkers &= If(strMarkers = "", "?", ", ?")
            lo_Values.Add(lo_Field.Value)
        Next
        Try
            Using cmdInsertTimeEntry As OleDbCommand = fp_Command("INSERT INTO TimeEntry (" & strColumns & ") VALUES (" & strMarkers & ");", lo_Values.ToArray())
                cmdInsertTimeEntry.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            _ReturnMessage = fp_ErrorText(ex)
            Return False
        End Try

        _TEID = strTEID
        _TEBillStatus = "N"
        _InsertedGUIDArray = strTEID
        _ReturnMessage = "Data Saved Successfully."
        Return True
    End Function

    ''' <summary>
    ''' Writes the properties back to the row TEID. previousHours is the entry's aHours as stored
    ''' before the edit: an edit that keeps employee, project and activity and does not raise the
    ''' hours above it is not held to the control hours again. Returns False with ReturnMessage set
    ''' when refused or when the row does not exist; on success ReturnMessage is
    ''' "Data Updated Successfully.". Bill status, write-up/down and CreatedOn are left as stored.
    ''' </summary>
    Public Function UpdateTimeEntry(ByVal previousHours As Double) As Boolean
        Dim lg_TEID As System.Guid
        If Not System.Guid.TryParse(_TEID, lg_TEID) Then
            _ReturnMessage = "This Time Entry does not exist."
            Return False
        End If

        fp_PrepareEntry(False)
        Dim lb_SameLimit As Boolean = (_LoadedKey <> "" AndAlso _LoadedKey = fp_ControlKey())
        If Not (lb_SameLimit AndAlso _aHours <= previousHours) Then
            If fp_ExceedsControlHours(False) Then
                Return False
            End If
        End If

        Dim lo_Fields As List(Of KeyValuePair(Of String, Object)) = fp_FieldValues()
        ' An entry that is not approved keeps the approver already stored, as in ExpenseEntry.
        If _ApprovedBy = "" Then
            lo_Fields.RemoveAll(Function(f) f.Key = "ApprovedBy")
        End If
        Dim strSet As String = String.Empty
        Dim lo_Values As New List(Of Object)
        For Each lo_Field As KeyValuePair(Of String, Object) In lo_Fields
            strSet &= If(strSet = "", "", ", ") & lo_Field.Key & " = ?"
            lo_Values.Add(lo_Field.Value)
        Next
        lo_Values.Add(lg_TEID)
        Dim li_Rows As Integer
        Try
            Using cmdUpdateTimeEntry As OleDbCommand = fp_Command("UPDATE TimeEntry SET " & strSet & " WHERE TEID = ?;", lo_Values.ToArray())
                li_Rows = cmdUpdateTimeEntry.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            _ReturnMessage = fp_ErrorText(ex)
            Return False
        End Try
        If li_Rows <= 0 Then
            _ReturnMessage = "This Time Entry does not exist."
            Return False
        End If
        _LoadedKey = fp_ControlKey()
        _ReturnMessage = "Data Updated Successfully."
        Return True
    End Function

    ''' <summary>
    ''' Deletes the row TEID. Nothing happens when it does not exist (ReturnMessage says so).
    ''' Vendor-bill and closing-date rules are the callers'.
    ''' </summary>
    Public Sub DeleteTimeEntry(ByVal TEID As String)
        If GetTimeEntryDetails(TEID & "") = False Then
            Exit Sub
        End If
        Using cmdDeleteTimeEntry As OleDbCommand = fp_Command("DELETE FROM TimeEntry WHERE TEID = ?;", New System.Guid(_TEID))
            cmdDeleteTimeEntry.ExecuteNonQuery()
        End Using
        _ReturnMessage = "Data deleted successfully."
    End Sub

    ''' <summary>
    ''' What insert and update work out before saving: overtime only when allowed, rates left at 0
    ''' from GetCorrectRates, the tax flag, the bill hours (when the caller did not set them, or
    ''' set only the actual hours on an update) and the approver, which an approved entry keeps in
    ''' upper case with ApprovalStatus 2 and any other entry drops, as in ExpenseEntry.
    ''' </summary>
    Private Sub fp_PrepareEntry(ByVal lb_NewEntry As Boolean)
        If Not _AllowOverTime Then
            _TEOT = 0
        End If

        If Not _GetCorrectRates Is Nothing AndAlso (_TEBillRate = 0 OrElse _TECostRate = 0) Then
            ' Overtime on a general activity is charged at the regular rates when the setting says
            ' so. Without a GeneralTimeEntry the callers' flag is taken as it is: they raise it
            ' only for general activities.
            Dim lb_IgnoreOTRates As Boolean = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
            If lb_IgnoreOTRates AndAlso Not _GeneralTimeEntry Is Nothing Then
                lb_IgnoreOTRates = _GeneralTimeEntry.IsGeneralActivity(_ActivityID)
            End If
            Dim ld_BillRate As Double
            Dim ld_CostRate As Double
            _GetCorrectRates.GetRates(_EmployeeID, _ActivityID, _EmployeeTable, _ActivityTable, _
                                      (_TEOT <> 0) AndAlso Not lb_IgnoreOTRates, ld_BillRate, ld_CostRate)
            If _TEBillRate = 0 Then _TEBillRate = ld_BillRate
            If _TECostRate = 0 Then _TECostRate = ld_CostRate
        End If

        If lb_NewEntry OrElse _aHoursSet Then
            If Not _TEHoursSet Then
                If _EvaluateApplyToBHoursOnly AndAlso _TEBill = 0 Then
                    _TEHours = _aHours
                Else
                    _TEHours = fp_RoundUpToIncrement(_aHours)
                End If
            End If
        End If

        If _TEPosted <> 0 Then
            _ApprovedBy = _ApprovedBy.ToUpper
            _ApprovalStatus = 2
        Else
            _ApprovedBy = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' True, with ReturnMessage set, when the bill hours take the employee past the control hours
    ''' set for this project and activity (EmployeeProjectControl) and the project's
    ''' StopatCtrlExp is -1. The entry itself is left out of the recorded total. With
    ''' EvaluateTEBillableOnly a non-billable entry is never refused.
    ''' </summary>
    Private Function fp_ExceedsControlHours(ByVal lb_NewEntry As Boolean) As Boolean
        If _EvaluateTEBillableOnly AndAlso _TEBill = 0 Then
            Return False
        End If
        Dim li_RecordedHours As Double = 0
        Dim ll_ControlHours As Double = 0
        Dim lb_HasControl As Boolean = False
        ' Mode 0 = hours of an activity (ExpenseEntry passes -1 for expense units).
        GeneralProcedures.gp_CheckControlHoursUnits(HttpContext.Current.Session, _ProjectID, _EmployeeID, _ActivityID, 0, li_RecordedHours, ll_ControlHours, lb_HasControl, If(lb_NewEntry, "", _TEID))
        If Not lb_HasControl OrElse ll_ControlHours <= 0 Then
            Return False
        End If
        ' Example: limit 40, recorded 36 and this entry 6 give 40 − 42 < 0, over by 2 hours.
        If ll_ControlHours - (li_RecordedHours + _TEHours) >= 0 Then
            Return False
        End If
        Dim ls_LimitToControl As String
        If fp_HasRow(_ProjectTable) AndAlso (_ProjectTable.Rows(0)("ProjectID") & "") = _ProjectID Then
            ls_LimitToControl = _ProjectTable.Rows(0)("StopatCtrlExp") & ""
        Else
            Using cmdStopAtControl As OleDbCommand = fp_Command("SELECT StopatCtrlExp FROM Project WHERE ProjectID = ?;", _ProjectID)
                ls_LimitToControl = cmdStopAtControl.ExecuteScalar() & ""
            End Using
        End If
        If ls_LimitToControl <> "-1" Then
            Return False
        End If
        ' "\n" is left for the JavaScript alert the callers put the message in, as in ExpenseEntry.
        Dim ls_Message As String
        ls_Message = "By recording this time entry you have exceeded the assigned " & ll_ControlHours.ToString & " hours "
        ls_Message = ls_Message & "by " & CType(li_RecordedHours + _TEHours - ll_ControlHours, String) & " hours." & "\n"
        ls_Message = ls_Message & "The settings for this " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " prevent you from recording time beyond the "
        ls_Message = ls_Message & "assigned hours. Please contact your supervisor." & "\n"
        _ReturnMessage = ls_Message
        Return True
    End Function

    ''' <summary>
    ''' The columns insert and update write, in order, with their values. Empty texts are stored
    ''' as NULL, as ExpenseEntry does for Other1-3.
    ''' </summary>
    Private Function fp_FieldValues() As List(Of KeyValuePair(Of String, Object))
        Dim lo_Fields As New List(Of KeyValuePair(Of String, Object))
        Dim lb_HasTax As Boolean = (_TETax1 <> 0 OrElse _TETax2 <> 0 OrElse _TETax3 <> 0)
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEDate", fp_DateValue(_TEDate)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("EmployeeID", _EmployeeID))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("ProjectID", _ProjectID))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("ProjectName", fp_TextValue(_ProjectName)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("ActivityID", _ActivityID))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEDescription", fp_TextValue(_TEDescription)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEHours", _TEHours))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("aHours", _aHours))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEBillRate", _TEBillRate))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TECostRate", _TECostRate))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TETax1", _TETax1))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TETax2", _TETax2))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TETax3", _TETax3))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TETaxFlag", If(lb_HasTax, -1, 0)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEBill", _TEBill))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEOT", _TEOT))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEXtraWork", _TEXtraWork))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TECompTime", _TECompTime))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEPosted", _TEPosted))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEMemo", fp_TextValue(_TEMemo)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEMemoExists", If(_TEMemo.Length > 0, -1, 0)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("ShowMemoOnInvoice", If(_ShowMemoOnInvoice = 99, DBNull.Value, CObj(_ShowMemoOnInvoice))))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("ShowMemoOnJournal", If(_ShowMemoOnJournal = 99, DBNull.Value, CObj(_ShowMemoOnJournal))))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEFlag1", _TEFlag1))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEFlag2", _TEFlag2))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEFlag3", _TEFlag3))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("Other1", fp_TextValue(_Other1)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("Other2", fp_TextValue(_Other2)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("Other3", fp_TextValue(_Other3)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("TEOther1", fp_TextValue(_TEOther1)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("StartTime", If(IsDBNull(_StartTime), DBNull.Value, fp_DateValue(CDate(_StartTime)))))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("StopTime", If(IsDBNull(_StopTime), DBNull.Value, fp_DateValue(CDate(_StopTime)))))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("isSub", _isSub))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("ApprovalStatus", _ApprovalStatus))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("ApprovedBy", fp_TextValue(_ApprovedBy)))
        lo_Fields.Add(New KeyValuePair(Of String, Object)("LastUpdated", fp_DateValue(TimeZone.CurrentTimeZone.ToUniversalTime(Now()))))
        Return lo_Fields
    End Function

    ''' <summary>
    ''' Hours rounded up (away from zero) to a whole number of MinimumTimeIncrement steps, in
    ''' Decimal so that 0.1-hour steps do not pick up binary remainders. Example: 1.1 hours with
    ''' 0.25 give 1.25.
    ''' </summary>
    Private Function fp_RoundUpToIncrement(ByVal pHours As Double) As Double
        If _MinimumTimeIncrement <= 0 Then
            Return pHours
        End If
        Dim ld_Hours As Decimal = CDec(pHours)
        Dim ld_Steps As Decimal = Decimal.Ceiling(Math.Abs(ld_Hours) / _MinimumTimeIncrement)
        Return CDbl(Math.Sign(ld_Hours) * ld_Steps * _MinimumTimeIncrement)
    End Function

    Private Function fp_ControlKey() As String
        Return (_EmployeeID & "|" & _ProjectID & "|" & _ActivityID).ToUpper
    End Function

    ''' <summary>
    ''' A command on the entry's connection with one "?" parameter per value, in order; Nothing
    ''' is sent as NULL.
    ''' </summary>
    Private Function fp_Command(ByVal sql As String, ByVal ParamArray values() As Object) As OleDbCommand
        Dim lo_Command As New OleDbCommand(sql, _Connection)
        For Each lo_Value As Object In values
            lo_Command.Parameters.AddWithValue("?", If(lo_Value Is Nothing, DBNull.Value, lo_Value))
        Next
        Return lo_Command
    End Function

    ''' <summary>
    ''' Access (JET) refuses date parameters that carry fractions of a second, so they are cut to
    ''' whole seconds there; SQL Server takes them as they are.
    ''' </summary>
    Private Function fp_DateValue(ByVal pDate As Date) As Date
        If _databaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
            Return New Date(pDate.Ticks - (pDate.Ticks Mod TimeSpan.TicksPerSecond), pDate.Kind)
        End If
        Return pDate
    End Function

    Private Shared Function fp_TextValue(ByVal value As String) As Object
        If value & "" = "" Then Return DBNull.Value
        Return value
    End Function

    Private Shared Function fp_TimeValue(ByVal value As Object) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
        If TypeOf value Is Date Then
            If CDate(value) = Date.MinValue Then Return DBNull.Value
            Return value
        End If
        Dim ls_Text As String = value.ToString.Trim
        If ls_Text = "" OrElse Not IsDate(ls_Text) Then Return DBNull.Value
        Return fp_TimeValue(CDate(ls_Text))
    End Function

    Private Shared Function fp_Double(ByVal value As Object) As Double
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Return CDbl(value)
    End Function

    Private Shared Function fp_Integer(ByVal value As Object, ByVal pDefault As Integer) As Integer
        If value Is Nothing OrElse IsDBNull(value) Then Return pDefault
        Return CInt(value)
    End Function

    Private Shared Function fp_HasRow(ByVal table As DataTable) As Boolean
        Return Not table Is Nothing AndAlso table.Rows.Count > 0
    End Function

    ''' <summary>
    ''' The callers put ReturnMessage inside a quoted JavaScript alert, so quotes and line breaks
    ''' are taken out of a database error.
    ''' </summary>
    Private Shared Function fp_ErrorText(ByVal ex As Exception) As String
        Return "Error: " & Replace(Replace(Replace(ex.Message, "'", ""), vbCr, " "), vbLf, " ")
    End Function

#End Region

End Class

''' <summary>
''' The general (non-project work) activities: vacation, sick leave, holiday and comp time, named
''' by the settings ACTIVITY_VAC, ACTIVITY_SICK, ACTIVITY_HOL and ACTIVITY_COMP (GEN:VAC,
''' GEN:SICK, GEN:HOL, GEN:COMP when not set). TimeEntry asks it whether overtime on an activity
''' may be charged at the regular rates.
''' </summary>
Public Class GeneralTimeEntry

    Private _Connection As System.Data.OleDb.OleDbConnection = Nothing
    Private _Activities() As String = Nothing

    Public Sub New(ByVal Connection As System.Data.OleDb.OleDbConnection)
        _Connection = Connection
    End Sub

    ''' <summary>
    ''' True when ActivityID is one of the four general activities (case-insensitive). The
    ''' settings are read on the first call.
    ''' </summary>
    Public Function IsGeneralActivity(ByVal ActivityID As String) As Boolean
        If _Activities Is Nothing Then
            _Activities = New String() { _
                GeneralProcedures.gf_GetSettings(_Connection, "ACTIVITY_VAC", "GEN:VAC", False, ""), _
                GeneralProcedures.gf_GetSettings(_Connection, "ACTIVITY_SICK", "GEN:SICK", False, ""), _
                GeneralProcedures.gf_GetSettings(_Connection, "ACTIVITY_HOL", "GEN:HOL", False, ""), _
                GeneralProcedures.gf_GetSettings(_Connection, "ACTIVITY_COMP", "GEN:COMP", False, "")}
        End If
        Dim ls_ActivityID As String = (ActivityID & "").Trim
        If ls_ActivityID = "" Then Return False
        For Each ls_General As String In _Activities
            If String.Equals(ls_General.Trim, ls_ActivityID, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

End Class

''' <summary>
''' The bill and cost rates of a time entry: the activity's AC_BillRate / AC_CostRate when set
''' (not NULL, not 0), otherwise the employee's EmpBillRate / EmpCostRate. Overtime is charged at
''' the employee's EmpOTBillRate / EmpOTCostRate, each falling back to the regular rate when it is
''' not set.
''' </summary>
Public Class RatesForTimeEntry

    Private _Connection As System.Data.OleDb.OleDbConnection = Nothing

    Public Sub New(ByVal Connection As System.Data.OleDb.OleDbConnection)
        _Connection = Connection
    End Sub

    ''' <summary>
    ''' Works out both rates. The rows are taken from the tables when they hold EmployeeID /
    ''' ActivityID, and read from Employee / Activity otherwise; a rate with no source is 0.
    ''' </summary>
    Public Sub GetRates(ByVal EmployeeID As String, ByVal ActivityID As String, ByVal EmployeeTable As DataTable, ByVal ActivityTable As DataTable, _
                        ByVal UseOverTimeRates As Boolean, ByRef BillRate As Double, ByRef CostRate As Double)
        Dim drEmployee As DataRow = fp_Row(EmployeeTable, "EmployeeID", EmployeeID, _
            "SELECT EmployeeID, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate FROM Employee WHERE EmployeeID = ?;")
        Dim drActivity As DataRow = fp_Row(ActivityTable, "ActivityID", ActivityID, _
            "SELECT ActivityID, AC_BillRate, AC_CostRate FROM Activity WHERE ActivityID = ?;")

        BillRate = fp_Rate(drActivity, "AC_BillRate")
        If BillRate = 0 Then BillRate = fp_Rate(drEmployee, "EmpBillRate")
        CostRate = fp_Rate(drActivity, "AC_CostRate")
        If CostRate = 0 Then CostRate = fp_Rate(drEmployee, "EmpCostRate")

        If UseOverTimeRates Then
            Dim ld_OTBillRate As Double = fp_Rate(drEmployee, "EmpOTBillRate")
            Dim ld_OTCostRate As Double = fp_Rate(drEmployee, "EmpOTCostRate")
            If ld_OTBillRate <> 0 Then BillRate = ld_OTBillRate
            If ld_OTCostRate <> 0 Then CostRate = ld_OTCostRate
        End If
    End Sub

    Private Function fp_Row(ByVal table As DataTable, ByVal keyColumn As String, ByVal keyValue As String, ByVal sql As String) As DataRow
        If (keyValue & "") = "" Then Return Nothing
        If Not table Is Nothing AndAlso table.Rows.Count > 0 Then
            If String.Equals(table.Rows(0)(keyColumn) & "", keyValue, StringComparison.OrdinalIgnoreCase) Then
                Return table.Rows(0)
            End If
        End If
        Dim dtRow As New DataTable
        Using cmdGetRow As New OleDbCommand(sql, _Connection)
            cmdGetRow.Parameters.AddWithValue("?", keyValue)
            Using daGetRow As New OleDbDataAdapter(cmdGetRow)
                daGetRow.Fill(dtRow)
            End Using
        End Using
        If dtRow.Rows.Count = 0 Then Return Nothing
        Return dtRow.Rows(0)
    End Function

    Private Shared Function fp_Rate(ByVal row As DataRow, ByVal column As String) As Double
        If row Is Nothing OrElse Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Return 0
        Return CDbl(row(column))
    End Function

End Class
End Namespace
