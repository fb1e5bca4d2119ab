<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.WebiReports_frmGlobalEmail" %>
<!DOCTYPE html>
<html>
<head><title>E-mail Report</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:TextBox ID="txtSubject" runat="server" />
<asp:TextBox ID="txtTo" runat="server" />
<asp:TextBox ID="txtCC" runat="server" />
<asp:TextBox ID="txtMessage" runat="server" />
<asp:TextBox ID="txtAttachment" runat="server" />
<asp:ImageButton ID="btnSend" runat="server" AlternateText="btnSend" />
<asp:ImageButton ID="btnCancel" runat="server" AlternateText="btnCancel" />
<asp:ImageButton ID="btnHelp" runat="server" AlternateText="btnHelp" />
<asp:Label ID="lblTo" runat="server" />
<asp:Label ID="lblCC" runat="server" />
<asp:Label ID="lblSubject" runat="server" />
<asp:Label ID="lblAttachment" runat="server" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
<asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
</form>
</body>
</html>
