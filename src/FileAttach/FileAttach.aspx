<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.FileAttach_FileAttach" %>
<!DOCTYPE html>
<html>
<head><title>Attached Files</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
<asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:GridView ID="gridFileAttach" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
        <asp:TemplateField HeaderText="File" SortExpression="FileName"><ItemTemplate><asp:HyperLink ID="FileLink" runat="server" Text='<%# Eval("FileName") %>' /></ItemTemplate></asp:TemplateField>
        <asp:BoundField HeaderText="Location" DataField="Location" SortExpression="Location" />
        <asp:TemplateField HeaderText="Description" SortExpression="Description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate></asp:TemplateField>
        <asp:BoundField HeaderText="Last Updated" DataField="LastUpdated" SortExpression="LastUpdated" />
        <asp:BoundField DataField="LinkedFileID" />
        <asp:CommandField ShowDeleteButton="true" />
        <asp:CommandField ShowSelectButton="true" SelectText="Save Description" />
    </Columns>
</asp:GridView>
<asp:Label ID="Label1" runat="server" />
<asp:Panel ID="pnlMsg" runat="server"></asp:Panel>
</form>
</body>
</html>
