namespace GarsaVia.Web.UI.SmartLinks
{
	using System;

    /// <summary>
    /// Provides options that control how SmartLink controls link content.
    /// </summary>    
	[Serializable]
	public enum ContentLinkingMode
	{
		/// <summary>
		/// Default content linking mode.
		/// </summary>		
		Default,

		/// <summary>
		/// The same as Default: the content replaces the container's content.
		/// </summary>
		Asynchronous = Default,

		/// <summary>
		/// Use content nested.
		/// </summary>
		Visibility
	}    
}
