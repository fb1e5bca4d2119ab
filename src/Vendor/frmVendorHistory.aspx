<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Vendor_frmVendorHistory" %>
<!DOCTYPE html>
<html>
<head><title>Vendor History</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="lblHeadingPO" runat="server" Text="Purchase Orders" />
<asp:Label ID="lblVendorHistory" runat="server" Text="Vendor Bills" />
<asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem Text="10" /><asp:ListItem Text="20" /><asp:ListItem Text="50" /></asp:DropDownList>
<asp:Label ID="Label4" runat="server" Text="Rows" />
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:Label ID="lblTotAmt" runat="server" />
<asp:DataGrid ID="grdVendorHistory" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:BoundColumn DataField="BillNumber" HeaderText="Bill #" />
        <asp:BoundColumn DataField="BillDate" HeaderText="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="BillDueDate" HeaderText="Due" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" DataFormatString="{0:N2}" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" />
        <asp:BoundColumn DataField="VendorBillID" Visible="false" />
    </Columns>
</asp:DataGrid>
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
<asp:Label ID="lblTotAmtPO" runat="server" />
<asp:Panel ID="Panel2" runat="server"></asp:Panel>
<asp:DataGrid ID="grdPO" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:BoundColumn DataField="PONumber" HeaderText="PO #" />
        <asp:BoundColumn DataField="PODate" HeaderText="Date" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" DataFormatString="{0:N2}" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" />
    </Columns>
</asp:DataGrid>
</form>
</body>
</html>
