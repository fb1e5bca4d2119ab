<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.MoreReports" %>
<!DOCTYPE html>
<html>
<head><title>Report Selection</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:RadioButton ID="Opt6a" runat="server" GroupName="AndOr6" Checked="true" />
<asp:RadioButton ID="Opt6o" runat="server" GroupName="AndOr6" />
<asp:Label ID="lblDateFrom" runat="server" />
<asp:Label ID="lblDateTo" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:Label ID="Label2" runat="server" />
<asp:Label ID="Label3" runat="server" />
<asp:Label ID="Label4" runat="server" />
<asp:Label ID="Label5" runat="server" />
<asp:Label ID="Label6" runat="server" />
<asp:Label ID="Label7" runat="server" />
<asp:Label ID="Label8" runat="server" />
<asp:Label ID="Label9" runat="server" />
<asp:Label ID="Label10" runat="server" />
<asp:TextBox ID="txtQuery" runat="server" />
<asp:Label ID="Label11" runat="server" />
<asp:CheckBox ID="chkAppend" runat="server" />
<asp:RadioButton ID="RadioQuickSearchAll" runat="server" GroupName="QuickSearch" Checked="true" />
<asp:RadioButton ID="RadioQuickSearchOnly" runat="server" GroupName="QuickSearch" />
<asp:Label ID="lblReportName" runat="server" />
<asp:DropDownList ID="cmbFrom3" runat="server" />
<asp:DropDownList ID="cmbTo3" runat="server" />
<asp:DropDownList ID="cmbFrom4" runat="server" />
<asp:DropDownList ID="cmbTo4" runat="server" />
<asp:DropDownList ID="cmbFrom5" runat="server" />
<asp:DropDownList ID="cmbTo5" runat="server" />
<asp:DropDownList ID="cmbFrom6" runat="server" />
<asp:DropDownList ID="cmbTo6" runat="server" />
<asp:Label ID="Label12" runat="server" />
<asp:Panel ID="Panel4" runat="server"></asp:Panel>
<asp:RadioButton ID="OptRange2" runat="server" GroupName="Opt2" Checked="true" AutoPostBack="true" />
<asp:Panel ID="pnlOpt2" runat="server"></asp:Panel>
<asp:ImageButton ID="btnSelectItems4" runat="server" AlternateText="btnSelectItems4" style="top:340px" />
<asp:ImageButton ID="btnSelectItems3" runat="server" AlternateText="btnSelectItems3" style="top:310px" />
<asp:ImageButton ID="btnSelectItems2" runat="server" AlternateText="btnSelectItems2" style="top:280px" />
<asp:TextBox ID="txtDiscrete1" runat="server" />
<asp:RadioButton ID="OptRange4" runat="server" GroupName="Opt4" Checked="true" AutoPostBack="true" />
<asp:RadioButton ID="OptDiscrete4" runat="server" GroupName="Opt4" AutoPostBack="true" />
<asp:Panel ID="pnlOpt4" runat="server"></asp:Panel>
<asp:RadioButton ID="OptRange1" runat="server" GroupName="Opt1" Checked="true" AutoPostBack="true" />
<asp:RadioButton ID="OptDiscrete1" runat="server" GroupName="Opt1" AutoPostBack="true" />
<asp:Panel ID="pnlOpt1" runat="server"></asp:Panel>
<asp:RadioButton ID="OptRange3" runat="server" GroupName="Opt3" Checked="true" AutoPostBack="true" />
<asp:RadioButton ID="OptDiscrete3" runat="server" GroupName="Opt3" AutoPostBack="true" />
<asp:Panel ID="pnlOpt3" runat="server"></asp:Panel>
<asp:TextBox ID="txtDiscrete2" runat="server" />
<asp:TextBox ID="txtDiscrete3" runat="server" />
<asp:TextBox ID="txtDiscrete4" runat="server" />
<asp:RadioButton ID="OptDiscrete2" runat="server" GroupName="Opt2" AutoPostBack="true" />
<asp:TextBox ID="TxtFrom1" runat="server" />
<asp:TextBox ID="TxtTo1" runat="server" />
<asp:TextBox ID="TxtFrom2" runat="server" />
<asp:TextBox ID="TxtTo2" runat="server" />
<asp:TextBox ID="TxtFrom3" runat="server" />
<asp:TextBox ID="TxtFrom4" runat="server" />
<asp:TextBox ID="TxtTo3" runat="server" />
<asp:TextBox ID="TxtTo4" runat="server" />
<asp:Image ID="ImgListFrom1" runat="server" />
<asp:Image ID="ImgListTo1" runat="server" />
<asp:Image ID="ImgListFrom2" runat="server" />
<asp:Image ID="ImgListTo2" runat="server" />
<asp:Image ID="ImgListFrom3" runat="server" />
<asp:Image ID="ImgListFrom4" runat="server" />
<asp:Image ID="ImgListTo3" runat="server" />
<asp:Image ID="ImgListTo4" runat="server" />
<asp:Panel ID="Panel2" runat="server"></asp:Panel>
<asp:Image ID="Image1" runat="server" />
<asp:ImageButton ID="cmdViewReports" runat="server" AlternateText="cmdViewReports" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkViewReport" runat="server" Text="ViewReport" />
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:Panel ID="Panel3" runat="server"></asp:Panel>
<asp:TreeView ID="ReportTree" runat="server" /> <%-- events: SelectedNodeChanged,TreeNodePopulate --%>
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
<div id="Div1" runat="server"></div>
<asp:Panel ID="pnlgrid" runat="server" Visible="false">
<asp:DataGrid ID="gridSI" runat="server" AutoGenerateColumns="false"> <%-- events: PageIndexChanged --%>
    <Columns><asp:TemplateColumn HeaderText="Sel"><ItemTemplate> <asp:CheckBox ID="chkSel" runat="server" Checked='<%# Convert.ToInt32(Eval("Sel")) != 0 %>' /></ItemTemplate></asp:TemplateColumn></Columns>
