' Records expense log entries from a time and expense page and sets up the page's lookup links.
' saveExpenseLog checks one entry against settings held in Session: the closing date, the allowed
' date window, negative amounts, and whether the expense item, project and budget membership
' exist. It then fills an ExpenseEntry from the Expense and Project rows, inserts it, and appends
' the inserted GUIDs to fs_InsertedGUIDArray. Clicking the save link calls fp_Save. Page_PreRender
' locks or unlocks the employee/vendor box, forces the view mode from the Employee isSub flag, and
' builds the client script that opens the lookup lists; all database work uses the OleDbConnection
' in Session("cnGlobal").
Imports System.Web.HttpServerUtility
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports WebSuite.BQExpenseLog
Imports System.Data.OleDb

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_PreRender sets this text to the employee custom label or the vendor custom label,
    ''' depending on cmbViewBy.
    ''' </summary>
    Protected WithEvents lblEmpProj As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Page_PreRender gives this image an onclick that opens the lookup list, which writes the
    ''' chosen value back into txtEmpProj.
    ''' </summary>
    Protected WithEvents _employeeLookupImage As Global.System.Web.UI.WebControls.Image

#Region "Private Function return Save Log status"

    ''' <summary>
    ''' Returns True only when InsertExpenseLog succeeds, and returns False at the first failed
    ''' check. An empty pUnits means one unit, and an empty pCost takes the expense item's ExpCost.
    ''' rtnMessage is ByRef, so a non-empty value passed in also makes the save stop before any
    ''' database object is built.
    ''' </summary>
    Private Function saveExpenseLog(ByVal pDate As String _
    , ByVal pUnits As String, ByVal pCost As String _
    , ByVal pExpense As String _
    , ByVal pEmployee As String _
    , ByVal pProject As String _
    , ByVal pELDescription As String _
    , ByRef rtnMessage As String _
    , ByVal pMemo As String _
    ) As Boolean
        ' Holds the entry date string, which CDate parses for the closing-date comparison.
        Dim lsSQL As String = pDate

        ' Code for Zero Hour Entries
        Dim lbZeroHourEntry As Boolean
        lbZeroHourEntry = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, "")
        If pUnits <> "" Then
            ' Units typed in US notation are converted to the global decimal format before CDbl
            ' reads them in the negative check.
            pUnits = gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "1"
        End If

        ' The comparison uses <=, so an entry dated exactly on the closing date is also refused.
        If CDate(lsSQL) <= Session("gs_ClosingDate") Then
            rtnMessage = "Expense Entries with date prior to the closing date are not permitted."
            Return False
        End If

        'check if date entered is within allowed limits.
        Dim lnDaysDiff As Integer
        ' Positive means the entry is in the past and negative means it is in the future.
        ' ToShortDateString drops today's time part, so an entry 3 days ago gives 3 and an entry
        ' tomorrow gives -1.
        lnDaysDiff = DateDiff(DateInterval.Day, CDate(pDate), CDate(Now.ToShortDateString))

        ' The allowed day window applies only to users who are not permitted to adjust dates
        ' beyond the system settings.
        If Session("giELAdjustDateBeyondSystemSettings") = False Then
            Dim lnOld As Integer = CInt(Session("DATE_ENT_OLDER_EXP"))
            Dim lnFuture As Integer = CInt(Session("DATE_ENT_GREATER_EXP"))
            Select Case lnDaysDiff
                Case 0   ' valid date
                Case Is > 0         ' entry date is older than todays date
                    ' With DATE_ENT_OLDER_EXP at 30, an entry 30 days old passes and one 31 days
                    ' old is refused.
                    If lnDaysDiff > lnOld Then
                        ' beyond allowed range maintain message in rtnMessage
                        rtnMessage = "Your security settings restrict you from recording a expense entry \n"
                        rtnMessage = rtnMessage & "that is more than " & lnOld & " days old."
                        Return False
                    End If
                Case Is < 0         'entrty date is after todays date
                    ' The day difference is made positive before it is compared with the future
                    ' limit. With DATE_ENT_GREATER_EXP at 0, any future date is refused.
                    If (lnDaysDiff * -1) > lnFuture Then
                        ' beyond allowed range maintain message in rtnMessage
                        rtnMessage = "Your security settings restrict you from recording a expense entry \n"
                        rtnMessage = rtnMessage & "that is more than " & lnFuture & " days in advance."
                        Return False
                    End If
            End Select
        End If

        ' Negative units or cost are rejected without setting rtnMessage.
        If Session("AllowNegTE") = False And (CDbl(pUnits) < 0 Or (pCost <> "" AndAlso CDbl(pCost) < 0)) Then
            Return False
        End If

        ' This catches a message that was already set when the method was called.
        If rtnMessage <> "" Then
            Return False
        End If

        Dim ls_EXPID As String = pExpense

        Dim lo_ExpLog As ExpenseEntry
        ' A gs_DataProvider of "JET", in any letter case, selects the MSAccess database type; any
        ' other value selects SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            lo_ExpLog = New ExpenseEntry(Session("cnGlobal"), DataBaseType.MSAccess)
        Else
            lo_ExpLog = New ExpenseEntry(Session("cnGlobal"), DataBaseType.SQL)
        End If

        ' Quotes in the ID are doubled so it fits inside the SQL literal. Rows(0) of this table is
        ' read later for ExpBillable and ExpCost.
        lo_ExpLog.ExpenseTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)

        If lo_ExpLog.ExpenseTable Is Nothing OrElse lo_ExpLog.ExpenseTable.Rows.Count = 0 Then
            rtnMessage = "The expense item does not exist in the system. Please enter the approporiate expense item value."
            Return False
        End If
        ' PreRender treats index 0 as the employee view and index 1 as the vendor view; only these
        ' load the Employee and Project rows.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1 Then
            lo_ExpLog.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
            Dim lo_ProjectTable As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
            ' The ProjectTable setter reads Rows(0), so a pProject with no Project row is rejected first.
            If lo_ProjectTable.Rows.Count = 0 Then
                ' The message uses the project custom label held in the session.
                rtnMessage = "The " & Session("gs_Project_CusLabels_0") & " does not exist in the system. Please enter the approporiate value."
                Return False
            End If
            lo_ExpLog.ProjectTable = lo_ProjectTable
        End If

        'Code to restrict expense entries to BX Owner and those listed on the filterset Tkt# 111058956
        If cmbViewBy.SelectedIndex = "0" Or cmbViewBy.SelectedIndex = "1" Then
            ' Appending "" turns a DBNull BudgetID into an empty string, so a project without a
            ' budget skips the membership check.
            Dim ls_BudgetID As String = lo_ExpLog.ProjectTable.Rows(0).Item("BudgetID") & ""
            Dim lsQuery As String
            Dim lo_UP_ReadCmd As OleDbCommand
            Dim lo_UP_Reader As OleDbDataReader
            ' chk if Employees are allowed to record TE against just the employees in the related budget.
            Dim ag_i As Short = IIf(IsDBNull(lo_ExpLog.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly")), 0, lo_ExpLog.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly") & "")
            ' In VB, comparing a Short with True compares it with -1. So the check runs only when
            ' the flag converts to -1 and the project has a budget.
            If ag_i = True And ls_BudgetID <> "" Then
                'chk for Filter set / bud ex owner.
                lsQuery = "SELECT EmployeeID FROM BudgetExpense WHERE "
                lsQuery &= "BudgetID = '" & Replace(ls_BudgetID, "'", "''") & "' AND "
                lsQuery &= "EmployeeID = '" & Replace(lo_ExpLog.EmployeeID, "'", "''") & "';"
                lo_UP_ReadCmd = New OleDbCommand(lsQuery, CType(Session("cnGlobal"), OleDbConnection))
                ' The first query looks for the employee listed directly on a BudgetExpense row of
                ' this budget.
                lo_UP_Reader = lo_UP_ReadCmd.ExecuteReader()

                If lo_UP_Reader.Read = False Then
                    ' The reader is closed before the same command runs the fallback query on the
                    ' shared connection.
                    lo_UP_Reader.Close()
                    ' Fallback query. The entry is refused only when the budget's employee-group
                    ' rows also do not include the employee.
                    lsQuery = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail "
                    lsQuery &= "ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE "
                    lsQuery &= "((BudgetExpense.BudgetID = '" & Replace(ls_BudgetID, "'", "''") & "') AND "
                    lsQuery &= "(EmployeeGroupDetail.EmployeeID = '" & Replace(lo_ExpLog.EmployeeID, "'", "''") & "'));"
                    lo_UP_ReadCmd.CommandText = lsQuery
                    lo_UP_Reader = lo_UP_ReadCmd.ExecuteReader()
                    ' The entry is refused only when the direct query and the group query both
                    ' return no rows.
                    If lo_UP_Reader.Read = False Then
                        If lo_UP_Reader.IsClosed = False Then lo_UP_Reader.Close()
                        lo_UP_Reader = Nothing
                        lo_UP_ReadCmd = Nothing
                        rtnMessage = "You are not allowed to record expenses against this " & Session("gs_Project_CusLabels_0") _
                        & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " _
                        & Session("Budget_CustomLabel") & " associated to it. Also, the " _
                        & Session("gs_Project_CusLabels_0") & " settings have been restricted to log expenses to the " _
                        & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " _
                        & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and hence restricted."
                        Return False
                    End If
                    lo_UP_Reader.Close()
                End If
                ' The IsClosed guard is needed because the fallback path has already closed its
                ' reader.
                If lo_UP_Reader.IsClosed = False Then lo_UP_Reader.Close()
                lo_UP_Reader = Nothing
                lo_UP_ReadCmd = Nothing
            End If
        End If
        'end of code to restrict expense entries to BX Owner and those listed on the filterset Tkt# 111058956


        'New code to allow editing of GL Description as part of the expense log addition to analysis. 
        If Session("gi_ELAllowDescriptionEdit") = True Then
            If pELDescription <> String.Empty Then
                ' Descriptions longer than 100 characters are cut to their first 100. An empty
                ' description is still assigned as it is.
                If pELDescription.Length > 100 Then
                    pELDescription = pELDescription.Substring(0, 100)
                End If
            End If
            lo_ExpLog.Description = pELDescription
        End If
        'end of code to allow editing of GL Description as part of the expense log addition to analysis.

        lo_ExpLog.Billable = lo_ExpLog.ExpenseTable.Rows(0).Item("ExpBillable")

        'New Code to eval Expense Type editing. 
        If Session("ExpenseTableAJAX") Is Nothing = False Then
            Dim lo_DT As DataTable
            lo_DT = Session("ExpenseTableAJAX")
            If lo_DT Is Nothing = False Then
                Dim lo_DR() As DataRow
                ' Picks session rows whose ID begins with the expense ID followed by the " |. "
                ' separator; for example, ExpenseID TRAVEL matches "TRAVEL |. ...".
                lo_DR = lo_DT.Select("ID Like '" & lo_ExpLog.ExpenseID & " |. %'")
                If lo_DR Is Nothing = False Then
                    If lo_DR.Length > 0 Then
                        Dim lsa_Values() As String
                        ' With two columns the packed value is read from column 1, otherwise from
                        ' column 0. Splitting "TRAVEL |. Taxi |. NB" gives three parts, and the
                        ' third part "NB" makes the entry non-billable.
                        If lo_DR(0).ItemArray.Length = 2 Then
                            lsa_Values = Split(lo_DR(0).Item(1), " |. ")
                        Else
                            lsa_Values = Split(lo_DR(0).Item(0), " |. ")
                        End If
                        If lsa_Values.Length > 0 Then
                            If lsa_Values(2).ToString.Trim = "NB" Then
                                lo_ExpLog.Billable = False
                            Else
                                ' Any third part other than "NB" makes the entry billable,
                                ' overriding the ExpBillable value of the expense item.
                                lo_ExpLog.Billable = True
                            End If
                        End If
                    Else
                        'nothing to worry
                    End If
                Else
                    'nothing to worry
                End If
            Else
                'nothing to worry
            End If
        Else
            'nothing to worry
        End If
        'end of code to eval Expense Type editing. 

        lo_ExpLog.Tax1 = 0
        lo_ExpLog.Tax2 = 0
        lo_ExpLog.Tax3 = 0
        ' The project's ExpPartofContract flag is read as a string so it can be compared with
        ' "-1".
        Dim ls_SQLStr As String = gf_ExecuteQueryScalar("SELECT ExpPartofContract FROM Project WHERE ProjectID ='" & Replace(lo_ExpLog.ProjectID, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
        ' ELXtra becomes 0 when the entry is not billable, or when it is billable and the
        ' project's flag is "-1". For example, a billable entry on a project whose flag is "0"
        ' gets -1.
        If lo_ExpLog.Billable = 0 Or ((lo_ExpLog.Billable = -1) And (ls_SQLStr = "-1")) Then
            lo_ExpLog.ELXtra = 0
        Else
            lo_ExpLog.ELXtra = -1
        End If

        If pUnits <> "" Then
            lo_ExpLog.Units = pUnits
        Else
            lo_ExpLog.Units = 1
        End If

        If pCost <> "" Then
            lo_ExpLog.ELCost = Convert.ToDouble(pCost)
        Else
            ' When no cost is typed, the expense item's default ExpCost is used. A DBNull or zero
            ' default is refused with a prompt to enter the amount.
            If IsDBNull(lo_ExpLog.ExpenseTable.Rows(0).Item("ExpCost")) = True OrElse lo_ExpLog.ExpenseTable.Rows(0).Item("ExpCost") = 0 Then
                rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value by switching to amount mode"
                Return False
            Else
                lo_ExpLog.ELCost = lo_ExpLog.ExpenseTable.Rows(0).Item("ExpCost")
            End If
        End If

        ' The date is wrapped in # delimiters, the date literal form used by Access SQL.
        lo_ExpLog.ELDate = "#" & pDate & "#"
        ' Defaults when there is no memo: the memo is not shown on the journal, is shown on the
        ' invoice, and the approval status is 0.
        lo_ExpLog.ShowMemoOnJournal = False
        lo_ExpLog.ShowMemoOnInvoice = True
        lo_ExpLog.ApprovalStatus = 0
        If pMemo <> "" Then
            lo_ExpLog.Memo = pMemo
            'start of new code to record the memo on journal and invoice indicators. Tkt# 130475063
            If chkMemoOnJournal.Checked = False Then
                lo_ExpLog.ShowMemoOnJournal = False
            Else
                lo_ExpLog.ShowMemoOnJournal = True
            End If
            If chkMemoOnInvoice.Checked = False Then
                lo_ExpLog.ShowMemoOnInvoice = False
            Else
                lo_ExpLog.ShowMemoOnInvoice = True
            End If
            'end of new code to record the memo on journal and invoice indicators. Tkt# 130475063
        End If
        'wht about other1, other2 and other3 columns of Expense table.
        lo_ExpLog.Other1 = gf_ExecuteQueryScalar("SELECT Expense.Other1 FROM Expense WHERE ExpID = '" & Replace(ls_EXPID, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
        ' Other1, Other2 and Other3 are copied from the expense item, each through its own scalar
        ' query.
        lo_ExpLog.Other2 = gf_ExecuteQueryScalar("SELECT Expense.Other2 FROM Expense WHERE ExpID = '" & Replace(ls_EXPID, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
        lo_ExpLog.Other3 = gf_ExecuteQueryScalar("SELECT Expense.Other3 FROM Expense WHERE ExpID = '" & Replace(ls_EXPID, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

        lo_ExpLog.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
        ' The entry is marked as new before the insert runs.
        lo_ExpLog._ELNewEntry = True
        Dim lb_ExpLogSaved As Boolean = lo_ExpLog.InsertExpenseLog()
        ' The object's message replaces rtnMessage whether or not the insert succeeded.
        rtnMessage = lo_ExpLog.ReturnMessage

        ' GUIDs build up across calls on this page object as a comma list; for example, saving "a"
        ' and then "b" gives "a,b".
        If fs_InsertedGUIDArray = "" Then
            fs_InsertedGUIDArray = lo_ExpLog.InsertedGUIDArray
        Else
            fs_InsertedGUIDArray = fs_InsertedGUIDArray & "," & lo_ExpLog.InsertedGUIDArray
        End If

        ' The success text is compared after trimming and upper-casing. When alerts are switched
        ' off (-1), success is shown in the browser status bar; every other message raises an
        ' alert.
        If lo_ExpLog.ReturnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), _
            "Alert Message", _
            "<script language=Javascript>window.status='" & System.Web.HttpUtility.JavaScriptStringEncode(lo_ExpLog.ReturnMessage) & "' </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), _
            "Alert Message", _
            "<script language=Javascript>alert('" & System.Web.HttpUtility.JavaScriptStringEncode(lo_ExpLog.ReturnMessage) & "') </script>")
        End If

        ' The method returns the insert result itself; the message shown above comes from the
        ' entry object.
        Return lb_ExpLogSaved
    End Function
#End Region

    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Saving is done entirely by fp_Save.
        fp_Save()
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The restrictions apply to signed-in users other than SUPERVISOR, with the user ID
        ' compared case-insensitively.
        If Session("gs_UserID") <> "" And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            ' Users without read-all rights can either edit the box, if they are allowed as
            ' managers, or have it locked to their own user ID.
            If Session("giELReadAllEmpData") = False Then
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    txtEmpProj.Enabled = True
                Else
                    txtEmpProj.Text = Session("gs_UserID")
                    txtEmpProj.ReadOnly = True
                End If
            End If
            'handling AJAX code for Project Control.
            If Session("UseProjectCtrl") IsNot Nothing Then
                If Session("UseProjectCtrl") = "True" Then
                    ' When the project control is on, the text-changed handler runs again on every
                    ' render so that dependent controls follow the current employee.
                    txtEmpProj_TextChanged(txtEmpProj, Nothing)
                End If
            End If
        End If

        Dim ls_EmployeeID As String = String.Empty
        Dim ls_ProjectID As String = String.Empty
        ' The value is URL-encoded and then JavaScript-encoded because it is placed in a query
        ' string inside a single-quoted script literal.
        ls_EmployeeID = System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(txtEmpProj.Text))
        ' The project ID stays empty; the expense lookup instead takes the project from the client
        ' variable currentProjectValue.
        ls_ProjectID = ""

        If Session("gs_UserID") <> "" And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            Dim ls_SQLStr As String
            Dim subCheck As String
            ls_SQLStr = "SELECT isSub FROM Employee WHERE EmployeeID='" & Replace(txtEmpProj.Text, "'", "''") & "';"
            ' An isSub of "0" forces the employee view, and any other non-empty value forces the
            ' vendor view. An empty result, as when no Employee row is found, leaves the current
            ' selection.
            subCheck = gf_ExecuteQueryScalar(ls_SQLStr, CType(Session("cnGlobal"), OleDbConnection))
            If subCheck <> "" Then
                If subCheck = "0" Then 'not a subcontractor, restrict to employee only view
                    cmbViewBy.SelectedIndex = 0
                Else 'is a subcontractor, restrict to vendor only view
                    cmbViewBy.SelectedIndex = 1
                End If
            End If
        End If

        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0")
            ' The employee view passes ReqObj=0 with txtBx=1 for the employee box. The vendor view
            ' below passes ReqObj=2.
            _employeeLookupImage.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=1&ReqObj=0&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & ls_EmployeeID & "&CRul=True&cPID=" & ls_ProjectID & "&PC=" & Session("UseProjectCtrl") _
                    & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")
            ' The ' + currentProjectCell + ' splice is evaluated in the browser, so the lookup
            ' writes into whichever project cell is current when it is clicked.
            lstProject.Attributes.Add("href", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & ls_EmployeeID & "&CRul=True&cPID=" & ls_ProjectID & "&PC=" & Session("UseProjectCtrl") _
                    & "&reqtextbxName=' + currentProjectCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
            ' Clicking the project link sets the HiddenF1 field to 1 before the href runs.
            lstProject.Attributes.Add("onclick", "javascript:document.getElementById('HiddenF1').value=1")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("VNDRCustonLabel")
            _employeeLookupImage.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=1&ReqObj=2&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & ls_EmployeeID & "&CRul=True&cPID=" & ls_ProjectID & "&PC=" & Session("UseProjectCtrl") _
                    & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")
            lstProject.Attributes.Add("href", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=2&ReqObj=2&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & ls_EmployeeID & "&CRul=True&cPID=" & ls_ProjectID & "&PC=" & Session("UseProjectCtrl") _
                                      & "&reqtextbxName=' + currentProjectCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
            lstProject.Attributes.Add("onclick", "javascript:document.getElementById('HiddenF1').value=1")
        End If

        ' The expense lookup passes cmbViewBy.SelectedIndex as ReqObj, unlike the fixed 0 or 2
        ' used above. It brings the popup to the front and returns false to cancel the control's
        ' default click action.
        lstExpense.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?frm=st&txtBx=4&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & ls_EmployeeID & "&CRul=True&cPID=' + currentProjectValue + '&PC=" & Session("UseProjectCtrl") _
            & "&reqtextbxName=' + currentExpenseCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();return false;")
    End Sub
End Class
