<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmRego" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="740" cellpadding="3">
<tr><td rowspan="2"><asp:ImageButton id="ImageButton1" runat="server" ImageUrl="Images/Logo.bmp" AlternateText="Staff Tracker.WEB"></asp:ImageButton></td>
<td colspan="3"><asp:Label id="lblRego1" runat="server" Width="100%"></asp:Label></td></tr>
<tr><td colspan="3"><asp:Label id="lblRego2" runat="server" Width="100%"></asp:Label></td></tr>
<tr><td><asp:Label id="Label1" runat="server">Customer name</asp:Label></td><td colspan="3"><asp:TextBox id="Text1" runat="server" Width="400px" MaxLength="40"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label2" runat="server">Address</asp:Label></td><td colspan="3"><asp:TextBox id="Text2" runat="server" Width="400px" MaxLength="40"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label3" runat="server"></asp:Label></td><td colspan="3"><asp:TextBox id="Text3" runat="server" Width="400px" MaxLength="40"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label4" runat="server">Phone</asp:Label></td><td><asp:TextBox id="Text4" runat="server" MaxLength="20"></asp:TextBox></td>
<td><asp:Label id="Label5" runat="server">Fax</asp:Label></td><td><asp:TextBox id="Text5" runat="server" MaxLength="20"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label6" runat="server">Registration number</asp:Label></td><td><asp:TextBox id="txtRegoNo" runat="server"></asp:TextBox></td>
<td><asp:Label id="Label7" runat="server">Authorisation code</asp:Label></td><td><asp:TextBox id="Text6" runat="server"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label8" runat="server">Number of users</asp:Label></td><td><asp:TextBox id="txtNumUser" runat="server" Width="60px"></asp:TextBox></td>
<td><asp:CheckBox id="chkIsDemo" runat="server" Text="Demo" AutoPostBack="True"></asp:CheckBox></td>
<td><asp:Label id="Label10" runat="server">Days</asp:Label> <asp:TextBox id="txtNagDays" runat="server" Width="60px"></asp:TextBox></td></tr>
<tr><td colspan="2"><asp:CheckBox id="CheckBox1" runat="server" Text="Web Module"></asp:CheckBox></td><td colspan="2"><asp:TextBox id="WebRegoNo" runat="server"></asp:TextBox></td></tr>
<tr><td colspan="2"><asp:CheckBox id="Check3d1" runat="server" Text="Premium Option"></asp:CheckBox></td><td colspan="2"><asp:TextBox id="SysRegoNo" runat="server"></asp:TextBox></td></tr>
<tr><td colspan="4"><asp:Label id="lblWarn" runat="server" Width="100%" ForeColor="Red" Visible="False"></asp:Label></td></tr>
<tr><td colspan="4" align="center"><asp:Button id="Button1" runat="server" Text="Update" Width="80px"></asp:Button>
<asp:Button id="btnClose" runat="server" Text="Close" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
