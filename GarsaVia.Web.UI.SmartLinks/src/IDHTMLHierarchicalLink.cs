/*
 * Hierarchical link that also exposes a read-write EnableNOSCRIPT flag.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web.UI;

	public interface IDHTMLHierarchicalLink : IHierarchicalLink
	{
		bool EnableNOSCRIPT
		{
			get;

			set;
		}		
	}
}
