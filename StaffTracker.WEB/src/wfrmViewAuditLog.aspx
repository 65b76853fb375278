<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmViewAuditLog" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="740" cellpadding="2"><tr>
<td width="200"><asp:Button id="Button1" runat="server" Text="Name" ToolTip="Sort by name" Width="100%"></asp:Button></td>
<td width="150"><asp:Button id="Button2" runat="server" Text="Status" ToolTip="Sort by status" Width="100%"></asp:Button></td>
<td><asp:Button id="Button3" runat="server" Text="Changed (date, by)" ToolTip="Sort by date" Width="100%"></asp:Button></td></tr></table>
<div style="width: 740px; height: 320px; overflow: auto">
<asp:Repeater id="DataGrid1" runat="server">
<HeaderTemplate><table width="720" cellpadding="2"></HeaderTemplate>
<ItemTemplate><tr><td width="200"><%# Server.HtmlEncode(Eval("strName").ToString()) %></td><td width="150"><%# Server.HtmlEncode(Eval("strLocation").ToString()) %></td><td><%# Server.HtmlEncode(Eval("strLastChangeBy").ToString()) %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<asp:Label id="lblWarn" runat="server" Width="100%" Font-Bold="True">There are no audit records.</asp:Label>
<asp:Label id="lblWarn2" runat="server" Width="100%" style="text-align: center" Visible="False">Status changes are recorded while auditing is switched on</asp:Label>
<asp:Label id="lblWarn3" runat="server" Width="100%" style="text-align: center" Visible="False">in the System Settings.</asp:Label>
</div>
<asp:Label id="lblExport" runat="server" Width="740px" ForeColor="Blue"></asp:Label>
<p align="center"><asp:Button id="btnExport" runat="server" Text="Export" ToolTip="Export the audit log to a text file in the Data folder" Width="80px"></asp:Button>
<asp:Button id="btnClose" runat="server" Text="Close" Width="80px"></asp:Button></p>
</form>
</body>
</html>
