namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Enumerates node template set types.
	/// </summary>
	public enum TemplateSetType
	{
		/// <summary>
		/// Active.
		/// </summary>
		Active,

		/// <summary>
		/// The same as Active: nodes get their link.
		/// </summary>
		Link = Active,

		/// <summary>
		/// Passive.
		/// </summary>
		Passive,
	}
}
