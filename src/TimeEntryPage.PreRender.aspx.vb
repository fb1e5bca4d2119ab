' Sets up the time entry form just before it renders, using session flags, the selected view mode
' and the current text box values, and handles a change of the activity code. The pre-render
' handler locks a non-supervisor's own ID into the person-side box when both restriction flags are
' off. It then builds the URL-encoded IDs that every list popup link receives and shows or hides
' the time and hours inputs. Because PreRender runs after postback events, it sees values those
' events just set, and it clears or reveals fields after a cancel or new action. The activity
' handler reads the activity's three Other columns through the shared session connection into
' txtOther1 to txtOther3.
Imports System.Data.OleDb
Partial Public Class TimeEntryPage
Inherits System.Web.UI.Page

    ''' <summary>
    ''' cmbViewBy decides which box holds which key: with index 0 or 2 txtEmpProj is the person side
    ''' and txtEmpProj2 the project, and with index 1 they swap.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim sCurrEmpID As String = String.Empty
        Dim sCurrProjectID As String = String.Empty
        'Look for User not a Supervisor and if the Employee or Project Controls are Disabled.
        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            ' The user's ID is forced only when both giTERUDNUrTEs and gi_TEAllow_RUD_EmpMNGR are
            ' off. The locked box is the person-side one for the current view, and the other box
            ' is made editable again in case an earlier view locked it.
            If Session("giTERUDNUrTEs") = False Then
                If Session("gi_TEAllow_RUD_EmpMNGR") <> True Then
                    If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                        Me.txtEmpProj.Text = Session("gs_UserID")
                        Me.txtEmpProj.ReadOnly = True
                        Me.txtEmpProj2.ReadOnly = False
                    Else
                        Me.txtEmpProj2.Text = Session("gs_UserID")
                        Me.txtEmpProj2.ReadOnly = True
                        Me.txtEmpProj.ReadOnly = False
                    End If
                End If
            End If
            ' The Nothing check comes first so the string comparison only runs once the key has
            ' been set.
            If Not Session("UseProjectCtrl") Is Nothing Then
                If Session("UseProjectCtrl") = "True" Then
                    ' The change handler is called directly with no event args, so it reruns on
                    ' every render for non-supervisors whenever this flag is "True", not only when
                    ' the text changed.
                    txtEmpProj_TextChanged(Me.txtEmpProj, Nothing)
                End If
            End If
        End If

        ' Reads the IDs after any forced value above, so the popup links carry what the boxes will
        ' show.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            sCurrEmpID = Me.txtEmpProj.Text
            sCurrProjectID = Me.txtEmpProj2.Text
        Else
            sCurrEmpID = Me.txtEmpProj2.Text
            sCurrProjectID = Me.txtEmpProj.Text
        End If
        ' The value is URL-encoded first so it is safe inside the query string, then
        ' JavaScript-encoded so it is safe inside the single-quoted string in the onclick
        ' attribute. For example "J SMITH&CO" becomes "J+SMITH%26CO", and the & no longer splits
        ' the query.
        sCurrEmpID = fp_ListUrlArg(sCurrEmpID)
        sCurrProjectID = fp_ListUrlArg(sCurrProjectID)

        ' Each view mode sets the two captions and the two popup links. ReqObj repeats the mode,
        ' txtBx and reqtextbxName tell the list page which box to fill, and flts passes the filter
        ' checkbox state. SkipEmployeeControl is added only to the links where it appears in the
        ' string.
        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc2&txtBx=1&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sCurrEmpID & "&CRul=True" & "&cPID=" & sCurrProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & Me.chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc2&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sCurrEmpID & "&CRul=True" & "&cPID=" & sCurrProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & Me.chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
            ' In project-first mode the second box accepts either an employee or a vendor, so its
            ' caption joins both custom labels with a slash.
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc2&txtBx=1&ReqObj=1&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sCurrEmpID & "&CRul=True" & "&cPID=" & sCurrProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & Me.chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc2&txtBx=2&ReqObj=1&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sCurrEmpID & "&CRul=True" & "&cPID=" & sCurrProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & Me.chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc2&txtBx=1&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sCurrEmpID & "&CRul=True" & "&cPID=" & sCurrProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & Me.chkFilters.Checked & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc2&txtBx=2&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sCurrEmpID & "&CRul=True" & "&cPID=" & sCurrProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & Me.chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")
        End If

        ' The activity list uses frm=tc1 and passes the raw view index as ReqObj. After opening
        ' the popup the script sets the hidden field HdnDoPostBkActLst to 1.
        lstActivity.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=3&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & sCurrEmpID & "&CRul=True" & "&cPID=" & sCurrProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtActivity&flts=" & Me.chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=580,scrollbars=1,resizable=0');document.getElementById('HdnDoPostBkActLst').value=1;")

        ' The start and stop time dropdowns and their two labels are shown or hidden together from
        ' one session flag.
        If Session("SHOW_START_STOP") = True Then
            ddStartTime.Visible = True
            ddStopTime.Visible = True
            Label1.Visible = True
            Label2.Visible = True
        Else
            ddStartTime.Visible = False
            ddStopTime.Visible = False
            Label1.Visible = False
            Label2.Visible = False
        End If

        'Show/Hide ADV/BASIC Hours
        If Session("ShowAHrs") = False Then
            ' Advanced hours input and its label follow ShowAHrs.
            txtaHours.Visible = False
            lblaHours.Visible = False
        Else
            txtaHours.Visible = True
            lblaHours.Visible = True
        End If

        ' Basic hours input and its label follow ShowBHrs.
        If Session("ShowBHrs") = False Then
            txtTEHours.Visible = False
            lblTEHours.Visible = False
        Else
            txtTEHours.Visible = True
            lblTEHours.Visible = True
        End If

        'Used to keep certain controls showing when a control is clicked
        If _RequestingControl Is Nothing = False Then
            ' The IDs are upper-cased, so matching ignores case. A visible ImgCover is handled as
            ' a cancel even when some other control posted back.
            If _RequestingControl.ID.ToString.ToUpper = "CMDCANCELALL" Or _RequestingControl.ID.ToString.ToUpper = "LNKCANCELALL" Or ImgCover.Visible = True Then
                'Canceling
                If cmbViewBy.SelectedIndex = 2 Then     'if viewbay ven/emp
                    txtProjectName.Text = String.Empty
                    txtEmpProj2.Text = String.Empty
                Else                                    'Emp/proj or proj/emp
                    txtEmpProj2.Text = String.Empty
                End If
                txtTEBillRate.Text = String.Empty
                txtTECostRate.Text = String.Empty
                txtTEDescription.Text = String.Empty
                txtTEMemo.Text = String.Empty
                txtTETax1.Text = String.Empty
                txtTETax2.Text = String.Empty
                txtTETax3.Text = String.Empty
                txtActivity.Text = String.Empty
            ElseIf _RequestingControl.ID.ToString.ToUpper = "CMDNEW" Or _RequestingControl.ID.ToString.ToUpper = "LNKNEW" Then
                ' After a new action the second day, month and year dropdowns are made visible.
                ddDay2.Visible = True
                ddMonth2.Visible = True
                ddYear2.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A null input gives an empty result, because JavaScriptStringEncode returns an empty string
    ''' for Nothing. The order matters: JavaScript-encoding first would leave raw characters such as
    ''' &amp; that break the query string.
    ''' </summary>
    Private Shared Function fp_ListUrlArg(ByVal sValue As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(sValue))
    End Function

    Protected Sub txtActivity_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivity.TextChanged
        Dim sqlTEReader As OleDbDataReader = Nothing
        Dim sqlTEComm As OleDbCommand = Nothing
        Dim sSql As String = String.Empty
        ' Called outside the Try, so any exception it throws leaves this handler before the query
        ' runs.
        fp_GetCustomLabelAndTypes_CustomFields()
        Try
            ' OleDb binds the ? placeholders by position, so the parameter name given below is
            ' ignored and only the order counts.
            sSql = "SELECT Activity.Other1,Activity.Other2,Activity.Other3 FROM Activity WHERE ActivityID = ?;"
            ' Uses the connection kept in session. ExecuteReader fails unless it is open, and that
            ' failure is swallowed by the empty Catch below.
            sqlTEComm = New OleDbCommand(sSql, Session("cnGlobal"))
            sqlTEComm.Parameters.AddWithValue("@ActivityID", txtActivity.Text)
            sqlTEReader = sqlTEComm.ExecuteReader

            If sqlTEReader.HasRows Then
                ' Each matching row overwrites the three boxes, so if several rows share an
                ' ActivityID the last row read wins.
                While sqlTEReader.Read
                    ' For "String" or an empty type the column is copied, and & "" turns a DBNull
                    ' into an empty string. For the other types CustomLabel is queried again, and
                    ' the value is kept only if that stored type matches. For example, session
                    ' "Date" with stored "Numeric" blanks the box. Any other session type leaves
                    ' the box unchanged.
                    Select Case Session("Other1TypeAct")
                        Case "String", ""
                            txtOther1.Text = sqlTEReader.Item("Other1") & ""
                        Case "Numeric"
                            ' IIf always evaluates both branches, so the column is read whatever
                            ' the comparison result.
                            txtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Activity Code' and cFieldName='Other1'", Session("cnGlobal")).ToString = "Numeric", sqlTEReader.Item("Other1") & "", "")
                        Case "Date"
                            txtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Activity Code' and cFieldName='Other1'", Session("cnGlobal")).ToString = "Date", sqlTEReader.Item("Other1") & "", "")
                        Case "Currency"
                            txtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Activity Code' and cFieldName='Other1'", Session("cnGlobal")).ToString = "Currency", sqlTEReader.Item("Other1") & "", "")
                    End Select

                    Select Case Session("Other2TypeAct")
                        Case "String", ""
                            txtOther2.Text = sqlTEReader.Item("Other2") & ""
                        Case "Numeric"
                            txtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Activity Code' and cFieldName='Other2'", Session("cnGlobal")).ToString = "Numeric", sqlTEReader.Item("Other2") & "", "")
                        Case "Date"
                            txtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Activity Code' and cFieldName='Other2'", Session("cnGlobal")).ToString = "Date", sqlTEReader.Item("Other2") & "", "")
                        Case "Currency"
                            txtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Activity Code' and cFieldName='Other2'", Session("cnGlobal")).ToString = "Currency", sqlTEReader.Item("Other2") & "", "")
                    End Select

                    Select Case Session("Other3TypeAct")
                        Case "String", ""
                            txtOther3.Text = sqlTEReader.Item("Other3") & ""
                        Case "Numeric"
                            txtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Activity Code' and cFieldName='Other3'", Session("cnGlobal")).ToString = "Numeric", sqlTEReader.Item("Other3") & "", "")
                        Case "Date"
                            txtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Activity Code' and cFieldName='Other3'", Session("cnGlobal")).ToString = "Date", sqlTEReader.Item("Other3") & "", "")
                        Case "Currency"
                            txtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Activity Code' and cFieldName='Other3'", Session("cnGlobal")).ToString = "Currency", sqlTEReader.Item("Other3") & "", "")
                    End Select
                End While
            End If
            ' Focus moves to the description box only on success, because an exception skips this
            ' line.
            Session("gs_TC1FocusID") = "txtTEDescription"
            ' The reader is closed and set to Nothing here so the Finally block does not close it
            ' a second time.
            sqlTEReader.Close() : sqlTEReader = Nothing
        Catch ex As Exception
        Finally
            ' This close only happens when an exception struck after the reader was opened and
            ' before the normal close.
            If sqlTEReader Is Nothing = False Then : sqlTEReader.Close() : sqlTEReader = Nothing : End If
            sqlTEComm = Nothing : sSql = Nothing
        End Try
    End Sub

End Class
