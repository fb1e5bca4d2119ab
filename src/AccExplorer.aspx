<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.AccExplorer" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Accounting</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="ListExplorer" runat="server">
<asp:Panel ID="pnlHdrMain" runat="server">
<asp:Panel ID="pnlHdrTop" runat="server"><asp:Label ID="lblCompany" runat="server" /> <asp:Label ID="lblVersion" runat="server" /></asp:Panel>
<asp:Panel ID="pnlHdrLogo" runat="server"></asp:Panel>
<asp:Panel ID="pnlHdrBottom" runat="server">
<asp:Panel ID="pnlPO" runat="server"><asp:LinkButton ID="lnkPO" runat="server" /></asp:Panel>
<asp:Panel ID="pnlRI" runat="server"><asp:LinkButton ID="lnkRI" runat="server" Text="Receive Items" /></asp:Panel>
<asp:Panel ID="pnlVB" runat="server"><asp:LinkButton ID="lnkVB" runat="server" /></asp:Panel>
<asp:Panel ID="pnlCOA" runat="server"><asp:LinkButton ID="lnkCOA" runat="server" Text="Chart of Accounts" /></asp:Panel>
<asp:Panel ID="pnlLogOut" runat="server"><asp:LinkButton ID="lnkLogout" runat="server" Text="Logout" OnClientClick="Logout(); return false;" /></asp:Panel>
</asp:Panel>
</asp:Panel>
<asp:Panel ID="pnlMain" runat="server">
<asp:Panel ID="pnliFrame" runat="server"><iframe id="objiframe" runat="server" style="width:100%;height:700px"></iframe></asp:Panel>
</asp:Panel>
</form>
</body>
</html>
