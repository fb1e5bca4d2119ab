<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Mobile_mNavigator" %>
<!DOCTYPE html>
<html>
<head><title>Web Suite Mobile</title></head>
<body>
<form id="form1" runat="server">
    <asp:Image ID="Image7" runat="server" AlternateText="Web Suite Mobile" /><br />
    <asp:Image ID="Image1" runat="server" AlternateText="" /><a id="lnkTimeViewer" href="mTimeViewer.aspx">Time Entries</a><br />
    <asp:Image ID="Image2" runat="server" AlternateText="" /><a id="lnkExpViewer" href="mExpViewer.aspx">Expenses</a><br />
    <asp:Image ID="Image3" runat="server" AlternateText="" /><a id="lnkAddTime" href="mAddEditTE.aspx">Add Time Entry</a><br />
    <asp:Image ID="Image4" runat="server" AlternateText="" /><a id="lnkAddExpense" href="mAddEditEL.aspx">Add Expense</a><br />
    <asp:Image ID="Image5" runat="server" AlternateText="" /><a id="lnkLogout" href="Default.aspx?Action=Logout">Log Out</a><br />
    <asp:Image ID="Image6" runat="server" AlternateText="" />
</form>
</body>
</html>
