<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.BillingNavigatorPage" %>
<!DOCTYPE html>
<html>
<head><title>Billing</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="BillingNavigator" runat="server">
<asp:Panel ID="pnlBody1" runat="server"></asp:Panel>
<asp:ImageButton ID="imgBR" runat="server" AlternateText="imgBR" />
<asp:Label ID="lblBR" runat="server" Text="Billing Review" />
<asp:ImageButton ID="imgIR" runat="server" AlternateText="imgIR" />
<asp:Label ID="lblIR" runat="server" Text="Invoice Review" />
<asp:ImageButton ID="imgPayment" runat="server" AlternateText="imgPayment" />
<asp:Label ID="lblPayment" runat="server" Text="Payment" />
<asp:ImageButton ID="imgClient" runat="server" AlternateText="imgClient" />
<asp:Label ID="lblClient" runat="server" />
<asp:ImageButton ID="imgProject" runat="server" AlternateText="imgProject" />
<asp:Label ID="lblProject" runat="server" />
<asp:ImageButton ID="ImgLogOut" runat="server" AlternateText="ImgLogOut" />
<asp:Label ID="Label4" runat="server" Text="Log Out" />
<asp:Label ID="lblMI" runat="server" Text="Manual Invoice" />
<asp:ImageButton ID="imgMI" runat="server" AlternateText="imgMI" />
<asp:ImageButton ID="imgBS" runat="server" AlternateText="imgBS" />
<asp:Label ID="lblBS" runat="server" Text="Billing Schedule" />
<asp:Panel ID="pnlBody4" runat="server"></asp:Panel>
<asp:Panel ID="pnlBody2" runat="server"></asp:Panel>
<asp:LinkButton ID="LinkButton3" runat="server" Text="How do I create joint invoices?" />
<asp:LinkButton ID="LinkButton2" runat="server" Text="How do I clone items?" />
<asp:LinkButton ID="LinkButton1" runat="server" Text="How do I apply filters?" />
<asp:LinkButton ID="LinkButton10" runat="server" Text="How do I create projects?" />
<asp:LinkButton ID="LinkButton11" runat="server" Text="How do I generate invoices?" />
<asp:LinkButton ID="LinkButton12" runat="server" Text="How do I create clients?" />
<asp:Label ID="Label14" runat="server" Text="Invoices and billing due" />
<asp:LinkButton ID="lnkShowInvoices" runat="server" Text="Show Invoices" />
<asp:ListBox ID="lbInvoices" runat="server" />
<asp:Label ID="Label2" runat="server" Text="" />
<asp:Panel ID="pnlBody3" runat="server"></asp:Panel>
<asp:Panel ID="pnlBodyMain" runat="server"></asp:Panel>
</form>
</body>
</html>
