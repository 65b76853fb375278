/*
 * Holds a menu link for template binding by handing it to the hierarchical link container base,
 * and is hidden from the designer toolbox.
 */
using System.Web.UI;

namespace GarsaVia.Web.UI.SmartLinks
{
	[System.ComponentModel.ToolboxItem(false)]
	public class MenuLinkTemplateContainer : HierarchicalLinkTemplateContainer
	{
		public MenuLinkTemplateContainer(IMenuLink menuLink) : base(menuLink) {}
	}
}
