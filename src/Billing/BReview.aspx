<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.BReview" %>
<!DOCTYPE html>
<html>
<head><title>Billing Review</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:TextBox ID="txtExpensePartOfContract" runat="server" />
<asp:TextBox ID="txtWUD" runat="server" />
<asp:TextBox ID="lblInvNum" runat="server" />
<asp:DropDownList ID="ddToMonth" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddToDay" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddToYear" runat="server"><asp:ListItem Text="1980" /><asp:ListItem Text="1981" /><asp:ListItem Text="1982" /><asp:ListItem Text="1983" /><asp:ListItem Text="1984" /><asp:ListItem Text="1985" /><asp:ListItem Text="1986" /><asp:ListItem Text="1987" /><asp:ListItem Text="1988" /><asp:ListItem Text="1989" /><asp:ListItem Text="1990" /><asp:ListItem Text="1991" /><asp:ListItem Text="1992" /><asp:ListItem Text="1993" /><asp:ListItem Text="1994" /><asp:ListItem Text="1995" /><asp:ListItem Text="1996" /><asp:ListItem Text="1997" /><asp:ListItem Text="1998" /><asp:ListItem Text="1999" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:DropDownList ID="ddFromMonth" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddFromDay" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddFromYear" runat="server"><asp:ListItem Text="1980" /><asp:ListItem Text="1981" /><asp:ListItem Text="1982" /><asp:ListItem Text="1983" /><asp:ListItem Text="1984" /><asp:ListItem Text="1985" /><asp:ListItem Text="1986" /><asp:ListItem Text="1987" /><asp:ListItem Text="1988" /><asp:ListItem Text="1989" /><asp:ListItem Text="1990" /><asp:ListItem Text="1991" /><asp:ListItem Text="1992" /><asp:ListItem Text="1993" /><asp:ListItem Text="1994" /><asp:ListItem Text="1995" /><asp:ListItem Text="1996" /><asp:ListItem Text="1997" /><asp:ListItem Text="1998" /><asp:ListItem Text="1999" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:LinkButton ID="lnkFilters" runat="server" Text="Filters" />
<asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
<asp:Label ID="lblToday" runat="server" />
<asp:Label ID="Label3" runat="server" Text="Dates" />
<asp:Label ID="lblTo" runat="server" Text="To" />
<asp:DropDownList ID="ToRangeCombo" runat="server" />
<asp:Label ID="lblFrom" runat="server" />
<asp:Label ID="lblViewBy" runat="server" Text="View by" />
<asp:LinkButton ID="lnkToNextDay" runat="server" Text="&gt;" />
<asp:LinkButton ID="lnkFromToday" runat="server" Text="Today" />
<asp:LinkButton ID="lnkToPrevDay" runat="server" Text="&lt;" />
<asp:LinkButton ID="lnkFromPrevDay" runat="server" Text="&lt;" />
<asp:LinkButton ID="lnkToToday" runat="server" Text="Today" />
<asp:LinkButton ID="lnkFromNextDay" runat="server" Text="&gt;" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="cmbFrom" runat="server" />
<asp:TextBox ID="txtTo" runat="server" />
<asp:TextBox ID="txtFrom" runat="server" />
<img id="ImgCalendar" runat="server" alt="" />
<asp:Image ID="LnkListFROM" runat="server" AlternateText="List" />
<asp:Image ID="LnkListTO" runat="server" AlternateText="List" />
<asp:Panel ID="Panel2" runat="server"></asp:Panel>
<asp:LinkButton ID="lnkInvPrevDay" runat="server" Text="&lt;" />
<asp:LinkButton ID="lnkInvToday" runat="server" Text="Today" />
<asp:LinkButton ID="lnkInvNextDay" runat="server" Text="&gt;" />
<asp:DropDownList ID="ddInvMonth" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddInvDay" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddInvYear" runat="server"><asp:ListItem Text="1980" /><asp:ListItem Text="1981" /><asp:ListItem Text="1982" /><asp:ListItem Text="1983" /><asp:ListItem Text="1984" /><asp:ListItem Text="1985" /><asp:ListItem Text="1986" /><asp:ListItem Text="1987" /><asp:ListItem Text="1988" /><asp:ListItem Text="1989" /><asp:ListItem Text="1990" /><asp:ListItem Text="1991" /><asp:ListItem Text="1992" /><asp:ListItem Text="1993" /><asp:ListItem Text="1994" /><asp:ListItem Text="1995" /><asp:ListItem Text="1996" /><asp:ListItem Text="1997" /><asp:ListItem Text="1998" /><asp:ListItem Text="1999" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:Label ID="Label11" runat="server" Text="% Complete" />
<asp:TextBox ID="txtPerComplete" runat="server" />
<asp:Label ID="Label10" runat="server" />
<asp:TextBox ID="txtMET" runat="server" />
<asp:Label ID="Label9" runat="server" />
<asp:Label ID="Label8" runat="server" Text="Service Tax" />
<asp:TextBox ID="txtMST" runat="server" />
<asp:Label ID="Label7" runat="server" Text="Retainer" />
<asp:TextBox ID="txtRetainer" runat="server" />
<asp:Label ID="Label6" runat="server" Text="Net Bill" />
<asp:TextBox ID="txtNetBill" runat="server" />
<asp:Label ID="Label5" runat="server" Text="Discount" />
<asp:TextBox ID="txtDiscount" runat="server" />
<asp:TextBox ID="txtInvNo" runat="server" />
<asp:Label ID="lblaHours" runat="server" Text="Invoice #" />
<asp:Label ID="Label16" runat="server" Text="PO #" />
<asp:TextBox ID="txtPONo" runat="server" />
<asp:TextBox ID="txtContractAmt" runat="server" />
<asp:Label ID="Label15" runat="server" Text="Contract" />
<asp:Label ID="Label12" runat="server" Text="Memo" />
<asp:TextBox ID="txtMemo" runat="server" />
<asp:Label ID="Label14" runat="server" Text="Expenses" />
<asp:Label ID="Label13" runat="server" Text="Services" />
<asp:Label ID="Label4" runat="server" />
<asp:Label ID="Label2" runat="server" Text="Project Retainer Available" />
<asp:TextBox ID="txtExpAmt" runat="server" />
<asp:TextBox ID="txtServiceAmt" runat="server" />
<asp:TextBox ID="txtRetAvail" runat="server" />
<asp:TextBox ID="txtClientRetAvail" runat="server" />
<asp:CheckBox ID="chkChangePerChangeProj" runat="server" Text="Change % complete of project" />
<asp:LinkButton ID="LnkFinalPayment" runat="server" Text="Final Payment" />
<asp:CheckBox ID="chkJointInvoice" runat="server" Text="Joint Invoice" AutoPostBack="true" />
<asp:CheckBox ID="chkAutoApplyRetainer" runat="server" Text="Auto apply retainer" AutoPostBack="true" />
<asp:CheckBox ID="chkUsePercent" runat="server" Text="Use %" />
<img id="Img2" runat="server" alt="" />
<asp:TextBox ID="txtFixedFee" runat="server" />
<asp:Label ID="lblFixedFee" runat="server" Text="Fixed Fee" />
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
<asp:DataGrid ID="gridBR" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" PagerStyle-Position="Top">
    <Columns>
        <asp:BoundColumn DataField="Row" Visible="false" />
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:TemplateColumn HeaderText="Joint" Visible="false"><ItemTemplate><asp:CheckBox ID="chkJoint" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Joint Inv #" Visible="false"><ItemTemplate><asp:TextBox ID="txtJInvNo" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" SortExpression="ClientID" />
        <asp:BoundColumn DataField="Description" HeaderText="Description" SortExpression="Description" />
        <asp:BoundColumn DataField="ContractType" HeaderText="Contract Type" SortExpression="ContractType" />
        <asp:BoundColumn DataField="DueDate" HeaderText="Due Date" SortExpression="DueDate" />
        <asp:BoundColumn DataField="AmtBilled" HeaderText="Billed" SortExpression="AmtBilled" DataFormatString="{0:N2}" />
        <asp:BoundColumn DataField="AmtPaid" HeaderText="Paid" SortExpression="AmtPaid" DataFormatString="{0:N2}" />
        <asp:BoundColumn DataField="Hrs" HeaderText="Hours" SortExpression="Hrs" />
        <asp:BoundColumn DataField="AmtBillable" HeaderText="Billable" SortExpression="AmtBillable" DataFormatString="{0:N2}" />
        <asp:BoundColumn DataField="Exp" HeaderText="Expenses" SortExpression="Exp" DataFormatString="{0:N2}" />
        <asp:BoundColumn DataField="AmtNextDue" HeaderText="Amount Due" SortExpression="AmtNextDue" DataFormatString="{0:N2}" />
        <asp:BoundColumn DataField="ProjMgr" HeaderText="Manager" SortExpression="ProjMgr" />
        <asp:TemplateColumn HeaderText="Journal"><ItemTemplate><asp:LinkButton ID="lstProjJournal" runat="server" Text="Journal" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
