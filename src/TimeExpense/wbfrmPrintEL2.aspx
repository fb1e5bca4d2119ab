<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.wbfrmPrintEL2" %>
<!DOCTYPE html>
<html>
<head><title>Expense Log with Memos</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Label ID="lblCoName" runat="server" />
<asp:Label ID="Label2" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:Label ID="lblProjName" runat="server" />
<asp:Label ID="lblProjNameText" runat="server" />
<asp:Label ID="lblID" runat="server" />
<asp:Label ID="lblEmpProj" runat="server" />
<asp:Label ID="lblPrintedOn" runat="server" />
<asp:Label ID="lblReportTitle" runat="server" />
<asp:Label ID="lblFax" runat="server" />
<asp:Label ID="lblPhone" runat="server" />
<asp:Label ID="lblCity" runat="server" />
<asp:Label ID="lblAddress" runat="server" />
<asp:DataGrid ID="gridELPrint" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
        <asp:BoundColumn DataField="ELDate" HeaderText="ELDate" SortExpression="ELDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ID" HeaderText="ID" SortExpression="ID" />
        <asp:BoundColumn DataField="ExpID" HeaderText="ExpID" SortExpression="ExpID" />
        <asp:BoundColumn DataField="ELDescription" HeaderText="ELDescription" SortExpression="ELDescription" />
        <asp:BoundColumn DataField="ELUnits" HeaderText="ELUnits" SortExpression="ELUnits" />
        <asp:BoundColumn DataField="ELCost" HeaderText="ELCost" SortExpression="ELCost" />
        <asp:BoundColumn DataField="ELReimbAmt" HeaderText="ELReimbAmt" SortExpression="ELReimbAmt" />
        <asp:BoundColumn DataField="ELMarkUp" HeaderText="ELMarkUp" SortExpression="ELMarkUp" />
        <asp:BoundColumn DataField="ElchgAmt" HeaderText="ElchgAmt" SortExpression="ElchgAmt" />
        <asp:BoundColumn DataField="ELMemo" HeaderText="ELMemo" SortExpression="ELMemo" />
    </Columns>
</asp:DataGrid>
</form>
</body>
</html>
