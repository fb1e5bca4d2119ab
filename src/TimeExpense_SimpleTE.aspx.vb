' Holds the code-behind state for an ASP.NET page: the server controls it works with are declared
' as protected fields, along with a working table, a helper object, two flags and five string
' accumulators. The markup-compiled page class derives from this one, and it binds each control
' whose ID matches a field name. Because the page implements IRequiresSessionState, ASP.NET gives
' it read-write session access. A new page instance is built for each request, so none of these
' fields keep their values between postbacks.
Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports System.Security
Imports System.Security.Permissions


Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' WithEvents lets handler methods attach to a control's events with Handles clauses, and
    ''' Protected lets the derived markup class assign the control instance by matching ID.
    ''' </summary>
    Protected WithEvents cmdPrevious As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdNext As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPreviousDay As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNextDay As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNext As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrevious As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkEmpProjFilters As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriod As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriodIncl As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmbPeriod As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlSelection As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtMsg As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents chkSubmitted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents chkShowMemo As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnJournal As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnInvoice As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMatchByName As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblBillableHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBillablrHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblNonBillablrHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotHrs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Calendar1 As Global.System.Web.UI.WebControls.Calendar
    Protected WithEvents txtMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlMemo As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Hidden fields are sent back with each postback, so client-side script and server code can
    ''' pass values to each other through them.
    ''' </summary>
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtHiddenIsDirty As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' A fresh empty DataTable is created with each page instance, so anything added to it lasts
    ''' only for one request.
    ''' </summary>
    Dim dtNew As New DataTable

    ''' <summary>
    ''' This field stays Nothing until it is assigned, so using it before then throws a
    ''' NullReferenceException.
    ''' </summary>
    Dim obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables

    ''' <summary>
    ''' This flag starts False on every request, so any code path that depends on it runs with False
    ''' unless something sets it first.
    ''' </summary>
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False

    ''' <summary>
    ''' These string fields all start empty on each request; whatever text gets built up in them is
    ''' lost when the response ends.
    ''' </summary>
    Dim fs_InsertedGUIDArray As String = ""
    Dim fs_deletedGUIDArray As String = ""
    Dim fs_notdeletedGUIDArray As String = ""

    Dim fs_updatedGUIDArray As String = ""
    Dim fs_notupdatedGUIDArray As String = ""

    ''' <summary>
    ''' This flag also starts False on every request.
    ''' </summary>
    Dim fb_EvaluateTEBillableOnly As Boolean = False

    ''' <summary>
    ''' The body is empty, but VB runs the field initializers above inside this constructor, after
    ''' the base Page constructor and before the body.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
