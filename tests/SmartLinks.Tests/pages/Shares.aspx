<%@ Page AutoEventWireup="true" %>
<%@ Register TagPrefix="sl" Namespace="GarsaVia.Web.UI.SmartLinks" Assembly="GarsaVia.Web.UI.SmartLinks" %>
<script runat="server">
	// A menu on shares.xml whose template spans lines.
	void Page_Load(object sender, EventArgs e)
	{
		Menu.XmlDataSource = MapPath("shares.xml");
		Menu.DataBind();
	}
</script>
<html>
<body>
	<form runat="server">
		<sl:MenuLink id="Menu" runat="server" DataKeyField="id" TargetField="Target">
			<LeafNodeNormal><div>
				<%# Container.Eval("Text") %></div></LeafNodeNormal>
		</sl:MenuLink>
	</form>
</body>
</html>
