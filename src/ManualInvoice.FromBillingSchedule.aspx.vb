' Builds a manual invoice from one billing schedule entry and handles the confirmation panel's
' Yes, No and Cancel buttons. CreateInvoiceFromBS reads a date range from the page's dropdowns and
' may reprocess time and expense entries for it. It then loads the schedule row from a session
' table, computes its tax, and writes one "Services" line into both the session-held grid table
' and the parallel per-row arrays. Time and expense rows and the retainer follow, and totals are
' recalculated before the grid is rebound. Every button handler ends by re-enabling the page and
' hiding the confirmation panel.
#Region "Imports"
Imports System
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportAppServer.ReportDefModel

#End Region

Partial Public Class ManualInvoice

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Declared Shared, but the value lives in the current request's session, so each user session
    ''' keeps its own counter. Reading it before any set turns the missing entry into 0.
    ''' </summary>
    Private Shared Property fi_CurrTEProcessed As Int32
        Get
            Return CType(HttpContext.Current.Session("MInvCurrTEProcessed"), Int32)
        End Get
        Set(ByVal value As Int32)
            HttpContext.Current.Session("MInvCurrTEProcessed") = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same session-backed pattern as the time-entry counter, under its own session key.
    ''' </summary>
    Private Shared Property fi_CurrExpProcessed As Int32
        Get
            Return CType(HttpContext.Current.Session("MInvCurrExpProcessed"), Int32)
        End Get
        Set(ByVal value As Int32)
            HttpContext.Current.Session("MInvCurrExpProcessed") = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the invoice from the billing schedule row whose BSDBillNum equals BSID. ProjectID is
    ''' used only to look up the project's service tax rate. Any exception is caught by the empty
    ''' Catch and ends the method, leaving whatever grid state was built so far. This includes
    ''' having no matching row when drBillingSched(0) is read.
    ''' </summary>
    Private Sub CreateInvoiceFromBS(ByVal BSID As String, ByVal ProjectID As String)
        Dim mymyTableNewRow As DataRow

        Try
            ' The counters are reset at the start of each build. They are set to -1 just before
            ' the helpers that use the date range run.
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = -1

            Dim ls_TEStartDate As String
            Dim ls_TEEndDate As String

            ' The dates are assembled from the day/month/year dropdowns, then passed through CDate
            ' so MakeUSDATE receives a Date. CDate throws on an impossible date such as 31
            ' February, and the Catch swallows that.
            ls_TEStartDate = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            ls_TEEndDate = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)

            ls_TEStartDate = MakeUSDATE(CDate(ls_TEStartDate), False)
            ls_TEEndDate = MakeUSDATE(CDate(ls_TEEndDate), False)

            ' Time and expense entries are reprocessed for the date range only when the user has
            ' not edited them. The flag is cleared either way, so the next build does reprocess.
            If Not fb_IsTEELEdited Then
                fp_ProcessTEELforN()

                fi_CurrTEProcessed = -1
                fp_CurrTEProcessedForL(ls_TEStartDate, ls_TEEndDate)

                fi_CurrExpProcessed = -1
                fp_CurrExpProcessedForL(ls_TEStartDate, ls_TEEndDate)
            End If
            fb_IsTEELEdited = False

            Dim Sql, sResults As String
            Dim nTax As Double

            ' Single quotes in the ID are doubled so the value stays inside the SQL string
            ' literal. An empty result leaves nTax at 0, which means no tax.
            Sql = "SELECT MainServiceTax FROM Project WHERE ProjectID='" & ProjectID.Trim.Replace("'", "''") & "'"
            sResults = gf_ExecuteQueryScalar(Sql, Session("cnGlobal"))

            If sResults <> "" Then
                nTax = CType(sResults, Double)
            End If

            Dim i_ArrayNum As Integer = 0

            Dim drBillingSched As DataRow()
            Dim ls_Amount As String
            Dim ls_RetainerApplied As String
            Dim li_InclExp, li_InclExtras As Int16

            Dim ld_BSAmount, ld_BSAmtPercentComplRunTot As Double
            Dim ld_BSTax, ld_TaxAmt As Double

            dtBS.Clear()
            dtBS = Session("MInvdtBS")
            drBillingSched = dtBS.Select("BSDBillNum='" & BSID.Trim.Replace("'", "''") & "'")

            ' Null or empty values become "0" so the later CDbl conversions do not fail.
            ls_Amount = IIf(drBillingSched(0)("BSDAmount") & "" = "", "0", drBillingSched(0)("BSDAmount"))
            ls_RetainerApplied = IIf(drBillingSched(0)("BSDRetainerAppliedAmt") & "" = "", "0", drBillingSched(0)("BSDRetainerAppliedAmt"))
            If Not IsDBNull(drBillingSched(0)("BSShowNotesonInv")) Then
                ' A stored -1 is the True value, so the schedule notes reach the memo only when
                ' the show-notes flag is set.
                If drBillingSched(0)("BSShowNotesonInv") = -1 Then
                    If Not IsDBNull(drBillingSched(0)("BSDNotes")) Then
                        txtMemo.Text = drBillingSched(0)("BSDNotes")
                    End If
                End If
            End If
            If Not IsDBNull(drBillingSched(0)("BSDInclExp")) Then
                li_InclExp = drBillingSched(0)("BSDInclExp")
            End If
            If Not IsDBNull(drBillingSched(0)("BSDInclExtra")) Then
                li_InclExtras = drBillingSched(0)("BSDInclExtra")
            End If

            If Not IsDBNull(drBillingSched(0)("BSDInclExtra")) Then
                li_InclExtras = drBillingSched(0)("BSDInclExtra")
            End If

            ld_BSAmount = CDbl(ls_Amount)
            ld_BSTax = 0.0
            ld_BSAmtPercentComplRunTot = 0.0
            ld_TaxAmt = nTax

            ' Because the running total starts at 0, the tax is simply amount × rate / 100, and
            ' the percent works back to the project rate. For example, amount 1000 at rate 5 gives
            ' tax 50 and percent 50 / 1000 × 100 = 5. A zero amount forces the percent to 0, which
            ' avoids dividing by zero.
            ld_TaxAmt = (ld_BSAmount + ld_BSAmtPercentComplRunTot) * (ld_TaxAmt) / 100
            ld_BSAmtPercentComplRunTot = ld_BSAmtPercentComplRunTot + ld_TaxAmt

            If ld_BSAmount = 0.0 Then
                ld_BSTax = 0.0
            Else
                ld_BSTax = (ld_BSAmtPercentComplRunTot) / (ld_BSAmount) * 100
            End If

            ' FormatNumber rounds to the session's decimal count, so the stored amounts carry that
            ' rounding. For example, 1234.567 with 2 decimals becomes 1234.57.
            ld_BSAmount = FormatNumber(ld_BSAmount, CInt(Session("No_Decimals")), , , )
            ld_BSAmtPercentComplRunTot = FormatNumber(ld_BSAmtPercentComplRunTot, CInt(Session("No_Decimals")), , , )

            ' This is the session's own table instance, cleared so that the services line is
            ' always row 0.
            myTable = Session("MInvmyTable")
            myTable.Clear()
            mymyTableNewRow = myTable.NewRow()

            mymyTableNewRow("Description") = "Services"
            ' The expense flag is mirrored in fb_ExpFlag(0) so the row and the array agree.
            If drBillingSched(0)("BSDInclExp") = "0" Then
                mymyTableNewRow("ExpFlag") = False
                fb_ExpFlag(0) = False
            Else
                mymyTableNewRow("ExpFlag") = True
                fb_ExpFlag(0) = True
            End If

            mymyTableNewRow("Amount") = ld_BSAmount
            mymyTableNewRow("PercentComplete") = System.DBNull.Value
            mymyTableNewRow("Taxpercent") = ld_BSTax
            mymyTableNewRow("TaxAmt") = ld_BSAmtPercentComplRunTot
            mymyTableNewRow("TotalAmt") = ld_BSAmount + ld_BSAmtPercentComplRunTot
            mymyTableNewRow("ArrayNum") = i_ArrayNum
            mymyTableNewRow("ManInvItemID") = DBNull.Value
            mymyTableNewRow("ManInvItemType") = DBNull.Value

            myTable.Rows.Add(mymyTableNewRow)

            ' Index 0 of each parallel array must match the table row, because the totals loop and
            ' the grid population read them by ArrayNum.
            fs_MIDescription(i_ArrayNum) = "Services"
            InvoiceItemAmounts(i_ArrayNum) = (ld_BSAmount)
            fs_PercentComplete(i_ArrayNum) = ""
            InvoiceItemTaxRates(i_ArrayNum) = (ld_BSTax)
            InvoiceItemTaxAmounts(i_ArrayNum) = (ld_BSAmtPercentComplRunTot)
            InvoiceItemTotals(i_ArrayNum) = (ld_BSAmount + ld_BSAmtPercentComplRunTot)
            fd_MIPercentCompleteToTal(i_ArrayNum) = ld_BSAmount

            ' Both row counters now point at 1, the next free slot, where time and expense rows
            ' are appended.
            i_ArrayNum = i_ArrayNum + 1
            fi_RowNum = i_ArrayNum
            fi_LastRowNum = fi_RowNum

            ' A flag value of 0 triggers population of the matching grid section.
            If li_InclExtras = 0 Then
                fp_PopupateGridTE(True)
            End If
            If li_InclExp = 0 Then
                fp_PopupateGridEL(True)
            End If

            ' The applied retainer is capped at the available amount, so 500 applied with 300
            ' available puts 300 in the field. Zero or less puts 0. txtRetAva must hold a number,
            ' or CDbl throws.
            If CDbl(ls_RetainerApplied) > 0 Then
                If CDbl(ls_RetainerApplied) > CDbl(txtRetAva.Text) Then
                    mskRetainer.Text = txtRetAva.Text
                Else
                    mskRetainer.Text = ls_RetainerApplied
                End If
            Else
                mskRetainer.Text = 0
            End If

            ' Totals are computed only after every line and the retainer are in place. The grid is
            ' then rebound starting from row 0.
            fp_CalcArrayTotsLoop()

            fp_PopulateManualInvoiceGrid(0, False)
        Catch ex As Exception
        Finally
            mymyTableNewRow = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs processing with True. On success it resets the page for a new invoice and registers a
    ''' success alert. The missing-ID alert text includes the session's custom project label.
    ''' </summary>
    Protected Sub btnYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYes.Click
        'Check if project id is entered
        If txtProjectID.Text.Trim = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an invoice.')</script>")
        Else
            If ff_process(True) = True Then
                fp_NewMInvoice()
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('Invoice was Successfully Processed.'); </script>")
            End If
        End If

        ' Runs even when the ID is missing or processing fails, so the confirmation panel always
        ' closes.
        DiablePageControls(True)
    End Sub

    ''' <summary>
    ''' Identical to the Yes handler except that False is passed to ff_process.
    ''' </summary>
    Protected Sub btnNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNo.Click
        'Check if project id is entered
        If txtProjectID.Text.Trim = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an invoice.')</script>")
        Else
            If ff_process(False) = True Then
                fp_NewMInvoice()
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('Invoice was Successfully Processed.'); </script>")
            End If
        End If

        DiablePageControls(True)
    End Sub

    ''' <summary>
    ''' Processes nothing; it only closes the confirmation panel and re-enables the page.
    ''' </summary>
    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DiablePageControls(True)
    End Sub

    ''' <summary>
    ''' True enables the panels and grid and hides the confirmation panel. False does the reverse,
    ''' leaving only the confirmation panel usable.
    ''' </summary>
    Private Sub DiablePageControls(ByVal EnableDisable As Boolean)
        Panel1.Enabled = EnableDisable
        pnlToolBar.Enabled = EnableDisable
        grdManualInv.Enabled = EnableDisable
        pnlMain.Enabled = EnableDisable
        conformationPanel.Visible = Not EnableDisable
    End Sub

End Class
