' Handles three actions on the current user's expense entries: editing one entry, deleting
' entries, and submitting saved entries for approval. The edit path checks date-window, sign and
' cost rules, then loads the stored entry into ExpenseEntry. It refreshes lookup tables and
' overwrites fields from the inputs, and saves only when the entry date is after the closing date.
' The delete path runs its checks in order (permission, closing date, vendor bill) and appends
' "ELID,message" pairs to fs_deletedGUIDArray or fs_notdeletedGUIDArray. The submit path gathers
' ELIDs from dtNew and either redirects to SubmitForm.aspx or sets a reviewer and approval status
' on each row through an OleDb adapter. All three read the connection, provider name and
' permission flags from Session.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.UI.WebControls

Imports System.Web
Imports System.Web.SessionState
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Partial Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Returns True only when UpdateExpenseEntry succeeds. Date-window and zero-cost failures also
    ''' fill rtnMessage. Sign, posted-entry and closing-date failures return False with no message,
    ''' and the closing-date case shows a browser alert instead.
    ''' </summary>
    Private Function updateExpenseLog(ByVal pDate As String, ByVal pUnits As String, ByVal pCost As String, ByVal pExpense As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pELDescription As String, ByVal pELID As String, ByRef rtnMessage As String, ByVal pMemoUpdated As Boolean, ByVal pMemo As String) As Boolean

        ' Only the final save path assigns this; every other exit returns False directly or by
        ' reaching End Function.
        Dim booRtnValue As Boolean = False

        Dim myDate As String = pDate

        'Get setting to allow zero hour entry
        Dim allowZeroHourEntry As Boolean = mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, "")

        ' Blank units default to one unit; other text goes through gf_ConvertUSNumToGlobalDecimal
        ' before any numeric use.
        If pUnits <> "" Then
            pUnits = mdlGProc.gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "1"
        End If

        ' Casting 4 to DateInterval selects DateInterval.Day, so despite the names pyearDiff is a
        ' count of days.
        Dim pyear As Integer = 4 'Year Calculation
        Dim EntryDate As Date = CDate(myDate)
        ' Positive means the entry is in the past and negative means the future: an entry three
        ' days ago gives 3, one two days ahead gives -2.
        Dim pyearDiff As Integer = DateDiff(CType(pyear, DateInterval), EntryDate, CDate(Now.ToShortDateString))  'Security Calculation

        ' Users allowed to adjust dates beyond system settings skip both day-window checks.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim SecurityCheckdays1 As Integer = Session("DATE_ENT_OLDER_EXP")
            Dim SecurityCheckdays2 As Integer = Session("DATE_ENT_GREATER_EXP")
            Select Case pyearDiff
                Case 0
                    'Do Nothing
                Case Is > 0 'Past Date
                    ' With SecurityCheckdays1 = 30, an entry 30 days old passes and one 31 days
                    ' old is rejected.
                    If pyearDiff > SecurityCheckdays1 Then
                        ' In VB "\n" is a backslash followed by n, not a line break.
                        Dim lcMsg As String = "Your security settings restrict you from recording a expense entry " & "\n"
                        lcMsg = lcMsg & "that is more than " & SecurityCheckdays1 & " days old."
                        rtnMessage = lcMsg
                        Return False
                    End If
                Case Is < 0 'Future Date
                    ' The future difference is negated before comparing, so -5 becomes 5 and is
                    ' checked against SecurityCheckdays2.
                    If -1 * pyearDiff > SecurityCheckdays2 Then
                        Dim lcMsg As String = "Your security settings restrict you from recording a expense entry " & "\n"
                        lcMsg = lcMsg & "that is more than " & SecurityCheckdays2 & " days in advance."
                        rtnMessage = lcMsg
                        Return False
                    End If
            End Select
        End If

        ' When negatives are not allowed, negative units or a negative cost fail silently; AndAlso
        ' keeps a blank cost from being converted to a number.
        If (Session("AllowNegTE") = False And (pUnits < 0 Or (pCost <> "" AndAlso pCost < 0))) Then
            Return False
        ElseIf rtnMessage <> "" Then
            ' Any text already in rtnMessage when the method is called also stops the update, so
            ' callers must pass it in empty.
            Return False
        Else
            Dim QueryExpenseID As String
            Dim objEditClass As WebSuite.BQExpenseLog.ExpenseEntry

            QueryExpenseID = pExpense

            ' Only the provider name "JET" (any case) selects Access mode; every other provider is
            ' treated as SQL.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                objEditClass = New WebSuite.BQExpenseLog.ExpenseEntry(Session("cnGlobal"), WebSuite.BQExpenseLog.DataBaseType.MSAccess)
            Else
                objEditClass = New WebSuite.BQExpenseLog.ExpenseEntry(Session("cnGlobal"), WebSuite.BQExpenseLog.DataBaseType.SQL)
            End If

            ' ELID must be set before GetExpenseEntryDetails so the stored entry is loaded; the
            ' assignments below then overwrite the loaded values.
            objEditClass.ELID = pELID

            objEditClass.GetExpenseEntryDetails("")

            ' Single quotes are doubled so the IDs stay valid inside the SQL string literals.
            objEditClass.EmployeeTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
            objEditClass.ProjectTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
            Dim currUnits As Double = objEditClass.Units
            ' If the expense code is unchanged, only the Expense lookup table is refreshed and the
            ' loaded tax rates and billable flag are kept. A changed code recomputes them from the
            ' new Expense row.
            If objEditClass.ExpenseID = pExpense Then
                objEditClass.ExpenseTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
            Else
                objEditClass.ExpenseTable = mdlGProc.gf_GetDataTable(Session("cnGlobal"), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
                If Not objEditClass.ExpenseTable Is Nothing Then
                    ' A null tax rate on the Expense row is stored as 0 rather than left unset.
                    If Not IsDBNull(objEditClass.ExpenseTable.Rows(0).Item("Tax1_Rate")) Then
                        objEditClass.Tax1 = CDbl(objEditClass.ExpenseTable.Rows(0).Item("Tax1_Rate"))
                    Else
                        objEditClass.Tax1 = 0
                    End If

                    If Not IsDBNull(objEditClass.ExpenseTable.Rows(0).Item("Tax2_Rate")) Then
                        objEditClass.Tax2 = CDbl(objEditClass.ExpenseTable.Rows(0).Item("Tax2_Rate"))
                    Else
                        objEditClass.Tax2 = 0
                    End If

                    If Not IsDBNull(objEditClass.ExpenseTable.Rows(0).Item("Tax3_Rate")) Then
                        objEditClass.Tax3 = CDbl(objEditClass.ExpenseTable.Rows(0).Item("Tax3_Rate"))
                    Else
                        objEditClass.Tax3 = 0
                    End If

                    ' ExpBillable is the default; the cached AJAX expense list below can override
                    ' it.
                    objEditClass.Billable = CInt(objEditClass.ExpenseTable.Rows(0).Item("ExpBillable"))
                    If Not Session("ExpenseTableAJAX") Is Nothing Then
                        Dim dtexpenses As DataTable
                        dtexpenses = Session("ExpenseTableAJAX")
                        If Not dtexpenses Is Nothing Then
                            Dim foundRows() As Data.DataRow
                            ' Matches cached rows whose ID starts with objEditClass.ExpenseID
                            ' followed by the " |. " separator used to pack several values into
                            ' one string.
                            foundRows = dtexpenses.Select("ID Like '" & objEditClass.ExpenseID & " |. %'")
                            If Not foundRows Is Nothing Then
                                If foundRows.Length > 0 Then
                                    Dim chargeable As Array
                                    ' A two-column row keeps the packed text in its second column;
                                    ' otherwise the first column holds it.
                                    If foundRows(0).ItemArray.Length = 2 Then
                                        chargeable = Split(foundRows(0).Item(1), " |. ")
                                    Else
                                        chargeable = Split(foundRows(0).Item(0), " |. ")
                                    End If
                                    If chargeable.Length > 0 Then
                                        ' The third packed segment "NB" marks the expense
                                        ' non-billable (0); any other value sets -1, VB's True.
                                        If chargeable(2).ToString.Trim = "NB" Then
                                            objEditClass.Billable = 0
                                        Else
                                            objEditClass.Billable = -1
                                        End If 'end Test for "NB" value from selected ID Item in ExpenseTableAJAX.Select Method
                                    End If 'end Test for a chargeable Value from selected ID Item in ExpenseTableAJAX.Select Method length
                                End If 'end Test for length
                            End If
                        End If 'end Test for return value
                    End If 'end Test for AJAX dataset
                End If
            End If 'end test for same ID

            ' Without description-edit permission, the caller's text is ignored and the Expense
            ' row's default description is used.
            If Session("gi_ELAllowDescriptionEdit") = True Then
                objEditClass.Description = pELDescription
            Else
                objEditClass.Description = objEditClass.ExpenseTable.Rows(0).Item("ExpDescription")
            End If


            If pUnits <> "" Then
                objEditClass.Units = CDbl(pUnits)
            Else
                objEditClass.Units = 1
            End If

            ' A blank cost falls back to the Expense row's ExpCost; a missing or zero default is
            ' rejected with a message instead of saving a zero-cost entry.
            If pCost <> "" Then
                objEditClass.ELCost = Convert.ToDouble(pCost)
            Else
                If IsDBNull(objEditClass.ExpenseTable.Rows(0).Item("ExpCost")) OrElse objEditClass.ExpenseTable.Rows(0).Item("ExpCost") = 0 Then
                    rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value by switching to amount mode"
                    Return False
                End If
                objEditClass.ELCost = CDbl(objEditClass.ExpenseTable.Rows(0).Item("ExpCost"))
            End If

            'check to see if you need to enter entries currently marked as posted
            If objEditClass.ELPosted Then
                ' Posted entries stay unchanged unless posted edits are allowed, and the method
                ' returns False with no message.
                If Session("gi_ELAllowPostedEdit") = False Then
                    Return False
                End If
            End If


            ' Every edit resets ApprovalStatus to 0 with the current user in ApprovedBy.
            ' fp_SubmitAll treats status 0 as unsubmitted and moves it to 1.
            objEditClass.ApprovedBy = UCase(Session("gs_UserID"))
            objEditClass.ELDate = CDate("#" & myDate & "#")
            objEditClass.ApprovalStatus = 0

            objEditClass._ELNewEntry = False

            ' The memo is overwritten only when the caller flags it as changed, so the stored memo
            ' survives other edits.
            If pMemoUpdated = True Then
                objEditClass.Memo = pMemo
            End If


            ' And -1 leaves the Boolean unchanged because -1 is True; the property simply receives
            ' whether fb_EvaluateTEBillableOnly is True.
            objEditClass.EvaluateTEBillableOnly = (fb_EvaluateTEBillableOnly <> False) And -1

            ' Only dates strictly after the closing date are saved. A date on or before it
            ' registers an alert, and the function then ends without a Return, yielding False.
            If CDate(myDate) > Session("gs_ClosingDate") Then
                booRtnValue = objEditClass.UpdateExpenseEntry()
                Return booRtnValue
            Else
                'Alert the user if the date is prior to the closing date and stop updating the record
                Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript> alert('Expense Entry with date prior to the closing date cannot be updated.'); </script>")
            End If
        End If

    End Function

    ''' <summary>
    ''' Each call appends one "ELID,message" pair to exactly one result string. Two blocked entries
    ''' give "id1,msg1,id2,msg2", so a reader must split on commas and take items in pairs.
    ''' </summary>
    Private Sub fp_Delete(ByVal pELID As String)
        Dim strOleDbString As String
        Dim strDate As String

        Dim strMsg As String
        ' Perform Closing Date Check
        If (Session("giELAllowDelete") = True) Then
            strOleDbString = ""
            strOleDbString = "SELECT ELDate FROM ExpenseLog WHERE "
            ' The comparison here is case-sensitive, so only "SQL" gets the quoted, braced form.
            ' Anything else uses the Jet {guid {...}} literal built from the normalized GUID text.
            If Session("gs_DataProvider") = "SQL" Then
                strOleDbString = strOleDbString & "ELID = '{" & Replace(pELID, "'", "''") & "}';"
            Else
                strOleDbString = strOleDbString & "ELID = {guid {" & fs_GuidLiteral(pELID) & "}};"
            End If

            strDate = mdlGProc.gf_ExecuteQueryScalar(strOleDbString, Session("cnGlobal"))

            ' A missing entry date becomes 01/01/1900, which lies on or before any later closing
            ' date, so the entry is reported as blocked whenever a closing date is set.
            If strDate = "" Then strDate = "01/01/1900"
            ' An empty closing date skips the closing-date check entirely.
            If Session("gs_ClosingDate").ToString.Trim <> "" Then
                If CDate(strDate) <= CDate(Session("gs_ClosingDate")) Then
                    'get the array of element IDs here and set the msg as per the ID GUID
                    strMsg = pELID & ","

                    strMsg = strMsg & "This entry can not be deleted due to company closing date."
                    'Check the GUID array for the first time insert, If first time do not add a comma to the GUID
                    'also assign the error msg to the not deleted GUID array
                    If fs_notdeletedGUIDArray = "" Then
                        fs_notdeletedGUIDArray = strMsg
                    Else
                        fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & strMsg
                    End If
                    Exit Sub
                End If
            End If

            Dim strQuery As String
            Dim strBillID As String

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strQuery = "SELECT VendorBillID FROM ExpenseLog WHERE ELID =  '{" & Replace(pELID, "'", "''") & "}';"
            Else
                strQuery = "SELECT VendorBillID FROM ExpenseLog WHERE ELID = {guid {" & fs_GuidLiteral(pELID) & "}};"
            End If

            strBillID = ""
            strBillID = mdlGProc.gf_ExecuteQueryScalar(strQuery, Session("cnGlobal"))

            ' Any VendorBillID on the entry blocks deletion, after the closing-date check has
            ' passed.
            If strBillID <> "" Then
                'get the array of element IDs here and set the msg as per the ID GUID
                strMsg = pELID & ","

                strMsg = strMsg & "This entry can not be deleted due to vendor bill."
                'Check the GUID array for the first time insert, If first time do not add a comma to the GUID
                'also assign the error msg to the not deleted GUID array
                If fs_notdeletedGUIDArray = "" Then
                    fs_notdeletedGUIDArray = strMsg
                Else
                    fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & strMsg
                End If
                Exit Sub
            End If

            Dim objEditClass As WebSuite.BQExpenseLog.ExpenseEntry

            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                objEditClass = New WebSuite.BQExpenseLog.ExpenseEntry(Session("cnGlobal"), WebSuite.BQExpenseLog.DataBaseType.MSAccess)
            Else
                objEditClass = New WebSuite.BQExpenseLog.ExpenseEntry(Session("cnGlobal"), WebSuite.BQExpenseLog.DataBaseType.SQL)
            End If

            ' DeleteExpenseEntry's outcome is not checked; reaching this line always records the
            ' entry as deleted.
            objEditClass.DeleteExpenseEntry((pELID))
            strMsg = pELID & ","

            strMsg = strMsg & "This entry was deleted sucessfully."
            'Check the GUID array for the first time insert, If first time do not add a comma to the GUID
            'also assign the error msg to the deleted GUID array
            If fs_deletedGUIDArray = "" Then
                fs_deletedGUIDArray = strMsg
            Else
                fs_deletedGUIDArray = fs_deletedGUIDArray & "," & strMsg
            End If
            Exit Sub
        Else
            ' Without delete permission, no query runs and the entry goes straight into the
            ' not-deleted list.
            strMsg = pELID & ","

            strMsg = strMsg & "This entry can not be deleted due to security permissions."
            'Check the GUID array for the first time insert, If first time do not add a comma to the GUID
            'also assign the error msg to the not deleted GUID array
            If fs_notdeletedGUIDArray = "" Then
                fs_notdeletedGUIDArray = strMsg
            Else
                fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & strMsg
            End If
        End If

    End Sub

    ''' <summary>
    ''' Produces the hyphenated "D" GUID text without braces for the Jet GUID literal.
    ''' </summary>
    Private Function fs_GuidLiteral(ByVal pID As String) As String
        Try
            ' Surrounding spaces are removed first and then braces, so " {value} " and "value"
            ' give the same text.
            Return New Guid(pID.Trim().Trim("{"c, "}"c)).ToString("D")
        Catch ex As Exception
            ' Unparsable input returns Guid.Empty's text instead of throwing, so the query string
            ' can still be built.
            Return Guid.Empty.ToString("D")
        End Try
    End Function

    ''' <summary>
    ''' Collects every saved ELID on the sheet and either hands them to SubmitForm.aspx or submits
    ''' them here with a reviewer chosen by the employee's SubmitTo level.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Me.MaintainScrollPositionOnPostBack = False

        ' Clears the previous submission's state so an early exit does not leave old IDs behind.
        Session("SubmitELIDs") = Nothing
        Session("SubmitFilterOn") = Nothing

        ' Sized to the row count, but each row can hold up to seven IDs (ELID0 to ELID6). Two rows
        ' with five IDs each start with 2 slots, which ReDim Preserve grows one at a time to 10.
        Dim elIDArr(dtNew.Rows.Count - 1) As String
        Dim i As Integer
        Dim mDataRow As DataRow
        Dim myCounter As Integer
        Dim elIDArrCount As Integer

        For i = 0 To dtNew.Rows.Count - 1
            mDataRow = dtNew.Rows(i)
            For myCounter = 0 To 6
                If Not IsDBNull(mDataRow.Item("ELID" & myCounter)) Then
                    If mDataRow.Item("ELID" & myCounter) <> "" Then
                        If elIDArrCount > dtNew.Rows.Count - 1 Then
                            ReDim Preserve elIDArr(elIDArrCount)
                        End If
                        elIDArr(elIDArrCount) = mDataRow.Item("ELID" & myCounter) & ""
                        elIDArrCount = elIDArrCount + 1
                    End If
                End If
            Next
        Next
        ' Trims the array to the IDs found; with none, ReDim Preserve to -1 yields an empty array,
        ' which the Length check below catches.
        ReDim Preserve elIDArr(elIDArrCount - 1)

        If elIDArr.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript> alert('There are no saved expense entries on this sheet.'); </script>")
            Exit Sub
        End If

        ' The IDs and filter state are stored in Session before any redirect, so they survive into
        ' the next page.
        Session.Add("SubmitELIDs", elIDArr)
        Session.Add("SubmitFilterOn", chkFilters.Checked)
        Session.Add("SIMPLEEL", True)
        fp_SaveDisplaySettings()

        Dim managerLevel As String = ""
        ' SubmitTo is read only when submit options are hidden: 1 maps to CM, 2 to PM, 3 to EM,
        ' and anything else to "", which leads to the redirect.
        If Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False Then

            managerLevel = mdlGProc.gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';", Session("cnGlobal"))

            If managerLevel <> "" And managerLevel <> "0" Then

                Select Case managerLevel
                    Case "1"
                        managerLevel = "CM"
                    Case "2"
                        managerLevel = "PM"
                    Case "3"
                        managerLevel = "EM"
                    Case Else
                        managerLevel = ""
                End Select

            End If

        End If

        ' An empty level sends the user to SubmitForm.aspx. Response.Redirect ends the response by
        ' default, so nothing after it in this branch runs.
        If managerLevel = "" Then
            Me.MaintainScrollPositionOnPostBack = False

            ' The employee's SubmitTo is saved for the next page only when the view is not the
            ' project label view.
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = mdlGProc.gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
            End If

            Response.Redirect("SubmitForm.aspx")

            Me.MaintainScrollPositionOnPostBack = True
        Else
            Select Case managerLevel
                Case "CM"
                    managerLevel = "CM"
                Case "PM"
                    managerLevel = "PM"
                Case "EM"
                    managerLevel = "EM"
            End Select

        End If
        ' Updating the ELID's of the ELIDs which are Submitted for Approval 

        Dim tmpTE As New DataSet
        Dim SQL As String
        ' Session("ELST_Where") supplies the FROM clause's continuation, so it decides which rows
        ' load; IDs outside that set take the skipped branch below.
        SQL = "SELECT ExpenseLog.ELID, ExpenseLog.EmployeeID, ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, ExpenseLog.ELCost, ExpenseLog.ELMarkup, ExpenseLog.ELBillable, ExpenseLog.ELChgAmt, ExpenseLog.ELMemo, ExpenseLog.ELBilled, ExpenseLog.ELBilled, ExpenseLog.ELDate, ExpenseLog.TransactionID, ExpenseLog.ELUnits, ExpenseLog.TransNumOld, ExpenseLog.ELMemoFlag, ExpenseLog.ELPosted, ExpenseLog.ELFlag1, ExpenseLog.ELFlag2, ExpenseLog.ELFlag3, ExpenseLog.ELTax1, ExpenseLog.ELTax2, ExpenseLog.ELTax3, ExpenseLog.ELTaxFlag, ExpenseLog.Reimbursable, ExpenseLog.ELPaid, ExpenseLog.IsProduct, ExpenseLog.isSub, ExpenseLog.LastUpdated, ExpenseLog.ApprovedBy, ExpenseLog.ApprovalStatus "
        SQL = SQL & "FROM ExpenseLog "
        SQL = SQL + Session("ELST_Where")

        Dim oleTEAdapter As OleDbDataAdapter
        Dim oleTECmdBldr As OleDbCommandBuilder

        ' Session("cnGlobal") must hold an OleDbConnection here. The command builder derives the
        ' UPDATE from this SELECT, which needs the key column (ELID) in the result.
        oleTEAdapter = New OleDbDataAdapter(SQL, CType(Session("cnGlobal"), OleDbConnection))
        oleTECmdBldr = New OleDbCommandBuilder(oleTEAdapter)

        oleTEAdapter.Fill(tmpTE, "DataEL")
        Dim strMsg As String = "Selected entries were successfully Submitted for Approval"
        Dim row() As DataRow
        For Each strELID As String In elIDArr
            'Get the Approver if the Chargeable value set to Client Manager on this Client
            'Get the Project Manager/Employee Manager if the Chargeable value set to "PM" or "EM"

            If strELID Is Nothing Then Continue For
            ' The ID is inserted into the filter as is, with no quote doubling.
            row = tmpTE.Tables("DataEL").Select("ELID='" & strELID.ToString & "'")

            If row.Length > 0 Then
                row(0).BeginEdit()
                Dim pReviewedBy As String = ""
                ' CM uses the client's EmployeeID and falls back to the project's EmployeeID when
                ' that is blank; PM always uses the project's EmployeeID.
                If managerLevel = "CM" Then
                    pReviewedBy = mdlGProc.gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(row(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    If pReviewedBy.Trim = "" Then
                        pReviewedBy = mdlGProc.gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(row(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If
                End If
                If managerLevel = "PM" Then
                    pReviewedBy = mdlGProc.gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(row(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                End If
                ' EM uses the user's EmpManager, except for SUPERVISOR or when none is set, in
                ' which case the project's EmployeeID is used.
                If managerLevel = "EM" Then
                    If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        pReviewedBy = mdlGProc.gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';", Session("cnGlobal"))
                    End If
                    If pReviewedBy.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                        pReviewedBy = mdlGProc.gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(row(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If
                End If

                ' Status moves from null, 0 or 4 to 1. Status 1 stays 1 with the same reviewer and
                ' becomes 3 when the reviewer changes. Any other status keeps its value.
                If IsDBNull(row(0).Item("ApprovalStatus")) Then
                    row(0).Item("ApprovalStatus") = 1
                    row(0).Item("ApprovedBy") = pReviewedBy
                ElseIf row(0).Item("ApprovalStatus") = 0 Then
                    row(0).Item("ApprovalStatus") = 1
                    row(0).Item("ApprovedBy") = pReviewedBy
                ElseIf row(0).Item("ApprovalStatus") = 1 Then
                    If pReviewedBy <> row(0).Item("ApprovedBy") Then row(0).Item("ApprovalStatus") = 3
                    row(0).Item("ApprovedBy") = pReviewedBy
                ElseIf row(0).Item("ApprovalStatus") = 4 Then
                    row(0).Item("ApprovalStatus") = 1
                    row(0).Item("ApprovedBy") = pReviewedBy
                End If
                ' LastUpdated is set on every matched row in UTC, so rows whose status did not
                ' change are still written back.
                row(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                row(0).EndEdit()

            Else
                strMsg = "Some of the Entries were skipped because they were already Approved"
            End If
        Next


        ' Only modified rows go to Update, so the generated UPDATE runs once per changed entry.
        If tmpTE.HasChanges(DataRowState.Modified) Then
            oleTEAdapter.Update(tmpTE.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If
        Erase row
    End Sub

End Class