<asp:TextBox ID="txtMsg" runat="server" />
<asp:Image ID="ImgCover" runat="server" AlternateText="" />
<asp:TextBox ID="txtMETCeil" runat="server" />
<asp:TextBox ID="txt_INCLUDE_TAX_ON_INVOICE" runat="server" />
<asp:TextBox ID="txtMSTCeil" runat="server" />
<asp:TextBox ID="txtActualServiceAmt" runat="server" />
<asp:TextBox ID="txtMainServiceTax" runat="server" />
<asp:TextBox ID="txtMainExpenseTax" runat="server" />
<asp:TextBox ID="txtExpTaxAmt" runat="server" />
<asp:TextBox ID="txtServiceTaxAmt" runat="server" />
<asp:TextBox ID="txtContractAmount" runat="server" />
<asp:TextBox ID="txtServiceAmtBilledtoDate" runat="server" />
<asp:TextBox ID="txtExpenseAmountBilledToDate" runat="server" />
<asp:TextBox ID="txtMSTExcludeItemTax" runat="server" />
<asp:TextBox ID="txtMETExcludeItemTax" runat="server" />
<asp:TextBox ID="txtClientRetApplied" runat="server" />
<asp:TextBox ID="txtExtraAmountBilledtoDate" runat="server" />
<asp:TextBox ID="txtProjectFixedFee" runat="server" />
<asp:TextBox ID="txtExtraAmount" runat="server" />
<asp:TextBox ID="txtExtraTaxAmountBilledToDate" runat="server" />
<asp:TextBox ID="txtExtraExpAmount" runat="server" />
<asp:TextBox ID="txtExtraExpAmountBilledToDate" runat="server" />
<asp:TextBox ID="txtExtraExpTaxAmount" runat="server" />
<asp:TextBox ID="txtExtraExpTaxAmtBilledToDate" runat="server" />
<asp:TextBox ID="txtServiceTaxAmtBilledtoDate" runat="server" />
<asp:TextBox ID="txtExtraTaxAmount" runat="server" />
<asp:TextBox ID="txtExpenseTaxAmountBilledToDate" runat="server" />
<asp:TextBox ID="txtProjectContractType" runat="server" />
<asp:ImageButton ID="cmdWriteUp" runat="server" AlternateText="cmdWriteUp" />
<asp:LinkButton ID="lnkWriteUp" runat="server" Text="Write Up/Down" />
<asp:ImageButton ID="cmdExpDetails" runat="server" AlternateText="cmdExpDetails" />
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkTD" runat="server" Text="Time Details" />
<asp:ImageButton ID="cmdTD" runat="server" AlternateText="cmdTD" />
<asp:LinkButton ID="lnkExpDetails" runat="server" Text="Expense Details" />
<asp:LinkButton ID="lnkDraft" runat="server" Text="Save as Draft" />
<asp:ImageButton ID="cmdDraft" runat="server" AlternateText="cmdDraft" />
<asp:ImageButton ID="cmdProcess" runat="server" AlternateText="cmdProcess" />
<asp:LinkButton ID="lnkProcess" runat="server" Text="Process" />
<asp:Label ID="lblRows" runat="server" Text="Rows" />
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem Text="10" /><asp:ListItem Text="20" /><asp:ListItem Text="50" /><asp:ListItem Text="100" /></asp:DropDownList>
<asp:Label ID="Label1" runat="server" Text="Minimum bill amount" />
<asp:TextBox ID="txtminBillAmt" runat="server" />
<asp:CheckBox ID="chkFilters" runat="server" Text="Filters" AutoPostBack="true" />
<asp:LinkButton ID="LnkColChooser" runat="server" Text="Columns" />
<asp:CheckBox ID="chkUseBillingScheduleReminderDate" runat="server" Text="Use billing schedule reminder date" AutoPostBack="true" />
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
</form>
</body>
</html>
