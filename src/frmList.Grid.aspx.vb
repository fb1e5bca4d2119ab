#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region

Partial Public Class frmList
    Inherits System.Web.UI.Page

#Region " Global Variable Declarations "

#End Region

#Region "Grid events"

    Protected Sub gridlist_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridlist.ItemDataBound
    End Sub

    Private Sub gridlist_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridlist.PageIndexChanged
        ' set the new page location
        gridlist.CurrentPageIndex = e.NewPageIndex

        gridlist.DataSource = Nothing

        ' Set this here to retain it if the sort is changed.
        gridlist.PageSize = PageSize

        ' bind to the datatable
        gridlist.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CStr(Session("lstsSQL")), CShort(gridlist.CurrentPageIndex), CShort(PageSize), CInt(Session("MaximumRecords")), True)
        gridlist.DataBind()

    End Sub
    ''' <summary>
    ''' Styling runs here so it comes after any rebind done in the paging or sort events.
    ''' </summary>
    Protected Sub gridlist_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles gridlist.PreRender
        ' set up the styling of the grid
        gp_SetCSSGrid(gridlist)
    End Sub

    Private Sub gridlist_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridlist.SortCommand

        Dim dv As DataView
        dv = New DataView
        ' DefaultView belongs to the session table, so the sort set below stays on it for later
        ' requests.
        dv = CType(Session("ListTble"), DataTable).DefaultView

        Dim sDir As String
        ' If the session sort order is ascending then the next sort will be 
        ' descending. If any other value or no value is present then the search
        ' order will be ascending.
        If Session("TLIST_LastSortOrder") = "ASC" Then
            ' The last order is kept for the whole grid, not per column, so clicking a different
            ' column after an ascending sort gives descending.
            sDir = e.SortExpression.ToString & " DESC"
            Session("TLIST_LastSortOrder") = "DESC"
        Else
            sDir = e.SortExpression.ToString & " ASC"
            Session("TLIST_LastSortOrder") = "ASC"
        End If

        dv.Sort = sDir
        ' A bound DataTable shows its DefaultView, which is dv, so the sort still applies.
        gridlist.DataSource = dv.Table
        gridlist.DataBind()
        ' Sorting moves rows, so any earlier selection would point at the wrong record.
        gridlist.SelectedIndex = -1
    End Sub
#End Region

End Class
