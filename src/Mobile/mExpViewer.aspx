<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Mobile_mExpViewer" %>
<!DOCTYPE html>
<html>
<head><title>Mobile_mExpViewer</title></head>
<body>
<form id="form1" runat="server">
<asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="mAddEditEL.aspx" Text="Add Expense" />
<asp:HyperLink ID="lnlMemu" runat="server" NavigateUrl="mNavigator.aspx" Text="Menu" />
<asp:HyperLink ID="lnkLogout" runat="server" NavigateUrl="Default.aspx?Action=Logout" Text="Log Out" />
<asp:Label ID="lblPeriod" runat="server" Text="Period" />
<asp:DropDownList ID="ddPeriod" runat="server" AutoPostBack="true"><asp:ListItem Value="TODAY" Text="Today" /><asp:ListItem Value="THIS WEEK" Text="This Week" /><asp:ListItem Value="LAST WEEK" Text="Last Week" /><asp:ListItem Value="THIS MONTH" Text="This Month" /><asp:ListItem Value="LAST MONTH" Text="Last Month" /><asp:ListItem Value="THIS YEAR" Text="This Year" /></asp:DropDownList><br />
<asp:Button ID="cmdRefresh" runat="server" Text="Refresh" />
<asp:DataGrid ID="gridEL" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" PageSize="10" AllowSorting="true">
    <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkEdit" runat="server" CommandName="Edit" CommandArgument='<%# Eval("ELID") %>' Text="Edit" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkDelete" runat="server" CommandName="Delete" CommandArgument='<%# Eval("ELID") %>' Text="Delete" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ELDate" HeaderText="Date" SortExpression="ELDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="ExpID" HeaderText="Expense" SortExpression="ExpID" />
        <asp:BoundColumn DataField="ELCost" HeaderText="Amount" SortExpression="ELCost" />
    </Columns>
</asp:DataGrid>
<asp:Label ID="lblmessage" runat="server" />
<asp:Panel ID="pnlAddEditTE" runat="server"></asp:Panel>
</form>
</body>
</html>
