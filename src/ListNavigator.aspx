<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.ListNavigator" %>
<!DOCTYPE html>
<html>
<head><title>Lists</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlBodyMain" runat="server">
<asp:Panel ID="pnlBody1" runat="server">
    <asp:ImageButton ID="imgEmployee" runat="server" ImageUrl="images/Navigator/employees_75x75.jpg" AlternateText="Employees" /> <asp:Label ID="lblEmployee" runat="server" />
    <asp:ImageButton ID="imgVendor" runat="server" ImageUrl="images/Navigator/Vendor_75x75.jpg" AlternateText="Vendors" /> <asp:Label ID="lblVendor" runat="server" />
    <asp:ImageButton ID="imgClient" runat="server" ImageUrl="images/Navigator/client_75x75.jpg" AlternateText="Clients" /> <asp:Label ID="lblClient" runat="server" />
    <asp:ImageButton ID="ImgbtnCliContact" runat="server" ImageUrl="images/Navigator/ClientContact.jpg" AlternateText="Client Contacts" /> <asp:Label ID="lbltnCliContact" runat="server" />
</asp:Panel>
<asp:Panel ID="pnlBody2" runat="server">
    <asp:ImageButton ID="imgProject" runat="server" ImageUrl="images/Navigator/project_75x75.jpg" AlternateText="Projects" /> <asp:Label ID="lblProject" runat="server" />
    <asp:ImageButton ID="imgAC" runat="server" ImageUrl="images/Navigator/activity_codes_75x75.jpg" AlternateText="Activity Codes" /> <asp:Label ID="lblAC" runat="server" />
    <asp:ImageButton ID="imgECodes" runat="server" ImageUrl="images/Navigator/expense_codes_75x75.jpg" AlternateText="Expense Codes" /> <asp:Label ID="lblEC" runat="server" />
    <asp:ImageButton ID="imgTerms" runat="server" ImageUrl="images/Navigator/Terms_75x75.jpg" AlternateText="Terms" /> <asp:Label ID="lblTerms" runat="server" Text="Terms" />
    <asp:ImageButton ID="imgChartofAccounts" runat="server" ImageUrl="images/Navigator/ChartofAccounts_75x75.jpg" AlternateText="Chart of Accounts" /> <asp:Label ID="lblChartofAccounts" runat="server" Text="Chart of Accounts" />
</asp:Panel>
<asp:Panel ID="pnlBody3" runat="server"><asp:LinkButton ID="lnkSearchRec" runat="server" Text="Search Records" /></asp:Panel>
<asp:Panel ID="pnlBody4" runat="server">
    <asp:LinkButton ID="Linkbutton1" runat="server" Text="How do I create activity codes?" />
    <asp:LinkButton ID="Linkbutton2" runat="server" Text="How do I create expense codes?" />
    <asp:LinkButton ID="Linkbutton4" runat="server" Text="How do I set up web users?" />
    <asp:LinkButton ID="Linkbutton5" runat="server" Text="How do I set up server settings?" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
