namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.IO;
	using System.Web.UI;

	/// <summary>
	/// Defines interface for root smart links context.
	/// </summary>
	public interface IRootContext : ISmartLinkContext, ISmartLinkContainer
	{
		/// <summary>
		/// Registers special page placeholder. The passed control is to implement ISmartLinkTemplate
		/// interface. The placeholder is initialized after the ILayout template. If there are more
		/// than 1 placeholders, they are initialized in the same order they were registered.
		/// </summary>
		/// <param name="ctrl"></param>
		void RegisterScriptPlaceHolder(Control ctrl);

		/// <summary>
		/// Renders a custom text.
		/// </summary>
		/// <param name="text"></param>
		/// <param name="writer"></param>
		int RenderString(string text, HtmlTextWriter writer);

		/// <summary>
		/// Links external cascaded stylesheet file to the page.
		/// </summary>
		/// <param name="src"></param>
		/// <param name="writer"></param>
		void LinkCssFile(string src, HtmlTextWriter writer);

		/// <summary>
		/// Gets an Uri object holding the current request Uri. 
		/// Uri passed to SmartLinksContext constructor and QueryParameterName
		/// override should be treaten different from this property.
		/// </summary>
		_UriBuilder Uri { get; }

		/// <summary>
		/// Gets an Uri object holding actual request for the current page. The current page
		/// could be different from the request processed.
		/// </summary>
		_UriBuilder RequestUri { get; }

		/// <summary>
		/// Provides scripting routines needed for the current smart links context to a TextWriter.
		/// </summary>
		/// <param name="writer"></param>
		void RenderScriptBlocks(TextWriter writer);

		/// <summary>
		/// Provides scripting routines needed for the current smart links context to a user buffer.
		/// </summary>
		void RenderScriptBlocks();

		/// <summary>
		/// Gets absolute Uri representing level root.
		/// </summary>
		Uri RelativeUrlBase { get; }
	}
}
