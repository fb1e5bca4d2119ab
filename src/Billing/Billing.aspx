<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Billing_Billing" %>
<!DOCTYPE html>
<html>
<head><title>Billing</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Billing" runat="server">
<asp:Label ID="lblCompany" runat="server" />
<asp:Label ID="lblVersion" runat="server" />
<asp:Panel ID="pnlHdrTop" runat="server"></asp:Panel>
<asp:Panel ID="pnlHdrLogo" runat="server"></asp:Panel>
<asp:Panel ID="pblBS" runat="server"></asp:Panel>
<asp:Panel ID="pnlHdrBottom" runat="server"></asp:Panel>
<asp:Panel ID="pnlTabBR" runat="server"></asp:Panel>
<asp:Panel ID="pnlTabMI" runat="server"></asp:Panel>
<asp:Panel ID="pnlTabIR" runat="server"></asp:Panel>
<asp:Panel ID="pnlTabPayment" runat="server"></asp:Panel>
<asp:Panel ID="pnlTabClient" runat="server"></asp:Panel>
<asp:Panel ID="pnlProject" runat="server"></asp:Panel>
<asp:Panel ID="pnlTabReports" runat="server"></asp:Panel>
<asp:Panel ID="pnlTabSettings" runat="server"></asp:Panel>
<asp:LinkButton ID="lnkBR" runat="server" Text="Billing Review" />
<asp:LinkButton ID="lnkMI" runat="server" Text="Manual Invoice" />
<asp:LinkButton ID="lnkIR" runat="server" Text="Invoice Review" />
<asp:LinkButton ID="lnkPayment" runat="server" Text="Payment" />
<asp:LinkButton ID="lnkClient" runat="server" Text="Client" />
<asp:LinkButton ID="lnkProject" runat="server" Text="Project" />
<asp:LinkButton ID="lnkBS" runat="server" Text="Billing Schedule" />
<asp:LinkButton ID="lnkReports" runat="server" Text="Reports" />
<asp:LinkButton ID="lnkSettings" runat="server" Text="Settings" />
<asp:LinkButton ID="lnkLogout" runat="server" Text="Log Out" />
<asp:Panel ID="pnlLogOut" runat="server"></asp:Panel>
<asp:Panel ID="pnlHdrMain" runat="server"></asp:Panel>
<asp:Panel ID="pnliFrame" runat="server"></asp:Panel>
<iframe id="objiframe" style="width:100%;height:700px"></iframe>
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
</form>
</body>
</html>
