' Declares the server controls the page's markup supplies, plus the empty DataTables and Short and
' Boolean flags the class shares, each set to empty, 0 or False when a request's page instance is
' built.
Imports System.Data
Imports System.web
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports System.Web.UI.WebControls.Expressions
Imports System.Web.UI.Page

Partial Public Class TimeEntryPage
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' WithEvents lets handlers in this class attach to these controls through Handles clauses.
    ''' </summary>
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents lnkActivityFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblTEDate As System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpProj2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblActivityID As System.Web.UI.WebControls.Label
    Protected WithEvents lblTEDescription As System.Web.UI.WebControls.Label
    Protected WithEvents lblaHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblTEHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblTECostRate As System.Web.UI.WebControls.Label
    Protected WithEvents lblTEBillRate As System.Web.UI.WebControls.Label
    
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
    'Declare form variables
    Private _RequestingControl As Object = Nothing
    ''' <summary>
    ''' Each table starts empty rather than Nothing, so reading one before it is filled gives zero
    ''' rows instead of a null reference.
    ''' </summary>
    Private _timeEntryTable As New DataTable
    Private IsOvertime As Short = 0
    Private fi_isComp As Short = 0
    Dim _employeeTable As New DataTable
    Dim dt_Proj As New DataTable
    Dim dt_Activity As New DataTable
    Dim dt_Vendor As New DataTable
    Dim _employeeVendorTable As New DataTable
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    ''' <summary>
    ''' These values reset on every request because ASP.NET builds a new page instance each time, so
    ''' fields do not survive postbacks.
    ''' </summary>
    Private fb_EvaluateTEBillableOnly As Boolean = False
    Private fb_ApplyToBHoursOnly As Boolean = False

End Class
