<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmSendMessage" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="730" cellpadding="3">
<tr><td><asp:Label id="Label1" runat="server">To:</asp:Label></td><td><asp:DropDownList id="cboUser" runat="server" Width="250px"></asp:DropDownList></td></tr>
<tr><td valign="top"><asp:Label id="Label2" runat="server">Message:</asp:Label></td><td><asp:TextBox id="txtMessage" runat="server" Width="580px" TextMode="MultiLine" Rows="3"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label3" runat="server">Contact me on:</asp:Label></td><td><asp:TextBox id="txtContact" runat="server" Width="250px" MaxLength="50"></asp:TextBox></td></tr>
<tr><td colspan="2"><asp:Label id="lblWarn" runat="server" Width="100%" ForeColor="Red"></asp:Label></td></tr>
<tr><td colspan="2" align="center"><asp:Button id="btnSave" runat="server" Text="Send" Width="80px"></asp:Button>
<asp:Button id="btnCancel" runat="server" Text="Cancel" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
