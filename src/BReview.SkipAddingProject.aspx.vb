' Decides whether a recurring project entry is left out, based on how long ago its date was, and
' scales its amount due when several periods have been missed. The function measures the days or
' calendar months from TEDate to now and compares them with the period length for the given
' frequency. It writes any scaled amount back into the passed row as a string, so callers get both
' the returned flag and the changed row.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.sqlclient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Jayrock.Json
Partial Public Class BReview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True when less than one period has elapsed, including a TEDate in the future, which
    ''' gives negative differences. From two periods on, AmtNextDue is multiplied by the whole
    ''' number of elapsed periods, while exactly one period leaves it unchanged.
    ''' </summary>
    Private Function SkipAddingProject(ByVal TEDate As Date, ByVal myRow As DataRow, ByVal Frequency As String) As Boolean
        Dim Result As Boolean = False
        Dim intDayDateDiff As Int16 = DateDiff(DateInterval.Day, TEDate, Now)
        ' Month differences count calendar month boundaries crossed, so Jan 31 to Feb 1 counts as
        ' one month.
        Dim intMonthDateDiff As Int16 = DateDiff(DateInterval.Month, TEDate, Now)
        Dim intYearDateDiff As Int16 = DateDiff(DateInterval.Year, TEDate, Now)

        Select Case Frequency
            Case "Weekly"
                If intDayDateDiff < 7 Then
                    Result = True
                End If
                If intDayDateDiff > 14 Then
                    ' Int truncates the quotient: for 20 days and an AmtNextDue of 50, Int(2.86)
                    ' is 2, so "100" is stored.
                    myRow("AmtNextDue") = CStr(Int(intDayDateDiff / 7) * CDec(myRow("AmtNextDue")))
                End If
            Case "Biweekly"
                If intDayDateDiff < 14 Then
                    Result = True
                End If
                If intDayDateDiff > 28 Then
                    myRow("AmtNextDue") = CStr(Int(intDayDateDiff / 14) * CDec(myRow("AmtNextDue")))
                End If
            Case "Semimonthly"
                If intDayDateDiff < 15 Then
                    Result = True
                End If
                If intDayDateDiff > 30 Then
                    ' Counts 15-day periods, so 45 days gives a multiplier of 3.
                    myRow("AmtNextDue") = CStr(Int(intDayDateDiff / 15) * CDec(myRow("AmtNextDue")))
                End If
            Case "Monthly"
                If intMonthDateDiff < 1 Then
                    Result = True
                End If
                If intMonthDateDiff >= 2 Then
                    ' Each elapsed month is one period here, so 5 months turns 40 into "200".
                    myRow("AmtNextDue") = CStr(Int(intMonthDateDiff) * CDec(myRow("AmtNextDue")))
                End If
            Case "Bimonthly"
                If intMonthDateDiff < 2 Then
                    Result = True
                End If
                If intMonthDateDiff >= 4 Then
                    myRow("AmtNextDue") = CStr(Int(intMonthDateDiff / 2) * CDec(myRow("AmtNextDue")))
                End If
            Case "Quarterly"
                If intMonthDateDiff < 3 Then
                    Result = True
                End If
                If intMonthDateDiff >= 6 Then
                    myRow("AmtNextDue") = CStr(Int(intMonthDateDiff / 3) * CDec(myRow("AmtNextDue")))
                End If
            Case "Semi-Annually"
                If intMonthDateDiff < 6 Then
                    Result = True
                End If
                If intMonthDateDiff >= 12 Then
                    myRow("AmtNextDue") = CStr(Int(intMonthDateDiff / 6) * CDec(myRow("AmtNextDue")))
                End If
            Case "Annually"
                If intMonthDateDiff < 12 Then
                    Result = True
                End If
                If intMonthDateDiff >= 24 Then
                    myRow("AmtNextDue") = CStr(Int(intMonthDateDiff / 12) * CDec(myRow("AmtNextDue")))
                End If
            ' Any other frequency string is always skipped, and its row is left untouched.
            Case Else
                Result = True
        End Select
        Return Result
    End Function

End Class
