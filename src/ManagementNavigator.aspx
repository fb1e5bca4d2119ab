<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.ManagementNavigator" %>
<!DOCTYPE html>
<html>
<head><title>ManagementNavigator</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="ManagementNav" runat="server">
<asp:Panel ID="pnlBody1" runat="server"></asp:Panel>
<asp:ImageButton ID="ImgLogOut" runat="server" AlternateText="ImgLogOut" OnClientClick="LogoutNavigator(); return false;" />
<asp:Label ID="lblProjectControl" runat="server" />
<asp:ImageButton ID="imgProjectControl" runat="server" AlternateText="imgProjectControl" />
<asp:Label ID="lblEFS" runat="server" />
<asp:Label ID="lblSFS" runat="server" />
<asp:ImageButton ID="imgEFS" runat="server" AlternateText="imgEFS" />
<asp:ImageButton ID="imgSFS" runat="server" AlternateText="imgSFS" />
<asp:ImageButton ID="imgProject" runat="server" AlternateText="imgProject" />
<asp:Label ID="lblProject" runat="server" />
<asp:Label ID="lblEstimate" runat="server" />
<asp:Label ID="lblBudget" runat="server" />
<asp:ImageButton ID="imgEstimate" runat="server" AlternateText="imgEstimate" />
<asp:ImageButton ID="imgBudget" runat="server" AlternateText="imgBudget" />
<asp:Label ID="lblprojectJ" runat="server" />
<asp:Label ID="lblprojectA" runat="server" />
<asp:ImageButton ID="imgprojectJournal" runat="server" AlternateText="imgprojectJournal" />
<asp:ImageButton ID="imgprojectAssign" runat="server" AlternateText="imgprojectAssign" />
<asp:Panel ID="pnlBody4" runat="server"></asp:Panel>
<asp:Panel ID="pnlBody2" runat="server"></asp:Panel>
<asp:LinkButton ID="lnkRestTimeExp" runat="server" Text="RestTimeExp" />
<asp:LinkButton ID="lnkCreateEFS" runat="server" Text="CreateEFS" />
<asp:Label ID="Label14" runat="server" />
<asp:LinkButton ID="lnkCreateProject" runat="server" Text="CreateProject" />
<asp:LinkButton ID="lnkCreateProjectControl" runat="server" Text="CreateProjectControl" />
<asp:LinkButton ID="lnkCreateBudget" runat="server" Text="CreateBudget" />
<asp:LinkButton ID="lnkCreateEstimate" runat="server" Text="CreateEstimate" />
<asp:LinkButton ID="lnkCreateSFS" runat="server" Text="CreateSFS" />
<asp:LinkButton ID="lnkMoreReports" runat="server" Text="MoreReports" />
<asp:LinkButton ID="lnkrptSFS" runat="server" Text="rptSFS" />
<asp:LinkButton ID="lnkrptEFS" runat="server" Text="rptEFS" />
<asp:LinkButton ID="lnkrptSPByProj" runat="server" Text="rptSPByProj" />
<asp:LinkButton ID="lnkrptProjMasterList" runat="server" Text="rptProjMasterList" />
<asp:Label ID="Label13" runat="server" />
<asp:Panel ID="pnlBody3" runat="server"></asp:Panel>
<asp:Panel ID="pnlBodyMain" runat="server"></asp:Panel>
</form>
</body>
</html>
