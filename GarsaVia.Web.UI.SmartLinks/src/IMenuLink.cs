namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web.UI;

	/// <summary>
	/// Summary description for IMenuLink.
	/// </summary>
	public interface IMenuLink: IDHTMLHierarchicalLink
	{
		/// <summary>
		/// Gets or sets target elements (windows, items) overlapping capabilities.
		/// </summary>
		OverlappingMode OverlappingMode { get; set; }

		/// <summary>
		/// Gets or sets width data bound field.
		/// </summary>
		string WidthField { get; set; }

		/// <summary>
		/// Gets or sets height data bound fiels.
		/// </summary>
		string HeightField { get; set; }

		/// <summary>
		/// Gets or set data bound field name which value specifies which layout
		/// manager is to be used by the current branch node.
		/// </summary>
		string LayoutManagerField { get; set; }

		/// <summary>
		/// Gets or sets vertical alignment rules used when positioning popup menus.
		/// </summary>
		MenuLink.VAlign PopupVAlign { get; set; }

		/// <summary>
		/// Gets or sets horizontal alignment r.
		/// </summary>
		MenuLink.Align PopupAlign { get; set; }

		/// <summary>
		/// Gets or sets a name of data bound field which is to hold vertical
		/// alignment value.
		/// </summary>
		string PopupVAlignField { get; set; }

		/// <summary>
		/// Gets or sets a name of data bound field which is to hold alignment value.
		/// </summary>
		string PopupAlignField { get; set; }

		/// <summary>
		/// Gets or sets a name of clientside function which is to be used as
		/// popupshow handler.
		/// </summary>
		string OnShowPopup { get; set; }

		/// <summary>
		/// Gets or sets a name of clientside function which is to be used as
		/// popuphide handler.
		/// </summary>
		string OnHidePopup { get; set; }

		/// <summary>
		/// Gets or sets custom layout manager to be used.
		/// </summary>
		MenuLink.ILayoutManager LayoutManager { get; set; }
	}
}
