' Builds record-selection formula fragments for a Crystal Reports report from one of six filter
' rows on the page, and starts report output once the page's date inputs pass validation. The
' filter builder reads a row's field, from and to values and its AND/OR option. It emits either a
' Crystal Date(y, m, d) range clause or a numeric or quoted-string range clause. It then asks the
' checker to load the report file and confirm that the referenced table and field exist. If they
' do not, the fragment is dropped; fragments after the first get an AND or OR prefix so a caller
' can concatenate them. Both click handlers validate the checked date rows and then call fp_Print.
Imports System.Web.UI
Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportAppServer.ClientDoc
Partial Public Class MoreReports
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns one row's range clause, or an empty string when the row is incomplete, FilterNum is
    ''' outside 1 to 6, or the report lacks the field. Rows 1 and 2 are date ranges; rows 3 to 6 are
    ''' typed ranges.
    ''' </summary>
    Private Function ff_CheckFilterStringNET(ByRef FilterNum As Short, ByRef firstfilled As Short, ByRef ReportFile As String) As String
        ' Short flags set from True, so they hold -1 when set and 0 otherwise.
        Dim handle_bool As Short = 0
        Dim handle_int As Short = 0
        Dim ff_CheckFilterStringNET_Num As String = ""
        Dim ts As String = ""
        ' Fields whose from/to values come from drop-down lists rather than free text boxes; some
        ' names appear twice, which does not affect the lookup.
        Dim matchItem(39) As String
        matchItem(0) = "Payment Method"
        matchItem(1) = "Activity Billable"
        matchItem(2) = "Exp Log Billable"
        matchItem(3) = "Exp Log Billed"
        matchItem(4) = "Time Entry Bill Status"
        matchItem(5) = "Time Entry Extra Work"
        matchItem(6) = "Time Entry Bill"
        matchItem(7) = "Time Entry OT"
        matchItem(8) = "Time Entry Posted"
        matchItem(9) = "Time Expense Overtime"
        matchItem(10) = "Time Expense Billable"
        matchItem(11) = "Time Expense is Vendor"
        matchItem(12) = "Time Expense Extra"
        matchItem(13) = "Time Expense Flag 1"
        matchItem(14) = "Time Expense Flag 2"
        matchItem(15) = "Time Expense Flag 3"
        matchItem(16) = "Time Expense Memo Exists"
        matchItem(17) = "Time Expense Reimbursable"
        matchItem(18) = "Expense Paid to Employee"
        matchItem(19) = "Expense is Product"
        matchItem(20) = "Time Expense Approved"
        matchItem(21) = "Time Expense Billable"
        matchItem(22) = "Time Expense Bill Status"
        matchItem(23) = "Time Expense Approved"
        matchItem(24) = "Time Expense Overtime"
        matchItem(25) = "Time Expense is Vendor"
        matchItem(26) = "Time Expense Extra"
        matchItem(27) = "Time Expense Flag 1"
        matchItem(28) = "Time Expense Flag 2"
        matchItem(29) = "Time Expense Flag 3"
        matchItem(30) = "Time Expense Approval Status"
        matchItem(31) = "Time Expense Memo Exists"
        matchItem(32) = "Time Expense Reimbursable"
        matchItem(33) = "Expense Paid to Employee"
        matchItem(34) = "Expense is Product"
        matchItem(35) = "Activity Is Inactive"
        matchItem(36) = "Expense Billable"
        matchItem(37) = "Expense Is Inactive"
        matchItem(38) = "Exp Log Posted"
        matchItem(39) = "Payment Retainer"

        ' BinarySearch needs the array sorted with the same default comparer it uses, so this sort
        ' must stay before any lookup.
        Array.Sort(Of String)(matchItem)

        Dim lc_FilterField As String
        Dim lc_FilterFrom As String
        Dim lc_FilterTo As String
        Dim lc_FilterOper As Short = 0

        '--- Before Filter Section
        Select Case FilterNum
            Case 1
                lc_FilterField = Trim(Me.cmbField1.SelectedItem.Text) & ""
                lc_FilterFrom = Me.dateFrom1.Text
                lc_FilterTo = Me.dateTo1.Text
                ' A checked box converts to -1 and an unchecked one to 0, matching the Case True /
                ' Case False prefix choice further down.
                lc_FilterOper = (Me.opt1a.Checked)
                ' Row 1 goes straight to the date clause without checking for blanks, so its boxes
                ' must hold text CDate can parse.
                GoTo getFilterLine
            Case 2
                lc_FilterField = Trim(Me.cmbField2.SelectedItem.Text) & ""
                lc_FilterFrom = Me.dateFrom2.Text
                lc_FilterTo = Me.dateTo2.Text
                lc_FilterOper = (Me.opt2a.Checked)
                If lc_FilterField <> "" And lc_FilterFrom <> "" And lc_FilterTo <> "" Then
                    GoTo getFilterLine
                End If
            Case 3
                lc_FilterField = Trim(Me.cmbField3.SelectedItem.Text) & ""
                ' A negative result means the field is not in the list, so the text boxes are
                ' read; rows 3 to 6 use TxtFrom1 to TxtFrom4 and cmbFrom3 to cmbFrom6
                ' respectively.
                If Array.BinarySearch(Of String)(matchItem, lc_FilterField) < 0 Then
                    lc_FilterFrom = Trim(Me.TxtFrom1.Text) & ""
                    lc_FilterTo = Trim(Me.TxtTo1.Text) & ""
                Else
                    lc_FilterFrom = Trim(Me.cmbFrom3.SelectedValue) & ""
                    lc_FilterTo = Trim(Me.cmbTo3.SelectedValue) & ""
                End If
                lc_FilterOper = (Me.Opt3a.Checked)
                ' All three values must be non-blank; otherwise control falls out of the Select
                ' and the empty result is returned.
                If lc_FilterField <> "" And lc_FilterFrom <> "" And lc_FilterTo <> "" Then
                    GoTo CompleteEntry
                End If
            Case 4
                lc_FilterField = Trim(Me.cmbField4.SelectedItem.Text) & ""
                If Array.BinarySearch(Of String)(matchItem, lc_FilterField) < 0 Then
                    lc_FilterFrom = Trim(Me.TxtFrom2.Text) & ""
                    lc_FilterTo = Trim(Me.TxtTo2.Text) & ""
                Else
                    lc_FilterFrom = Trim(Me.cmbFrom4.SelectedValue) & ""
                    lc_FilterTo = Trim(Me.cmbTo4.SelectedValue) & ""
                End If
                lc_FilterOper = (Me.Opt4a.Checked)
                If lc_FilterField <> "" And lc_FilterFrom <> "" And lc_FilterTo <> "" Then
                    GoTo CompleteEntry
                End If
            Case 5
                lc_FilterField = Trim(Me.cmbField5.SelectedItem.Text) & ""
                If Array.BinarySearch(Of String)(matchItem, lc_FilterField) < 0 Then
                    lc_FilterFrom = Trim(Me.TxtFrom3.Text) & ""
                    lc_FilterTo = Trim(Me.TxtTo3.Text) & ""
                Else
                    lc_FilterFrom = Trim(Me.cmbFrom5.SelectedValue) & ""
                    lc_FilterTo = Trim(Me.cmbTo5.SelectedValue) & ""
                End If
                lc_FilterOper = (Me.Opt5a.Checked)
                If lc_FilterField <> "" And lc_FilterFrom <> "" And lc_FilterTo <> "" Then
                    GoTo CompleteEntry
                End If
            Case 6
                lc_FilterField = Trim(Me.cmbField6.SelectedItem.Text) & ""
                If Array.BinarySearch(Of String)(matchItem, lc_FilterField) < 0 Then
                    lc_FilterFrom = Trim(Me.TxtFrom4.Text) & ""
                    lc_FilterTo = Trim(Me.TxtTo4.Text) & ""
                Else
                    lc_FilterFrom = Trim(Me.cmbFrom6.SelectedValue) & ""
                    lc_FilterTo = Trim(Me.cmbTo6.SelectedValue) & ""
                End If
                lc_FilterOper = (Me.Opt6a.Checked)
                If lc_FilterField <> "" And lc_FilterFrom <> "" And lc_FilterTo <> "" Then
                    GoTo CompleteEntry
                End If
        End Select
        ' Reached for FilterNum outside 1 to 6, or for rows 2 to 6 with a blank field, from or to
        ' value.
        Return ff_CheckFilterStringNET_Num

getFilterLine:
        Dim Fld_name_EasyName As String = ""
        ' Fld_name is the formula name of the field; the easy name is not used on the date path.
        Dim Fld_name As String = gf_GetReportFieldName(lc_FilterField, Fld_name_EasyName)
        ' Each part is converted to a string so it can be concatenated directly into the formula.
        Dim year_from As String = CDate(lc_FilterFrom).Year
        Dim month_from As String = CDate(lc_FilterFrom).Month
        Dim day_from As String = CDate(lc_FilterFrom).Day
        Dim year_to As String = CDate(lc_FilterTo).Year
        Dim month_to As String = CDate(lc_FilterTo).Month
        Dim day_to As String = CDate(lc_FilterTo).Day
        ' For example, field {T.D} with dates y1/m1/d1 and y2/m2/d2 gives "({T.D} >= Date(y1, m1,
        ' d1) AND {T.D} <= Date(y2, m2, d2))".
        ts = "("
        ts = ts & Fld_name & " >= Date(" & year_from & ", " & month_from & ", " & day_from & ") "
        ts = ts & "AND " & Fld_name & " <= Date(" & year_to & ", " & month_to & ", " & day_to & ")"
        ts = ts & ")"

        ' Called after ts is built because the checker takes the field name ByRef and strips its
        ' outer characters, which changes Fld_name here.
        Dim use_filter As Short = ff_CheckFilterCrystalNET(ReportFile, Fld_name, lc_FilterField)
        If use_filter Then
            ' firstfilled is compared with True, which is -1 for a Short, so only -1 signals that
            ' an earlier fragment exists and a joining operator is needed.
            If firstfilled = True And ts <> "" Then
                Select Case lc_FilterOper
                    Case True
                        ts = " AND " & ts
                    Case False
                        ts = " OR " & ts
                End Select
            End If
        Else
            ' A field the report does not contain yields no fragment, so the caller's formula
            ' never references it.
            ts = ""
        End If
        ff_CheckFilterStringNET_Num = ts
        Return ff_CheckFilterStringNET_Num

CompleteEntry:
        ' Reached by GoTo, which skips the Dim initialisers above, so the shared variables are
        ' reset here explicitly.
        Fld_name_EasyName = ""
        Fld_name = gf_GetReportFieldName(lc_FilterField, Fld_name_EasyName)
        ' The second argument comes back as a type label; "Boolean" and "Integer" choose numeric
        ' clauses, and anything else produces a quoted string range.
        If Fld_name_EasyName = "Boolean" Then
            handle_bool = True
        End If
        If Fld_name_EasyName = "Integer" Then
            handle_int = True
        End If
        If handle_bool = True Then
            Dim smallnum As String
            Dim bignum As String

            ' Values are reordered so the lower bound comes first; from "1" and to "0" give
            ' "({T.F} >= 0 AND {T.F} <= 1)".
            If CInt(lc_FilterFrom) <= CInt(lc_FilterTo) Then
                smallnum = lc_FilterFrom
                bignum = lc_FilterTo
            Else
                smallnum = lc_FilterTo
                bignum = lc_FilterFrom
            End If

            ts = "("
            ts = ts & Fld_name & " >= " & CStr(CInt(smallnum)) & " AND " & Fld_name & " <= " & CStr(CInt(bignum)) & ")"
        Else
            If handle_int = True Then
                ' ts is still empty on this path, so the opening parenthesis is always added.
                If ts = "" Then
                    ts = ts & "("
                End If
                ' Val reads the leading number and ignores trailing text, and Str adds a leading
                ' space for non-negative values, so from "5" and to "9" give "(F >=  5 AND F <=
                ' 9)".
                ts = ts & Fld_name & " >= " & Str(Val(lc_FilterFrom)) & " "
                ts = ts & "AND " & Fld_name & " <= " & Str(Val(lc_FilterTo)) & ""
                ts = ts & ")"
            Else
                ts = "("
                ' Embedded single quotes are doubled so the value stays inside the quoted literal;
                ' "a'b" becomes 'a''b'.
                ts = ts & Fld_name & " >= '" & Replace(lc_FilterFrom, "'", "''") & "' "
                ts = ts & "AND " & Fld_name & " <= '" & Replace(lc_FilterTo, "'", "''") & "'"
                ts = ts & ")"
            End If
        End If

        ' Same existence check and operator prefix as the date path, again after ts is built.
        use_filter = ff_CheckFilterCrystalNET(ReportFile, Fld_name, lc_FilterField)
        If use_filter Then
            If firstfilled = True And ts <> "" Then
                Select Case lc_FilterOper
                    Case True
                        ts = " AND " & ts
                    Case False
                        ts = " OR " & ts
                End Select
            End If
        Else
            ts = ""
        End If
        ff_CheckFilterStringNET_Num = ts
        Return ff_CheckFilterStringNET_Num
    End Function
    ''' <summary>
    ''' Loads the report file and reports whether the table alias and field named in FieldName exist
    ''' in its database definition. The ByRef FieldName is trimmed in place.
    ''' </summary>
    Private Function ff_CheckFilterCrystalNET(ByRef ReportFile As String, ByRef FieldName As String, ByRef EasyName As String) As Boolean
        ' Guards against an empty lookup result before any report is loaded.
        If FieldName = Nothing Then
            Return False
        End If
        Dim fieldFound As Boolean
        Dim crReportDocument As New ReportDocument()
        ' Every exit, including the early Return False, runs the Finally block that releases the
        ' loaded report.
        Try
        crReportDocument.Load(ReportFile)
        Dim crReportClientDoc As ISCDReportClientDocument
        crReportClientDoc = crReportDocument.ReportClientDocument

        ' Drops the first and last characters, then splits at the first dot; "{Tbl.Fld}" becomes
        ' table "Tbl" and field "Fld".
        FieldName = FieldName.Substring(1, FieldName.Length - 2)
        Dim fe As Short = CShort(FieldName.IndexOf("."))
        Dim tableName As String = FieldName.Substring(0, fe)
        Dim fieldname1 As String = FieldName.Substring(fe + 1, FieldName.Length - fe - 1)

        Dim crDatabase As CrystalDecisions.ReportAppServer.DataDefModel.ISCRDatabase
        Dim crDBTables As CrystalDecisions.ReportAppServer.DataDefModel.Tables

        crDatabase = crReportClientDoc.DatabaseController.Database
        crDBTables = crDatabase.Tables

        ' The table is matched by its alias, and -1 means no table with that alias.
        Dim crDBTableIndex As Short = crDBTables.FindByAlias(tableName)
        If crDBTableIndex = -1 Then
            Return False
        End If

        Dim crDBTable As CrystalDecisions.ReportAppServer.DataDefModel.Table
        crDBTable = crDBTables.Item(crDBTableIndex)

        ' Looks the field up by its formula display name in US English.
        Dim crFieldIndex As Short = crDBTable.DataFields.Find(fieldname1, CrystalDecisions.ReportAppServer.DataDefModel.CrFieldDisplayNameTypeEnum.crFieldDisplayNameFormula, CrystalDecisions.ReportAppServer.DataDefModel.CeLocale.ceLocaleEnglishUS)

        If crFieldIndex = -1 Then
            fieldFound = False
        Else
            fieldFound = True
        End If
        Finally
        ' Releases the report document whether or not the field was found.
        crReportDocument.Dispose()
        crReportDocument.Close()
        crReportDocument = Nothing
        End Try
        ' Reached only when the table was found; fieldFound then reflects the field search.
        Return fieldFound
    End Function

    ''' <summary>
    ''' Date boxes are validated only for rows whose checkbox is ticked; a bad date shows a browser
    ''' alert and stops before printing.
    ''' </summary>
    Protected Sub cmdViewReports_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdViewReports.Click
        If Me.chk1.Checked Then
            ' Or is not short-circuiting, so both IsDate calls run, which is harmless here.
            If Not IsDate(Me.dateFrom1.Text) Or Not IsDate(Me.dateTo1.Text) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If
        If Me.chk2.Checked Then
            If Not IsDate(Me.dateFrom2.Text) Or Not IsDate(Me.dateTo2.Text) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If

        ' Hands off to the page's print routine with the "PV" argument once validation passes.
        Me.fp_Print("PV")

    End Sub

    ''' <summary>
    ''' Same validation and hand-off as the image button, for the link control.
    ''' </summary>
    Protected Sub lnkViewReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewReport.Click
        If Me.chk1.Checked Then
            If Not IsDate(Me.dateFrom1.Text) Or Not IsDate(Me.dateTo1.Text) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If
        If Me.chk2.Checked Then
            If Not IsDate(Me.dateFrom2.Text) Or Not IsDate(Me.dateTo2.Text) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If

        Me.fp_Print("PV")

    End Sub

End Class
