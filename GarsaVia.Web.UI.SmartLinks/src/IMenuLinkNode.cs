namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web.UI;

	/// <summary>
	/// Summary description for IMenuLinkNode.
	/// </summary>
	public interface IMenuLinkNode: IHierarchicalLinkNode
	{
		/// <summary>
		/// Gets or sets custom layout manager to be used.
		/// </summary>
		MenuLink.ILayoutManager LayoutManager { get; set; }

		/// <summary>
		/// Gets or sets the node width.
		/// </summary>
		int Width { get; set; }

		/// <summary>
		/// Gets or sets the node height.
		/// </summary>
		int Height { get; set; }

		/// <summary>
		/// Gets or sets, for branch nodes, a popup layout vertical alignment.
		/// </summary>
		MenuLink.VAlign PopupVAlign { get; set; }

		/// <summary>
		/// Gets or sets, for branch nodes, a popup layout alignment.
		/// </summary>
		MenuLink.Align PopupAlign { get; set; }
	}
}
