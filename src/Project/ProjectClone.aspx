<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.ProjectClone" %>
<!DOCTYPE html>
<html>
<head><title>Project Clone</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlClone" runat="server">
    <asp:Label ID="Label1" runat="server" Text="Clone from" /> <asp:TextBox ID="txtProjClone" runat="server" /> <asp:Image ID="imgList" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:Label ID="lblPrj" runat="server" /> <asp:TextBox ID="txtCloneID" runat="server" ReadOnly="true" />
    <asp:Label ID="Label2" runat="server" Text="Code" /> <asp:TextBox ID="txtCloneCode" runat="server" />
    <asp:Label ID="Label3" runat="server" Text="Phase" /> <asp:TextBox ID="txtClonePhase" runat="server" />
    <asp:Label ID="Label4" runat="server" Text="Description" /> <asp:TextBox ID="txtCloneDescrpt" runat="server" />
    <asp:CheckBox ID="chkClonePhase" runat="server" />
    <asp:CheckBox ID="chkSkipCopyingMemos" runat="server" Text="Do not copy memos" />
    <asp:Label ID="Label5" runat="server" />
    <asp:ImageButton ID="cmdSave" runat="server" ImageUrl="../images/Buttons/save.gif" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:ImageButton ID="cmdCancel" runat="server" ImageUrl="../images/Buttons/cancel.gif" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
</asp:Panel>
</form>
</body>
</html>
