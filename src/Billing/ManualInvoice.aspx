<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.ManualInvoice" %>
<!DOCTYPE html>
<html>
<head><title>Manual Invoice</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form2" runat="server">
<asp:LinkButton ID="lnkdtPrev" runat="server" Text="&lt;" />
<asp:LinkButton ID="lnkdtToday" runat="server" Text="Today" />
<asp:LinkButton ID="lnkdtNext" runat="server" Text="&gt;" />
<asp:Label ID="lblInvoiceDate" runat="server" Text="Invoice Date" />
<asp:DropDownList ID="ddday" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddMonth" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddYear" runat="server"><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:TextBox ID="lblClient" runat="server" TextMode="MultiLine" />
<asp:Label ID="lblBillTo" runat="server" Text="Bill To" />
<asp:Label ID="lblInvoiceNo" runat="server" Text="Invoice #" />
<asp:TextBox ID="txtInv" runat="server" />
<asp:Label ID="lblLoadFrom" runat="server" Text="Load from" />
<asp:Label ID="lblLoadFromTE" runat="server" Text="Load from time and expense" />
<asp:DropDownList ID="ddBudget" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="ddPrevInvoice" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="ddEstimate" runat="server" AutoPostBack="true" />
<asp:Label ID="lblBudget" runat="server" Text="Budget" />
<asp:Label ID="lblEstimate" runat="server" Text="Estimate" />
<asp:Label ID="lblPrevInvoiceNo" runat="server" Text="Previous Invoice" />
<asp:DropDownList ID="ddBillingSchedule" runat="server" AutoPostBack="true" />
<asp:Label ID="lblBillingSchedule" runat="server" Text="Billing Schedule" />
<asp:Panel ID="pnlLoadFrom" runat="server"></asp:Panel>
<asp:DropDownList ID="ddTEDayFrom" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddTEMonthFrom" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddTEYearFrom" runat="server"><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:DropDownList ID="ddTEDayTo" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddTEMonthTo" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddTEYearTo" runat="server"><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:Label ID="lblPeriodFrom" runat="server" Text="From" />
<asp:Label ID="lblPeriodTo" runat="server" Text="To" />
<asp:LinkButton ID="lnkTEFromPrev" runat="server" Text="&lt;" />
<asp:LinkButton ID="lnkTEFromToday" runat="server" Text="Today" />
<asp:LinkButton ID="lnkTEFromNext" runat="server" Text="&gt;" />
<asp:LinkButton ID="lnkTEToPrev" runat="server" Text="&lt;" />
<asp:LinkButton ID="lnkTEToToday" runat="server" Text="Today" />
<asp:LinkButton ID="lnkTEToNext" runat="server" Text="&gt;" />
<asp:CheckBox ID="chkNonBilllableItems" runat="server" Text="Include non-billable items" />
<asp:CheckBox ID="chkShowDates" runat="server" Text="Show dates" />
<asp:ImageButton ID="cmdRefreshTE" runat="server" AlternateText="cmdRefreshTE" />
<asp:LinkButton ID="lnkRefreshTE" runat="server" Text="Fill from Time and Expense" />
<asp:CheckBox ID="chkGroupbyItem" runat="server" Text="Group by item" />
<asp:Panel ID="pnlLoadFromTE" runat="server"></asp:Panel>
<asp:DropDownList ID="ddInvNum" runat="server" AutoPostBack="true" />
<asp:Image ID="imgListProjectID" runat="server" AlternateText="List" /><input type="hidden" id="Hidden2" value="0" />
<asp:Label ID="Label7" runat="server" Text="Memo" />
<asp:TextBox ID="txtMemo" runat="server" />
<asp:Label ID="Label10" runat="server" Text="Invoice" />
<asp:Image ID="memoTimeStamp" runat="server" AlternateText="Time stamp" />
<asp:TextBox ID="txtExemptItemTax" runat="server" />
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
<asp:ImageButton ID="cmdExpDetails" runat="server" AlternateText="cmdExpDetails" />
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:LinkButton ID="lnkPreview" runat="server" Text="Preview" />
<asp:ImageButton ID="cmdPreview" runat="server" AlternateText="cmdPreview" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkTD" runat="server" Text="Time Details" />
<asp:ImageButton ID="cmdTD" runat="server" AlternateText="cmdTD" />
<asp:LinkButton ID="lnkExpDetails" runat="server" Text="Expense Details" />
<asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
<asp:ImageButton ID="cmdProcess" runat="server" AlternateText="cmdProcess" />
<asp:LinkButton ID="lnkProcess" runat="server" Text="Process" />
<asp:Label ID="lblRows" runat="server" Text="Rows" />
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem Text="10" /><asp:ListItem Text="20" /><asp:ListItem Text="50" /></asp:DropDownList>
<asp:CheckBox ID="chkFilters" runat="server" Text="Filters" AutoPostBack="true" />
<asp:TextBox ID="lblsubtotal" runat="server" />
<asp:Label ID="Label15" runat="server" Text="Services" />
<asp:Label ID="Label14" runat="server" Text="Expenses" />
<asp:Label ID="Label13" runat="server" Text="Retainer Available" />
<asp:Label ID="Label4" runat="server" Text="Client Retainer" />
<asp:Label ID="Label2" runat="server" Text="Subtotal" />
<asp:TextBox ID="txtExpAmt" runat="server" />
<asp:TextBox ID="txtServiceAmt" runat="server" />
<asp:TextBox ID="txtRetAva" runat="server" />
<asp:TextBox ID="txtClientRetainer" runat="server" />
<asp:Label ID="lblTax" runat="server" Text="Tax" />
<asp:TextBox ID="lblTaxTot" runat="server" />
<asp:Label ID="Label1" runat="server" Text="Misc." />
<asp:TextBox ID="mskMisc" runat="server" />
<asp:Label ID="Label3" runat="server" Text="Discount" />
<asp:TextBox ID="mskDisc" runat="server" />
<asp:TextBox ID="mskRetainer" runat="server" />
<asp:Label ID="Label8" runat="server" Text="Retainer" />
<asp:TextBox ID="lblTotal" runat="server" />
<asp:Label ID="Label5" runat="server" Text="Total" />
<asp:Label ID="Label11" runat="server" Text="Paid Today" />
<asp:Label ID="Label6" runat="server" Text="Retainage" />
<asp:TextBox ID="mskPaidToday" runat="server" />
<asp:Label ID="Label12" runat="server" Text="Balance Due" />
<asp:TextBox ID="txtRetainage" runat="server" />
<asp:TextBox ID="lblBalDue" runat="server" />
<asp:Label ID="Label9" runat="server" />
<asp:TextBox ID="txtServiceTaxAmt" runat="server" />
<asp:TextBox ID="txtExpTaxAmt" runat="server" />
<asp:TextBox ID="TaxAmt" runat="server" />
<asp:Label ID="Label18" runat="server" />
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
<asp:TextBox ID="txtProjectID" runat="server" AutoPostBack="true" />
<asp:Label ID="lblProjectID" runat="server" Text="Project" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
<asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:LinkButton ID="lnkProjJournal" runat="server" Text="Journal" />
<asp:ImageButton ID="cmdProjJournal" runat="server" AlternateText="cmdProjJournal" />
<asp:Panel ID="pnlToolBar" runat="server"></asp:Panel>
<asp:DataGrid ID="grdManualInv" runat="server" AutoGenerateColumns="false" ShowFooter="true" AllowPaging="true" AllowSorting="true">
    <Columns>
        <asp:TemplateColumn>
            <ItemTemplate><asp:ImageButton ID="btnEdit" runat="server" CommandName="Edit" AlternateText="Edit" /> <asp:ImageButton ID="btnDel" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate>
            <EditItemTemplate><asp:ImageButton ID="btnUpdate" runat="server" CommandName="Update" AlternateText="Update" /> <asp:ImageButton ID="btnCancel" runat="server" CommandName="Cancel" AlternateText="Cancel" /></EditItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn><FooterTemplate><asp:ImageButton ID="btnInsert" runat="server" CommandName="Insert" AlternateText="Add" /></FooterTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Item">
            <ItemTemplate><%# Eval("ManInvItemID") %></ItemTemplate>
            <EditItemTemplate><asp:TextBox ID="txtEditItemID" runat="server" Text='<%# Eval("ManInvItemID") %>' /></EditItemTemplate>
            <FooterTemplate><asp:TextBox ID="txtNewItemID" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Description" SortExpression="Description">
            <ItemTemplate><%# Eval("Description") %></ItemTemplate>
            <EditItemTemplate><asp:TextBox ID="txtEditDescription" runat="server" Text='<%# Eval("Description") %>' /></EditItemTemplate>
            <FooterTemplate><asp:TextBox ID="txtNewDescription" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Amount" SortExpression="Amount">
            <ItemTemplate><%# Eval("Amount") %></ItemTemplate>
            <EditItemTemplate><asp:TextBox ID="txtEditAmount" runat="server" Text='<%# Eval("Amount") %>' /></EditItemTemplate>
            <FooterTemplate><asp:TextBox ID="txtNewAmount" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="% Complete">
            <ItemTemplate><%# Eval("PercentComplete") %></ItemTemplate>
            <EditItemTemplate><asp:TextBox ID="txtEditPercentComplete" runat="server" Text='<%# Eval("PercentComplete") %>' /></EditItemTemplate>
            <FooterTemplate><asp:TextBox ID="txtNewPercentComplete" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Tax %">
            <ItemTemplate><%# Eval("Taxpercent") %></ItemTemplate>
            <EditItemTemplate><asp:TextBox ID="txtEditTaxPerc" runat="server" Text='<%# Eval("Taxpercent") %>' /></EditItemTemplate>
            <FooterTemplate><asp:TextBox ID="txtNewTaxPerc" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="TaxAmt" HeaderText="Tax" ReadOnly="true" DataFormatString="{0:N2}" />
        <asp:BoundColumn DataField="TotalAmt" HeaderText="Total" ReadOnly="true" DataFormatString="{0:N2}" />
        <asp:TemplateColumn HeaderText="Expense">
            <ItemTemplate><asp:CheckBox ID="chkIsExpense" runat="server" Enabled="false" Checked='<%# Eval("ExpFlag") is bool && (bool)Eval("ExpFlag") %>' /></ItemTemplate>
            <EditItemTemplate><asp:CheckBox ID="chkEditIsExpense" runat="server" Checked='<%# Eval("ExpFlag") is bool && (bool)Eval("ExpFlag") %>' /></EditItemTemplate>
            <FooterTemplate><asp:CheckBox ID="chkNewIsExpense" runat="server" /></FooterTemplate>
        </asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
<asp:Panel ID="conformationPanel" runat="server" Visible="false">
<asp:Label ID="lblconformationCap" runat="server" Text="Process Invoice" /><br />
<asp:Label ID="lblconformationText" runat="server" Text="Mark the time and expense entries of this invoice as billed?" /><br />
<asp:Button ID="btnYes" runat="server" Text="Yes" /> <asp:Button ID="btnNo" runat="server" Text="No" /> <asp:Button ID="btnCancel" runat="server" Text="Cancel" />
</asp:Panel>
</form>
</body>
</html>
