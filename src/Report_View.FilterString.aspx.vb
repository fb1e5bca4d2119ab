' Turns a report record-selection formula (fields written as {Table.Field}) into a readable filter
' summary: one entry per kept field condition, joined by "^". The work runs as ordered passes over
' a single string. The passes fix keyword case and spacing, break the formula into parenthesised
' groups at each OR and at each AND between different fields, and turn every other parenthesis
' into a space. Each group is then cut into table, field, from value and to value by fixed-width
' keyword offsets, so the later passes rely on the exact spellings the earlier ones produce. Field
' labels and values go through fp_MakeEasyFieldName and fp_MakeEasyFieldValue, and any exception
' makes the result an empty string.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportAppServer.DataDefModel

Partial Public Class Report_View
    Inherits System.Web.UI.Page

#Region "Filter Related functions"

    ''' <summary>
    ''' Builds its result from parallel arrays indexed alongside the kept groups. Each entry has a
    ''' label, a from value and a to value. A one-sided or equality condition fills the missing side
    ''' with a placeholder, or repeats the single value on both sides.
    ''' </summary>
    Public Function fp_MakeFilterString(ByVal Sel_Formula As String) As String

        Dim i As Integer = 0
        Dim J As Integer = 0

        Dim Tab_Fld_Array() As String
        Dim Disp_Fld_Array() As String
        Dim Table_Array() As String
        Dim Fld_Array() As String
        Dim FromValue_Array() As String
        Dim ToValue_Array() As String
        Dim FromField As String
        Dim ToField As String
        Dim FromDateValue As Date
        Dim ToDateValue As Date
        Dim retStr As String
        Dim FindFields As String

        Try

            ' Assigning Counters
            i = 0
            J = 0

            ' Getting parentheses for all conditions.
            If Sel_Formula <> "" Then
                ' A leading "(" gives group extraction at least one group to find, and the paren
                ' pass keeps a "(" at index 0. The operator-spacing pass depends on it too, so
                ' that no ">=" or "<=" sits at index 0.
                Sel_Formula = Sel_Formula.Trim
                If Sel_Formula.StartsWith("(") Then
                Else
                    Sel_Formula = "(" & Sel_Formula & ")"
                End If

            End If

            ' Removing single quotes around values. 
            ' If any value is having quotes, like for char field, it is just removing them
            Sel_Formula = Sel_Formula.Replace("'", "")

            ' Removing unvanted space / case issues for Valid selection formula.
            Sel_Formula = Sel_Formula.Replace(" and ", " AND ")
            ' String.Replace is case-sensitive, so only the listed spellings are matched. Moving
            ' them to upper case lets every later IndexOf search for a single spelling.
            Sel_Formula = Sel_Formula.Replace(" And ", " AND ")
            Sel_Formula = Sel_Formula.Replace(")and ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")And ", ") AND ")

            Sel_Formula = Sel_Formula.Replace(" or ", " OR ")
            Sel_Formula = Sel_Formula.Replace(" Or ", " OR ")
            Sel_Formula = Sel_Formula.Replace(")or ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")Or ", ") AND ")

            Sel_Formula = Sel_Formula.Replace(" in ", " IN ")
            Sel_Formula = Sel_Formula.Replace(" In ", " IN ")
            Sel_Formula = Sel_Formula.Replace(")in ", " IN ")
            Sel_Formula = Sel_Formula.Replace(")In ", " IN ")
            Sel_Formula = Sel_Formula.Replace("}in ", "} IN ")

            ' "Date(" also gets a space in front so that the keyword stands apart from the
            ' operator before it; the paren pass then turns its "(" into a space.
            Sel_Formula = Sel_Formula.Replace(" date ", " DATE ")
            Sel_Formula = Sel_Formula.Replace(" Date ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("Date(", " DATE(")

            Sel_Formula = Sel_Formula.Replace(" to ", " TO ")
            Sel_Formula = Sel_Formula.Replace(" To ", " TO ")
            Sel_Formula = Sel_Formula.Replace(")to ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")To ", ") AND ")

            ' Doubled spaces are collapsed so the fixed five-character " AND " test in the range
            ' loop matches.
            Sel_Formula = Sel_Formula.Replace("   AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace(")AND ", ") AND ")

            ' Syncing Formula contents for Range condition.
            If Sel_Formula.Contains(" AND ") Then
                ' Finds each AND that is not already a group boundary and decides whether it joins
                ' two ends of one field's range or two different fields.
                For i = 0 To Sel_Formula.Length - 1
                    ' The guard keeps the seven-character Substring at i inside the string.
                    If i + 7 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(i + 1, 5) = " AND " Then
                            ' Text already shaped as ") AND (" is a boundary and is left alone.
                            If Sel_Formula.Substring(i, 7) <> ") AND (" Then
                                J = i
                                ' Scans left to the nearest "{" to get the field before the AND.
                                ' If no "{" exists there, Substring throws and the Catch returns
                                ' an empty string.
                                While (True)
                                    If Sel_Formula.Substring(J, 1) = "{" Then
                                        ' The field token includes both braces, e.g. "{T.A}".
                                        FromField = Sel_Formula.Substring(J, (Sel_Formula.IndexOf("}", J) - Sel_Formula.IndexOf("{", J)) + 1)
                                        Exit While
                                    End If
                                    J = J - 1
                                End While

                                ' Scans right from the same position to the first field after the
                                ' AND.
                                J = i
                                While (True)
                                    If Sel_Formula.Substring(J, 1) = "{" Then
                                        ToField = Sel_Formula.Substring(J, (Sel_Formula.IndexOf("}", J) - Sel_Formula.IndexOf("{", J)) + 1)
                                        Exit While
                                    End If
                                    J = J + 1
                                End While
                                ' "({T.A} >= 1 AND {T.B} = 2)" becomes "({T.A} >= 1 ) AND ({T.B} =
                                ' 2)". "({T.A} >= 1 AND {T.A} <= 5)" stays one group, because both
                                ' sides name {T.A}.
                                If FromField <> ToField Then
                                    Sel_Formula = Sel_Formula.Remove(i + 1, 5)
                                    Sel_Formula = Sel_Formula.Insert(i + 1, " ) AND (")
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' Both fields are cleared so nothing from the range pass leaks into later steps.
            FromField = ""
            ToField = ""

            ' Syncing Formula contents for OR condition.
            i = 0
            J = 0
            If Sel_Formula.Contains(" OR ") Then
                ' Unlike AND, every OR that is not already ") OR (" becomes a group boundary,
                ' whatever fields sit on either side.
                For i = 0 To Sel_Formula.Length - 1
                    If i + 6 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(i + 1, 4) = " OR " Then
                            If Sel_Formula.Substring(i, 6) <> ") OR (" Then
                                Sel_Formula = Sel_Formula.Remove(i + 1, 4)
                                Sel_Formula = Sel_Formula.Insert(i + 1, " ) OR (")
                            End If
                        End If
                    End If
                Next
            End If

            ' Replacing unwanted "(" and ")" characters with spaces.
            For i = 0 To Sel_Formula.Length - 1
                ' A "(" survives only at index 0 or right after a space, as in "AND (". Any other
                ' "(", such as the one after DATE, becomes a space. Swapping one character for one
                ' keeps the length fixed, so the loop bound stays valid.
                If Sel_Formula.Substring(i, 1) = "(" And i <> 0 Then
                    If Sel_Formula.Substring(i - 1, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Remove(i, 1)
                        Sel_Formula = Sel_Formula.Insert(i, " ")
                    End If
                End If
                ' A ")" survives only at the very end, within six characters of the end, or before
                ' " AND (" or " OR (". Those are the group boundaries made above.
                If Sel_Formula.Substring(i, 1) = ")" And i <> Sel_Formula.Length - 1 Then
                    If i + 6 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(i + 1, 5) <> " AND " And Sel_Formula.Substring(i + 1, 4) <> " OR " Then
                            Sel_Formula = Sel_Formula.Remove(i, 1)
                            Sel_Formula = Sel_Formula.Insert(i, " ")
                        Else
                            ' A ")" followed by AND or OR and then directly by a field closes no
                            ' group, so it is blanked too.
                            If Sel_Formula.Substring(i + 1, 6) = " AND {" Or Sel_Formula.Substring(i + 1, 5) = " OR {" Then
                                Sel_Formula = Sel_Formula.Remove(i, 1)
                                Sel_Formula = Sel_Formula.Insert(i, " ")
                            End If
                        End If
                    End If
                End If
            Next

            ' Removing Spaces for the easy manipulation.
            Sel_Formula = Sel_Formula.Replace("   AND  ", " AND ")
            ' Spaces doubled by the paren pass are collapsed so the offset arithmetic below can
            ' count on single spaces around each keyword.
            Sel_Formula = Sel_Formula.Replace("  AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" AND  ", " AND ")

            Sel_Formula = Sel_Formula.Replace("   OR  ", " OR ")
            Sel_Formula = Sel_Formula.Replace("  OR  ", " OR ")
            Sel_Formula = Sel_Formula.Replace("  OR ", " OR ")
            Sel_Formula = Sel_Formula.Replace(" OR  ", " OR ")

            Sel_Formula = Sel_Formula.Replace("   IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("  IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("  IN ", " IN ")
            Sel_Formula = Sel_Formula.Replace(" IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("}IN ", "} IN ")

            Sel_Formula = Sel_Formula.Replace("   DATE ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("  DATE  ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("  DATE ", " DATE ")
            Sel_Formula = Sel_Formula.Replace(" DATE  ", " DATE ")

            Sel_Formula = Sel_Formula.Replace("   TO ", " TO ")
            Sel_Formula = Sel_Formula.Replace("  TO  ", " TO ")
            Sel_Formula = Sel_Formula.Replace("  TO ", " TO ")
            Sel_Formula = Sel_Formula.Replace(" TO  ", " TO ")

            Sel_Formula = Sel_Formula.Replace("   >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace(" >=  ", " >= ")

            Sel_Formula = Sel_Formula.Replace("   >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace(" >=  ", " >= ")

            Sel_Formula = Sel_Formula.Replace("   <= ", " <= ")
            Sel_Formula = Sel_Formula.Replace("  <=  ", " <= ")
            Sel_Formula = Sel_Formula.Replace("  <= ", " <= ")
            Sel_Formula = Sel_Formula.Replace(" <=  ", " <= ")

            i = 0
            ' Makes sure ">=" and "<=" have a space on each side. For example, "{T.A}>=5" becomes
            ' "{T.A} >= 5", which the "+ 3" offsets below expect.
            While (i < Sel_Formula.Length - 1)
                If Sel_Formula.Substring(i, 2) = ">=" Or Sel_Formula.Substring(i, 2) = "<=" Then
                    If Sel_Formula.Substring(i - 1, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(i, " ")
                        ' After a space is inserted before the operator, i moves forward one so it
                        ' still points at the operator.
                        i = i + 1
                    End If
                    If Sel_Formula.Substring(i + 2, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(i + 2, " ")
                    End If
                End If
                i = i + 1
            End While

            ' Assigning Array sizes for the loops.
            i = 0
            ' Each "(" starts a group that runs up to the next ")". The text between them, without
            ' parentheses, goes into Tab_Fld_Array.
            For i = 0 To Sel_Formula.Length - 1
                If Sel_Formula.Substring(i, 1) = "(" Then
                    ' The slot is added first and removed again if the group is excluded, so J
                    ' counts only kept groups.
                    ReDim Preserve Tab_Fld_Array(J)
                    Tab_Fld_Array(J) = Sel_Formula.Substring(i + 1, Sel_Formula.IndexOf(")", i) - 1 - i)
                    ' Formula fields ("{@"), "<>", ISNULL, LIKE and the three named ID fields are
                    ' left out of the summary.
                    If Tab_Fld_Array(J).Contains("{@") Or Tab_Fld_Array(J).Contains("<>") Or Tab_Fld_Array(J).ToUpper.Contains("ISNULL") Or Tab_Fld_Array(J).ToUpper.Contains(" LIKE ") Or Tab_Fld_Array(J).ToUpper.Contains("PAYMENT.PAYID") Or Tab_Fld_Array(J).ToUpper.Contains("TRANSACTIONTABLE.TRANSACTIONID") Or Tab_Fld_Array(J).ToUpper.Contains("VENDORBILL.VENDORBILLID") Then
                        If J <> 0 Then
                            ReDim Preserve Tab_Fld_Array(J - 1)
                        Else
                            ' When the first group is dropped the array becomes Nothing. If every
                            ' group is dropped, or none was found, reading Length at the next loop
                            ' throws and the Catch returns an empty string.
                            Tab_Fld_Array = Nothing
                        End If
                    Else
                        J = J + 1
                    End If
                End If
            Next

            i = 0
            J = 0
            ' J moves up with i on every pass, so both index the same slot.
            For i = 0 To Tab_Fld_Array.Length - 1

                ReDim Preserve Disp_Fld_Array(J)
                ReDim Preserve Table_Array(J)
                ReDim Preserve Fld_Array(J)
                ReDim Preserve FromValue_Array(J)
                ReDim Preserve ToValue_Array(J)

                ' Three spaces are the default, so a side that no branch fills still shows as
                ' blank in the entry.
                ToValue_Array(J) = "   "
                FromValue_Array(J) = "   "

                ' Table is the text between "{" and the first "."; field is the text between that
                ' "." and "}".
                Table_Array(J) = Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf("{") + 1, Tab_Fld_Array(i).IndexOf(".") - Tab_Fld_Array(i).IndexOf("{") - 1)

                Fld_Array(J) = Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf(".") + 1, Tab_Fld_Array(i).IndexOf("}") - Tab_Fld_Array(i).IndexOf(".") - 1)

                ' ">=" is checked before "<" because a range group holds both ">=" and "<=". "<"
                ' is checked before "=" because "<=" contains "=".
                If Tab_Fld_Array(i).Contains(">=") Then
                    If Tab_Fld_Array(i).Contains(" DATE ") Then
                        ' Six is the length of " DATE ", so the from date is the text between "
                        ' DATE " and " AND ".
                        If Tab_Fld_Array(i).IndexOf(" AND ") - Tab_Fld_Array(i).IndexOf(" DATE ") - 6 > 0 Then
                            FromDateValue = CDate(Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf(" DATE ") + 6, Tab_Fld_Array(i).IndexOf(" AND ") - Tab_Fld_Array(i).IndexOf(" DATE ") - 6))
                        End If

                        ' Nine is the length of " <= DATE "; the to date runs from there to the
                        ' end of the group.
                        If (Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf(" <= DATE ") - 9) <> 0 Then
                            ToDateValue = CDate(Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf(" <= DATE ") + 9, Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf(" <= DATE ") - 9))
                        End If

                        FromValue_Array(J) = CStr(FromDateValue)
                        ToValue_Array(J) = CStr(ToDateValue)

                    Else
                        ' For "{T.A} >= 1 AND {T.A} <= 5", ">=" is at 6 and " AND " at 10, giving
                        ' a length of 10 - 6 - 3 = 1, which is "1". The to side yields "5" in the
                        ' same way.
                        If (Tab_Fld_Array(i).IndexOf(" AND ") - Tab_Fld_Array(i).IndexOf(">=") - 3) > 0 Then
                            FromValue_Array(J) = Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf(">=") + 3, Tab_Fld_Array(i).IndexOf(" AND ") - Tab_Fld_Array(i).IndexOf(">=") - 3)
                        End If

                        If Tab_Fld_Array(i).IndexOf("<=") >= 0 AndAlso (Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf("<=") - 3) > 0 Then
                            ToValue_Array(J) = Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf("<=") + 3, Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf("<=") - 3)
                        End If
                    End If

                ElseIf Tab_Fld_Array(i).Contains("<") Then
                    ' With only an upper bound on a date, the from side is set to 1 January 1900.
                    If Tab_Fld_Array(i).Contains(" DATE ") Then
                        If Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf(" DATE ") - 6 > 0 Then
                            FromDateValue = New Date(1900, 1, 1)
                            ToDateValue = CDate(Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf(" DATE ") + 6, Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf(" DATE ") - 6))
                        End If
                        FromValue_Array(J) = CStr(FromDateValue)
                        ToValue_Array(J) = CStr(ToDateValue)

                    Else
                        ' The value starts after "<= " or "< ".
                        Dim li_OpLen As Integer = If(Tab_Fld_Array(i).Contains("<="), 3, 2)
                        ' For "{T.A} < 10", "<" is at 6 and the operator length is 2, so the value
                        ' is Substring(8, 2), which is "10".
                        If (Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf("<") - li_OpLen) > 0 Then
                            ' An upper bound on its own shows " --- " in place of a from value.
                            FromValue_Array(J) = " --- "
                            ToValue_Array(J) = Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf("<") + li_OpLen, Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf("<") - li_OpLen)
                        End If
                    End If

                ElseIf Tab_Fld_Array(i).Contains("=") Then
                    ' Since J equals i, the second Replace works on the first one's result. "{T.A}
                    ' = 5" becomes "{T.A} =5" and then "{T.A}=5", so the value after "=" is "5".
                    Tab_Fld_Array(J) = Tab_Fld_Array(i).Replace("= ", "=")
                    Tab_Fld_Array(J) = Tab_Fld_Array(i).Replace(" =", "=")

                    If Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf("=") - 1 > 0 Then
                        FromValue_Array(J) = Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf("=") + 1, Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf("=") - 1)
                        ' Equality shows the same value on both sides.
                        ToValue_Array(J) = FromValue_Array(J)
                    End If

                ElseIf Tab_Fld_Array(i).Contains(" IN ") Then
                    ' Date ranges written with IN pair " DATE " with " TO " and " TO DATE ", the
                    ' last of which is nine characters.
                    If Tab_Fld_Array(i).Contains(" IN DATE ") Then
                        If Tab_Fld_Array(i).IndexOf(" TO ") - Tab_Fld_Array(i).IndexOf(" DATE ") - 6 > 0 Then
                            FromDateValue = CDate(Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf(" DATE ") + 6, Tab_Fld_Array(i).IndexOf(" TO ") - Tab_Fld_Array(i).IndexOf(" DATE ") - 6))
                        End If

                        If Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf(" TO DATE ") - 9 > 0 Then
                            ToDateValue = CDate(Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf(" TO DATE ") + 9, Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf(" TO DATE ") - 9))
                        End If
                        FromValue_Array(J) = CStr(FromDateValue)
                        ToValue_Array(J) = CStr(ToDateValue)
                    Else
                        ' For "{T.A} IN 1 TO 9", " IN " is at 5 and " TO " at 10, which gives a
                        ' from value of "1" and a to value of "9".
                        If (Tab_Fld_Array(i).IndexOf(" TO ") - Tab_Fld_Array(i).IndexOf(" IN ") - 4) > 0 Then
                            FromValue_Array(J) = Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf(" IN ") + 4, Tab_Fld_Array(i).IndexOf(" TO ") - Tab_Fld_Array(i).IndexOf(" IN ") - 4)
                        End If

                        If Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf(" TO ") - 4 > 0 Then
                            ToValue_Array(J) = Tab_Fld_Array(i).Substring(Tab_Fld_Array(i).IndexOf(" TO ") + 4, Tab_Fld_Array(i).Length - Tab_Fld_Array(i).IndexOf(" TO ") - 4)
                        End If
                    End If
                End If

                ' The values are formatted with the raw field name before the next line overwrites
                ' that slot with the display label.
                FromValue_Array(J) = fp_MakeEasyFieldValue(Fld_Array(i), FromValue_Array(J))
                ToValue_Array(J) = fp_MakeEasyFieldValue(Fld_Array(i), ToValue_Array(J))
                Fld_Array(J) = fp_MakeEasyFieldName(Fld_Array(i), Table_Array(i))
                If Fld_Array(J).Length > 14 Then
                    Disp_Fld_Array(J) = Fld_Array(J) & ": " & vbTab & FromValue_Array(J) & "  to  " & ToValue_Array(J)
                Else
                    Disp_Fld_Array(J) = Fld_Array(J) & ": " & vbTab & vbTab & FromValue_Array(J) & "  to  " & ToValue_Array(J)
                End If
                Fld_Array(J) = Fld_Array(J) & ": "

                ' Each entry has the form label, colon, three spaces, from value, "  to  ", to
                ' value.
                Disp_Fld_Array(J) = Fld_Array(J) & "   " & FromValue_Array(J) & "  to  " & ToValue_Array(J)
                J = J + 1
            Next

            i = 0
            For i = 0 To Disp_Fld_Array.Length - 1
                If i <> Disp_Fld_Array.Length - 1 Then
                    ' Entries are joined with "^", with no trailing separator; a single entry
                    ' comes back with no "^".
                    FindFields = FindFields & Disp_Fld_Array(i) & "^"
                Else
                    FindFields = FindFields & Disp_Fld_Array(i)
                End If
            Next
            retStr = FindFields
        Catch ex As Exception

            ' Any parse failure, such as a missing brace, an out-of-range Substring or a CDate
            ' that can't read its text, gives an empty summary rather than an error.
            retStr = String.Empty
        End Try


        Return retStr

    End Function

#End Region


End Class
