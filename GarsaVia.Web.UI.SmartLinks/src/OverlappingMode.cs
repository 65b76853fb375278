namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Enumerates HTML block elements overlaping modes. This is important only
	/// when using DHTML in quirks mode.
	/// </summary>
	public enum OverlappingMode
	{
		/// <summary>
		/// Block elements (ie, Popup menues) are overlaped independantly of any windowed type ones.
		/// </summary>
		Default,

		/// <summary>
		/// Block elements (ie, Popup menues) are overlaped depending onto the position of the f all windowed
		/// elements of the same level - native windowed elements of page tree and generated windowed elements.
		/// If generated popup menu overlaps any of these, it is iframed.
		/// </summary>
		Windowed
	}
}
