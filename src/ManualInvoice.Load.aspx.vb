' Loads the manual invoice page and keeps each user's invoice lines in the session across
' requests. Every read of a list property lazily creates its session entry, and the line table
' lives under "MInvmyTable". Page_Load rejects requests whose session ID does not match and ends
' them. On a first request it resets state, applies security, labels and date order, then restores
' the line table when returning from TEDetails or ExpDetails, and rebuilds it otherwise. A
' BudgetID or EstimateID query string then overrides either path, while postbacks only recalculate
' amounts. The dropdown loaders cache their tables in the session and query again only when that
' cache has been cleared.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Math
Imports WebSuite.BQENUMS

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

#Region " Page Level Variables "



    ''' <summary>The user's list kept in the session under pKey, started empty on first use.</summary>
    Private Shared Function fp_SessionList(ByVal pKey As String) As ArrayList
        ' The first read of a key stores an empty list before returning it, so callers never get
        ' Nothing. Later reads return whatever the session holds under that key.
        If HttpContext.Current.Session(pKey) Is Nothing Then HttpContext.Current.Session(pKey) = New ArrayList
        Return DirectCast(HttpContext.Current.Session(pKey), ArrayList)
    End Function

    ''' <summary>
    ''' This list and the other values below are the user's own, kept in the session from one
    ''' request to the next.
    ''' </summary>
    Private Shared ReadOnly Property fs_MIDescription As ArrayList
        Get
            ' Each list has its own "MInv"-prefixed key. The properties are Shared, yet their data
            ' stays per user because it is read from HttpContext.Current.Session, not from a
            ' static field.
            Return fp_SessionList("MInvMIDescription")
        End Get
    End Property
    'Array to hold the amount entered by the user 
    Private Shared ReadOnly Property InvoiceItemAmounts As ArrayList
        Get
            Return fp_SessionList("MInvInvoiceItemAmounts")
        End Get
    End Property
    'Array to display the total amount between Amount and TaxAmt
    Private Shared ReadOnly Property fs_MITotalAmt As ArrayList
        Get
            Return fp_SessionList("MInvMITotalAmt")
        End Get
    End Property

    Private Shared ReadOnly Property InvoiceItemTaxRates As ArrayList
        Get
            Return fp_SessionList("MInvInvoiceItemTaxRates")
        End Get
    End Property

    Private Shared ReadOnly Property fs_PercentComplete As ArrayList
        Get
            Return fp_SessionList("MInvPercentComplete")
        End Get
    End Property

    Private Shared ReadOnly Property InvoiceItemTaxAmounts As ArrayList
        Get
            Return fp_SessionList("MInvInvoiceItemTaxAmounts")
        End Get
    End Property

    Private Shared ReadOnly Property InvoiceItemTotals As ArrayList
        Get
            Return fp_SessionList("MInvInvoiceItemTotals")
        End Get
    End Property

    Private Shared ReadOnly Property fd_MIPercentCompleteToTal As ArrayList
        Get
            Return fp_SessionList("MInvMIPercentCompleteToTal")
        End Get
    End Property

    Private Shared ReadOnly Property fs_ItemID As ArrayList
        Get
            Return fp_SessionList("MInvItemID")
        End Get
    End Property

    Private Shared ReadOnly Property fs_ItemType As ArrayList
        Get
            Return fp_SessionList("MInvItemType")
        End Get
    End Property

    Private Shared ReadOnly Property fb_ExpFlag As ArrayList
        Get
            Return fp_SessionList("MInvExpFlag")
        End Get
    End Property

    Private Shared ReadOnly Property fb_Memo As ArrayList
        Get
            Return fp_SessionList("MInvMemo")
        End Get
    End Property

    ''' <summary>
    ''' CType(Nothing, Double) is 0, so reading this before it has been set gives 0 rather than an
    ''' error. The same holds for fi_CurrentCRA, and for fb_IsTEELEdited, which gives False.
    ''' </summary>
    Private Shared Property fi_CurrentPRA As Double 'Previous Revenue Amount
        Get
            Return CType(HttpContext.Current.Session("MInvCurrentPRA"), Double)
        End Get
        Set(ByVal value As Double)
            HttpContext.Current.Session("MInvCurrentPRA") = value
        End Set
    End Property
    Private Shared Property fi_CurrentCRA As Double 'Completed Revenue Amount
        Get
            Return CType(HttpContext.Current.Session("MInvCurrentCRA"), Double)
        End Get
        Set(ByVal value As Double)
            HttpContext.Current.Session("MInvCurrentCRA") = value
        End Set
    End Property
    Private Shared Property fb_IsTEELEdited As Boolean 'Whether the time is changed by the user in Time Input or Expense input pages
        Get
            Return CType(HttpContext.Current.Session("MInvIsTEELEdited"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            HttpContext.Current.Session("MInvIsTEELEdited") = value
        End Set
    End Property

#End Region

#Region " Page Properties "

    ''' <summary>
    ''' Profile and ApplicationInstance are shadowed only to return the base values cast to their
    ''' typed classes.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

