Imports System.Data.OleDb

Partial Class mDelete
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Any Type other than TIME, compared without regard to case, sends the user back to the
    ''' expense viewer.
    ''' </summary>
    Protected Sub cmdNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        If Request.QueryString.Get("Type").ToUpper.Equals("TIME") Then
            Response.Redirect("mTimeViewer.aspx", True)
        Else
            Response.Redirect("mExpViewer.aspx", True)
        End If
    End Sub

    ''' <summary>
    ''' Only TIME or EXP, in any case, starts a delete; any other Type leaves the user on this page
    ''' with nothing deleted.
    ''' </summary>
    Protected Sub cmdYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        Dim sType As String = Request.QueryString.Get("Type")
        If Request.QueryString IsNot Nothing AndAlso Request.QueryString.Count > 0 Then
            If sType.ToUpper = "TIME" Then
                Call fp_DeleteTE()
            ElseIf sType.ToUpper = "EXP" Then
                Call fp_DeleteEL()
            End If
        End If
    End Sub

    Private Sub fp_DeleteTE()
        Dim sID As String = Request.QueryString.Get("ID")
        Dim oTimeEntry As DORVEDOR_TimeEntry.TimeEntry

        ' A JET provider builds the time entry for Access; every other provider value uses SQL.
        If Session("gs_DataProvider") = "JET" Then
            oTimeEntry = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            oTimeEntry = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        ' Only the signed-in employee's own entries, as the viewer lists them.
        If oTimeEntry.GetTimeEntryDetails(sID) AndAlso oTimeEntry.EmployeeID = Session("gs_UserID") Then
            Call oTimeEntry.DeleteTimeEntry(sID)
        End If
        ' The redirect runs whether or not the entry was found, owned and deleted.
        Response.Redirect("mTimeViewer.aspx", True)
    End Sub

    Private Sub fp_DeleteEL()
        Dim sID As String = Request.QueryString.Get("ID")
        Dim iError As Short = 0

        ' OleDb binds the ? placeholders by position, so the ID must be added before the user ID.
        ' A count of zero means the ID is not the signed-in user's, and the sub exits with no
        ' delete and no redirect.
        Using cmdOwner As New OleDbCommand("SELECT COUNT(*) FROM ExpenseLog WHERE ELID = ? AND EmployeeID = ?", CType(Session("cnGlobal"), OleDbConnection))
            cmdOwner.Parameters.AddWithValue("?", New Guid(sID))
            cmdOwner.Parameters.AddWithValue("?", Session("gs_UserID"))
            If CInt(cmdOwner.ExecuteScalar()) = 0 Then Exit Sub
        End Using
        iError = gf_DeleteRecord(sID, "GUID", "ELID", "ExpenseLog", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
        ' Any non-zero result from gf_DeleteRecord skips the redirect, so the user stays on this
        ' page.
        If iError = 0 Then
            Response.Redirect("mExpViewer.aspx", True)
        End If

    End Sub

End Class
