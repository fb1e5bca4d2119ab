<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.SubmitForm" %>
<!DOCTYPE html>
<html>
<head><title>Submit</title><script type="text/javascript" src="../Scripts/WebSuite.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:RadioButton ID="rbReject" runat="server" GroupName="SubmitAction" />
<asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:RadioButton ID="rbApprove" runat="server" GroupName="SubmitAction" />
<asp:RadioButton ID="rbUnSubmit" runat="server" GroupName="SubmitAction" />
<asp:RadioButton ID="rbSubmitTo" runat="server" GroupName="SubmitAction" AutoPostBack="true" />
<asp:RadioButton ID="rbEmpManager" runat="server" GroupName="SubmitAction" />
<asp:RadioButton ID="rbClientmanager" runat="server" GroupName="SubmitAction" />
<asp:RadioButton ID="rbProjManager" runat="server" GroupName="SubmitAction" />
<asp:ImageButton ID="imgbtnOK" runat="server" AlternateText="imgbtnOK" />
<asp:ImageButton ID="imgbtnCancel" runat="server" AlternateText="imgbtnCancel" />
<asp:DropDownList ID="cmbEmp" runat="server" />
<asp:LinkButton ID="lnkOK" runat="server" Text="OK" />
<asp:CheckBox ID="chk_ShowVendors" runat="server" AutoPostBack="true" />
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
</form>
</body>
</html>
