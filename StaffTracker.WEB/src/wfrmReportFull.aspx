<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmReportFull" %>
<%@ Register TagPrefix="ew" Namespace="eWorld.UI" Assembly="eWorld.UI" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<asp:Panel id="pnlCriteria" runat="server">
<table width="560" cellpadding="4">
<tr><td colspan="4"><asp:Label id="Label7" runat="server" Width="100%" Font-Bold="True" Font-Size="12pt">Full Status Report</asp:Label></td></tr>
<tr><td><asp:Label id="Label1" runat="server">From date:</asp:Label></td><td><ew:CalendarPopup id="calDateFrom" runat="server"></ew:CalendarPopup></td>
<td><asp:Label id="Label2" runat="server">To date:</asp:Label></td><td><ew:CalendarPopup id="calDateTo" runat="server"></ew:CalendarPopup></td></tr>
<tr><td><asp:Label id="Label3" runat="server">From time:</asp:Label></td><td><ew:TimePicker id="tmeFrom" runat="server"></ew:TimePicker></td>
<td><asp:Label id="Label4" runat="server">To time:</asp:Label></td><td><ew:TimePicker id="tmeTo" runat="server"></ew:TimePicker></td></tr>
<tr><td><asp:Label id="Label5" runat="server">Staff member:</asp:Label></td><td colspan="3"><asp:DropDownList id="cboUser" runat="server" Width="250px"></asp:DropDownList></td></tr>
<tr><td><asp:Label id="Label6" runat="server">Department:</asp:Label></td><td colspan="3"><asp:DropDownList id="cboDepartment" runat="server" Width="250px"></asp:DropDownList></td></tr>
<tr><td colspan="4" align="center"><asp:Button id="btnGenerate" runat="server" Text="Generate" Width="80px"></asp:Button>
<asp:Button id="btnUpdate" runat="server" Text="Close" Width="80px"></asp:Button></td></tr>
</table>
</asp:Panel>
<asp:Panel id="pnlReport" runat="server" Visible="False">
<div style="position: absolute; left: 32px; top: 8px; width: 900px">
<asp:Label id="lblReportTitle" runat="server" Font-Bold="True" Font-Size="12pt">Full Status Report</asp:Label>
<asp:Button id="btnClose" runat="server" Text="Close" Width="80px"></asp:Button><br />
<asp:Label id="lblReportTitle2" runat="server"></asp:Label><br /><br />
<asp:Label id="Label8" runat="server" Font-Names="Courier New" Font-Size="X-Small" Font-Bold="True">Name&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;Status&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;Time (h:mm)&nbsp;&nbsp;&nbsp;%</asp:Label>
</div>
</asp:Panel>
</form>
</body>
</html>
