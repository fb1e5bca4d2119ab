<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.PurchaseOrder_POClone" %>
<!DOCTYPE html>
<html>
<head><title>Purchase Order Clone</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlMain" runat="server">
    <asp:Label ID="Label1" runat="server" Text="Clone for PO No." /> <asp:TextBox ID="TxtBxAjxListPON" runat="server" AutoPostBack="true" /> <asp:Image ID="ImgListPONOS" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:Label ID="Label3" runat="server" Text="New PO No." /> <asp:TextBox ID="TxtPONO" runat="server" />
    <asp:Label ID="Label4" runat="server" /> <asp:TextBox ID="TxtAjxVendor" runat="server" /> <asp:Image ID="imgListVendorID" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:Label ID="Label5" runat="server" Text="Date" /> <asp:DropDownList ID="cmbMonth" runat="server"><asp:ListItem Text="MM" /><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList> <asp:DropDownList ID="cmbDay" runat="server"><asp:ListItem Text="DD" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList> <asp:DropDownList ID="cmbYear" runat="server"><asp:ListItem Text="YYYY" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
    <asp:Label ID="Label2" runat="server" Text="Ship To" /> <asp:DropDownList ID="cmbShipTo" runat="server" AutoPostBack="true" DataTextField="ShipTo" />
    <asp:Label ID="lblShipTo" runat="server" /> <asp:TextBox ID="txtShipToAjx" runat="server" AutoPostBack="true" /> <asp:Image ID="ImgListShipToAddress" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:Label ID="lblMemo" runat="server" Text="Address" /> <asp:TextBox ID="txtShipAddress" runat="server" />
    <asp:Label ID="LblEmp" runat="server" Text="Terms" /> <asp:DropDownList ID="cmbPaymenterm" runat="server" />
    <asp:CheckBox ID="ChkIsActive" runat="server" Text="Active" Checked="true" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
    <asp:ImageButton ID="cmbSave" runat="server" ImageUrl="../images/Buttons/save.gif" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:ImageButton ID="cmbCancel" runat="server" ImageUrl="../images/Buttons/Cancel.gif" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:ImageButton ID="cmdHelp" runat="server" ImageUrl="../images/Buttons/help.gif" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
</asp:Panel>
<input type="hidden" id="HiddnDoPostBkPONO" value="0" />
<input type="hidden" id="Hidden_DoPostBackTxtShipTo" value="0" />
</form>
</body>
</html>
