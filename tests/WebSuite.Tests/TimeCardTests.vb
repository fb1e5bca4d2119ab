Imports Xunit

''' <summary>The time card (TimeExpense/TC2.aspx) and the submit page it hands on to.</summary>
Public Class TimeCardTests

    ''' <summary>
    ''' This is the base employee ID. Most tests append one letter (S, K, R, U, V, A) so that their
    ''' TimeEntry rows never collide.
    ''' </summary>
    Private Const User As String = "TCARD"

    Public Sub New()
        AddWebUser(User, "Pass1")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('TCP1', 'Time card project', 'Active') ON CONFLICT DO NOTHING")
        ' TCDESIGN bills at 120 and costs 60. The bill rate is what the first save is expected to
        ' copy onto the entry.
        Db.Execute("INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable, AC_BillRate, AC_CostRate, IsInActive) VALUES ('TCDESIGN', 'Design', -1, 120, 60, 0) ON CONFLICT DO NOTHING")
    End Sub

    ' The time card in add mode for the user, as after choosing the user in the box.
    Private Shared Function OpenTimeCard(ByVal web As WebSession, Optional ByVal person As String = User) As String
        ' Logs in, loads the time card and posts txtEmpProj to choose the person. The returned
        ' page is the card ready for entries.
        web.LogIn(person, "Pass1")
        web.Get("/TimeExpense/TC2.aspx")
        Return web.Post("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", person)
    End Function

    Private Shared Function Entry(ByVal web As WebSession, ByVal target As String, ByVal hours As String, ByVal description As String,
                                  Optional ByVal person As String = User, Optional ByVal activity As String = "TCDESIGN", Optional ByVal submit As Boolean = False) As String
        ' Every entry goes to project TCP1 on 14 December 2026, chosen through the month, day and
        ' year dropdowns.
        Dim fields As New List(Of String) From {"__EVENTTARGET", target, "__EVENTARGUMENT", "", "txtEmpProj", person, "txtEmpProj2", "TCP1", "txtActivity", activity,
                        "txtTEDescription", description, "txtaHours", hours, "ddMonth2", "12", "ddDay2", "14", "ddYear2", "2026"}
        ' An unticked checkbox sends nothing in a form post, so chkSubmit is added only when
        ' submit is True.
        If submit Then fields.AddRange({"chkSubmit", "on"})
        Return web.Post(fields.ToArray())
    End Function

    ' From the time card's listed entries, submits them to the person themself.
    Private Shared Sub SubmitToSelf(ByVal web As WebSession, ByVal person As String)
        ' Clicking lnkSubmit leads to the submit page, whose cmbEmp option values begin with the
        ' employee ID and " |.". The regex takes the first option for person.
        web.Click("lnkSubmit")
        Dim chosen As String = System.Text.RegularExpressions.Regex.Match(web.LastPage, "<option[^>]*value=""(" & person & " \|\.[^""]*)""").Groups(1).Value
        ' Choosing rbSubmitTo with that option submits the listed entries to the person themself.
        web.Post("__EVENTTARGET", "lnkOK", "__EVENTARGUMENT", "", "SubmitAction", "rbSubmitTo", "cmbEmp", chosen)
    End Sub

    <Fact>
    Public Sub AddUpdateAndDeleteATimeEntry()
        ' The base user's entries are cleared here, because the constructor does not clear
        ' TimeEntry.
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID = @p0", User)
        Using web As New WebSession()
            OpenTimeCard(web)
            ' An empty description counts as a missing required field, so nothing is saved.
            Entry(web, "lnkSave", "2.5", "")
            Assert.Contains("alert('Please enter required fields.')", web.LastPage)
            Entry(web, "lnkSave", "2.5", "Drawings")
            Assert.Contains("alert('Data Saved Successfully.')", web.LastPage)
            ' The entry takes the activity's bill rate of 120.
            Assert.Equal(120D, CDec(Db.Execute("SELECT TEBillRate FROM TimeEntry WHERE EmployeeID = @p0 AND ActivityID = 'TCDESIGN' AND TEDate = '2026-12-14'", User)))
            ' The week grid shows the entry; its day cell opens it for editing.
            Assert.Contains(">TCDESIGN<", web.LastPage)
            ' Changing the rows per page to 20 must still list the entry.
            web.Post("__EVENTTARGET", "ddRows", "__EVENTARGUMENT", "", "ddRows", "20")
            Assert.Contains(">TCDESIGN<", web.LastPage)
            ' gridTE$ctl01$ctl01 is the day cell that loads the entry into the edit boxes.
            ' lnkUpdate and lnkDelete below act on the entry loaded this way.
            web.Post("__EVENTTARGET", "gridTE$ctl01$ctl01", "__EVENTARGUMENT", "")
            Entry(web, "lnkUpdate", "4", "Drawings v2")
            Assert.Contains("alert('Data Updated Successfully.')", web.LastPage)
            Assert.Equal("Drawings v2", Db.Execute("SELECT TEDescription FROM TimeEntry WHERE EmployeeID = @p0", User))
            Assert.Equal(4D, CDec(Db.Execute("SELECT aHours FROM TimeEntry WHERE EmployeeID = @p0", User)))
            web.Post("__EVENTTARGET", "gridTE$ctl01$ctl01", "__EVENTARGUMENT", "")
            ' Cancel drops the loaded entry, which disables Update again.
            web.Click("lnkCancelAll")
            Assert.Contains("<a disabled=""disabled"" id=""lnkUpdate""", web.LastPage)
            web.Post("__EVENTTARGET", "gridTE$ctl01$ctl01", "__EVENTARGUMENT", "")
            ' The entry must be loaded again before Delete, because Cancel cleared it.
            web.Click("lnkDelete")
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM TimeEntry WHERE EmployeeID = @p0", User))
            web.Click("lnkClose")
            Assert.Contains("LogoutNavigator();", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub SubmitTheWeekToAPersonAndReturnToTheTimeCard()
        ' TCARDS has its own entries, so its ApprovalStatus checks see only this test's row.
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID = @p0", User & "S")
        AddWebUser(User & "S", "Pass1")
        Using web As New WebSession()
            web.LogIn(User & "S", "Pass1")
            web.Get("/TimeExpense/TC2.aspx")
            web.Post("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", User & "S")
            ' This saves one hour without ticking chkSubmit, so the entry starts out unsubmitted.
            web.Post("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpProj", User & "S", "txtEmpProj2", "TCP1", "txtActivity", "TCDESIGN",
                     "txtTEDescription", "Review", "txtaHours", "1", "ddMonth2", "12", "ddDay2", "14", "ddYear2", "2026")
            web.Click("lnkSubmit")
            Assert.Equal("/TimeExpense/SubmitForm.aspx", web.RedirectedTo.AbsolutePath)
            ' This picks the submit page's option for TCARDS itself.
            Dim person As String = System.Text.RegularExpressions.Regex.Match(web.LastPage, "<option[^>]*value=""(" & User & "S \|\.[^""]*)""").Groups(1).Value
            web.Post("__EVENTTARGET", "lnkOK", "__EVENTARGUMENT", "", "SubmitAction", "rbSubmitTo", "cmbEmp", person)
            Assert.Equal("/TimeExpense/TC2.aspx", web.RedirectedTo.AbsolutePath)
            ' A submitted entry has ApprovalStatus 1.
            Assert.Equal(1, Db.Execute("SELECT ApprovalStatus FROM TimeEntry WHERE EmployeeID = @p0", User & "S"))
            ' The person it went to sees the entries awaiting approval on the navigator and opens them.
            Dim navigator As String = web.Get("/TENavigator.aspx")
            ' The navigator offers the waiting entries as an option whose value ends in TE and
            ' whose text counts "1 Time Entries.".
            Dim waiting As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(navigator, "<option value=""(" & User & "S \|\.[^""]*TE)"">[^<]*1 Time Entries\.</option>")
            Assert.True(waiting.Success)
            ' Posting that option as TEList opens the time and expense sheet tab.
            web.Post("TEList", waiting.Groups(1).Value)
            Assert.Contains("OpenTabbedPage('TimeExpense/TimeandExpense.aspx','SheetView','pnlTabSheetView')", web.LastPage)
        End Using
    End Sub
    <Fact>
    Public Sub AnEntrySavedAsSubmittedCanThenBeSubmittedToAPerson()
        Dim person As String = User & "K"
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID = @p0", person)
        AddWebUser(person, "Pass1")
        Using web As New WebSession()
            OpenTimeCard(web, person)
            ' Saving with chkSubmit ticked stores the entry already submitted (status 1).
            Entry(web, "lnkSave", "1", "Sent", person, submit:=True)
            Assert.Equal(1, Db.Execute("SELECT ApprovalStatus FROM TimeEntry WHERE EmployeeID = @p0", person))
            SubmitToSelf(web, person)
            Assert.Equal("/TimeExpense/TC2.aspx", web.RedirectedTo.AbsolutePath)
            ' The ::text cast makes the query return a string that can be compared with the ID.
            ' Submitting to a person records that person in ApprovedBy.
            Assert.Equal(person, Db.Execute("SELECT ApprovedBy::text FROM TimeEntry WHERE EmployeeID = @p0", person))
        End Using
    End Sub

    <Fact>
    Public Sub SubmittingAgainToTheSamePersonKeepsTheEntriesSubmitted()
        Dim person As String = User & "R"
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID = @p0", person)
        AddWebUser(person, "Pass1")
        ' The entry is seeded unsubmitted (status 0, not posted) on 14 December 2026, with no
        ' visit to the page.
        Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEPosted, ApprovalStatus) VALUES (gen_random_uuid(), @p0, 'TCP1', 'TCDESIGN', '2026-12-14', 1, 1, 0, 0)", person)
        Using web As New WebSession()
            web.LogIn(person, "Pass1")
            For Each ls_Time As String In {"first", "second"}
                web.Get("/TimeExpense/TC2.aspx")
                ' The date dropdowns pick the week of 14 December 2026 so that the seeded entry is
                ' listed before Refresh.
                web.Submit("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", person, "ddMonth", "12", "ddDay", "14", "ddYear", "2026")
                web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "")
                SubmitToSelf(web, person)
                ' After the first pass the status is 1, and a second submission to the same person
                ' must leave it at 1.
                Assert.Equal(1, Db.Execute("SELECT ApprovalStatus FROM TimeEntry WHERE EmployeeID = @p0", person))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AnUpdateToAnActivityThatDoesNotExistIsRefused()
        Dim person As String = User & "U"
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID = @p0", person)
        AddWebUser(person, "Pass1")
        Using web As New WebSession()
            OpenTimeCard(web, person)
            Entry(web, "lnkSave", "2", "Layout", person)
            web.Post("__EVENTTARGET", "gridTE$ctl01$ctl01", "__EVENTARGUMENT", "")
            ' TCNONE was never inserted, so the update must be refused.
            Entry(web, "lnkUpdate", "2", "Layout", person, "TCNONE")
            Assert.Contains("alert('The activity ID entered does not exist.')", web.LastPage)
            ' The stored activity must still be TCDESIGN.
            Assert.Equal("TCDESIGN", Db.Execute("SELECT ActivityID::text FROM TimeEntry WHERE EmployeeID = @p0", person))
        End Using
    End Sub

    <Fact>
    Public Sub ViewByProjectOrVendorAndMoveBetweenWeeks()
        Dim person As String = User & "V"
        AddWebUser(person, "Pass1")
        ' Rows are cleared by project, because this test seeds entries for two employees on TCP2.
        Db.Execute("DELETE FROM TimeEntry WHERE ProjectID = 'TCP2'")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('TCP2', 'Viewed by project', 'Active') ON CONFLICT DO NOTHING")
        ' IsSub -1 marks TCVEND as a vendor, so the Vendor view can select it.
        Db.Execute("INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub) VALUES ('TCVEND', 'Vendor', 'Active', -1) ON CONFLICT DO NOTHING")
        ' The two entries are eight days apart (14 and 22 December), so they never fall in the
        ' same week.
        Db.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEPosted, ApprovalStatus) VALUES (gen_random_uuid(), @p0, 'TCP2', 'TCDESIGN', '2026-12-14', 2, 2, 0, 0), (gen_random_uuid(), 'TCVEND', 'TCP2', 'TCDESIGN', '2026-12-22', 3, 3, 0, 0)", person)
        Using web As New WebSession()
            web.LogIn(person, "Pass1")
            web.Get("/TimeExpense/TC2.aspx")
            ' Switching to the Project view makes txtEmpProj take a project ID, and the grid then
            ' lists employees.
            web.Submit("__EVENTTARGET", "cmbViewBy", "__EVENTARGUMENT", "", "cmbViewBy", "Project")
            web.Submit("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", "TCP2", "ddMonth", "12", "ddDay", "14", "ddYear", "2026")
            web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "")
            Assert.Contains("<td>" & person & "</td>", web.LastPage)
            Assert.DoesNotContain("<td>TCVEND</td>", web.LastPage)
            ' A Calendar postback carries the chosen day as days since 1 January 2000. For 22
            ' December 2026 that is 9852.
            web.Submit("__EVENTTARGET", "Calendar1", "__EVENTARGUMENT", (New Date(2026, 12, 22) - New Date(2000, 1, 1)).Days.ToString())
            web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "")
            Assert.Contains("<td>TCVEND</td>", web.LastPage)
            ' The previous week holds only the person's row, and lnkNext then brings back the
            ' vendor's.
            web.Submit("__EVENTTARGET", "lnkPrevious", "__EVENTARGUMENT", "")
            Assert.DoesNotContain("<td>TCVEND</td>", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkNext", "__EVENTARGUMENT", "")
            Assert.Contains("<td>TCVEND</td>", web.LastPage)
            ' In the Vendor view the grid lists TCVEND's projects.
            web.Submit("__EVENTTARGET", "cmbViewBy", "__EVENTARGUMENT", "", "cmbViewBy", "Vendor")
            web.Submit("__EVENTTARGET", "txtEmpProj", "__EVENTARGUMENT", "", "txtEmpProj", "TCVEND")
            web.Submit("__EVENTTARGET", "lnkRefresh", "__EVENTARGUMENT", "")
            Assert.Contains("<td>TCP2</td>", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkPrevious", "__EVENTARGUMENT", "")
            Assert.DoesNotContain("<td>TCP2</td>", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub ApproveRejectAndUnsubmitThroughTheSubmitPage()
        Dim person As String = User & "A"
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID = @p0", person)
        AddWebUser(person, "Pass1")
        ' The vendor row must exist for the submit page to offer TCVEND.
        Db.Execute("INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub) VALUES ('TCVEND', 'Vendor', 'Active', -1) ON CONFLICT DO NOTHING")
        Using web As New WebSession()
            OpenTimeCard(web, person)
            Entry(web, "lnkSave", "1", "Checked", person)
            web.Submit("__EVENTTARGET", "lnkSubmit", "__EVENTARGUMENT", "")
            ' The submit page lists the vendor, and it still does after the box is ticked.
            Assert.Contains("TCVEND |. ", web.LastPage)
            web.Submit("__EVENTTARGET", "chk_ShowVendors", "__EVENTARGUMENT", "", "chk_ShowVendors", "on")
            Assert.Contains("TCVEND |. ", web.LastPage)
            ' This keeps whichever cmbEmp option is selected, so that the next post sends a valid
            ' choice.
            Dim chosen As String = System.Text.RegularExpressions.Regex.Match(web.LastPage, "<select name=""cmbEmp""[^>]*>\s*<option selected=""selected"" value=""([^""]*)""").Groups(1).Value
            ' chk_ShowVendors is left out of this post, which unticks it, so the vendor drops out
            ' of the list.
            web.Post("__EVENTTARGET", "chk_ShowVendors", "__EVENTARGUMENT", "", "SubmitAction", "rbSubmitTo", "cmbEmp", chosen)
            Assert.DoesNotContain("TCVEND |. ", web.LastPage)
            ' Cancel returns to the time card without changing the entry (still 0/0).
            web.Submit("__EVENTTARGET", "lnkCancel", "__EVENTARGUMENT", "")
            Assert.Equal("/TimeExpense/TC2.aspx", web.RedirectedTo.AbsolutePath)
            ' The query returns ApprovalStatus and TEPosted as one string, for example "2/-1".
            Const Status As String = "SELECT ApprovalStatus || '/' || TEPosted FROM TimeEntry WHERE EmployeeID = @p0"
            Assert.Equal("0/0", Db.Execute(Status, person))
            ' Approve must give status 2 and posted -1, Reject 4 and not posted, and Unsubmit 0
            ' and not posted.
            For Each action As String() In {New String() {"rbApprove", "2/-1"}, New String() {"rbReject", "4/0"}, New String() {"rbUnSubmit", "0/0"}}
                ' Approve runs first, from the unsubmitted state. Before Reject and Unsubmit the
                ' row is reset to submitted and unposted (1/0), since the previous action changed
                ' it.
                If action(0) <> "rbApprove" Then Db.Execute("UPDATE TimeEntry SET ApprovalStatus = 1, TEPosted = 0 WHERE EmployeeID = @p0", person)
                web.Submit("__EVENTTARGET", "lnkSubmit", "__EVENTARGUMENT", "")
                web.Post("__EVENTTARGET", "lnkOK", "__EVENTARGUMENT", "", "SubmitAction", action(0))
                Assert.Equal("/TimeExpense/TC2.aspx", web.RedirectedTo.AbsolutePath)
                Assert.Equal(action(1), Db.Execute(Status, person))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PickListIconsShowAndTheActivityPickFlagIsOnThePage()
        Using web As New WebSession()
            Dim page As String = OpenTimeCard(web)
            ' Each of the three boxes must render its pick-list icon.
            For Each ls_Icon As String In {"lstcmbEmp1", "lstcmbEmp2", "lstActivity"}
                Assert.Matches("<img id=""" & ls_Icon & """[^>]* alt=""List""", page)
            Next
            ' The activity pick sets the flag that the activity box's focus reads.
            Assert.Contains("document.getElementById(&#39;HdnDoPostBkActLst&#39;).value=1", page)
            ' The hidden field that the pick script writes must exist on the page.
            Assert.Contains("<input type=""hidden"" id=""HdnDoPostBkActLst""", page)
        End Using
    End Sub
End Class
