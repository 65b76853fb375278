namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Selects how the inner control raises events; the choice is passed through unchanged.
	/// </summary>
	public enum EventModel
	{
		Standard,

		Alternative
	}
}
