<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.PurchaseOrder_PurchaseOrder" %>
<!DOCTYPE html>
<html>
<head><title>Purchase Order</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="Panel1" runat="server">
    <asp:Label ID="Label5" runat="server" Text="PO Number" /> <asp:TextBox ID="TxtPONOAjx" runat="server" /> <asp:TextBox ID="TxtBxAjxListPON" runat="server" AutoPostBack="true" Visible="false" /> <asp:Image ID="ImgListPONOS" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:DropDownList ID="DDPONo" runat="server" Visible="false" />
    <asp:LinkButton ID="LnkBtnViewPO" runat="server" Text="View Previous POs" />
    <asp:Label ID="lblVendorID" runat="server" /> <asp:TextBox ID="TxtAjxVendor" runat="server" AutoPostBack="true" /> <asp:Image ID="imgListVendorID" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:LinkButton ID="FilterEmpVen" runat="server" Text="Filters" />
    <asp:Label ID="Label1" runat="server" Text="Date" /> <asp:DropDownList ID="cmbMonth" runat="server"><asp:ListItem Text="MM" /><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList> <asp:DropDownList ID="cmbDay" runat="server"><asp:ListItem Text="DD" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList> <asp:DropDownList ID="cmbYear" runat="server"><asp:ListItem Text="YYYY" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
    <asp:Label ID="Label2" runat="server" Text="Ship To" /> <asp:DropDownList ID="cmbShipTo" runat="server" AutoPostBack="true" DataTextField="ShipTo" />
    <asp:Label ID="lblShipTo" runat="server" /> <asp:TextBox ID="txtShipToAjx" runat="server" AutoPostBack="true" /> <asp:Image ID="ImgListShipToAddress" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:LinkButton ID="FilterClient" runat="server" Text="Filters" /><asp:LinkButton ID="FilterProjAddrs" runat="server" Text="Filters" />
    <asp:Label ID="Label6" runat="server" Text="Address" /> <asp:TextBox ID="txtShipAddress" runat="server" />
    <asp:Label ID="LblEmp" runat="server" Text="Terms" /> <asp:DropDownList ID="cmbPaymenterm" runat="server" />
    <asp:Label ID="lblMemo" runat="server" Text="Memo" /> <asp:TextBox ID="TxtMemmo" runat="server" />
    <asp:CheckBox ID="ChkIsActive" runat="server" Text="Active" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
    <asp:Image ID="Image1" runat="server" /><asp:Image ID="Image2" runat="server" />
    <asp:HiddenField ID="txtDecPlaces" runat="server" />
</asp:Panel>
<asp:Panel ID="pnlSchedule" runat="server"><asp:Label ID="lblScheduleStatus" runat="server" /></asp:Panel>
<asp:Panel ID="PanelEditPOdetail" runat="server">
    <asp:Label ID="lblProjID" runat="server" /> <asp:TextBox ID="txtProjectIDajxForPoDet" runat="server" AutoPostBack="true" /> <asp:Image ID="ImgListprojectForPoDet" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:LinkButton ID="FilterProject" runat="server" Text="Filters" />
    <asp:Label ID="LBLItemID" runat="server" Text="Item ID" /> <asp:TextBox ID="txtItemIDajxForPoDet" runat="server" AutoPostBack="true" /> <asp:Image ID="ImgListItemForPoDet" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:LinkButton ID="FilterAct" runat="server" Text="Filters" /><asp:LinkButton ID="FilterExp" runat="server" Text="" />
    <asp:CheckBox ID="chkdServiceOrExp" runat="server" Text="Service" />
    <asp:Label ID="Label3" runat="server" Text="Description" /> <asp:TextBox ID="TxtDescription" runat="server" />
    <asp:Label ID="Label4" runat="server" Text="Units" /> <asp:TextBox ID="txtUnits" runat="server" />
    <asp:Label ID="lblOTMul" runat="server" Text="Rate" /> <asp:TextBox ID="txtrate" runat="server" />
    <asp:Label ID="lblMinHrs" runat="server" Text="Amount" /> <asp:TextBox ID="txtAmount" runat="server" />
</asp:Panel>
<asp:Panel ID="CommandPanel" runat="server">
    <asp:ImageButton ID="cmdNew" runat="server" ImageUrl="../images/Buttons/new.gif" AlternateText="New" /><asp:LinkButton ID="LnkNewRecord" runat="server" Text="New" />
    <asp:ImageButton ID="cmdSave" runat="server" ImageUrl="../images/Buttons/save.gif" AlternateText="Save" /><asp:LinkButton ID="LnkSave" runat="server" Text="Save" />
    <asp:ImageButton ID="cmdUpdate" runat="server" ImageUrl="../images/Buttons/Update.gif" AlternateText="Update" /><asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
    <asp:ImageButton ID="cmdDelete" runat="server" ImageUrl="../images/Buttons/Delete.gif" AlternateText="Delete" /><asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:ImageButton ID="cmdCancel" runat="server" ImageUrl="../images/Buttons/new.gif" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:ImageButton ID="CmdClone" runat="server" ImageUrl="../images/Buttons/clone.gif" AlternateText="Clone" /><asp:LinkButton ID="LnkClone" runat="server" Text="Clone" />
    <asp:ImageButton ID="cmdPrint" runat="server" ImageUrl="../images/Buttons/print.gif" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:ImageButton ID="cmdHelp" runat="server" ImageUrl="../images/Buttons/help.gif" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
    <asp:ImageButton ID="cmdClose" runat="server" ImageUrl="../images/Buttons/close.gif" AlternateText="Close" /><asp:LinkButton ID="LnlClose" runat="server" Text="Close" />
    <asp:CheckBox ID="chkFilters" runat="server" Text="Use Filters" AutoPostBack="true" />
</asp:Panel>
<asp:DataGrid ID="GridPODetail" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:BoundColumn DataField="PODetailID" Visible="false" />
        <asp:BoundColumn DataField="POID" Visible="false" />
        <asp:BoundColumn DataField="ItemType" HeaderText="Service" />
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
        <asp:BoundColumn DataField="ItemID" HeaderText="Item ID" SortExpression="ItemID" />
        <asp:BoundColumn DataField="Description" HeaderText="Description" SortExpression="Description" />
        <asp:BoundColumn DataField="Units" HeaderText="Units" SortExpression="Units" />
        <asp:BoundColumn DataField="Rate" HeaderText="Rate" SortExpression="Rate" />
        <asp:BoundColumn DataField="ClientID" Visible="false" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" />
    </Columns>
</asp:DataGrid>
<asp:Label ID="Label7" runat="server" Text="Total" /> <asp:Label ID="lblAmount" runat="server" /> <asp:Label ID="lblTotAmt" runat="server" />
<input type="hidden" id="HiddnDoPostBkPONO" value="0" />
<input type="hidden" id="Hidden2" value="0" />
<input type="hidden" id="Hidden3" value="0" />
<input type="hidden" id="HiddencDoPostBackActivity" value="0" />
<input type="hidden" id="HiddencDoPostBackProject" value="0" />
<input type="hidden" id="HiddenInActivePO" name="HiddenInActivePO" value="0" />
</form>
</body>
</html>
