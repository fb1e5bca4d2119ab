<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Terms" %>
<!DOCTYPE html>
<html>
<head><title>Payment Terms</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:DataGrid ID="gridTerm" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:ButtonColumn CommandName="Select" DataTextField="Name" HeaderText="Term" />
        <asp:BoundColumn DataField="TermID" Visible="false" />
        <asp:BoundColumn DataField="GraceDays" HeaderText="Grace Days" />
    </Columns>
</asp:DataGrid>
<asp:Label ID="Label10" runat="server" Text="Term" />
<asp:Label ID="Label8" runat="server" Text="Grace Days" />
<asp:TextBox ID="txtTermName" runat="server" />
<asp:TextBox ID="txtGraceDays" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ValidationGroup="Term" ControlToValidate="txtTermName" ErrorMessage="Term is required" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ValidationGroup="Term" ControlToValidate="txtGraceDays" ErrorMessage="Grace days are required" />
<asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ValidationGroup="Term" ControlToValidate="txtTermName" ValidationExpression="[\w .-]{1,50}" ErrorMessage="Letters and numbers only" />
<asp:RegularExpressionValidator ID="RegularExpressionValidator2" runat="server" ValidationGroup="Term" ControlToValidate="txtGraceDays" ValidationExpression="\d{1,3}" ErrorMessage="Whole days only" />
<asp:Panel ID="pnlCtrls" runat="server"></asp:Panel>
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="cmdCancel" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
<asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
<asp:LinkButton ID="lnkSave" runat="server" ValidationGroup="Term" Text="Save" />
<asp:ImageButton ID="cmdSave" runat="server" ValidationGroup="Term" AlternateText="cmdSave" />
<asp:ImageButton ID="cmdUpdate" runat="server" ValidationGroup="Term" AlternateText="cmdUpdate" />
<asp:LinkButton ID="lnkUpdate" runat="server" ValidationGroup="Term" Text="Update" />
<asp:Label ID="lblExample" runat="server" Text="For example: Net 30" />
<asp:Button ID="cmdFind" runat="server" Text="Find" />
<asp:TextBox ID="txtFind" runat="server" />
<asp:Label ID="Label1" runat="server" Text="Find" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
</form>
</body>
</html>
