<%@ Page AutoEventWireup="true" %>
<%@ Register TagPrefix="sl" Namespace="GarsaVia.Web.UI.SmartLinks" Assembly="GarsaVia.Web.UI.SmartLinks" %>
<script runat="server">
	void Page_Load(object sender, EventArgs e)
	{
		Menu.XmlDataSource = MapPath("menu.xml");
		Menu.DataBind();
	}

	void Menu_ServerClick(object sender, GarsaVia.Web.UI.SmartLinks.LinkEventArgs e)
	{
		Clicked.Text = e.Link.Target;
	}
</script>
<html>
<head>
	<title>SmartLinks example</title>
	<style>
		.top { padding: 4px 12px; font: 14px sans-serif; background: #dde; }
		.topa { padding: 4px 12px; font: 14px sans-serif; background: #88c; color: #fff; }
		.item { padding: 3px 8px; font: 13px sans-serif; background: #f4f4f8; border: 1px solid #ccd; }
		.itema { padding: 3px 8px; font: 13px sans-serif; background: #88c; color: #fff; border: 1px solid #ccd; }
	</style>
</head>
<body>
	<form id="Form1" runat="server">
		<sl:MenuLink id="Menu" runat="server" DataKeyField="id" TargetField="Target" OnServerClick="Menu_ServerClick">
			<TopLevelLeafNodeNormal><div class="top"><%# Container.Eval("Text") %></div></TopLevelLeafNodeNormal>
			<TopLevelLeafNodeActive><div class="topa"><%# Container.Eval("Text") %></div></TopLevelLeafNodeActive>
			<LeafNodeNormal><div class="item"><%# Container.Eval("Text") %></div></LeafNodeNormal>
			<LeafNodeActive><div class="itema"><%# Container.Eval("Text") %></div></LeafNodeActive>
			<BranchNodeNormal><div class="item"><%# Container.Eval("Text") %> &raquo;</div></BranchNodeNormal>
			<BranchNodeActive><div class="itema"><%# Container.Eval("Text") %> &raquo;</div></BranchNodeActive>
		</sl:MenuLink>
		<p>Clicked: <asp:Label id="Clicked" runat="server" /></p>
	</form>
</body>
</html>
