<%@ Page AutoEventWireup="true" EnableSessionState="false" %>
<%@ Register TagPrefix="sl" Namespace="GarsaVia.Web.UI.SmartLinks" Assembly="GarsaVia.Web.UI.SmartLinks" %>
<script runat="server">
	// A page without session state whose menu links its items relative to a data-bound root.
	void Page_Load(object sender, EventArgs e)
	{
		Menu.XmlDataSource = MapPath("shares.xml");
		Menu.DataBind();
	}
</script>
<html>
<body>
	<form runat="server">
		<sl:MenuLink id="Menu" runat="server" DataKeyField="id" TargetField="Target" DataBoundUrlRootField="Root" BaseUrlField="Base">
			<LeafNodeNormal><div><%# Container.Eval("Text") %></div></LeafNodeNormal>
		</sl:MenuLink>
	</form>
</body>
</html>
