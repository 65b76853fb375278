<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmLogin" %>
<html>
<head><title>Staff Tracker.WEB : Log In</title></head>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="360" cellpadding="4">
<tr><td colspan="2" align="center"><b>Staff Tracker.WEB</b></td></tr>
<tr><td><asp:Label id="Label1" runat="server">Staff ID</asp:Label></td><td><asp:TextBox id="txtStaffID" runat="server" Width="200px"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label2" runat="server">Password</asp:Label></td><td><asp:TextBox id="txtPassword" runat="server" TextMode="Password" Width="200px"></asp:TextBox></td></tr>
<tr><td colspan="2" align="center"><asp:Label id="lblWarn" runat="server" ForeColor="Red"></asp:Label></td></tr>
<tr><td colspan="2" align="center"><asp:Button id="btnLogin" runat="server" Text="Log In" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
