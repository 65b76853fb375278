<%@ Page AutoEventWireup="false" EnableEventValidation="false" Inherits="StaffTracker.WEB.wfrmListStaff" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<asp:Label id="lblText" runat="server" Width="570px" Font-Bold="True">Click a Staff ID to modify that staff member.</asp:Label>
<div style="width: 570px; height: 330px; overflow: auto">
<asp:Repeater id="DataGrid" runat="server">
<HeaderTemplate><table width="100%" cellpadding="2"><tr><th align="left">Staff ID</th><th align="left">Name</th><th align="left">Department</th><th align="left">Phone</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><asp:Button runat="server" OnClick="msGridClick" Width="110px" Text='<%# Eval("Staff ID") %>'></asp:Button></td>
<td><%# Server.HtmlEncode(Eval("strFirstName") + " " + Eval("Surname")) %></td><td><%# Server.HtmlEncode(Eval("Phone Number").ToString()) %></td><td><%# Server.HtmlEncode(Eval("Position").ToString()) %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
<p align="center"><asp:Button id="btnNew" runat="server" Text="New" Width="80px"></asp:Button>
<asp:Button id="btnClose" runat="server" Text="Close" Width="80px"></asp:Button></p>
</form>
</body>
</html>
