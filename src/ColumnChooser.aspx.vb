''' <summary>
''' The column chooser that gp_OpenColumnChooser opens: the grid's columns that may be hidden,
''' ticked when shown. Saving keeps the unticked ones in the user's "Grid_Columns" setting, which
''' gp_SetColumnChooserSettings reads, and reloads the page that opened it.
''' </summary>
Public Class ColumnChooser
    Inherits System.Web.UI.Page

    Protected WithEvents chkColumns As CheckBoxList
    Protected WithEvents cmdSave As Button

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            Response.End()
        End If
        If Not IsPostBack Then
            Dim ls_Hidden() As String = gf_GetSettings(Session("cnGlobal"), Request("Grid") & "_Columns", "", True, Session("gs_UserID") & "").Split("|"c)
            ' Columns holds "index:header" pairs separated by "|".
            For Each ls_Column As String In (Request("Columns") & "").Split("|"c)
                Dim li_Colon As Integer = ls_Column.IndexOf(":"c)
                If li_Colon < 0 Then Continue For
                Dim lo_Item As New ListItem(ls_Column.Substring(li_Colon + 1), ls_Column.Substring(0, li_Colon))
                lo_Item.Selected = Array.IndexOf(ls_Hidden, lo_Item.Value) < 0
                chkColumns.Items.Add(lo_Item)
            Next
        End If
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim lo_Hidden As New List(Of String)
        For Each lo_Item As ListItem In chkColumns.Items
            If Not lo_Item.Selected Then lo_Hidden.Add(lo_Item.Value)
        Next
        gf_WriteSettings(Session("cnGlobal"), Request("Grid") & "_Columns", String.Join("|", lo_Hidden), True, Session("gs_UserID") & "")
        ClientScript.RegisterStartupScript(GetType(ColumnChooser), "Close", "if (window.opener) window.opener.__doPostBack('', ''); window.close();", True)
    End Sub
End Class
