<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.ExpenseLogPage2" %>
<!DOCTYPE html>
<html>
<head><title>Expense Log</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:LinkButton ID="lnkPreviousDay2" runat="server" Text="PreviousDay2" />
<asp:LinkButton ID="lnkNextDay2" runat="server" Text="NextDay2" />
<asp:LinkButton ID="lnkToday2" runat="server" Text="Today2" />
<asp:CheckBox ID="chkPaid" runat="server" AutoPostBack="true" />
<asp:CheckBox ID="chkReimb" runat="server" />
<asp:CheckBox ID="chkSubmit" runat="server" />
<asp:CheckBox ID="chkShowELMemoOnJournal" runat="server" />
<asp:CheckBox ID="chkShowELMemoOnInvoice" runat="server" />
<asp:LinkButton ID="lnkExpenseFilters" runat="server" Text="ExpenseFilters" />
<asp:TextBox ID="txtExpense" runat="server" AutoPostBack="true" />
<asp:TextBox ID="txtEmpProj2" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="ddYear2" runat="server"><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:DropDownList ID="ddYearPaid" runat="server"><asp:ListItem Text="YYYY" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:DropDownList ID="ddDayPaid" runat="server"><asp:ListItem Text="DD" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddMonthPaid" runat="server"><asp:ListItem Text="MM" /><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:Label ID="lblPaidDate" runat="server" />
<img id="imgDatePaid" runat="server" alt="" />
<asp:DropDownList ID="ddDay2" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddMonth2" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:Label ID="lblTEDate" runat="server" />
<asp:Label ID="lblEmpProj2" runat="server" />
<asp:Label ID="lblExpenseID" runat="server" />
<asp:Label ID="lblELDescription" runat="server" />
<asp:TextBox ID="txtELDescription" runat="server" />
<asp:Label ID="lblUnits" runat="server" />
<asp:Label ID="lblCost" runat="server" />
<asp:Label ID="_markupLabel" runat="server" />
<asp:Label ID="lblchgAmt" runat="server" />
<asp:Label ID="lblELTax1" runat="server" />
<asp:Label ID="ExpenseTaxLabel2" runat="server" />
<asp:Label ID="ExpenseTaxLabel3" runat="server" />
<asp:Label ID="lblProjectName" runat="server" />
<asp:TextBox ID="txtUnits" runat="server" />
<asp:TextBox ID="txtCost" runat="server" />
<asp:TextBox ID="txtMU" runat="server" />
<asp:TextBox ID="txtchgAmt" runat="server" />
<asp:TextBox ID="txtELTax1" runat="server" />
<asp:TextBox ID="txtELTax2" runat="server" />
<asp:TextBox ID="txtELTax3" runat="server" />
<asp:TextBox ID="txtProjectName" runat="server" />
<asp:CheckBox ID="chkBillable" runat="server" />
<asp:CheckBox ID="chkApproved" runat="server" />
<asp:CheckBox ID="chkCostIncludesMET" runat="server" />
<asp:CheckBox ID="chkBillStatus" runat="server" />
<asp:TextBox ID="txtELMemo" runat="server" />
<asp:LinkButton ID="lnkEmpProj2Filters" runat="server" Text="EmpProj2Filters" />
<asp:Label ID="Label1" runat="server" />
<asp:CheckBox ID="chkMatchByName" runat="server" />
<asp:Image ID="_employeeLookupLink2" runat="server" AlternateText="List" />
<asp:Image ID="lstExpense" runat="server" AlternateText="List" />
<input type="hidden" id="HdnDoPostBkExpnLst" name="HdnDoPostBkExpnLst" value="0" />
<input type="hidden" id="HdnDoPostBKtxtEmpProj2" name="HdnDoPostBKtxtEmpProj2" value="0" />
<asp:Label ID="LblExpnsOthr2" runat="server" />
<asp:TextBox ID="TxtCstm1" runat="server" />
<asp:Label ID="LblExpnsOthr1" runat="server" />
<asp:TextBox ID="TxtCstm2" runat="server" />
<asp:Label ID="LblExpnsOthr3" runat="server" />
<asp:TextBox ID="TxtCstm3" runat="server" />
<asp:CheckBox ID="chkELXtra" runat="server" />
<asp:CheckBox ID="chkFlag1" runat="server" />
<asp:CheckBox ID="chkFlag2" runat="server" />
<asp:CheckBox ID="chkFlag3" runat="server" />
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
<asp:Label ID="lblCompany" runat="server" />
<asp:Image ID="ImgCover" runat="server" />
<asp:LinkButton ID="lnkPrintEL" runat="server" Text="PrintEL" />
<img id="cmdFind" runat="server" alt="" />
<asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="cmdSubmit" />
<asp:LinkButton ID="lnkLastTen" runat="server" Text="LastTen" />
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:LinkButton ID="lnkCancelAll" runat="server" Text="CancelAll" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:ImageButton ID="cmdCancelAll" runat="server" AlternateText="cmdCancelAll" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
<asp:LinkButton ID="lnkFind" runat="server" Text="Find" />
<asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
<asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="cmdUpdate" />
<asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="true" />
<asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
<asp:DropDownList ID="ddApplyFilters" runat="server"><asp:ListItem Value="All" Text="All" /><asp:ListItem Value="Submitted" /><asp:ListItem Value="Unsubmitted" /></asp:DropDownList>
<asp:Label ID="Label4" runat="server" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:TextBox ID="txtELID" runat="server" />
<asp:DataGrid ID="gridEL" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Open" />
        <asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate> <asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ELID" Visible="false" />
        <asp:BoundColumn DataField="ELDate" HeaderText="Date" SortExpression="ELDate" DataFormatString="{0:d}" />
        <asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="ExpID" SortExpression="ExpID" />
        <asp:BoundColumn DataField="ELDescription" HeaderText="Description" />
        <asp:BoundColumn DataField="ELUnits" HeaderText="Units" />
        <asp:BoundColumn DataField="ELCost" HeaderText="Cost" />
        <asp:BoundColumn DataField="ELChgAmt" HeaderText="Amount" />
        <asp:BoundColumn DataField="ELBilled" HeaderText="Billed" />
        <asp:BoundColumn DataField="ELPosted" HeaderText="Posted" />
        <asp:BoundColumn DataField="ELBillable" HeaderText="Billable" />
        <asp:BoundColumn DataField="VendorBillID" Visible="false" />
    </Columns>
