<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmImportExport" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server">
<table width="550" cellpadding="3">
<tr><td colspan="2"><asp:Label id="Label3" runat="server" Width="100%" Font-Bold="True">Export staff to a CSV file</asp:Label></td></tr>
<tr><td colspan="2"><asp:Label id="Label2" runat="server">The file is written to the folder:</asp:Label></td></tr>
<tr><td colspan="2"><asp:Label id="lblExportDir" runat="server" Width="100%"></asp:Label></td></tr>
<tr><td width="120"><asp:Label id="Label1" runat="server">File name:</asp:Label></td><td><asp:TextBox id="txtExportFileName" runat="server" Width="260px"></asp:TextBox>
<asp:Button id="btnExport" runat="server" Text="Export" Width="80px"></asp:Button></td></tr>
<tr><td colspan="2"><hr /><asp:Label id="Label7" runat="server" Width="100%" Font-Bold="True">Import staff from a CSV file</asp:Label></td></tr>
<tr><td colspan="2"><asp:Label id="Label6" runat="server">One staff member a line: Staff ID,Title,Surname,Firstname,Department,PhoneExt</asp:Label></td></tr>
<tr><td width="120"><asp:Label id="Label4" runat="server">File in the folder above:</asp:Label></td><td><asp:TextBox id="txtImportFileName" runat="server" Width="260px"></asp:TextBox>
<input id="File1" type="file" runat="server" visible="false" />
<asp:Button id="btnImport" runat="server" Text="Import" Width="80px"></asp:Button></td></tr>
<tr><td width="120"><asp:Label id="Label5" runat="server">Staff IDs already in use:</asp:Label></td><td><asp:CheckBox id="chkOverwrite" runat="server" Text="Overwrite them"></asp:CheckBox></td></tr>
<tr><td colspan="2"><asp:Label id="lblWarn" runat="server" Width="100%" ForeColor="White" Visible="False"></asp:Label></td></tr>
<tr><td colspan="2" align="center"><asp:Button id="btnClose" runat="server" Text="Close" Width="80px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
