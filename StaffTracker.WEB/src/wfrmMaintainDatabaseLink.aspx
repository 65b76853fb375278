<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmMaintainDatabaseLink" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<table width="560" cellpadding="4">
<tr><td><asp:Image id="Image1" runat="server" ImageUrl="Images/Logo.bmp" AlternateText="Staff Tracker.WEB"></asp:Image></td>
<td><asp:Label id="Label6" runat="server" Width="100%" Font-Bold="True" Font-Size="12pt">Link to an existing Staff Tracker installation</asp:Label></td></tr>
<tr><td colspan="2"><asp:Label id="lblText2" runat="server" Width="100%"></asp:Label></td></tr>
<tr><td><asp:Label id="Label4" runat="server">Current INI file:</asp:Label></td><td><asp:Label id="lblPath" runat="server"></asp:Label></td></tr>
<tr><td><asp:Label id="Label7" runat="server">Staff Tracker.ini:</asp:Label></td><td><input id="File1" type="file" size="50" runat="server" /></td></tr>
<tr><td colspan="2" align="center"><asp:Button id="btnSave2" runat="server" Text="Save" Width="80px"></asp:Button>
<asp:Button id="btnCancel2" runat="server" Text="Cancel" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
