namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Defines link event handler.
	/// </summary>
	public delegate void LinkEventHandler(object sender, LinkEventArgs e);
}
