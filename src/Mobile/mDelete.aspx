<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.mDelete" %>
<!DOCTYPE html>
<html>
<head><title>mDelete</title></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="lblMessage" runat="server" Text="Delete this entry?" />
<asp:Button ID="cmdNo" runat="server" Text="No" />
<asp:Button ID="cmdYes" runat="server" Text="Yes" />
</form>
</body>
</html>
