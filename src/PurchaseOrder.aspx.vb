' Code for a purchase order page that loads the user's permissions into session flags, shows one
' order's detail lines with computed amounts and a total, and builds the activity/expense pick
' list. It also hands out the next unused PO number, fills the ship-to and payment term lists, and
' wires client-side script handlers. The permission flags must be set before fp_isAddNewMode and
' fp_FillActExpItems run, because those read giPurchaseOrder_AllowAddNew,
' giPurchaseOrder_AllowPrint and giPO_SkipEmployeeControl from the session. The caption of
' LnkBtnViewPO records the mode: "View Previous POs" while entering a new order and "Create New
' PO" while viewing one. fp_BindGrid reads that caption to choose which textbox supplies the PO
' number.
Imports System.Data.OleDb
Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Detail rows for the current order, filled by fp_BindGrid and cleared once the grid is bound;
    ''' as a page field it lasts only for one request.
    ''' </summary>
    Dim dtPoDet As DataTable
    ''' <summary>
    ''' OldPNum is the candidate number worked on by ff_getPONum, and POGuidID is the POID that
    ''' fp_BindGrid looks up by PO number.
    ''' </summary>
    Dim OldPNum, POGuidID As Object

#Region "Security"
    ''' <summary>
    ''' Every flag starts as allowed, so with security off or for SUPERVISOR all actions stay
    ''' enabled; otherwise each flag comes from one character of the stored permission string.
    ''' </summary>
    Private Function fp_getUserSecurity_PurchaseOrder(ByVal UID As String) As Boolean
        Dim i As Short
        Dim sPermissions As String
        Dim iS2 As Short
        Dim ia(7) As Byte
        Session("giPurchaseOrder_AllowRead") = True
        Session("giPurchaseOrder_AllowUpdate") = True
        Session("giPurchaseOrder_AllowAddNew") = True
        Session("giPurchaseOrder_AllowDelete") = True
        Session("giPurchaseOrder_AllowPrint") = True
        Session("giPurchaseOrder_AllowRI") = True
        Session("giPO_SkipEmployeeControl") = True
        Try
            'Set all entries of the array to '1'
            For i = 0 To 7
                ' Assigning the string "1" to a Byte element stores the number 1, so any slot the
                ' stored string does not supply counts as granted.
                ia(i) = "1"
            Next

            ' The Supervisor user is exempt from the permission string regardless of case, because
            ' the user ID is upper-cased before the comparison.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                sPermissions = GeneralProcedures.gf_GetSecuritySettings(44, _
                                UID, _
                                Session("cnGlobal"), True)

                ' An empty slot "||" becomes "|1|", meaning granted. The replace is repeated
                ' because a single pass over "|||" only yields "|1||", and the second pass turns
                ' that into "|1|1|".
                sPermissions = sPermissions.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                If Left(sPermissions, 1) = "|" Then
                    ' Mid starting at 2 with length minus 2 drops both the leading and the
                    ' trailing bar, for example "|1|0|1|" becomes "1|0|1".
                    sPermissions = Mid(sPermissions, 2, sPermissions.Length - 2)
                End If

                ' Flags sit at every other character, the even positions between bars. For "1|0|1"
                ' the loop reads i=0, 2 and 4, giving ia(0)=1, ia(1)=0 and ia(2)=1.
                For i = 0 To Len(Trim(sPermissions)) - 1 Step 2
                    Try
                        ' Once iS2 passes 7 these writes raise an index error, which is swallowed,
                        ' so flags past the eighth are ignored.
                        ia(iS2) = "1"
                    Catch
                    End Try
                    Try
                        ia(iS2) = sPermissions.Substring(i, 1)
                    Catch
                    End Try
                    iS2 = iS2 + 1
                Next

                ' Slot 0 is read access. Without it the response is cut off with a message before
                ' the page renders.
                If ia(0) = 0 Then Session("giPurchaseOrder_AllowRead") = False
                If Session("giPurchaseOrder_AllowRead") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write("<center><font face=Arial><b>You don't have Web Suite permissions to access this page<br>Please contact your System Administrator.<br>Thank You!")
                    Response.End()
                End If

                If ia(1) = 0 Then Session("giPurchaseOrder_AllowUpdate") = False
                If ia(2) = 0 Then Session("giPurchaseOrder_AllowAddNew") = False
                If ia(3) = 0 Then Session("giPurchaseOrder_AllowDelete") = False
                If ia(4) = 0 Then Session("giPurchaseOrder_AllowPrint") = False
                If ia(5) = 0 Then Session("giPurchaseOrder_AllowRI") = False

                'Skip Employee control Settings Postion 7
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    ' Below five paid users, employee control is always skipped whatever slot 6
                    ' says.
                    Session("giPO_SkipEmployeeControl") = True
                Else
                    Session("giPO_SkipEmployeeControl") = IIf(ia(6) = 0, False, True)
                End If

                If Session("giPurchaseOrder_AllowPrint") = False Then
                    cmdPrint.Enabled = False
                    lnkPrint.Enabled = False
                End If

            End If 'If Session("gb_SecurityOn") = True
        Catch ex As Exception
            ' When the security lookup or parsing fails with security on, every permission is
            ' withdrawn rather than left at its allowed default.
            If Session("gb_SecurityOn") = True Then
                Session("giPurchaseOrder_AllowRead") = False
                Session("giPurchaseOrder_AllowUpdate") = False
                Session("giPurchaseOrder_AllowAddNew") = False
                Session("giPurchaseOrder_AllowDelete") = False
                Session("giPurchaseOrder_AllowPrint") = False
                Session("giPurchaseOrder_AllowRI") = False
                Session("giPO_SkipEmployeeControl") = False
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
            End If
        End Try
    End Function 'fp_getUserSecurity_PurchaseOrder()

