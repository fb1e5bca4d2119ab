<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.TimeEntryPage" %>
<!DOCTYPE html>
<html>
<head><title>Time Card</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:TextBox ID="txtEmpProj2" runat="server" />
<asp:DropDownList ID="ddYear2" runat="server"><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:DropDownList ID="ddDay2" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddMonth2" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:TextBox ID="txtProjectName" runat="server" />
<asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
<asp:TextBox ID="txtTEID" runat="server" />
<asp:DataGrid ID="gridTE" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
        <asp:BoundColumn DataField="ID" />
        <asp:ButtonColumn CommandName="e1" Text="Edit" />
        <asp:BoundColumn DataField="TEID1" Visible="false" />
        <asp:BoundColumn DataField="AC1" />
        <asp:BoundColumn DataField="HRS1" />
        <asp:ButtonColumn CommandName="e2" Text="Edit" />
        <asp:BoundColumn DataField="TEID2" Visible="false" />
        <asp:BoundColumn DataField="AC2" />
        <asp:BoundColumn DataField="HRS2" />
        <asp:ButtonColumn CommandName="e3" Text="Edit" />
        <asp:BoundColumn DataField="TEID3" Visible="false" />
        <asp:BoundColumn DataField="AC3" />
        <asp:BoundColumn DataField="HRS3" />
        <asp:ButtonColumn CommandName="e4" Text="Edit" />
        <asp:BoundColumn DataField="TEID4" Visible="false" />
        <asp:BoundColumn DataField="AC4" />
        <asp:BoundColumn DataField="HRS4" />
        <asp:ButtonColumn CommandName="e5" Text="Edit" />
        <asp:BoundColumn DataField="TEID5" Visible="false" />
        <asp:BoundColumn DataField="AC5" />
        <asp:BoundColumn DataField="HRS5" />
        <asp:ButtonColumn CommandName="e6" Text="Edit" />
        <asp:BoundColumn DataField="TEID6" Visible="false" />
        <asp:BoundColumn DataField="AC6" />
        <asp:BoundColumn DataField="HRS6" />
        <asp:ButtonColumn CommandName="e7" Text="Edit" />
        <asp:BoundColumn DataField="TEID7" Visible="false" />
        <asp:BoundColumn DataField="AC7" />
        <asp:BoundColumn DataField="HRS7" />
        <asp:BoundColumn DataField="LineTotal" HeaderText="Total" />
    </Columns>
