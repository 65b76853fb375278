namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// The core of a DHTML hierarchical link.
	/// </summary>
	public interface IDHTMLHierarchicalLinkCore : IHierarchicalLinkCore, IDHTMLHierarchicalLink
	{
	}
}
