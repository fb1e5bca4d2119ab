Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>List, management and settings navigators, the find page, project clone and security templates.</summary>
Public Class ListsAndSettingsTests

    Private Const User As String = "ZLSUSER"

    Public Sub New()
        AddWebUser(User, "Pass1")
    End Sub

    <Fact>
    Public Sub NavigatorsOpenTheirTabs()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            ' The page is HTML-decoded so the assertions can match the scripts' quotes as plain
            ' text.
            Dim lists As String = Net.WebUtility.HtmlDecode(web.Get("/ListNavigator.aspx"))
            Assert.Contains("OpenTabbedPage('ListExplorer.aspx','Vendor','pnlTabVendor')", lists)
            Assert.Contains("OpenCustomizedPage('Wbfrm_Find.aspx'", lists)
            Assert.Contains("showListExplorerPages('lnkTerms','Terms.aspx')", web.Get("/ListExplorer.aspx?tabname=pnlTerms"))
            Assert.Contains("showManagementExpPages('lnkSettings','SettingsNavigator.aspx')", web.Get("/ManagementNavExplorer.aspx?tabname=pnlTabSettings"))
            web.Get("/SettingsNavigator.aspx")
            ' The settings tile posts back, and the page's reply opens the project filter page.
            web.Submit("__EVENTTARGET", "lnkProjectFilter", "__EVENTARGUMENT", "")
            Assert.Contains("OpenPage('FilterPageProjectBI.aspx','FilterPageProjectBI')", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub ATileTheCodeDisablesCannotBeClicked()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            ' Web Users is SUPERVISOR's only: rendered disabled, so a browser neither runs its script nor posts it.
            Dim settings As String = web.Get("/SettingsNavigator.aspx")
            ' Only the Web Users tile carries the disabled attribute, and the preference tile
            ' keeps its click script.
            Assert.Contains("<input type=""image"" name=""btnWebUsers"" disabled=""disabled""", settings)
            Assert.Contains("<input type=""image"" name=""btnUserPref"" id=""btnUserPref"" onclick=", settings)
        End Using
    End Sub

    <Fact>
    Public Sub ManagementNavigatorLogOutLeavesForTheMainPage()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            ' The log-out image runs LogoutNavigator and returns false, so the click never posts
            ' back.
            Assert.Matches("name=""ImgLogOut""[^>]* onclick=""LogoutNavigator\(\); return false;""", web.Get("/ManagementNavigator.aspx"))
        End Using
    End Sub

    <Fact>
    Public Sub FindRecordsByCriteriaAndClear()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Wbfrm_Find.aspx")
            ' Picking a table refills the field list with that table's columns.
            web.Submit("__EVENTTARGET", "lb_DataTables", "__EVENTARGUMENT", "", "lb_DataTables", "Project")
            Assert.Contains(">ProjectName</option>", web.LastPage)
            ' Searching with no filter ticked is refused with a message.
            web.Submit("__EVENTTARGET", "cmdSearch", "__EVENTARGUMENT", "")
            Assert.Contains("Please select filters to search the data.", web.LastPage)
            ' Clear empties the keyword that was posted with it.
            web.Submit("__EVENTTARGET", "cmdClear", "__EVENTARGUMENT", "", "ckb_1", "on", "txt_keyword1", "Acme")
            Assert.DoesNotContain("value=""Acme""", web.LastPage)
            ' A ticked filter that matches the whole field sends the browser on to the result
            ' page.
            web.Submit("__EVENTTARGET", "cmdSearch", "__EVENTARGUMENT", "", "ckb_1", "on", "txt_keyword1", "P1", "ddl_values", "ProjectID", "cmbMatch1", "Whole Field")
            Assert.Equal("/Wbfrm_result.aspx", web.RedirectedTo.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub CloneAProject()
        ' Both the source and the clone ID are removed first, so a rerun is not stopped by an ID
        ' the last run created.
        Db.Execute("DELETE FROM Project WHERE ProjectID IN ('LSP', 'LSC:01')")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ClientID) VALUES ('LSP', 'Original', 'Active', 'LSCLIENT')")
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Project/ProjectClone.aspx")
            ' The source is given but the new code is not, so the save is refused.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtProjClone", "LSP")
            Assert.Contains("alert('Project code cannot be left blank.')", web.LastPage)
            ' The clone ID joins the code and the phase with a colon, and the client is copied
            ' from the source.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtProjClone", "LSP", "txtCloneCode", "LSC", "txtClonePhase", "01", "txtCloneDescrpt", "Copy")
            Assert.Equal("LSCLIENT", Db.Execute("SELECT ClientID FROM Project WHERE ProjectID = 'LSC:01' AND ProjectName = 'Copy'"))
        End Using
    End Sub

    <Fact>
    Public Sub CloneAProjectWithPhasesUnderAPhase()
        Db.Execute("DELETE FROM Project WHERE ProjectID LIKE 'LSM:%' OR ProjectID LIKE 'LSN:%' OR ProjectID LIKE 'LSN2:%'")
        ' LSM: is the main project, and its phase LSM:1 has two sub-phases of its own.
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ParentProjectID, ProjectIsPhase) VALUES ('LSM:', 'Main', 'Main', NULL, 0), " & _
                   "('LSM:1', 'Design', 'Active', 'LSM:', -1), ('LSM:11', 'Sketches', 'Active', 'LSM:1', -1), ('LSM:12', 'Drawings', 'Active', 'LSM:1', -1)")
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Project/ProjectClone.aspx")
            ' With the phases ticked, the tree under LSM: is copied to the new code LSN.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtProjClone", "LSM:", "txtCloneCode", "LSN", "chkClonePhase", "on")
        End Using
        ' The Design copy's new ID is read here because its own phases must point to it as their
        ' parent.
        Dim design As Object = Db.Execute("SELECT ProjectID FROM Project WHERE ProjectID LIKE 'LSN:_%' AND ProjectName = 'Design' AND ParentProjectID = 'LSN:'")
        ' Both sub-phases of Design are cloned under the new Design, and not under the main
        ' project.
        Assert.Equal(2L, Db.Execute("SELECT COUNT(*) FROM Project WHERE ProjectID LIKE 'LSN:_%' AND ParentProjectID = @p0 AND ProjectName IN ('Sketches', 'Drawings')", design))
        ' A phase whose new ID is taken stops the clone with the database's own reason.
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('LSN2:1', 'Taken', 'Active')")
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Project/ProjectClone.aspx")
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtProjClone", "LSM:", "txtCloneCode", "LSN2", "chkClonePhase", "on")
            Assert.Contains("<div class=""basix"">", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub SaveLoadAndDeleteSecurityTemplates()
        Db.Execute("DELETE FROM SecurityTable WHERE EmployeeID = 'ZLSSEC'")
        Db.Execute("DELETE FROM EmpSecurityTemplate WHERE SettingName IN ('Custom', 'Default', 'LS Billing')")
        Db.Execute("INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub) VALUES ('ZLSSEC', 'Secured', 'Active', 0) ON CONFLICT DO NOTHING")
        ' Module 0 begins with KEY, and every field after it is a flag.
        Db.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'ZLSSEC', 'KEY|1|1|0|'), (44, 'ZLSSEC', '|1|0|1|')")
        ' Each template's module 0 row begins with X instead of a key.
        Db.Execute("INSERT INTO EmpSecurityTemplate (ModuleID, SettingName, Settings) VALUES (0, 'Default', 'X|1|1|1|'), (44, 'Default', '|1|1|1|'), (0, 'LS Billing', 'X|0|0|1|')")
        Using web As New WebSession()
            ' The extra query part makes ZLSSEC the user whose security the page edits.
            web.LogIn(User, "Pass1", "&SUser=ZLSSEC")
            web.Get("/Security/SecuritySettingsPage.aspx")
            ' Saving as Custom copies the user's current settings into a new template.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "cmdTemplate", "Custom")
            Assert.Equal("|1|0|1|", Db.Execute("SELECT Settings FROM EmpSecurityTemplate WHERE SettingName = 'Custom' AND ModuleID = 44"))
            web.Get("/Security/SecuritySettingsPage.aspx")
            web.Submit("__EVENTTARGET", "lnkLoad", "__EVENTARGUMENT", "", "cmdTemplate", "LS Billing")
            ' Loading a template keeps the user's leading KEY and takes the flags from the
            ' template: X|0|0|1| becomes KEY|0|0|1|.
            Assert.Equal("KEY|0|0|1|", Db.Execute("SELECT Settings FROM SecurityTable WHERE EmployeeID = 'ZLSSEC' AND ModuleID = 0"))
            Assert.Equal("LS Billing", Db.Execute("SELECT EmpNSS FROM Employee WHERE EmployeeID = 'ZLSSEC'"))
            web.Get("/Security/SecuritySettingsPage.aspx")
            ' The Default template cannot be deleted.
            web.Submit("__EVENTTARGET", "lnkDel", "__EVENTARGUMENT", "", "cmdTemplate", "Default")
            Assert.Contains("alert('Cannot delete the standard Security Template .')", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkDel", "__EVENTARGUMENT", "", "cmdTemplate", "LS Billing")
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM EmpSecurityTemplate WHERE SettingName = 'LS Billing'"))
            ' After LS Billing is deleted, the user's flags match the Default template
            ' (KEY|1|1|1|).
            Assert.Equal("KEY|1|1|1|", Db.Execute("SELECT Settings FROM SecurityTable WHERE EmployeeID = 'ZLSSEC' AND ModuleID = 0"))
            web.Submit("__EVENTTARGET", "lnkClose", "__EVENTARGUMENT", "")
            Assert.Contains("LogoutNavigator();", web.LastPage)
        End Using
    End Sub
End Class
