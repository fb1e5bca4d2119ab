<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.frmVendorBills" %>
<!DOCTYPE html>
<html>
<head><title>Vendor Bills</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="Panel1" runat="server">
    <asp:Label ID="lblVendorID" runat="server" /> <asp:TextBox ID="txtVendorID" runat="server" AutoPostBack="true" /> <asp:Image ID="imgListVendorID" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:LinkButton ID="FilterEmpVen" runat="server" Text="Filters" />
    <asp:Label ID="lblBillNo" runat="server" Text="Bill No" /> <asp:TextBox ID="txtBillNo" runat="server" AutoPostBack="true" /> <asp:Image ID="imgBillNo" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:Label ID="lblDate" runat="server" Text="Date" /> <asp:DropDownList ID="ddMonth" runat="server"><asp:ListItem Text="MM" /><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList> <asp:DropDownList ID="ddday" runat="server"><asp:ListItem Text="DD" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList> <asp:DropDownList ID="ddYear" runat="server"><asp:ListItem Text="YYYY" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
    <asp:Label ID="lblDueDate" runat="server" Text="Due Date" /> <asp:DropDownList ID="ddDuemonth" runat="server"><asp:ListItem Text="MM" /><asp:ListItem Value="1" Text="Jan" /><asp:ListItem Value="2" Text="Feb" /><asp:ListItem Value="3" Text="Mar" /><asp:ListItem Value="4" Text="Apr" /><asp:ListItem Value="5" Text="May" /><asp:ListItem Value="6" Text="Jun" /><asp:ListItem Value="7" Text="Jul" /><asp:ListItem Value="8" Text="Aug" /><asp:ListItem Value="9" Text="Sep" /><asp:ListItem Value="10" Text="Oct" /><asp:ListItem Value="11" Text="Nov" /><asp:ListItem Value="12" Text="Dec" /></asp:DropDownList> <asp:DropDownList ID="ddDueDay" runat="server"><asp:ListItem Text="DD" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList> <asp:DropDownList ID="ddDueYear" runat="server"><asp:ListItem Text="YYYY" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
    <asp:Label ID="lblMemo" runat="server" Text="Memo" /> <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
    <asp:Label ID="lblReference" runat="server" Text="Reference" /> <asp:TextBox ID="txtReference" runat="server" />
    <asp:LinkButton ID="ViewVendorBillLink" runat="server" Text="View Previous Bills" />
    <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
</asp:Panel>
<asp:Panel ID="PanelAdEditSFSdetail" runat="server">
    <asp:Label ID="Lblproject" runat="server" /> <asp:TextBox ID="txtProj" runat="server" AutoPostBack="true" /> <asp:Image ID="imgListPro" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:LinkButton ID="FilterProject" runat="server" Text="Filters" />
    <asp:Label ID="lblItem" runat="server" Text="Item" /> <asp:TextBox ID="txtActivity" runat="server" AutoPostBack="true" /> <asp:Image ID="ImgListActivity" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
    <asp:LinkButton ID="FilterAct" runat="server" Text="Filters" /><asp:LinkButton ID="FilterExp" runat="server" Text="" />
    <asp:CheckBox ID="chkdServiceOrExp" runat="server" Text="Service" />
    <asp:Label ID="lblDescription" runat="server" Text="Description" /> <asp:TextBox ID="TxtDescription" runat="server" />
    <asp:Label ID="lblUnits" runat="server" Text="Units" /> <asp:TextBox ID="txtUnits" runat="server" />
    <asp:Label ID="lblRate" runat="server" Text="Rate" /> <asp:TextBox ID="txtrate" runat="server" />
    <asp:Label ID="lblAmount" runat="server" Text="Amount" /> <asp:TextBox ID="txtAmount" runat="server" />
    <asp:Label ID="Label1" runat="server" Text="Memo" /> <asp:TextBox ID="txtNewMemo" runat="server" />
    <asp:CheckBox ID="chkXtra" runat="server" Text="Extra" />
    <asp:Label ID="lblTextDesc" runat="server" />
