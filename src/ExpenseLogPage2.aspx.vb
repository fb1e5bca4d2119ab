Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Services

Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

End Class