#Region " Page Events "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'check if session expired.
        If Session("ID") <> Session.SessionID Then
            ' A fresh or different session has no matching value under "ID". The message is
            ' written and Response.End stops the request, so none of the loading below runs.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If

        gp_AddGlobalClientVar(Page) ' add session id to client variables

        If Page.IsPostBack = False Then
            'this session variable is added to handle the invoice number duplicate. Invoice number in TT table will be 
            'duplicate when creating invoice multiple times in TT. This session is used to skip the exception for 
            'creating a new invoice from TT page while invoice number is duplicate

            Session.Remove("CustomInvoiceNumber")
            ' Remove then Add leaves the flag False on every fresh load, whatever value an earlier
            ' invoice left behind.
            Session.Add("CustomInvoiceNumber", False)

            'security check
            fp_GetBRSecurity(Session("gs_UserID").ToString)
            ' Both calls use Session("gs_UserID"), so it must be set by now; ToString on Nothing
            ' would throw before any security is applied.
            fp_ImplementSecurity()

            fp_MICustomLabels()

            gp_SetDDmonthDDdayLocation(ddMonth, ddday) 'The month should come before the date in DD except in Canada.
            gp_SetDDmonthDDdayLocation(ddTEMonthFrom, ddTEDayFrom)
            gp_SetDDmonthDDdayLocation(ddTEMonthTo, ddTEDayTo)
            ' The setting is read with a default of "0" and kept in the session for the rest of
            ' this user's work on the page.
            Session("Auto_Completed") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, "")

            'if url referrer is not null try to populate the page 
            If (Request.UrlReferrer Is Nothing) = False Then
                'Code to populate page properly while press back button of the browser
                Dim str_ApplcationPath As String = Request.ApplicationPath.TrimEnd("/"c)
                ' Coming back from TEDetails or ExpDetails keeps the session's line table instead
                ' of starting over. For example, in a virtual directory /App the referrer must be
                ' /App/Billing/TEDetails.aspx, at the site root /Billing/TEDetails.aspx.
                If Request.UrlReferrer.AbsolutePath.Trim.ToUpper = (str_ApplcationPath & "/Billing/TEDetails.aspx").Trim.ToUpper _
                  Or Request.UrlReferrer.AbsolutePath.Trim.ToUpper = (str_ApplcationPath & "/Billing/ExpDetails.aspx").Trim.ToUpper Then
                    fp_getLastSettings()
                    grdManualInv.DataSource = Session("MInvmyTable")
                    grdManualInv.DataBind()
                    ' PrevInvoice = 1 rebuilds the lines from the invoice selected in ddInvNum. It
                    ' is then reset to 0 so the rebuild happens only once per return.
                    If Session("PrevInvoice") = 1 Then
                        fp_CreateInvFromExistingInv(ddInvNum.SelectedValue)
                        Session("PrevInvoice") = 0
                    End If
                Else
                    ' A referrer that is some other page takes this path: the line table is
                    ' emptied and a new invoice started before the user's last info is restored.
                    fp_CreateDataStructure()
                    fp_NewMInvoice()
                    fp_GetLastUserInfo()
                End If
            Else
                ' No referrer at all, as with a typed URL or bookmark, starts a new invoice in the
                ' same three steps as above.
                fp_CreateDataStructure()
                fp_NewMInvoice()
                fp_GetLastUserInfo()
            End If
            'Check for query string for Budget ID
            If String.IsNullOrEmpty(Request.QueryString("BudgetID")) = False Then
                ' This runs after either branch, so a BudgetID in the URL replaces restored or new
                ' lines. The value is passed on as the dropdown now holds it, trimmed.
                ddBudget.SelectedValue = Request.QueryString("BudgetID").Trim
                fp_CreateInvFromBudget(ddBudget.SelectedValue.Trim)
            End If
            'Check for query string for Estimate ID
            If String.IsNullOrEmpty(Request.QueryString("EstimateID")) = False Then
                ddEstimate.SelectedValue = Request.QueryString("EstimateID").Trim
                fp_CreateInvFromEstimate(ddEstimate.SelectedValue.Trim)
            End If
        Else
            'Every time when postback happen for tax amount check whether its a postback from amount textbox
            'if it is then calulate the tax amount and total amount
            If Request.Form(postEventSourceID).StartsWith("calTotalAmt") Then
                ' The full ID of the control that raised the postback is handed on, so the
                ' recalculation can tell which line's amount changed. Postbacks from any other
                ' control leave the amounts alone.
                fp_RecalcAmountDue(Request.Form(postEventSourceID))
            End If
        End If
        ' This runs on every request. Hiding through CSS visibility still renders the box and
        ' posts its value, unlike Visible = False.
        txtExemptItemTax.Style("visibility") = "hidden"
    End Sub
