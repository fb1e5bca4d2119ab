<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.ProjectControl2.Project_ProjectControl2" %>
<!DOCTYPE html>
<html>
<head><title>Project Control</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="panelmain" runat="server">
    <asp:Label ID="lblProjectID" runat="server" /> <asp:TextBox ID="txtProject" runat="server" AutoPostBack="true" /> <asp:Image ID="imgList" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:Label ID="lblEmployeeID" runat="server" /> <asp:TextBox ID="txtEmployee" runat="server" /> <asp:Image ID="imglstEmp" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:HiddenField ID="lineid" runat="server" />
    <asp:TextBox ID="txtIsGroup" runat="server" style="display:none" />
</asp:Panel>
<asp:Panel ID="panelmain2" runat="server">
    <asp:Label ID="lblActivity" runat="server" /> <asp:TextBox ID="txtActivity" runat="server" /> <asp:Image ID="imgLstAct" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:Label ID="lblControlHrs" runat="server" Text="Control Hours" /> <asp:TextBox ID="txtControlHours" runat="server" />
    <asp:Label ID="lblExpense" runat="server" /> <asp:TextBox ID="txtExpense" runat="server" /> <asp:Image ID="imgLstExp" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:Label ID="lblControlUnits" runat="server" Text="Control Units" /> <asp:TextBox ID="txtControlUnits" runat="server" />
    <asp:Label ID="Label1" runat="server" /> <asp:Label ID="Label3" runat="server" />
</asp:Panel>
<asp:Panel ID="paneltb" runat="server">
    <asp:ImageButton ID="btnNew" runat="server" ImageUrl="../images/Buttons/New.gif" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:ImageButton ID="btnSave" runat="server" ImageUrl="../images/Buttons/save.gif" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:ImageButton ID="cmdUpdate" runat="server" ImageUrl="../images/Buttons/update.gif" AlternateText="Update" Enabled="false" /><asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" Enabled="false" />
    <asp:ImageButton ID="cmddelete" runat="server" ImageUrl="../images/Buttons/delete.gif" AlternateText="Delete" Enabled="false" /><asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" Enabled="false" />
    <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:ImageButton ID="btnClose" runat="server" ImageUrl="../images/Buttons/close.gif" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:DataGrid ID="gridEmpControlData" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="LineID" Visible="false" />
        <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="ID" SortExpression="ID" />
        <asp:BoundColumn DataField="Units" SortExpression="Units" />
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkIsExpense" runat="server" Enabled="false" Checked='<%# Convert.ToInt32(Eval("IsExpense")) != 0 %>' /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
<asp:Label ID="SpareLabel" runat="server" />
</form>
</body>
</html>
