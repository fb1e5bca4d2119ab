<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.frmLicense" %>
<!DOCTYPE html>
<html>
<head><title>License and Registration</title></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnliFrame" runat="server">
    <asp:Panel ID="Panel1" runat="server">
        <asp:Label ID="lblAddress" runat="server" Text="License and Registration" /><br />
        <asp:Label ID="lblCompName" runat="server" Text="Company Name" AssociatedControlID="txtCompName" />
        <asp:TextBox ID="txtCompName" runat="server" /><br />
        <asp:Label ID="Label1" runat="server" Text="License Key" AssociatedControlID="txtLicKey" />
        <asp:TextBox ID="txtLicKey" runat="server" /><br />
        <asp:Label ID="Label19" runat="server" Text="Registration Key" AssociatedControlID="txtRegKey" />
        <asp:TextBox ID="txtRegKey" runat="server" /><br />
        <asp:Label ID="lblMessage" runat="server" />
    </asp:Panel>
    <asp:Panel ID="Panel2" runat="server">
        <asp:Panel ID="pnlBottom" runat="server">
            <asp:ImageButton ID="cmdValidate" runat="server" AlternateText="Validate" /><asp:LinkButton ID="lnkValidate" runat="server" Text="Validate" />
            <asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
            <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
            <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
        </asp:Panel>
    </asp:Panel>
</asp:Panel>
</form>
</body>
</html>
