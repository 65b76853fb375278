/*
 * Implementers receive a control together with the ISmartLink involved through OnContentLinked.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Web.SessionState;
	
	public interface IContentControl
	{
		void OnContentLinked(Control control, ISmartLink link);
	}
}
