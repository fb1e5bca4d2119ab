Partial Public Class ExpenseLogPage2
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The approval filter chosen in ddApplyFilters, as a clause for Session("EL_Where"):
    ''' submitted entries not yet posted, or entries never submitted; "" for all entries.
    ''' </summary>
    Private Function fp_ApplyApprovalFilters() As String
        Select Case ddApplyFilters.SelectedValue
            Case "Submitted"
                Return " AND (ApprovalStatus=1 and ELPosted=0) "
            Case "Unsubmitted"
                Return " AND ((ApprovalStatus IS NULL) OR (ApprovalStatus = 0)) "
            Case Else
                Return ""
        End Select
    End Function
End Class
