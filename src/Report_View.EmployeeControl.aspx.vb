' Restricts a Crystal report to the projects, activities and expenses assigned to the session
' user, and closes report pages. gp_CheckEmployeeControl reads the security flags, the paid-user
' count and the ReportList row to decide whether to filter. If so,
' gp_ImplementEmployeeControl_Reports loads the user's allowed IDs into a three-table DataSet,
' appends IN clauses to the record selection formula, and hands both to gp_SetParameters_RASAPI.
' That method creates and fills the matching parameters through the report's client document. All
' queries use the session connection "cnGlobal", and the report objects are kept in session
' between requests.
#Region " Imports "

Imports System.Data.OleDb

#End Region

Partial Public Class Report_View
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'The Web Form Designer requires the following declaration.


#End Region

#Region " Variable Declarations / Properties "

#End Region

#Region " Page Vents "

    ''' <summary>
    ''' Uses the crReportDocument field when it has a file name, otherwise the session
    ''' "currentReport", and returns 0 when neither exists. The result is the last column of the
    ''' last row from a rowset cursor plus one: a final value of 41 gives 42.
    ''' </summary>
    Private Function fp_GetTotalRecords() As Integer
        Dim pobjReport As CrystalDecisions.CrystalReports.Engine.ReportDocument

        If crReportDocument.FileName <> "" Then
            pobjReport = crReportDocument
        ElseIf Session("currentReport") Is Nothing Then
            Return 0
        Else
            pobjReport = System.Web.HttpContext.Current.Session("currentReport")
        End If

        Dim CrReportClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument = pobjReport.ReportClientDocument
        Dim crGroupPath As CrystalDecisions.ReportAppServer.DataDefModel.ISCRGroupPath = Nothing
        Try
            ' Any exception from creating or moving the cursor is caught, and the method returns 0
            ' rather than failing the page.
            Dim rowsetCursor As CrystalDecisions.ReportAppServer.Controllers.RowsetCursor = CrReportClientDoc.RowsetController.CreateCursor(crGroupPath, Nothing, 0)
            Dim currentRow As Integer = 0
            rowsetCursor.MoveLast()
            Return (rowsetCursor.CurrentRecord.Item(rowsetCursor.CurrentRecord.Count - 1)) + 1
        Catch ex As Exception
            Return 0
        End Try

    End Function

#End Region

#Region " Add/Modify Employee Control Reports "

    ''' <summary>
    ''' Returns True, meaning the report may be shown unchanged, when security is off or the user is
    ''' SUPERVISOR. Otherwise it decides whether employee filtering applies and returns the result
    ''' of applying it. Any exception, including a missing session user ID, returns False.
    ''' </summary>
    Public Function gp_CheckEmployeeControl(ByVal pObjReport As CrystalDecisions.CrystalReports.Engine.ReportDocument) As Boolean
        Try
            If Session("gb_SecurityOn") = False Or Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then Return True
            ' Keeps only the text after the last backslash. "C:\R\Time.rpt" gives "Time.rpt", and
            ' a name with no backslash is used whole because -1 + 1 = 0.
            Dim fileNm As String = pObjReport.FileName.Substring(pObjReport.FileName.LastIndexOf("\") + 1)
            ' Apostrophes are doubled so a name like O'Neil.rpt stays a valid SQL string literal.
            Dim strSQL As String = "SELECT ReportName FROM ReportList WHERE ReportFileName='" & fileNm.Replace("'", "''") & "';"
            ' Convert.ToString turns a missing row (Nothing or DBNull) into "", so the count query
            ' below still runs and simply returns 0.
            Dim ReportName As String = Convert.ToString(GeneralProcedures.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")))
            strSQL = "SELECT Count(*) FROM ReportList WHERE ReportFileName='" & fileNm.Trim.Replace("'", "''") & "' AND ReportName='" & ReportName.Trim.Replace("'", "''") & "';"
            Dim ReportExists As Integer = GeneralProcedures.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            Dim lb_ReportAccess As Boolean
            ' A False flag here means no filtering, so the method returns True at the end. Fewer
            ' than five paid users, or no ReportList row for this file and name, both give that
            ' result.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Or ReportExists = 0 Then
                lb_ReportAccess = False
            Else
                strSQL = "SELECT IsSystemReport FROM ReportList WHERE ReportFileName='" & fileNm.Trim.Replace("'", "''") & "' AND ReportName='" & ReportName.Trim.Replace("'", "''") & "';"
                ' IsSystemReport picks which security settings set is read, 17 or 18. Both
                ' branches then apply the same test.
                Dim bt_MasterReportFlag As Boolean = GeneralProcedures.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                Dim s_SecuritySettings As String
                If bt_MasterReportFlag Then
                    s_SecuritySettings = GeneralProcedures.gf_GetSecuritySettings(17, Session("gs_UserID"), Session("cnGlobal"), True)
                    ' String.Replace does not overlap matches, so one pass turns "|||" into
                    ' "|1||". Repeating the pass fills every empty field with 1: "0|||" becomes
                    ' "0|1||" and then "0|1|1|".
                    s_SecuritySettings = s_SecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                    ' Reads the character just before the trailing pipe, which is the last field.
                    ' "1|0|" gives '0', so filtering applies, while an empty last field became 1
                    ' and does not. A string shorter than two characters throws and leads to
                    ' False.
                    If s_SecuritySettings.Chars(s_SecuritySettings.Length - 2) = "0" Then
                        lb_ReportAccess = True
                    Else
                        lb_ReportAccess = False
                    End If
                Else
                    s_SecuritySettings = GeneralProcedures.gf_GetSecuritySettings(18, Session("gs_UserID"), Session("cnGlobal"), True)
                    s_SecuritySettings = s_SecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                    If s_SecuritySettings.Chars(s_SecuritySettings.Length - 2) = "0" Then
                        lb_ReportAccess = True
                    Else
                        lb_ReportAccess = False
                    End If
                End If
            End If

            ' Filtering runs only when the flag is True. The method then passes on the success or
            ' failure from gp_ImplementEmployeeControl_Reports.
            If lb_ReportAccess And Session("gb_SecurityOn") = True And (Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
                Return gp_ImplementEmployeeControl_Reports(pObjReport)
            Else
                Return True
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds one table per control type (1 project, 2 activity, 3 expense) for the session user.
    ''' It adds ID filters for the first report table found with each ID field, then sets the
    ''' parameters those filters reference. Any exception returns False. prpt is changed in place.
    ''' </summary>
    Public Function gp_ImplementEmployeeControl_Reports(ByRef prpt As CrystalDecisions.CrystalReports.Engine.ReportDocument) As Boolean
        Dim lb_projectvalue, lb_activityvalue, lb_expensevalue As Boolean

        Dim pDSFilters As New DataSet

        Try
            Dim strProject As String = "SELECT ProjectID FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID " & _
                                        " WHERE  (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=1)"
            Dim dtProject As DataTable = gf_GetDataTable_NoDataSet(strProject, Session("cnGlobal"))
            ' The three added text columns follow the ID column at index 0. The last three columns
            ' are addressed by Count - 3 (tag), Count - 2 (custom-values flag) and Count - 1
            ' (numeric flag). gf_GetDataTable_NoDataSet returns Nothing on a query error, so this
            ' line then throws and the method returns False.
            dtProject.Columns.Add("ComboOrder")
            dtProject.Columns.Add("CustomValues")
            dtProject.Columns.Add("IsNumericValue")
            ' Row 0 must exist to carry the tag and flags. With no assigned projects, a blank row
            ' is added, and its null ID later becomes one empty-string parameter value.
            If dtProject.Rows.Count = 0 Then
                Dim drProj As DataRow = dtProject.NewRow
                dtProject.Rows.Add(drProj)
            End If
            ' The tag is joined to "PARAM" to name the parameter, so "_PROJECT" gives
            ' PARAM_PROJECT, the name used in {?PARAM_PROJECT} below. Both flags False make it a
            ' string parameter read from column 0.
            dtProject.Rows.Item(0).Item(dtProject.Columns.Count - 3) = "_PROJECT"
            dtProject.Rows.Item(0).Item(dtProject.Columns.Count - 2) = False
            dtProject.Rows.Item(0).Item(dtProject.Columns.Count - 1) = False
            pDSFilters.Tables.Add(dtProject)

            Dim strActivity As String = "SELECT Activity.ActivityID FROM Activity " & _
                                        " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID " & _
                                        " WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=2)) "
            Dim dtActivity As DataTable = gf_GetDataTable_NoDataSet(strActivity, Session("cnGlobal"))
            dtActivity.Columns.Add("ComboOrder")
            dtActivity.Columns.Add("CustomValues")
            dtActivity.Columns.Add("IsNumericValue")
            If dtActivity.Rows.Count = 0 Then
                Dim drProj As DataRow = dtActivity.NewRow
                dtActivity.Rows.Add(drProj)
            End If
            dtActivity.Rows.Item(0).Item(dtActivity.Columns.Count - 3) = "_ACTIVITY"
            dtActivity.Rows.Item(0).Item(dtActivity.Columns.Count - 2) = False
            dtActivity.Rows.Item(0).Item(dtActivity.Columns.Count - 1) = False
            pDSFilters.Tables.Add(dtActivity)

            Dim strExpense As String = "SELECT Expense.ExpID FROM Expense " & _
                                        " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID " & _
                                        " WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3)) "
            Dim dtExpense As DataTable = gf_GetDataTable_NoDataSet(strExpense, Session("cnGlobal"))
            dtExpense.Columns.Add("ComboOrder")
            dtExpense.Columns.Add("CustomValues")
            dtExpense.Columns.Add("IsNumericValue")
            If dtExpense.Rows.Count = 0 Then
                Dim drProj As DataRow = dtExpense.NewRow
                dtExpense.Rows.Add(drProj)
            End If
            dtExpense.Rows.Item(0).Item(dtExpense.Columns.Count - 3) = "_EXPENSE"
            dtExpense.Rows.Item(0).Item(dtExpense.Columns.Count - 2) = False
            dtExpense.Rows.Item(0).Item(dtExpense.Columns.Count - 1) = False
            pDSFilters.Tables.Add(dtExpense)

            ' Scans every field of every report table. The lb_ flags ensure each parameter is
            ' referenced at most once, so the first table holding the field wins.
            For i As Integer = 0 To prpt.Database.Tables.Count - 1
                Dim iFieldRow As Integer
                For iFieldRow = 0 To prpt.Database.Tables(i).Fields.Count - 1
                    If prpt.Database.Tables(i).Fields(iFieldRow).Name.ToUpper = "PROJECTID" And lb_projectvalue = False Then
                        Dim strTables As String = "{" & prpt.Database.Tables(i).Name & "." & "ProjectID}"
                        If prpt.RecordSelectionFormula.Trim <> "" Then
                            ' The existing formula is wrapped before AND so its own ORs keep their
                            ' grouping. For example, "{A.x}=1 OR {A.y}=2" becomes "({A.x}=1 OR
                            ' {A.y}=2) AND {Project.ProjectID} IN {?PARAM_PROJECT}".
                            prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                            prpt.RecordSelectionFormula &= " AND " & strTables & " IN {?PARAM_PROJECT}"
                        Else
                            prpt.RecordSelectionFormula = strTables & " IN {?PARAM_PROJECT}"
                        End If
                        lb_projectvalue = True
                    ElseIf prpt.Database.Tables(i).Fields(iFieldRow).Name.ToUpper = "ACTIVITYID" And lb_activityvalue = False Then
                        Dim strTables As String = "{" & prpt.Database.Tables(i).Name & "." & "ActivityID}"
                        ' This branch is reached only when no earlier table supplied ActivityID.
                        ' TIMEEXPENSE is handled differently below.
                        If prpt.Database.Tables(i).Name.ToUpper <> "TIMEEXPENSE" Then
                            If prpt.RecordSelectionFormula.Trim <> "" Then
                                prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                                prpt.RecordSelectionFormula &= " AND " & strTables & " IN {?PARAM_ACTIVITY}"
                            Else
                                prpt.RecordSelectionFormula = strTables & " IN {?PARAM_ACTIVITY}"
                            End If
                            lb_activityvalue = True
                        Else
                            ' For TIMEEXPENSE, the ActivityID column is filtered by activities and
                            ' expenses together. The expense rows are copied into the activity
                            ' table as strings, and row 0 keeps the "_ACTIVITY" tag. Setting
                            ' lb_expensevalue stops a separate ExpID clause from being added
                            ' later.
                            For rowIndex As Integer = 0 To dtExpense.Rows.Count - 1
                                Dim dr As DataRow = dtActivity.NewRow
                                For columnIndex As Integer = 0 To dtExpense.Columns.Count - 1
                                    dr.Item(columnIndex) = dtExpense.Rows(rowIndex).Item(columnIndex).ToString
                                Next
                                dtActivity.Rows.Add(dr)
                            Next
                            If prpt.RecordSelectionFormula.Trim <> "" Then
                                prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                                prpt.RecordSelectionFormula &= " AND " & strTables & " IN {?PARAM_ACTIVITY}"
                            Else
                                prpt.RecordSelectionFormula = strTables & " IN {?PARAM_ACTIVITY}"
                            End If
                            lb_activityvalue = True
                            lb_expensevalue = True

                        End If

                    ElseIf prpt.Database.Tables(i).Fields(iFieldRow).Name.ToUpper = "EXPID" And lb_expensevalue = False Then
                        Dim strTables As String = "{" & prpt.Database.Tables(i).Name & "." & "ExpID}"
                        If prpt.RecordSelectionFormula.Trim <> "" Then
                            prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                            prpt.RecordSelectionFormula &= " AND " & strTables & " IN {?PARAM_EXPENSE}"
                        Else
                            prpt.RecordSelectionFormula = strTables & " IN {?PARAM_EXPENSE}"
                        End If
                        lb_expensevalue = True

                    End If
                Next

            Next

            ' Parameters are created only if the formula references at least one of them. When it
            ' does, all three tables are passed, so all three parameters are added.
            If prpt.RecordSelectionFormula.Contains("{?PARAM_PROJECT}") Or prpt.RecordSelectionFormula.Contains("{?PARAM_ACTIVITY}") Or prpt.RecordSelectionFormula.Contains("{?PARAM_EXPENSE}") Then
                Return gp_SetParameters_RASAPI(prpt, pDSFilters)
            End If

            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For each filter table, adds a discrete multi-value parameter named "PARAM" plus the table's
    ''' tag, as a report parameter and as a result field. It then fills the parameter with the
    ''' table's values. The method returns False on any exception, or when the Jet limit below is
    ''' exceeded, which stops processing of the remaining tables.
    ''' </summary>
    Public Function gp_SetParameters_RASAPI(ByVal rpt As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal pDSFilters As DataSet) As Boolean
        Dim crParameterField As New CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
        Dim crParameterFieldValue As New CrystalDecisions.ReportAppServer.DataDefModel.ParameterFieldDiscreteValue
        Dim crValues As New CrystalDecisions.ReportAppServer.DataDefModel.Values
        Dim dtTable As New DataTable
        Try
            Dim CrReportClientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument = rpt.ReportClientDocument
            Dim strParamName As String
            For i As Integer = 0 To pDSFilters.Tables.Count - 1
                crParameterField = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
                crValues = New CrystalDecisions.ReportAppServer.DataDefModel.Values
                strParamName = "PARAM" & pDSFilters.Tables.Item(i).Rows(0).Item(pDSFilters.Tables.Item(i).Columns.Count - 3).ToString
                crParameterField.AllowCustomCurrentValues = True
                crParameterField.AllowNullValue = False
                crParameterField.Description = "BRINOMEX_RUNTIME_PARAMETER"
                crParameterField.ParameterType = CrystalDecisions.ReportAppServer.DataDefModel.CrParameterFieldTypeEnum.crParameterFieldTypeReportParameter
                crParameterField.ValueRangeKind = CrystalDecisions.ReportAppServer.DataDefModel.CrParameterValueRangeKindEnum.crParameterValueRangeKindDiscrete
                crParameterField.Name = strParamName
                ' The flag was stored as the text "False" in a string column, and the conversion
                ' back to Boolean yields False. So every table from
                ' gp_ImplementEmployeeControl_Reports produces a string parameter.
                Dim blnIsNumericValue As Boolean = pDSFilters.Tables.Item(i).Rows(0).Item(pDSFilters.Tables.Item(i).Columns.Count - 1).ToString
                If blnIsNumericValue = False Then
                    crParameterField.Type = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeStringField
                    crParameterField.AllowMultiValue = True
                Else
                    crParameterField.Type = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeNumberField
                    crParameterField.AllowMultiValue = True
                End If
                ' The detail section's height is recorded before the result field is added and
                ' written back afterwards. Any detail field object bound to the new parameter is
                ' suppressed and shrunk to zero, so the added field neither shows nor enlarges the
                ' section.
                Dim giSectionHeight As Integer
                For j As Integer = 0 To rpt.ReportDefinition.Areas.Count - 1
                    If rpt.ReportDefinition.Areas(j).Kind = CrystalDecisions.Shared.AreaSectionKind.Detail Then
                        giSectionHeight = rpt.ReportDefinition.Areas(j).Sections(0).Height
                    End If
                Next
                CrReportClientDoc.DataDefController.ParameterFieldController.Add(crParameterField)
                ' The parameter is appended as a result field at the end of the current result
                ' fields list, at index ResultFields.Count.
                CrReportClientDoc.DataDefController.ResultFieldController.Add(CrReportClientDoc.DataDefController.DataDefinition.ResultFields.Count, crParameterField)
                For j As Integer = 0 To rpt.ReportDefinition.Areas.Count - 1
                    If rpt.ReportDefinition.Areas(j).Kind = CrystalDecisions.Shared.AreaSectionKind.Detail Then
                        For k As Integer = 0 To rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects.Count - 1
                            If rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(k).Kind = CrystalDecisions.Shared.ReportObjectKind.FieldObject Then
                                Dim mField As CrystalDecisions.CrystalReports.Engine.FieldObject = rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(k)
                                If mField.DataSource.Name = strParamName Then
                                    rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(k).ObjectFormat.EnableSuppress = True
                                    rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(k).Top = 0
                                    rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(k).Width = 0
                                    rpt.ReportDefinition.Areas(j).Sections(0).ReportObjects(k).Height = 0
                                End If
                            End If
                        Next
                        rpt.ReportDefinition.Areas(j).Sections(0).Height = giSectionHeight
                        Exit For
                    End If
                Next
                dtTable = pDSFilters.Tables.Item(i)
                ' When the CustomValues flag is True, values come from column 1 instead of the ID
                ' column. Callers in this class always set it False.
                Dim blnIsIncludeAllNumericValue As Boolean = pDSFilters.Tables.Item(i).Rows(0).Item(pDSFilters.Tables.Item(i).Columns.Count - 2).ToString
                Dim iColumnIndex As Integer
                If blnIsIncludeAllNumericValue = False Then iColumnIndex = 0 Else iColumnIndex = 1
                If blnIsNumericValue = False Then
                    ' When the original data provider is Jet, more than 250 string values makes
                    ' the method close the client document and return False. For example, 251
                    ' assigned projects fail the whole call.
                    If Session("gs_DataProvider_Original").Trim.ToUpper = "JET" AndAlso dtTable.Rows.Count > 250 Then
                        dtTable.Dispose()
                        CrReportClientDoc.Close()

                        Return False
                    End If
                    For rowIndex As Integer = 0 To dtTable.Rows.Count - 1
                        crParameterFieldValue = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterFieldDiscreteValue
                        ' Every value is passed as text, so a blank placeholder row contributes
                        ' one empty-string value.
                        crParameterFieldValue.Value = dtTable.Rows(rowIndex).Item(iColumnIndex).ToString
                        crValues.Add(crParameterFieldValue)
                    Next
                    CrReportClientDoc.DataDefController.ParameterFieldController.SetCurrentValues("", strParamName, crValues)
                Else
                    For rowIndex As Integer = 0 To dtTable.Rows.Count - 1
                        crParameterFieldValue = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterFieldDiscreteValue
                        ' CInt throws on text that is not a whole number, and that exception is
                        ' caught and returns False.
                        crParameterFieldValue.Value = CInt(dtTable.Rows(rowIndex).Item(iColumnIndex).ToString)
                        crValues.Add(crParameterFieldValue)
                    Next
                    CrReportClientDoc.DataDefController.ParameterFieldController.SetCurrentValues("", strParamName, crValues)
                End If
            Next
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills a new DataTable from the query. DataAdapter.Fill opens a closed connection and closes
    ''' it again afterwards. BeginLoadData and EndLoadData suspend notifications and constraint
    ''' checks during the load. On any error the exception is swallowed and the function returns
    ''' Nothing. The adapter is disposed either way.
    ''' </summary>
    Public Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, ByRef pConn As OleDbConnection) As DataTable
        Dim da As OleDbDataAdapter
        Try
            Dim dtReturn As New DataTable
            da = New OleDbDataAdapter(pSQL, pConn)
            dtReturn.BeginLoadData()
            da.Fill(dtReturn)
            dtReturn.EndLoadData()
            Return dtReturn
        Catch
        Finally
            da.Dispose()
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Copies the report's parameter fields to the viewer only when the counts differ. Any error is
    ''' ignored.
    ''' </summary>
    Private Sub fp_SetViewerParam(ByVal prpt As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        Try
            If CrystalReportViewer1.ParameterFieldInfo.Count <> prpt.ParameterFields.Count Then
                CrystalReportViewer1.ParameterFieldInfo = prpt.ParameterFields
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Closes and disposes one session report, preferring "crReportDocument" over "currentReport".
    ''' It clears that key so a later request cannot reuse the disposed object, then has the browser
    ''' close the window.
    ''' </summary>
    Protected Sub cmdClosepage_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClosepage.Click
        If Session("crReportDocument") IsNot Nothing Then
            System.Web.HttpContext.Current.Session("crReportDocument").Close()
            System.Web.HttpContext.Current.Session("crReportDocument").Dispose()
            Session("crReportDocument") = Nothing
        ElseIf Session("currentReport") IsNot Nothing Then
            System.Web.HttpContext.Current.Session("currentReport").Close()
            System.Web.HttpContext.Current.Session("currentReport").Dispose()
            Session("currentReport") = Nothing
        End If

        ' The script is registered under the page type and the key "Report_View", so it is emitted
        ' once even if registered again during the same render.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "Report_View", "<script language=Javascript>window.close();</script>")

    End Sub
End Class
