Namespace Global.ASP
    ''' <summary>
    ''' The application class that the designer files name. The site has no Global.asax, so no
    ''' application event is handled here.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
