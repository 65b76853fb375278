namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Enumerates types of element popup methodics.
	/// </summary>
	public enum PopupPositioning
	{
		/// <summary>
		/// Undefined.
		/// </summary>
		Undefined,

		/// <summary>
		/// Absolute positioning rules are to be used.
		/// </summary>
		Absolute,

		/// <summary>
		/// Relative positioning rules are to be used.
		/// </summary>
		Relative
	}
}
