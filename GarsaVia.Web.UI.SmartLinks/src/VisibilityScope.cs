namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Summary description for VisibilityScope.
	/// </summary>
	public enum VisibilityScope
	{
		/// <summary>
		/// Controls located on the whole page have the same visbility, specified for the outermost container.
		/// </summary>
		Global,

		/// <summary>
		/// The container's action leads to hiding the inferiorly located active link instances ( no recursion ).
		/// </summary>
		Inherited,

		/// <summary>
		/// The first level external control visibility is reverted to it's default ( no recursion ).
		/// </summary>
		Local,

		/// <summary>
		/// Custom scope to be served by the user ( no recursion ).
		/// </summary>
		Custom
	}
}
