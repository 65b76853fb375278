namespace GarsaVia.Web.UI.SmartLinks
{
	using System;

	/// <summary>
	/// Enumerates selection state modes.
	/// </summary>
	public enum SelectionStateMode
	{
		/// <summary>
		/// Single.
		/// </summary>
		Single,

		/// <summary>
		/// The same as Single: the selected node only.
		/// </summary>
		Node = Single,

		/// <summary>
		/// Path.
		/// </summary>
		Path,

		/// <summary>
		/// TopLevel.
		/// </summary>
		TopLevel,

		/// <summary>
		/// None.
		/// </summary>
		None,
	}
}
