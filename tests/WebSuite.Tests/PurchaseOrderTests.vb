Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Purchase orders, their clone, receiving against them and the accounting navigator.</summary>
<Collection("Billing marks")>
Public Class PurchaseOrderTests

    Private Const User As String = "ZPOUSER"

    ''' <summary>
    ''' xUnit builds a new instance for each fact, so this constructor runs before every test here.
    ''' It clears the rows that vendor ZPOV and project POP left behind, then seeds the fixed rows.
    ''' The seeding inserts use ON CONFLICT DO NOTHING or NOT EXISTS, so a rerun keeps the existing
    ''' rows instead of failing.
    ''' </summary>
    Public Sub New()
        AddWebUser(User, "Pass1")
        ' Received rows are found through their detail rows, so this delete must run while those
        ' details still exist. Reversing it with the next line would leave receipts behind for
        ' project POP.
        Db.Execute("DELETE FROM PurchaseOrderReceived WHERE PODetailID IN (SELECT PODetailID FROM PurchaseOrderDetail WHERE ProjectID = 'POP')")
        Db.Execute("DELETE FROM PurchaseOrderDetail WHERE ProjectID = 'POP'")
        Db.Execute("DELETE FROM PurchaseOrder WHERE VendorID = 'ZPOV'")
        ' ReceiveItemsAndCreateTheVendorBill counts time entries, expense entries and vendor bills
        ' for ZPOV exactly, so earlier runs' rows have to go.
        Db.Execute("DELETE FROM TimeEntry WHERE EmployeeID = 'ZPOV'")
        Db.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = 'ZPOV'")
        Db.Execute("DELETE FROM VendorBill WHERE VendorID = 'ZPOV'")
        ' ZPOV is seeded as an Employee row, and the tests type it into the vendor box.
        Db.Execute("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub) VALUES ('ZPOV', 'Order', 'Vendor', 'Active', -1) ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Client (ClientID, ClientCompany, ClientStreet, ClientCity, Status) VALUES ('POC', 'Acme', '1 Main St', 'Springfield', 'Active') ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID, ClientID) VALUES ('POP', 'Orders', 'Active', @p0, 'POC') ON CONFLICT DO NOTHING", User)
        ' The create test expects the rate box to fill with 40 for POA, which is its cost rate and
        ' not its bill rate of 60. For POX it expects 5, the ExpCost.
        Db.Execute("INSERT INTO Activity (ActivityID, ActivityDescription, AC_BillRate, AC_CostRate, IsInActive) VALUES ('POA', 'Setup', 60, 40, 0) ON CONFLICT DO NOTHING")
        Db.Execute("INSERT INTO Expense (ExpID, ExpDescription, ExpCost, IsInActive) VALUES ('POX', 'Paper', 5, 0) ON CONFLICT DO NOTHING")
        ' The term gets a random GUID, so tests look up its id by name in the page's option list.
        Db.Execute("INSERT INTO TermsTable (TermID, Name, GraceDays) SELECT gen_random_uuid(), 'PO Net 15', 15 WHERE NOT EXISTS (SELECT 1 FROM TermsTable WHERE Name = 'PO Net 15')")
    End Sub


    ''' <summary>
    ''' Returns the control name from the first HTML-encoded __doPostBack(&amp;#39;name&amp;#39;
    ''' call whose name matches pattern. The pattern goes into the regex unescaped, so callers can
    ''' add a lookahead that picks the link by its text without capturing it. A failed match yields
    ''' an empty string.
    ''' </summary>
    Private Shared Function Target(ByVal page As String, ByVal pattern As String) As String
        Return Regex.Match(page, "__doPostBack\(&#39;(" & pattern & ")&#39;").Groups(1).Value
    End Function

    ''' <summary>
    ''' Adds an order with two lines: POX at 5 units × rate 4 (20) and POA at 2 units × rate 40
    ''' (80). Each line finds its POID by PONumber, so if two orders shared a number, both would get
    ''' the lines.
    ''' </summary>
    Private Shared Sub AddOrder(ByVal number As String)
        Db.Execute("INSERT INTO PurchaseOrder (POID, PONumber, PODate, VendorID, ClientID, ShipToType, ShipToAddress, IsInActive) VALUES (gen_random_uuid(), @p0, @p1, 'ZPOV', 'POC', 0, '1 Main St', 0)", number, Date.Today)
        Db.Execute("INSERT INTO PurchaseOrderDetail (PODetailID, POID, ProjectID, ItemID, ItemType, Description, Units, Rate) SELECT gen_random_uuid(), POID, 'POP', 'POX', 0, 'Paper', 5, 4 FROM PurchaseOrder WHERE PONumber = @p0", number)
        Db.Execute("INSERT INTO PurchaseOrderDetail (PODetailID, POID, ProjectID, ItemID, ItemType, Description, Units, Rate) SELECT gen_random_uuid(), POID, 'POP', 'POA', 1, 'Setup', 2, 40 FROM PurchaseOrder WHERE PONumber = @p0", number)
    End Sub

    <Fact>
    Public Sub TheLinesProjectListOffersTheShipToClientsProjects()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/PurchaseOrder/PurchaseOrder.aspx")
            web.Submit("__EVENTTARGET", "TxtAjxVendor", "__EVENTARGUMENT", "", "TxtAjxVendor", "ZPOV")
            web.Submit("__EVENTTARGET", "txtShipToAjx", "__EVENTARGUMENT", "", "txtShipToAjx", "POC")
            ' The project-list icon opens its popup through window.open; the tag is captured whole
            ' so the URL can be read from it.
            Dim icon As String = Regex.Match(web.LastPage, "<img id=""ImgListprojectForPoDet""[^>]*>").Value
            ' The regex drops the leading ../ and HtmlDecode turns &amp; back into &. The result
            ' can then be fetched relative to the site root.
            Dim list As String = Net.WebUtility.HtmlDecode(Regex.Match(icon, "window.open\(&#39;\.\./(.*?)&#39;").Groups(1).Value)
            ' The trailing & keeps a longer client id that starts with POC from passing.
            Assert.Contains("ClntID=POC&", list)
            Assert.Contains(">POP<", web.Get("/" & list))
        End Using
    End Sub

    <Fact>
    Public Sub CreateEditAndDeleteAPurchaseOrder()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/PurchaseOrder/PurchaseOrder.aspx")
            ' The page proposes the next PO number. It is kept here to query the saved order and
            ' to reload it later.
            Dim number As String = Box(web.LastPage, "TxtPONOAjx")
            ' Saving before a vendor and ship-to are chosen must fail with the required-fields
            ' message.
            web.Submit("__EVENTTARGET", "LnkSave", "__EVENTARGUMENT", "")
            Assert.Contains("are required fields and cannot be left blank.", web.LastPage)
            ' Setting __EVENTTARGET to a box's own name posts the page back the way that box's
            ' change event would.
            web.Submit("__EVENTTARGET", "TxtAjxVendor", "__EVENTARGUMENT", "", "TxtAjxVendor", "ZPOV")
            web.Submit("__EVENTTARGET", "txtShipToAjx", "__EVENTARGUMENT", "", "txtShipToAjx", "POC")
            ' The address is built from the client's street and city.
            Assert.Equal("1 Main St Springfield", Box(web.LastPage, "txtShipAddress").Trim())
            ' Project and item are posted together because the item lookup fills the rate for that
            ' pair.
            web.Submit("__EVENTTARGET", "txtItemIDajxForPoDet", "__EVENTARGUMENT", "", "txtProjectIDajxForPoDet", "POP", "txtItemIDajxForPoDet", "POA")
            Assert.Equal("40", Box(web.LastPage, "txtrate"))
            web.Submit("__EVENTTARGET", "txtItemIDajxForPoDet", "__EVENTARGUMENT", "", "txtProjectIDajxForPoDet", "POP", "txtItemIDajxForPoDet", "POX")
            Assert.Equal("5", Box(web.LastPage, "txtrate"))
            Dim term As String = Regex.Match(web.LastPage, "<option value=""([0-9a-f-]{36})"">PO Net 15<").Groups(1).Value
            ' The first save creates the order with the chosen term and a POX line of 3 units.
            web.Submit("__EVENTTARGET", "LnkSave", "__EVENTARGUMENT", "", "txtUnits", "3", "TxtDescription", "Paper", "cmbPaymenterm", term)
            Assert.Equal(term, Db.Execute("SELECT TermID FROM PurchaseOrder WHERE PONumber = @p0", number).ToString())
            ' The second save adds a POX line of 2 units. The expected $25.00 is 3 × 5 plus 2 × 5
            ' at POX's rate of 5.
            web.Submit("__EVENTTARGET", "LnkSave", "__EVENTARGUMENT", "", "txtProjectIDajxForPoDet", "POP", "txtItemIDajxForPoDet", "POX", "txtUnits", "2", "TxtDescription", "Toner")
            Assert.Contains("$25.00", web.LastPage)
            ' The lookahead chooses the first grid row whose link text is Select. Only its
            ' GridPODetail$ctlNN$ctl00 name is posted.
            web.Submit("__EVENTTARGET", Target(web.LastPage, "GridPODetail\$ctl\d+\$ctl00(?=&#39;,&#39;&#39;\)"">Select)"), "__EVENTARGUMENT", "")
            ' The selected line is changed to 4 units at rate 6. The count proves exactly one POP
            ' line now holds those values.
            web.Submit("__EVENTTARGET", "lnkUpdate", "__EVENTARGUMENT", "", "txtUnits", "4", "txtrate", "6")
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM PurchaseOrderDetail WHERE ProjectID = 'POP' AND Units = 4 AND Rate = 6"))
            web.Submit("__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            ' A new record must propose a number different from the one just saved.
            web.Submit("__EVENTTARGET", "LnkNewRecord", "__EVENTARGUMENT", "")
            Assert.NotEqual(number, Box(web.LastPage, "TxtPONOAjx"))
            web.Submit("__EVENTTARGET", "LnkBtnViewPO", "__EVENTARGUMENT", "")
            ' Reloading by number fills the vendor and shows links that carry the number, to the
            ' clone page and the attachment page.
            web.Submit("__EVENTTARGET", "TxtBxAjxListPON", "__EVENTARGUMENT", "", "TxtBxAjxListPON", number)
            Assert.Equal("ZPOV", Box(web.LastPage, "TxtAjxVendor"))
            Assert.Contains("POClone.aspx?PONumberToBeCloned=" & number, web.LastPage)
            web.Submit("__EVENTTARGET", "lnkAttachFiles", "__EVENTARGUMENT", "")
            Assert.Contains("FileAttach.aspx?ID=" & number & "&Type=6", web.LastPage)
            ' With two lines left, deleting one leaves a single POP line.
            web.Submit("__EVENTTARGET", Target(web.LastPage, "GridPODetail\$ctl\d+\$ctl00(?=&#39;,&#39;&#39;\)"">Select)"), "__EVENTARGUMENT", "")
            web.Submit("__EVENTTARGET", "lnkDelete", "__EVENTARGUMENT", "")
            Assert.Equal(1L, Db.Execute("SELECT COUNT(*) FROM PurchaseOrderDetail WHERE ProjectID = 'POP'"))
            ' Deleting the last line removes the order row as well, so the order count drops to 0.
            web.Submit("__EVENTTARGET", Target(web.LastPage, "GridPODetail\$ctl\d+\$ctl00(?=&#39;,&#39;&#39;\)"">Select)"), "__EVENTARGUMENT", "")
            web.Submit("__EVENTTARGET", "lnkDelete", "__EVENTARGUMENT", "")
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM PurchaseOrder WHERE PONumber = @p0", number))
            ' Closing answers with the LogoutNavigator script.
            web.Submit("__EVENTTARGET", "LnlClose", "__EVENTARGUMENT", "")
            Assert.Contains("LogoutNavigator();", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub HidingReceivedOrdersFromALaterPageShowsTheFirstPage()
        AddOrder("PO-OP1")
        ' Twenty more orders without lines, PO-R1 to PO-R20, give the list more than one page at
        ' 10 rows. PO-OP1 then sits on the first page.
        Db.Execute("INSERT INTO PurchaseOrder (POID, PONumber, PODate, VendorID, IsInActive) SELECT gen_random_uuid(), 'PO-R' || i, @p0, 'ZPOV', 0 FROM generate_series(1, 20) i", Date.Today)
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/PurchaseOrder/ShowReceiveItems.aspx")
            web.Submit("__EVENTTARGET", "chkShowAll", "__EVENTARGUMENT", "", "chkShowAll", "on")
            ' This picks the pager link whose text is &gt;, which moves the grid to a later page.
            web.Submit("__EVENTTARGET", Target(web.LastPage, "gridShowReceiveItems\$ctl\d+\$ctl\d+(?=&#39;,&#39;&#39;\)"">&gt;<)"), "__EVENTARGUMENT", "")
            ' Post sends only these fields, and chkShowAll is left out as a browser leaves out an
            ' unticked box. The page must return to the first page, where PO-OP1 is listed.
            web.Post("__EVENTTARGET", "chkShowAll", "__EVENTARGUMENT", "", "ddRows", "10")
            Assert.Contains(">PO-OP1<", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub CloneAPurchaseOrderWithItsLines()
        AddOrder("PO-CL1")
        ' Frees the number the second save uses, so the clone can take it.
        Db.Execute("DELETE FROM PurchaseOrder WHERE PONumber = 'PO-CL2'")
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/PurchaseOrder/POClone.aspx?PONumberToBeCloned=PO-CL1")
            Assert.Equal("ZPOV", Box(web.LastPage, "TxtAjxVendor"))
            ' Saving the clone under the source's own number must be refused with the duplicate
            ' alert.
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "TxtPONO", "PO-CL1")
            Assert.Contains("alert('You have entered a duplicate PONumber", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "TxtPONO", "PO-CL2")
            Assert.Contains("window.opener.RefreshOpener()", web.LastPage)
            ' Both of the source's lines must be copied to PO-CL2.
            Assert.Equal(2L, Db.Execute("SELECT COUNT(*) FROM PurchaseOrderDetail d JOIN PurchaseOrder p USING (POID) WHERE p.PONumber = 'PO-CL2' AND d.ProjectID = 'POP'"))
            web.Get("/PurchaseOrder/PurchaseOrder.aspx")
            ' After the clone is saved, PurchaseOrder.aspx opens on the cloned number.
            Assert.Equal("PO-CL2", Box(web.LastPage, "TxtBxAjxListPON"))
        End Using
    End Sub

    <Fact>
    Public Sub ReceiveItemsAndCreateTheVendorBill()
        AddOrder("PO-RC1")
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            ' The accounting navigator opens the explorer tab pnlRI, and that tab's link leads to
            ' ShowReceiveItems.aspx.
            Assert.Contains("OpenTabbedPage(&#39;AccExplorer.aspx&#39;,&#39;ShowReceiveItems&#39;,&#39;pnlRI&#39;)", web.Get("/AccNavigator.aspx"))
            Assert.Contains("showAccExplorerPages('lnkRI','PurchaseOrder/ShowReceiveItems.aspx')", web.Get("/AccExplorer.aspx?tabname=pnlRI"))
            web.Get("/PurchaseOrder/ShowReceiveItems.aspx")
            ' The page is decoded first, so the regex matches plain quotes. The captured link
            ' opens the receive page for PO-RC1 with whatever extra parameters follow it.
            Dim link As String = Regex.Match(Net.WebUtility.HtmlDecode(web.LastPage), "window.open\('\.\./(PurchaseOrder/RecieveItemsCreateVendorBill\.aspx\?ParamPONumber=PO-RC1&[^']*)'").Groups(1).Value
            web.Submit("__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            web.Get("/" & link)
            Assert.Equal("ZPOV", Box(web.LastPage, "TxtAjxVendor"))
            ' Receive puts the first row into edit mode, which shows that row's Update link.
            web.Submit("__EVENTTARGET", Target(web.LastPage, "GridPODetail\$ctl\d+\$ctl00(?=&#39;,&#39;&#39;\)"">Receive)"), "__EVENTARGUMENT", "")
            Dim update As String = Target(web.LastPage, "GridPODetail\$ctl\d+\$ctl00(?=&#39;,&#39;&#39;\)"">Update)")
            ' The units box shares the row prefix of the Update link. For example,
            ' GridPODetail$ctl02$ctl00 becomes GridPODetail$ctl02$TxtBxunitsRcvd. Receiving 1 unit
            ' with the vendor-bill box ticked is expected to make one receipt linked to a bill and
            ' one time or expense entry.
            web.Submit("__EVENTTARGET", update, "__EVENTARGUMENT", "", update.Replace("$ctl00", "$TxtBxunitsRcvd"), "1", "ChkBxCreateVndrBill", "on")
            Const Receipts As String = "SELECT COUNT(*) FROM PurchaseOrderReceived r JOIN PurchaseOrderDetail d USING (PODetailID) JOIN PurchaseOrder p USING (POID) WHERE p.PONumber = 'PO-RC1' AND r.VendorBillID IS NOT NULL"
            Const Entries As String = "SELECT (SELECT COUNT(*) FROM ExpenseLog WHERE EmployeeID = 'ZPOV') + (SELECT COUNT(*) FROM TimeEntry WHERE EmployeeID = 'ZPOV')"
            Assert.Equal(1L, Db.Execute(Receipts))
            Assert.Equal(1L, Db.Execute(Entries))
            web.Submit("__EVENTTARGET", "CheckBox1", "__EVENTARGUMENT", "", "CheckBox1", "on")
            Dim fields As New List(Of String) From {"__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "CheckBox1", "on", "ChkBxCreateVndrBill", "on"}
            ' Each row that renders a ChckApply box gets it ticked with 1 unit received, so this
            ' save receives every line at once.
            For Each m As Match In Regex.Matches(web.LastPage, "name=""(GridPODetail\$ctl\d+)\$ChckApply""")
                fields.AddRange({m.Groups(1).Value & "$ChckApply", "on", m.Groups(1).Value & "$TxtBxunitsRcvd", "1"})
            Next
            web.Submit(fields.ToArray())
            ' Three receipts means this save added two, one per line, on top of the earlier one.
            ' Two vendor bills means one bill per save.
            Assert.Equal(3L, Db.Execute(Receipts))
            Assert.Equal(3L, Db.Execute(Entries))
            Assert.Equal(2L, Db.Execute("SELECT COUNT(*) FROM VendorBill WHERE VendorID = 'ZPOV'"))
            web.Submit("__EVENTTARGET", "LnlClose", "__EVENTARGUMENT", "")
            Assert.Contains("LogoutNavigator();", web.LastPage)
        End Using
    End Sub
End Class
