#Region " Imports "
Imports System.Web.UI.Page
Imports System.Web.UI
#End Region

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page


#Region " fp_CalcArrayTotsLoop "
    Private Sub fp_CalcArrayTotsLoop()
        '----------------------------------------------------
        'PURPOSE: Loop through Invoice Array and calc totals
        'of the arrays. 
        '
        '   Returns: Temp total in a session array
        '   
        'MODIFIED:  8/18/07
        '----------------------------------------------------
        Dim ls_TotAmt, ls_TotPerComp As String
        Dim li_TotTax, li_Tot As Double
        Dim li_x As Short
        Dim ld_TaxExpAmt, ld_TaxServiceAmt, ld_ExpAmt, ld_ServiceAmt As Double


        ' Any exception is shown by the Catch, and a failure partway through leaves the fields
        ' updated only up to that step and skips both recalculations.
        Try
            ls_TotAmt = "0"
            ls_TotPerComp = "0"
            li_TotTax = 0
            li_Tot = 0

            For li_x = 0 To fs_MIDescription.Count - 1
                ' A blank amount marks a line that fp_AddListEntry added but that has not been
                ' filled in yet, so it is left out of every total. All lists are read by the same
                ' index and must have at least as many entries as fs_MIDescription.
                If CStr(InvoiceItemAmounts(li_x)) <> "" Then
                    ls_TotAmt = ls_TotAmt + CDbl(InvoiceItemAmounts(li_x))
                    ls_TotPerComp = CDbl(ls_TotPerComp) + fd_MIPercentCompleteToTal(li_x)
                    li_TotTax = li_TotTax + InvoiceItemTaxAmounts(li_x)
                    li_Tot = li_Tot + InvoiceItemTotals(li_x)
                    If fb_ExpFlag(li_x) = True Then
                        ld_ExpAmt = ld_ExpAmt + fd_MIPercentCompleteToTal(li_x)
                        ld_TaxExpAmt = ld_TaxExpAmt + InvoiceItemTaxAmounts(li_x)
                    Else
                        ld_ServiceAmt = ld_ServiceAmt + fd_MIPercentCompleteToTal(li_x)
                        ld_TaxServiceAmt = ld_TaxServiceAmt + InvoiceItemTaxAmounts(li_x)
                    End If
                End If
            Next

            'Deduct the tax amounts from li_Tot - these values are those that fall into 1099 expense lines
            li_Tot -= ld_TaxServiceAmt
            li_Tot -= ld_TaxExpAmt

            'Place the tax amounts into a variable and remove all values falling into the 1099 expense lines so they are not calculated twice
            li_TotTax = ld_TaxServiceAmt + ld_TaxExpAmt
            ' The net effect leaves li_Tot where the loop ended, because the same two tax sums are
            ' subtracted above and added back here. li_TotTax ends equal to the loop's own sum.
            li_Tot += li_TotTax

            'Set Service and Expense fields on form after removing the 1099 expense lines
            txtServiceAmt.Text = FormatCurrency(CStr(CDec(ld_ServiceAmt)))
            txtServiceTaxAmt.Text = FormatCurrency(CStr(CDec(ld_TaxServiceAmt)))
            txtExpAmt.Text = FormatCurrency(CStr(CDec(ld_ExpAmt)))
            txtExpTaxAmt.Text = FormatCurrency(CStr(CDec(ld_TaxExpAmt)))


            lblsubtotal.Text = FormatCurrency(CDbl(ls_TotPerComp))
            lblTaxTot.Text = FormatCurrency(li_TotTax)

            ' Blank fields are set to 0 first because FormatCurrency and CDbl throw on an empty
            ' string, which would abort the rest of the routine.
            If mskMisc.Text.Trim = "" Then mskMisc.Text = 0
            mskMisc.Text = FormatCurrency(mskMisc.Text)

            If mskDisc.Text.Trim = "" Then mskDisc.Text = 0
            mskDisc.Text = FormatCurrency(mskDisc.Text)

            If mskRetainer.Text.Trim = "" Then mskRetainer.Text = 0
            mskRetainer.Text = FormatCurrency(mskRetainer.Text)

            If txtRetainage.Text.Trim = "" Then txtRetainage.Text = 0
            txtRetainage.Text = FormatCurrency(txtRetainage.Text)

            If mskPaidToday.Text.Trim = "" Then mskPaidToday.Text = 0
            mskPaidToday.Text = FormatCurrency(mskPaidToday.Text)

            If txtClientRetainer.Text.Trim = "" Then txtClientRetainer.Text = 0
            txtClientRetainer.Text = FormatCurrency(txtClientRetainer.Text)

            If txtRetAva.Text.Trim = "" Then txtRetAva.Text = 0
            txtRetAva.Text = FormatCurrency(txtRetAva.Text)


            If mskMisc.Text.Trim = "" Then mskMisc.Text = 0
            mskMisc.Text = FormatCurrency(mskMisc.Text)

            If mskDisc.Text.Trim = "" Then mskDisc.Text = 0
            mskDisc.Text = FormatCurrency(mskDisc.Text)

            ' Total = lines + misc - discount - retainer - retainage. For example, 1000 + 50 - 20
            ' - 100 - 30 = 900.
            lblTotal.Text = FormatCurrency(li_Tot + CDbl(mskMisc.Text) - CDbl(mskDisc.Text) - CDbl(mskRetainer.Text) - CDbl(txtRetainage.Text))

            'Set the amount due
            lblBalDue.Text = FormatCurrency(CDbl(lblTotal.Text) - CDbl(mskPaidToday.Text), CInt(Session("No_Decimals")))


            'Retrieve the setting acting as the flag that determines whether or not we should auto update the Amount Paid (mskRetainer) in the UI to match the Available Retainer Avaliable (txtRetAva)
            If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "AUTOAPPLYRETAINER", "0", False, "") = True And txtProjectID.Text.Trim <> "" Then
                'Capture the value of the mskRetainer field so it can be passed to the verify/store method
                fs_GotFocusAmt = mskRetainer.Text

                'If the available combined Client and Project retainer is greater than the total billing, then set it equal to that total, otherwise set it equal to the sum of the combined retainers
                If (CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text)) >= (li_Tot + CDbl(mskMisc.Text) - CDbl(mskDisc.Text)) Then
                    ' The retainer applied is the lesser of the combined available retainers and
                    ' the billing before retainer and retainage. For example, 300 + 200 = 500
                    ' available against 400 billed gives 400, and against 800 billed gives 500.
                    mskRetainer.Text = FormatCurrency(li_Tot + CDbl(mskMisc.Text) - CDbl(mskDisc.Text), CInt(Session("No_Decimals")))
                Else
                    mskRetainer.Text = FormatCurrency(CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text), CInt(Session("No_Decimals")))
                End If

                'Recalculate the due amount so the balance is always accurate as well has the other totals based on the new amount
                fp_RecalcAmountDue("None")
            End If

            'If a project has been specified, determine if there is a maximum that applies
            If txtProjectID.Text.Trim <> "" Then
                ' Single quotes are doubled so the DataTable filter expression stays valid.
                Dim dr() As System.Data.DataRow = CType(Session("MInvdtProject"), DataTable).Select("ProjectID = '" & Replace(Trim(txtProjectID.Text), "'", "''") & "'")
                ' When the project is not in the cached table, the retainage is left as entered.
                If dr.Length > 0 Then
                    'If a max retainage is specified, use it to limit the value for retainage
                    Dim sRetained As String = gf_ExecuteQueryScalar("SELECT Sum(TransactionTable.RetainageAmount) FROM TransactionTable WHERE ProjectID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection))
                    ' If either column is DBNull, the conversion to String throws, so retainage
                    ' keeps its entered value.
                    Dim sPercent As String = dr(0)("RetainagePercent")
                    Dim sMaxRetainage As String = dr(0)("MaxRetainageAmt")

                    ' Blank values become "0" so Decimal.Parse below does not throw.
                    If sMaxRetainage.Trim = "" Then sMaxRetainage = "0"
                    If sRetained.Trim = "" Then sRetained = "0"
                    If sPercent.Trim = "" Then sPercent = "0"

                    ' The percent applies to the total before retainage, the same with or without
                    ' the retainer applied automatically. For example, 10 percent with lines 1000,
                    ' misc 0, discount 20 and retainer 50 gives 10% of 930 = 93.
                    Dim dCalc As Decimal = Decimal.Parse((Decimal.Divide(Decimal.Parse(sPercent, System.Globalization.NumberStyles.Currency), 100) * CDec(li_Tot + CDbl(mskMisc.Text) - CDbl(mskDisc.Text) - CDbl(mskRetainer.Text))), System.Globalization.NumberStyles.Currency)

                    ' A MaxRetainageAmt of 0 means there is no cap. The cap test compares the new
                    ' amount with what remains of the max. For example, with max 80,
                    ' calc 93 and 20 already retained, the field becomes 60.
                    If Decimal.Parse(sMaxRetainage, System.Globalization.NumberStyles.Currency) = 0 OrElse dCalc <= Decimal.Parse(sMaxRetainage, System.Globalization.NumberStyles.Currency) - CDec(sRetained) Then
                        'Percent is less than max or there is no max, use percent
                        txtRetainage.Text = Decimal.Parse(dCalc, System.Globalization.NumberStyles.Currency)
                    Else
                        'Percent is greater than max, use what remains of the max
                        txtRetainage.Text = Decimal.Parse(Math.Max(0D, CDec(sMaxRetainage) - CDec(sRetained)), System.Globalization.NumberStyles.Currency)

                    End If

                End If
            End If


            ' dCalc was stored as a plain decimal and is reformatted here before the amount due is
            ' recalculated.
            If txtRetainage.Text.Trim = "" Then txtRetainage.Text = 0
            txtRetainage.Text = FormatCurrency(txtRetainage.Text)

            'Recalculate the Amount Due after the retainage is adjusted to display the corect value in the UI
            fp_RecalcAmountDue("None")


        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub
#End Region
#Region "fp_ShowAvailableRetainer"
    ''' <summary>
    ''' Fills txtRetAva with the project retainer and txtClientRetainer with the client retainer,
    ''' each computed as payments minus amounts applied.
    ''' </summary>
    Private Sub fp_ShowAvailableRetainer()
        Dim OleCmd As New OleDb.OleDbCommand
        Dim dRetInvPaid As Double
        Dim dRetAmtApp As Double
        Dim dCliRetInvPaid As Double
        Dim dCliRetAmtApp As Double
        'Get the available retainer for selected client
        Try
            'Make sure a project has been selected
            If txtProjectID.Text.Trim = "" Then
                ' With no project selected, both retainer fields keep their previous values.
                Return
            End If

            'Store the value of the project selected on the form
            Dim sProjID As String = txtProjectID.Text.Trim
            'Store all the values for a selected project (includes ClientID, Client Retainer, and Project Retainer)
            Dim dr() As System.Data.DataRow = CType(Session("MInvdtProject"), DataTable).Select("ProjectID='" & Replace(sProjID, "'", "''") & "'")
            'Store the ClientID
            Dim sClientID As String = dr(0)("ClientID")

            'Project and Client Retainer
            With OleCmd
                ' The connection belongs to the session and is shared, so only the command is
                ' disposed in Finally.
                .Connection = CType(Session("cnGlobal"), OleDb.OleDbConnection)
                .CommandType = CommandType.Text
                'Available Project Retainer
                '-Retainer Amount Paid
                Dim strRetPaid As String = _
                  "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
                strRetPaid = strRetPaid & " From TransactionTable "
                ' Retainer payments are the rows whose TransactionInvNum is '0'. GROUP BY with
                ' HAVING returns one row for the project, or no row at all.
                strRetPaid = strRetPaid & " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
                strRetPaid = strRetPaid & " HAVING (((TransactionTable.ProjectID)= '" & Replace(sProjID, "'", "''") & "'));"
                .CommandText = strRetPaid
                ' ExecuteScalar runs the query twice, once for the test and once for the value.
                ' With no matching group it returns Nothing rather than DBNull, which passes the
                ' test and converts to 0.
                If Not IsDBNull(.ExecuteScalar) Then
                    dRetInvPaid = .ExecuteScalar
                Else
                    dRetInvPaid = 0
                End If

                '-Retainer Applied to Invoice
                Dim strRetApplied As String = _
                    "SELECT Sum(TransactionTable.PRA) "
                strRetApplied = strRetApplied & "AS RetAmtApplied From TransactionTable "
                strRetApplied = strRetApplied & "WHERE "
                ' PRA is summed over every transaction of the project, with no invoice-number
                ' filter.
                strRetApplied = strRetApplied & " (((TransactionTable.ProjectID)= '" & Replace(sProjID, "'", "''") & "'));"
                .CommandText = strRetApplied
                If Not IsDBNull(.ExecuteScalar) Then
                    dRetAmtApp = .ExecuteScalar
                Else
                    dRetAmtApp = 0
                End If

                'Client Retainer
                '-Retainer Amount Paid
                strRetPaid = _
                    "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
                strRetPaid = strRetPaid & "FROM TransactionTable "
                strRetPaid = strRetPaid & "WHERE (TransactionTable.TransactionInvNum = '0') "
                strRetPaid = strRetPaid & "AND (TransactionTable.ClientID = '" & Replace(sClientID, "'", "''") & "') "
                ' Client retainer payments are stored under the literal ProjectID '{CLIENT
                ' RETAINER}'.
                strRetPaid = strRetPaid & "AND (ProjectID = '{CLIENT RETAINER}');"
                .CommandText = strRetPaid
                If Not IsDBNull(.ExecuteScalar) Then
                    dCliRetInvPaid = .ExecuteScalar
                Else
                    dCliRetInvPaid = 0
                End If

                '-Retainer Applied to Invoice
                strRetApplied = _
                    "SELECT Sum(TransactionTable.CRA) "
                strRetApplied = strRetApplied & "AS RetAmtApplied From TransactionTable "
                strRetApplied = strRetApplied & "WHERE "
                strRetApplied = strRetApplied & " (((TransactionTable.ClientID)= '" & Replace(sClientID, "'", "''") & "'));"
                .CommandText = strRetApplied
                If Not IsDBNull(.ExecuteScalar) Then
                    dCliRetAmtApp = .ExecuteScalar
                Else
                    dCliRetAmtApp = 0
                End If

            End With 'End OledbCmds

            'Calculate the available amounts
            Dim dProjRetAva As Double = dRetInvPaid - dRetAmtApp

            ' Available = paid - applied. For example, 1000 - 650 = 350.
            txtRetAva.Text = FormatCurrency(dProjRetAva)
            txtClientRetainer.Text = FormatCurrency(CStr(dCliRetInvPaid - dCliRetAmtApp))


        Catch ex As Exception
            txtRetAva.Text = FormatCurrency(0)
            txtClientRetainer.Text = FormatCurrency(0)
        Finally
            ' Disposing the command leaves the shared session connection open for other calls.
            OleCmd.Dispose()
        End Try

    End Sub
#End Region

#Region " ddEstimate_SelectedIndexChanged  Method "

    Protected Sub ddEstimate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddEstimate.SelectedIndexChanged
        fp_CreateInvFromEstimate(ddEstimate.SelectedValue.Trim)
    End Sub

#End Region

#Region " fp_MICustomLabels "
    Private Sub fp_MICustomLabels()
        ' There is no Try here. A missing gs_Project_CusLabels_0 or Client_CustomLabel session
        ' entry makes ToString throw to the caller.
        lblProjectID.Text = Session("gs_Project_CusLabels_0").ToString & " ID:"
        lblBudget.Text = Session("Budget_CustomLabel")
        lblEstimate.Text = Session("Estimate_CustomLabel")
        Label4.Text = Session("gs_Project_CusLabels_0").ToString & " Retainer"
        Label15.Text = Session("Client_CustomLabel").ToString & " Retainer"
    End Sub
#End Region

#Region " fp_ResetGlobalVariables "

    Private Sub fp_ResetGlobalVariables( _
                        Optional ByVal TEEditFlag As Boolean = False)
        '-------------------------------------------------------
        'PURPOSE: To set all Global Variables back to their 
        '               start values.
        '-------------------------------------------------------

        fg_TermID = System.Guid.Empty
        fg_CurID = System.Guid.Empty
        fi_RowNum = 0
        fi_LastRowNum = 0

        ' All parallel lists are cleared together so their indexes stay aligned. fs_MITotalAmt is
        ' cleared here but fp_AddListEntry does not append to it.
        fs_MIDescription.Clear()
        InvoiceItemAmounts.Clear()
        fs_MITotalAmt.Clear()
        InvoiceItemTaxRates.Clear()
        fs_PercentComplete.Clear()
        InvoiceItemTaxAmounts.Clear()
        InvoiceItemTotals.Clear()
        fd_MIPercentCompleteToTal.Clear()
        fb_ExpFlag.Clear()
        fb_Memo.Clear()
        fs_ItemID.Clear()
        fs_ItemType.Clear()

        fs_CurrTaxAmt = Nothing
        fs_CurrTotal = Nothing
        fi_CurrentPRA = 0
        fi_CurrentCRA = 0
        fs_CurrClientID = Nothing
        fg_CurrTransID = Nothing
        fs_CurrCliConID = Nothing
        fb_IsInvByEstimate = False
        fb_IsInvByBudget = False

        ' Passing TEEditFlag as True keeps the time and expense edit state across the reset.
        If TEEditFlag = False Then
            fb_IsTEELEdited = False
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fb_TEDetailsClicked = False
            fb_ELDetailsClicked = False
        End If

        li_RetAvail = 0

    End Sub

#End Region

#Region " fp_AddListEntry  "

    Private Sub fp_AddListEntry()
        '---------------------------------------------------------------------------------
        'When a New Line is selected add a blank entry to the collections
        '---------------------------------------------------------------------------------
        fs_MIDescription.Add("") 'new record - add blank value to collection
        ' The empty string, not 0, is what makes the totals loop skip this line.
        InvoiceItemAmounts.Add("")
        fs_PercentComplete.Add("")
        InvoiceItemTaxRates.Add(0)
        InvoiceItemTaxAmounts.Add(0)
        InvoiceItemTotals.Add(0)
        fd_MIPercentCompleteToTal.Add(0)
        fb_ExpFlag.Add(False)
        fb_Memo.Add("")
        fs_ItemID.Add("")
        fs_ItemType.Add("")
    End Sub

#End Region

#Region " fp_GetClientInfo "

    Private Sub fp_GetClientInfo(ByRef ClientID As String,
                                 ByRef CliConID As String)
        '------------------------------------------------------------------
        'PURPOSE: To get all the client information and assign to 
        '   Address label
        '
        '   INPUT: Client and CliCon ID passed by reference
        '   OUTPUT: Client information in lblClient.Text
        '
        'MODIFIED:
        '       08/01/07 - Take out double <CR> after Street Line 2
        '------------------------------------------------------------------
        Dim sngLine1 As String = ""
        Dim sngLine3 As String = ""
        Dim OleDbRdr As OleDb.OleDbDataReader = Nothing
        Dim OleDbCmd As New OleDb.OleDbCommand

        Try
            With OleDbCmd
                .CommandType = CommandType.Text
                .Connection = CType(Session("cnGlobal"), OleDb.OleDbConnection)

                Dim strSQLString As String

                ' A blank CliConID selects the client's main address. Otherwise the address comes
                ' from that contact.
                If Trim(CliConID) = "" Then
                    strSQLString = "SELECT Client.ClientMainSalt as cSalt, Client.ClientFName as cFName, "
                    strSQLString = strSQLString & "Client.ClientMI as cMI, Client.ClientLName as cLName, "
                    strSQLString = strSQLString & "Client.ClientCompany, Client.ClientStreet, Client.ClientStreet2, "
                    strSQLString = strSQLString & "Client.ClientCity, Client.ClientState, Client.ClientZip "
                    strSQLString = strSQLString & "FROM Client "
                    strSQLString = strSQLString & "WHERE ((Client.ClientID)='" & Replace(ClientID, "'", "''") & "');"
                Else
                    strSQLString = "SELECT ClientContact.CliConSalt as cSalt, ClientContact.CliConFName as cFName, "
                    strSQLString = strSQLString & "ClientContact.CliConMI as cMI, ClientContact.CliConLName as cLName, "
                    ' The aliases give both queries the same column names, so one reader loop
                    ' serves either source.
                    strSQLString = strSQLString & "ClientContact.CliConCompany AS ClientCompany, ClientContact.CliConStreet AS ClientStreet, ClientContact.CliConStreet2 AS ClientStreet2, "
                    strSQLString = strSQLString & "ClientContact.CliConCity AS ClientCity, ClientContact.CliConState AS ClientState, ClientContact.CliConZip AS ClientZip "
                    strSQLString = strSQLString & "FROM ClientContact "
                    strSQLString = strSQLString & "WHERE (((ClientContact.ClientID)='" & Replace(ClientID, "'", "''") & "') AND "
                    strSQLString = strSQLString & "((ClientContact.CliConID)='" & Replace(CliConID, "'", "''") & "'));"
                End If

                .CommandText = strSQLString
                OleDbRdr = .ExecuteReader

                ' When no row matches, lblClient keeps its previous text. Each row read overwrites
                ' it.
                While OleDbRdr.Read
                    ' Appending "" turns a DBNull column into an empty string.
                    Dim ls_temp As String = OleDbRdr.Item("CSalt") & ""
                    If ls_temp.Trim <> "" Then
                        sngLine3 = ls_temp & " "
                    End If

                    ls_temp = OleDbRdr.Item("cFName") & ""
                    If ls_temp.Trim <> "" Then
                        sngLine3 = sngLine3 & ls_temp & " "
                    End If

                    ls_temp = OleDbRdr.Item("cMI") & ""
                    If ls_temp.Trim <> "" Then
                        sngLine3 = sngLine3 & ls_temp & ". "
                    End If

                    ls_temp = OleDbRdr.Item("cLName") & ""
                    If ls_temp.Trim <> "" Then
                        sngLine3 = sngLine3 & ls_temp
                    End If
                    sngLine3 = sngLine3 & ""

                    If sngLine3.Trim <> "" Then
                        ' The name line is made of salutation, first name, initial with a period,
                        ' and last name, and it ends with a line feed only if any part is present.
                        sngLine3 = Trim(sngLine3) & ControlChars.Lf
                    End If

                    ls_temp = OleDbRdr.Item("ClientCompany") & ""
                    If ls_temp.Trim <> "" Then
                        sngLine1 = ls_temp & ControlChars.Lf
                    End If

                    ls_temp = OleDbRdr.Item("ClientStreet") & ""
                    If ls_temp <> "" Then
                        sngLine1 = sngLine1 & OleDbRdr.Item("ClientStreet") & "" & ControlChars.Lf
                    End If

                    ls_temp = OleDbRdr.Item("ClientStreet2") & ""

                    If ls_temp.Trim <> "" Then
                        sngLine1 = sngLine1 & ls_temp & ControlChars.Lf
                    End If

                    ' City, state and zip are always appended, so the comma and space appear even
                    ' when they are blank.
                    sngLine1 = sngLine1 & OleDbRdr.Item("ClientCity") & ", "
                    sngLine1 = sngLine1 & OleDbRdr.Item("ClientState") & " "
                    sngLine1 = sngLine1 & OleDbRdr.Item("ClientZip") & ""

                    sngLine1 = sngLine3 & sngLine1

                    lblClient.Text = sngLine1
                End While

            End With

        Catch e As Exception


        Finally
            ' Only the reader is closed. The session connection stays open.
            If OleDbRdr IsNot Nothing Then OleDbRdr.Close()
        End Try

    End Sub


#End Region

End Class
