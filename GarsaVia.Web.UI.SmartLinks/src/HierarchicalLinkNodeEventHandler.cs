/*
 * Event handler signature carrying HierarchicalLinkNodeEventArgs, used by the NodeCreated and
 * NodeDataBound events.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	public delegate void HierarchicalLinkNodeEventHandler(object sender, HierarchicalLinkNodeEventArgs e);		
}
