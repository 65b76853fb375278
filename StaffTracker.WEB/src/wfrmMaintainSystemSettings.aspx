<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmSystemSettings" %>
<%@ Register TagPrefix="ew" Namespace="eWorld.UI" Assembly="eWorld.UI" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<table width="670" cellpadding="3">
<tr><td>
<asp:Panel id="pnlExitSettings" runat="server">
<asp:Label id="Label7" runat="server" Width="100%" Font-Bold="True">General</asp:Label>
<table cellpadding="2">
<tr><td><asp:Label id="Label1" runat="server">System:</asp:Label></td><td><asp:TextBox id="txtSystemDescription" runat="server" Width="200px" ReadOnly="True"></asp:TextBox></td>
<td><asp:Label id="Label2" runat="server">Version:</asp:Label></td><td><asp:TextBox id="txtDatabaseVersion" runat="server" Width="80px" ReadOnly="True"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label3" runat="server">Exit web page:</asp:Label></td><td colspan="3"><asp:TextBox id="txtExitURL" runat="server" Width="450px"></asp:TextBox></td></tr>
</table>
</asp:Panel>
<asp:Panel id="pnlLookFeel" runat="server">
<asp:Label id="Label8" runat="server" Width="100%" Font-Bold="True">Status prompts</asp:Label>
<table cellpadding="2">
<tr><td><asp:Label id="Label4" runat="server">Prompt users to update their status:</asp:Label></td>
<td><asp:DropDownList id="ddlPromptForUpdate" runat="server">
<asp:ListItem Value="0">Never</asp:ListItem>
<asp:ListItem Value="1">Every hour</asp:ListItem>
<asp:ListItem Value="2">Every 2 hours</asp:ListItem>
<asp:ListItem Value="3">Every 3 hours</asp:ListItem>
<asp:ListItem Value="4">Every 4 hours</asp:ListItem>
<asp:ListItem Value="5">Every 5 hours</asp:ListItem>
<asp:ListItem Value="6">Every 6 hours</asp:ListItem>
<asp:ListItem Value="7">Every 7 hours</asp:ListItem>
<asp:ListItem Value="8">Every 8 hours</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td><asp:Label id="Label5" runat="server">Due back time must be entered:</asp:Label></td>
<td><asp:RadioButtonList id="rblForceDueBackTime" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="Yes">Yes</asp:ListItem>
<asp:ListItem Value="No">No</asp:ListItem>
</asp:RadioButtonList></td></tr>
</table>
</asp:Panel>
<asp:Panel id="Panel1" runat="server">
<asp:Label id="Label12" runat="server" Width="100%" Font-Bold="True">Auditing, other statuses and security</asp:Label>
<ew:CollapsablePanel id="cpnl1" runat="server" Collapsed="True">
<asp:Panel id="Panel3" runat="server">
<table cellpadding="2">
<tr><td colspan="2"><asp:CheckBox id="chkAuditRecords" runat="server" Text="Keep an audit log of status changes"></asp:CheckBox></td></tr>
<tr><td><asp:Label id="Label9" runat="server">Keep audit records for:</asp:Label></td>
<td><asp:DropDownList id="ddlAuditPeriod" runat="server">
<asp:ListItem Value="0">Always</asp:ListItem>
<asp:ListItem Value="1">7 days</asp:ListItem>
<asp:ListItem Value="2">14 days</asp:ListItem>
<asp:ListItem Value="3">28 days</asp:ListItem>
<asp:ListItem Value="4">56 days</asp:ListItem>
<asp:ListItem Value="5">128 days</asp:ListItem>
<asp:ListItem Value="6">365 days</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td><asp:Label id="Label10" runat="server">Other status reasons:</asp:Label></td>
<td><asp:Button id="btnAddOther" runat="server" Text="Add" Width="80px"></asp:Button>
<asp:Button id="btnEditOther" runat="server" Text="Edit" Width="80px"></asp:Button></td></tr>
<tr><td><asp:Label id="Label11" runat="server">Impersonation:</asp:Label></td>
<td><asp:Button id="btnSecurity" runat="server" Text="Security" Width="80px"></asp:Button></td></tr>
</table>
</asp:Panel>
</ew:CollapsablePanel>
</asp:Panel>
<asp:Panel id="Panel2" runat="server">
<asp:Label id="Label14" runat="server" Width="100%" Font-Bold="True">Link to an existing Staff Tracker installation</asp:Label>
<ew:CollapsablePanel id="cpnl2" runat="server" Collapsed="True">
<asp:Panel id="Panel4" runat="server">
<table cellpadding="2">
<tr><td><asp:Label id="Label13" runat="server">Current INI file:</asp:Label></td><td><asp:Label id="lblPath" runat="server"></asp:Label></td></tr>
<tr><td><asp:Label id="Label6" runat="server">Staff Tracker.ini:</asp:Label></td><td><input id="File1" type="file" size="50" runat="server" /></td></tr>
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
