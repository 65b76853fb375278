<%@ Page AutoEventWireup="false" Inherits="StaffTracker.WEB.wfrmMainMenu" %>
<%@ Register TagPrefix="sl" Namespace="GarsaVia.Web.UI.SmartLinks" Assembly="GarsaVia.Web.UI.SmartLinks" %>
<html>
<head>
<style>
.top { padding: 3px 10px; font: 10pt Arial; background: #d4d0c8; }
.topa { padding: 3px 10px; font: 10pt Arial; background: #0a246a; color: #fff; }
.item { padding: 3px 10px; font: 10pt Arial; background: #f4f4f4; border: 1px solid #d4d0c8; white-space: nowrap; }
.itema { padding: 3px 10px; font: 10pt Arial; background: #0a246a; color: #fff; border: 1px solid #d4d0c8; white-space: nowrap; }
.board td { font: 9pt Arial; }
</style>
<script language="javascript">
// The refresh timer the page sets calls this: the board is posted back and shown again.
function myfunc() {
Form1.submit();
}
</script>
</head>
<body style="font-family: Arial; font-size: 10pt; margin: 4px">
<form id="Form1" method="post" runat="server">
<table width="100%" cellpadding="0" cellspacing="0" style="background: #d4d0c8">
<tr><td><sl:MenuLink id="MenuLink1" runat="server" DataKeyField="QueryID" TargetField="Target" EventModel="Server" EnablePostBack="True">
<TopLevelBranchNodeNormal><div class="top"><%# Container.Eval("Text") %></div></TopLevelBranchNodeNormal>
<TopLevelBranchNodeActive><div class="topa"><%# Container.Eval("Text") %></div></TopLevelBranchNodeActive>
<LeafNodeNormal><div class="item"><%# Container.Eval("Text") %></div></LeafNodeNormal>
<LeafNodeActive><div class="itema"><%# Container.Eval("Text") %></div></LeafNodeActive>
</sl:MenuLink></td>
<td align="right"><asp:Image id="imgMail" runat="server" ImageUrl="Images/Mail.bmp" AlternateText="You have messages" ToolTip="You have messages (Messages, View Messages)"></asp:Image>
<button id="btnHelp" runat="server" type="button" onclick="window.open('Help/INDEX.HTM', '_blank', '', false)">Help</button></td></tr>
</table>
<asp:Label id="lblBlankMenuNag" runat="server"></asp:Label>
<table width="100%" cellpadding="2">
<tr><td colspan="7"><asp:Label id="lblMyStatus" runat="server" Font-Bold="True"></asp:Label></td></tr>
<tr>
<td><asp:RadioButton id="optButton0" runat="server" GroupName="Status" AutoPostBack="True" Text="In"></asp:RadioButton></td>
<td><asp:RadioButton id="optButton1" runat="server" GroupName="Status" AutoPostBack="True" Text="Out"></asp:RadioButton></td>
<td><asp:RadioButton id="optButton2" runat="server" GroupName="Status" AutoPostBack="True" Text="Meeting"></asp:RadioButton></td>
<td><asp:RadioButton id="optButton3" runat="server" GroupName="Status" AutoPostBack="True" Text="Do Not Disturb"></asp:RadioButton></td>
<td><asp:RadioButton id="optButton4" runat="server" GroupName="Status" AutoPostBack="True" Text="Gone for Day"></asp:RadioButton></td>
<td><asp:RadioButton id="optButton5" runat="server" GroupName="Status" AutoPostBack="True" Text="Other"></asp:RadioButton>
<asp:DropDownList id="cboBox" runat="server" Width="130px"></asp:DropDownList></td>
<td rowspan="2" align="center"><asp:Image id="Image1" runat="server" ImageUrl="Images/Logo.bmp"></asp:Image></td>
</tr>
<tr><td colspan="2"><asp:Label id="Label1" runat="server">Due Back</asp:Label>
<asp:DropDownList id="txtDueBack" runat="server" AutoPostBack="True" Width="100px"></asp:DropDownList></td>
<td colspan="3"><asp:Label id="Label2" runat="server">Comments</asp:Label>
<asp:TextBox id="txtComments" runat="server" AutoPostBack="True" Width="330px"></asp:TextBox></td>
<td><asp:Button id="btnUpdate" runat="server" Text="Update" Width="80px"></asp:Button></td></tr>
<tr><td colspan="7" align="center"><asp:Label id="lblWarn" runat="server" ForeColor="Red">Please enter a due back time</asp:Label></td></tr>
</table>
<asp:Label id="Label4" runat="server">Departments:</asp:Label>
<asp:Repeater id="Picker" runat="server" OnItemCommand="msPickerClick">
<ItemTemplate><asp:Button runat="server" CommandName='<%# Eval("thing2") %>' Text='<%# Eval("thing1") %>'></asp:Button></ItemTemplate>
</asp:Repeater>
<asp:Repeater id="DataGrid1" runat="server">
<HeaderTemplate><table class="board" width="100%" cellpadding="2" cellspacing="1" border="1"><tr>
<th><asp:ImageButton runat="server" AlternateText="Status" ImageUrl='<%# msGetSortImg("Status") %>' OnClick="msSort2"></asp:ImageButton><asp:Button runat="server" Text="Status" OnClick="msSort"></asp:Button></th>
<th><asp:ImageButton runat="server" AlternateText="Name" ImageUrl='<%# msGetSortImg("Name") %>' OnClick="msSort2"></asp:ImageButton><asp:Button runat="server" Text="Name" OnClick="msSort"></asp:Button></th>
<th><asp:ImageButton runat="server" AlternateText="Phone" ImageUrl='<%# msGetSortImg("Phone") %>' OnClick="msSort2"></asp:ImageButton><asp:Button runat="server" Text="Phone" OnClick="msSort"></asp:Button></th>
<th><asp:ImageButton runat="server" AlternateText="Location" ImageUrl='<%# msGetSortImg("Location") %>' OnClick="msSort2"></asp:ImageButton><asp:Button runat="server" Text="Location" OnClick="msSort"></asp:Button></th>
<th><asp:ImageButton runat="server" AlternateText="Due Back" ImageUrl='<%# msGetSortImg("Due Back") %>' OnClick="msSort2"></asp:ImageButton><asp:Button runat="server" Text="Due Back" OnClick="msSort"></asp:Button></th>
<th><asp:ImageButton runat="server" AlternateText="Comments" ImageUrl='<%# msGetSortImg("Comments") %>' OnClick="msSort2"></asp:ImageButton><asp:Button runat="server" Text="Comments" OnClick="msSort"></asp:Button></th>
<th><asp:ImageButton runat="server" AlternateText="Last Change By" ImageUrl='<%# msGetSortImg("Last Change By") %>' OnClick="msSort2"></asp:ImageButton><asp:Button runat="server" Text="Last Change By" OnClick="msSort"></asp:Button></th>
</tr></HeaderTemplate>
<ItemTemplate><tr><%# mfGetLocation(Convert.ToString(Eval("strLocation"))) %>
<td><asp:Button id="btnGridName" runat="server" CommandName='<%# Eval("strF2") %>' Text='<%# mfTrim(Eval("strName")) %>' OnClick="btnGridNameClick"></asp:Button></td>
<td><%# Server.HtmlEncode(mfTrim(Eval("strPhoneExt"))) %></td>
<td><%# Server.HtmlEncode(mfTrim(Eval("strPhone"))) %></td>
<td><asp:LinkButton runat="server" Text='<%# mfGetDueBack(Eval("strDueBack")) %>' OnClick="msDueBackGridClick"></asp:LinkButton></td>
<td><%# Server.HtmlEncode(mfTrim(Eval("strComments"))) %></td>
<td><%# Server.HtmlEncode(mfTrim(Eval("strLastChangeBy"))) %></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<table width="100%"><tr>
<td><asp:ImageButton id="ImageButton1" runat="server" ImageUrl="Images/Logo.bmp"></asp:ImageButton></td>
<td align="right"><asp:Label id="lblRego1" runat="server"></asp:Label><br><asp:Label id="lblRego2" runat="server"></asp:Label></td>
</tr></table>
</form>
</body>
</html>
