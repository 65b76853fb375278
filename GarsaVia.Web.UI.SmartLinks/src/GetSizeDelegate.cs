/*
 * Delegate returning a System.Drawing Size for a menu node type and kind.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Drawing;

	public delegate Size GetSizeDelegate(MenuLink.NodeType type, MenuLink.NodeKind kind);
}
