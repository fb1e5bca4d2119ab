<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Wbfrm_Find" %>
<!DOCTYPE html>
<html>
<head><title>Find</title><script type="text/javascript" src="Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Label ID="lblTitle" runat="server" Text="Find Records" />
<asp:Panel ID="Panel3" runat="server">
    <asp:Label ID="lbl_DataTables" runat="server" Text="Search in" />
    <asp:ListBox ID="lb_DataTables" runat="server" AutoPostBack="true" Rows="6"><asp:ListItem Text="Activity" Selected="True" /><asp:ListItem Text="Expense" /><asp:ListItem Text="Client" /><asp:ListItem Text="Project" /><asp:ListItem Text="Time Entry" /><asp:ListItem Text="Expense Log" /></asp:ListBox>
    <asp:TextBox ID="TextBox1" runat="server" Text="Activity" ReadOnly="true" />
</asp:Panel>
<asp:Panel ID="Panel2" runat="server">
    <asp:RadioButtonList ID="chk_optall" runat="server" RepeatDirection="Horizontal"><asp:ListItem Text="All Fields" /><asp:ListItem Text="Field" Selected="True" /></asp:RadioButtonList>
    <asp:Label ID="Label1" runat="server" Text="Field" /> <asp:DropDownList ID="ddl_values" runat="server" />
    <asp:Label ID="lbl_keyword" runat="server" Text="Keyword" /> <asp:Label ID="lbl_match" runat="server" Text="Match" /> <asp:Label ID="Label2" runat="server" Text="" /> <asp:Label ID="Label3" runat="server" Text="" />
    <asp:CheckBox ID="ckb_1" runat="server" /> <asp:TextBox ID="txt_keyword1" runat="server" /> <asp:DropDownList ID="cmbMatch1" runat="server"><asp:ListItem Text="Any Part of Field" /><asp:ListItem Text="Whole Field" /><asp:ListItem Text="Start of Field" /></asp:DropDownList> <asp:RadioButtonList ID="chk1" runat="server" RepeatDirection="Horizontal"><asp:ListItem Text="And" Selected="True" /><asp:ListItem Text="Or" /></asp:RadioButtonList>
    <asp:CheckBox ID="ckb_2" runat="server" /> <asp:TextBox ID="txt_keyword2" runat="server" /> <asp:DropDownList ID="cmbMatch2" runat="server"><asp:ListItem Text="Any Part of Field" /><asp:ListItem Text="Whole Field" /><asp:ListItem Text="Start of Field" /></asp:DropDownList> <asp:RadioButtonList ID="chk2" runat="server" RepeatDirection="Horizontal"><asp:ListItem Text="And" Selected="True" /><asp:ListItem Text="Or" /></asp:RadioButtonList>
    <asp:CheckBox ID="ckb_3" runat="server" /> <asp:TextBox ID="txt_keyword3" runat="server" /> <asp:DropDownList ID="cmbMatch3" runat="server"><asp:ListItem Text="Any Part of Field" /><asp:ListItem Text="Whole Field" /><asp:ListItem Text="Start of Field" /></asp:DropDownList> <asp:RadioButtonList ID="chk3" runat="server" RepeatDirection="Horizontal"><asp:ListItem Text="And" Selected="True" /><asp:ListItem Text="Or" /></asp:RadioButtonList>
    <asp:CheckBox ID="ckb_4" runat="server" /> <asp:TextBox ID="txt_keyword4" runat="server" /> <asp:DropDownList ID="cmbMatch4" runat="server"><asp:ListItem Text="Any Part of Field" /><asp:ListItem Text="Whole Field" /><asp:ListItem Text="Start of Field" /></asp:DropDownList> <asp:RadioButtonList ID="chk4" runat="server" RepeatDirection="Horizontal"><asp:ListItem Text="And" Selected="True" /><asp:ListItem Text="Or" /></asp:RadioButtonList>
    <asp:CheckBox ID="ckb_5" runat="server" /> <asp:TextBox ID="txt_keyword5" runat="server" /> <asp:DropDownList ID="cmbMatch5" runat="server"><asp:ListItem Text="Any Part of Field" /><asp:ListItem Text="Whole Field" /><asp:ListItem Text="Start of Field" /></asp:DropDownList>
</asp:Panel>
<asp:Panel ID="Pnl_Right" runat="server"></asp:Panel>
<asp:Label ID="lblStatus1" runat="server" />
<asp:Panel ID="Panel1" runat="server">
    <asp:ImageButton ID="cmdFind" runat="server" ImageUrl="images/Buttons/Find.gif" AlternateText="Find" /><asp:LinkButton ID="cmdSearch" runat="server" Text="Search" />
    <asp:ImageButton ID="cmdClear2" runat="server" ImageUrl="images/Buttons/clear.gif" AlternateText="Clear" /><asp:LinkButton ID="cmdClear" runat="server" Text="Clear" />
    <asp:LinkButton ID="cmdHelp" runat="server" Text="Help" />
    <asp:LinkButton ID="cmdClose" runat="server" Text="Close" OnClientClick="window.close(); return false;" />
</asp:Panel>
</form>
</body>
</html>
