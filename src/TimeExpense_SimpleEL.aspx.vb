' Declares the server controls of an ASP.NET page as WithEvents fields, then four page-level
' fields: a DataTable, two Boolean flags that start False, and six String fields initialised on
' one line. The constructor adds no work of its own. ASP.NET builds a new Page instance for each
' request, so every field here starts from its initial value on each request, postbacks included.
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports System.Globalization.CultureInfo
Imports System.DateTime
Imports System.Web.UI.ImageClickEventArgs
Imports System.Globalization.NumberStyles
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' WithEvents lets methods bind to these controls' events with Handles clauses. Several actions
    ''' have both a LinkButton and an ImageButton (Close, Submit, Print, New, Save, Refresh), so
    ''' either control can raise a click.
    ''' </summary>
    Protected WithEvents lnkPreviousDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNextDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkEmpProjFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriodIncl As System.Web.UI.WebControls.Label
    Protected WithEvents optAmount As System.Web.UI.WebControls.RadioButton
    Protected WithEvents optUnits As System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblShow As System.Web.UI.WebControls.Label
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlSelection As System.Web.UI.WebControls.Panel
    Protected WithEvents txtMsg As System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents chkSubmitted As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents chkShowMemo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cmdRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrevious As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdNext As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' Created with each page instance, so any rows added here are lost when the request ends
    ''' unless they are saved elsewhere.
    ''' </summary>
    Dim dtNew As New DataTable
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    ''' <summary>
    ''' All six Strings are initialised here, so code that reads them never meets Nothing.
    ''' </summary>
    Dim fs_InsertedGUIDArray As String = "", fs_deletedGUIDArray As String = "", fs_notdeletedGUIDArray As String = "", fs_updatedGUIDArray As String = "", fs_notupdatedGUIDArray As String = "", fs_MissingCostGUIDArray As String = ""
    Dim fb_EvaluateTEBillableOnly As Boolean = False

    ''' <summary>
    ''' Empty, but the base Page constructor still runs implicitly before this body.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
