<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmMaintainOtherStatus" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="540" cellpadding="3">
<tr><td><asp:Label id="Label1" runat="server">ID:</asp:Label></td><td><asp:TextBox id="txtStaffID" runat="server" Width="60px"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label5" runat="server">Other Status:</asp:Label></td><td><asp:TextBox id="txtStatusName" runat="server" Width="300px" MaxLength="50"></asp:TextBox></td></tr>
<tr><td colspan="2"><asp:Label id="lblWarn" runat="server" Width="100%" ForeColor="Red" Visible="False"></asp:Label></td></tr>
<tr><td colspan="2" align="center"><asp:Button id="btnUpdate" runat="server" Text="Save" ToolTip="Click here to add the record." Width="100px"></asp:Button>
<asp:Button id="btnDelete" runat="server" Text="Delete" Enabled="False" Width="100px"></asp:Button>
<asp:Button id="btnCancel" runat="server" Text="Cancel" Width="100px"></asp:Button>
<asp:Button id="btnConfirmDelete" runat="server" Text="Confirm Deletion" Visible="False" Width="120px"></asp:Button>
<asp:Button id="btnCancelDelete" runat="server" Text="Cancel Deletion" Visible="False" Width="120px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
