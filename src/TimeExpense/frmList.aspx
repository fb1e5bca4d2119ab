<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.frmList" %>
<!DOCTYPE html>
<html>
<head><title>Select</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:DataGrid ID="gridlist" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="15" AllowSorting="true">
    <Columns>
        <asp:HyperLinkColumn DataTextField="ID" DataNavigateUrlField="ID" SortExpression="ID" />
        <asp:BoundColumn DataField="IDName" SortExpression="IDName" />
    </Columns>
</asp:DataGrid>
<asp:Label ID="lblTitle" runat="server" />
<asp:Panel ID="Panel2" runat="server"></asp:Panel>
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
</form>
</body>
</html>
