<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmMaintainConnectOtherSite" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="960" cellpadding="2">
<tr><td colspan="6"><asp:Label id="Label7" runat="server" Width="100%" Font-Bold="True" Font-Size="12pt">Connect to other Staff Tracker sites</asp:Label></td></tr>
<tr><td><asp:Label id="Label11" runat="server">Site</asp:Label></td>
<td><asp:Label id="Label1" runat="server">Path of the other site's StaffTracker.mdb</asp:Label></td>
<td><asp:Label id="Label12" runat="server"></asp:Label></td>
<td><asp:Label id="Label2" runat="server">Title</asp:Label></td>
<td><asp:Label id="Label3" runat="server">Connect at log-in</asp:Label></td>
<td><asp:Label id="Label13" runat="server"></asp:Label></td></tr>
<tr><td><asp:Label id="Label4" runat="server">1</asp:Label></td>
<td><asp:TextBox id="txtSite1" runat="server" Width="420px" Enabled="False"></asp:TextBox></td>
<td><input id="File1" type="file" size="1" disabled="disabled" runat="server" /></td>
<td><asp:TextBox id="txtAlias1" runat="server" Width="180px" Enabled="False"></asp:TextBox></td>
<td align="center"><asp:CheckBox id="CheckBox1" runat="server"></asp:CheckBox></td>
<td><asp:Button id="Button1" runat="server" Text="View" CommandName="1" Width="60px"></asp:Button></td></tr>
<tr><td><asp:Label id="Label5" runat="server">2</asp:Label></td>
<td><asp:TextBox id="txtSite2" runat="server" Width="420px" Enabled="False"></asp:TextBox></td>
<td><input id="File2" type="file" size="1" disabled="disabled" runat="server" /></td>
<td><asp:TextBox id="txtAlias2" runat="server" Width="180px" Enabled="False"></asp:TextBox></td>
<td align="center"><asp:CheckBox id="CheckBox2" runat="server"></asp:CheckBox></td>
<td><asp:Button id="Button2" runat="server" Text="View" CommandName="2" Width="60px"></asp:Button></td></tr>
<tr><td><asp:Label id="Label6" runat="server">3</asp:Label></td>
<td><asp:TextBox id="txtSite3" runat="server" Width="420px" Enabled="False"></asp:TextBox></td>
<td><input id="File3" type="file" size="1" disabled="disabled" runat="server" /></td>
<td><asp:TextBox id="txtAlias3" runat="server" Width="180px" Enabled="False"></asp:TextBox></td>
<td align="center"><asp:CheckBox id="CheckBox3" runat="server"></asp:CheckBox></td>
<td><asp:Button id="Button3" runat="server" Text="View" CommandName="3" Width="60px"></asp:Button></td></tr>
<tr><td><asp:Label id="Label8" runat="server">4</asp:Label></td>
<td><asp:TextBox id="txtSite4" runat="server" Width="420px" Enabled="False"></asp:TextBox></td>
<td><input id="File4" type="file" size="1" disabled="disabled" runat="server" /></td>
<td><asp:TextBox id="txtAlias4" runat="server" Width="180px" Enabled="False"></asp:TextBox></td>
<td align="center"><asp:CheckBox id="CheckBox4" runat="server"></asp:CheckBox></td>
<td><asp:Button id="Button4" runat="server" Text="View" CommandName="4" Width="60px"></asp:Button></td></tr>
<tr><td><asp:Label id="Label9" runat="server">5</asp:Label></td>
<td><asp:TextBox id="txtSite5" runat="server" Width="420px" Enabled="False"></asp:TextBox></td>
<td><input id="File5" type="file" size="1" disabled="disabled" runat="server" /></td>
<td><asp:TextBox id="txtAlias5" runat="server" Width="180px" Enabled="False"></asp:TextBox></td>
<td align="center"><asp:CheckBox id="CheckBox5" runat="server"></asp:CheckBox></td>
<td><asp:Button id="Button5" runat="server" Text="View" CommandName="5" Width="60px"></asp:Button></td></tr>
<tr><td><asp:Label id="Label10" runat="server">6</asp:Label></td>
<td><asp:TextBox id="txtSite6" runat="server" Width="420px" Enabled="False"></asp:TextBox></td>
<td><input id="File6" type="file" size="1" disabled="disabled" runat="server" /></td>
<td><asp:TextBox id="txtAlias6" runat="server" Width="180px" Enabled="False"></asp:TextBox></td>
<td align="center"><asp:CheckBox id="CheckBox6" runat="server"></asp:CheckBox></td>
<td><asp:Button id="Button6" runat="server" Text="View" CommandName="6" Width="60px"></asp:Button></td></tr>
<tr><td colspan="6"><asp:Label id="Label14" runat="server">The path must end in StaffTracker.mdb.</asp:Label>
<asp:Label id="Label15" runat="server">Only supervisors can change the sites.</asp:Label></td></tr>
<tr><td colspan="6" align="center"><asp:Button id="btnSave" runat="server" Text="Save" Width="80px"></asp:Button>
<asp:Button id="btnUpdate" runat="server" Text="Close" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
