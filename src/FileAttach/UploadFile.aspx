<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.FileAttach_UploadFile" %>
<!DOCTYPE html>
<html>
<head><title>Upload File</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<asp:Label ID="Label1" runat="server" />
<asp:Label ID="Label2" runat="server" />
<asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
<asp:Button ID="cmdAttach" runat="server" Text="Attach" />
<input type="file" id="myFile" runat="server" />
<asp:Label ID="lblWait" runat="server" />
<asp:Panel ID="pnlWait" runat="server"></asp:Panel>
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
</form>
</body>
</html>
