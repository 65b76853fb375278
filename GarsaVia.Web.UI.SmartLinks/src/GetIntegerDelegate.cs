/*
 * Delegate returning an integer for a menu node, its type and kind.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	public delegate int GetIntegerDelegate(IMenuLinkNode node, MenuLink.NodeType type, MenuLink.NodeKind kind);
}
