<%@ Page AutoEventWireup="true" %>
<%@ Register TagPrefix="uc" TagName="UserMenu" Src="UserMenu.ascx" %>
<script runat="server">
	// A user control that inherits UserMenuLink, on the example's menu.xml.
	void Page_Load(object sender, EventArgs e)
	{
		foreach (GarsaVia.Web.UI.SmartLinks.UserMenuLink menu in new GarsaVia.Web.UI.SmartLinks.UserMenuLink[] { Linked, Posted })
		{
			menu.XmlDataSource = MapPath("menu.xml");
			menu.DataBind();
		}
	}

	void Wrapped_ServerClick(object sender, GarsaVia.Web.UI.SmartLinks.LinkEventArgs e)
	{
		Clicked.Text = e.Link.Target;
	}
</script>
<html>
<body>
	<form runat="server">
		<uc:UserMenu id="Linked" runat="server" OnServerClick="Wrapped_ServerClick" />
		<uc:UserMenu id="Posted" runat="server" OnServerClick="Wrapped_ServerClick" EventModel="Server" EnablePostBack="true" />
		<asp:Label id="Clicked" runat="server" />
	</form>
</body>
</html>
