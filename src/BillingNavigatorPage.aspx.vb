' Builds a billing dashboard page that checks the session, wires client-side navigation, help and
' hover scripts onto image buttons, and fills one list box with billing reminders. Page_Load must
' run in this order: fp_ImplementMainSecurity enables or disables controls, then fp_GetIRSecurity
' may set Session("giIR_SkipEmployeeControl"), and then the three query methods read that flag.
' The query methods are fp_GetUnprintedInv, fp_GetDueBilling and fp_GetOpenInvoices, and they each
' add items to lbInvoices tagged UNPRINTED, BILLING or OPEN. When lnkShowInvoices posts back,
' fp_ShowInvoices reads the selected tag and either shows an alert or stores it in session and
' opens the invoice review page. All queries share the open OleDbConnection kept in
' Session("cnGlobal").
Imports System.Text
Imports System.Data.OleDb
Imports System.Web.UI.WebControls


Partial Public Class BillingNavigatorPage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Runs at page Init and only calls the empty designer InitializeComponent.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
#End Region


    ''' <summary>
    ''' Runs on every request, including postbacks. All the setup below happens only on the first
    ''' GET, so the list items and client attributes must survive postbacks through the page's own
    ''' state.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The login code is expected to store the ASP.NET session id under "ID". A mismatch, such
        ' as a new session after a timeout, is treated as expired.
        If Session("ID") <> Session.SessionID Then
            '-- Expired session
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            ' Response.End stops the request here, so none of the setup below runs for an expired
            ' session.
            Response.End()
        End If
        If Not IsPostBack Then
            ' Calls ToString directly on these session values, so both labels must already be in
            ' session or this line throws.
            Me.lblProject.Text = Session("gs_Project_CusLabels_0").ToString

            Me.lblClient.Text = Session("Client_CustomLabel").ToString
            '-- Add Click Event
            imgPayment.Attributes.Add("onclick", "javascript:OpenTabbedPage('Billing/Billing.aspx','Payment','pnlTabPayment')")
            imgClient.Attributes.Add("onclick", "javascript:OpenTabbedPage('Billing/Billing.aspx','Client','pnlTabClient')")
            imgProject.Attributes.Add("onclick", "javascript:OpenTabbedPage('Billing/Billing.aspx','Project','pnlTabProject')")
            imgBR.Attributes.Add("onclick", "javascript:OpenTabbedPage('Billing/Billing.aspx','BReview','pnlTabBR')")
            imgIR.Attributes.Add("onclick", "javascript:OpenTabbedPage('Billing/Billing.aspx','InvReview','pnlTabIR')")
            ImgLogOut.Attributes.Add("onclick", "javascript:LogoutNavigator()")
            imgBS.Attributes.Add("onclick", "javascript:OpenTabbedPage('Billing/Billing.aspx','BillingSchedule','pnlBS')")
            imgMI.Attributes.Add("onclick", "javascript:OpenTabbedPage('Billing/Billing.aspx','ManualInvoice','pnlTabMI')")
            ' Sets href rather than onclick, so clicking these links runs the help script instead
            ' of posting back.
            LinkButton12.Attributes.Add("href", "javascript:DisplayHelp('/master_information/how_do_i/how_do_i_create_clients.htm',true)")
            LinkButton10.Attributes.Add("href", "javascript:DisplayHelp('/project_management/how_do_i/how_do_i_create_projects.htm',true)")
            LinkButton11.Attributes.Add("href", "javascript:DisplayHelp('/billing_and_payments/how_do_i/how_do_i_generate_invoices.htm',true)")
            LinkButton1.Attributes.Add("href", "javascript:DisplayHelp('/utilities/how_do_i/how_do_i_apply_filters.htm',true)")
            LinkButton2.Attributes.Add("href", "javascript:DisplayHelp('/master_information/how_do_i/how_do_i_clone_items.htm',true)")
            LinkButton3.Attributes.Add("href", "javascript:DisplayHelp('/billing_and_payments/how_do_i/how_do_i_create_joint_invoices.htm',true)")

            ' Each image swaps between a normal and a "_Glow" version of the same picture as the
            ' mouse enters and leaves.
            imgPayment.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/payment_75x75.jpg')")
            imgPayment.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/payment_75x75_Glow.jpg')")

            imgClient.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/client_75x75.jpg')")
            imgClient.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/client_75x75_Glow.jpg')")

            imgProject.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/project_75x75.jpg')")
            imgProject.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/project_75x75_Glow.jpg')")

            imgBR.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/billing_review_75x75.jpg')")
            imgBR.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/billing_review_75x75_Glow.jpg')")

            imgIR.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/invoice_review_75x75.jpg')")
            imgIR.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/invoice_review_75x75_Glow.jpg')")

            imgMI.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Navigator/manual_invoice_75x75.jpg')")
            imgMI.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/manual_invoice_75x75_Glow.jpg')")

            ImgLogOut.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/skins/Logout_75x75_Glow.jpg')")
            ImgLogOut.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/skins/Logout_75x75.jpg')")

            imgBS.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/Billing_Sch_75x75_Glow.jpg')")
            imgBS.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/Billing_Sch_75x75.jpg')")

            ' Must run before the query methods, because it disables tiles, labels and
            ' lnkShowInvoices according to the MainSecurity_* session flags.
            fp_ImplementMainSecurity()
            ' By default the queries are not filtered to the employee's projects. fp_GetIRSecurity
            ' may turn this filter on for users other than SUPERVISOR when security is on.
            Session("giIR_SkipEmployeeControl") = True
            ' SUPERVISOR is compared after upper-casing, so the bypass works for any letter case
            ' of that user id.
            If Context.Current.Session("gb_SecurityOn") = True _
                And Context.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                '-- User Defined Security, get ProjectID list from EmployeeControl table for Current UserID
                fp_GetIRSecurity(Session("gs_UserID").ToString())
            End If

            ' Without invoice review rights the list stays empty and no query is run. The "no
            ' billing due" placeholder is also skipped.
            If Session("MainSecurity_IR") = False Then
                '-- Does not have Access rights on this form
                Me.lbInvoices.Items.Clear()
                Exit Sub
            End If

            ' Sizes are set inline so the list keeps a fixed box whatever the number of reminder
            ' lines.
            lbInvoices.Style.Add("width", "176px")

            lbInvoices.Style.Add("height", "133px")

            ' The three calls append in this order: the unprinted summary, then one line for each
            ' due billing item, then the open-invoice summary.
            fp_GetUnprintedInv()
            fp_GetDueBilling()
            fp_GetOpenInvoices()

            ' Each query method swallows its own errors, so this placeholder appears both when
            ' nothing is due and when every query failed.
            If Me.lbInvoices.Items.Count < 1 Then
                Me.lbInvoices.Items.Add("There is no billing due")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reads the user's security string and decides whether invoice queries must be limited to the
    ''' projects listed for this user in EmployeeControl. It writes the result to
    ''' Session("giIR_SkipEmployeeControl").
    ''' </summary>
    Private Sub fp_GetIRSecurity(ByVal UID As String)
        '---------------------------------------------------------------------------------------  
        '   Purpose: Get Security Settings 
        '       - Called from Page_Load 
        '   Parameters: UID      - acronym
        '---------------------------------------------------------------------------------------
        Dim lsValueList As String = ""
        ' Holds 13 digits, indexes 0 to 12, one for each position in the settings string.
        Dim laSS(12) As Byte
        Dim lsItemValue As String
        Dim i As Short

        Session("giIR_SkipEmployeeControl") = True

        ' Every position defaults to 1, so a setting that is missing or cannot be read acts as 1.
        For i = 0 To 12
            laSS(i) = "1"
        Next i
        Dim ls As Short
        If Session("gb_SecurityOn") = True Then
            ' The returned value is a pipe-separated list of settings. An empty field between two
            ' pipes is handled by the next line.
            lsValueList = gf_GetSecuritySettings(13, UID,
               CType(Session("cnGlobal"), OleDbConnection), True)
            ' Each pass turns "||" into "|1|", so empty fields become 1. The replacement consumes
            ' the shared pipe, which leaves runs of empties partly filled after one pass, so three
            ' passes are made. For example, "|0||1|" becomes "|0|1|1|".
            lsValueList = lsValueList.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' When the string starts with a pipe, this drops the first and the last character, so
            ' "|0|1|1|" becomes "0|1|1".
            If Left(lsValueList, 1) = "|" Then lsValueList = Mid(lsValueList, 2, lsValueList.Length - 2)
            Dim iStart As Integer = 0
            ' Steps over every second character, so each setting is read as the single character
            ' before its separator. With "0|1|1", positions 0, 2 and 4 give laSS(0)=0, laSS(1)=1
            ' and laSS(2)=1.
            For i = iStart To CShort(Len(Trim(lsValueList)) - 1) Step 2
                Try
                    ' Resets the slot to 1 before parsing, so a non-digit character leaves 1. Once
                    ' ls passes 12, the index error is caught and that setting is ignored.
                    laSS(ls) = CByte("1")
                Catch
                End Try

                ' Substring takes one character at offset i. CByte throws for anything that is not
                ' a number from 0 to 255, and the empty Catch then keeps the 1.
                Try
                    lsItemValue = lsValueList.Substring(i, 1)
                    laSS(ls) = CByte(lsItemValue)
                Catch
                End Try
                ls += 1S
            Next i

            ' With fewer than 5 paid users the employee project filter is always skipped, whatever
            ' the settings say.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giIR_SkipEmployeeControl") = True
            Else
                ' Uses the twelfth field, index 11. A 0 means False, which turns on the
                ' EmployeeControl join in the invoice queries, and any other digit skips it.
                Session("giIR_SkipEmployeeControl") = CBool(laSS(11))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the per-area access flags from session to the navigation tiles and their captions.
    ''' </summary>
    Private Sub fp_ImplementMainSecurity()
        ' With security off, every control keeps the enabled state given in the page markup.
        If Session("gb_SecurityOn") = False Then
            '-- Security Off
            Exit Sub
        End If

        ' Each tile and its caption follow the same session flag, so an area is shown as disabled
        ' in both places together.
        imgClient.Enabled = CBool(Session("MainSecurity_CLIENT"))

        Me.lblClient.Enabled = CBool(Session("MainSecurity_CLIENT"))

        imgProject.Enabled = CBool(Session("MainSecurity_PROJECT"))

        Me.lblProject.Enabled = CBool(Session("MainSecurity_PROJECT"))

        imgBR.Enabled = CBool(Session("MainSecurity_BR"))
        Me.lblBR.Enabled = CBool(Session("MainSecurity_BR"))

        imgIR.Enabled = CBool(Session("MainSecurity_IR"))
        Me.lblIR.Enabled = CBool(Session("MainSecurity_IR"))

        imgMI.Enabled = Session("MainSecurity_MI")
        Me.lblMI.Enabled = CBool(Session("MainSecurity_MI"))

        ' The show-invoices link follows invoice review rights, the same flag that Page_Load
        ' checks before filling the list.
        lnkShowInvoices.Enabled = CBool(Session("MainSecurity_IR"))

        imgPayment.Enabled = CBool(Session("MainSecurity_PAYMENT"))
        Me.lblPayment.Enabled = Session("MainSecurity_PAYMENT")

        imgBS.Enabled = CBool(Session("MainSecurity_BillingSchedule"))
        Me.lblBS.Enabled = CBool(Session("MainSecurity_BillingSchedule"))

    End Sub

    ''' <summary>
    ''' Counts unprinted, unpaid invoices and their total billed amount, and adds one summary line
    ''' tagged UNPRINTED.
    ''' </summary>
    Private Sub fp_GetUnprintedInv()
        '---------------------------------------------------------------------------------------  
        '   Purpose: Get Num and Amount of Unprinted invoices
        '       - Called from Page_Load
        '---------------------------------------------------------------------------------------
        Dim lsSQL As New StringBuilder
        Dim ldAmount As Double = 0.0
        Dim liCount As Integer = 0
        Dim lo_Reader As OleDbDataReader = Nothing

        'Instantiate OleDbCommand object
        Dim lo_Command As New OleDbCommand
        Try
            lsSQL.Append("SELECT Sum(TransactionTable.TransactionInvBillAmt) AS cAmount ")
            ' This restriction uses the same three conditions as fp_GetOpenInvoices, so both
            ' summaries are filtered the same way.
            If Session("giIR_SkipEmployeeControl") = False _
                And Context.Current.Session("gb_SecurityOn") = True _
                And Context.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                '-- User Defined Security, get ProjectID list from EmployeeControl table for Current UserID
                lsSQL.Append("FROM TransactionTable ")
                ' OleDb parameters are positional: the "?" is bound to the first added parameter,
                ' and its name is ignored.
                lsSQL.Append("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = ?) EC ")
                lo_Command.Parameters.AddWithValue("@EmployeeID", CStr(Context.Current.Session("gs_UserID")))
                lsSQL.Append("ON TransactionTable.ProjectID = EC.ControlID ")
            Else
                lsSQL.Append("FROM TransactionTable ")
            End If
            lsSQL.Append("WHERE (((TransactionTable.TransactionInvSendBillFlag)='Y') AND ")
            lsSQL.Append("((TransactionTable.IsDraft)=0 Or (TransactionTable.IsDraft) Is Null) AND ")
            lsSQL.Append("((TransactionTable.TransactionInvNum)<>'0') AND ((TransactionTable.PayID) Is Null)) ")
            ' Grouping by invoice number returns one row for each invoice with its billed total.
            ' That lets the loop count invoices by counting rows.
            lsSQL.Append("GROUP BY TransactionTable.TransactionInvNum;")

            With lo_Command
                .Connection = CType(Session("cnGlobal"), OleDbConnection)
                .CommandText = lsSQL.ToString()
                lo_Reader = .ExecuteReader
            End With
            ' Loops while Read returns True, adding up each invoice's total.
            While Not lo_Reader.Read = False
                liCount = liCount + 1
                ldAmount = ldAmount + lo_Reader(0)
            End While
            '-- Display Info
            '--------------------------------------------
            If liCount > 0 Then
                ' If the query or a row fails, the Catch below skips this block, so a partial
                ' count is never shown.
                Dim lsCET As String = CType(liCount, String)           'Get Num of Unprinted INV
                Dim lsDisplay As String = lsCET & " unprinted Invoices - " & Format(CType(ldAmount, String), "Currency")
                Dim ls2 As New ListItem
                ls2.Text = lsDisplay
                ls2.Value = "UNPRINTED"
                Me.lbInvoices.Items.Add(ls2)
            End If
        Catch ex As Exception

        Finally
            If Not lo_Reader Is Nothing Then
                lo_Reader.Close()
            End If
            If Not lo_Command Is Nothing Then
                lo_Command.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Lists billing schedule items that still need processing, one list line per row, each tagged
    ''' BILLING.
    ''' </summary>
    Private Sub fp_GetDueBilling()
        '---------------------------------------------------------------------------------------  
        '   Purpose: List the billing schedule items that are due
        '       - Called from Page_Load
        '---------------------------------------------------------------------------------------
        Dim lsSQL As New StringBuilder
        Dim lo_Command As New OleDbCommand
        Dim lo_Reader As OleDbDataReader = Nothing
        Dim lsSDate As String
        Dim lukey As Guid
        Dim lsProv As String

        Try
            ' Today's date is rendered as a short date and then parsed back with CDate, so the
            ' cutoff is midnight today.
            lsSDate = Format(Now(), "Short Date")
            lsProv = CStr(Session("gs_DataProvider")).ToUpper
            ' The data provider setting decides the SQL dialect. DISTINCTROW is accepted only by
            ' the Access engine, so it is left out for SQL.
            If lsProv = "SQL" Then
                lsSQL.Append("SELECT BSDCounter, ProjectID, BSDBillNum, ")
            Else
                lsSQL.Append("SELECT DISTINCTROW BSDCounter, ProjectID, BSDBillNum, ")
            End If

            lsSQL.Append(" BSDAmount, BSDNotes, ")
            lsSQL.Append(" BSDDate, TransactionID, ")
            lsSQL.Append(" BSDStatus, calc_BSDNetBill")
            lsSQL.Append(" FROM BillingScheduleDetail")

            ' SQL stores BSDDate as a decimal date from gf_GetDecimalDate. The other provider
            ' compares against a #...# date literal built by MakeUSDATE.
            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    lsSQL.Append(" WHERE (((BillingScheduleDetail.BSDDate)<= " & gf_GetDecimalDate(CDate(lsSDate)) & ") AND")
                Case Else
                    lsSQL.Append(" WHERE (((BillingScheduleDetail.BSDDate)<= #" & MakeUSDATE(CDate(lsSDate), False) & "#) AND")
            End Select

            ' AND binds tighter than OR. So a row is listed when it is due by today with no
            ' status, or when its status is anything other than 'P', whatever its date.
            lsSQL.Append(" ((BillingScheduleDetail.BSDStatus) Is Null)) OR ")
            lsSQL.Append(" (((BillingScheduleDetail.BSDStatus)<>'P'));")

            With lo_Command
                .Connection = CType(Session("cnGlobal"), OleDbConnection)
                .CommandText = lsSQL.ToString()
                lo_Reader = .ExecuteReader
            End With
            ' Each row adds its own line, so many due items can push the summary lines apart in
            ' the list.
            While Not lo_Reader.Read = False
                Dim li As New ListItem
                Dim sCode As String
                Dim sAmt As String
                Dim lsTN As String
                sCode = lo_Reader("ProjectID") & ""
                lukey = lo_Reader("BSDCounter")
                sAmt = lo_Reader("BSDAmount") & ""
                sAmt = Format(sAmt, "Currency")
                ' For example, project "P100" with amount 500 gives "Billing - Process Invoice for
                ' P100 - " followed by 500 in currency format.
                lsTN = "Billing - Process Invoice for " & sCode & " - " & sAmt
                li.Text = lsTN
                li.Value = "BILLING"
                Me.lbInvoices.Items.Add(li)
            End While
        Catch ex As Exception

        Finally
            If Not lo_Reader Is Nothing Then
                lo_Reader.Close()
            End If
            If Not lo_Command Is Nothing Then
                lo_Command.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Counts invoices that still have a balance and adds one summary line tagged OPEN. The amount
    ''' shown is their total billed value, not the unpaid remainder.
    ''' </summary>
    Private Sub fp_GetOpenInvoices()
        '---------------------------------------------------------------------------------------  
        '   Purpose: Get Num and Amount of Open Invoices
        '       - Called from Page_Load
        '---------------------------------------------------------------------------------------
        Dim lsSQL As New StringBuilder
        Dim lo_Command As New OleDbCommand
        Dim lo_Reader As OleDbDataReader
        Dim liCount As Integer = 0
        Dim ldAmount As Decimal = 0.0
        Dim lstotal As String = String.Empty
        lsSQL.Append("SELECT TransactionTable.TransactionInvNum, Sum(TransactionTable.TransactionInvBillAmt) AS cAmount, ")
        lsSQL.Append("Sum(TransactionTable.TransactionPayAmtApplied) ")
        lsSQL.Append("AS TotPaid  ")
        ' When the employee filter applies, only TransactionTable joined to the user's project
        ' list is used. Otherwise, transactions are joined to Project and outer-joined to Payment.
        If Session("giIR_SkipEmployeeControl") = False _
           And Context.Current.Session("gb_SecurityOn") = True _
           And Context.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            '-- User Defined Security, get ProjectID list from EmployeeControl table for Current UserID
            lsSQL.Append("FROM TransactionTable ")
            lsSQL.Append("INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = ?) EC ")
            lo_Command.Parameters.AddWithValue("@EmployeeID", CStr(Context.Current.Session("gs_UserID")))
            lsSQL.Append("ON TransactionTable.ProjectID = EC.ControlID ")
        Else
            ' The RIGHT JOIN keeps transactions that have no payment. The INNER JOIN to Project
            ' drops transactions whose project is missing.
            lsSQL.Append("FROM Project INNER JOIN (Payment RIGHT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID) ")
            lsSQL.Append("ON Project.ProjectID = TransactionTable.ProjectID ")
        End If
        lsSQL.Append(" WHERE ")
        ' Invoice number '0' and draft rows are left out, matching the unprinted query, but sent
        ' and paid flags are not checked here.
        lsSQL.Append("(TransactionTable.TransactionInvNum)<>'0' AND  ((TransactionTable.IsDraft = 0) Or (TransactionTable.IsDraft IS NULL)) ")
        lsSQL.Append("GROUP BY TransactionTable.TransactionInvNum ")
        lsSQL.Append("ORDER BY TransactionTable.TransactionInvNum DESC; ")

        'Instantiate OleDbCommand object
        With lo_Command
            .Connection = CType(Session("cnGlobal"), OleDbConnection)
            .CommandText = lsSQL.ToString()
        End With

        ' Building the command and setting its connection happen before this Try, so errors there
        ' are not caught.
        Try

            lo_Reader = lo_Command.ExecuteReader
            While lo_Reader.Read
                Dim lsAmount As Decimal = 0
                Dim lsTotPaid As Decimal = 0
                ' A null sum from the database counts as zero for both billed and paid amounts.
                If Not IsDBNull(lo_Reader("cAmount")) Then
                    lsAmount = lo_Reader("cAmount")
                End If
                If Not IsDBNull(lo_Reader("TotPaid")) Then
                    lsTotPaid = lo_Reader("TotPaid")
                End If
                'check if fully paid
                Dim ldComAmount As Decimal = lsAmount - lsTotPaid
                'ensure its small rounding discrepancy
                If Math.Abs(ldComAmount) < 0.01 Then ldComAmount = CDec(0.0)
                ' For example, billed 100.00 and paid 99.995 leaves 0.005, which is rounded to
                ' zero, so the invoice is not counted. Billed 200 and paid 50 is counted and adds
                ' 200.
                If ldComAmount > 0 Then
                    liCount = liCount + 1
                    ldAmount = ldAmount + lsAmount
                End If
            End While
            '-- Display Info
            '--------------------------------------------
            If liCount > 0 Then
                ' Like the unprinted summary, this line is added only after every row has been
                ' read without error.
                Dim lsCET As String = liCount.ToString                 'Get Num of Open INV
                Dim lstext As String
                lstext = " You have " & lsCET & " open Invoices - " & Format(CType(ldAmount, String), "Currency")
                Dim ls2 As New ListItem
                ls2.Text = lstext
                ls2.Value = "OPEN"
                Me.lbInvoices.Items.Add(ls2)
            End If
        Catch ex As Exception

        Finally
            ' The command is disposed before the reader is closed, the reverse of the order used
            ' in the other query methods.
            lo_Command.Dispose()
            If Not lo_Reader Is Nothing Then
                lo_Reader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Acts on the selected list line. BILLING lines only show a message. UNPRINTED and OPEN lines
    ''' are passed through session to the invoice review page, which is opened by a client script.
    ''' </summary>
    Private Sub fp_ShowInvoices()
        '---------------------------------------------------------------------------------------  
        '   Purpose: 
        '       - Called from lnkShowInvoices_Click 
        '---------------------------------------------------------------------------------------
        Session("ShowOpenUnPrinted") = False
        ' Session("ShowOpenUnPrinted") is cleared first, so an empty list or no selection also
        ' resets any earlier request.
        If Me.lbInvoices.Items.Count < 1 Then Exit Sub

        ' SelectedValue is "" when nothing is selected. The postback then just redraws the page.
        If lbInvoices.SelectedValue = "" Then
            'do nothing just reload the page
        ElseIf Me.lbInvoices.SelectedValue = "BILLING" Then
            'just show alert 
            Page.ClientScript.RegisterClientScriptBlock(GetType(BillingNavigatorPage), "Alert Message", "<script language=Javascript> alert('You can process Invoices from Billing Review Screen'); </script>")

        Else
            ' The flag is set True only when the review page is actually opened.
            ' Session("ShowInvoiceType") carries the tag, UNPRINTED or OPEN, for that page to
            ' read.
            If Session("AllowRead_IR") = True Then
                Session("ShowOpenUnPrinted") = True
                Session("ShowInvoiceType") = Me.lbInvoices.SelectedValue
                Page.ClientScript.RegisterClientScriptBlock(GetType(BillingNavigatorPage), "IR", "<script language=Javascript>OpenPage('Billing/InvReview.aspx','InvReview')</script>")
            Else
                Session("ShowInvoiceType") = ""
                Page.ClientScript.RegisterClientScriptBlock(GetType(BillingNavigatorPage), "Alert Message", "<script language=Javascript> alert('You are not authorized to use BillQuick Web Invoice Review\nPlease contact your system administrator.'); </script>")

            End If
        End If

    End Sub

    ''' <summary>
    ''' A postback handler, so Page_Load's session check has already run before this is reached.
    ''' </summary>
    Private Sub lnkShowInvoices_Click(sender As Object, e As EventArgs) Handles lnkShowInvoices.Click
        fp_ShowInvoices()
    End Sub
End Class
