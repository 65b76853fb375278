<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmForceLogout" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="450" cellpadding="4">
<tr><td><asp:Label id="Label3" runat="server" Width="100%">Every other user who is logged in will be logged out, and their status set to Logged Out. Click Proceed to continue.</asp:Label></td></tr>
<tr><td align="center"><asp:Button id="btnProceed" runat="server" Text="Proceed" Width="80px"></asp:Button>
<asp:Button id="btnUpdate" runat="server" Text="Close" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
