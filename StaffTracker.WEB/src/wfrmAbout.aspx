<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmAbout" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="520" cellpadding="4">
<tr><td colspan="2"><asp:Label id="Label7" runat="server" Width="100%" Font-Bold="True" Font-Size="14pt">Staff Tracker.WEB</asp:Label></td></tr>
<tr><td rowspan="4" valign="top"><asp:ImageButton id="image1" runat="server" ImageUrl="Images/Logo.bmp" AlternateText="Staff Tracker.WEB"></asp:ImageButton></td>
<td><asp:Label id="Label1" runat="server">Version:</asp:Label> <asp:Label id="lblVersion" runat="server"></asp:Label></td></tr>
<tr><td><asp:Label id="Label2" runat="server">Date:</asp:Label> <asp:Label id="lblDate" runat="server"></asp:Label></td></tr>
<tr><td><asp:Label id="lblRego2" runat="server"></asp:Label></td></tr>
<tr><td><asp:Label id="lblRego1" runat="server"></asp:Label></td></tr>
<tr><td colspan="2"><asp:Label id="Label3" runat="server">An in/out board for staff.</asp:Label></td></tr>
<tr><td colspan="2"><asp:Label id="Label6" runat="server">For support and updates visit the</asp:Label>
<asp:LinkButton id="LinkButton1" runat="server">Staff Tracker web site</asp:LinkButton></td></tr>
<tr><td colspan="2" align="center"><asp:Button id="btnUpdate" runat="server" Text="OK" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
