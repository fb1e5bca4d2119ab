<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.wbFrmMain" %>
<!DOCTYPE html>
<html>
<head><title>Web Suite</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlHdrMain" runat="server">
    <asp:Panel ID="pnlHdrTop" runat="server">
        <asp:Label ID="lblCompany" runat="server" /> <asp:Label ID="lblUser" runat="server" /> <asp:Label ID="lblVersion" runat="server" />
        <asp:Label ID="lblMessage" runat="server" /><asp:Label ID="lblMessage2" runat="server" /><asp:Label ID="lblMessage3" runat="server" />
        <asp:LinkButton ID="lnkLicense" runat="server" Text="License" />
    </asp:Panel>
    <asp:Panel ID="pnlHdrLogo" runat="server" />
    <asp:Panel ID="pnlHdrBottom" runat="server">
        <asp:Panel ID="pnlTabHome" runat="server"><asp:LinkButton ID="lnkTimeExpense" runat="server" Text="Time &amp; Expense" /></asp:Panel>
        <asp:Panel ID="pnlTabList" runat="server"><asp:LinkButton ID="lnkList" runat="server" Text="Lists" /></asp:Panel>
        <asp:Panel ID="pnlTabClient" runat="server"><asp:LinkButton ID="lnkBilling" runat="server" Text="Billing" /></asp:Panel>
        <asp:Panel ID="pnlTabBM" runat="server"><asp:LinkButton ID="lnkManagement" runat="server" Text="Management" /></asp:Panel>
        <asp:Panel ID="pnlTabReports" runat="server"><asp:LinkButton ID="lnkReports" runat="server" Text="Reports" /></asp:Panel>
        <asp:Panel ID="pnlTabSettings" runat="server"><asp:LinkButton ID="lnkSettings" runat="server" Text="Settings" /></asp:Panel>
        <asp:Panel ID="pnlAccounting" runat="server"><asp:LinkButton ID="lnkbtnAccounting" runat="server" Text="Accounting" /></asp:Panel>
        <asp:Panel ID="pnlLogOut" runat="server"><asp:ImageButton ID="cmdLogOut" runat="server" AlternateText="Log Out" /><asp:LinkButton ID="lnkLogout" runat="server" Text="Log Out" /></asp:Panel>
    </asp:Panel>
    <asp:Label ID="lblMainMessage" runat="server" />
    <asp:Panel ID="pnlEvalAlert" runat="server">
        <asp:Label ID="lblEvalMsg" runat="server" />
        <asp:LinkButton ID="lnkReadyToBuy" runat="server" Text="Ready to Buy" />
    </asp:Panel>
</asp:Panel>
<asp:Panel ID="pnliFrame" runat="server"><iframe id="objiframe" name="objiframe" style="width:100%;height:600px"></iframe></asp:Panel>
</form>
</body>
</html>
