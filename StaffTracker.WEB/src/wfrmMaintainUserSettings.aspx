<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmUserSettings" %>
<%@ Register TagPrefix="ew" Namespace="eWorld.UI" Assembly="eWorld.UI" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="670" cellpadding="3">
<tr><td>
<asp:Panel id="pnlExitSettings" runat="server">
<asp:Label id="Label7" runat="server" Width="100%" Font-Bold="True">Exit</asp:Label>
<table cellpadding="2">
<tr><td colspan="2"><asp:CheckBox id="chkPromptBeforeExit" runat="server" Text="Ask me for my status when I quit"></asp:CheckBox></td></tr>
<tr><td><asp:Label id="Label1" runat="server">Status to leave when I quit:</asp:Label></td>
<td><asp:DropDownList id="ddlExitStatus" runat="server">
<asp:ListItem Value="Out">Out</asp:ListItem>
<asp:ListItem Value="Gone for Day">Gone for Day</asp:ListItem>
</asp:DropDownList></td></tr>
</table>
</asp:Panel>
<asp:Panel id="pnlLookFeel" runat="server">
<asp:Label id="Label8" runat="server" Width="100%" Font-Bold="True">Board</asp:Label>
<table cellpadding="2">
<tr><td><asp:Label id="Label2" runat="server">Sort the board by:</asp:Label></td>
<td><asp:DropDownList id="ddlSortColumn" runat="server">
<asp:ListItem Value="1">Status</asp:ListItem>
<asp:ListItem Value="2">Name</asp:ListItem>
<asp:ListItem Value="3">Phone</asp:ListItem>
<asp:ListItem Value="4">Location</asp:ListItem>
<asp:ListItem Value="5">Due Back</asp:ListItem>
<asp:ListItem Value="6">Comments</asp:ListItem>
<asp:ListItem Value="7">Last Change By</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td><asp:Label id="Label4" runat="server">Show times as:</asp:Label></td>
<td><asp:RadioButtonList id="rblDefaultTime" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="0">12-hour</asp:ListItem>
<asp:ListItem Value="1">24-hour</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td><asp:Label id="Label6" runat="server">Refresh the board every:</asp:Label></td>
<td><asp:DropDownList id="ddlRefreshStatus" runat="server">
<asp:ListItem Value="0">10 seconds</asp:ListItem>
<asp:ListItem Value="1">30 seconds</asp:ListItem>
<asp:ListItem Value="2">60 seconds</asp:ListItem>
<asp:ListItem Value="3">5 minutes</asp:ListItem>
<asp:ListItem Value="4">10 minutes</asp:ListItem>
</asp:DropDownList></td></tr>
</table>
</asp:Panel>
<asp:Panel id="Panel1" runat="server">
<asp:Label id="Label3" runat="server" Width="100%" Font-Bold="True">Time zone</asp:Label>
<ew:CollapsablePanel id="cpnl1" runat="server" Collapsed="True">
<asp:Panel id="Panel3" runat="server">
<table cellpadding="2">
<tr><td><asp:Label id="Label10" runat="server">My time zone:</asp:Label></td>
<td><asp:DropDownList id="cboTimeZone" runat="server">
<asp:ListItem Value="(GMT -10:00) Hawaii">(GMT -10:00) Hawaii</asp:ListItem>
<asp:ListItem Value="(GMT -09:00) Alaska">(GMT -09:00) Alaska</asp:ListItem>
<asp:ListItem Value="(GMT -08:00) Pacific Time (US and Canada)">(GMT -08:00) Pacific Time (US and Canada)</asp:ListItem>
<asp:ListItem Value="(GMT -07:00) Mountain Time (US and Canada)">(GMT -07:00) Mountain Time (US and Canada)</asp:ListItem>
<asp:ListItem Value="(GMT -06:00) Central Time (US and Canada)">(GMT -06:00) Central Time (US and Canada)</asp:ListItem>
<asp:ListItem Value="(GMT -05:00) Eastern Time (US and Canada)">(GMT -05:00) Eastern Time (US and Canada)</asp:ListItem>
<asp:ListItem Value="(GMT -04:00) Atlantic Time (Canada)">(GMT -04:00) Atlantic Time (Canada)</asp:ListItem>
<asp:ListItem Value="(GMT -03:00) Brasilia">(GMT -03:00) Brasilia</asp:ListItem>
<asp:ListItem Value="(GMT) Greenwich Mean Time : London, Dublin, Lisbon">(GMT) Greenwich Mean Time : London, Dublin, Lisbon</asp:ListItem>
<asp:ListItem Value="(GMT +01:00) Paris, Berlin, Rome, Madrid">(GMT +01:00) Paris, Berlin, Rome, Madrid</asp:ListItem>
<asp:ListItem Value="(GMT +02:00) Athens, Cairo, Helsinki">(GMT +02:00) Athens, Cairo, Helsinki</asp:ListItem>
<asp:ListItem Value="(GMT +03:00) Moscow, Nairobi">(GMT +03:00) Moscow, Nairobi</asp:ListItem>
<asp:ListItem Value="(GMT +04:00) Abu Dhabi, Muscat">(GMT +04:00) Abu Dhabi, Muscat</asp:ListItem>
<asp:ListItem Value="(GMT +05:30) New Delhi, Mumbai">(GMT +05:30) New Delhi, Mumbai</asp:ListItem>
<asp:ListItem Value="(GMT +07:00) Bangkok, Jakarta">(GMT +07:00) Bangkok, Jakarta</asp:ListItem>
<asp:ListItem Value="(GMT +08:00) Perth">(GMT +08:00) Perth</asp:ListItem>
<asp:ListItem Value="(GMT +08:00) Singapore, Hong Kong, Beijing">(GMT +08:00) Singapore, Hong Kong, Beijing</asp:ListItem>
<asp:ListItem Value="(GMT +09:00) Tokyo, Seoul">(GMT +09:00) Tokyo, Seoul</asp:ListItem>
<asp:ListItem Value="(GMT +09:30) Adelaide">(GMT +09:30) Adelaide</asp:ListItem>
<asp:ListItem Value="(GMT +09:30) Darwin">(GMT +09:30) Darwin</asp:ListItem>
<asp:ListItem Value="(GMT +10:00) Brisbane">(GMT +10:00) Brisbane</asp:ListItem>
<asp:ListItem Value="(GMT +10:00) Canberra, Melbourne, Sydney">(GMT +10:00) Canberra, Melbourne, Sydney</asp:ListItem>
<asp:ListItem Value="(GMT +10:00) Hobart">(GMT +10:00) Hobart</asp:ListItem>
<asp:ListItem Value="(GMT +12:00) Auckland, Wellington">(GMT +12:00) Auckland, Wellington</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td colspan="2"><asp:Label id="Label9" runat="server">Times on the board are shown in your computer's own time.</asp:Label></td></tr>
</table>
</asp:Panel>
</ew:CollapsablePanel>
</asp:Panel>
<asp:Panel id="Panel2" runat="server">
<asp:Label id="Label11" runat="server" Width="100%" Font-Bold="True">Start-up</asp:Label>
<ew:CollapsablePanel id="cpnl2" runat="server" Collapsed="True">
<asp:Panel id="Panel4" runat="server">
<table cellpadding="2">
<tr><td><asp:Label id="Label12" runat="server">Department shown:</asp:Label></td>
<td><asp:DropDownList id="cboDepartment" runat="server"></asp:DropDownList></td></tr>
<tr><td><asp:Label id="Label5" runat="server">Show the browser menu bar:</asp:Label></td>
<td><asp:RadioButtonList id="rblMenuBar" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="menubar=no">No</asp:ListItem>
<asp:ListItem Value="menubar=yes">Yes</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td><asp:Label id="Label13" runat="server">Start minimised:</asp:Label></td>
<td><asp:RadioButtonList id="rblMinStartup" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="True">Yes</asp:ListItem>
<asp:ListItem Value="False">No</asp:ListItem>
</asp:RadioButtonList></td></tr>
</table>
</asp:Panel>
</ew:CollapsablePanel>
</asp:Panel>
<asp:Label id="lblWarn" runat="server" Width="100%" ForeColor="Red" Visible="False"></asp:Label>
</td></tr>
<tr><td align="center"><asp:Button id="btnUpdate" runat="server" Text="Save" Width="80px"></asp:Button>
<asp:Button id="btnCancel" runat="server" Text="Cancel" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