</asp:Panel>
<asp:Panel ID="pnlBottom" runat="server">
    <asp:ImageButton ID="cmdNew" runat="server" ImageUrl="../images/Buttons/New.gif" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
    <asp:ImageButton ID="cmdSave" runat="server" ImageUrl="../images/Buttons/Save.gif" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
    <asp:ImageButton ID="cmdDelete" runat="server" ImageUrl="../images/Buttons/Delete.gif" AlternateText="Delete" /><asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
    <asp:ImageButton ID="cmdCancel" runat="server" ImageUrl="../images/Buttons/Cancel.gif" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
    <asp:ImageButton ID="cmdTD" runat="server" ImageUrl="../images/Buttons/TimeDetails.gif" AlternateText="Unbilled Time and Expense" /><asp:LinkButton ID="lnkTD" runat="server" Text="Unbilled Time and Expense" />
    <asp:ImageButton ID="cmdSubmit" runat="server" ImageUrl="../images/Buttons/Submit.gif" AlternateText="Submit" /><asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
    <asp:ImageButton ID="cmdPrint" runat="server" ImageUrl="../images/Buttons/Print.gif" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
    <asp:ImageButton ID="cmdHelp" runat="server" ImageUrl="../images/Buttons/Help.gif" AlternateText="Help" /><asp:LinkButton ID="HelpLink" runat="server" Text="Help" />
    <asp:ImageButton ID="cmdClose" runat="server" ImageUrl="../images/Buttons/Close.gif" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
    <asp:LinkButton ID="lnklistProjJournal" runat="server" Text="Project Journal" />
    <asp:CheckBox ID="chkFilters" runat="server" Text="Use Filters" AutoPostBack="true" />
</asp:Panel>
<asp:Panel ID="Panel2" runat="server">
<asp:DataGrid ID="gridVendorBills" runat="server" AutoGenerateColumns="false">
    <Columns>
        <asp:ButtonColumn CommandName="Select" Text="Select" />
        <asp:TemplateColumn>
            <HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate>
            <ItemTemplate> <asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:TemplateColumn>
            <ItemTemplate><asp:ImageButton ID="btnDel" runat="server" ImageUrl="../images/Buttons/Delete.gif" AlternateText="Delete" OnClick="btnDel_Click" /> <asp:ImageButton ID="btnAdd" runat="server" ImageUrl="../images/Buttons/New.gif" AlternateText="Add" OnClick="btnAdd_Click" /></ItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
        <asp:BoundColumn DataField="ItemID" HeaderText="Item" />
        <asp:BoundColumn DataField="Description" HeaderText="Description" />
        <asp:BoundColumn DataField="Units" HeaderText="Units" />
        <asp:BoundColumn DataField="Cost" HeaderText="Rate" />
        <asp:BoundColumn DataField="Amount" HeaderText="Amount" />
        <asp:BoundColumn DataField="bMemo" HeaderText="Memo" />
        <asp:BoundColumn DataField="gID" HeaderText="Entry" />
        <asp:BoundColumn DataField="VendorBillID" HeaderText="Bill" />
        <asp:TemplateColumn HeaderText="Service"><ItemTemplate><asp:CheckBox ID="chkService" runat="server" Enabled="false" Checked='<%# Convert.ToString(Eval("IsService")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="Extra"><ItemTemplate><asp:CheckBox ID="chkXtrag" runat="server" Enabled="false" Checked='<%# Convert.ToString(Eval("Xtra")) == "-1" %>' /></ItemTemplate></asp:TemplateColumn>
        <asp:BoundColumn DataField="ApprovedBy" HeaderText="Approver" />
        <asp:BoundColumn DataField="ApprovalStatus" HeaderText="Status" />
        <asp:BoundColumn DataField="dDate" HeaderText="Date" />
        <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgSubmit" runat="server" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
</asp:DataGrid>
<asp:Label ID="lblTotAmt" runat="server" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server" Visible="false">
    <asp:Label ID="Label2" runat="server" Text="There are received items without a bill for this vendor. Would you like to include them?" />
    <asp:Button ID="cmdPnlOk" runat="server" Text="Yes" /> <asp:Button ID="Button1" runat="server" Text="No" />
</asp:Panel>
<asp:Panel ID="PnlUnbilledTes" runat="server" Visible="false">
    <asp:Label ID="Label6" runat="server" Text="Unbilled entries" />
    <asp:Label ID="LblMsgUnbilledTendEl" runat="server" />
    <asp:Button ID="BtnOkPnlMsgOnbilled" runat="server" Text="Yes" /> <asp:Button ID="BtnCancelPnlMsgOnbilled" runat="server" Text="No" />
