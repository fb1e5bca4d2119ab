<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.ManagementNavExp_ManagementNavExp" %>
<!DOCTYPE html>
<html>
<head><title>Management</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="ManagementNavExp" runat="server">
<asp:Panel ID="pnlHdrMain" runat="server">
<asp:Panel ID="pnlHdrTop" runat="server"><asp:Label ID="lblCompany" runat="server" /> <asp:Label ID="lblVersion" runat="server" /></asp:Panel>
<asp:Panel ID="pnlHdrLogo" runat="server"></asp:Panel>
<asp:Panel ID="pnlHdrBottom" runat="server">
<asp:Panel ID="pnlTabProject" runat="server"><asp:LinkButton ID="lnkProject" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabProjectControl" runat="server"><asp:LinkButton ID="lnkProjectControl" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabProjectJournal" runat="server"><asp:LinkButton ID="lnkProjectJournal" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabAssign" runat="server"><asp:LinkButton ID="lnkAssign" runat="server" Text="Assign" /></asp:Panel>
<asp:Panel ID="pnlTabSFS" runat="server"><asp:LinkButton ID="lnkSFS" runat="server" Text="Service Fee Schedule" /></asp:Panel>
<asp:Panel ID="pnlTabEFS" runat="server"><asp:LinkButton ID="lnkEFS" runat="server" Text="Expense Fee Schedule" /></asp:Panel>
<asp:Panel ID="pnlTabBudget" runat="server"><asp:LinkButton ID="lnkBudget" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabEstimate" runat="server"><asp:LinkButton ID="lnkEstimate" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabSettings" runat="server"><asp:LinkButton ID="lnkSettings" runat="server" Text="Settings" /></asp:Panel>
<asp:Panel ID="pnlLogOut" runat="server"><asp:LinkButton ID="lnkLogout" runat="server" Text="Logout" /></asp:Panel>
</asp:Panel>
</asp:Panel>
<asp:Panel ID="PnlMain" runat="server">
<asp:Panel ID="pnliFrame" runat="server"><iframe id="objiframe" runat="server" style="width:100%;height:700px"></iframe></asp:Panel>
</asp:Panel>
</form>
</body>
</html>
