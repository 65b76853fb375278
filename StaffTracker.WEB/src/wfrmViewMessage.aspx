<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmViewMessage" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<b>Messages for you:</b>
<div style="width: 740px; height: 290px; overflow: auto">
<asp:Repeater id="DataGrid" runat="server">
<HeaderTemplate><table width="720" cellpadding="2"><tr><th align="left">When</th><th align="left">From</th><th align="left">Message</th><th align="left">Contact on</th><th></th></tr></HeaderTemplate>
<ItemTemplate><tr valign="top"><td width="150"><%# Eval("dteWhen") %></td><td width="130"><%# Server.HtmlEncode(Eval("strNameFrom").ToString()) %></td>
<td><%# Server.HtmlEncode(Eval("strMessage").ToString()) %></td><td width="110"><%# Server.HtmlEncode(Eval("strReturnNo").ToString()) %></td>
<td width="70"><asp:Button id="btnDelete" runat="server" OnClick="msGridClick" Text="Delete" CommandName='<%# Eval("lngId") %>'></asp:Button></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<asp:Label id="lblWarn" runat="server" Width="100%" Font-Bold="True">You have no messages.</asp:Label>
</div>
<p align="center"><asp:Button id="btnClose" runat="server" Text="Close" Width="80px"></asp:Button></p>
</form>
</body>
</html>
