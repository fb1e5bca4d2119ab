<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.SettingsNavigator" %>
<!DOCTYPE html>
<html>
<head><title>Settings</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlBodyMain" runat="server">
<asp:Panel ID="pnlBody1" runat="server">
    <asp:ImageButton ID="btnWebUsers" runat="server" ImageUrl="images/Navigator/WebUsers.jpg" AlternateText="Web Users" /> <asp:Label ID="lblWebUsers" runat="server" Text="Web Users" />
    <asp:ImageButton ID="btnSystemSettings" runat="server" ImageUrl="images/Navigator/SystemSettings.jpg" AlternateText="System Settings" /> <asp:Label ID="lblSystemSettings" runat="server" Text="System Settings" />
    <asp:ImageButton ID="btnUserPref" runat="server" ImageUrl="images/Navigator/UserPreferences.jpg" AlternateText="User Preferences" /> <asp:Label ID="lblUserPref" runat="server" Text="User Preferences" />
    <asp:ImageButton ID="btnchangeP" runat="server" ImageUrl="images/Navigator/ChangePassword.jpg" AlternateText="Change Password" /> <asp:Label ID="lblchangeP" runat="server" Text="Change Password" />
    <asp:ImageButton ID="btncustomL" runat="server" ImageUrl="images/Navigator/CustomLabels.jpg" AlternateText="Custom Labels" /> <asp:Label ID="lblCustomL" runat="server" Text="Custom Labels" />
    <asp:ImageButton ID="btnsecurity" runat="server" ImageUrl="images/Navigator/Security.jpg" AlternateText="Security" /> <asp:Label ID="lblsecurity" runat="server" Text="Security" />
    <asp:ImageButton ID="imgLogout" runat="server" ImageUrl="images/Navigator/Logout.jpg" AlternateText="Close" /> <asp:Label ID="lblLogout" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlBody2" runat="server">
    <asp:Label ID="Label8" runat="server" Text="Filters" />
    <asp:LinkButton ID="lnkClientFilter" runat="server" /> <asp:LinkButton ID="lnkProjectFilter" runat="server" /> <asp:LinkButton ID="lnkEmployeeFilter" runat="server" />
    <asp:LinkButton ID="lnkACFilter" runat="server" /> <asp:LinkButton ID="lnkECFilter" runat="server" />
</asp:Panel>
<asp:Panel ID="pnlBody3" runat="server">
    <asp:Label ID="Label1" runat="server" />
    <asp:LinkButton ID="lnkNewCompanyFile" runat="server" /> <asp:LinkButton ID="lnkOpenCompanyFile" runat="server" /> <asp:LinkButton ID="lnkOpenSampleFile" runat="server" />
    <asp:Label ID="Label2" runat="server" Text="Other" />
    <asp:LinkButton ID="lnkCompany" runat="server" /> <asp:LinkButton ID="lnkLogViewer" runat="server" Text="Log Viewer" /> <asp:LinkButton ID="lnkReportList" runat="server" Text="Report List" />
</asp:Panel>
<asp:Panel ID="pnlBody4" runat="server">
    <asp:LinkButton ID="LinkButton10" runat="server" Text="How do I set up web users?" />
    <asp:LinkButton ID="LinkButton11" runat="server" Text="How do I apply filters?" />
    <asp:LinkButton ID="LinkButton1" runat="server" Text="How do I set up server settings?" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