#End Region

    Private Sub fp_SaveDisplaySettings()

        ' Any failure while reading the dropdowns or writing the setting is swallowed, so saving
        ' display settings never interrupts the page.
        Try
            'get the name of the person logged in
            Dim ls_UserID As String = Session("gs_UserID").ToUpper
            Dim ls_From As String = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            Dim ls_To As String = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
            ' Stored as "<from>,<to>", each half produced by gf_ConvertDateToString from day,
            ' month and year. It is written under MI_DisplaySettings for the upper-cased user ID.
            Dim ls_Display As String = ls_From
            ls_Display &= "," & ls_To

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MI_DisplaySettings", ls_Display, True, ls_UserID)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The first call defines ten columns and stores the table in the session. Later calls reuse
    ''' that same table and only clear its rows, so the schema and the grid's column names stay
    ''' stable.
    ''' </summary>
    Private Sub fp_CreateDataStructure()
        'Get a DataTable object based on the myTable variable.
        If Session("MInvmyTable") Is Nothing Then
            myTable = New DataTable
            'Define the columns for the DataTable object.
            myTable.Columns.Add("Description", Type.GetType("System.String"))
            myTable.Columns.Add("Amount", Type.GetType("System.Decimal"))
            myTable.Columns.Add("PercentComplete", Type.GetType("System.Double"))
            myTable.Columns.Add("Taxpercent", Type.GetType("System.Double"))
            myTable.Columns.Add("TaxAmt", Type.GetType("System.Decimal"))
            myTable.Columns.Add("TotalAmt", Type.GetType("System.Decimal"))
            myTable.Columns.Add("ArrayNum", Type.GetType("System.String"))
            myTable.Columns.Add("ExpFlag", Type.GetType("System.Boolean"))
            myTable.Columns.Add("ManInvItemID", Type.GetType("System.String"))
            myTable.Columns.Add("ManInvItemType", Type.GetType("System.String"))
            'Set the DataTable object to the session
            Session("MInvmyTable") = myTable
        Else
            'Get the DataTable object from the session state
            myTable = Session("MInvmyTable")
            myTable.Clear()
        End If
        ' The project and budget loaders query only when these keys are Nothing. Clearing them
        ' here makes the next load read fresh lists for the new invoice.
        Session("MInvdtProject") = Nothing
        Session("MInvdtBudget") = Nothing
        Session("MInvdtEstimate") = Nothing


    End Sub

    Private Sub fp_PopulateComboBudget()

        Dim sql_cmd As OleDbCommand
        Dim sql_reader As OleDbDataReader = Nothing
        Dim ls_sqlText As String
        Dim lb_OK As Boolean
        sql_cmd = New OleDbCommand
        If Session("MInvdtBudget") Is Nothing Then

            Try
                ' Rows with NULL or Active status are listed only when they are not estimates.
                ls_sqlText = "SELECT BudgetID FROM Budget WHERE (status IS NULL OR status = 'Active') and isEstimate = 0 ORDER BY BudgetID;"
                With sql_cmd
                    .Connection = CType(Session("cnGlobal"), OleDbConnection)
                    .CommandType = CommandType.Text
                    .CommandText = ls_sqlText
                End With
                sql_reader = sql_cmd.ExecuteReader
                ' dtBudget is cleared before loading, so repeated calls do not append duplicate
                ' BudgetIDs.
                dtBudget.Clear()
                dtBudget.Load(sql_reader)

                ' The blank first row lets the dropdown start with no budget chosen. It is cached
                ' along with the data, so binding from the session shows it too.
                Dim drRow As DataRow = dtBudget.NewRow()
                drRow("BudgetID") = ""
                dtBudget.Rows.InsertAt(drRow, 0)

                With ddBudget
                    .DataSource = dtBudget
                    .DataTextField = "BudgetID"
                    .DataValueField = "BudgetID"
                    .DataBind()
                End With
                lb_OK = True
                Session("MInvdtBudget") = dtBudget
            Catch ex As Exception
                ' On failure the session key stays Nothing, so the next call tries the query
                ' again.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "BudgetLoadError", "<script language=Javascript> alert('" & _
                    "Web Suite could not load the Budgets. Please try again.') </script>")
            End Try
        Else
            With ddBudget
                .DataSource = CType(Session("MInvdtBudget"), DataTable)
                .DataTextField = "BudgetID"
                .DataValueField = "BudgetID"
                .DataBind()
            End With
        End If
    End Sub

    Private Sub fp_PopulateComboProject()

        Dim sql_cmd As OleDbCommand
        Dim sql_reader As OleDbDataReader = Nothing
        Dim ls_sqlText As String
        Dim lb_OK As Boolean
        sql_cmd = New OleDbCommand
        If Session("MInvdtProject") Is Nothing Then

            Try
                '******************************
                'get Project information
                '******************************
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        ' SQL Server concatenates with + and coalesce, so a NULL ProjectName gives
                        ' "P100 |. " instead of a NULL ID. Access-style providers use & instead.
                        ' For example, ProjectID "P100" and ProjectName "Bridge" give "P100 |.
                        ' Bridge".
                        ls_sqlText = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID, "
                    Case Else
                        ls_sqlText = "SELECT  ProjectID & "" |. "" & ProjectName  as ID, "
                End Select

                ls_sqlText = ls_sqlText & "ProjectID, ProjectCode, ProjectPhase, ProjectName, ClientID, EmployeeID, CliConID, TermID, CurrencyID, "
                ls_sqlText = ls_sqlText & "RetainagePercent, MaxRetainageAmt, ProjectConRetainer, NoTax FROM Project "

                ' Restricting to the user's controlled projects applies only when employee control
                ' is not skipped, security is on and the user is not SUPERVISOR.
                If Session("giBR_SkipEmployeeControl") = False _
                And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_sqlText = ls_sqlText & _
                        " INNER JOIN " & _
                        "(SELECT ControlID " & _
                        "FROM EmployeeControl " & _
                        "WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = ?) " & _
                        "EC "
                    ' OleDb binds "?" placeholders by position, not by name. This is the only
                    ' parameter the command ever gets, so its name does not matter.
                    sql_cmd.Parameters.AddWithValue("@EmployeeID", Session("gs_UserID").ToString)
                    ls_sqlText = ls_sqlText & " ON Project.ProjectID = EC.ControlID "
                End If

                ' Rows whose ProjectStatus is NULL also drop out here, because a NULL compared
                ' with <> is never true.
                ls_sqlText = ls_sqlText & "WHERE ((ProjectStatus <> 'Hold') AND (ProjectStatus <> 'Inactive') "
                ls_sqlText = ls_sqlText & "AND (ProjectStatus <> 'Completed') AND (ProjectStatus <> 'Canceled')) "

                Dim ls_FilterProject As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                ' The saved filter is pasted verbatim into IN(...), so only its trailing comma is
                ' removed. For example, "A,B," becomes "A,B". The filter applies only while
                ' chkFilters is checked and the list is non-empty.
                If ls_FilterProject.EndsWith(",") Then ls_FilterProject = ls_FilterProject.Substring(0, ls_FilterProject.Length - 1)
                If chkFilters.Checked AndAlso ls_FilterProject <> ("") Then
                    ls_sqlText &= "AND ProjectID IN(" & ls_FilterProject & ") "
                End If
                ls_sqlText = ls_sqlText & "ORDER BY ProjectID;"
                With sql_cmd
                    .Connection = CType(Session("cnGlobal"), OleDbConnection)
                    .CommandType = CommandType.Text
                    .CommandText = ls_sqlText
                End With
                sql_reader = sql_cmd.ExecuteReader
                dtProject.Clear()
                dtProject.Load(sql_reader)
                ' With no projects the method alerts and exits before caching, so the next call
                ' queries again. The table is not bound to any control in this method.
                If dtProject.Rows.Count = 0 Then
                    Dim smsText As String = "Web Suite has detected that there are no existing "
                    smsText &= "Projects in your data file. Please add at least\n" & _
                    "one Project prior to using Manual Invoice."
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & _
                        smsText & "') </script>")
                    Exit Sub
                End If

                lb_OK = True
                Session("MInvdtProject") = dtProject
            Catch ex As Exception
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "ProjectLoadError", "<script language=Javascript> alert('" & _
                    "Web Suite could not load the Projects. Please try again.') </script>")
            End Try
        End If
    End Sub
    Public Sub fp_PopulateComboitems()
        Dim sql_cmd As OleDbCommand
        Dim sql_reader As OleDbDataReader = Nothing
        sql_cmd = New OleDbCommand
        ' The items table is cleared first, so if GetDataTable throws, the session holds no stale
        ' list from an earlier project.
        Session("MIItemsTableAJAX") = Nothing
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            ' The provider name chooses the database type the AJAX engine builds its SQL for:
            ' "JET" maps to MSAccess and anything else to SQL.
            obj_GetDataTable = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID").ToString
        obj_GetDataTable.SkipEmployeeControl = Session("giBR_SkipEmployeeControl")
        obj_GetDataTable.CurrentProjectID = txtProjectID.Text.Trim
        ' UseProjectCtrl defaults to False when it has never been set in the session.
        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        Else
            obj_GetDataTable.ProjectControl = False
        End If

        Session("MIItemsTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Items, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

        '********************************
        'get transaction information
        '********************************
        Dim ls_sqlInv As String = ""
        ls_sqlInv &= "SELECT TransactionID, TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "

        ' Both -1 and 1 are accepted because Access stores True as -1 while SQL Server bit columns
        ' store 1. Rows whose send/bill flag is 'B' are left out.
        ls_sqlInv &= "FROM TransactionTable WHERE (TransactionManInv = -1 or TransactionManInv = 1) AND TransactionInvSendBillFlag <> 'B'"

        ls_sqlInv &= " ORDER BY TransactionInvNum;"
        ddInvNum.DataSource = Nothing
        ddInvNum.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sqlInv, 0, 0, 0, True)


        ' A blank row with a DBNull TransactionID is put first, so ddInvNum starts with no invoice
        ' selected. Its value binds as an empty string.
        Dim drRow As DataRow = CType(ddInvNum.DataSource, DataTable).NewRow()
        drRow("TransactionInvNum") = ""
        drRow("TransactionID") = System.DBNull.Value
        CType(ddInvNum.DataSource, DataTable).Rows.InsertAt(drRow, 0)
        ddInvNum.DataTextField = "TransactionInvNum"
        ddInvNum.DataValueField = "TransactionID"
        ddInvNum.DataBind()
    End Sub

End Class
