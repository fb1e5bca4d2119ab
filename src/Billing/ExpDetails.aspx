<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.ExpDetails" %>
<!DOCTYPE html>
<html>
<head><title>Expense Details</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form2" runat="server">
<asp:DataGrid ID="gridED" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="ELID" Visible="false" />
        <asp:TemplateColumn HeaderText="Exclude"><ItemTemplate><asp:CheckBox ID="chkExclude" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Mark Billed"><ItemTemplate><asp:CheckBox ID="chkMarkBilled" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ELDate" HeaderText="Date" SortExpression="ELDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ExpID" HeaderText="Expense ID" SortExpression="ExpID" />
        <asp:BoundColumn DataField="ELDescription" HeaderText="Description" />
        <asp:TemplateColumn HeaderText="Units"><ItemTemplate><asp:TextBox ID="txtUnits" runat="server" Text='<%# Eval("ELUnits") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Cost"><ItemTemplate><asp:TextBox ID="txtCost" runat="server" Text='<%# Eval("ELCost") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Markup %"><ItemTemplate><asp:TextBox ID="txtMU" runat="server" Text='<%# Eval("ELMarkup") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ELChgAmt" HeaderText="Amount" SortExpression="ELChgAmt" />
        <asp:TemplateColumn HeaderText="Billable"><ItemTemplate><asp:CheckBox ID="chkBillable" runat="server" Checked='<%# Convert.ToString(Eval("ELBillable")) == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
<asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdReturn" runat="server" AlternateText="cmdReturn" />
<asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
<asp:TextBox ID="txtELMemo" runat="server" />
<asp:Label ID="lblELMemo" runat="server" Text="Memo" />
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
<asp:Label ID="Label1" runat="server" />
<asp:Panel ID="Panel4" runat="server"></asp:Panel>
</form>
</body>
</html>
