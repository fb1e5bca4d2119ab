Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Functions

Partial Public Class MoreReports
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''ReportTree control.
    '''</summary>
    Protected WithEvents ReportTree As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''Panel1 control.
    '''</summary>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''gridSI control.
    '''</summary>
    Protected WithEvents gridSI As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''Div1 control.
    '''</summary>
    Protected WithEvents Div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlgrid control.
    '''</summary>
    Protected WithEvents pnlgrid As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''btnSelectItems1 control.
    '''</summary>
    Protected WithEvents btnSelectItems1 As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmbDate1 control.
    '''</summary>
    Protected WithEvents cmbDate1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbField1 control.
    '''</summary>
    Protected WithEvents cmbField1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''dateFrom1 control.
    '''</summary>
    Protected WithEvents dateFrom1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''dateTo1 control.
    '''</summary>
    Protected WithEvents dateTo1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chk1 control.
    '''</summary>
    Protected WithEvents chk1 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''opt1a control.
    '''</summary>
    Protected WithEvents opt1a As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''opt1o control.
    '''</summary>
    Protected WithEvents opt1o As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''cmbDate2 control.
    '''</summary>
    Protected WithEvents cmbDate2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbField2 control.
    '''</summary>
    Protected WithEvents cmbField2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''dateFrom2 control.
    '''</summary>
    Protected WithEvents dateFrom2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''dateTo2 control.
    '''</summary>
    Protected WithEvents dateTo2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chk2 control.
    '''</summary>
    Protected WithEvents chk2 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''opt2a control.
    '''</summary>
    Protected WithEvents opt2a As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''opt2o control.
    '''</summary>
    Protected WithEvents opt2o As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''cmbField3 control.
    '''</summary>
    Protected WithEvents cmbField3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chk3 control.
    '''</summary>
    Protected WithEvents chk3 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Opt3a control.
    '''</summary>
    Protected WithEvents Opt3a As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''Opt3o control.
    '''</summary>
    Protected WithEvents Opt3o As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''cmbField4 control.
    '''</summary>
    Protected WithEvents cmbField4 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chk4 control.
    '''</summary>
    Protected WithEvents chk4 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Opt4a control.
    '''</summary>
    Protected WithEvents Opt4a As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''Opt4o control.
    '''</summary>
    Protected WithEvents Opt4o As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''cmbField5 control.
    '''</summary>
    Protected WithEvents cmbField5 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chk5 control.
    '''</summary>
    Protected WithEvents chk5 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Opt5a control.
    '''</summary>
    Protected WithEvents Opt5a As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''Opt5o control.
    '''</summary>
    Protected WithEvents Opt5o As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''cmbField6 control.
    '''</summary>
    Protected WithEvents cmbField6 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chk6 control.
    '''</summary>
    Protected WithEvents chk6 As Global.System.Web.UI.WebControls.CheckBox

    ''' <summary>
    ''' This is Nothing until code assigns it, and like every field here it resets on each request.
    ''' Any path built from it before assignment would start from Nothing rather than an empty
    ''' string.
    ''' </summary>
    Private gs_ReportDir As String
    ''' <summary>
    ''' This DataSet is created fresh with every page instance, so it holds no tables at the start
    ''' of each request, including postbacks. Any filter data the page needs must be loaded into it
    ''' again during the request before it is read. A reader that assumes earlier tables are still
    ''' present will find an empty collection instead.
    ''' </summary>
    Private ds_Filters As New DataSet

    ''' <summary>
    ''' A Boolean field defaults to False, so this is off for every request unless code sets it
    ''' during that same request.
    ''' </summary>
    Private fb_SkipEmployeeControl As Boolean

    ''' <summary>
    ''' The page framework creates a new instance of this class for every request, the first load
    ''' and each postback alike. So this constructor and the field initialisers above run again each
    ''' time, and nothing held in fields carries over between requests. The body is empty and should
    ''' stay free of control access: the declared control fields are still Nothing at this point,
    ''' since the page framework builds the control tree only after construction. Setup that touches
    ''' controls belongs in the page lifecycle events instead.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
