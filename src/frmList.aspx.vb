Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.[Shared]

Partial Public Class frmList
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''gridlist control.
    '''</summary>
    Protected WithEvents gridlist As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''lblTitle control.
    '''</summary>
    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel2 control.
    '''</summary>
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Panel1 control.
    '''</summary>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Every request gets a new page instance, so these fields start from their initial values each
    ''' time and keep nothing between postbacks.
    ''' </summary>
    Private strVal As String = String.Empty
    Private PageSize As Integer
    ''' <summary>
    ''' Both rights start as True, so they grant access until something sets them to False.
    ''' </summary>
    Private _employeeManageRight As Boolean = True
    Private _employeeEditRight As Boolean = True
    Private curr_EmpID As String = String.Empty
    Private status As Boolean = True
    Private curr_ProjID As String = String.Empty
    Private curr_SortOrder As String = String.Empty
    Private curr_Filterlist As String = String.Empty
    Private projectcontrol As Boolean = False
    Private clientRule As Boolean = True
    Private filtersON As Boolean = False
    Private reqtextbxName As String = String.Empty
    Private ClientProjects As Boolean = False
    Private _clientId As String = String.Empty
    Private Reqfrm As String = String.Empty
    Private SkipEmployeeControl As Boolean = True

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            ' The cast throws InvalidCastException if the context profile is another type, and
            ' gives Nothing when there is no profile.
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            ' The cast only works when the running application class is the one compiled from
            ' Global.asax.
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
