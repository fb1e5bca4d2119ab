<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.PurchaseOrder_ShowReceiveItems" %>
<!DOCTYPE html>
<html>
<head><title>Receive Items</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="lblTitle" runat="server" Text="Purchase Orders to Receive" />
<asp:CheckBox ID="chkShowAll" runat="server" Text="Show All" AutoPostBack="true" />
<asp:Label ID="lblRows" runat="server" Text="Rows" /> <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem Text="10" /><asp:ListItem Text="25" /><asp:ListItem Text="50" /></asp:DropDownList>
<asp:DataGrid ID="gridShowReceiveItems" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true">
    <Columns>
        <asp:BoundColumn DataField="VendorID" HeaderText="Vendor ID" SortExpression="VendorID" />
        <asp:BoundColumn DataField="PODate" HeaderText="Date" SortExpression="PODate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="PONumber" HeaderText="PO Number" SortExpression="PONumber" />
        <asp:BoundColumn DataField="ShipToAddress" HeaderText="Ship To" />
        <asp:BoundColumn DataField="Recieved" Visible="false" />
    </Columns>
</asp:DataGrid>
<asp:Panel ID="pnlTB" runat="server">
    <asp:ImageButton ID="cmdPrint" runat="server" ImageUrl="../images/Buttons/print.gif" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:ImageButton ID="cmdClose" runat="server" ImageUrl="../images/Buttons/close.gif" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
</form>
</body>
</html>
