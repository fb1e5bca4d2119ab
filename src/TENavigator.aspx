<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.TENavigator" %>
<!DOCTYPE html>
<html>
<head><title>Time and Expense</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlBody1" runat="server"></asp:Panel>
<asp:ImageButton ID="btntcAJAX" runat="server" AlternateText="btntcAJAX" />
<asp:ImageButton ID="imgEL" runat="server" AlternateText="imgEL" />
<asp:ImageButton ID="imgTimer" runat="server" AlternateText="imgTimer" />
<asp:ImageButton ID="imgTCWV" runat="server" AlternateText="imgTCWV" />
<asp:ImageButton ID="imgSimpleTE" runat="server" AlternateText="imgSimpleTE" />
<asp:ImageButton ID="imgReviewer" runat="server" AlternateText="imgReviewer" />
<asp:ImageButton ID="imgSimpleEL" runat="server" AlternateText="imgSimpleEL" />
<asp:Label ID="lnktcAJAX" runat="server" />
<asp:Label ID="lblEL" runat="server" />
<asp:Label ID="lblTEWV" runat="server" />
<asp:Label ID="lblTimer" runat="server" />
<asp:Label ID="lblSimpleTE" runat="server" />
<asp:Label ID="lblReviewer" runat="server" />
<asp:Label ID="lblSimpleEL" runat="server" />
<asp:HiddenField ID="Hidden1" runat="server" />
<asp:Panel ID="pnlBody4" runat="server"></asp:Panel>
<asp:Panel ID="pnlBody2" runat="server"></asp:Panel>
<asp:LinkButton ID="lnkSearchRec" runat="server" Text="SearchRec" />
<asp:LinkButton ID="lnkShowTEs" runat="server" Text="ShowTEs" />
<asp:ListBox ID="TEList" runat="server" AutoPostBack="true" />
<asp:LinkButton ID="lnkCalView" runat="server" Text="CalView" />
<asp:Panel ID="pnlBody3" runat="server"></asp:Panel>
<asp:Panel ID="pnlBodyMain" runat="server"></asp:Panel>
</form>
</body>
</html>
