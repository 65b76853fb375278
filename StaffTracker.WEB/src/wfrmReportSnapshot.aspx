<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmReportSnapshot" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<div style="position: absolute; left: 32px; top: 8px; width: 900px">
<asp:Label id="lblReportTitle" runat="server" Font-Bold="True" Font-Size="12pt">Current Status Snapshot</asp:Label>
<asp:Button id="btnClose" runat="server" Text="Close" Width="80px"></asp:Button><br />
<asp:Label id="lblReportTitle2" runat="server"></asp:Label><br /><br />
<asp:Label id="Label1" runat="server" Font-Names="Courier New" Font-Size="X-Small" Font-Bold="True">Status&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;Name&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;Due Back&nbsp;&nbsp;&nbsp;&nbsp;Comments&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;Phone&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;Department</asp:Label>
</div>
</form>
</body>
</html>
