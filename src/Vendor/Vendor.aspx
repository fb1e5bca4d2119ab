<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.Vendor_Vendor" %>
<!DOCTYPE html>
<html>
<head><title>Vendor</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:DataGrid ID="gridEmp" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true" DataKeyField="EmployeeID">
    <Columns>
        <asp:ButtonColumn CommandName="Select" DataTextField="EmployeeID" HeaderText="Vendor ID" SortExpression="EmployeeID" />
        <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" SortExpression="EmpFName" />
        <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" SortExpression="EmpLName" />
        <asp:BoundColumn DataField="EmpTitle" HeaderText="Title" SortExpression="EmpTitle" />
        <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
    </Columns>
</asp:DataGrid>
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="cmdCancel" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
<asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
<asp:DropDownList ID="ddHireYear" runat="server"><asp:ListItem Text="YYYY" /><asp:ListItem Text="1980" /><asp:ListItem Text="1981" /><asp:ListItem Text="1982" /><asp:ListItem Text="1983" /><asp:ListItem Text="1984" /><asp:ListItem Text="1985" /><asp:ListItem Text="1986" /><asp:ListItem Text="1987" /><asp:ListItem Text="1988" /><asp:ListItem Text="1989" /><asp:ListItem Text="1990" /><asp:ListItem Text="1991" /><asp:ListItem Text="1992" /><asp:ListItem Text="1993" /><asp:ListItem Text="1994" /><asp:ListItem Text="1995" /><asp:ListItem Text="1996" /><asp:ListItem Text="1997" /><asp:ListItem Text="1998" /><asp:ListItem Text="1999" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:Label ID="Label35" runat="server" />
<asp:TextBox ID="txtEmpBROT" runat="server" />
<asp:Label ID="Label5" runat="server" />
<asp:Label ID="Label3" runat="server" />
<asp:Label ID="Label24" runat="server" />
<asp:Label ID="Label36" runat="server" />
<asp:TextBox ID="txtEmpBR" runat="server" />
<asp:Label ID="Label37" runat="server" />
<asp:Label ID="Label38" runat="server" />
<asp:TextBox ID="txtEmpCR" runat="server" />
<asp:Label ID="Label39" runat="server" />
<asp:TextBox ID="txtEmpCROT" runat="server" />
<asp:Label ID="Label43" runat="server" />
<asp:Label ID="Label54" runat="server" />
<asp:Label ID="lblOverHeadMult" runat="server" Text="Overhead" />
<asp:TextBox ID="txtOverHeadMult" runat="server" />
<asp:Label ID="Label27" runat="server" />
<asp:Label ID="Label28" runat="server" />
<asp:Panel ID="Panel3" runat="server"></asp:Panel>
<asp:Label ID="Label64" runat="server" />
<asp:DropDownList ID="ddNxtRemindYear" runat="server"><asp:ListItem Text="YYYY" /><asp:ListItem Text="1980" /><asp:ListItem Text="1981" /><asp:ListItem Text="1982" /><asp:ListItem Text="1983" /><asp:ListItem Text="1984" /><asp:ListItem Text="1985" /><asp:ListItem Text="1986" /><asp:ListItem Text="1987" /><asp:ListItem Text="1988" /><asp:ListItem Text="1989" /><asp:ListItem Text="1990" /><asp:ListItem Text="1991" /><asp:ListItem Text="1992" /><asp:ListItem Text="1993" /><asp:ListItem Text="1994" /><asp:ListItem Text="1995" /><asp:ListItem Text="1996" /><asp:ListItem Text="1997" /><asp:ListItem Text="1998" /><asp:ListItem Text="1999" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:DropDownList ID="ddNxtRemindDay" runat="server"><asp:ListItem Text="DD" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddRemindMonth" runat="server"><asp:ListItem Text="MM" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /></asp:DropDownList>
<asp:DropDownList ID="ddNxtRemindMonth" runat="server"><asp:ListItem Text="MM" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /></asp:DropDownList>
<asp:DropDownList ID="ddRemindDay" runat="server"><asp:ListItem Text="DD" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddRemindYear" runat="server"><asp:ListItem Text="YYYY" /><asp:ListItem Text="1980" /><asp:ListItem Text="1981" /><asp:ListItem Text="1982" /><asp:ListItem Text="1983" /><asp:ListItem Text="1984" /><asp:ListItem Text="1985" /><asp:ListItem Text="1986" /><asp:ListItem Text="1987" /><asp:ListItem Text="1988" /><asp:ListItem Text="1989" /><asp:ListItem Text="1990" /><asp:ListItem Text="1991" /><asp:ListItem Text="1992" /><asp:ListItem Text="1993" /><asp:ListItem Text="1994" /><asp:ListItem Text="1995" /><asp:ListItem Text="1996" /><asp:ListItem Text="1997" /><asp:ListItem Text="1998" /><asp:ListItem Text="1999" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:Label ID="Label65" runat="server" />
<asp:Label ID="Label66" runat="server" />
<asp:CheckBox ID="chkEmpRemind" runat="server" Text="Load reminder" />
<asp:Label ID="Label69" runat="server" />
<asp:Label ID="Label70" runat="server" />
<asp:TextBox ID="txtEmpDetFName" runat="server" />
<asp:Label ID="Label71" runat="server" />
<asp:TextBox ID="txtEmpRelation" runat="server" />
<asp:Label ID="Label72" runat="server" />
<asp:TextBox ID="txtEmpPh" runat="server" />
<asp:Label ID="Label80" runat="server" />
<asp:Label ID="Label81" runat="server" />
<asp:TextBox ID="txtEmpOther5" runat="server" />
<asp:Label ID="lblEmpOther3" runat="server" Text="Custom 3" />
<asp:Label ID="lblEmpOther4" runat="server" Text="Custom 4" />
<asp:TextBox ID="txtEmpOther4" runat="server" />
<asp:TextBox ID="txtEmpOther3" runat="server" />
<asp:Label ID="lblEmpOther5" runat="server" Text="Custom 5" />
<asp:CheckBox ID="chkEmpDate" runat="server" Text="Reminder on" />
<asp:TextBox ID="txtEmpRemindMess" runat="server" />
<asp:Panel ID="Panel5" runat="server"></asp:Panel>
<asp:Panel ID="btnEmpRate" runat="server"></asp:Panel>
<asp:Panel ID="btnEmpDetail" runat="server"></asp:Panel>
<asp:Panel ID="btnEmpGeneral" runat="server"></asp:Panel>
<asp:LinkButton ID="lnkProjHistory" runat="server" Text="Vendor History" />
<asp:Panel ID="Panel4" runat="server"></asp:Panel>
<asp:HiddenField ID="Hidden3" runat="server" />
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="cmdUpdate" />
<asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
<asp:TextBox ID="txtFind" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
<asp:ImageButton ID="cmdClone" runat="server" AlternateText="cmdClone" />
<asp:LinkButton ID="lnkGroup" runat="server" Text="Group" />
<asp:ImageButton ID="cmdGroup" runat="server" AlternateText="cmdGroup" />
<asp:Label ID="Label2" runat="server" />
<asp:CheckBox ID="chk_Status" runat="server" AutoPostBack="true" Text="Active only" />
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem Text="10" /><asp:ListItem Text="20" /><asp:ListItem Text="50" /></asp:DropDownList>
<asp:Button ID="cmdFind" runat="server" Text="Find" />
<asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
<asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
<asp:TextBox ID="txtMobNo" runat="server" />
<asp:Label ID="lblMobNo" runat="server" />
<asp:Label ID="lblEmpRole" runat="server" />
<asp:DropDownList ID="ddEmpRole" runat="server"><asp:ListItem Text="Staff" /><asp:ListItem Text="Manager" /></asp:DropDownList>
<asp:Label ID="lblSubmitTo" runat="server" />
<asp:DropDownList ID="ddSubmitTo" runat="server"><asp:ListItem Text="Manager" /><asp:ListItem Text="Supervisor" /></asp:DropDownList>
<asp:TextBox ID="txtCompany" runat="server" />
<asp:CheckBox ID="chkWebUser" runat="server" Text="Web user" />
<asp:Label ID="lblEmpDep" runat="server" />
<asp:Label ID="lblEmpSecurity" runat="server" />
<asp:DropDownList ID="ddEmpSecurity" runat="server"><asp:ListItem Text="Default" /></asp:DropDownList>
<asp:TextBox ID="txtEmpExt" runat="server" />
<asp:Label ID="lblEmpExt" runat="server" />
<asp:Label ID="lblEmpMI" runat="server" />
<asp:TextBox ID="txtEmpMI" runat="server" />
<asp:TextBox ID="txtEmpSS" runat="server" />
<asp:Label ID="lblEmpName" runat="server" />
<asp:DropDownList ID="ddEmpName" runat="server"><asp:ListItem Text="" /><asp:ListItem Text="Mr." /><asp:ListItem Text="Ms." /><asp:ListItem Text="Mrs." /><asp:ListItem Text="Dr." /></asp:DropDownList>
<asp:Label ID="lblEmpSS" runat="server" />
<asp:TextBox ID="txtEmpLName" runat="server" />
<asp:Label ID="lblEmpLName" runat="server" />
<asp:DropDownList ID="ddEmpStatus" runat="server"><asp:ListItem Text="Active" /><asp:ListItem Text="Inactive" /></asp:DropDownList>
<asp:TextBox ID="txtEmpFName" runat="server" />
<asp:Label ID="lblEmpFName" runat="server" />
<asp:TextBox ID="txtEmpCity" runat="server" />
<asp:Label ID="lblEmpCity" runat="server" />
<asp:Label ID="lblEmpState" runat="server" Text="State" />
<asp:TextBox ID="txtEmpState" runat="server" />
<asp:Label ID="lblEmpZip" runat="server" Text="Zip" />
<asp:TextBox ID="txtEmpZip" runat="server" />
<asp:Label ID="lblEmpCountry" runat="server" />
<asp:TextBox ID="txtEmpCountry" runat="server" />
<asp:Label ID="lblEmpPhone" runat="server" />
<asp:TextBox ID="txtEmpPhone" runat="server" />
<asp:Label ID="lblEmpFax" runat="server" />
<asp:TextBox ID="txtEmpFax" runat="server" />
<asp:Label ID="lblEmpEmail" runat="server" />
<asp:TextBox ID="txtEmpEmail" runat="server" />
<asp:TextBox ID="txtEmpOther1" runat="server" />
<asp:Label ID="lblEmpOther1" runat="server" Text="Custom 1" />
<asp:TextBox ID="txtEmpOther2" runat="server" />
<asp:Label ID="lblEmpOther2" runat="server" Text="Custom 2" />
<asp:Label ID="lblEmpStatus" runat="server" />
<asp:CheckBox ID="chkEmpBQUser" runat="server" Text="User" />
<asp:TextBox ID="txtEmpStreet" runat="server" />
<asp:Label ID="lblEmpID" runat="server" Text="Vendor ID" />
<asp:Label ID="lblEmpStreet" runat="server" />
<asp:TextBox ID="txtEmpID" runat="server" />
<asp:TextBox ID="txtEmpstreet2" runat="server" />
<asp:Label ID="lblEmpStreet2" runat="server" />
<asp:TextBox ID="txtEmpTitle" runat="server" />
<asp:Label ID="lblEmpTitle" runat="server" />
<asp:TextBox ID="txtMangr" runat="server" />
<asp:Label ID="lblEmpManager" runat="server" />
<asp:Image ID="imgList" runat="server" AlternateText="List" />
<asp:LinkButton ID="lnkCovertToEmp" runat="server" Text="Convert to Employee" />
<asp:Panel ID="Panel2" runat="server"></asp:Panel>
<asp:DropDownList ID="ddHireDay" runat="server"><asp:ListItem Text="DD" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddHireMonth" runat="server"><asp:ListItem Text="MM" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /></asp:DropDownList>
<asp:DropDownList ID="ddReleaseYear" runat="server"><asp:ListItem Text="YYYY" /><asp:ListItem Text="1980" /><asp:ListItem Text="1981" /><asp:ListItem Text="1982" /><asp:ListItem Text="1983" /><asp:ListItem Text="1984" /><asp:ListItem Text="1985" /><asp:ListItem Text="1986" /><asp:ListItem Text="1987" /><asp:ListItem Text="1988" /><asp:ListItem Text="1989" /><asp:ListItem Text="1990" /><asp:ListItem Text="1991" /><asp:ListItem Text="1992" /><asp:ListItem Text="1993" /><asp:ListItem Text="1994" /><asp:ListItem Text="1995" /><asp:ListItem Text="1996" /><asp:ListItem Text="1997" /><asp:ListItem Text="1998" /><asp:ListItem Text="1999" /><asp:ListItem Text="2000" /><asp:ListItem Text="2001" /><asp:ListItem Text="2002" /><asp:ListItem Text="2003" /><asp:ListItem Text="2004" /><asp:ListItem Text="2005" /><asp:ListItem Text="2006" /><asp:ListItem Text="2007" /><asp:ListItem Text="2008" /><asp:ListItem Text="2009" /><asp:ListItem Text="2010" /><asp:ListItem Text="2011" /><asp:ListItem Text="2012" /><asp:ListItem Text="2013" /><asp:ListItem Text="2014" /><asp:ListItem Text="2015" /><asp:ListItem Text="2016" /><asp:ListItem Text="2017" /><asp:ListItem Text="2018" /><asp:ListItem Text="2019" /><asp:ListItem Text="2020" /><asp:ListItem Text="2021" /><asp:ListItem Text="2022" /><asp:ListItem Text="2023" /><asp:ListItem Text="2024" /><asp:ListItem Text="2025" /><asp:ListItem Text="2026" /><asp:ListItem Text="2027" /><asp:ListItem Text="2028" /><asp:ListItem Text="2029" /><asp:ListItem Text="2030" /><asp:ListItem Text="2031" /><asp:ListItem Text="2032" /><asp:ListItem Text="2033" /><asp:ListItem Text="2034" /><asp:ListItem Text="2035" /><asp:ListItem Text="2036" /><asp:ListItem Text="2037" /><asp:ListItem Text="2038" /><asp:ListItem Text="2039" /><asp:ListItem Text="2040" /></asp:DropDownList>
<asp:DropDownList ID="ddReleaseDay" runat="server"><asp:ListItem Text="DD" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /><asp:ListItem Text="13" /><asp:ListItem Text="14" /><asp:ListItem Text="15" /><asp:ListItem Text="16" /><asp:ListItem Text="17" /><asp:ListItem Text="18" /><asp:ListItem Text="19" /><asp:ListItem Text="20" /><asp:ListItem Text="21" /><asp:ListItem Text="22" /><asp:ListItem Text="23" /><asp:ListItem Text="24" /><asp:ListItem Text="25" /><asp:ListItem Text="26" /><asp:ListItem Text="27" /><asp:ListItem Text="28" /><asp:ListItem Text="29" /><asp:ListItem Text="30" /><asp:ListItem Text="31" /></asp:DropDownList>
<asp:DropDownList ID="ddReleaseMonth" runat="server"><asp:ListItem Text="MM" /><asp:ListItem Text="1" /><asp:ListItem Text="2" /><asp:ListItem Text="3" /><asp:ListItem Text="4" /><asp:ListItem Text="5" /><asp:ListItem Text="6" /><asp:ListItem Text="7" /><asp:ListItem Text="8" /><asp:ListItem Text="9" /><asp:ListItem Text="10" /><asp:ListItem Text="11" /><asp:ListItem Text="12" /></asp:DropDownList>
</form>
</body>
</html>
