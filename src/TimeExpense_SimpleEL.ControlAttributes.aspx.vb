Partial Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>The buttons' client behaviour and the print window, as on the simple time card.</summary>
    Private Sub fp_ControlAttributes()
        ' The calendar starts hidden. Calendar1_VisibleMonthChanged shows it, and
        ' Calendar1_SelectionChanged hides it again after copying the date into the drop-downs.
        Calendar1.Style.Add("visibility", "hidden")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        For Each lo_Button As WebControl In New WebControl() {cmdClose, lnkClose, cmdNew, lnkNew, cmdSubmit, lnkSubmit, cmdRefresh, lnkRefresh, cmdNext, lnkNext, cmdPrevious, lnkPrevious}
            ' Each of these buttons runs BeforePostBack first. The browser cancels the postback
            ' when that script returns false.
            lo_Button.Attributes.Add("onclick", "javascript:return BeforePostBack(this)")
        Next
        ' The save buttons run DisableSave instead of BeforePostBack.
        cmdSave.Attributes.Add("onclick", "javascript:return DisableSave()")
        lnkSave.Attributes.Add("onclick", "javascript:return DisableSave()")
        lnkAttachFiles.Attributes.Add("href", "javascript:openFileAttachment(1)")
        lnkAttachFiles.Style("visibility") = "hidden"
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/time_and_expense/simple_expense_log.htm','false')")
        ' Print is wired only when the session flag is True. Otherwise both print controls are
        ' disabled.
        If Session("giELAllowPrint") = True Then
            lnkPrint.Attributes.Add("onclick", "javascript:return PrintELReport('SimpleEL')")
            cmdPrint.Attributes.Add("onclick", "javascript:return PrintELReport('SimpleEL')")
        Else
            lnkPrint.Enabled = False
            cmdPrint.Enabled = False
        End If
    End Sub

    ''' <summary>Adds an empty row to the grid, saving pending changes first when asked to.</summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click, cmdNew.Click
        ' The save runs before the row is added, so pending edits are stored before dtNew is bound
        ' again with one extra empty row.
        If Request(postEventArgumentID) = "Save" Then fp_Save()
        dtNew.Rows.Add(dtNew.NewRow())
        gridELSimple.DataSource = dtNew
        gridELSimple.DataBind()
    End Sub

    ''' <summary>
    ''' Marks the grid dirty when a cell changes, and locks the cells of posted or billed entries
    ''' the user may not edit.
    ''' </summary>
    Protected Sub gridELSimple_RowCreated(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles gridELSimple.RowCreated
        If e.Row.RowType <> DataControlRowType.DataRow Then Exit Sub
        ' DataItem is only set while the grid is data-bound. On other postbacks lo_Row is Nothing,
        ' so no day is locked.
        Dim lo_Row As System.Data.DataRowView = TryCast(e.Row.DataItem, System.Data.DataRowView)
        For Each ls_ID As String In New String() {"txtProjectID", "txtExpID", "txtELDescription"}
            CType(e.Row.FindControl(ls_ID), TextBox).Attributes.Add("onchange", "javascript:SimpleTEOnChange(this)")
        Next
        For li_Day As Integer = 0 To 6
            ' Appending "" turns a DBNull into an empty string. For example, ELPosted3 = "-1" with
            ' gi_ELAllowPostedEdit False locks day 3. So does any ELBilled3 value other than blank
            ' or "N" while billed edits are not allowed.
            Dim lb_Locked As Boolean = lo_Row IsNot Nothing AndAlso _
                ((lo_Row.Row("ELPosted" & li_Day) & "" = "-1" AndAlso Session("gi_ELAllowPostedEdit") = False) OrElse _
                 ((lo_Row.Row("ELBilled" & li_Day) & "").Trim() <> "" AndAlso (lo_Row.Row("ELBilled" & li_Day) & "") <> "N" AndAlso Session("gi_ELAllowBilledEdit") = False))
            ' Each day has an H box and an A box, which fill the two grid columns per day set up
            ' in fp_FloodDateInGrid.
            For Each ls_ID As String In New String() {"H", "A"}
                Dim lo_Box As TextBox = CType(e.Row.FindControl(ls_ID & li_Day), TextBox)
                lo_Box.ReadOnly = lb_Locked
                lo_Box.Attributes.Add("onchange", "javascript:SimpleTEOnChange(this)")
            Next
        Next
    End Sub
End Class
