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
		/// Use content nested.
		/// </summary>
		Visibility
	}    
}
