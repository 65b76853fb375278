namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	///		Summary description for LinkBehavior.
	/// </summary>
	public enum LinkBehavior
	{
		/// <summary>
		/// Plain link behavior.
		/// </summary>
		Default,
		/// <summary>
		/// Radio-style behavior, where selections are exclusive.
		/// </summary>
		Radio,
		/// <summary>
		/// Check-style behavior, where the link toggles on and off.
		/// </summary>
		Check,
	}
}