#End Region

#Region "Procedures/Functions..."
    Public Sub fp_BindGrid()
        Dim cmdStr As String

        ' While viewing an existing order (caption "Create New PO"), the number comes from the
        ' list textbox; otherwise it comes from the new-order number box. Quotes are doubled so
        ' the number fits inside the SQL literal.
        POGuidID = GeneralProcedures.gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & CStr(IIf(LnkBtnViewPO.Text = "Create New PO", Me.TxtBxAjxListPON.Text, Me.TxtPONOAjx.Text)).Replace("'", "''") & "'", Session("cnGlobal"))
        ' The default text uses the Jet GUID literal syntax {guid {...}}, and the SQL provider
        ' replaces it with a quoted braced string.
        cmdStr = "SELECT PurchaseOrderDetail.* " & _
                 "FROM (PurchaseOrderDetail) " & _
                 "WHERE POID={guid {" & POGuidID & "}};"


        If UCase(Session("gs_DataProvider")) = "SQL" Then
            cmdStr = "SELECT PurchaseOrderDetail.* FROM PurchaseOrderDetail WHERE POID='{" & POGuidID & "}';"
        End If

        Try
            dtPoDet = GeneralProcedures.gf_GetDataTable(Session("cnGlobal"), cmdStr, 0, 10, 5000, True)
            Dim [expr] As String = "Units*Rate"
            ' Amount is an expression column, so each row's value is computed by the DataTable as
            ' Units times Rate, for example 3 units at 12.5 gives 37.5.
            Dim FinalColumn As New DataColumn("Amount", Type.GetType("System.Double"), [expr])
            Try
                ' A failure to add the column is ignored, so the totalling below relies on an
                ' Amount column already being present.
                dtPoDet.Columns.Add(FinalColumn)
            Catch ex As Exception
            End Try

            ' The running total is kept in the session, then formatted as currency for the label.
            Session("TotAmtPO") = 0
            For i = 0 To dtPoDet.Rows.Count - 1
                Session("TotAmtPO") += dtPoDet.Rows(i).Item("Amount")
            Next

            Me.lblAmount.Text = Format(Session("TotAmtPO"), "C")


            Dim dvwResults As DataView = dtPoDet.DefaultView
            If Session("sortfield_PODetail") <> "" Then
                ' The stored sort field is applied ascending when toggle is True and descending
                ' otherwise.
                If toggle = True Then dvwResults.Sort = Session("sortfield_PODetail") & " ASC" Else dvwResults.Sort = Session("sortfield_PODetail") & " DESC"
            End If
            GridPODetail.DataSource = dvwResults
            GridPODetail.DataBind()
            ' The grid has already taken its rows at DataBind, so clearing the table afterwards
            ' does not empty the displayed grid.
            dtPoDet.Clear()


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds one combined list of activities and expenses, each row a single ID column shaped as
    ''' "code |. description |. Service or Expense |. cost". The result is kept in the session as
    ''' ActivityExpenseTableAjx.
    ''' </summary>
    Private Sub fp_FillActExpItems()
        Dim dt As DataTable
        Dim sFilters As String
        dt = New DataTable
        Dim sSql As String

        If UCase(Session("gs_DataProvider")) = "JET" Then
            ' Jet joins strings with & and uses iif/isnull, while the SQL branch uses +, ISNULL
            ' and CONVERT. Both turn a missing cost into 0, so activity A1 "Design" with no rate
            ' becomes "A1 |. Design |. Service |. 0".
            sSql = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & 'Service'  & ' |. ' & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) as ID FROM Activity "
        Else
            sSql = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + 'Service' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) as ID FROM Activity  "
        End If

        ' Users under employee control see only activities assigned to them in EmployeeControl
        ' with ControlType 2.
        If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            sSql = sSql & " INNER JOIN EmployeeControl ON Activity.ActivityID= EmployeeControl.ControlID "
            sSql = sSql & " WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=2) "
            sSql = sSql & "AND (Activity.IsInActive<>-1)"
        Else
            sSql = sSql & "WHERE (Activity.IsInActive<>-1) "
        End If

        sFilters = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))
        If chkFilters.Checked = True Then
            If sFilters <> "" Then
                ' The filter setting is placed inside IN (...) exactly as stored, so it has to
                ' already be a valid SQL value list; it applies only while chkFilters is checked.
                sSql = sSql & " AND Activity.ActivityID IN (" & sFilters & ") "
            End If
        End If

        ' UNION merges the two halves into the single ID column, so both halves must keep the same
        ' column layout.
        sSql = sSql & " UNION "
        If UCase(Session("gs_DataProvider")) = "JET" Then
            sSql = sSql & "SELECT Expense.ExpID & ' |. ' & Expense.ExpDescription & ' |. ' & 'Expense' & ' |. ' & iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS ID  FROM Expense "
        Else
            sSql = sSql & "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + 'Expense' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS ID  FROM Expense "
        End If

        If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            sSql = sSql & " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
            ' Expenses use the same employee restriction, but with ControlType 3.
            sSql = sSql & " WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3) "
            sSql = sSql & "AND  (Expense.IsInActive<>-1) "
        Else
            sSql = sSql & "WHERE (Expense.IsInActive<>-1)"
        End If

        sFilters = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))
        If chkFilters.Checked = True Then
            If sFilters <> "" Then
                sSql = sSql & " AND Expense.ExpID IN (" & sFilters & ") "
            End If
        End If

        dt = GeneralProcedures.gf_GetDataTable(Session("CnGlobal"), sSql, 1, 50, 1000, True)
        Session("ActivityExpenseTableAjx") = dt

    End Sub

    ''' <summary>
    ''' Switches the page into new-order entry, clears the detail mode flag, resets the form,
    ''' assigns the next free PO number, then refreshes the details panel.
    ''' </summary>
    Public Sub fp_NewMode()
        ChkIsActive.Attributes.Remove("onclick")
        Session("PODETAILMODE") = "" 'Comming from check box
        fp_isAddNewMode("E")
        TxtPONOAjx.Text = ff_getPONum()
        FP_SET_DETAILSPANEL()

    End Sub

    ''' <summary>
    ''' "E" resets everything for a new order and sets the buttons from the session permissions; "D"
    ''' switches to viewing and clears only the detail entry fields. Any other value changes
    ''' nothing.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)
        Select Case sAction
            Case "E"

                'Cost Code Logic 7958
                chkValidation = 0
                lblAmount.Text = "0.0"
                'end Cost Code Logic 7958


                TxtAjxVendor.Focus()

                ' This caption is what fp_BindGrid checks to choose the PO number source.
                LnkBtnViewPO.Text = "View Previous POs"

                lnkAttachFiles.Visible = False
                TxtAjxVendor.ReadOnly = False
                TxtAjxVendor.Text = ""
                txtShipToAjx.Text = ""
                txtShipAddress.Text = ""
                cmbPaymenterm.SelectedIndex = 0
                cmbShipTo.SelectedIndex = 0
                ' The date drop-downs default to today, so their value lists have to contain the
                ' current day, month and year.
                cmbDay.SelectedValue = Today.Day
                cmbMonth.SelectedValue = Today.Month
                cmbYear.SelectedValue = Today.Year
                TxtMemmo.Text = ""
                ChkIsActive.Checked = True

                CmdClone.Enabled = False
                LnkClone.Enabled = False

                GridPODetail.DataSource = ""
                GridPODetail.DataBind()
                TxtPONOAjx.Visible = True

                txtProjectIDajxForPoDet.Text = ""
                txtItemIDajxForPoDet.Text = ""
                chkdServiceOrExp.Checked = False
                TxtDescription.Text = ""
                txtItemIDajxForPoDet.Text = ""
                txtUnits.Text = "1"
                txtrate.Text = "0"
                ChkIsActive.Enabled = True
                cmdSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
                LnkSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
                cmdUpdate.Enabled = False : lnkUpdate.Enabled = False
                cmdCancel.Enabled = False : lnkCancel.Enabled = False
                cmdDelete.Enabled = False : lnkDelete.Enabled = False
                cmdPrint.Enabled = Session("giPurchaseOrder_AllowPrint")
                lnkPrint.Enabled = Session("giPurchaseOrder_AllowPrint")
            Case "D"
                LnkBtnViewPO.Text = "Create New PO"
                lnkAttachFiles.Visible = True
                TxtPONOAjx.Visible = False

                txtProjectIDajxForPoDet.Text = ""
                txtItemIDajxForPoDet.Text = ""
                chkdServiceOrExp.Checked = False
                TxtDescription.Text = ""
                txtItemIDajxForPoDet.Text = ""
                txtUnits.Text = "1"
                txtrate.Text = "0"

        End Select
    End Sub

    ''' <summary>
    ''' Starts after the stored LASTPONUM and steps upward until a number not used by any
    ''' PurchaseOrder row is found. For example, if the setting is 1005 and 1006 exists, the result
    ''' is 1007.
    ''' </summary>
    Private Function ff_getPONum() As String

        OldPNum = GeneralProcedures.gf_GetSettings(Session("cnGlobal"), "LASTPONUM", " ", False, "")

        If Trim(CStr(OldPNum)) = "" Then
            ' With no stored value, 1000 is saved as the last number and the first candidate
            ' becomes 1001; otherwise the setting is not written here.
            OldPNum = 1000
            GeneralProcedures.gf_WriteSettings(Session("cnGlobal"), "LASTPONUM", OldPNum, False, "")
            OldPNum += 1
        Else
            ' CInt raises an error if the stored setting is not numeric.
            OldPNum = ( _
             CInt(OldPNum) + 1)
        End If

        Dim anotherSQl As String
        Dim ReturnQueryScalar As Object
        Do
            anotherSQl = "Select Count(*) from PurchaseOrder where PONumber='" & OldPNum.ToString() & "'"
            ReturnQueryScalar = GeneralProcedures.gf_ExecuteQueryScalar(anotherSQl, Session("cnGlobal"))
            ' A blank or zero count means the number is unused, which ends the search.
            If ReturnQueryScalar.ToString() = "" Or ReturnQueryScalar.ToString() = "0" Then
                Exit Do
            Else
                OldPNum = ( _
             CInt(OldPNum) + 1)

            End If
        Loop

        Return OldPNum

    End Function

    ''' <summary>
    ''' The ship-to list has four fixed choices with values 0 to 3, whose captions come from session
    ''' custom labels; value 3 is the custom address.
    ''' </summary>
    Private Sub fp_fillCombos()
        Dim TRetVal(3) As String
        Dim dtShopEntity As New DataTable

        dtShopEntity.Columns.Add("ShipTo", Type.GetType("System.String"))
        dtShopEntity.Columns.Add("Val", Type.GetType("System.Int16"))
        Dim dr As DataRow
        dr = dtShopEntity.NewRow
        dr("Val") = 0
        dr("ShipTo") = Session("Client_CustomLabel") & " Address"
        dtShopEntity.Rows.Add(dr)

        dr = dtShopEntity.NewRow
        dr("Val") = 1
        dr("ShipTo") = Session("ClientCon_CustomLabel") & " Address"
        dtShopEntity.Rows.Add(dr)

        dr = dtShopEntity.NewRow
        dr("Val") = 2
        dr("ShipTo") = Session("gs_Project_CusLabels_0") & " Address"
        dtShopEntity.Rows.Add(dr)

        dr = dtShopEntity.NewRow
        dr("Val") = 3
        dr("ShipTo") = "Custom Address"
        dtShopEntity.Rows.Add(dr)

        cmbShipTo.DataValueField = "Val"
        cmbShipTo.DataSource = dtShopEntity
        cmbShipTo.DataBind()


    End Sub

    Public Sub fp_attribs()
        imgListVendorID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListVendorID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        'Attribs for Detail Panel
        txtUnits.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        ' NumericOnly limits keystrokes to numbers. On blur, CheckOverFlow runs before calcAmount
        ' recomputes the line amount, and the rate box passes its own name to calcAmount.
        txtrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtUnits.Attributes.Add("onblur", "javascript:CheckOverFlow(this);calcAmount();")
        txtrate.Attributes.Add("onblur", "javascript:CheckOverFlow(this);calcAmount('txtrate');")
        txtrate.Attributes.Add("onkeydown", "javascript:catchTab(event)")

        'Clone attribs
        CmdClone.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/cloneglow.gif')")
        CmdClone.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/clone.gif')")

        ImgListPONOS.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListPONOS.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' Opens the list window aimed at TxtBxAjxListPON and sets HiddnDoPostBkPONO to 1, which
        ' marks that the picked PO number should trigger a postback.
        ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=720,height=580,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")

    End Sub

    ''' <summary>
    ''' Returns False if loading the terms fails, and True otherwise.
    ''' </summary>
    Public Function funFillTerms() As Boolean 'Fill term info
        Dim bretval As Boolean = True
        Dim sSql As String
        Dim daTerms As OleDbDataAdapter
        Dim dt As New DataTable
        Dim dr As DataRow

        Try
            sSql = "SELECT TermID, Name, GraceDays FROM TermsTable;"

            ' The adapter reads through the session's open connection.
            daTerms = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))

            If Not dt Is Nothing Then dt.Rows.Clear()
            daTerms.Fill(dt)

            dr = dt.NewRow
            dr("TermID") = Guid.NewGuid

            With cmbPaymenterm
                .DataTextField = "Name"
                .DataValueField = "TermID"
                .DataSource = Nothing
                .DataSource = dt
                .DataBind()
                .Enabled = True
            End With

            ' A blank first item leaves no term selected by default; fp_isAddNewMode selects index
            ' 0 to get that blank entry.
            Me.cmbPaymenterm.Items.Insert(0, "")

        Catch ex As Exception
            bretval = False
        Finally
            daTerms.Dispose()
        End Try

        Return bretval
    End Function

#End Region

End Class
