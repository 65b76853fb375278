/*
 * Abstract core for DHTML hierarchical links that adds an EnableNOSCRIPT flag on top of
 * HierarchicalLinkCore. The flag is false until set, and the constructor passes every argument
 * unchanged to the base.
 */
using System.Web;
using System.Web.UI;

namespace GarsaVia.Web.UI.SmartLinks
{
	#region Base class

	public abstract class DHTMLHierarchicalLinkCore : HierarchicalLinkCore, IDHTMLHierarchicalLinkCore
	{
		private bool enableNOSCRIPT = false;

		public DHTMLHierarchicalLinkCore(HttpContext httpContext, Control control, IDHTMLHierarchicalLink link, CreateHierarchicalLinkNodeDelegate nodeFactory) : base(httpContext, control, link, nodeFactory)
		{
		}

		public bool EnableNOSCRIPT
		{
			get
			{
				return enableNOSCRIPT;
			}
			set
			{
				enableNOSCRIPT = value;
			}
		}
	}

	#endregion
}
