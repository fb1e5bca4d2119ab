Imports System.Globalization
Imports System.Threading
Imports WebSuite
Imports Xunit

''' <summary>The rules of the general procedures that the pages build their SQL and dates with.</summary>
Public Class GeneralProceduresTests

    Private Shared Sub UseCulture(ByVal name As String)
        ' Changing the thread culture changes how the procedures below parse and format dates and
        ' numbers.
        Thread.CurrentThread.CurrentCulture = New CultureInfo(name)
    End Sub

    <Fact>
    Public Sub DatesFollowTheCultureOrderAndSqlFormsStayInvariant()
        UseCulture("en-US")
        ' The month may be given by name; en-US puts the month first and drops the leading zeros.
        Assert.Equal("2/14/2024", mdlGProc.gf_ConvertDateToString("14", "Feb", "2024"))
        ' The US form keeps two-digit month and day whatever the culture, and adds a 24-hour time
        ' only when the flag is True.
        Assert.Equal("02/14/2024 13:05:09", mdlGProc.MakeUSDATE(New Date(2024, 2, 14, 13, 5, 9), True))
        ' The count starts at Sunday = 1, so Tuesday is 3.
        Assert.Equal(3, mdlGProc.gf_ConvertWeekDayToNumber("Tuesday"))
        UseCulture("en-GB")
        ' Under en-GB the same parts come out day first.
        Assert.Equal("14/2/2024", mdlGProc.gf_ConvertDateToString(14, 2, 2024))
        ' An impossible date is not checked here; it fails where the text is read as a date.
        Assert.Equal("31/2/2024", mdlGProc.gf_ConvertDateToString(31, 2, 2024))
        ' Even under en-GB the US form stays month first.
        Assert.Equal("02/14/2024", mdlGProc.MakeUSDATE(New Date(2024, 2, 14)))
        Assert.Equal("2024-02-14 00:00:00", mdlGProc.gf_ConvertDateToISOFormat(New Date(2024, 2, 14)))
        ' A date without a time gives a whole day count with no fraction.
        Assert.Equal("45336", mdlGProc.gf_GetDecimalDate(New Date(2024, 2, 14)))
    End Sub

    <Fact>
    Public Sub NumbersMoveBetweenUsAndCultureForms()
        UseCulture("de-DE")
        ' The US point becomes the de-DE decimal comma.
        Assert.Equal("1234,5", mdlGProc.gf_ConvertUSNumToGlobalDecimal("1234.5"))
        ' The de-DE thousands dot is dropped and the comma becomes a point.
        Assert.Equal("1234.5", mdlGProc.gf_ConvertNumToUSDecimal("1.234,5"))
        Assert.Equal("12.25", mdlGProc.gf_ConvertNumToUSDecimal(12.25D))
        ' An empty string gives "0" and is not rejected.
        Assert.Equal("0", mdlGProc.gf_ConvertNumToUSDecimal(""))
        ' The culture is set back so that tests which follow on this thread read numbers the US
        ' way.
        UseCulture("en-US")
    End Sub

    <Fact>
    Public Sub NamedPeriodsCoverWholeMonthsAndWeeks()
        Dim ld_From, ld_To As Date
        mdlGProc.gp_selStaticDate("Last Month", ld_From, ld_To)
        Dim ld_ThisMonth As New Date(Date.Today.Year, Date.Today.Month, 1)
        ' Last month runs from its first day to the day before this month begins.
        Assert.Equal(ld_ThisMonth.AddMonths(-1), ld_From)
        Assert.Equal(ld_ThisMonth.AddDays(-1), ld_To)
        ' Lower-case or upper-case period names are both accepted.
        mdlGProc.gp_selStaticDate("THIS WEEK", ld_From, ld_To)
        ' A week runs from Sunday to Saturday, six days apart.
        Assert.Equal(DayOfWeek.Sunday, ld_From.DayOfWeek)
        Assert.Equal(6, (ld_To - ld_From).Days)
    End Sub

    <Fact>
    Public Sub SqlTextBuildersQuoteAndUseTheProvidersForms()
        ' A single quote is doubled so the text can sit inside an SQL literal.
        Assert.Equal("O''Brien", mdlGProc.gf_CleanString("O'Brien"))
        Assert.Equal("EmpCity = 'Paris'", mdlGProc.gf_AppendSQLUpdateString("EmpCity", "Paris", "String", "JET"))
        ' An empty string value is written as NULL and not as ''.
        Assert.Equal("EmpCity = NULL", mdlGProc.gf_AppendSQLUpdateString("EmpCity", "", "String", "JET"))
        Dim ls_Guid As String = "0f8fad5b-d9cb-469f-a165-70867728950e"
        ' For the SQL provider a braced GUID is quoted as it stands; for JET the bare GUID is
        ' wrapped in the {guid {...}} escape.
        Assert.Equal("'{" & ls_Guid & "}'", mdlGProc.gf_AppendSQLInsertString("{" & ls_Guid & "}", "GUID", "SQL"))
        Assert.Equal("{guid {" & ls_Guid & "}}", mdlGProc.gf_AppendSQLInsertString(ls_Guid, "GUID", "JET"))
        Assert.Equal("7", mdlGProc.gf_AppendSQLInsertString("7", "Number", "SQL"))
        ' Text that is only spaces becomes DBNull.
        Assert.Equal(DBNull.Value, mdlGProc.gf_ValidateConstraints("  ", "String"))
        ' Everything except digits is stripped from the phone number.
        Assert.Equal("5551234", mdlGProc.gf_CleanPhoneNumber("(555) 123-4"))
        ' \par becomes a line break, and the escaped braces are kept as literal braces.
        Assert.Equal("Line one" & vbCrLf & "two {x}", mdlGProc.CRTF2Text("{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Line one\par two \{x\}}"))
    End Sub

    <Fact>
    Public Sub InvoiceNumbersCountInsideTheBracesAndKeepTheirWidth()
        Dim lo_Session = ServerContext.Begin()
        ' The number inside the braces goes from 0099 to 0100 and keeps its four digits.
        Assert.Equal("INV{0100}-A", mdlGProc.gf_AutoIncrement(lo_Session, "INV{0099}-A", "LastInvNum", False, "INV_NEXT"))
        ' For DRAFT the result comes back without the braces.
        Assert.Equal("INV0100-A", mdlGProc.gf_AutoIncrement(lo_Session, "INV{0099}-A", "LastInvNum", False, "DRAFT"))
        Assert.Equal("INV{0100}-A", mdlGProc.gf_AutoIncrement(lo_Session, "INV{0099}-A", "LastInvNum", False, "INV"))
        ' The INV call also stores the new number in the session and under LASTINVNUM in BQSTable.
        Assert.Equal("INV{0100}-A", lo_Session("LastInvNum"))
        Assert.Equal("INV{0100}-A", Db.Execute("SELECT ParamValue FROM BQSTable WHERE ParamName = 'LASTINVNUM'"))
        ' True as the fourth argument steps the stored number back by one.
        mdlGProc.gf_AutoIncrement(lo_Session, lo_Session("LastInvNum"), "LastInvNum", True, "INV")
        Assert.Equal("INV{0099}-A", lo_Session("LastInvNum"))
    End Sub

    <Fact>
    Public Sub DeleteRecordTellsAMissingKeyFromADeletedRow()
        Dim lo_Session = ServerContext.Begin()
        Dim ls_ELID As String = Guid.NewGuid().ToString()
        Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID) VALUES (@p0::uuid, 'TDEL')", ls_ELID)
        ' The first delete finds the row and returns 0, and the second finds nothing and returns
        ' 1.
        Assert.Equal(0S, mdlGProc.gf_DeleteRecord(ls_ELID, "GUID", "ELID", "ExpenseLog", "SQL", lo_Session("cnGlobal")))
        Assert.Equal(1S, mdlGProc.gf_DeleteRecord(ls_ELID, "GUID", "ELID", "ExpenseLog", "SQL", lo_Session("cnGlobal")))
        ' This call passes no key type and a key that matches no user, and it also returns 1.
        Assert.Equal(1S, mdlGProc.gf_DeleteRecord("NOBODY", "EmployeeID", "WebUsers", "SQL", lo_Session("cnGlobal")))
    End Sub

    <Fact>
    Public Sub ControlUnitsCountWhatIsRecordedBesidesTheEntryBeingEdited()
        Dim lo_Session = ServerContext.Begin()
        Db.Execute("DELETE FROM ExpenseLog WHERE ProjectID = 'PCTL'")
        Db.Execute("DELETE FROM EmployeeProjectControl WHERE ProjectID = 'PCTL'")
        Dim ls_Edited As String = Guid.NewGuid().ToString()
        ' Two rows are inserted for E1: six units already recorded and three more on the entry
        ' under edit.
        Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELUnits) VALUES (gen_random_uuid(), 'E1', 'PCTL', 'MILES', 6), (@p0::uuid, 'E1', 'PCTL', 'MILES', 3)", ls_Edited)
        Dim ld_Recorded, ld_Limit As Double
        Dim lb_HasControl As Boolean = True
        mdlGProc.gp_CheckControlHoursUnits(lo_Session, "PCTL", "E1", "MILES", -1, ld_Recorded, ld_Limit, lb_HasControl, ls_Edited)
        ' With no EmployeeProjectControl row, the flag comes back False even though the caller
        ' passed True.
        Assert.False(lb_HasControl)
        Db.Execute("INSERT INTO EmployeeProjectControl (LineID, EmployeeID, ProjectID, ExpID, ControlUnits) VALUES (gen_random_uuid(), 'E1', 'PCTL', 'MILES', 10)")
        mdlGProc.gp_CheckControlHoursUnits(lo_Session, "PCTL", "E1", "MILES", -1, ld_Recorded, ld_Limit, lb_HasControl, ls_Edited)
        Assert.True(lb_HasControl)
        Assert.Equal(10.0, ld_Limit)
        ' The recorded count leaves out the 3 units of the entry passed as being edited, so only
        ' the other 6 are counted.
        Assert.Equal(6.0, ld_Recorded)
        ' The caller's rule: 4 more units stay within the limit, 5 go over it.
        Assert.False(ld_Limit - (4 + ld_Recorded) < 0)
        Assert.True(ld_Limit - (5 + ld_Recorded) < 0)
    End Sub

    <Fact>
    Public Sub ContractAmountLocksAnEntryThatGoesOverIt()
        Dim lo_Session = ServerContext.Begin()
        Db.Execute("DELETE FROM Project WHERE ProjectID IN ('PCON', 'PSTOP')")
        Db.Execute("DELETE FROM TimeEntry WHERE ProjectID = 'PCON'")
        ' PCON stops at its limit, and PSTOP does not stop but prevents new time and expense
        ' entries.
        Db.Execute("INSERT INTO Project (ProjectID, ProjectConAmt, StopatLimit, PreventTEEL, ExpPartofContract) VALUES ('PCON', 1000, -1, 0, -1), ('PSTOP', 1000, 0, -1, -1)")
        ' Regular time is 9 × 100 = 900; the 5-hour row is marked as extra work.
        Db.Execute("INSERT INTO TimeEntry (TEID, ProjectID, TEHours, TEBillRate, TEXtraWork) VALUES (gen_random_uuid(), 'PCON', 9, 100, 0), (gen_random_uuid(), 'PCON', 5, 100, -1)")
        Dim ls_Message As String = ""
        ' The 50 here turns the same 150 into no lock, and the result matches 1050 less 50 being
        ' exactly the 1000 contract.
        Assert.False(mdlGProc.gf_CheckLockContractAmount(lo_Session, "PCON", lo_Session("cnGlobal"), 150, 50, -1, ls_Message, ""))
        Assert.True(mdlGProc.gf_CheckLockContractAmount(lo_Session, "PCON", lo_Session("cnGlobal"), 150, 0, -1, ls_Message, ""))
        Assert.True(CBool(lo_Session("IsContractAmtOver")))
        Assert.True(CBool(lo_Session("ELStopAtLimit")))
        ' 1050.00 is the 900 regular time plus the new 150, so the extra-work hours are not
        ' counted.
        Assert.Contains("1050.00", ls_Message)
        ' For PSTOP an amount of 1 is enough to set the lock and the PreventEL flag.
        Assert.True(mdlGProc.gf_CheckLockContractAmount(lo_Session, "PSTOP", lo_Session("cnGlobal"), 1, 0, -1, ls_Message, ""))
        Assert.True(CBool(lo_Session("PreventEL")))
    End Sub
End Class