</asp:DataGrid>
<asp:Label ID="lblOther1" runat="server" />
<asp:Label ID="lblOther2" runat="server" />
<asp:Label ID="lblOther3" runat="server" />
<asp:Label ID="lblTETax1" runat="server" />
<asp:Label ID="lblTETax2" runat="server" />
<asp:Label ID="lblTETax3" runat="server" />
<asp:CheckBox ID="chkMatchByName" runat="server" />
<asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
<asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="true" />
<asp:DropDownList ID="ddStartTime" runat="server" />
<asp:DropDownList ID="ddStopTime" runat="server" />
<asp:TextBox ID="txtOther1" runat="server" />
<asp:TextBox ID="txtOther3" runat="server" />
<asp:TextBox ID="txtOther2" runat="server" />
<asp:CheckBox ID="chkSubmit" runat="server" />
<asp:TextBox ID="txtActivity" runat="server" AutoPostBack="true" />
<asp:TextBox ID="txtTEDescription" runat="server" />
<asp:TextBox ID="txtaHours" runat="server" />
<asp:TextBox ID="txtTEHours" runat="server" />
<asp:TextBox ID="txtTECostRate" runat="server" />
<asp:TextBox ID="txtTEBillRate" runat="server" />
<asp:TextBox ID="txtTETax1" runat="server" />
<asp:TextBox ID="txtTETax2" runat="server" />
<asp:TextBox ID="txtTETax3" runat="server" />
<asp:CheckBox ID="chkBillable" runat="server" />
<asp:CheckBox ID="chkApproved" runat="server" />
<asp:CheckBox ID="chkOT" runat="server" />
<asp:CheckBox ID="chkXtra" runat="server" />
<asp:CheckBox ID="chkComp" runat="server" />
<asp:CheckBox ID="chkBillStatus" runat="server" />
<asp:TextBox ID="txtTEMemo" runat="server" />
<asp:CheckBox ID="chkFlag1" runat="server" />
<asp:CheckBox ID="chkFlag2" runat="server" />
<asp:CheckBox ID="chkFlag3" runat="server" />
<asp:TextBox ID="txtTEOther1" runat="server" />
<asp:LinkButton ID="lnkCancelAll" runat="server" Text="CancelAll" />
<asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="cmdUpdate" />
<asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:ImageButton ID="cmdCancelAll" runat="server" AlternateText="cmdCancelAll" />
<asp:Label ID="lblPeriodIncl" runat="server" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="true"><asp:ListItem Text="Employee" /><asp:ListItem Text="Project" /><asp:ListItem Text="Vendor" /></asp:DropDownList>
<asp:TextBox ID="txtEmpProj" runat="server" />
<asp:DropDownList ID="cmbPeriod" runat="server"><asp:ListItem Text="Week" /><asp:ListItem Text="All Dates" /></asp:DropDownList>
<asp:DropDownList ID="ddMonth" runat="server"><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList>
<asp:DropDownList ID="ddDay" runat="server"><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddYear" runat="server"><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:Image ID="lstcmbEmp1" runat="server" AlternateText="List" />
<asp:Panel ID="pnlSelection" runat="server"></asp:Panel>
<asp:TextBox ID="txtMsg" runat="server" />
<asp:Calendar ID="Calendar1" runat="server" /> <%-- events: SelectionChanged --%>
<asp:RadioButton ID="rViewBy" runat="server" />
<asp:RadioButton ID="rViewBy2" runat="server" />
<asp:Panel ID="pnCalendar" runat="server"></asp:Panel>
<asp:Image ID="ImgCover" runat="server" />
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:Label ID="lblProjectName" runat="server" />
<asp:Image ID="lstActivity" runat="server" AlternateText="List" />
<input type="hidden" id="HdnDoPostBkActLst" name="HdnDoPostBkActLst" value="0" />
<asp:LinkButton ID="lnkEmpProj2Filters" runat="server" Text="EmpProj2Filters" />
<asp:Label ID="Label3" runat="server" />
<asp:Image ID="lstcmbEmp2" runat="server" AlternateText="List" />
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
<asp:Label ID="lblCompany" runat="server" />
<asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
<asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:RadioButtonList ID="chkSubmitted" runat="server" RepeatDirection="Horizontal" AutoPostBack="true"><asp:ListItem Text="Submitted" /><asp:ListItem Text="Unsubmitted" /><asp:ListItem Text="All" Selected="true" /></asp:RadioButtonList>
<asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem Text="10" /><asp:ListItem Text="20" /><asp:ListItem Text="50" /><asp:ListItem Text="100" /></asp:DropDownList>
<asp:LinkButton ID="lnkNext" runat="server" Text="Next" />
<asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
<asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="LnkEmpProjFilters" />
<asp:Label ID="lblViewBy" runat="server" />
<asp:Label ID="lblEmpProj" runat="server" />
<asp:Label ID="lblPeriod" runat="server" />
<asp:LinkButton ID="lnkNextDay2" runat="server" Text="NextDay2" />
<asp:LinkButton ID="lnkPreviousDay2" runat="server" Text="PreviousDay2" />
<asp:LinkButton ID="lnkToday2" runat="server" Text="Today2" />
<asp:Label ID="lblTEOther1" runat="server" />
<asp:LinkButton ID="lnkPrintTE" runat="server" Text="PrintTE" />
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="cmdSubmit" />
<asp:LinkButton ID="lnkLastTen" runat="server" Text="LastTen" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
<asp:LinkButton ID="lnkFind" runat="server" Text="Find" />
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="cmdPrevious" />
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="cmdNext" />
<asp:LinkButton ID="lnkPreviousDay" runat="server" Text="PreviousDay" />
<asp:LinkButton ID="lnkNextDay" runat="server" Text="NextDay" />
<asp:LinkButton ID="lnkToday" runat="server" Text="Today" />
<asp:Label ID="Label2" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:LinkButton ID="lnkActivityFilters" runat="server" Text="ActivityFilters" />
<asp:Label ID="lblTEDate" runat="server" />
<asp:Label ID="lblEmpProj2" runat="server" />
<asp:Label ID="lblActivityID" runat="server" />
<asp:Label ID="lblTEDescription" runat="server" />
<asp:Label ID="lblaHours" runat="server" />
<asp:Label ID="lblTEHours" runat="server" />
<asp:Label ID="lblTECostRate" runat="server" />
<asp:Label ID="lblTEBillRate" runat="server" />
</form>
</body>
</html>
