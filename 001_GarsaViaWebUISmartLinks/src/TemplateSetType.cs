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
		/// Passive.
		/// </summary>
		Passive,
	}
}
