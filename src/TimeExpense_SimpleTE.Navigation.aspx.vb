' Handles the postback events of a weekly time-entry grid page: the view-by choice, previous and
' next week, refresh, filters and leaving the page. Week moves and refresh first call fp_Save when
' the posted event argument is "Save", then call the week-shift or refresh routine.
' fp_FloodDateInGrid builds the seven day headers from the day, month and year dropdowns. Session
' state holds the view-by label, a browser double-postback flag, the focus ID and permission keys
' that are cleared on exit.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports WebSuite.mdlGProc
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''gridTESimple control.
    '''</summary>
    Protected WithEvents gridTESimple As Global.System.Web.UI.WebControls.GridView

#Region "Calendar"
    '''<summary>
    '''ddMonth control.
    '''</summary>
    Protected WithEvents ddMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddDay control.
    '''</summary>
    Protected WithEvents ddDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddYear control.
    '''</summary>
    Protected WithEvents ddYear As Global.System.Web.UI.WebControls.DropDownList

#End Region

    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        ' The filter text is cleared so text typed for one view-by mode is not carried into the
        ' other.
        txtEmpProj.Text = String.Empty
        ' Index 0 stores the employee custom label as ViewBy, and any other index stores the
        ' VNDRCustonLabel session value.
        If cmbViewBy.SelectedIndex = 0 Then
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        Else
            Session("ViewBy") = Session("VNDRCustonLabel")
        End If
    End Sub

    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        ' Saving comes before the week shift so the edits belong to the week they were typed in.
        If Request(postEventArgumentID) = "Save" Then
            Call fp_Save()
        End If
        Call fp_NextWeek()
    End Sub

    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click, cmdPrevious.Click
        If Request(postEventArgumentID) = "Save" Then
            Call fp_Save()
        End If
        Call fp_PreviousWeek()
    End Sub

    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click
        Response.Redirect("../FilterPageEmployee.aspx", True)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click, cmdRefresh.Click
        ' Browsers other than IE save on every "Save" postback and then always refresh.
        If Request.Browser.Browser.ToString().ToUpper() <> "IE" Then
            If Request(postEventArgumentID) = "Save" Then
                Call fp_Save()
            End If

            Call fp_Refresh()
        Else
            ' For IE, "Save" postbacks alternate. The first sees the flag unset, so it only
            ' refreshes and sets the flag. The next "Save" finds it True, clears it and saves. Any
            ' other non-empty argument does nothing.
            If Request(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True Then
                Session("STC_IEDoublePostBackProblem") = False
                Call fp_Save()
            ElseIf Request(postEventArgumentID) = "Save" Then
                Call fp_Refresh()
                Session("STC_IEDoublePostBackProblem") = True
            ElseIf Request(postEventArgumentID) = "" Then
                Call fp_Refresh()
            End If
        End If
    End Sub

    Private Sub fp_FloodDateInGrid()
        Dim lstartDateInvalid As String = ""
        Dim lstartDate As String
        Dim lsBetweenDateWhere As String
        Dim whichDate As Date
        Dim ctr As Short
        Dim weekCalculate As Date

        lstartDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

        ' lstartDateInvalid is passed in empty, and the headers below are filled only if it comes
        ' back non-empty.
        lsBetweenDateWhere = GetDateFilter("", CDate(lstartDate), False, lstartDateInvalid, "")


        ' Any exception, such as a failed conversion or too few columns, is swallowed and leaves
        ' the headers unchanged.
        Try
            If lstartDateInvalid <> "" Then


                ' The string is converted implicitly to Date and used as the first day of the
                ' shown week.
                whichDate = lstartDateInvalid

                ' Offsets 0 to 6 fill grid columns 3 to 9. Each header reads as the short day
                ' name, a line break, then the day of month. If whichDate is a Monday, offsets 5
                ' and 6 are the weekend and columns 8 and 9 turn red.
                For ctr = 0 To 6
                    weekCalculate = DateAdd(DateInterval.Day, ctr, whichDate)
                    gridTESimple.Columns(ctr + 3).HeaderText = Format(weekCalculate, "ddd") & "<BR>" & DateAdd(DateInterval.Day, ctr, whichDate).Day


                    If weekCalculate.DayOfWeek = DayOfWeek.Saturday Or weekCalculate.DayOfWeek = DayOfWeek.Sunday Then
                        gridTESimple.Columns(ctr + 3).HeaderStyle.ForeColor = Drawing.Color.Firebrick
                    Else
                        ' The color is reset so a column that was a weekend in an earlier week
                        ' does not stay red.
                        gridTESimple.Columns(ctr + 3).HeaderStyle.ForeColor = Nothing
                    End If

                Next ctr
            End If

        Catch ex As Exception

        End Try
    End Sub

    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        Call fp_Refresh()
    End Sub

    Protected Sub txtActivityID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Session("gs_STFocusID") = ""
    End Sub


    Private Sub fp_NavigateToHome()

        ' The permission keys are dropped only when none of the three other time-entry form flags
        ' is set, so any such form that is still open keeps them.
        If Session("IS_FRMTC2_LOADED") Is Nothing And Session("IS_FRMTC1_LOADED") Is Nothing And Session("IS_FRMTIMER_LOADED") Is Nothing Then
            'Treat Session Variables as private variables to each page.  If navigated away from page, reset seession variable.
            Session.Remove("giTEAllowUpdate")
            Session.Remove("giTEAllowDelete")
            Session.Remove("giTERUDNUrTEs")
            Session.Remove("giTEAccesTopEval")
            Session.Remove("giAllowPostTEs")
            Session.Remove("giAllowBN_NB")
            Session.Remove("giTEAllowPrint")
            Session.Remove("giTEAllowMemo")
            Session.Remove("giTEAllowAddNew")
            Session.Remove("gi_TEAllowPostedEdit")
            Session.Remove("gi_TEAllowBilledEdit")
            Session.Remove("gi_TEShowBill_CostRates")
            Session.Remove("gi_TEAllowDescriptionEdit")
            Session.Remove("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")
            Session.Remove("HideTaxFieldforTE")
            Session.Remove("gs_DefaultGENVAC")
            Session.Remove("gs_DefaultGENSICK")
            Session.Remove("gs_DefaultGENHOL")
            Session.Remove("gs_DefaultGENCOMP")
            Session.Remove("DATE_ENT_OLDER")
            Session.Remove("DATE_ENT_GREATER")
            Session.Remove("SHOW_START_STOP")
            Session.Remove("gi_allow_RUD_EmpMNGR")
            Session.Remove("gi_TEAllow_OT")
        End If

        ' These steps run every time: the focus ID is cleared and display settings are saved
        ' before the window is closed.
        Session.Remove("gs_STFocusID")
        Call fp_SaveDisplaySettings()

        Me.MaintainScrollPositionOnPostBack = False
        Session.Remove("IS_FRMST_LOADED")
        ' The script closes the top-level browser window instead of redirecting.
        Response.Write("<script language=Javascript>top.close();</script>")

    End Sub
End Class
