<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.TimeExpense_TimeExpense" %>
<!DOCTYPE html>
<html>
<head><title>Lists</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="ListExplorer" runat="server">
<asp:Panel ID="pnlHdrMain" runat="server">
<asp:Panel ID="pnlHdrTop" runat="server"><asp:Label ID="lblCompany" runat="server" /> <asp:Label ID="lblVersion" runat="server" /></asp:Panel>
<asp:Panel ID="pnlHdrLogo" runat="server"></asp:Panel>
<asp:Panel ID="pnlHdrBottom" runat="server">
<asp:Panel ID="pnlTabEmployee" runat="server"><asp:LinkButton ID="lnkEmployee" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabVendor" runat="server"><asp:LinkButton ID="LnkVendor" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabActivity" runat="server"><asp:LinkButton ID="lnkActivity" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabExpense" runat="server"><asp:LinkButton ID="lnkExpense" runat="server" /></asp:Panel>
<asp:Panel ID="pnlProject" runat="server"><asp:LinkButton ID="lnkProject" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabClient" runat="server"><asp:LinkButton ID="lnkClient" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabClientContact" runat="server"><asp:LinkButton ID="LnkBtnCliContact" runat="server" /></asp:Panel>
<asp:Panel ID="pnlTabChartofAccounts" runat="server"><asp:LinkButton ID="lnkChartofAccounts" runat="server" Text="Chart of Accounts" /></asp:Panel>
<asp:Panel ID="pnlTerms" runat="server"><asp:LinkButton ID="lnkTerms" runat="server" Text="Terms" /></asp:Panel>
<asp:Panel ID="pnlTabReports" runat="server"><asp:LinkButton ID="lnkReports" runat="server" Text="Reports" /></asp:Panel>
<asp:Panel ID="pnlLogOut" runat="server"><asp:LinkButton ID="lnkLogout" runat="server" Text="Logout" /></asp:Panel>
</asp:Panel>
</asp:Panel>
<asp:Panel ID="pnlMain" runat="server">
<asp:Panel ID="pnliFrame" runat="server"><iframe id="objiframe" runat="server" style="width:100%;height:700px"></iframe></asp:Panel>
</asp:Panel>
</form>
</body>
</html>
