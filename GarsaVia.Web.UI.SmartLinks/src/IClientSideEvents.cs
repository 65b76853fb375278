/*
 * Four read-write strings, one per client event: click, right click, mouse over and mouse out;
 * wrappers forward each.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;

	public interface IClientSideEvents
	{
		string OnClick
		{
			get;

			set;
		}
		
		string OnRightClick
		{
			get;

			set;
		}

		string OnMouseOver
		{
			get;

			set;
		}
		
		string OnMouseOut
		{
			get;

			set;
		}
	}
}
