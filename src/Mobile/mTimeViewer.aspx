<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Mobile_mTimeViewer" %>
<!DOCTYPE html>
<html>
<head><title>Mobile_mTimeViewer</title></head>
<body>
<form id="form1" runat="server">
<asp:HyperLink ID="lnkNew" runat="server" NavigateUrl="mAddEditTE.aspx" Text="Add Time Entry" />
<asp:HyperLink ID="lnlMemu" runat="server" NavigateUrl="mNavigator.aspx" Text="Menu" />
<asp:HyperLink ID="lnkLogout" runat="server" NavigateUrl="Default.aspx?Action=Logout" Text="Log Out" />
<asp:Label ID="lblPeriod" runat="server" Text="Period" />
<asp:DropDownList ID="ddPeriod" runat="server" AutoPostBack="true"><asp:ListItem Value="TODAY" Text="Today" /><asp:ListItem Value="THIS WEEK" Text="This Week" /><asp:ListItem Value="LAST WEEK" Text="Last Week" /><asp:ListItem Value="THIS MONTH" Text="This Month" /><asp:ListItem Value="LAST MONTH" Text="Last Month" /><asp:ListItem Value="THIS YEAR" Text="This Year" /></asp:DropDownList><br />
<asp:Button ID="cmdRefresh" runat="server" Text="Refresh" />
<asp:DataGrid ID="gridTE" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" PageSize="10" AllowSorting="true">
    <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkEdit" runat="server" CommandName="Edit" CommandArgument='<%# Eval("TEID") %>' Text="Edit" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkDelete" runat="server" CommandName="Delete" CommandArgument='<%# Eval("TEID") %>' Text="Delete" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TEDate" HeaderText="Date" SortExpression="TEDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="ActivityID" HeaderText="Activity" SortExpression="ActivityID" />
        <asp:BoundColumn DataField="aHours" HeaderText="Hours" SortExpression="aHours" />
    </Columns>
</asp:DataGrid>
<asp:Label ID="lblmessage" runat="server" />
<asp:Panel ID="pnlAddEditTE" runat="server"></asp:Panel>
</form>
</body>
</html>