</asp:DataGrid>
</asp:Panel>
<asp:ImageButton ID="btnSelectItems1" runat="server" AlternateText="btnSelectItems1" style="top:250px" />
<asp:DropDownList ID="cmbDate1" runat="server" AutoPostBack="true"><asp:ListItem Text="All Dates" /><asp:ListItem Text="Today" /><asp:ListItem Text="Yesterday" /><asp:ListItem Text="This Week" /><asp:ListItem Text="Last Week" /><asp:ListItem Text="This Month" /><asp:ListItem Text="Last Month" /><asp:ListItem Text="This Year" /><asp:ListItem Text="Last Year" /></asp:DropDownList>
<asp:DropDownList ID="cmbField1" runat="server" />
<asp:TextBox ID="dateFrom1" runat="server" />
<asp:TextBox ID="dateTo1" runat="server" />
<asp:CheckBox ID="chk1" runat="server" />
<asp:RadioButton ID="opt1a" runat="server" GroupName="AndOr1" Checked="true" />
<asp:RadioButton ID="opt1o" runat="server" GroupName="AndOr1" />
<asp:DropDownList ID="cmbDate2" runat="server" AutoPostBack="true"><asp:ListItem Text="All Dates" /><asp:ListItem Text="Today" /><asp:ListItem Text="Yesterday" /><asp:ListItem Text="This Week" /><asp:ListItem Text="Last Week" /><asp:ListItem Text="This Month" /><asp:ListItem Text="Last Month" /><asp:ListItem Text="This Year" /><asp:ListItem Text="Last Year" /></asp:DropDownList>
<asp:DropDownList ID="cmbField2" runat="server" />
<asp:TextBox ID="dateFrom2" runat="server" />
<asp:TextBox ID="dateTo2" runat="server" />
<asp:CheckBox ID="chk2" runat="server" />
<asp:RadioButton ID="opt2a" runat="server" GroupName="AndOr2" Checked="true" />
<asp:RadioButton ID="opt2o" runat="server" GroupName="AndOr2" />
<asp:DropDownList ID="cmbField3" runat="server" AutoPostBack="true" />
<asp:CheckBox ID="chk3" runat="server" />
<asp:RadioButton ID="Opt3a" runat="server" GroupName="AndOr3" Checked="true" />
<asp:RadioButton ID="Opt3o" runat="server" GroupName="AndOr3" />
<asp:DropDownList ID="cmbField4" runat="server" AutoPostBack="true" />
<asp:CheckBox ID="chk4" runat="server" />
<asp:RadioButton ID="Opt4a" runat="server" GroupName="AndOr4" Checked="true" />
<asp:RadioButton ID="Opt4o" runat="server" GroupName="AndOr4" />
<asp:DropDownList ID="cmbField5" runat="server" AutoPostBack="true" />
<asp:CheckBox ID="chk5" runat="server" />
<asp:RadioButton ID="Opt5a" runat="server" GroupName="AndOr5" Checked="true" />
<asp:RadioButton ID="Opt5o" runat="server" GroupName="AndOr5" />
<asp:DropDownList ID="cmbField6" runat="server" AutoPostBack="true" />
<asp:CheckBox ID="chk6" runat="server" />
</form>
</body>
</html>
