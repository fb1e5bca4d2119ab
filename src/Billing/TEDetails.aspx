<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.TEDetails" %>
<!DOCTYPE html>
<html>
<head><title>Time Details</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:DataGrid ID="gridTD" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="TEID" Visible="false" />
        <asp:TemplateColumn HeaderText="Exclude"><ItemTemplate><asp:CheckBox ID="chkExclude" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Mark Billed"><ItemTemplate><asp:CheckBox ID="chkMarkBilled" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TEDate" HeaderText="Date" SortExpression="TEDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ActivityID" HeaderText="Activity ID" SortExpression="ActivityID" />
        <asp:BoundColumn DataField="TEDescription" HeaderText="Description" />
        <asp:TemplateColumn HeaderText="Hours"><ItemTemplate><asp:TextBox ID="txtBHrs" runat="server" Text='<%# Eval("TEHours") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Bill Rate"><ItemTemplate><asp:TextBox ID="txtBillRate" runat="server" Text='<%# Eval("TEBillRate") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TEAmount" HeaderText="Amount" SortExpression="TEAmount" />
        <asp:TemplateColumn HeaderText="Billable"><ItemTemplate><asp:CheckBox ID="chkBillable" runat="server" Checked='<%# Convert.ToString(Eval("TEBill")) == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
<asp:Label ID="Label2" runat="server" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
<asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdReturn" runat="server" AlternateText="cmdReturn" />
<asp:LinkButton ID="LinkReturn" runat="server" Text="Return" />
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
<asp:TextBox ID="txtTEMemo" runat="server" />
<asp:Label ID="lblTEMemo" runat="server" Text="Memo" />
<asp:Panel ID="Panel4" runat="server"></asp:Panel>
<asp:TextBox ID="txtSmallestTimeIncrement" runat="server" />
</form>
</body>
</html>
