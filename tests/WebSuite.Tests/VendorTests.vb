Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The vendor list and form (Vendor/Vendor.aspx) and the vendor history.</summary>
Public Class VendorTests

    Private Const User As String = "VENDUSER"

    Public Sub New()
        AddWebUser(User, "Pass1")
        ' Deleting this user's BQSTable rows gives every test the same starting state for this
        ' user.
        Db.Execute("DELETE FROM BQSTable WHERE UserID = @p0", User)
        Db.Execute("DELETE FROM Employee WHERE EmployeeID LIKE 'VT%'")
        ' Fifteen vendors VT01 to VT15 are inserted after the delete, so no conflict can arise.
        ' VT02 alone is Inactive, which gives the status filter something to hide.
        Db.Execute("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub) SELECT 'VT' || lpad(i::text, 2, '0'), 'Vendor', 'No ' || i, CASE WHEN i = 2 THEN 'Inactive' ELSE 'Active' END, -1 FROM generate_series(1, 15) i")
    End Sub


    Private Shared Function Rows(ByVal page As String) As Integer
        ' This counts data rows by their first-cell postback links. ctl01 is the header row and is
        ' excluded, and the link must be followed by another cell.
        Return Regex.Matches(page, "__doPostBack\(&#39;gridEmp\$ctl(?!01\$)\d+\$ctl00&#39;,&#39;&#39;\)""[^>]*>[^<]+</a></td><td>").Count
    End Function

    <Fact>
    Public Sub ListPageAndSortVendors()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Vendor/Vendor.aspx")
            ' The list starts at 10 rows per page.
            Assert.Equal(10, Rows(web.LastPage))
            web.Submit("__EVENTTARGET", "ddRows", "__EVENTARGUMENT", "", "ddRows", "50")
            Dim all As Integer = Rows(web.LastPage)
            ' With 50 per page, the fifteen VT vendors alone make more than 10 rows.
            Assert.True(all > 10)
            Assert.Contains(">VT02</a>", web.LastPage)
            ' Ticking chk_Status hides the inactive VT02 but keeps active vendors such as VT03.
            web.Submit("__EVENTTARGET", "chk_Status", "__EVENTARGUMENT", "", "chk_Status", "on")
            Assert.DoesNotContain(">VT02</a>", web.LastPage)
            Assert.Contains(">VT03</a>", web.LastPage)
            web.Submit("__EVENTTARGET", "gridEmp$ctl01$ctl00", "__EVENTARGUMENT", "")
            ' Row ctl02 is the first data row, and its link text is the first listed ID.
            Dim first As String = Regex.Match(web.LastPage, "gridEmp\$ctl02\$ctl00&#39;,&#39;&#39;\)""[^>]*>([^<]+)<").Groups(1).Value
            web.Submit("__EVENTTARGET", "gridEmp$ctl01$ctl00", "__EVENTARGUMENT", "")
            Assert.NotEqual(first, Regex.Match(web.LastPage, "gridEmp\$ctl02\$ctl00&#39;,&#39;&#39;\)""[^>]*>([^<]+)<").Groups(1).Value)
            web.Submit("__EVENTTARGET", "ddRows", "__EVENTARGUMENT", "", "ddRows", "10")
            first = Regex.Match(web.LastPage, "gridEmp\$ctl02\$ctl00&#39;,&#39;&#39;\)""[^>]*>([^<]+)<").Groups(1).Value
            ' The pager's ">" link (next page) has a name ending in ctl01. The next page must hold
            ' 1 to 10 rows, none of them the first ID of the page before.
            web.Submit("__EVENTTARGET", Regex.Match(web.LastPage, "(gridEmp\$ctl\d+\$ctl01)&#39;,&#39;&#39;\)"">&gt;").Groups(1).Value, "__EVENTARGUMENT", "")
            Assert.InRange(Rows(web.LastPage), 1, 10)
            Assert.DoesNotContain(">" & first & "</a>", web.LastPage)
        End Using
    End Sub

    <Fact>
    Public Sub AddFindUpdateAndDeleteAVendor()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Vendor/Vendor.aspx")
            web.Submit("__EVENTTARGET", "lnkNew", "__EVENTARGUMENT", "")
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "")
            Assert.Contains("alert('Vendor ID is a required field and cannot be left blank.')", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkSave", "__EVENTARGUMENT", "", "txtEmpID", "VTNEW", "txtEmpFName", "Nora", "txtEmpLName", "Vance", "txtEmpBR", "80", "txtEmpCR", "50")
            ' A saved vendor gets IsSub -1, read back as a Short, and the posted bill rate of 80.
            Assert.Equal(-1S, Db.Execute("SELECT IsSub FROM Employee WHERE EmployeeID = 'VTNEW' AND EmpBillRate = 80"))
            web.Submit("cmdFind", "Find", "txtFind", "VTNEW")
            Assert.Equal("Nora", Box(web.LastPage, "txtEmpFName"))
            web.Submit("__EVENTTARGET", "lnkUpdate", "__EVENTARGUMENT", "", "txtEmpFName", "Norah")
            Assert.Equal("Norah", Db.Execute("SELECT EmpFName FROM Employee WHERE EmployeeID = 'VTNEW'"))
            web.Submit("cmdFind", "Find", "txtFind", "NOSUCH")
            Assert.Contains("alert('No vendor was found with this ID.')", web.LastPage)
            web.Submit("cmdFind", "Find", "txtFind", "VTNEW")
            web.Submit("__EVENTTARGET", "lnkCancel", "__EVENTARGUMENT", "")
            ' Cancel empties the form that Find had loaded.
            Assert.Equal("", Box(web.LastPage, "txtEmpFName"))
            web.Submit("cmdFind", "Find", "txtFind", "VTNEW")
            web.Submit("__EVENTTARGET", "lnkDelete", "__EVENTARGUMENT", "")
            Assert.Equal(0L, Db.Execute("SELECT COUNT(*) FROM Employee WHERE EmployeeID = 'VTNEW'"))
        End Using
    End Sub

    <Fact>
    Public Sub AnUpdateWithABlankOverheadMultiplierStoresOne()
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Vendor/Vendor.aspx")
            web.Submit("cmdFind", "Find", "txtFind", "VT04")
            web.Submit("__EVENTTARGET", "lnkUpdate", "__EVENTARGUMENT", "", "txtOverHeadMult", "")
            ' A blank overhead multiplier on update is stored as 1.
            Assert.Equal(1D, CDec(Db.Execute("SELECT OverheadFactor FROM Employee WHERE EmployeeID = 'VT04'")))
        End Using
    End Sub

    <Fact>
    Public Sub HistoryAttachPrintConvertAndClose()
        Db.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = 'VT01'")
        Db.Execute("DELETE FROM VendorBill WHERE VendorID = 'VT01'")
        Db.Execute("DELETE FROM PurchaseOrder WHERE VendorID = 'VT01'")
        ' RETURNING gives the new bill's ID, which the history link checked below must carry.
        Dim bill As Object = Db.Execute("INSERT INTO VendorBill (VendorBillID, BillNumber, BillDate, BillDueDate, VendorID) VALUES (gen_random_uuid(), 'VT-B1', @p0, @p0, 'VT01') RETURNING VendorBillID", Date.Today)
        ' One unit at 75 makes the bill's $75.00 total in the history.
        Db.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELChgAmt, VendorBillID) VALUES (gen_random_uuid(), 'VT01', 'VTP', 'VTX', @p0, 1, 75, 75, @p1)", Date.Today, bill)
        Db.Execute("INSERT INTO PurchaseOrder (POID, PONumber, PODate, VendorID) VALUES (gen_random_uuid(), 'VT-PO1', @p0, 'VT01')", Date.Today)
        ' A detail of 2 units at 50 makes the purchase order's $100.00 total.
        Db.Execute("INSERT INTO PurchaseOrderDetail (PODetailID, POID, Units, Rate) SELECT gen_random_uuid(), POID, 2, 50 FROM PurchaseOrder WHERE PONumber = 'VT-PO1'")
        Using web As New WebSession()
            web.LogIn(User, "Pass1")
            web.Get("/Vendor/Vendor.aspx")
            web.Submit("cmdFind", "Find", "txtFind", "VT01")
            Assert.Contains("window.open('frmVendorHistory.aspx'", Net.WebUtility.HtmlDecode(web.LastPage))
            web.Submit("__EVENTTARGET", "lnkAttachFiles", "__EVENTARGUMENT", "")
            ' Vendors attach files with Type=5.
            Assert.Contains("window.open('../FileAttach/FileAttach.aspx?ID=VT01&Type=5'", web.LastPage)
            web.Submit("__EVENTTARGET", "lnkPrint", "__EVENTARGUMENT", "")
            Assert.Contains("window.open('/WebiReports/Report_View.aspx'", web.LastPage)
            web.Submit("cmdFind", "Find", "txtFind", "VT03")
            web.Submit("__EVENTTARGET", "lnkCovertToEmp", "__EVENTARGUMENT", "")
            Assert.Contains("alert('Vendor Converted to Employee Sucessfully.')", web.LastPage)
            ' After the conversion VT03 has IsSub 0.
            Assert.Equal(0S, Db.Execute("SELECT IsSub FROM Employee WHERE EmployeeID = 'VT03'"))
            web.Submit("__EVENTTARGET", "lnkClose", "__EVENTARGUMENT", "")
            Assert.Contains("LogoutNavigator();", web.LastPage)
            web.Get("/Vendor/Vendor.aspx")
            web.Submit("cmdFind", "Find", "txtFind", "VT01")
            ' The history page is fetched right after VT01 is found, with no vendor in its URL,
            ' and it must show VT01's bill and purchase order.
            Dim history As String = web.Get("/Vendor/frmVendorHistory.aspx")
            Assert.Contains("<td>VT-B1</td>", history)
            Assert.Contains("frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & bill.ToString(), history)
            Assert.Contains("PurchaseOrder.aspx?PONumberFrmVendorHistory=VT-PO1", history)
            Assert.Contains("Total: $75.00", history)
            Assert.Contains("Total: $100.00", history)
        End Using
    End Sub
End Class
