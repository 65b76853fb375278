/*
 * Delegate mapping a hierarchical link node to a string.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	public delegate string GetNodeImageDelegate(IHierarchicalLinkNode node);
}
