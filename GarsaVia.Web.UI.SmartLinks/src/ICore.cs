namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Web.SessionState;

    /// <summary>
    /// Abstraction for SmartLink core, a crucial part of each SmartLink control.
    /// </summary>    
	public interface ICore
	{
		/// <summary>
		/// Called whenever underlying SmartLink is about to render.
		/// </summary>
		/// <param name="writer">
		/// Output stream where HTML markup is to be rendered.
		/// </param>
		void OnControlRender(HtmlTextWriter writer);

		/// <summary>
		/// Called immediately after content container has reloaded its content.
		/// </summary>
		/// <param name="e">
		/// <see cref="EventArgs"/> for event data.
		/// </param>
		void OnContainerLoad(EventArgs e);
	}
}
