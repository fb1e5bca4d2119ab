Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls.WebControl
Imports System
Imports System.Web

Partial Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reset on every request, since ASP.NET builds a new page object each time.
    ''' </summary>
    Dim msg As String = ""
    Dim sortfield As String = ""

    ''' <summary>
    ''' Starts as DateTime.MinValue until assigned.
    ''' </summary>
    Dim ls_PODate2 As DateTime

End Class
