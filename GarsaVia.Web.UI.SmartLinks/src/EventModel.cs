namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Selects how the inner control raises events; the choice is passed through unchanged.
	/// </summary>
	public enum EventModel
	{
		Standard,

		// Postback events: the names the controls use for the standard model.
		Server = Standard,

		ServerSide = Standard,

		Alternative
	}
}
