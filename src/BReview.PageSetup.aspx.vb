' Sets up the bill review page and keeps each user's display filters between visits. Captions and
' the view-by list are built from session custom labels, and controls are enabled, made read-only,
' hidden or sized according to session permission flags. The filters are stored as one
' comma-separated string: fp_SaveDisplaySettings writes it and fp_GetLastUserInfo reads it back by
' the same positions. Leaving for home clears the bill-review session entries, resets the per-user
' array behind JI_ModifiedBill, saves the filters and then has the browser run LogoutNavigator.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports System.Drawing.Printing
Imports Jayrock

Partial Class BReview
    Inherits System.Web.UI.Page

    'Defined

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
#Region " MISC Routines"
    ''' <summary>
    ''' With On Error Resume Next, any step that fails is skipped and the remaining resets, the
    ''' settings save and the script registration still run.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next

        Session("BR_SelectedBillNo") = Nothing
        Session("BR_TEDProjectID") = Nothing
        Session("BR_TEDProjectName") = Nothing
        Session("BR_TEDClientID") = Nothing

        Session("dtBR") = Nothing

        Session("BR_BSDInclExtra") = Nothing
        Session("BR_BSDInclExp") = Nothing
        Session("BR_BillSchedProjects") = Nothing
        Session("BR_BSRetainer") = Nothing
        Session("BR_BillSchedAmount") = Nothing
        Session("BR_BSDCounterReal") = Nothing
        Session("BR_BSDNotes") = Nothing

        Session("BR_ENTRIES_UPDATED") = ""

        ' isJI is stored as False rather than cleared, so later reads get a Boolean instead of
        ' Nothing.
        Session("isJI") = False

        ' Resets this user's array to 101 by 10 empty slots.
        ReDim JI_ModifiedBill(100, 9)

        fp_ChangeLtoN()

        ' The filters are saved after the session resets, so the user's current view-by, range and
        ' date choices persist even though the bill context is gone.
        fp_SaveDisplaySettings()

        Me.MaintainScrollPositionOnPostBack = False
        ' ASP.NET emits only one client script block per type and key in a request, so calling
        ' this twice in one postback still runs LogoutNavigator once.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(BReview), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Private Sub fp_ToggleLabels()

        ' Cases 0 to 7 follow the order in which fp_FillViewByCombo adds items; an index of -1
        ' matches no case and leaves lblFrom unchanged.
        Select Case cmbViewBy.SelectedIndex
            Case 0
                lblFrom.Text = Session("Client_CustomLabel").ToString & " From:"
            Case 1
                lblFrom.Text = Session("gs_Project_CusLabels_0").ToString & " From:"
            Case 2
                lblFrom.Text = Session("gs_Project_CusLabels_0").ToString & " Mgr From:"
            Case 3
                lblFrom.Text = Session("Client_CustomLabel").ToString & " Group From:"
            Case 4
                lblFrom.Text = Session("gs_Project_CusLabels_0").ToString & " Group From:"
            Case 5
                lblFrom.Text = Session("gs_Project_CusLabels_0").ToString & " Mgr Group From:"
            Case 6
                lblFrom.Text = Session("Client_CustomLabel").ToString & " Manager From:"
            Case 7
                lblFrom.Text = "Contract Type From:"
        End Select

        ' The filter link shows only for indices 0 to 2; for example, index 4 (project group)
        ' gives 4 >= 3, so the link is hidden.
        lnkFilters.Visible = Not (cmbViewBy.SelectedIndex >= 3)

    End Sub
    Private Sub fp_ImplementCustomLabels()
        ' Columns are addressed by position, so reordering gridBR's columns moves these headers
        ' onto other columns.
        gridBR.Columns(4).HeaderText = Session("gs_Project_CusLabels_0").ToString + " ID"
        gridBR.Columns(5).HeaderText = Session("Client_CustomLabel").ToString + " ID"

        Label4.Text = Session("gs_Project_CusLabels_0").ToString + " Retainer Available:"

        Label4.Text = Session("Client_CustomLabel").ToString + " Retainer Available:"

        gridBR.DataBind()
    End Sub
    Private Sub fp_ImplementSecurity()
        ' Under Option Strict Off a missing session key compares equal to False, so security is
        ' treated as off and every control keeps its current state.
        If Session("gb_SecurityOn") = False Then
        Else
            txtMemo.ReadOnly = Not Session("UpdateMemo_BR")

            ' And is not short-circuit here; both flags are read, and processing is enabled only
            ' when both convert to True.
            cmdProcess.Enabled = Session("AllowToBill_BR") And Session("AllowPrintProc_BR")
            lnkProcess.Enabled = cmdProcess.Enabled

            cmdTD.Enabled = Session("ViewTD_BR")
            lnkTD.Enabled = Session("ViewTD_BR")

            cmdExpDetails.Enabled = Session("ViewExpDetails_BR")
            lnkExpDetails.Enabled = Session("ViewExpDetails_BR")


            cmdPrint.Enabled = Session("AllowPrint_BR")
            lnkPrint.Enabled = Session("AllowPrint_BR")

            txtRetainer.ReadOnly = Not Session("ApplyRetainer_BR")
            txtDiscount.ReadOnly = Not Session("ApplyDiscount_BR")

            cmdDraft.Enabled = Session("AllowCreateDraftInv_BR")
            lnkDraft.Enabled = Session("AllowCreateDraftInv_BR")

            ' A user who may not bill other managers' work is fixed to view-by index 2 (project
            ' manager), and the from/to lists are refilled for that view.
            If Session("AllowBillOtherMgrs_BR") = False Then
                cmbViewBy.SelectedIndex = 2
                cmbViewBy.Enabled = False
                fp_FillFromToCombos()
            End If

            ' This block runs after the retainer and discount flags above, so a missing update
            ' right makes those boxes read-only whatever those flags allowed.
            If Session("AllowUpdate_BR") = False Then
                txtInvNo.ReadOnly = True
                txtRetainer.ReadOnly = True
                txtDiscount.ReadOnly = True
                txtMST.ReadOnly = True
                txtMET.ReadOnly = True
                txtNetBill.ReadOnly = True
                txtPerComplete.ReadOnly = True
                ddInvMonth.Enabled = False
                ddInvDay.Enabled = False
                ddInvYear.Enabled = False
                lnkInvPrevDay.Enabled = False
                lnkInvToday.Enabled = False
                lnkInvNextDay.Enabled = False

                txtFixedFee.ReadOnly = True
                Img2.Disabled = True

                chkAutoApplyRetainer.Enabled = False

                ' Removing href leaves the link text on the page but gives it nothing to navigate
                ' to.
                LnkFinalPayment.Attributes.Remove("href")
            End If
        End If
    End Sub

    ''' <summary>
    ''' CSS visibility hidden keeps these boxes in the layout and in the form, so their values still
    ''' post back while the user cannot see them.
    ''' </summary>
    Private Sub fp_HideFields()
        txtActualServiceAmt.Style("visibility") = "hidden"
        txtMainExpenseTax.Style("visibility") = "hidden"
        txtMainServiceTax.Style("visibility") = "hidden"

        txtContractAmount.Style("visibility") = "hidden"
        txtServiceAmtBilledtoDate.Style("visibility") = "hidden"
        txtClientRetApplied.Style("visibility") = "hidden"
        txtWUD.Style("visibility") = "hidden"

        txtServiceTaxAmt.Style("visibility") = "hidden"
        txtExpTaxAmt.Style("visibility") = "hidden"

        txtExpenseAmountBilledToDate.Style("visibility") = "hidden"
        txtExpenseTaxAmountBilledToDate.Style("visibility") = "hidden"
        txtServiceTaxAmtBilledtoDate.Style("visibility") = "hidden"
        txtExpensePartOfContract.Style("visibility") = "hidden"

        txtExtraTaxAmount.Style("visibility") = "hidden"
        txtExtraTaxAmountBilledToDate.Style("visibility") = "hidden"
        txtExtraExpAmount.Style("visibility") = "hidden"
        txtExtraExpAmountBilledToDate.Style("visibility") = "hidden"
        txtExtraExpTaxAmount.Style("visibility") = "hidden"
        txtExtraExpTaxAmtBilledToDate.Style("visibility") = "hidden"

        txtProjectContractType.Style("visibility") = "hidden"
        txtProjectFixedFee.Style("visibility") = "hidden"

        txtMETExcludeItemTax.Style("visibility") = "hidden"
        txtMSTExcludeItemTax.Style("visibility") = "hidden"

    End Sub
    Private Sub fp_SetControlSizes()

        cmbViewBy.Style.Add("width", "120px")

        cmbFrom.Style.Add("width", "185px")
        ToRangeCombo.Style.Add("width", "185px")

        txtminBillAmt.Style.Add("width", "56px")

        txtInvNo.Style.Add("width", "88px")

        txtDiscount.Style.Add("width", "80px")
        txtRetainer.Style.Add("width", "80px")
        txtMST.Style.Add("width", "80px")
        txtMET.Style.Add("width", "80px")
        txtNetBill.Style.Add("width", "96px")

        lblInvNum.Style.Add("width", "72px")

        txtServiceAmt.Style.Add("width", "80px")
        txtRetAvail.Style.Add("width", "80px")

        txtExpAmt.Style.Add("width", "72px")
        txtClientRetAvail.Style.Add("width", "80px")

        txtContractAmt.Style.Add("width", "80px")
        txtPerComplete.Style.Add("width", "78px")

        txtMemo.Style.Add("width", "272px")
        txtMemo.Style.Add("height", "52px")
    End Sub
    ''' <summary>
    ''' Restores the filters from the string fp_SaveDisplaySettings writes: position 0 is view-by, 1
    ''' and 2 are the from/to combos, 3 to 8 are the from and to day, month and year, 9 is the
    ''' minimum amount, 10 is rows, 11 is the filter checkbox, and 12 and 13 are the from/to text.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Dim lst_UserID As String

        ' A string with four to thirteen parts passes the check below; reading an index past its
        ' end raises an error, that line is skipped and the next one runs.
        On Error Resume Next

        lst_UserID = CStr(UCase(Session("gs_UserID")))

        Dim lstr_Settings As String

        lstr_Settings = gf_GetSettings(Session("cnGlobal"), "BR_DisplaySettings", "0", True, lst_UserID)

        Dim larr_list As String()

        larr_list = Split(lstr_Settings, ",")

        If UBound(larr_list) > 2 Then
            ' View-by and the filter flag are restored before fp_FillFromToCombos, and the combo
            ' indices only after it, so the saved indices land on the lists built for that view.
            cmbViewBy.SelectedIndex = larr_list(0)

            chkFilters.Checked = larr_list(11)

            fp_FillFromToCombos()

            cmbFrom.SelectedIndex = larr_list(1)
            ToRangeCombo.SelectedIndex = larr_list(2)

            ' Dates are restored by list index, not by value, so a saved year index picks whatever
            ' year now sits at that position.
            ddFromDay.SelectedIndex = larr_list(3)
            ddFromMonth.SelectedIndex = larr_list(4)
            ddFromYear.SelectedIndex = larr_list(5)


            ddToDay.SelectedIndex = larr_list(6)
            ddToMonth.SelectedIndex = larr_list(7)
            ddToYear.SelectedIndex = larr_list(8)

            txtminBillAmt.Text = larr_list(9)
            ddRows.SelectedIndex = larr_list(10)

            txtFrom.Text = larr_list(12)
            txtTo.Text = larr_list(13)
        Else
            ' With no usable saved string, both ends of the date range default to today, selected
            ' by value.
            ddFromMonth.SelectedValue = Month(Now())
            ddFromDay.SelectedValue = Day(Now())
            ddFromYear.SelectedValue = Year(Now())

            ddToMonth.SelectedValue = Month(Now())
            ddToDay.SelectedValue = Day(Now())
            ddToYear.SelectedValue = Year(Now())

            txtminBillAmt.Text = "0"

            ddRows.SelectedIndex = 0

            ' Option Strict Off converts 0 to False here.
            chkFilters.Checked = 0

            fp_FillFromToCombos()
        End If
    End Sub
    Private Sub fp_SaveDisplaySettings()
        Dim lst_UserID As String
        ' The user ID is uppercased here and on the read side, so the stored settings match
        ' however the ID was typed.
        lst_UserID = CStr(Session("gs_UserID").ToUpper)

        Dim lstr_Settings As String

        lstr_Settings = cmbViewBy.SelectedIndex
        lstr_Settings = lstr_Settings & "," & cmbFrom.SelectedIndex
        lstr_Settings = lstr_Settings & "," & ToRangeCombo.SelectedIndex
        lstr_Settings = lstr_Settings & "," & ddFromDay.SelectedIndex
        lstr_Settings = lstr_Settings & "," & ddFromMonth.SelectedIndex
        lstr_Settings = lstr_Settings & "," & ddFromYear.SelectedIndex
        lstr_Settings = lstr_Settings & "," & ddToDay.SelectedIndex
        lstr_Settings = lstr_Settings & "," & ddToMonth.SelectedIndex
        lstr_Settings = lstr_Settings & "," & ddToYear.SelectedIndex
        ' Text values are written as typed; a comma in the minimum amount, from or to text adds a
        ' field and shifts every later position when read back.
        lstr_Settings = lstr_Settings & "," & txtminBillAmt.Text
        lstr_Settings = lstr_Settings & "," & ddRows.SelectedIndex
        ' CInt(True) is -1 in Visual Basic, so a checked box is stored as -1 and an unchecked one
        ' as 0; both convert back to Boolean on read.
        lstr_Settings = lstr_Settings & "," & CInt(chkFilters.Checked)
        lstr_Settings = lstr_Settings & "," & txtFrom.Text
        lstr_Settings = lstr_Settings & "," & txtTo.Text

        gf_WriteSettings(Session("cnGlobal"), "BR_DisplaySettings", lstr_Settings, True, lst_UserID)

    End Sub
    ''' <summary>
    ''' The order of these items fixes the indices used by fp_ToggleLabels, by the index-2 lock in
    ''' fp_ImplementSecurity and in saved settings, so inserting or reordering items changes what
    ''' every stored view-by index means.
    ''' </summary>
    Private Sub fp_FillViewByCombo()
        'Load view by combobox.
        cmbViewBy.Items.Clear()
        cmbViewBy.Items.Add(Session("Client_CustomLabel").ToString)
        cmbViewBy.Items.Add(Session("gs_Project_CusLabels_0").ToString)
        cmbViewBy.Items.Add(Session("gs_Project_CusLabels_0").ToString & " Manager")
        cmbViewBy.Items.Add(Session("Client_CustomLabel").ToString & " Group")
        cmbViewBy.Items.Add(Session("gs_Project_CusLabels_0").ToString & " Group")
        cmbViewBy.Items.Add(Session("gs_Project_CusLabels_0").ToString & " Manager Group")
        cmbViewBy.Items.Add(Session("Client_CustomLabel").ToString & " Manager")
        cmbViewBy.Items.Add("Contract Type")
    End Sub
#End Region

#Region "Variable Declaration"
    ''' <summary>
    ''' The user's own array, kept in the session from one request to the next and started with
    ''' 101 by 10 empty slots.
    ''' </summary>
    Private Shared Property JI_ModifiedBill As Object(,)
        Get
            ' The property is Shared, but its data lives in the current session, so each user has
            ' their own array; it exists only while a request with session state is running. The
            ' array is created with upper bounds 100 and 9 the first time it is read.
            If HttpContext.Current.Session("BR_JIModifiedBill") Is Nothing Then HttpContext.Current.Session("BR_JIModifiedBill") = New Object(100, 9) {}
            Return DirectCast(HttpContext.Current.Session("BR_JIModifiedBill"), Object(,))
        End Get
        Set(ByVal value As Object(,))
            ' ReDim on this property in fp_NavigateToHome goes through this setter and replaces
            ' the stored array with a fresh 101 by 10 one.
            HttpContext.Current.Session("BR_JIModifiedBill") = value
        End Set
    End Property
#End Region
End Class
