<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmMaintainSecurity" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="680" cellpadding="4">
<tr><td colspan="2"><asp:Label id="Label1" runat="server" Width="100%" Font-Bold="True" Font-Size="12pt">Security</asp:Label></td></tr>
<tr><td colspan="2"><asp:Label id="Label5" runat="server">Staff Tracker.WEB can open its files as another Windows account. The account is tried before the settings are saved.</asp:Label></td></tr>
<tr><td><asp:Label id="Label2" runat="server">Impersonate:</asp:Label></td>
<td><asp:RadioButtonList id="rblImpersonate" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="yes">Yes</asp:ListItem>
<asp:ListItem Value="no">No</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td><asp:Label id="Label3" runat="server">Domain:</asp:Label></td><td><asp:TextBox id="txtDomain" runat="server" Width="250px" MaxLength="79"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label4" runat="server">User name:</asp:Label></td><td><asp:TextBox id="txtUser" runat="server" Width="250px" MaxLength="79"></asp:TextBox></td></tr>
<tr><td>Password:</td><td><asp:TextBox id="txtPassword" runat="server" Width="250px" MaxLength="79" TextMode="Password"></asp:TextBox></td></tr>
<tr><td colspan="2"><asp:Label id="lblWarn" runat="server" Width="100%" ForeColor="Red" Visible="False"></asp:Label></td></tr>
<tr><td colspan="2" align="center"><asp:Button id="btnUpdate" runat="server" Text="Save" Width="80px"></asp:Button>
<asp:Button id="btnCancel" runat="server" Text="Cancel" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
