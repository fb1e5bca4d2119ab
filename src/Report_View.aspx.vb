#Region "Imports"

Imports Componend

Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine

#End Region

Partial Public Class Report_View
    Inherits System.Web.UI.Page

#Region "Controls"

    '''<summary>
    '''lnkExport control.
    '''</summary>
    Protected WithEvents lnkExport As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmbExportType control.
    '''</summary>
    Protected WithEvents cmbExportType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmdClose control.
    '''</summary>
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkPrint control.
    '''</summary>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdPrint control.
    '''</summary>
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkHelp control.
    '''</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkClose control.
    '''</summary>
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkfirst control.
    '''</summary>
    Protected WithEvents lnkfirst As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnknext control.
    '''</summary>
    Protected WithEvents lnknext As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkprev control.
    '''</summary>
    Protected WithEvents lnkprev As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnklnklast control.
    '''</summary>
    Protected WithEvents lnklnklast As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Label3 control.
    '''</summary>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel3 control.
    '''</summary>
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblReportIndex control.
    '''</summary>
    Protected WithEvents lblReportIndex As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlHeaderLeft control.
    '''</summary>
    Protected WithEvents pnlHeaderLeft As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlHeaderRight control.
    '''</summary>
    Protected WithEvents pnlHeaderRight As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Panel22 control.
    '''</summary>
    Protected WithEvents Panel22 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''cmbSort control.
    '''</summary>
    Protected WithEvents cmbSort As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnSortAsc control.
    '''</summary>
    Protected WithEvents btnSortAsc As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''btnSortDesc control.
    '''</summary>
    Protected WithEvents btnSortDesc As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lblTotalRecords control.
    '''</summary>
    Protected WithEvents lblTotalRecords As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSortText control.
    '''</summary>
    Protected WithEvents lblSortText As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ListEmail control.
    '''</summary>
    Protected WithEvents ListEmail As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''cmdHelp control.
    '''</summary>
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdEmail control.
    '''</summary>
    Protected WithEvents cmdEmail As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdClosepage control.
    '''</summary>
    Protected WithEvents cmdClosepage As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''pnlToolBar control.
    '''</summary>
    Protected WithEvents pnlToolBar As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''CrystalReportViewer1 control.
    '''</summary>
    Protected WithEvents CrystalReportViewer1 As Global.CrystalDecisions.Web.CrystalReportViewer

    '''<summary>
    '''pnlReportViewer control.
    '''</summary>
    Protected WithEvents pnlReportViewer As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Returns the typed Profile object.
    '''</summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' CType throws InvalidCastException if profiles are configured with a type that does
            ' not derive from DefaultProfile.
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''Returns the typed ApplicationInstance.
    '''</summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            ' ASP.global_asax is the class compiled from Global.asax. The cast throws if the
            ' running application instance is of another type.
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

#Region "Variables"

    ''' <summary>
    ''' The page the user last went to, kept in the user's session from one request to the next.
    ''' </summary>
    Private Shared Property LastPageNumber As Integer
        Get
            Return CType(HttpContext.Current.Session("RV_LastPageNumber"), Integer)
        End Get
        Set(ByVal value As Integer)
            HttpContext.Current.Session("RV_LastPageNumber") = value
        End Set
    End Property

    ''' <summary>
    ''' Per-instance fields start empty on every request. Nothing here carries over between
    ''' postbacks, so any selection, name or date range needed again must be stored in view state,
    ''' session or the query string.
    ''' </summary>
    Private Selection_Formula As String = String.Empty
    Private Record_Selection As String = String.Empty
    Private s_RName As String = String.Empty
    Private date1a As String = String.Empty
    Private date1b As String = String.Empty
    Private date2a As String = String.Empty
    Private date2b As String = String.Empty
    Private hash As String = String.Empty

    ''' <summary>
    ''' Field initializers run each time the page object is built, which is once per request. So a
    ''' new ReportDocument is created on every request, including postbacks that never load a
    ''' report.
    ''' </summary>
    Private crReportDocument As New ReportDocument()

#End Region

    Public Sub New()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label

    Private designerPlaceholderDeclaration As System.Object

    'Note: the following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
