<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmMaintainStaff" %>
<html>
<body style="font-family: Arial; font-size: 10pt">
<form id="Form1" method="post" runat="server" defaultbutton="btnUpdate">
<table width="670" cellpadding="3">
<tr><td><asp:Label id="Label1" runat="server">Staff ID:</asp:Label></td><td><asp:TextBox id="txtStaffID" runat="server" Width="150px" MaxLength="50"></asp:TextBox></td>
<td><asp:Label id="Label2" runat="server">Title:</asp:Label></td><td><asp:DropDownList id="cboTitle" runat="server" Width="80px"></asp:DropDownList></td></tr>
<tr><td><asp:Label id="Label3" runat="server">First Name:</asp:Label></td><td><asp:TextBox id="txtFirstName" runat="server" Width="150px" MaxLength="50"></asp:TextBox></td>
<td><asp:Label id="Label4" runat="server">Last Name:</asp:Label></td><td><asp:TextBox id="txtLastName" runat="server" Width="150px" MaxLength="50"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label5" runat="server">Department:</asp:Label></td><td><asp:DropDownList id="cboDepartment" runat="server" Width="154px"></asp:DropDownList></td>
<td><asp:Label id="Label6" runat="server">Phone / Ext:</asp:Label></td><td><asp:TextBox id="txtPhone" runat="server" Width="150px" MaxLength="50"></asp:TextBox></td></tr>
<tr><td><asp:Label id="Label7" runat="server">Password:</asp:Label></td><td><asp:TextBox id="txtPassword" runat="server" Width="150px" MaxLength="50"></asp:TextBox>
<asp:ImageButton id="btnClearPassword" runat="server" ImageUrl="Images/ClearPassword.bmp" ImageAlign="AbsMiddle" AlternateText="Clear" ToolTip="Click here to clear the password."></asp:ImageButton>
<asp:Label id="lblPassword" runat="server" Visible="False"></asp:Label></td>
<td colspan="2"><asp:CheckBox id="chkPasswordForWeb" runat="server" Text="Password required for web access"></asp:CheckBox></td></tr>
<tr><td colspan="2"><asp:CheckBox id="chkSuperRights" runat="server" Text="Supervisor rights"></asp:CheckBox></td>
<td colspan="2"><asp:CheckBox id="chkModifyOthers" runat="server" Text="May change the status of others"></asp:CheckBox></td></tr>
<tr><td><asp:Label id="Label8" runat="server">Created:</asp:Label></td><td><asp:Label id="lblCreated" runat="server"></asp:Label></td>
<td><asp:Label id="Label9" runat="server">Modified:</asp:Label></td><td><asp:Label id="lblModified" runat="server"></asp:Label></td></tr>
<tr><td colspan="4"><asp:Label id="lblWarn" runat="server" Width="100%" ForeColor="Red" Visible="False"></asp:Label></td></tr>
<tr><td colspan="4" align="center"><asp:Button id="btnUpdate" runat="server" Text="Save" ToolTip="Click here to add the staff member." Width="100px"></asp:Button>
<asp:Button id="btnDelete" runat="server" Text="Delete" Enabled="False" Width="100px"></asp:Button>
<asp:Button id="btnCancel" runat="server" Text="Cancel" Width="100px"></asp:Button>
<asp:Button id="btnConfirmDelete" runat="server" Text="Confirm Deletion" Visible="False" Width="120px"></asp:Button>
<asp:Button id="btnCancelDelete" runat="server" Text="Cancel Deletion" Visible="False" Width="120px"></asp:Button></td></tr>
</table>
</form>
</body>
</html>
