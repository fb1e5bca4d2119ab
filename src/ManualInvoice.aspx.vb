Imports System.Data
Imports WebSuite.AJAXEngine
Imports System.Web.UI

Partial Class ManualInvoice
#Region "XML variable declaration"
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' ASP.NET assigns each control in the markup to the field whose name matches its ID. Renaming
    ''' a field without its control ID leaves the field Nothing at run time.
    ''' </summary>
    Protected WithEvents lblsubtotal As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Each Label field exposes only its Text and styling. The WithEvents keyword lets a Handles
    ''' clause in this class attach to a control's events.
    ''' </summary>
    Protected WithEvents Label15 As System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The amount fields from here on are TextBoxes. Their Text is posted back with the form on
    ''' every postback, so a value typed in by the user replaces the one the server rendered.
    ''' </summary>
    Protected WithEvents txtExpAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtServiceAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtRetAva As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtClientRetainer As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTax As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Despite the lbl prefix, lblTaxTot is a TextBox, as are lblsubtotal, lblTotal and lblBalDue.
    ''' Code that reads these totals therefore gets whatever Text came back with the form.
    ''' </summary>
    Protected WithEvents lblTaxTot As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents mskMisc As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents mskDisc As System.Web.UI.WebControls.TextBox
    Protected WithEvents mskRetainer As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotal As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents mskPaidToday As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents txtRetainage As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBalDue As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents txtServiceTaxAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpTaxAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents TaxAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label18 As System.Web.UI.WebControls.Label
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents txtProjectID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblProjectID As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The refresh and project journal actions each appear twice, once as an ImageButton and once
    ''' as a LinkButton. Each control raises its own Click event.
    ''' </summary>
    Protected WithEvents cmdRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProjJournal As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdProjJournal As System.Web.UI.WebControls.ImageButton
    Protected WithEvents pnlToolBar As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A DataGrid keeps its rendered items in view state. On a postback it can raise item events
    ''' without being bound again, as long as view state is enabled.
    ''' </summary>
    Protected WithEvents grdManualInv As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblconformationCap As System.Web.UI.WebControls.Label
    Protected WithEvents lblconformationText As System.Web.UI.WebControls.Label
    Protected WithEvents btnYes As System.Web.UI.WebControls.Button
    Protected WithEvents btnNo As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Setting a Panel's Visible to False keeps it and all of its child controls out of the
    ''' rendered HTML.
    ''' </summary>
    Protected WithEvents conformationPanel As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' An ASP.NET page can hold only one server-side form, so every postback control above must sit
    ''' inside Form2.
    ''' </summary>
    Protected WithEvents Form2 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' These are instance fields. Each table is created empty for every request and discarded after
    ''' it, so anything needed on a postback must be loaded again or kept elsewhere.
    ''' </summary>
    Dim obj_GetDataTable As GetDataTables
    ''' <summary>
    ''' Unlike the tables below, myTable is declared without New. It stays Nothing until some code
    ''' assigns it, so using it earlier throws a NullReferenceException.
    ''' </summary>
    Dim myTable As DataTable
    ''' <summary>
    ''' New DataTable gives a table with no columns and no rows. Loading or filling it adds the
    ''' columns.
    ''' </summary>
    Dim dtBudget As New DataTable
    Dim dtProject As New DataTable
    Dim dtEstimate As New DataTable
    Dim dtInvoice As New DataTable
    Dim dtitems As New DataTable
    Dim dtBS As New DataTable

    ''' <summary>
    ''' A Const is fixed at compile time and is the same for every request and user.
    ''' </summary>
    Private Const MAXROWS As Integer = 200
#End Region
    ''' <summary>
    ''' The IDs, totals and flags below are the user's own, kept in the session from one request
    ''' to the next. The two Shared fields are read nowhere.
    ''' </summary>
    Shared f_dtLastRefreshed As Date
    ''' <summary>
    ''' These properties are Shared, but each one reads and writes HttpContext.Current.Session, so
    ''' every request sees only its own user's values. Outside a request HttpContext.Current is
    ''' Nothing and the accessors throw. When the key is missing, CType turns Nothing into
    ''' Guid.Empty.
    ''' </summary>
    Private Shared Property fg_TermID As Guid
        Get
            Return CType(HttpContext.Current.Session("MInvTermID"), Guid)
        End Get
        Set(ByVal value As Guid)
            HttpContext.Current.Session("MInvTermID") = value
        End Set
    End Property
    ''' <summary>
    ''' The pattern is the same as fg_TermID, under its own key. Every key starts with MInv, and any
    ''' other page that writes the same key name in the user's session overwrites the value.
    ''' </summary>
    Private Shared Property fg_CurID As Guid
        Get
            Return CType(HttpContext.Current.Session("MInvCurID"), Guid)
        End Get
        Set(ByVal value As Guid)
            HttpContext.Current.Session("MInvCurID") = value
        End Set
    End Property

    ''' <summary>
    ''' DirectCast returns Nothing, not an empty string, when the key is missing. It throws
    ''' InvalidCastException if something other than a String was stored under the key.
    ''' </summary>
    Private Shared Property fs_CurrTaxAmt As String 'Current Tax Amount
        Get
            Return DirectCast(HttpContext.Current.Session("MInvCurrTaxAmt"), String)
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("MInvCurrTaxAmt") = value
        End Set
    End Property
    ''' <summary>
    ''' Like fs_CurrTaxAmt, the total is kept as a String. Any arithmetic on it needs a conversion
    ''' that can handle Nothing.
    ''' </summary>
    Private Shared Property fs_CurrTotal As String 'Current Total Amount
        Get
            Return DirectCast(HttpContext.Current.Session("MInvCurrTotal"), String)
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("MInvCurrTotal") = value
        End Set
    End Property
    ''' <summary>
    ''' CType from a missing key gives 0, so "nothing processed yet" and "item 0 processed" read the
    ''' same.
    ''' </summary>
    Private Shared Property fi_CurrBSProcessed As Integer 'Last BS processed
        Get
            Return CType(HttpContext.Current.Session("MInvCurrBSProcessed"), Integer)
        End Get
        Set(ByVal value As Integer)
            HttpContext.Current.Session("MInvCurrBSProcessed") = value
        End Set
    End Property

    ''' <summary>
    ''' Reads as Nothing when the key has not been set in this session.
    ''' </summary>
    Private Shared Property fs_CurrCliConID As String 'Current Client's Contract No
        Get
            Return DirectCast(HttpContext.Current.Session("MInvCurrCliConID"), String)
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("MInvCurrCliConID") = value
        End Set
    End Property
    ''' <summary>
    ''' Like the other Boolean properties, this reads as False until a setter has run in the current
    ''' session.
    ''' </summary>
    Private Shared Property fb_IsInvByEstimate As Boolean
        Get
            Return CType(HttpContext.Current.Session("MInvIsInvByEstimate"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            HttpContext.Current.Session("MInvIsInvByEstimate") = value
        End Set
    End Property
    ''' <summary>
    ''' This flag is stored under its own key, apart from fb_IsInvByEstimate. Setting one does not
    ''' change the other.
    ''' </summary>
    Private Shared Property fb_IsInvByBudget As Boolean
        Get
            Return CType(HttpContext.Current.Session("MInvIsInvByBudget"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            HttpContext.Current.Session("MInvIsInvByBudget") = value
        End Set
    End Property
    ''' <summary>
    ''' The value lasts for the rest of the session unless code sets it back to False. It carries
    ''' over to later visits to this page.
    ''' </summary>
    Private Shared Property fb_TEDetailsClicked As Boolean
        Get
            Return CType(HttpContext.Current.Session("MInvTEDetailsClicked"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            HttpContext.Current.Session("MInvTEDetailsClicked") = value
        End Set
    End Property
    Private Shared Property fb_ELDetailsClicked As Boolean
        Get
            Return CType(HttpContext.Current.Session("MInvELDetailsClicked"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            HttpContext.Current.Session("MInvELDetailsClicked") = value
        End Set
    End Property
    ''' <summary>
    ''' The value is stored as a Double and reads as 0.0 when the key is missing.
    ''' </summary>
    Private Shared Property li_RetAvail As Double
        Get
            Return CType(HttpContext.Current.Session("MInvRetAvail"), Double)
        End Get
        Set(ByVal value As Double)
            HttpContext.Current.Session("MInvRetAvail") = value
        End Set
    End Property
    ''' <summary>
    ''' This flag is kept across requests, so a value set before a confirmation round trip is still
    ''' there on the next postback.
    ''' </summary>
    Private Shared Property fb_DeleteJournalEntries As Boolean
        Get
            Return CType(HttpContext.Current.Session("MInvDeleteJournalEntries"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            HttpContext.Current.Session("MInvDeleteJournalEntries") = value
        End Set
    End Property
    ''' <summary>
    ''' Reads False in a new session. Once set True it stays True until code clears it.
    ''' </summary>
    Private Shared Property fb_WarningDisplayed As Boolean
        Get
            Return CType(HttpContext.Current.Session("MInvWarningDisplayed"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            HttpContext.Current.Session("MInvWarningDisplayed") = value
        End Set
    End Property
    ''' <summary>
    ''' A plain Shared field, unlike its session-backed neighbours. There is one copy per
    ''' application domain, seen by all users and requests at once.
    ''' </summary>
    Shared fs_GotFocusText As String
    ''' <summary>
    ''' Backed by the session, so each user has a separate value. This differs from fs_GotFocusText
    ''' just above.
    ''' </summary>
    Private Shared Property fs_GotFocusAmt As String
        Get
            Return DirectCast(HttpContext.Current.Session("MInvGotFocusAmt"), String)
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("MInvGotFocusAmt") = value
        End Set
    End Property

    ''' <summary>
    ''' Instance fields start at their defaults on every request, so this flag is False until the
    ''' current request sets it.
    ''' </summary>
    Dim fb_flag As Boolean
    ''' <summary>
    ''' The field is reset to String.Empty on each request, so a chosen sort field is lost on the
    ''' next postback unless it is saved elsewhere.
    ''' </summary>
    Private sortField As String = String.Empty
    ''' <summary>
    ''' The explicit False matches the Boolean default. Like the other instance fields, it does not
    ''' survive between requests.
    ''' </summary>
    Private mblnEnableDisableControls As Boolean = False

    ''' <summary>
    ''' ASP.NET calls this parameterless constructor when it creates the page. It adds nothing to
    ''' the base Page setup.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
