<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmErrorMsg" %>
<html>
<head><title>Staff Tracker.WEB : Error</title></head>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<asp:Label id="lblText" runat="server" Width="100%"></asp:Label>
</form>
</body>
</html>
