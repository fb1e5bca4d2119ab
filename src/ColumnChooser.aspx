<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.ColumnChooser" %>
<!DOCTYPE html>
<html>
<head><title>Columns</title></head>
<body>
<form id="form1" runat="server">
<asp:CheckBoxList ID="chkColumns" runat="server" />
<asp:Button ID="cmdSave" runat="server" Text="Save" />
</form>
</body>
</html>
