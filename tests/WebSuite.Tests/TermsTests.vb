Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The payment terms list (Terms.aspx).</summary>
Public Class TermsTests

    ''' <summary>
    ''' This user logs in for both tests and is created again by every constructor call.
    ''' </summary>
    Private Const User As String = "ZTERMUSER"

    Public Sub New()
        AddWebUser(User, "Pass1")
        ' The LIKE pattern clears both Net T1 and Net T2, so the add and duplicate checks start
        ' from no terms.
        Db.Execute("DELETE FROM TermsTable WHERE Name LIKE 'Net T%'")
    End Sub

    ''' <summary>
    ''' Finds the grid link whose text is exactly name and returns its postback target, such as
    ''' gridTerm$ctl03$ctl00. The page writes the apostrophes as &amp;#39;. If no link matches, the
    ''' group's Value is an empty string.
    ''' </summary>
    Private Shared Function RowOf(ByVal page As String, ByVal name As String) As String
        Return Regex.Match(page, "__doPostBack\(&#39;(gridTerm\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)""[^>]*>" & Regex.Escape(name) & "<").Groups(1).Value
    End Function

    <Fact>
    Public Sub AddFindUpdateDeleteATerm()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            ' The delete link must carry a browser confirmation.
            Assert.Contains("onclick=""javascript: return confirm(&#39;Are you sure you want to delete?&#39;)""", web.Get("/Terms.aspx"))
            ' A grace period of 400 is outside 0 to 365, so it is refused and no row is stored.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtTermName", "Net T1", "txtGraceDays", "400")
            Assert.Contains("alert('Value Should  be between 0 to 365')", web.LastPage)
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM TermsTable WHERE Name = 'Net T1'"))
            ' A term that cannot be stored is not reported as saved.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtTermName", "Net T2", "txtGraceDays", "1.5")
            Assert.DoesNotContain("Data Saved Successfully.", web.LastPage)
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM TermsTable WHERE Name = 'Net T2'"))
            ' A valid 30 stores the term.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtTermName", "Net T1", "txtGraceDays", "30")
            Assert.Equal(30, Db.Execute("SELECT GraceDays FROM TermsTable WHERE Name = 'Net T1'"))
            ' Saving the same name again is refused as a duplicate.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtTermName", "Net T1", "txtGraceDays", "10")
            Assert.Contains("'Net T1' +' already exists.'", web.LastPage)
            ' Finding "Net T" lists the test's terms so that RowOf can pick Net T1 out of the
            ' grid.
            web.Submit("cmdFind", "Find", "txtFind", "Net T")
            web.Submit("__EVENTTARGET", RowOf(web.LastPage, "Net T1"), "__EVENTARGUMENT", "")
            ' Update changes the selected term's grace days from 30 to 45.
            web.Submit("__EVENTTARGET", "lnkUpdate", "__EVENTARGUMENT", "", "txtGraceDays", "45")
            Assert.Equal(45, Db.Execute("SELECT GraceDays FROM TermsTable WHERE Name = 'Net T1'"))
            ' A search with no match alerts. The grid row is still taken from that page
            ' afterwards, so the grid must keep listing Net T1.
            web.Submit("cmdFind", "Find", "txtFind", "Nothing Like It")
            Assert.Contains("alert('Term seems not to be in the list')", web.LastPage)
            web.Submit("__EVENTTARGET", RowOf(web.LastPage, "Net T1"), "__EVENTARGUMENT", "")
            web.Submit("__EVENTTARGET", "lnkDelete", "__EVENTARGUMENT", "")
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM TermsTable WHERE Name = 'Net T1'"))
            ' Print writes script that opens the report viewer in a new window.
            web.Submit("__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkClose", "__EVENTARGUMENT", "")
            Assert.Contains("LogoutNavigator();", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub OnlySaveAndUpdateCheckTheTermBoxesInABrowser()
        ' A desktop browser's user agent makes the page render its browser scripts.
        Using web As New WebSession("Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36")
            web.LogIn(User, "Pass1")
            Dim page As String = web.Get("/Terms.aspx")
            ' Print renders as a plain postback, and Find renders as a plain submit button. Only
            ' lnkSave's script names the "Term" validation group.
            Assert.Contains("<a id=""lnkPrint"" href=""javascript:__doPostBack(&#39;lnkPrint&#39;,&#39;&#39;)"">", page)
            Assert.Contains("<input type=""submit"" name=""cmdFind"" value=""Find"" id=""cmdFind"" />", page)
            Assert.Contains("&quot;lnkSave&quot;,&quot;&quot;,null,false,true,false,true,&quot;Term&quot;)", page)
        End Using
    End Sub
End Class
