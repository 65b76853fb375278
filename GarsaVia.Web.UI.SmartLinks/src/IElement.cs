namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;

    /// <summary>
    /// Defines underlying ASP.Net server control model 
    /// that can be attached to SmartLink core.
    /// </summary>    
	public interface IElement
	{		
		/// <summary>
		/// Returns ASP.Net server control which gives core to SmartLink.
		/// </summary>
		/// <value>
		/// Underlying ASP.Net server control. 
		/// </value>		
		Control Control
		{
			// The wrapper returns itself here, so the page sees the declared control and not the
			// inner one.
			get;
		}		

		/// <summary>
		/// Gets or sets query param ID that is submitted to current page
		/// either by means of query string or from within ASP.Net form.		
		/// </summary>
		/// <value>
		/// The query id.
		/// </value>
		string QueryID
		{
			// The wrapper forwards this value to the inner control, so both always agree.
			get;

			set;
		}	

		/// <summary>
		/// Returns SmartLink container control that provides resources to SmartLink.
		/// </summary>
		/// <value>
		/// SmartLink container. 
		/// </value>		
		ISmartLinkContainer Container
		{
			// Read-only. The wrapper exposes the inner control's container.
			get;
		}	
	}
}
