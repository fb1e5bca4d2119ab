Imports System.Data.SqlClient
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.Services
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls.DataGrid


Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' A new page instance is created for every request, so these fields start empty on each
    ''' postback. Any value they need has to be set again during that request, for example from the
    ''' posted controls or view state.
    ''' </summary>
    Dim VendorGuid As Guid
    ''' <summary>
    ''' These String fields start as Nothing on each request, so calling a String method on either
    ''' before the request assigns it throws a NullReferenceException.
    ''' </summary>
    Dim ls_VBduedate As String
    Dim IsClosed As String
    ''' <summary>
    ''' A Boolean field starts as False, so code that reads it before assigning it gets False rather
    ''' than an error; no declaration here links it to the IsClosed string, so each has to be set on
    ''' its own.
    ''' </summary>
    Dim blnIsClosed As Boolean


    ''' <summary>
    ''' Protected rather than Private lets the class generated from the markup, which inherits from
    ''' this one, assign each field the control whose ID matches its name. WithEvents lets a method
    ''' in this class bind to that control's events with a Handles clause. A field whose name has no
    ''' matching control ID in the markup stays Nothing, and using it throws.
    ''' </summary>
    Protected WithEvents txtReference As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblVendorID As System.Web.UI.WebControls.Label
    Protected WithEvents lblDate As System.Web.UI.WebControls.Label
    Protected WithEvents lblMemo As System.Web.UI.WebControls.Label
    Protected WithEvents lblBillNo As System.Web.UI.WebControls.Label
    Protected WithEvents lblDueDate As System.Web.UI.WebControls.Label
    Protected WithEvents ddDueDay As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddDuemonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddDueYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents FilterEmpVen As System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgListVendorID As System.Web.UI.WebControls.Image
    Protected WithEvents imgBillNo As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' A HiddenField's Value is posted back with the form, so unlike the plain fields above it
    ''' survives from one request to the next, and client script can change it before the post.
    ''' </summary>
    Protected WithEvents hdnCancel As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCancel2 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblReference As System.Web.UI.WebControls.Label
    Protected WithEvents ViewVendorBillLink As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' A Panel whose Visible is False is not rendered, so none of its child controls reach the
    ''' browser and client script cannot find them, though their server-side state is still kept.
    ''' </summary>
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents HelpLink As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' An ImageButton's Click passes ImageClickEventArgs, which derives from EventArgs, so one
    ''' method taking (Object, EventArgs) can list both an ImageButton and its matching LinkButton
    ''' in a single Handles clause.
    ''' </summary>
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdDelete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkTD As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdTD As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnklistProjJournal As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Checked is filled from the posted form before Load runs, so Page_Load already sees the
    ''' user's choice on a postback.
    ''' </summary>
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents lblTextDesc As System.Web.UI.WebControls.Label
    Protected WithEvents cmdPnlOk As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' A Button submits the form by default, so its Click is raised on a postback after Load, in a
    ''' new page instance where the plain fields above start empty again.
    ''' </summary>
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
    Protected WithEvents lblItem As System.Web.UI.WebControls.Label
    Protected WithEvents lblRate As System.Web.UI.WebControls.Label
    Protected WithEvents lblUnits As System.Web.UI.WebControls.Label
    Protected WithEvents Lblproject As System.Web.UI.WebControls.Label
    Protected WithEvents imgListPro As System.Web.UI.WebControls.Image
    Protected WithEvents ImgListActivity As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Text is always a String, so using it as an amount needs a conversion, and a VB conversion
    ''' such as CDec throws an InvalidCastException on text that is not a number.
    ''' </summary>
    Protected WithEvents txtAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAmount As System.Web.UI.WebControls.Label
    Protected WithEvents lblDescription As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents FilterAct As System.Web.UI.WebControls.LinkButton
    Protected WithEvents FilterExp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkdServiceOrExp As System.Web.UI.WebControls.CheckBox
    Protected WithEvents FilterProject As System.Web.UI.WebControls.LinkButton
    Protected WithEvents PanelAdEditSFSdetail As System.Web.UI.WebControls.Panel
    Protected WithEvents lblTotAmt As System.Web.UI.WebControls.Label
    Protected WithEvents Panel2 As System.Web.UI.WebControls.Panel
    Protected WithEvents lblTitle As System.Web.UI.WebControls.Label
    Protected WithEvents Panel4 As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdPORecvHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPORecvHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPORecvPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPORecvPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPORecvClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPORecvClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdOk As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkOk As System.Web.UI.WebControls.LinkButton
    Protected WithEvents HiddenFieldUnReceivedPOs As System.Web.UI.WebControls.HiddenField
    Protected WithEvents Panel5 As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A DataGrid does not keep its DataSource between requests; DataBind must be called after
    ''' DataSource is set for rows to appear, and on a postback the rows come back only through view
    ''' state when it is enabled.
    ''' </summary>
    Protected WithEvents gridPORecv As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lbl As System.Web.UI.WebControls.Label
    Protected WithEvents pnlPODetails As System.Web.UI.WebControls.Panel
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Panel7 As System.Web.UI.WebControls.Panel
    Protected WithEvents btnHelpTE As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelpTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintTE As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Like the other ImageButtons, its Click reports where the image was clicked in e.X and e.Y,
    ''' which a handler declared with plain EventArgs cannot read.
    ''' </summary>
    Protected WithEvents btnPrintTE As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCloseTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnCloseTE As System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' ASP.NET builds the page from a class generated from the markup, which inherits from this
    ''' one. It creates that class through a public parameterless constructor, so this constructor
    ''' must stay public and take no arguments.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
