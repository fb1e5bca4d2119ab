' Resets the report filter controls on the MoreReports page and wires client-side type-ahead
' behaviour into the range text boxes. fp_ResetAll clears the stored filter data in session and
' returns every filter row to its default state: range mode selected, combos emptied and hidden,
' free-text From/To boxes visible but disabled. Page_PreRender runs on every request before
' rendering and adds keyup, blur and autocomplete attributes to the eight From/To text boxes, so
' the browser script can offer matching items while the user types.
#Region " Imports "

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.Mail
#End Region

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

#Region " Function - ResetAll "
    ''' <summary>
    ''' Combos, discrete item boxes, From/To text boxes and their list images all end up disabled,
    ''' so no filter can be entered until something re-enables it.
    ''' </summary>
    Public Sub fp_ResetAll()

        ' Selections are cleared here, and the item lists themselves are emptied further down.
        cmbFrom3.SelectedValue = Nothing
        cmbFrom4.SelectedValue = Nothing
        cmbFrom5.SelectedValue = Nothing
        cmbFrom6.SelectedValue = Nothing

        cmbTo3.SelectedValue = Nothing
        cmbTo4.SelectedValue = Nothing
        cmbTo5.SelectedValue = Nothing
        cmbTo6.SelectedValue = Nothing

        chk1.Checked = False
        chk2.Checked = False
        chk3.Checked = False
        chk4.Checked = False
        chk5.Checked = False
        chk6.Checked = False

        ' Assumes "All Dates" is an item value in both date lists. A ListControl with items throws
        ' when SelectedValue names a value it does not contain.
        cmbDate1.SelectedValue = "All Dates"
        cmbDate2.SelectedValue = "All Dates"

        ' Drops the session-held filter data so no earlier filter choices survive the reset for
        ' this user.
        Session("ds_Filters") = Nothing

        ' Emptied and disabled here, then hidden further down, so the text boxes replace the
        ' combos as the visible inputs.
        cmbFrom3.Items.Clear()
        cmbFrom3.Enabled = False
        cmbFrom4.Items.Clear()
        cmbFrom4.Enabled = False
        cmbFrom5.Items.Clear()
        cmbFrom5.Enabled = False
        cmbFrom6.Items.Clear()
        cmbFrom6.Enabled = False

        cmbTo3.Items.Clear()
        cmbTo3.Enabled = False
        cmbTo4.Items.Clear()
        cmbTo4.Enabled = False
        cmbTo5.Items.Clear()
        cmbTo5.Enabled = False
        cmbTo6.Items.Clear()
        cmbTo6.Enabled = False

        ' "Select Items" serves as placeholder text while discrete selection is off.
        txtDiscrete1.Text = "Select Items"
        txtDiscrete1.Enabled = False
        txtDiscrete2.Text = "Select Items"
        txtDiscrete2.Enabled = False
        txtDiscrete3.Text = "Select Items"
        txtDiscrete3.Enabled = False
        txtDiscrete4.Text = "Select Items"
        txtDiscrete4.Enabled = False

        btnSelectItems1.Enabled = False
        btnSelectItems2.Enabled = False
        btnSelectItems3.Enabled = False
        btnSelectItems4.Enabled = False

        ' Range and discrete options are each set explicitly, because on the server each Checked
        ' flag is held independently.
        OptRange1.Checked = True
        OptRange2.Checked = True
        OptRange3.Checked = True
        OptRange4.Checked = True

        OptDiscrete1.Checked = False
        OptDiscrete2.Checked = False
        OptDiscrete3.Checked = False
        OptDiscrete4.Checked = False

        ' Only the data source is removed; no DataBind happens here, so the grid stays out of view
        ' through pnlgrid being hidden.
        gridSI.DataSource = Nothing

        TxtFrom1.Text = Nothing
        TxtFrom2.Text = Nothing
        TxtFrom3.Text = Nothing
        TxtFrom4.Text = Nothing

        TxtTo1.Text = Nothing
        TxtTo2.Text = Nothing
        TxtTo3.Text = Nothing
        TxtTo4.Text = Nothing

        pnlgrid.Visible = False

        cmbFrom3.Visible = False
        cmbFrom4.Visible = False
        cmbFrom5.Visible = False
        cmbFrom6.Visible = False

        cmbTo3.Visible = False
        cmbTo4.Visible = False
        cmbTo5.Visible = False
        cmbTo6.Visible = False

        ' Text boxes and list images are made visible here but disabled below, so range inputs
        ' show in a locked state.
        TxtFrom1.Visible = True
        TxtFrom2.Visible = True
        TxtFrom3.Visible = True
        TxtFrom4.Visible = True

        TxtTo1.Visible = True
        TxtTo2.Visible = True
        TxtTo3.Visible = True
        TxtTo4.Visible = True

        ImgListFrom1.Visible = True
        ImgListFrom2.Visible = True
        ImgListFrom3.Visible = True
        ImgListFrom4.Visible = True

        ImgListTo1.Visible = True
        ImgListTo2.Visible = True
        ImgListTo3.Visible = True
        ImgListTo4.Visible = True

        TxtFrom1.Enabled = False
        TxtFrom2.Enabled = False
        TxtFrom3.Enabled = False
        TxtFrom4.Enabled = False

        TxtTo1.Enabled = False
        TxtTo2.Enabled = False
        TxtTo3.Enabled = False
        TxtTo4.Enabled = False

        ImgListFrom1.Enabled = False
        ImgListFrom2.Enabled = False
        ImgListFrom3.Enabled = False
        ImgListFrom4.Enabled = False

        ImgListTo1.Enabled = False
        ImgListTo2.Enabled = False
        ImgListTo3.Enabled = False
        ImgListTo4.Enabled = False


    End Sub
#End Region


    ''' <summary>
    ''' Attributes are added on every request, including postbacks, so each render carries the
    ''' handlers.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The handler calls GetItems with the source name 'FilterComboTableAjax' and false.
        ' Turning off autocomplete keeps the browser's own suggestions from competing with the
        ' script's list.
        TxtFrom1.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        ' hideListbox receives the literal control ID, which holds only while the rendered client
        ' ID equals the server ID.
        TxtFrom1.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom1')")
        TxtFrom1.Attributes.Add("autocomplete", "off")

        TxtTo1.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtTo1.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo1')")
        TxtTo1.Attributes.Add("autocomplete", "off")

        TxtFrom2.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtFrom2.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom2')")
        TxtFrom2.Attributes.Add("autocomplete", "off")

        TxtTo2.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtTo2.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo2')")
        TxtTo2.Attributes.Add("autocomplete", "off")

        TxtFrom3.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtFrom3.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom3')")
        TxtFrom3.Attributes.Add("autocomplete", "off")


        ' The remaining boxes repeat the same three attributes, and only the ID passed to
        ' hideListbox changes.
        TxtTo3.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtTo3.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo3')")
        TxtTo3.Attributes.Add("autocomplete", "off")


        TxtFrom4.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtFrom4.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom4')")
        TxtFrom4.Attributes.Add("autocomplete", "off")

        TxtTo4.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtTo4.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo4')")
        TxtTo4.Attributes.Add("autocomplete", "off")
    End Sub

End Class