</asp:Panel>
<asp:Panel ID="pnlfrmTE" runat="server" Visible="false">
    <asp:Panel ID="Panel8" runat="server"><asp:Label ID="Label3" runat="server" /></asp:Panel>
    <asp:DataGrid ID="grdFrmTE" runat="server" AutoGenerateColumns="false">
        <Columns>
            <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="ItemID" HeaderText="Item" />
            <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
            <asp:BoundColumn DataField="Description" HeaderText="Description" />
            <asp:BoundColumn DataField="dDate" HeaderText="Date" />
            <asp:BoundColumn DataField="Units" HeaderText="Units" />
            <asp:BoundColumn DataField="gID" HeaderText="Entry" />
            <asp:BoundColumn DataField="Cost" HeaderText="Cost" />
        </Columns>
    </asp:DataGrid>
    <asp:Label ID="Label4" runat="server" />
    <asp:HiddenField ID="HiddenFieldUnbilledTE" runat="server" />
    <asp:ImageButton ID="btnOkTE" runat="server" ImageUrl="../Images/Buttons/Ok-New.gif" AlternateText="OK" /><asp:LinkButton ID="lnkOkTE" runat="server" Text="OK" />
    <asp:ImageButton ID="btnPrintTE" runat="server" ImageUrl="../images/Buttons/Print.gif" AlternateText="Print" /><asp:LinkButton ID="lnkPrintTE" runat="server" Text="Print" />
    <asp:ImageButton ID="btnHelpTE" runat="server" ImageUrl="../Images/Buttons/help.gif" AlternateText="Help" /><asp:LinkButton ID="lnkHelpTE" runat="server" Text="Help" />
    <asp:ImageButton ID="btnCloseTE" runat="server" ImageUrl="../images/Buttons/Close.gif" AlternateText="Close" /><asp:LinkButton ID="lnkCloseTE" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlPODetails" runat="server" Visible="false">
    <asp:Panel ID="Panel4" runat="server"><asp:Label ID="lblTitle" runat="server" /></asp:Panel>
    <asp:Panel ID="Panel5" runat="server">
    <asp:DataGrid ID="gridPORecv" runat="server" AutoGenerateColumns="false">
        <Columns>
            <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="PONumber" HeaderText="PO Number" />
            <asp:BoundColumn DataField="PODate" HeaderText="PO Date" />
            <asp:BoundColumn DataField="POID" HeaderText="PO" />
        </Columns>
    </asp:DataGrid>
    </asp:Panel>
    <asp:Label ID="lbl" runat="server" />
    <asp:HiddenField ID="HiddenFieldUnReceivedPOs" runat="server" />
    <asp:ImageButton ID="cmdOk" runat="server" ImageUrl="../Images/Buttons/Ok-New.gif" AlternateText="OK" /><asp:LinkButton ID="lnkOk" runat="server" Text="OK" OnClientClick="return chkUnbilledRI();" />
    <asp:ImageButton ID="cmdPORecvPrint" runat="server" ImageUrl="../images/Buttons/Print.gif" AlternateText="Print" /><asp:LinkButton ID="lnkPORecvPrint" runat="server" Text="Print" />
    <asp:ImageButton ID="cmdPORecvHelp" runat="server" ImageUrl="../Images/Buttons/help.gif" AlternateText="Help" /><asp:LinkButton ID="lnkPORecvHelp" runat="server" Text="Help" />
    <asp:ImageButton ID="cmdPORecvClose" runat="server" ImageUrl="../images/Buttons/Close.gif" AlternateText="Close" /><asp:LinkButton ID="lnkPORecvClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="Panel7" runat="server"></asp:Panel>
<asp:HiddenField ID="HiddenField1" runat="server" />
<asp:HiddenField ID="HiddenField2" runat="server" />
<asp:HiddenField ID="hdnCancel" runat="server" Value="0" />
<asp:HiddenField ID="hdnCancel2" runat="server" Value="0" />
<input type="hidden" id="HiddencDoPostBackProject" value="0" />
<input type="hidden" id="HiddnDoPostBkActivity" value="0" />
</form>
</body>
</html>
