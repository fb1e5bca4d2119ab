' Declares the server controls and page-level fields of an ASP.NET page class split across partial
' files. The controls form groups: a data grid, link and image buttons for page commands, text
' boxes and drop-down lists for rates, reminders and other details, and panels that group them.
' Every control field is Protected and WithEvents. Handlers in the class can therefore attach
' through Handles clauses, and the page runtime assigns each instance built from a markup control
' with the matching ID. The private fields after the controls hold per-request state and start at
' their type defaults on each request, because a new page object serves every request.
Option Explicit On
Imports System.Data
Imports Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Drawing

Partial Public Class Vendor_Vendor
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Being WithEvents lets a method elsewhere in the class handle grid events such as item
    ''' commands or paging through a Handles clause rather than manual wiring.
    ''' </summary>
    Protected WithEvents gridEmp As Global.System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Close, Cancel, Print, Delete and New each have a link button and an image button, so one
    ''' handler can list both in its Handles clause and act the same for text and icon; Help has
    ''' only a link.
    ''' </summary>
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Hire date has only a year list, while each reminder date below has separate day, month and
    ''' year lists.
    ''' </summary>
    Protected WithEvents ddHireYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label35 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpBROT As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label24 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label36 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpBR As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label37 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label38 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpCR As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label39 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpCROT As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label43 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label54 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblOverHeadMult As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOverHeadMult As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label27 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label28 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label64 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The two reminder dates, current and next, are each split into day, month and year lists; the
    ''' mixed declaration order has no effect on the page.
    ''' </summary>
    Protected WithEvents ddNxtRemindYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddNxtRemindDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddRemindMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddNxtRemindMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddRemindDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddRemindYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label65 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label66 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkEmpRemind As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label69 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label70 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpDetFName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label71 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpRelation As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label72 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpPh As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label80 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label81 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpOther5 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpOther3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpOther4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpOther4 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmpOther3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpOther5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkEmpDate As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtEmpRemindMess As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Panel5 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Despite their btn prefixes these are Panel controls, which raise no Click event, so nothing
    ''' can handle a click on them as a button.
    ''' </summary>
    Protected WithEvents btnEmpRate As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnEmpDetail As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnEmpGeneral As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkProjHistory As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' HiddenField values travel with the posted form, so txtDecPlaces keeps what is set on it
    ''' across postbacks and client script can change it before a post.
    ''' </summary>
    Protected WithEvents Hidden3 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Nothing on every new request until code in that same request assigns it.
    ''' </summary>
    Dim dt As DataTable

    ''' <summary>
    ''' An Integer, so it is zero until assigned.
    ''' </summary>
    Dim fs_MaxRecords As Integer

    Dim todayDate As Date
    ''' <summary>
    ''' The array is Nothing until assigned, so indexing it earlier throws NullReferenceException.
    ''' </summary>
    Dim TempDate() As String
    ''' <summary>
    ''' Unlike the String fields around it, ls_empHireDate is a Date, so moving values between them
    ''' needs conversion, and it can never be empty, defaulting to the minimum Date value.
    ''' </summary>
    Dim ls_empHireDate As Date
    Dim ls_empRaiseDate As String
    Dim ls_empReleaseDate As String
    Dim ls_empDate As String
    Dim ls_empImpDate As String

    Protected WithEvents Form2 As System.Web.UI.HtmlControls.HtmlForm

    Private designerPlaceholderDeclaration As System.Object

End Class
