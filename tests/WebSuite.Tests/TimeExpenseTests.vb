Imports System.Net
Imports Xunit

''' <summary>The time and expense navigator and frame, the pick list and file attachments.</summary>
Public Class TimeExpenseTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so both users are added again before
    ''' every test. TUSER is the one that logs in. TUSER2 is there so that the pick list has a
    ''' second employee to show, and to hide once the rights flags are turned off.
    ''' </summary>
    Public Sub New()
        AddWebUser("TUSER", "Pass1")
        AddWebUser("TUSER2", "Pass2")
    End Sub

    <Fact>
    Public Sub NavigatorOpensTheFrameTabsAndTheFrameShowsTheAskedView()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            ' The page is HTML-decoded first so that the single quotes inside its onclick
            ' attributes can be matched literally rather than as encoded quotes.
            Dim page As String = WebUtility.HtmlDecode(web.Get("/TENavigator.aspx"))
            Assert.Contains("OpenTabbedPage('TimeExpense/TimeandExpense.aspx','CalView','pnlTabCalView')", page)
            Assert.Contains("OpenTabbedPage('TimeExpense/TimeandExpense.aspx','EL1', 'pnlTabEL')", page)
            Assert.Contains("OpenCustomizedPage('Wbfrm_Find.aspx'", page)
            ' The tabname query value chooses which showTEPages call the frame emits, so each tab
            ' loads its own page into the frame.
            Assert.Contains("showTEPages('lnkEL','EL1.aspx');", web.Get("/TimeExpense/TimeandExpense.aspx?tabname=pnlTabEL"))
            Assert.Contains("showTEPages('lnkReviewer','Reviewer.aspx');", web.Get("/TimeExpense/TimeandExpense.aspx?tabname=pnlTabReviewer"))
            ' The images' onclick returns nothing: OpenTabbedPage itself keeps their postback from replacing the tab.
            Dim script As String = web.Get("/Scripts/WebSuite.js")
            ' [^;]* keeps the match inside the first statement of the function body, so
            ' preventDefault has to be called by the opening if, before anything else runs.
            Assert.Matches("function OpenTabbedPage\([^)]*\) {\s*if \(window.event[^;]*preventDefault\(\)", script)
            ' So does Logout (the explorers' tab bars); Close in a pop-up closes it; a pop-up's change
            ' shows the opener again without posting its last form again.
            Assert.Matches("function Logout\(\) {\s*if \(window.event[^;]*preventDefault\(\)", script)
            ' The pop-up check needs both an opener and being the top window. A navigator loaded
            ' inside a frame, or opened directly, is not closed.
            Assert.Matches("function LogoutNavigator\(\) {\s*if \(window.opener && top === window\) window.close\(\)", script)
            Assert.Matches("function RefreshOpener\(\) {\s*window.location.replace\(", script)
        End Using
    End Sub

    <Fact>
    Public Sub PickListReturnsTheChosenIdToTheOpenerBox()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            ' The query values are echoed into each row's updateWin call. With txtBx=1, ReqObj=0
            ' and reqtextbxName=txtEmpProj, TUSER's row calls updateWin('TUSER','1','0',
            ' 'txtEmpProj',this).
            Dim page As String = WebUtility.HtmlDecode(web.Get("/TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtEmpProj"))
            Assert.Contains("updateWin('TUSER','1','0', 'txtEmpProj',this)", page)
            Assert.Contains("updateWin('TUSER2'", page)
            ' Without the right to see others' entries, the list holds the user alone.
            page = WebUtility.HtmlDecode(web.Get("/TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&TERUDNUrTEs=False&EmpMNGR=False&reqtextbxName=txtEmpProj"))
            Assert.Contains("updateWin('TUSER'", page)
            Assert.DoesNotContain("updateWin('TUSER2'", page)
        End Using
    End Sub

    <Fact>
    Public Sub PickListPagesAndSorts()
        ' Twenty employees ZPL01 to ZPL20 make the list longer than one page. lpad keeps the
        ' numbers two digits wide so text order matches number order. ON CONFLICT DO NOTHING lets
        ' a later run reuse the rows, since nothing deletes them.
        Db.Execute("INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub) SELECT 'ZPL' || lpad(i::text, 2, '0'), 'Pick', 'Active', 0 FROM generate_series(1, 20) i ON CONFLICT DO NOTHING")
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            web.Get("/TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtEmpProj")
            ' The page is not decoded here, so the quotes around each ID appear as &#39;. [^&]*
            ' stops the ID at the closing encoded quote.
            Dim ids As Func(Of String, String()) = Function(page) (From m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(page, "updateWin\(&#39;([^&]*)&#39;") Select m.Groups(1).Value).ToArray()
            Dim first() As String = ids(web.LastPage)
            ' This picks the pager link whose text is an encoded ">" (next page) and posts its
            ' event target. The second page must then list different IDs.
            web.Submit("__EVENTTARGET", System.Text.RegularExpressions.Regex.Match(web.LastPage, "__doPostBack\(&#39;(gridlist\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">&gt;<").Groups(1).Value, "__EVENTARGUMENT", "")
            Assert.NotEqual(first, ids(web.LastPage))
            ' A list counts as ascending when it equals its own case-insensitive ordinal sort.
            Dim ascending As Func(Of String(), Boolean) = Function(list) list.SequenceEqual(list.OrderBy(Function(id) id, StringComparer.OrdinalIgnoreCase))
            ' Row ctl01 of the grid is its header, so ctl00 inside it is the first column's sort
            ' link.
            web.Submit("__EVENTTARGET", "gridlist$ctl01$ctl00", "__EVENTARGUMENT", "")
            Dim once As Boolean = ascending(ids(web.LastPage))
            web.Submit("__EVENTTARGET", "gridlist$ctl01$ctl00", "__EVENTARGUMENT", "")
            ' The test does not assume which direction the first click sorts in; it only requires
            ' the second click to flip the result.
            Assert.NotEqual(once, ascending(ids(web.LastPage)))
        End Using
    End Sub

    <Fact>
    Public Sub FilesAreAttachedListedOpenedAndDeleted()
        ' An eight-hex-character record ID unique to this run keeps the LinkedFiles counts from
        ' seeing rows left by other runs.
        Dim record As String = "REC" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            web.Get("/FileAttach/FileAttach.aspx?ID=" & record & "&Type=2")
            ' Decoding and then encoding again turns the ampersand into &amp; whether the page
            ' wrote it raw or already encoded.
            Assert.Contains("UploadFile.aspx?ID=" & record & "&amp;Type=2", WebUtility.HtmlEncode(WebUtility.HtmlDecode(web.LastPage)))
            web.Get("/FileAttach/UploadFile.aspx?ID=" & record & "&Type=2")
            web.Upload("myFile", "minutes.txt", "minutes of the meeting", "cmdAttach", "Attach")
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = @p0", record))
            Dim page As String = web.Get("/FileAttach/FileAttach.aspx?ID=" & record & "&Type=2")
            ' The stored name may carry a number after "minutes". The FID group takes hex digits
            ' and hyphens only.
            Dim link As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(page, "FileAttach.aspx\?FID=([0-9a-f-]+)"">minutes[0-9]*\.txt<")
            Assert.True(link.Success)
            ' A fresh session has not seen the listing, so the file has to be served from its FID
            ' alone.
            Using opener As New WebSession()
                opener.LogIn("TUSER", "Pass1")
                Assert.Equal("minutes of the meeting", opener.Get("/FileAttach/FileAttach.aspx?FID=" & link.Groups(1).Value))
            End Using
            ' Delete$0 is the grid command for the first row's delete. After it, no LinkedFiles
            ' row should remain for the record.
            web.Post("__EVENTTARGET", "gridFileAttach", "__EVENTARGUMENT", "Delete$0")
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = @p0", record))
        End Using
    End Sub

    <Fact>
    Public Sub TheScriptHasTheFunctionsThePagesCall()
        Using web As New WebSession()
            web.LogIn("TUSER", "Pass1")
            ' The four pages are joined, so each function only has to be called by at least one of
            ' them.
            Dim ls_Pages As String = web.Get("/TimeExpense/TC2.aspx") & web.Get("/TimeExpense/EL1.aspx") & web.Get("/TimeExpense/Reviewer.aspx") & web.Get("/Billing/BReview.aspx")
            Dim ls_Script As String = web.Get("/Scripts/WebSuite.js")
            For Each ls_Function As String In {"ChangeDate2", "FindScreen", "BillEdited", "isPaid", "isReimb", "hideListboxGen", "hideListbox", "PrintELReport"}
                Assert.Contains(ls_Function & "(", ls_Pages)
                ' The script may define each function either as a declaration or as a var
                ' assignment.
                Assert.Matches("function " & ls_Function & "\(|var " & ls_Function & " =", ls_Script)
            Next
            ' The printout's Show Memos opens the printout with memos.
            Assert.Contains("javascript:PrintELReport(&#39;EL1&#39;)", web.Get("/TimeExpense/wbfrmPrintEL.aspx?Source=EL1"))
            Assert.Contains("'wbfrmPrintEL2.aspx'", ls_Script)
        End Using
    End Sub
End Class
