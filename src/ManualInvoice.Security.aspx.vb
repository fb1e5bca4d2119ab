' Reads the current user's BR permission string, turns it into Boolean session flags, and then
' applies those flags to the manual invoice page's controls. It also fills the estimate drop-down.
' fp_GetBRSecurity must run before fp_ImplementSecurity, because the latter only reads the session
' flags the former writes. Both depend on Session("gb_SecurityOn"): when it is off, every flag
' stays True and fp_ImplementSecurity leaves the controls as they are. The estimate list is
' queried once per session over Session("cnGlobal"), and the cached table is rebound after that.
Imports System.Data.OleDb

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    Private Sub fp_GetBRSecurity(ByVal UID As String)
        Dim lcIDSecurity As String
        Dim liCount, liStart As Int16
        Dim liPos As Integer
        ' Holds one flag for each setting position from 0 to 13. Each flag starts at 1 (allowed),
        ' so a position missing from the settings string keeps its permission; only positions 0 to
        ' 12 are read below.
        Dim laSecurity(13) As Byte

        ' Ends the response outright, before any flag is set, when the session's main BR
        ' permission is off.
        If Session("MainSecurity_BR") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
            Response.End()
        End If

        ' Every flag starts True, so the page is fully usable when security is off.
        Session("AllowToUse_BR") = True    ' Security Setting #0
        Session("AllowUpdate_BR") = True    ' Security Setting #1
        Session("AllowToBill_BR") = True    ' Security Setting #2
        Session("ViewTD_BR") = True    ' Security Setting #3
        Session("AllowBillOtherMgrs_BR") = True    ' Security Setting #4
        Session("ViewExpDetails_BR") = True    ' Security Setting #5
        Session("UpdateMemo_BR") = True    ' Security Setting #6
        Session("AllowPrintProc_BR") = True    ' Security Setting #7
        Session("AllowPrint_BR") = True    ' Security Setting #8
        Session("ApplyRetainer_BR") = True    ' Security Setting #9
        Session("ApplyDiscount_BR") = True    ' Security Setting #10
        Session("AllowCreateDraftInv_BR") = True    ' Security Setting #11
        Session("giBR_SkipEmployeeControl") = True    ' Security Setting #12

        For liPos = 0 To 13
            laSecurity(liPos) = "1"
        Next

        If Session("gb_SecurityOn") = True Then
            lcIDSecurity = gf_GetSecuritySettings(4, UID, Session("cnGlobal"), True)

            ' An empty field between pipes counts as allowed. Matches can't overlap, so one pass
            ' turns "|||" only into "|1||", and the extra passes fill the remaining gaps in runs
            ' of empty fields.
            lcIDSecurity = lcIDSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' A leading pipe is assumed to pair with a trailing one, and Mid drops both, so
            ' "|1|1|0|" becomes "1|1|0".
            If Left(lcIDSecurity, 1) = "|" Then
                lcIDSecurity = Mid(lcIDSecurity, 2, lcIDSecurity.Length - 2)
            End If

            liStart = 0
            ' Once the separators are single characters, the digits sit at even offsets, so
            ' stepping by 2 reads one setting per pass; "1|1|0" gives positions 0, 1 and 2 the
            ' values 1, 1 and 0.
            For liCount = liStart To Len(Trim(lcIDSecurity)) - 1 Step 2
                ' The slot is reset to 1 first, so if the next character can't be converted to a
                ' Byte, the swallowed error leaves the setting allowed. Positions past 13 also
                ' fail silently and are dropped.
                Try
                    laSecurity(liStart) = "1"
                Catch
                End Try
                Try
                    laSecurity(liStart) = lcIDSecurity.Substring(liCount, 1)
                Catch
                End Try
                liStart = liStart + 1
            Next liCount

            ' Position 0 gates the whole page, and a 0 here ends the response before any other
            ' flag is lowered.
            If laSecurity(0) = 0 Then Session("AllowToUse_BR") = False
            If Session("AllowToUse_BR") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If
            If laSecurity(1) = 0 Then Session("AllowUpdate_BR") = False
            If laSecurity(2) = 0 Then Session("AllowToBill_BR") = False
            If laSecurity(3) = 0 Then Session("ViewTD_BR") = False
            If laSecurity(4) = 0 Then Session("AllowBillOtherMgrs_BR") = False
            If laSecurity(5) = 0 Then Session("ViewExpDetails_BR") = False
            If laSecurity(6) = 0 Then Session("UpdateMemo_BR") = False
            If laSecurity(7) = 0 Then Session("AllowPrintProc_BR") = False
            If laSecurity(8) = 0 Then Session("AllowPrint_BR") = False
            If laSecurity(9) = 0 Then Session("ApplyRetainer_BR") = False
            If laSecurity(10) = 0 Then Session("ApplyDiscount_BR") = False
            If laSecurity(11) = 0 Then Session("AllowCreateDraftInv_BR") = False
            ' With fewer than 5 paid users, employee control is always skipped; otherwise position
            ' 12 decides, and any nonzero value means skip.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giBR_SkipEmployeeControl") = True
            Else
                Session("giBR_SkipEmployeeControl") = CBool(laSecurity(12))
            End If

        End If

    End Sub

    ' this will implement the security added to the aspx page by fp_GetBRSecurity
    ' contains all security settings for BR
    Private Sub fp_ImplementSecurity()

        If Session("gb_SecurityOn") = False Then Exit Sub

        ' Entire Form

        If Session("AllowUpdate_BR") = False Then ' Not allowed to update
            txtInv.ReadOnly = True
            mskRetainer.ReadOnly = True
            mskDisc.ReadOnly = True
            grdManualInv.Enabled = False
            cmdProjJournal.Enabled = False ' Project Journal
            lnkProjJournal.Enabled = False ' Project Journal

        End If
        ' The memo has its own permission, so it is set outside the update block and can stay
        ' editable when updating is denied.
        txtMemo.ReadOnly = Not (Session("UpdateMemo_BR")) ' can update memo


        cmdProcess.Enabled = Session("AllowToBill_BR")
        lnkProcess.Enabled = cmdProcess.Enabled

        cmdNew.Enabled = Session("AllowToBill_BR")
        lnkNew.Enabled = Session("AllowToBill_BR")

        cmdTD.Enabled = Session("ViewTD_BR") ' View Cumulative Transactions 

        lnkTD.Enabled = Session("ViewTD_BR") ' View Cumulative Transactions 

        cmdExpDetails.Enabled = Session("ViewExpDetails_BR")
        lnkExpDetails.Enabled = Session("ViewExpDetails_BR")

        ' Printing needs billing permission; when billing is allowed, both print flags must also
        ' be True.
        If cmdProcess.Enabled = False Then
            cmdPrint.Enabled = cmdProcess.Enabled
            lnkPrint.Enabled = cmdProcess.Enabled
        Else
            cmdPrint.Enabled = Session("AllowPrint_BR") And Session("AllowPrintProc_BR")
            lnkPrint.Enabled = cmdPrint.Enabled
        End If

        ' These lines run after the update block, so they set the final read-only state of the
        ' retainer and discount fields whatever AllowUpdate_BR held.
        mskRetainer.ReadOnly = Not (Session("ApplyRetainer_BR"))
        mskDisc.ReadOnly = Not (Session("ApplyDiscount_BR"))

        If Session("AllowBillOtherMgrs_BR") = False Then

        End If

    End Sub

    Private Sub fp_PopulateComboEstimate()
        Dim llrstemp As OleDb.OleDbDataReader = Nothing
        Dim lcsql As String
        Dim cmdTemp As New OleDb.OleDbCommand
        Dim llRes As Boolean


        ' The estimate table is built once per session, and later calls rebind the cached table
        ' without querying the database.
        If Session("MInvdtEstimate") Is Nothing Then
            Try

                ' Rows with a NULL or Active status are listed only when they are
                ' estimates.
                lcsql = "SELECT BudgetID,BudgetGroupDesc FROM Budget WHERE ((status IS NULL OR status = 'Active') AND isEstimate = -1) ORDER BY BudgetID;"
                With cmdTemp
                    .Connection = Session("cnGlobal")
                    .CommandType = CommandType.Text
                    .CommandText = lcsql
                End With

                llrstemp = cmdTemp.ExecuteReader()
                dtEstimate.Clear()
                dtEstimate.Load(llrstemp)

                ' A row with an empty BudgetID goes at index 0, so the list opens with a blank
                ' choice; the cached copy keeps this row too.
                Dim infoRow As DataRow = dtEstimate.NewRow
                infoRow.Item("BudgetID") = ""

                dtEstimate.Rows.InsertAt(infoRow, 0)


                With ddEstimate
                    .DataSource = dtEstimate
                    .DataTextField = "BudgetID"
                    .DataValueField = "BudgetID"
                    .DataBind()
                End With

                llRes = True

                ' The table is cached only after a successful bind. On any error the session entry
                ' stays empty, so the next call queries again.
                Session("MInvdtEstimate") = dtEstimate

            Catch ex As Exception
                ' IGNORE ERROR
            Finally
                ' Closes the reader on both the success and error paths, since an open reader
                ' would hold the shared connection.
                If llrstemp IsNot Nothing AndAlso Not llrstemp.IsClosed Then llrstemp.Close()
            End Try
        Else

            With ddEstimate
                ' Binds the session's DataTable object itself, which already has the blank first
                ' row.
                .DataSource = CType(Session("MInvdtEstimate"), DataTable)
                .DataTextField = "BudgetID"
                .DataValueField = "BudgetID"
                .DataBind()
            End With
        End If
    End Sub

End Class