</asp:DataGrid> <%-- events: Init,ItemDataBound,PageIndexChanged,SelectedIndexChanged,SortCommand --%>
<asp:LinkButton ID="lnkPreviousDay" runat="server" Text="PreviousDay" />
<asp:LinkButton ID="lnkNextDay" runat="server" Text="NextDay" />
<asp:LinkButton ID="lnkToday" runat="server" Text="Today" />
<asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="LnkEmpProjFilters" />
<asp:Label ID="lblRows" runat="server" />
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem Text="10" /><asp:ListItem Text="20" /><asp:ListItem Text="50" /><asp:ListItem Text="100" /></asp:DropDownList>
<asp:Label ID="lblViewBy" runat="server" />
<asp:Label ID="lblEmpProj" runat="server" />
<asp:Label ID="lblPeriod" runat="server" />
<asp:Label ID="lblPeriodIncl" runat="server" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="true"><asp:ListItem Text="Employee" /><asp:ListItem Text="Project" /><asp:ListItem Text="Vendor" /></asp:DropDownList>
<asp:TextBox ID="txtEmpProj" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="cmbPeriod" runat="server"><asp:ListItem Text="Day" /><asp:ListItem Text="Week" Selected="true" /><asp:ListItem Text="Bi-Weekly" /><asp:ListItem Value="All" Text="All" /></asp:DropDownList>
<asp:DropDownList ID="ddMonth" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddDay" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddYear" runat="server"><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:Image ID="EmployeeListIcon" runat="server" AlternateText="List" />
<asp:Panel ID="pnlSelection" runat="server"></asp:Panel>
<asp:TextBox ID="txtMsg" runat="server" />
<asp:RadioButton ID="rViewBy" runat="server" GroupName="ViewByGroup" Checked="true" />
<asp:RadioButton ID="rViewBy2" runat="server" GroupName="ViewByGroup" />
<asp:Label ID="lblTotalCostAmt" runat="server" />
<asp:Calendar ID="Calendar1" runat="server" /> <%-- events: SelectionChanged --%>
<asp:LinkButton ID="TimeEntryLink" runat="server" Text="TimeEntryLink" />
<asp:Panel ID="pnlCalendar" runat="server"></asp:Panel>
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:Label ID="ViewByLabel" runat="server" />
<asp:Image ID="ViewByImage" runat="server" />
</form>
</body>
</html>
