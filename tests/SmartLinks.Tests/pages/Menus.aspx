<%@ Page AutoEventWireup="true" %>
<%@ Register TagPrefix="sl" Namespace="GarsaVia.Web.UI.SmartLinks" Assembly="GarsaVia.Web.UI.SmartLinks" %>
<script runat="server">
	// Four menus on the example's menu.xml, their scripts written where the ScriptPlaceHolder stands.
	void Page_Load(object sender, EventArgs e)
	{
		foreach (MenuLink menu in new MenuLink[] { Menu1, Menu2, Menu3, Menu4 })
		{
			menu.XmlDataSource = MapPath("menu.xml");
			menu.DataBind();
		}
	}

	void Menu_ServerClick(object sender, LinkEventArgs e)
	{
		Log.Text += "ServerClick " + ((Control)sender).ID + " " + e.Link.Target + ";";
	}

	void Menu_RequestProcessed(object sender, EventArgs e)
	{
		Log.Text += "RequestProcessed " + ((Control)sender).ID + ";";
	}
</script>
<html>
<head><sl:ScriptPlaceHolder runat="server" /></head>
<body>
	<form runat="server">
		<sl:MenuLink id="Menu1" runat="server" DataKeyField="id" TargetField="Target" OnServerClick="Menu_ServerClick" OnRequestProcessed="Menu_RequestProcessed">
			<LeafNodeNormal><div style="padding: 2px 8px; background: #eef"><%# Container.Eval("Text") %></div></LeafNodeNormal>
		</sl:MenuLink>
		<sl:MenuLink id="Menu2" runat="server" DataKeyField="id" TargetField="Target" OnServerClick="Menu_ServerClick">
			<LeafNodeNormal><div style="padding: 2px 8px; background: #eef"><%# Container.Eval("Text") %></div></LeafNodeNormal>
		</sl:MenuLink>
		<sl:MenuLink id="Menu3" runat="server" DataKeyField="id" TargetField="Target" OnServerClick="Menu_ServerClick">
			<LeafNodeNormal><div style="padding: 2px 8px; background: #eef"><%# Container.Eval("Text") %></div></LeafNodeNormal>
		</sl:MenuLink>
		<sl:MenuLink id="Menu4" runat="server" DataKeyField="id" TargetField="Target" OnServerClick="Menu_ServerClick">
			<LeafNodeNormal><div style="padding: 2px 8px; background: #eef"><%# Container.Eval("Text") %></div></LeafNodeNormal>
		</sl:MenuLink>
		<asp:Label id="Log" runat="server" />
	</form>
</body>
</html>
