/*
 * Internal, so only this assembly can move a hierarchical link node under a new parent.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	interface IHierarchicalLinkNodeInternal
	{
		void SetParent(IHierarchicalLinkNode newParent);
	}
}
