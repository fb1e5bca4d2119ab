Imports Xunit

''' <summary>Login, logout, the licence page, the mobile menu and the main page.</summary>
Public Class FoundationTests

    Public Sub New()
        AddWebUser("TUSER", "Pass1")
        ' Exactly one company row is left, so the main page and the licence page both show 'Acme
        ' Tests'.
        Execute("DELETE FROM Company")
        Execute("INSERT INTO Company (CoName) VALUES ('Acme Tests')")
    End Sub

    <Fact>
    Public Sub Login_ChecksTheUserIdThenStopsAtTheLicence()
        Using web As New WebSession()
            web.Get("/Mobile/Default.aspx")
            ' A user ID made only of spaces is refused in the same way as an empty one.
            web.Post("Txt_Userid", "  ", "Txt_Passcode", "", "bn_login", "Login")
            Assert.Equal("Status: Please enter a valid User ID.", web.Text("lblStatus"))
            web.Post("Txt_Userid", "Supervisor", "Txt_Passcode", "x", "bn_login", "Login")
            ' Supervisor is refused whatever its password, and StartsWith allows for more text
            ' after the status.
            Assert.StartsWith("Status: Supervisor is not allowed to login.", web.Text("lblStatus"))
            web.Post("Txt_Userid", "TUSER", "Txt_Passcode", "Pass1", "bn_login", "Login")
            ' Valid credentials still stop at the licence check, and the page stays where it is
            ' instead of redirecting.
            Assert.Contains("not licensed", web.Text("lblStatus"))
            Assert.Null(web.RedirectedTo)
        End Using
    End Sub

    <Fact>
    Public Sub Database_TakesMoreThanAHundredLogins()
        ' Each login keeps a connection for its session, as many as SQL Server takes.
        For i As Integer = 1 To 110
            Using web As New WebSession()
                web.LogIn("TUSER", "Pass1")
            End Using
        Next
    End Sub

    <Fact>
    Public Sub Logout_EndsTheSessionAndShowsTheLoginPage()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            ' Logging out returns to the login page, and after that the main page no longer
            ' accepts the session.
            web.Get("/Mobile/Default.aspx?Action=Logout")
            Assert.Equal("/Mobile/Default.aspx", web.RedirectedTo.AbsolutePath)
            Assert.Contains("id=""bn_login""", web.LastPage)
            web.Get("/wbFrmMain.aspx")
            Assert.EndsWith("/Default.aspx", web.RedirectedTo.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub LicensePage_RefusesBlankAndInvalidKeysAndClosesBackToTheMainPage()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            web.Get("/wbFrmMain.aspx")
            web.Click("lnkLicense")
            Assert.Equal("/frmlicense.aspx", web.RedirectedTo.AbsolutePath.ToLower())
            Assert.Contains("value=""Acme Tests""", web.LastPage)
            ' Any blank field among company name, licence key and registration key gives the same
            ' message before the key itself is checked.
            web.Post("txtCompName", "Acme Tests", "txtLicKey", "", "txtRegKey", "R-1", "__EVENTTARGET", "lnkValidate")
            Assert.Equal("Company Name, License and Registration Keys cannot be blank", web.Text("lblMessage"))
            web.Post("txtCompName", "Acme Tests", "txtLicKey", "L-1", "txtRegKey", "R-1", "__EVENTTARGET", "lnkValidate")
            Assert.Equal("Invalid License Key", web.Text("lblMessage"))
            ' The image button posts its click point as .x and .y, which is how a save is sent
            ' without an event target.
            web.Post("txtCompName", "Acme Tests", "txtLicKey", "L-1", "txtRegKey", "R-1", "cmdSave.x", "1", "cmdSave.y", "1")
            Assert.Equal("Invalid License Key", web.Text("lblMessage"))
            ' No licence key was stored after either refused attempt.
            Assert.Null(Execute("SELECT LicKey FROM BQLicense"))
            web.Post("__EVENTTARGET", "lnkClose")
            Assert.Equal("/wbFrmMain.aspx", web.RedirectedTo.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub MobileMenu_LinksTheViewersAndLogout()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            Dim page As String = web.Get("/Mobile/mNavigator.aspx")
            Assert.Contains("href=""mTimeViewer.aspx""", page)
            Assert.Contains("href=""mExpViewer.aspx""", page)
            Assert.Contains("href=""Default.aspx?Action=Logout""", page)
        End Using
    End Sub

    <Fact>
    Public Sub MainPage_ShowsUserCompanyVersionAndLogsOut()
        Using web As New WebSession()
            ' Without a login the main page redirects to the default page.
            web.Get("/wbFrmMain.aspx")
            Assert.EndsWith("/Default.aspx", web.RedirectedTo.AbsolutePath)
            ' The ID is typed in lower case, yet the label below shows it as TUSER.
            web.LogIn("tuser", "Pass1")
            web.Get("/wbFrmMain.aspx")
            ' The label's exact text includes two spaces after the company name and a trailing
            ' space.
            Assert.Equal("Acme Tests  - ( Logged User: TUSER - [ Security OFF ] ) ", web.Text("lblCompany"))
            Assert.Equal("Version: 2009.1.0", web.Text("lblVersion"))
            Assert.Contains("return showNavigator(this,'\TENavigator.aspx')", Net.WebUtility.HtmlDecode(web.LastPage))
            Assert.Contains("function showNavigator", web.Get("/Scripts/WebSuite.js"))
            web.Get("/wbFrmMain.aspx")
            ' Logging out from the main page also ends the session, so the next request is
            ' redirected as well.
            web.Post("cmdLogOut.x", "1", "cmdLogOut.y", "1")
            Assert.EndsWith("/Default.aspx", web.RedirectedTo.AbsolutePath)
            web.Get("/wbFrmMain.aspx")
            Assert.EndsWith("/Default.aspx", web.RedirectedTo.AbsolutePath)
        End Using
    End Sub
End Class
