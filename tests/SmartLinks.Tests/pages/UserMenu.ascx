<%@ Control Inherits="GarsaVia.Web.UI.SmartLinks.UserMenuLink" %>
<%@ Register TagPrefix="sl" Namespace="GarsaVia.Web.UI.SmartLinks" Assembly="GarsaVia.Web.UI.SmartLinks" %>
<sl:MenuLink id="Menu" runat="server" DataKeyField="id" TargetField="Target">
	<LeafNodeNormal><div style="padding: 2px 8px; background: #eef"><%# Container.Eval("Text") %></div></LeafNodeNormal>
</sl:MenuLink>
