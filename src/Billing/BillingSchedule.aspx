<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Billing_BillingSchedule" %>
<!DOCTYPE html>
<html>
<head><title>Billing Schedule</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="Label1" runat="server" />
<asp:TextBox ID="txtProj" runat="server" AutoPostBack="true" />
<asp:Image ID="lstproj" runat="server" AlternateText="List" />
<asp:LinkButton ID="lnkProjFilter" runat="server" Text="Filter" />
<asp:Label ID="Label3" runat="server" Text="Contract Type" />
<asp:Label ID="Label4" runat="server" Text="Retainer" />
<asp:Label ID="Label5" runat="server" Text="Net Billable" />
<asp:TextBox ID="txtNetBillable" runat="server" />
<asp:TextBox ID="txtContractType" runat="server" />
<asp:TextBox ID="txtRetAmt" runat="server" />
<asp:Label ID="Label2" runat="server" Text="Contract Amount" />
<asp:TextBox ID="txtContractAmt" runat="server" />
<asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
<asp:HiddenField ID="Hidden2" runat="server" />
<asp:TextBox ID="txtBill" runat="server" />
<asp:Label ID="lblBill" runat="server" Text="Bill #" />
<asp:Label ID="lblchgAmt" runat="server" Text="Amount" />
<asp:Label ID="Label6" runat="server" Text="Retainer Applied" />
<asp:TextBox ID="txtRetEdtble" runat="server" />
<asp:Label ID="Label7" runat="server" Text="Net Bill" />
<asp:Label ID="Label10" runat="server" Text="Amount %" />
<asp:TextBox ID="txtNetBilEdble" runat="server" />
<asp:TextBox ID="txtAmtEdtble" runat="server" />
<asp:Label ID="Label8" runat="server" Text="Retainer %" />
<asp:Label ID="Label9" runat="server" Text="Notes" />
<asp:TextBox ID="txtPerRetAmtEdtble" runat="server" />
<asp:TextBox ID="txtPerCntAmtEdtble" runat="server" />
<asp:CheckBox ID="chkExp" runat="server" Text="Include expenses" />
<asp:CheckBox ID="chkExt" runat="server" Text="Include extra" />
<asp:CheckBox ID="ChkShwNotes" runat="server" Text="Show notes on invoice" />
<asp:TextBox ID="txtBSNotesEdtble" runat="server" />
<asp:Label ID="Label11" runat="server" Text="Date" />
<asp:DropDownList ID="ddMonth" runat="server"><asp:ListItem Text="MM" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /></asp:DropDownList>
<asp:DropDownList ID="ddDay" runat="server"><asp:ListItem Text="DD" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddYear" runat="server"><asp:ListItem Text="YYYY" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:HiddenField ID="HiddenField1" runat="server" />
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:Label ID="lblRows" runat="server" Text="Rows" />
<asp:DropDownList ID="ddRows" runat="server"><asp:ListItem Text="10" /><asp:ListItem Text="20" /><asp:ListItem Text="50" /><asp:ListItem Text="100" /></asp:DropDownList>
<asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
<asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="cmdUpdate" />
<asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:CheckBox ID="chkFilters" runat="server" Text="Filters" AutoPostBack="true" />
<asp:Label ID="Label12" runat="server" Text="Totals: Amount" />
<asp:Label ID="Label13" runat="server" Text="Amount %" />
<asp:Label ID="Label14" runat="server" Text="Retainer %" />
<asp:TextBox ID="txtSumryBillAmount" runat="server" />
<asp:TextBox ID="txtSumryAmtPercnt" runat="server" />
<asp:TextBox ID="txtSumRetPer" runat="server" />
<asp:Label ID="Label15" runat="server" Text="Retainer" />
<asp:TextBox ID="txtSumRetAmt" runat="server" />
<asp:TextBox ID="txtSumNetAmt" runat="server" />
<asp:Label ID="Label16" runat="server" Text="Net" />
<asp:Panel ID="Panel2" runat="server"></asp:Panel>
<asp:DataGrid ID="gridBS" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project" />
        <asp:BoundColumn DataField="BSDBillNum" HeaderText="Bill #" SortExpression="BSDBillNum" />
        <asp:BoundColumn DataField="BSDAmount" HeaderText="Amount" SortExpression="BSDAmount" />
        <asp:BoundColumn DataField="BSDRetainerAppliedAmt" HeaderText="Retainer" SortExpression="BSDRetainerAppliedAmt" />
        <asp:BoundColumn DataField="calc_BSDNetBill" HeaderText="Net Bill" SortExpression="calc_BSDNetBill" />
        <asp:TemplateColumn HeaderText="Incl. Exp."><ItemTemplate><asp:CheckBox ID="ChkBSDInclExp" runat="server" Enabled="false" Checked='<%# Convert.ToString(Eval("BSDInclExp")) == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Incl. Extra"><ItemTemplate><asp:CheckBox ID="ChkBSDInclExt" runat="server" Enabled="false" Checked='<%# Convert.ToString(Eval("BSDInclExtra")) == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="BSDPercent" HeaderText="Amount %" SortExpression="BSDPercent" />
        <asp:BoundColumn DataField="BSDRetainerAppliedPerc" HeaderText="Retainer %" SortExpression="BSDRetainerAppliedPerc" />
        <asp:BoundColumn DataField="BSDDate" HeaderText="Date" SortExpression="BSDDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="BSDNotes" HeaderText="Notes" />
        <asp:TemplateColumn HeaderText="Notes on Invoice"><ItemTemplate><asp:CheckBox ID="ChkShwNotOnInv" runat="server" Enabled="false" Checked='<%# Convert.ToString(Eval("BSShowNotesonInv")) == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="TransactionID" Visible="false" />
        <asp:BoundColumn DataField="BSDCounter" Visible="false" />
        <asp:BoundColumn DataField="TransNumOld" Visible="false" />
        <asp:BoundColumn DataField="BSDStatus" HeaderText="Status" SortExpression="BSDStatus" />
    </Columns>
</asp:DataGrid>
</form>
</body>
</html>
