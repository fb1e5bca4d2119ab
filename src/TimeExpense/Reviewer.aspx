<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Reviewer" %>
<!DOCTYPE html>
<html>
<head><title>Reviewer</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:DropDownList ID="ddToMonth" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddToDay" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddToYear" runat="server"><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:DropDownList ID="ddFromMonth" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddFromDay" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddFromYear" runat="server"><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" />
<asp:Label ID="lblToday" runat="server" Text="" />
<asp:Label ID="Label3" runat="server" Text="Date range" />
<asp:Label ID="lblTo" runat="server" Text="To" />
<asp:DropDownList ID="cmbTo" runat="server" />
<asp:Label ID="lblFrom" runat="server" Text="From" />
<asp:Label ID="lblViewBy" runat="server" Text="View by" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="cmbFrom" runat="server" />
<asp:TextBox ID="txtTo" runat="server" />
<asp:Image ID="imgListTo" runat="server" AlternateText="List" />
<asp:TextBox ID="txtFrom" runat="server" />
<asp:Image ID="imgListFrom" runat="server" AlternateText="List" />
<asp:Label ID="Label1" runat="server" Text="Show" />
<asp:CheckBox ID="chkApprovedOnly" runat="server" Text="Approved only" />
<asp:CheckBox ID="chkUnApprovedOnly" runat="server" Text="Unapproved only" />
<asp:CheckBox ID="chkBilledOnly" runat="server" Text="Billed only" />
<asp:CheckBox ID="chkUnBilledOnly" runat="server" Text="Unbilled only" />
<asp:CheckBox ID="chkSubmittedOnly" runat="server" Text="Submitted only" />
<asp:CheckBox ID="chkUnSubmittedOnly" runat="server" Text="Unsubmitted only" />
<asp:CheckBox ID="chkRejectedOnly" runat="server" Text="Rejected only" />
<asp:CheckBox ID="Chck_ShowVendorBills" runat="server" Text="Vendor bills only" />
<asp:Panel ID="Panel2" runat="server"></asp:Panel>
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
<asp:ImageButton ID="cmdApprove" runat="server" AlternateText="Approve" />
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" />
<asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
<asp:Label ID="lblRows" runat="server" Text="Rows" />
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem Text="10" /><asp:ListItem Text="20" /><asp:ListItem Text="50" /><asp:ListItem Text="100" /></asp:DropDownList>
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:ListBox ID="lstReporttypes" runat="server" Visible="false"><asp:ListItem Text="Time and Expense Review" /></asp:ListBox>
<asp:DataGrid ID="grdReviewer" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true">
    <Columns>
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate> <asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Type" SortExpression="Type"><ItemTemplate><asp:Label ID="LBLType" runat="server" Text='<%# Eval("Type") %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="ItemID" HeaderText="Activity / Expense" SortExpression="ItemID" />
        <asp:BoundColumn DataField="dDate" HeaderText="Date" SortExpression="dDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="Units" HeaderText="Units" SortExpression="Units" />
        <asp:BoundColumn DataField="Description" HeaderText="Description" SortExpression="Description" />
        <asp:BoundColumn DataField="CRate" HeaderText="Cost" SortExpression="CRate" />
        <asp:BoundColumn DataField="BRate" HeaderText="Bill" SortExpression="BRate" />
        <asp:BoundColumn DataField="ApprovedBy" HeaderText="Approved By" SortExpression="ApprovedBy" />
        <asp:TemplateColumn HeaderText="Approved"><ItemTemplate><asp:CheckBox ID="chkApproved" runat="server" Enabled="false" Checked='<%# ff_IsNull(Eval("Approved")) %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Billable"><ItemTemplate><asp:CheckBox ID="chkBilled" runat="server" Enabled="false" Checked='<%# ff_IsNull(Eval("Billed")) %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="InvNum" HeaderText="Invoice" SortExpression="InvNum" />
        <asp:BoundColumn DataField="BillStatus" HeaderText="Billed" SortExpression="BillStatus" />
        <asp:BoundColumn DataField="ID" Visible="false" />
        <asp:TemplateColumn HeaderText="Status"><ItemTemplate><asp:Image ID="imgSubmit" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgType" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgVendorBill" runat="server" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
</form>
</body>
</html>
