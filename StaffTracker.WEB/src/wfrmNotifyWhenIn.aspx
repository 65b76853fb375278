<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmNotifyWhenIn" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<b>Tell me when these people come in:</b>
<div style="width: 570px; height: 320px; overflow: auto">
<asp:Repeater id="DataGrid" runat="server">
<HeaderTemplate><table width="100%" cellpadding="2"><tr><th align="left">Name</th><th align="left">Notify</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><%# Server.HtmlEncode(Eval("strFirstName") + " " + Eval("Surname")) %></td>
<td><asp:Button id="btnNotify" runat="server" OnClick="msGridClick" Width="60px" CommandName='<%# Eval("Staff ID") %>' Text='<%# mfNotify(Eval("Staff ID").ToString()) %>'></asp:Button></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
<p align="center"><asp:Button id="btnSave" runat="server" Text="Close" Width="80px"></asp:Button></p>
</form>
</body>
</html>
