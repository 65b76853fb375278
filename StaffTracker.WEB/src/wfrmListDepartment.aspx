<%@ Page AutoEventWireup="false" EnableEventValidation="false" Inherits="StaffTracker.WEB.wfrmListDepartment" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<asp:Label id="lblText" runat="server" Width="570px" Font-Bold="True">Click a Department to modify it.</asp:Label>
<div style="width: 570px; height: 310px; overflow: auto">
<asp:Repeater id="DataGrid" runat="server">
<HeaderTemplate><table width="100%" cellpadding="2"><tr><th align="left">Department</th><th align="left">Comment</th></tr></HeaderTemplate>
<ItemTemplate><tr><td><asp:Button runat="server" OnClick="msGridClick" Width="200px" CommandName='<%# Eval("id") %>' Text='<%# Eval("strDepartmentName") %>'></asp:Button></td>
<td><%# Server.HtmlEncode(Eval("strComment").ToString()) %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</div>
<p align="center"><asp:Button id="btnNew" runat="server" Text="New" Width="80px"></asp:Button>
<asp:Button id="btnClose" runat="server" Text="Close" Width="80px"></asp:Button></p>
</form>
</body>
</html>
