' Code for an expense log page that handles its custom fields and related lookups. It answers
' client callbacks about whether an expense has a memo, and fills the paid-date dropdowns. It also
' adds vendor bill links to grid rows, loads custom captions and types, fills and checks the
' custom text boxes, and works out how much of a contract an entry uses.
' fp_GetCustomLabelAndTypes_CustomFields must run before txtExpense_TextChanged, because it stores
' the Other1–Other3 field types in Session and the handler reads them from there. Every database
' call goes through the connection held in Session("cnGlobal"). Session("gs_ELFocusID") holds the
' ID of the control that should get focus next.
Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web


Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

#Region " Call Back Routine "

    ''' <summary>
    ''' Runs the memo lookup only when the upper-cased argument differs from
    ''' Session("PreviousExpID"), so that session value must be stored in upper case to skip a
    ''' repeat. When the lookup is skipped, fs_callBackResponse keeps whatever value it had before.
    ''' </summary>
    Public Sub RaiseCallbackEvent(ByVal eventArgument As String) Implements System.Web.UI.ICallbackEventHandler.RaiseCallbackEvent
        If Session("PreviousExpID") <> eventArgument.ToUpper Then
            Dim lsSelect As String
            Dim lsResult As String
            ' Each single quote in the ID is doubled so the ID stays inside one quoted SQL
            ' literal.
            lsSelect = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & eventArgument.Replace("'", "''") & "';"
            lsResult = gf_ExecuteQueryScalar(lsSelect, Session("cnGlobal"))
            ' Any non-empty memo text gives "true"; an empty result gives "false".
            If lsResult <> "" Then
                fs_callBackResponse = "true"
            Else
                fs_callBackResponse = "false"
            End If
        End If
    End Sub

#End Region

    Protected Sub chkPaid_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPaid.CheckedChanged
        ' Today's parts are turned into unpadded strings, such as "5" rather than "05", so the
        ' dropdown item values must be unpadded too. Setting a SelectedValue that no item has
        ' throws, and this applies to the placeholders below as well.
        If chkPaid.Checked = True Then
            ddDayPaid.SelectedValue = Today.Day
            ddMonthPaid.SelectedValue = Today.Month
            ddYearPaid.SelectedValue = Today.Year
        Else
            ddDayPaid.SelectedValue = "DD"
            ddMonthPaid.SelectedValue = "MM"
            ddYearPaid.SelectedValue = "YYYY"
        End If
    End Sub

    ''' <summary>
    ''' Walks the rows of _dataTable next to the items of gridEL by the same index, so both must be
    ''' in the same order. A row with a VendorBillID gets the bill icon and a double-click that
    ''' opens that bill. A row without one has its icon hidden.
    ''' </summary>
    Private Sub fp_Bind_VendorBillImage()
        Dim objImageVendorBill As Image = Nothing
        Dim objDataGridItemCollectionNext As DataGridItem = Nothing
        Dim strVendorBillPrstn = ""
        For i As Int16 = 0 To _dataTable.Rows.Count - 1
            ' Stops when the grid has fewer items than the table has rows. For example, with 25
            ' rows and 10 items the loop ends at i = 10.
            If gridEL.Items.Count = i Then
                Exit For
            End If
            ' Finding Controls at Run Time
            objImageVendorBill = CType(gridEL.Items(i).FindControl("imgVendorBill"), Image)

            If IsDBNull(_dataTable.Rows(i).Item("VendorBillID")) = False Then
                If objImageVendorBill IsNot Nothing Then
                    objImageVendorBill.ImageUrl = "~/images/Buttons/VendorBills.png"
                    objImageVendorBill.ToolTip = "VendorBill"
                    ' Each value is URL-encoded for the query string and then JavaScript-encoded,
                    ' so it fits inside the single-quoted window.open literal.
                    objImageVendorBill.Attributes.Add("ondblClick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(_dataTable.Rows(i).Item("VendorBillID").ToString)) & "&teVendorID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtEmpProj.Text)) & "');Nwnd.focus();")
                End If
            Else
                If objImageVendorBill IsNot Nothing Then
                    ' A single row without a vendor bill hides the page-level ViewByImage and
                    ' ViewByLabel controls, even when other rows have bills.
                    ViewByImage.Visible = False
                    ViewByLabel.Visible = False
                    CType(gridEL.Items(i).FindControl("imgVendorBill"), Image).Visible = False
                    objImageVendorBill.Attributes.Remove("ondblClick")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads Other1–Other3 for the entered expense ID into TxtCstm1–TxtCstm3, based on the types in
    ''' Session. A String or empty type shows the raw value. Any other type shows the value only
    ''' when the 'Expense Code' CustomLabel row has the same type; otherwise the box is cleared. The
    ''' Session types come from the 'Expense Log' labels, so both settings must agree before a typed
    ''' value is shown.
    ''' </summary>
    Protected Sub txtExpense_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtExpense.TextChanged
        Dim dtrExpense As OleDbDataReader = Nothing
        Dim cmdExpense As OleDbCommand = Nothing
        Dim strExpense As String = String.Empty
        Try
            strExpense = "SELECT Expense.Other1,Expense.Other2,Expense.Other3 FROM Expense WHERE ExpID = ?;"
            cmdExpense = New OleDbCommand(strExpense, Session("cnGlobal"))
            ' OleDb binds "?" placeholders by position, so the parameter name plays no part in the
            ' binding.
            cmdExpense.Parameters.AddWithValue("ExpID", txtExpense.Text)
            dtrExpense = cmdExpense.ExecuteReader
            If dtrExpense.HasRows Then
                ' With no matching row the text boxes keep their earlier values. If several rows
                ' match, the last one read wins.
                While dtrExpense.Read
                    'Custom fields
                    Dim othertypeTE As Object = Session("Other1TypeExpens")
                    If othertypeTE = "String" OrElse othertypeTE = "" Then
                        ' Appending "" turns a DBNull value into an empty string.
                        TxtCstm1.Text = dtrExpense("Other1") & ""
                    ElseIf othertypeTE = "Numeric" Then
                        TxtCstm1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other1'", Session("cnGlobal")).ToString = "Numeric", dtrExpense("Other1") & "", "")
                    ElseIf othertypeTE = "Date" Then
                        TxtCstm1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other1'", Session("cnGlobal")).ToString = "Date", dtrExpense("Other1") & "", "")
                    ElseIf othertypeTE = "Currency" Then
                        TxtCstm1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other1'", Session("cnGlobal")).ToString = "Currency", dtrExpense("Other1") & "", "")
                    End If
                    Dim othertypeVB As Object = Session("Other2TypeExpens")
                    If othertypeVB = "String" OrElse othertypeVB = "" Then
                        TxtCstm2.Text = dtrExpense("Other2") & ""
                    ElseIf othertypeVB = "Numeric" Then
                        TxtCstm2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other2'", Session("cnGlobal")).ToString = "Numeric", dtrExpense("Other2") & "", "")
                    ElseIf othertypeVB = "Date" Then
                        TxtCstm2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other2'", Session("cnGlobal")).ToString = "Date", dtrExpense("Other2") & "", "")
                    ElseIf othertypeVB = "Currency" Then
                        TxtCstm2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other2'", Session("cnGlobal")).ToString = "Currency", dtrExpense("Other2") & "", "")
                    End If
                    Dim othertypeRB As Object = Session("Other3TypeExpens")
                    If othertypeRB = "String" OrElse othertypeRB = "" Then
                        TxtCstm3.Text = dtrExpense("Other3") & ""
                    ElseIf othertypeRB = "Numeric" Then
                        TxtCstm3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other3'", Session("cnGlobal")).ToString = "Numeric", dtrExpense("Other3") & "", "")
                    ElseIf othertypeRB = "Date" Then
                        TxtCstm3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other3'", Session("cnGlobal")).ToString = "Date", dtrExpense("Other3") & "", "")
                    ElseIf othertypeRB = "Currency" Then
                        TxtCstm3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other3'", Session("cnGlobal")).ToString = "Currency", dtrExpense("Other3") & "", "")
                    End If

                End While
            End If
            Session("gs_ELFocusID") = "txtELDescription"
            ' The reader is set to Nothing after closing so the Finally block does not close it a
            ' second time.
            dtrExpense.Close()
            dtrExpense = Nothing

            ' The hidden form fields show which client action caused the postback. CDbl of a
            ' missing field, which is Nothing, gives 0. When the required fields are missing after
            ' a postback from the expense list, the expense ID is cleared and the handler stops.
            If CDbl(Request.Form("HdnDoPostBKtxtEmpProj2")) = 1 Or CDbl(Request.Form("HdnDoPostBkExpnLst")) = 1 Then
                If ff_CheckELRequiredFields() = False Then
                    If CDbl(Request.Form("HdnDoPostBkExpnLst")) = 1 Then
                        txtExpense.Text = ""
                    End If
                    Exit Sub
                End If
            End If
        Catch ex As Exception

        Finally
            ' The Finally block closes the reader even when a query or conversion fails partway
            ' through.
            If dtrExpense IsNot Nothing Then
                dtrExpense.Close()
                dtrExpense = Nothing
            End If
            cmdExpense = Nothing
            strExpense = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Resets the Tax, Flag and Other defaults in Session, then overrides them from the CustomLabel
    ''' rows for 'Expense Log'. The Expens_CustomLabel_OtherN keys are never reset here, so a
    ''' caption stored by an earlier call stays in place when the new caption is null.
    ''' </summary>
    Private Sub fp_GetCustomLabelAndTypes_CustomFields()
        Dim dtrCustomLabel As OleDbDataReader = Nothing
        Dim cmdCustomLabel As OleDbCommand = Nothing
        Dim strCustomLabelSql As String = String.Empty
        Session("Expens_CustomLabel_Tax1") = "Tax1"
        Session("Expens_CustomLabel_Tax2") = "Tax2"
        Session("Expens_CustomLabel_Tax3") = "Tax3"
        Session("Other1TypeExpens") = ""
        Session("Other2TypeExpens") = ""
        Session("Other3TypeExpens") = ""
        Session("ELCustomLabelFlag1") = "Flag1"
        Session("ELCustomLabelFlag2") = "Flag2"
        Session("ELCustomLabelFlag3") = "Flag3"
        ' For example, a project label of "Job" gives the header "Job ID", and an empty label
        ' gives "Project ID".
        gridEL.Columns(4).HeaderText = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID", Session("gs_Project_CusLabels_0") & " ID")
        gridEL.Columns(6).HeaderText = Session("EC_CustomLabel")
        strCustomLabelSql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Expense Log'"
        cmdCustomLabel = New OleDbCommand(strCustomLabelSql, Session("cnGlobal"))
        Try
            dtrCustomLabel = cmdCustomLabel.ExecuteReader()
            While dtrCustomLabel.Read
                ' Field names are matched without regard to case, and names outside these six are
                ' ignored.
                Select Case CStr(dtrCustomLabel("cFieldName")).ToUpper
                    Case "OTHER1"
                        If IsDBNull(dtrCustomLabel("cFieldCaption")) = False Then
                            Session("Expens_CustomLabel_Other1") = dtrCustomLabel("cFieldCaption")
                        End If
                        ' A null caption falls back to the default name. Either way a colon is
                        ' appended, giving for example "Other1:".
                        LblExpnsOthr1.Text = IIf(IsDBNull(dtrCustomLabel("cFieldCaption")) = False, dtrCustomLabel("cFieldCaption"), "Other1") & ":"
                        ' Appending "" stores a null type as "", which txtExpense_TextChanged
                        ' handles the same as "String".
                        Session("Other1TypeExpens") = dtrCustomLabel("cFieldType") & ""
                    Case "OTHER2"
                        If IsDBNull(dtrCustomLabel("cFieldCaption")) = False Then
                            Session("Expens_CustomLabel_Other2") = dtrCustomLabel("cFieldCaption")
                        End If
                        LblExpnsOthr2.Text = IIf(IsDBNull(dtrCustomLabel("cFieldCaption")) = False, dtrCustomLabel("cFieldCaption"), "Other2") & ":"
                        Session("Other2TypeExpens") = dtrCustomLabel("cFieldType") & ""
                    Case "OTHER3"
                        If IsDBNull(dtrCustomLabel("cFieldCaption")) = False Then
                            Session("Expens_CustomLabel_Other3") = dtrCustomLabel("cFieldCaption")
                        End If
                        LblExpnsOthr3.Text = IIf(IsDBNull(dtrCustomLabel("cFieldCaption")) = False, dtrCustomLabel("cFieldCaption"), "Other3") & ":"
                        Session("Other3TypeExpens") = dtrCustomLabel("cFieldType") & ""
                    Case "FLAG1"
                        If IsDBNull(dtrCustomLabel("cFieldCaption")) = False Then
                            Session("ELCustomLabelFlag1") = dtrCustomLabel("cFieldCaption")
                        End If
                        chkFlag1.Text = IIf(IsDBNull(dtrCustomLabel("cFieldCaption")) = False, dtrCustomLabel("cFieldCaption"), "Flag1") & ":"
                    Case "FLAG2"
                        If IsDBNull(dtrCustomLabel("cFieldCaption")) = False Then
                            Session("ELCustomLabelFlag2") = dtrCustomLabel("cFieldCaption")
                        End If
                        chkFlag2.Text = IIf(IsDBNull(dtrCustomLabel("cFieldCaption")) = False, dtrCustomLabel("cFieldCaption"), "Flag2") & ":"
                    Case "FLAG3"
                        If IsDBNull(dtrCustomLabel("cFieldCaption")) = False Then
                            Session("ELCustomLabelFlag3") = dtrCustomLabel("cFieldCaption")
                        End If
                        chkFlag3.Text = IIf(IsDBNull(dtrCustomLabel("cFieldCaption")) = False, dtrCustomLabel("cFieldCaption"), "Flag3") & ":"
                End Select
            End While
        Catch ex As Exception

        Finally
            If dtrCustomLabel IsNot Nothing Then
                dtrCustomLabel.Close()
            End If
            dtrCustomLabel = Nothing
            ' The command is created before the Try block, so it is never Nothing when it is
            ' disposed here.
            cmdCustomLabel.Dispose()
            cmdCustomLabel = Nothing
            strCustomLabelSql = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Checks txtOther(i) against othertype(i), so othertype must be at least as long as txtOther.
    ''' Blank boxes are skipped. At the first bad value it registers an alert, clears the box,
    ''' stores the box's ClientID for focus, returns False and checks no further boxes. If an
    ''' exception escapes, the empty Catch falls through and the function returns the Boolean
    ''' default, False.
    ''' </summary>
    Private Function fp_ValidateExpense_CustomFields(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Try
            Dim _i As Int16
            For _i = 0 To txtOther.Length - 1
                If txtOther(_i).Text.Trim <> "" Then
                    Select Case othertype(_i).ToUpper
                        Case "NUMERIC"
                            If IsNumeric(txtOther(_i).Text.Trim) = False Then
                                ' Alerts use the same page type and key, so a repeat registration
                                ' through the same method in one request is ignored.
                                Page.ClientScript.RegisterStartupScript(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value for Custom Field.'); </script>")
                                txtOther(_i).Text = ""
                                Session("gs_ELFocusID") = txtOther(_i).ClientID
                                Return False
                            End If
                        Case "DATE"
                            If IsDate(txtOther(_i).Text.Trim) = False Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date for Custom Field.'); </script>")
                                txtOther(_i).Text = ""
                                Session("gs_ELFocusID") = txtOther(_i).ClientID
                                Return False
                            End If

                        Case "CURRENCY"
                            Try
                                ' Parses the value with the current culture's currency rules, so
                                ' symbols and group separators are accepted. The plain number is
                                ' written back before being formatted as currency.
                                txtOther(_i).Text = Convert.ToString(Double.Parse(txtOther(_i).Text.Trim, NumberStyles.Currency))
                                txtOther(_i).Text = Format(txtOther(_i).Text.Trim, "Currency")
                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseLogPage2), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value for Custom Field.'); </script>")
                                txtOther(_i).Text = ""
                                Session("gs_ELFocusID") = txtOther(_i).ClientID
                                Return False
                            End Try

                    End Select

                End If
            Next
            Return True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Searches the columns in order and returns the first whose header matches exactly, with case
    ''' counting. It returns Nothing when there is no match or when the grid, its columns or the
    ''' header text is Nothing.
    ''' </summary>
    Public Function GetColumnByHeaderText(ByRef dg As DataGrid, _
     ByVal headerText As String) As DataGridColumn
        If dg Is Nothing OrElse _
           dg.Columns Is Nothing OrElse _
           headerText Is Nothing Then
            Return Nothing
        Else
            For Each col As DataGridColumn In dg.Columns
                If col.HeaderText = headerText Then
                    Return col
                End If
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The amount is pArray(0) times pArray(1), with or without the markups described below, or 0.
    ''' Indexes 6 and 7 are read as Booleans, and which of them count depends on
    ''' pExpPartOfContractAmt and Session("EVALTEBILLABLEHRSONLY"). A missing Session value compares
    ''' equal to False, so it takes the False branches.
    ''' </summary>
    Private Function ff_ContractAmountSpentByCurrentEntry(ByVal pExpPartOfContractAmt As Boolean, ByVal pArray() As Object) As Double

        'NOTE- DO NOT CHANGE ARRAY BOUNDS AS PER pArray et[0]rX Sbid [hrCst mrkupPrcnt cstUmKupPrcntVC (admin+Bnft+wrkng) cstUmKupPrcnt+cstUmKupPrcntVC Bllble]
        Dim dblTotal As Double = 0
        If pExpPartOfContractAmt = False Then
            'IF THIS LOOK CONFUSING, EVALUATE THE INNER IFs FROM INNERMOST
            'WHAT CHANGES IS THAT ONE MORE FORMULA IS APPLIED WHEN WE CHECK EXPENSE IS PART OF CONTRACT AMOUNT
            '***PLZ DONT CHANGE ARRAY BOUNDS***
            If HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False Then
                If Convert.ToBoolean(pArray(6)) = False Then 'BILLABLE=NO
                    ' For example, 8 and 50 give 400.
                    dblTotal = CDbl(pArray(0)) * CDbl(pArray(1))
                End If
            Else
                If Convert.ToBoolean(pArray(7)) = True And Convert.ToBoolean(pArray(6)) = False Then  'VB CHKD and billable=no
                    dblTotal = CDbl(pArray(0)) * CDbl(pArray(1))
                End If
            End If
        Else
            If HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False Then
                ' In this mode a False pArray(7) gives the plain product whatever pArray(6) holds.
                If Convert.ToBoolean(pArray(7)) = False Then
                    dblTotal = CDbl(pArray(0)) * CDbl(pArray(1))
                ElseIf Convert.ToBoolean(pArray(7)) = True And Convert.ToBoolean(pArray(6)) = False Then
                    ' The base is pArray(0)*pArray(1). pArray(2) is a percent markup on that base,
                    ' and the sum of pArray(3..5) is a percent applied to the base plus markup,
                    ' as in the charge amount. For example, with 10 and 20 the base is 200; 15%
                    ' gives 30; 10+5+5=20% of 230 gives 46; the total is 276.
                    dblTotal = CDbl(pArray(0)) * CDbl(pArray(1)) + ((CDbl(pArray(0)) * CDbl(pArray(1))) * (CDbl(pArray(2)) / 100)) + ((CDbl(pArray(0)) * CDbl(pArray(1)) + ((CDbl(pArray(0)) * CDbl(pArray(1))) * (CDbl(pArray(2)) / 100))) * ((CDbl(pArray(3)) + CDbl(pArray(4)) + CDbl(pArray(5))) / 100))
                End If
            Else
                ' In billable-only mode only the marked-up case applies, and every other
                ' combination gives 0.
                If Convert.ToBoolean(pArray(7)) = True And Convert.ToBoolean(pArray(6)) = False Then
                    dblTotal = CDbl(pArray(0)) * CDbl(pArray(1)) + ((CDbl(pArray(0)) * CDbl(pArray(1))) * (CDbl(pArray(2)) / 100)) + ((CDbl(pArray(0)) * CDbl(pArray(1)) + ((CDbl(pArray(0)) * CDbl(pArray(1))) * (CDbl(pArray(2)) / 100))) * ((CDbl(pArray(3)) + CDbl(pArray(4)) + CDbl(pArray(5))) / 100))
                End If
            End If
        End If
        ' The total stays 0 when no branch applies, for example when both pArray(6) and pArray(7)
        ' are True.
        Return dblTotal
    End Function

End Class
