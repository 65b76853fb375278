/*
 * Exposes a read-only string InstanceExpression; the wrapper returns its child's value.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	
	public interface IClientSideObject
	{		
		string InstanceExpression
		{
			get;
		}		
	}
}
