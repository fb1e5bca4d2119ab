' Loads the expense-log and time-entry rows tied to one vendor bill into a grid, totals their
' amounts and sets an approval-status icon on each grid row. fp_fillGrid builds a two-part UNION
' ALL query whose syntax depends on the session's data provider and runs it on the session
' connection through gf_GetDataTable. It then adds a computed Amount column, binds the grid and
' hands the same table to fp_BindSubmitImages, which pairs table rows with grid items by index.
' The running total is kept in session under VBTotAmt and cleared at the start of each fill.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Fill Grid "
    ''' <summary>
    ''' An empty or non-GUID id still runs the query, but every branch then ends in WHERE 1=2, so
    ''' the grid binds with the full column set and no rows.
    ''' </summary>
    Private Sub fp_fillGrid(ByVal sVendorBillID As String)
        ' Cleared first so the sum below restarts instead of adding onto the previous fill's
        ' total.
        Session("VBTotAmt") = Nothing
        Dim lsSQL As String = String.Empty

        'Only a well-formed GUID may go into the query text
        Dim gVendorBill As Guid
        ' Text that fails to parse is blanked, which routes it to the WHERE 1=2 branches rather
        ' than into the concatenated SQL.
        If sVendorBillID <> "" AndAlso Not Guid.TryParse(sVendorBillID, gVendorBill) Then
            sVendorBillID = ""
        End If

        ' JET joins strings with & while the other providers use +, so ItemID becomes the expense
        ' id, then " |. ", then "Expense".
        If UCase(Session("gs_DataProvider")) = "JET" Then
            lsSQL = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID & ' |. '& 'Expense' as ItemID,'0' as IsService, ExpenseLog.ProjectID as ProjectID, "
            lsSQL &= "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            lsSQL &= "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            lsSQL &= "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type, ExpenseLog.ELXtra AS Xtra,ApprovedBy,ApprovalStatus, ELPosted as Approved, EmployeeID  "
            lsSQL &= "FROM ExpenseLog "
        Else
            lsSQL = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID + ' |. '+ 'Expense' as ItemID,'0' as IsService, ExpenseLog.ProjectID as ProjectID, "
            lsSQL &= "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            lsSQL &= "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            lsSQL &= "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type, ExpenseLog.ELXtra AS Xtra, ApprovedBy,ApprovalStatus, ELPosted as Approved, EmployeeID  "
            lsSQL &= "FROM ExpenseLog "
        End If
        If sVendorBillID = "" Then
            lsSQL &= "WHERE 1=2 "
        Else
            lsSQL &= "WHERE ExpenseLog.VendorBillID ="
            ' SQL takes the id as a quoted, braced literal; every other provider gets the {guid
            ' {...}} escape form.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL &= "'{" & sVendorBillID & "}' "
            Else
                lsSQL &= "{guid {" & sVendorBillID & "}} "
            End If
        End If

        ' UNION ALL pairs columns by position, so this TimeEntry select must keep the same order
        ' as the ExpenseLog one; hours fill Units and the cost rate fills Cost, flagged with
        ' IsService and Type '1'.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            lsSQL &= "UNION ALL "
            lsSQL &= "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID & ' |. '& 'Service' as ItemID,'1' as IsService,TimeEntry.ProjectID as "
            lsSQL &= "ProjectID, TimeEntry.TEDescription as Description,  "
            lsSQL &= "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, "
            lsSQL &= "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, "
            lsSQL &= "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEXtraWork AS Xtra,ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID FROM  "
            lsSQL &= "TimeEntry "
        Else
            lsSQL &= "UNION ALL "
            lsSQL &= "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID + ' |. '+ 'Service' as ItemID,'1' as IsService,TimeEntry.ProjectID as "
            lsSQL &= "ProjectID, TimeEntry.TEDescription as Description,  "
            lsSQL &= "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, "
            lsSQL &= "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, "
            lsSQL &= "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEXtraWork AS Xtra,ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID FROM  "
            lsSQL &= "TimeEntry "
        End If

        If sVendorBillID = "" Then
            lsSQL &= "WHERE 1=2;"
        Else
            lsSQL &= "WHERE TimeEntry.VendorBillID ="
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL &= "'{" & sVendorBillID & "}' "
            Else
                lsSQL &= "{guid {" & sVendorBillID & "}};"
            End If
        End If

        Dim dtVB As New DataTable
        ' If no table comes back, the grid, the total label and the icons are all left unchanged.
        dtVB = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, 1000, True)
        If Not dtVB Is Nothing Then
            'Create Amount Column
            Dim lscolexpr As String = "Units*Cost"

            'Add Column to datatable
            Dim dcNewCol As New DataColumn("Amount", Type.GetType("System.Double"), lscolexpr)
            ' The expression column computes per row, e.g. 7.5 hours at a cost rate of 40 gives an
            ' Amount of 300.
            dtVB.Columns.Add(dcNewCol)

            'Calculate the total amount
            Dim i As Integer
            ' Adds up every row's Amount, e.g. rows of 300 and 45 make a total of 345.
            For i = 0 To dtVB.Rows.Count - 1
                Session("VBTotAmt") += dtVB.Rows(i).Item("Amount")
            Next
            ' The "C" format shows the total as currency in the current culture.
            lblTotAmt.Text = "Total: " & Format(Session("VBTotAmt"), "C")

            gridVendorBills.DataSource = dtVB
            gridVendorBills.DataBind()

            ' Must follow DataBind, because the images live in the grid items that binding
            ' creates.
            fp_BindSubmitImages(dtVB)
            fp_DisableDeleteImages()
        End If
    End Sub
#End Region

#Region " Bind Submit Images"
    ''' <summary>
    ''' Assumes table row i is shown as grid item i, and stops once the grid has run out of items.
    ''' </summary>
    Private Sub fp_BindSubmitImages(ByRef dt As DataTable)
        Dim lsSupervisorGUID As String = ""
        Dim objImgButton As Web.UI.WebControls.Image
        Dim i As Integer
        For i = 0 To dt.Rows.Count - 1
            If gridVendorBills.Items.Count = i Then 'We do not to add a new row
                Exit For
            End If

            objImgButton = gridVendorBills.Items(i).FindControl("imgSubmit")
            Select Case dt.Rows(i).Item("ApprovalStatus") & "" 'Convert dbnull to string.  Otherwise Select Case does not work
                ' Statuses 1 to 4 choose an image named after the number, e.g. status 3 shows
                ' ../images/Buttons/3.png with the tooltip "Forwarded ".
                Case "1", "2", "3", "4"
                    If Not objImgButton Is Nothing Then
                        objImgButton.ImageUrl = "../images/Buttons/" & dt.Rows(i).Item("ApprovalStatus") & "" & ".png"
                        Select Case dt.Rows(i).Item("ApprovalStatus")
                            Case 1
                                objImgButton.ToolTip = "Submitted"
                            Case 2
                                objImgButton.ToolTip = "Approved"
                            Case 3
                                objImgButton.ToolTip = "Forwarded "
                            Case 4
                                objImgButton.ToolTip = "Rejected"
                        End Select
                    End If
                ' Any other status, including a null that became an empty string, hides the icon
                ' for that row.
                Case Else
                    If Not objImgButton Is Nothing Then
                        Dim objAp As Web.UI.WebControls.Image = gridVendorBills.Items(i).FindControl("imgSubmit")
                        objAp.Visible = False
                    End If
            End Select
        Next
    End Sub
#End Region

End Class
