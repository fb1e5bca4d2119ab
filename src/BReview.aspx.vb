' Code-behind state for a billing review web page: it declares the server controls the page
' handles and the per-request fields that hold grid, invoice and filter state. Implementing
' IRequiresSessionState gives the page's handlers read-write access to session state. ASP.NET
' creates a new Page instance for each request, so these fields start over every time, and any
' value that must survive a postback has to be kept elsewhere, such as in a hidden field or the
' session.
Imports System.Data.SqlClient
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports WebSuite.ProjectCost

Partial Public Class BReview
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "   Private variables declarations "

    ''' <summary>
    ''' Protected WithEvents lets ASP.NET bind the markup control with the same ID to this field and
    ''' lets event handlers attach to it with Handles clauses. The same holds for each control field
    ''' below.
    ''' </summary>
    Protected WithEvents txt_INCLUDE_TAX_ON_INVOICE As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Int16 caps this count at 32767, so assigning a larger value overflows.
    ''' </summary>
    Private fi_BillSchedCount As Int16

    Protected WithEvents txtMSTCeil As System.Web.UI.WebControls.TextBox
    Private fiGridRowCount As Integer                                   'Grid rowcount, at load and then used before closing to notice
    'if there were changes on the grid comparing at load and closing
    Private _billReviewTable As DataTable                               'Datatable for the billing review grid
    ''' <summary>
    ''' Starts as String.Empty rather than Nothing, so string methods can be called on it before
    ''' anything is assigned.
    ''' </summary>
    Private fs_JointInvNo As String = String.Empty
    ''' <summary>
    ''' Set explicitly to False, which is also the Boolean default, so each request begins treating
    ''' the invoice as not a draft.
    ''' </summary>
    Private fbIsDraftInv As Boolean = False

    'Filters
    Private fs_OtherFilter As String = String.Empty

    Protected WithEvents txtActualServiceAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMainServiceTax As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMainExpenseTax As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpTaxAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtServiceTaxAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtContractAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtServiceAmtBilledtoDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpenseAmountBilledToDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMSTExcludeItemTax As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMETExcludeItemTax As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtClientRetApplied As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExtraAmountBilledtoDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProjectFixedFee As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExtraAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExtraTaxAmountBilledToDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExtraExpAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExtraExpAmountBilledToDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExtraExpTaxAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExtraExpTaxAmtBilledToDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtServiceTaxAmtBilledtoDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExtraTaxAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpenseTaxAmountBilledToDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProjectContractType As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdWriteUp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkWriteUp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdExpDetails As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkTD As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdTD As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkExpDetails As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDraft As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDraft As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdProcess As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkProcess As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtminBillAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents LnkColChooser As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkUseBillingScheduleReminderDate As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' A HiddenField posts its Value back with the form, so whatever is stored here comes back on
    ''' the next postback, unlike the instance fields of this page.
    ''' </summary>
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Created with each page instance, so it starts empty on every request and holds only what
    ''' that request loads into it.
    ''' </summary>
    Private dsRetrieveBills As New DataSet

#End Region

    ''' <summary>
    ''' Only runs the Page base constructor. Controls declared in markup are not built yet at this
    ''' point, so any setup that uses them must wait for later page events.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

End Class
