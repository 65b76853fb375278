<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmOrderRemoveDepartment" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="370" cellpadding="3">
<tr><td colspan="2"><asp:Label id="lblInfo" runat="server" Width="100%"></asp:Label></td></tr>
<tr><td><asp:Label id="Label2" runat="server">Department:</asp:Label></td><td><asp:DropDownList id="cboDepartment" runat="server" Width="240px"></asp:DropDownList>
<asp:DropDownList id="cboData" runat="server" Visible="False"></asp:DropDownList></td></tr>
<tr><td colspan="2"><asp:Label id="lblWarn" runat="server" Width="100%" ForeColor="Red" Visible="False"></asp:Label></td></tr>
<tr><td colspan="2" align="center"><asp:Button id="btnUpdate" runat="server" Width="80px"></asp:Button>
<asp:Button id="btnCancel" runat="server" Text="Cancel" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
