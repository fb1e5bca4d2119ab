' Mobile navigation page whose load handler performs no work on any request.
Partial Class Mobile_mNavigator
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then

        End If
    End Sub


End Class
