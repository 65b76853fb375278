namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Contract for a template control. The template is set up from the link core it renders, and
	/// RegisterScriptPlaceHolder expects its placeholders to implement it.
	/// </summary>
	public interface ISmartLinkTemplate
	{
		/// <summary>
		/// Totally initializes template instance.
		/// </summary>
		/// <param name="core"></param>
		void Init(ISmartLinkCore core);
	}
}
