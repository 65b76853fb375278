namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// The core of a menu link.
	/// </summary>
	public interface IMenuLinkCore : IDHTMLHierarchicalLinkCore, IMenuLink
	{
	}
}
