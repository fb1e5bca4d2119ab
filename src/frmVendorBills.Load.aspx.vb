' Serves the vendor bill page: Page_Load turns away a request whose session ID or vendor bill
' permission doesn't match, and Page_PreRender attaches client-side script to the controls on
' every request. On the first request, Page_Load runs fp_getUserSecurity_VB before any list or
' grid is filled. That function stores the read, update, add, delete, print and employee-control
' flags in Session, and later requests and PreRender read those flags instead of working them out
' again. The two pages share state through Session keys and through hidden fields that the browser
' sets when a list popup opens and checks when focus returns.
Imports Crystaldecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Controls for the unbilled time and expense panel and its message panel; WithEvents lets
    ''' handlers in this class bind to them with Handles clauses.
    ''' </summary>
    Protected WithEvents btnOkTE As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkOkTE As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents HiddenFieldUnbilledTE As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Panel8 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents grdFrmTE As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlfrmTE As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents HiddenField1 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenField2 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents LblMsgUnbilledTendEl As Global.System.Web.UI.WebControls.Label
    Protected WithEvents BtnOkPnlMsgOnbilled As Global.System.Web.UI.WebControls.Button
    Protected WithEvents BtnCancelPnlMsgOnbilled As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents PnlUnbilledTes As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Shadows Page.Profile with a typed view of Context.Profile; CType throws if the runtime
    ''' profile is not a DefaultProfile.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Typed access to the running application object; the cast fails if the application instance
    ''' is not the global_asax type.
    ''' </summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' The order of checks matters: the session and permission gates come first, because
    ''' Response.End stops the request before any data is loaded or script is registered.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Session("ID") is compared late-bound as a string, so a missing ID counts as empty and
        ' never matches a real SessionID, which also shows the expiry message.
        If Session("ID") <> Session.SessionID Then

            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>" & _
                "Session has been expired<br>" & _
                "Please login again.")
            ' Response.End aborts the thread, so nothing after this line runs for an expired
            ' session.
            Response.End()

        End If
        ' A missing key compares equal to False in this late-bound comparison, so a session
        ' without the flag is refused as well.
        If Session("MainSecurity_VendorBill") = False Then

            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>" & _
                "You don't have Web Suite permissions to access this page<br>" & _
                "Please contact your System Administrator.<br>" & _
                "Thank You!")
            Response.End()

        End If

        gp_AddGlobalClientVar(Me.Page)
        ' Security runs first on the initial request, because it can end the response before the
        ' lists and grid are filled; postbacks reuse the Session flags it stored.
        If Not Page.IsPostBack Then
            fp_getUserSecurity_VB(Session("gs_UserID"))
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))
            fp_FillList() ' Filling Terms,payee,customer in the dropdown
            fp_FillActExpItems() ' Filling Expense Item drop down
            fp_ClickNew() ' Setting Screen to New
            fp_fillGrid(String.Empty) ' Show nothing in the vendor bill grid
            fp_SetCustomLabels()
            FP_VBillIcon_OnClickedFromOthers() ' clicking on the icon from other screens
            gp_SetDDmonthDDdayLocation(ddMonth, ddday)
            gp_SetDDmonthDDdayLocation(ddDuemonth, ddDueDay)
        End If
        ' Returning false from onclick stops the user from toggling the checkbox in the browser,
        ' so only server code sets its state.
        chkdServiceOrExp.Attributes.Add("onclick", "javascript:return false;")
        ' Print availability comes from the Session flag set by fp_getUserSecurity_VB and is
        ' applied again on every request, postbacks included.
        lnkPrint.Enabled = Session("giVB_AllowPrint")
        cmdPrint.Enabled = Session("giVB_AllowPrint")
        Try
            ' Coming back from the filter page reapplies the filters once, then clears the flag so
            ' later postbacks don't repeat it; any exception in this block is swallowed.
            If Session("FromFilterPage") = True Then
                chkFilters_CheckedChanged(Nothing, Nothing)
                Session("FromFilterPage") = False
                If Session("Control_ID") <> "" Then
                    ' The JavaScript try/catch keeps a stored control ID that no longer exists
                    ' from raising a script error; the ID is cleared after one use.
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript>try{document.getElementById('" & _
                                            Session("Control_ID") & "').focus();}catch(e){}</script>")
                    Session("Control_ID") = ""
                End If
            End If

        Catch ex As Exception

        End Try
        ' This runs on every request, postbacks included, whenever a current vendor bill ID is
        ' held in Session.
        If Session("CurrentVbID") <> "" Then
            fp_SetPreviousMode()
        End If
    End Sub
    ''' <summary>
    ''' Each label uses the Session custom label when it is non-empty and the default otherwise,
    ''' e.g. VNDRCustonLabel "Supplier" gives "Supplier ID" and an empty one gives "Vendor ID"; IIf
    ''' evaluates both branches, so both are built either way.
    ''' </summary>
    Sub fp_SetCustomLabels()
        lblVendorID.Text = IIf(Session("VNDRCustonLabel") = "", "Vendor ID", (Session("VNDRCustonLabel") & " " & "ID"))
        Lblproject.Text = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID", (Session("gs_Project_CusLabels_0") & " " & "ID"))
        gridVendorBills.Columns(3).HeaderText = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID", (Session("gs_Project_CusLabels_0") & " " & "ID"))
        gridVendorBills.DataBind()
        ' FilterAct and FilterExp sit side by side, so with labels A and B the text reads "Filters
        ' (A) / (B)".
        FilterAct.Text = "Filters (" & Session("Activity_CustomLabel") & ") /"
        FilterExp.Text = " (" & Session("EC_CustomLabel") & ")"
        cmdDelete.ToolTip = "Delete " & Session("VNDRCustonLabel") & " Bill"
        lnkDelete.ToolTip = "Delete " & Session("VNDRCustonLabel") & " Bill"
        lblTitle.Text = Session("PurchaseOrder_CustomLabel") & " Without Bill"
        Label3.Text = "Unbilled " & Session("TECustomLabel") & " and " & Session("ELCustomLabel")
    End Sub

    ''' <summary>
    ''' Only the presence of the query-string key is tested; its value is not read here.
    ''' </summary>
    Private Sub FP_VBillIcon_OnClickedFromOthers()
        If Not IsNothing(Request.QueryString("VendorBillIDFrmOtherScreen")) Then
            fp_SetPreviousMode()
        End If
    End Sub
    ''' <summary>
    ''' Every flag starts as True, and is narrowed from the stored settings only when security is on
    ''' and the user is not SUPERVISOR.
    ''' </summary>
    Private Function fp_getUserSecurity_VB(ByVal UID As String) As Boolean
        Dim SS As String
        ' Seven entries, indexes 0 through 6; each defaults to 1 (allowed) before parsing.
        Dim FieldLevel(6) As Byte
        Dim DaFunc As Short
        Dim Length As Short

        Session("giVB_AllowRead") = True
        Session("giVB_AllowUpdate") = True
        Session("giVB_AllowAddNew") = True
        Session("giVB_AllowDelete") = True
        Session("giVB_AllowPrint") = True
        Session("giVB_SkipEmployeeControl") = True
        ' If a step throws while security is on, every flag is set to False and the page is refused.
        Try

            For Length = 0 To 6 ' NUmber of fields
                FieldLevel(Length) = "1"
            Next Length
            ' And does not short-circuit, so gs_UserID must be non-null even when security is off;
            ' a null there throws into the catch below, which refuses access only when security is
            ' on. The user comparison ignores case.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString().ToUpper <> "SUPERVISOR" Then

                SS = gf_GetSecuritySettings(46, UID, CType(Session("cnGlobal"), OleDbConnection), True)

                ' Each Replace pass fills only every other empty field in a run, because matches
                ' don't overlap: "0|||1" becomes "0|1||1" after one pass and "0|1|1|1" after the
                ' second. Empty fields are therefore read as 1.
                SS = SS.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' Drops the first and the last character, on the assumption that the string is
                ' wrapped in pipes: "|1|0|1|" becomes "1|0|1".
                If (Left(SS, 1) = "|") AndAlso SS.Length > 1 Then
                    SS = Mid(SS, 2, SS.Length - 2)
                End If

                ' Stepping by 2 reads single-digit values between single pipes: "1|0|1" yields
                ' indexes 0, 2 and 4, so FieldLevel(0..2) = 1, 0, 1. DaFunc starts at 0 and
                ' advances once per value.
                For Length = 0 To Len(Trim(SS)) - 1 Step 2 ' No. of feilds gathered from security

                    ' Presetting 1 means a character that CByte can't convert leaves that field
                    ' allowed; past index 6 both assignments throw and are swallowed, so extra
                    ' values are ignored.
                    Try : FieldLevel(DaFunc) = "1" : Catch : End Try

                    Try
                        FieldLevel(DaFunc) = CByte(SS.Substring(Length, 1))

                    Catch

                    End Try

                    DaFunc = DaFunc + 1
                Next Length

                ' Field 0 is read access; a 0 there refuses the page and ends the response.
                If FieldLevel(0) = 0 Then

                    Session("giVB_AllowRead") = False

                End If

                If Session("giVB_AllowRead") = False Then

                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write("<center><font face=Arial><b>" & _
                        "You don't have Web Suite permissions to access this page<br>" & _
                        "Please contact your System Administrator.<br>" & _
                        "Thank You!")
                    Response.End()

                End If

                ' Fields 1 to 4 map in order to update, add new, delete and print; only an
                ' explicit 0 clears a flag.
                If FieldLevel(1) = 0 Then Session("giVB_AllowUpdate") = False
                If FieldLevel(2) = 0 Then Session("giVB_AllowAddNew") = False
                If FieldLevel(3) = 0 Then Session("giVB_AllowDelete") = False
                If FieldLevel(4) = 0 Then Session("giVB_AllowPrint") = False
                ' With fewer than 5 paid users, employee control is always skipped; otherwise
                ' field 5 decides, and CBool(0) gives False.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giVB_SkipEmployeeControl") = True
                Else
                    Session("giVB_SkipEmployeeControl") = CBool(FieldLevel(5))
                End If
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ' With security off, a failure leaves the all-True defaults in place and the page
            ' continues.
            If Session("gb_SecurityOn") = True Then
                Session("giVB_AllowRead") = False
                Session("giVB_AllowUpdate") = False
                Session("giVB_AllowAddNew") = False
                Session("giVB_AllowDelete") = False
                Session("giVB_AllowPrint") = False
                Session("giVB_SkipEmployeeControl") = False
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write("<center><font face=Arial><b>" & _
                    "You don't have Web Suite permissions to access this page<br>" & _
                    "Please contact your System Administrator.<br>" & _
                    "Thank You!")
                Response.End()
            End If
        End Try
    End Function
    ''' <summary>
    ''' PreRender runs after postback event handlers, so chkFilters.Checked and the Session flags
    ''' used in these scripts reflect any changes those handlers made. Booleans are concatenated
    ''' into URLs as "True" or "False".
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        ' Each keystroke asks GetItems for matches under a lookup key; browser autocomplete is
        ' turned off so its own suggestions don't cover the lstMatch list box.
        txtVendorID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsVendor',true)")
        txtVendorID.Attributes.Add("autocomplete", "off")
        txtVendorID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtVendorID')")

        txtProj.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsProject',true)")
        txtProj.Attributes.Add("autocomplete", "off")
        txtProj.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProj')")

        txtActivity.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VBActivityExpense',true)")
        txtActivity.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActivity')")
        imgListVendorID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListVendorID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgListVendorID.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=txtVendorID&EmpMNGR=True&status=1&CRul=False&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');document.getElementById('HiddenField1').value=1;Nwnd.focus();return false;")


        imgListPro.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListPro.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgListPro.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProj&EmpMNGR=True&status=1&CRul=False&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giVB_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")

        ImgListActivity.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListActivity.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ImgListActivity.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=19&ReqObj=0&reqtextbxName=txtActivity&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giVB_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkActivity').value=1;")

        ' Keypress filtering runs before blur, and on blur the overflow check runs before
        ' calcAmount recomputes the amount from units and rate.
        txtUnits.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtUnits.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount();")
        txtrate.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount();")

        ' A false result from confirm cancels the delete postback; the warning notes that linked
        ' time and expense data is deleted with the bill.
        cmdDelete.Attributes.Add("onclick", "javascript: return confirm(' Are you sure you want to delete the existing Vendor Bill? All the Time and Expense data linked to this bill will also be deleted ');")
        lnkDelete.Attributes.Add("onclick", "javascript: return confirm(' Are you sure you want to delete the existing Vendor Bill? All the Time and Expense data linked to this bill will also be deleted ');")
        ' The OK buttons post back only when the client-side unbilled checks return true.
        cmdOk.Attributes.Add("onclick", "javascript:return chkUnbilledRI()")
        btnOkTE.Attributes.Add("onclick", "javascript:return chkUnbilledTE()")
        lnkOkTE.Attributes.Add("onclick", "javascript:return chkUnbilledTE()")
        txtVendorID.Attributes.Add("onfocus", "if(document.getElementById('HiddenField1').value==1){getElementById('HiddenField1').value=0;__doPostBack('txtVendorID','');}")
        txtBillNo.Attributes.Add("onfocus", "if(document.getElementById('HiddenField2').value==1){getElementById('HiddenField2').value=0;__doPostBack('txtBillNo','');}")
        imgBillNo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgBillNo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgBillNo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=21&ReqObj=0&reqtextbxName=txtBillNo&flts=" & "false','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');document.getElementById('HiddenField2').value=1;Nwnd.focus();return false;")
        HelpLink.Attributes.Add("href", "javascript:DisplayHelp('/accounting/vendor_bills.htm',false)")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/accounting/vendor_bills.htm',false)")
        btnHelpTE.Attributes.Add("onclick", "javascript:DisplayHelp('/unbilled_time_and_expense_details.htm',false);")
        lnkHelpTE.Attributes.Add("href", "javascript:DisplayHelp('/unbilled_time_and_expense_details.htm',false);")


        lnkPORecvHelp.Attributes.Add("href", "javascript:DisplayHelp('/accounting/purchase_order.htm',false)")
        cmdPORecvHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/accounting/purchase_order.htm',false)")
        txtActivity.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkActivity').value==1) __doPostBack('txtActivity','');")
        txtProj.Attributes.Add("onfocus", "if(document.getElementById('HiddencDoPostBackProject').value==1) __doPostBack('txtProj','');")
        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/CloseGlow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Close.gif')")
        cmdCancel.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/CancelGlow.gif')")
        cmdCancel.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Cancel.gif')")
        cmdNew.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/NewGlow.gif')")
        cmdNew.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/New.gif')")
        cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/SaveGlow.gif')")
        cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Save.gif')")
        ' Hovering Delete raises lnkDelete's z-index to 116, and mouseout puts it back to 16.
        cmdDelete.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/DeleteGlow.gif');document.getElementById('lnkDelete').style.zIndex=116;")
        cmdDelete.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Delete.gif');document.getElementById('lnkDelete').style.zIndex=16;")
        cmdSubmit.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/SubmitGlow.gif')")
        cmdSubmit.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Submit.gif')")
        cmdTD.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/TimeDetailsGlow.gif')")
        cmdTD.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/TimeDetails.gif')")
        cmdPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/PrintGlow.gif')")
        cmdPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Print.gif')")
        cmdHelp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/HelpGlow.gif')")
        cmdHelp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Help.gif')")
        cmdPORecvPrint.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/PrintGlow.gif')")
        cmdPORecvPrint.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Print.gif')")
        ' cmdOk and btnOkTE get only a mouseout image swap, with no mouseover.
        cmdOk.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Images/Buttons/Ok-New.gif')")
        cmdPORecvClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/CloseGlow.gif')")
        cmdPORecvClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Close.gif')")


        cmdPORecvHelp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../Images/Buttons/helpGlow.gif')")
        cmdPORecvHelp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Images/Buttons/help.gif')")
        btnPrintTE.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/PrintGlow.gif')")
        btnPrintTE.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Print.gif')")
        btnOkTE.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Images/Buttons/Ok-New.gif')")
        btnCloseTE.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/CloseGlow.gif')")
        btnCloseTE.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/Close.gif')")


        btnHelpTE.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../Images/Buttons/helpGlow.gif')")
        btnHelpTE.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Images/Buttons/help.gif')")


    End Sub

End Class
