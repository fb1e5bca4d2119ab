Imports System.IO
Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' A request with a session on the test's thread, as the site's pages have, with the session's
''' connection opened by the site's own gp_cnGlobal from the site's settings file.
''' </summary>
Public Module ServerContext
    Public Function Begin() As HttpSessionState
        Dim ctx As New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(New StringWriter()))
        SessionStateUtility.AddHttpSessionStateToContext(ctx, New HttpSessionStateContainer("test", New SessionStateItemCollection(), _
            New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        HttpContext.Current = ctx
        Dim ls_Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(ServerContext).Assembly.Location), "..", "..", "..", "..", ".."))
        ctx.Session("gs_SettingPath") = Path.Combine(ls_Root, "src", "Setting", "BQWEBIS2009.ini")
        WebSuite.mdlGProc.gp_cnGlobal(True)
        Return ctx.Session
    End Function
End Module
