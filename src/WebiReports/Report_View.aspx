<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Report_View" %>
<%@ Register Assembly="WebSuite" Namespace="CrystalDecisions.Web" TagPrefix="CR" %>
<!DOCTYPE html>
<html>
<head><title>Report</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:LinkButton ID="lnkExport" runat="server" Text="Export" />
<asp:DropDownList ID="cmbExportType" runat="server" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:LinkButton ID="lnkfirst" runat="server" Text="first" />
<asp:LinkButton ID="lnknext" runat="server" Text="next" />
<asp:LinkButton ID="lnkprev" runat="server" Text="prev" />
<asp:LinkButton ID="lnklnklast" runat="server" Text="lnklast" />
<asp:Label ID="Label3" runat="server" />
<asp:Panel ID="Panel3" runat="server"></asp:Panel>
<asp:Label ID="Label1" runat="server" />
<asp:Label ID="lblReportIndex" runat="server" />
<asp:Panel ID="pnlHeaderLeft" runat="server"></asp:Panel>
<asp:Panel ID="pnlHeaderRight" runat="server"></asp:Panel>
<asp:Panel ID="Panel22" runat="server"></asp:Panel>
<asp:DropDownList ID="cmbSort" runat="server" />
<asp:ImageButton ID="btnSortAsc" runat="server" AlternateText="btnSortAsc" />
<asp:ImageButton ID="btnSortDesc" runat="server" AlternateText="btnSortDesc" />
<asp:Label ID="lblTotalRecords" runat="server" />
<asp:Label ID="lblSortText" runat="server" />
<asp:ListBox ID="ListEmail" runat="server" Rows="3" style="display:none">
    <asp:ListItem Value="0" Text="PDF" /><asp:ListItem Value="1" Text="Excel" /><asp:ListItem Value="2" Text="Word" />
</asp:ListBox>
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
<asp:ImageButton ID="cmdEmail" runat="server" AlternateText="cmdEmail" />
<asp:ImageButton ID="cmdClosepage" runat="server" AlternateText="cmdClosepage" />
<asp:Panel ID="pnlToolBar" runat="server"></asp:Panel>
<CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
<asp:Panel ID="pnlReportViewer" runat="server"></asp:Panel>
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
<asp:Button ID="Button1" runat="server" Text="Button1" />
<asp:Label ID="Label2" runat="server" />
</form>
</body>
</html>
