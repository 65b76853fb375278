/*
 * Delegate returning an IHierarchicalLinkNode for a given parent node.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	public delegate IHierarchicalLinkNode CreateHierarchicalLinkNodeDelegate(IHierarchicalLinkNode parent);
}
