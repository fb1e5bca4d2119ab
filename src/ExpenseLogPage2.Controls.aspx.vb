' Declares the server controls and per-request state for the ExpenseLogPage2 web form: the
' navigation links, date dropdowns, expense entry fields, command buttons and the DataGrid of log
' rows. Each control field is declared WithEvents, so any method of the partial class can attach
' to its events with a Handles clause. The class implements ICallbackEventHandler, so client
' script can reach the server through ASP.NET client callbacks without a full postback. It also
' implements IRequiresSessionState, which gives the page read-write access to session state. The
' private tables and fields belong to one page instance, and ASP.NET creates a new instance for
' every request, so nothing stored in them carries over between requests.
Imports System.Web
Imports Jayrock.Json
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState, System.Web.UI.ICallbackEventHandler

    ''' <summary>
    ''' ASP.NET assigns each markup control to the code-behind field whose name equals the control's
    ''' ID, so renaming a field without renaming the ID leaves the field Nothing. The day navigation
    ''' links come in two sets: these, with the suffix 2, and lnkPreviousDay, lnkNextDay and
    ''' lnkToday further down. Each is a separate control, so a handler attached to one set does not
    ''' fire for the other.
    ''' </summary>
    Protected WithEvents lnkPreviousDay2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNextDay2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkPaid As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkReimb As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSubmit As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowELMemoOnJournal As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowELMemoOnInvoice As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkExpenseFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtExpense As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmpProj2 As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The entry date is split across three dropdowns, ddDay2, ddMonth2 and ddYear2, with a
    ''' separate ddDayPaid, ddMonthPaid and ddYearPaid trio for the paid date. The three selections
    ''' of a trio reach the server independently on postback, so any date built from them has to be
    ''' assembled and validated from all three.
    ''' </summary>
    Protected WithEvents ddYear2 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddYearPaid As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddDayPaid As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddMonthPaid As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblPaidDate As System.Web.UI.WebControls.Label
    Protected WithEvents imgDatePaid As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents ddDay2 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddMonth2 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTEDate As System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpProj2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblExpenseID As System.Web.UI.WebControls.Label
    Protected WithEvents lblELDescription As System.Web.UI.WebControls.Label
    Protected WithEvents txtELDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUnits As System.Web.UI.WebControls.Label
    Protected WithEvents lblCost As System.Web.UI.WebControls.Label
    Protected WithEvents _markupLabel As System.Web.UI.WebControls.Label
    Protected WithEvents lblchgAmt As System.Web.UI.WebControls.Label
    Protected WithEvents lblELTax1 As System.Web.UI.WebControls.Label
    Protected WithEvents ExpenseTaxLabel2 As System.Web.UI.WebControls.Label
    Protected WithEvents ExpenseTaxLabel3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectName As System.Web.UI.WebControls.Label
    Protected WithEvents txtUnits As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCost As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMU As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtchgAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtELTax1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtELTax2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtELTax3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProjectName As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkBillable As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkApproved As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkCostIncludesMET As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkBillStatus As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtELMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkEmpProj2Filters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents _employeeLookupLink2 As System.Web.UI.WebControls.Image
    Protected WithEvents lstExpense As System.Web.UI.WebControls.Image
    Protected WithEvents LblExpnsOthr2 As System.Web.UI.WebControls.Label
    Protected WithEvents TxtCstm1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents LblExpnsOthr1 As System.Web.UI.WebControls.Label
    Protected WithEvents TxtCstm2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents LblExpnsOthr3 As System.Web.UI.WebControls.Label
    Protected WithEvents TxtCstm3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkELXtra As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFlag1 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFlag2 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFlag3 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents lblCompany As System.Web.UI.WebControls.Label
    Protected WithEvents ImgCover As System.Web.UI.WebControls.Image
    Protected WithEvents lnkPrintEL As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdFind As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkLastTen As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancelAll As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdCancelAll As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdDelete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkFind As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdUpdate As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkUpdate As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents ddApplyFilters As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
    Protected WithEvents txtELID As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A DataGrid renders the rows of the source last bound to it with DataBind. Between postbacks
    ''' it restores those rows from view state by default, not from the tables declared below, which
    ''' start empty on every request.
    ''' </summary>
    Protected WithEvents gridEL As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lnkPreviousDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNextDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkEmpProjFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpProj As System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriod As System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriodIncl As System.Web.UI.WebControls.Label
    Protected WithEvents cmdRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmbViewBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtEmpProj As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbPeriod As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddDay As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents EmployeeListIcon As System.Web.UI.WebControls.Image
    Protected WithEvents pnlSelection As System.Web.UI.WebControls.Panel
    Protected WithEvents txtMsg As System.Web.UI.WebControls.TextBox
    Protected WithEvents rViewBy As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rViewBy2 As System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblTotalCostAmt As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Because Calendar1 is declared WithEvents, its postback events such as SelectionChanged can
    ''' be caught with a Handles clause in the same class.
    ''' </summary>
    Protected WithEvents Calendar1 As System.Web.UI.WebControls.Calendar
    Protected WithEvents TimeEntryLink As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlCalendar As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Despite its prefix, txtDecPlaces is a HiddenField, not a TextBox. Its Value is rendered into
    ''' the form and posted back with it, and it arrives as a string, so it must be parsed before
    ''' numeric use.
    ''' </summary>
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    Protected WithEvents ViewByLabel As System.Web.UI.WebControls.Label
    Protected WithEvents ViewByImage As System.Web.UI.WebControls.Image
#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Form1 must keep the same name as the form's ID in the markup for ASP.NET to assign it.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region


    ''' <summary>
    ''' This field and the other New DataTable fields start as empty tables with no columns. Code
    ''' can read them without a Nothing check, but must add columns or fill them before indexing
    ''' rows or fields.
    ''' </summary>
    Private _dataTable As New DataTable
    ''' <summary>
    ''' fi_isOT and fi_isComp are Short values that start at 0 on each new page instance, so any
    ''' other value exists only if set during the current request.
    ''' </summary>
    Private fi_isOT As Short = 0
    Private fi_isComp As Short = 0
    Private _employeeTable As New DataTable
    ''' <summary>
    ''' dt_Proj, dt_Expense, dt_vendor and _employeeVendorTable are separate instances. Filling one
    ''' does not affect the others, and all four are discarded when the request ends.
    ''' </summary>
    Private dt_Proj As New DataTable
    Private dt_Expense As New DataTable
    Private dt_vendor As New DataTable
    Private _employeeVendorTable As New DataTable
    ''' <summary>
    ''' obj_GetDataTable has no initializer, so it stays Nothing until assigned, and a member call
    ''' on it before then raises a NullReferenceException.
    ''' </summary>
    Private obj_GetDataTable As AJAXEngine.GetDataTables
    ''' <summary>
    ''' During a client callback, ASP.NET calls RaiseCallbackEvent and then GetCallbackResult on the
    ''' same page instance. An instance string field like this one can therefore carry a value from
    ''' the first call to the second. It starts as Nothing on each request.
    ''' </summary>
    Private fs_callBackResponse As String

    ''' <summary>
    ''' ASP.NET creates the page through its public parameterless constructor. This one adds no
    ''' work, so setup happens in the field initializers above and in later page lifecycle events.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
