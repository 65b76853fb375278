<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmDemo" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="560" cellpadding="4">
<tr><td><asp:Label id="lblText1" runat="server" Width="100%"></asp:Label></td></tr>
<tr><td><asp:Label id="lblText2" runat="server" Width="100%"></asp:Label></td></tr>
<tr><td><asp:Label id="lblText3" runat="server" Width="100%"></asp:Label></td></tr>
<tr><td><asp:Label id="lblText4" runat="server" Width="100%"></asp:Label></td></tr>
<tr><td align="center"><asp:Button id="btnContinue" runat="server" Text="Continue" Width="80px" Enabled="False"></asp:Button></td></tr>
</table>
</form>
<% if (!btnContinue.Enabled) { %>
<script language="javascript">
// Each request counts 5 seconds of the countdown, so the page posts itself back every 5 seconds.
window.setTimeout("document.forms[0].submit()", 5000);
</script>
<% } %>
</body>
</html>
