<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="WebSuite.TimeExpense_SimpleEL" %>
<!DOCTYPE html>
<html>
<head><title>Simple Expense Log</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:GridView ID="gridELSimple" runat="server" AutoGenerateColumns="false" ShowFooter="true">
    <Columns>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectID" runat="server" Text='<%# Eval("ProjectID") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="txtExpID" runat="server" Text='<%# Eval("ExpID") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtELDescription" runat="server" Text='<%# Eval("ELDescription") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H0" runat="server" Columns="4" Text='<%# Eval("H0") %>' /><asp:TextBox ID="ELMemo0" runat="server" style="display:none" Text='<%# Eval("ELMemo0") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A0" runat="server" Columns="6" Text='<%# Eval("A0") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H1" runat="server" Columns="4" Text='<%# Eval("H1") %>' /><asp:TextBox ID="ELMemo1" runat="server" style="display:none" Text='<%# Eval("ELMemo1") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A1" runat="server" Columns="6" Text='<%# Eval("A1") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H2" runat="server" Columns="4" Text='<%# Eval("H2") %>' /><asp:TextBox ID="ELMemo2" runat="server" style="display:none" Text='<%# Eval("ELMemo2") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A2" runat="server" Columns="6" Text='<%# Eval("A2") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H3" runat="server" Columns="4" Text='<%# Eval("H3") %>' /><asp:TextBox ID="ELMemo3" runat="server" style="display:none" Text='<%# Eval("ELMemo3") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A3" runat="server" Columns="6" Text='<%# Eval("A3") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H4" runat="server" Columns="4" Text='<%# Eval("H4") %>' /><asp:TextBox ID="ELMemo4" runat="server" style="display:none" Text='<%# Eval("ELMemo4") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A4" runat="server" Columns="6" Text='<%# Eval("A4") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H5" runat="server" Columns="4" Text='<%# Eval("H5") %>' /><asp:TextBox ID="ELMemo5" runat="server" style="display:none" Text='<%# Eval("ELMemo5") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A5" runat="server" Columns="6" Text='<%# Eval("A5") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="H6" runat="server" Columns="4" Text='<%# Eval("H6") %>' /><asp:TextBox ID="ELMemo6" runat="server" style="display:none" Text='<%# Eval("ELMemo6") %>' /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="A6" runat="server" Columns="6" Text='<%# Eval("A6") %>' /></ItemTemplate></asp:TemplateField>
        <asp:BoundField HeaderText="Units" DataField="RowTotal" />
        <asp:BoundField HeaderText="Amount" DataField="RowTotalCost" />
    </Columns>
</asp:GridView>
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="true"><asp:ListItem Text="Employee" /><asp:ListItem Text="Vendor" /></asp:DropDownList>
<asp:TextBox ID="txtEmpProj" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="ddMonth" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddDay" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddYear" runat="server"><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:Label ID="lblTotalBillablePerc" runat="server" />
<asp:Label ID="lblBillableUnits" runat="server" />
<asp:Label ID="lblNonBillableUnits" runat="server" />
<asp:Label ID="lblTotalUnits" runat="server" />
<asp:CheckBox ID="chkFilters" runat="server" />
<asp:CheckBox ID="chkMemoOnJournal" runat="server" />
<asp:CheckBox ID="chkMemoOnInvoice" runat="server" />
<asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:LinkButton ID="lstExpense" runat="server" Text="lstExpense" />
<asp:LinkButton ID="lstProject" runat="server" Text="lstProject" />
<asp:Calendar ID="Calendar1" runat="server" /> <%-- events: SelectionChanged,VisibleMonthChanged --%>
<asp:TextBox ID="txtMemo" runat="server" />
<asp:Panel ID="pnlMemo" runat="server"></asp:Panel>
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:HiddenField ID="txtHiddenIsDirty" runat="server" />
<asp:HiddenField ID="txtShowAmount" runat="server" Value="0" />
<asp:HiddenField ID="HiddenF1" runat="server" />
<asp:Label ID="lblEmpProj" runat="server" />
<asp:Image ID="_employeeLookupImage" runat="server" AlternateText="List" />
<asp:LinkButton ID="lnkPreviousDay" runat="server" Text="PreviousDay" />
<asp:LinkButton ID="lnkNextDay" runat="server" Text="NextDay" />
<asp:LinkButton ID="lnkToday" runat="server" Text="Today" />
<asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="LnkEmpProjFilters" />
<asp:Label ID="lblViewBy" runat="server" />
<asp:Label ID="lblPeriodIncl" runat="server" />
<asp:RadioButton ID="optAmount" runat="server" GroupName="Show" Text="Amount" />
<asp:RadioButton ID="optUnits" runat="server" GroupName="Show" Text="Units" Checked="true" />
<asp:Label ID="lblShow" runat="server" />
<asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
<asp:Panel ID="pnlSelection" runat="server"></asp:Panel>
<asp:TextBox ID="txtMsg" runat="server" />
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:CheckBox ID="chkSubmitted" runat="server" />
<asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="cmdSubmit" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
<asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
<asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
<asp:CheckBox ID="chkShowMemo" runat="server" />
<asp:CheckBox ID="chkMatchByName" runat="server" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
<asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="cmdPrevious" />
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="cmdNext" />
<asp:LinkButton ID="lnkNext" runat="server" Text="Next" />
</form>
</body>
</html>
