<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.SecuritySettingsPage" %>
<!DOCTYPE html>
<html>
<head><title>Named Security Settings</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="Panel1" runat="server">
    <asp:Label ID="lbl_first" runat="server" Text="Named Security Settings" />
    <asp:Label ID="lbl_three" runat="server" Text="Security of" />
    <asp:Label ID="lbl_four" runat="server" Text="Template" /> <asp:DropDownList ID="cmdTemplate" runat="server" DataTextField="myText" DataValueField="myText" />
</asp:Panel>
<asp:Panel ID="pannelTB" runat="server">
    <asp:ImageButton ID="btnSave" runat="server" ImageUrl="../images/Buttons/save.gif" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:ImageButton ID="cmbLoad" runat="server" ImageUrl="../images/Buttons/load.gif" AlternateText="Load" /><asp:LinkButton ID="lnkLoad" runat="server" Text="Load" />
    <asp:ImageButton ID="btnDel" runat="server" ImageUrl="../images/Buttons/delete.gif" AlternateText="Delete" /><asp:LinkButton ID="lnkDel" runat="server" Text="Delete" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:ImageButton ID="btnClose" runat="server" ImageUrl="../images/Buttons/close.gif" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
</form>
</body>
</html>
