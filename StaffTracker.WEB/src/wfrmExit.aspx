<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmExit" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="740" cellpadding="3">
<tr><td colspan="6"><asp:Label id="lblText" runat="server" Width="100%" Font-Bold="True">Please confirm your status before you leave.</asp:Label>
<asp:Label id="lblOtherText" runat="server" Font-Bold="True" Visible="False">Update the status of:</asp:Label>
<asp:DropDownList id="cboUser" runat="server" Width="250px" Visible="False"></asp:DropDownList></td></tr>
<tr>
<td><asp:RadioButton id="optButton0" runat="server" GroupName="Status" AutoPostBack="True" Text="In" Enabled="False"></asp:RadioButton></td>
<td><asp:RadioButton id="optButton1" runat="server" GroupName="Status" AutoPostBack="True" Text="Out"></asp:RadioButton></td>
<td><asp:RadioButton id="optButton2" runat="server" GroupName="Status" AutoPostBack="True" Text="Meeting"></asp:RadioButton></td>
<td><asp:RadioButton id="optButton3" runat="server" GroupName="Status" AutoPostBack="True" Text="Do Not Disturb"></asp:RadioButton></td>
<td><asp:RadioButton id="optButton4" runat="server" GroupName="Status" AutoPostBack="True" Text="Gone for Day"></asp:RadioButton></td>
<td><asp:RadioButton id="optButton5" runat="server" GroupName="Status" AutoPostBack="True" Text="Other"></asp:RadioButton>
<asp:DropDownList id="cboBox" runat="server" Width="110px"></asp:DropDownList></td>
</tr>
<tr><td colspan="2"><asp:Label id="Label1" runat="server">Due Back</asp:Label>
<asp:DropDownList id="txtDueBack" runat="server" AutoPostBack="True" Width="100px"></asp:DropDownList></td>
<td colspan="4"><asp:Label id="Label2" runat="server">Comments</asp:Label>
<asp:TextBox id="txtComments" runat="server" Width="400px"></asp:TextBox></td></tr>
<tr><td colspan="6" align="center"><asp:Label id="lblWarn" runat="server" ForeColor="Red" Visible="False">Please enter a due back time</asp:Label></td></tr>
<tr><td colspan="6" align="center"><asp:Button id="btnUpdate" runat="server" Text="Exit" Width="80px"></asp:Button>
<asp:Button id="btnCancel" runat="server" Text="Cancel" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
