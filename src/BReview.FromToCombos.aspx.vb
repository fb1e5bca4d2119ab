' Fills the From and To range selectors on the review page based on the View By choice, switching
' between free-text boxes and drop-down lists. The View By index is saved in session. For indexes
' 0 to 5 and 6, an ID table is built through ff_Build_ddTables using the session's user, record
' limit, provider and OleDb connection. Index 7 binds a fixed list of project types instead. Group
' views show the bound lists, while client, project and manager views hide them and show text
' boxes with list links.
#Region "Imports statements"

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls


#End Region

Partial Public Class BReview
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

#End Region

#Region " fp_FillFromToCombos "

    'Purpose:   FILLING THE FROM AND TO DROP DOWN LISTS
    'Input:     none
    'Returns:   nothing 
    'Created:   13 January 2009

    Private Sub fp_FillFromToCombos()
        Dim dtTables As DataTable = Nothing

        ' This is saved before the Select, so it is recorded for every index, including 7 and
        ' values outside 0 to 7.
        Session("ViewBy") = cmbViewBy.SelectedIndex

        ' Both lists use the ID column as text and value, so each bound row displays and returns
        ' its ID.
        cmbFrom.DataValueField = "ID"
        cmbFrom.DataTextField = "ID"

        ToRangeCombo.DataValueField = "ID"
        ToRangeCombo.DataTextField = "ID"


        ' The text boxes are emptied on every call, so a range typed under the previous view does
        ' not carry over.
        txtTo.Text = ""
        txtFrom.Text = ""

        ' An index outside 0 to 7 matches no case, so dtTables stays Nothing and no list is
        ' rebound.
        Select Case cmbViewBy.SelectedIndex
            Case 0 'CLIENT

                ' Only the client, project and manager views pass the filter checkbox, while the
                ' group views always pass False.
                dtTables = ff_Build_ddTables("Client", chkFilters.Checked, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            Case 1 'PROJECT

                dtTables = ff_Build_ddTables("Project", chkFilters.Checked, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            ' Indexes 2 and 6 both request the same "ProjectManager" data.
            Case 2, 6 'Project Manager OR Project Member for regular pro user OR project member for a projacct user which has the same functionality
                dtTables = ff_Build_ddTables("ProjectManager", chkFilters.Checked, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            Case 3 'Client Group

                dtTables = ff_Build_ddTables("ClientGroup", False, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            Case 4 'Project Group

                dtTables = ff_Build_ddTables("ProjectGroup", False, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            Case 5 'Project Mgr Group

                dtTables = ff_Build_ddTables("ProjectManagerGroup", False, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            Case 7 'Project Type

                ' A String array has no ID column, so the field names are cleared and each string
                ' becomes both text and value, for example "Cost + Fixed Fee".
                cmbFrom.DataValueField = Nothing
                cmbFrom.DataTextField = Nothing
                ToRangeCombo.DataValueField = Nothing
                ToRangeCombo.DataTextField = Nothing

                Dim Items() As String = {"Fixed", "Hourly", "Hourly Not to Exceed", "Marketing", "Overhead", "Percentage", "Recurring", "Recurring With Cap", "Recurring + Expense", "Cost + Percentage", "Cost + Fixed Fee"}

                cmbFrom.DataSource = Items
                cmbFrom.DataBind()
                ToRangeCombo.DataSource = Items
                ToRangeCombo.DataBind()
        End Select

        ' Only the group views bind dtTables. For 0, 1, 2 and 6 the table is built but never
        ' bound.
        If cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 5 Then 'CLIENT GROUP,PROJECT GROUP,PROJECT MGR GROUP
            cmbFrom.DataSource = dtTables
            cmbFrom.DataBind()
            ToRangeCombo.DataSource = dtTables
            ToRangeCombo.DataBind()
        End If

        ' Index 7 falls to the Else branch, so the project-type lists are shown.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1 Or cmbViewBy.SelectedIndex = 2 Or cmbViewBy.SelectedIndex = 6 Then 'CLIENT,PROJECT,PROJECT MANAGER

            txtTo.Visible = True
            txtFrom.Visible = True
            cmbFrom.Visible = False
            ToRangeCombo.Visible = False

            LnkListFROM.Visible = True
            LnkListTO.Visible = True


            ' The hidden lists are emptied and deselected, so no entries from an earlier group
            ' view remain in them.
            cmbFrom.Items.Clear()
            ToRangeCombo.Items.Clear()

            cmbFrom.SelectedIndex = -1
            ToRangeCombo.SelectedIndex = -1
        Else 'ALL OTHER VIEWBY OPTIONS
            cmbFrom.Visible = True
            ToRangeCombo.Visible = True
            txtTo.Visible = False
            txtFrom.Visible = False

            LnkListFROM.Visible = False
            LnkListTO.Visible = False

        End If
    End Sub

#End Region

End Class
