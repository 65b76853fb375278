namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Web;

	/// <summary>
	/// Defines interface for SmartLinks context ( container of related set of ILinks ).
	/// SmartLinks context is a query string parameter of the page having the same name as the performer ( simulated click ).
	/// It consists of query string parameters specifying ISmartLinkControl QueryID of the active link as follows:
	/// SmartLinksId=con_1_2_3,lnk_4_1_2,con_5&...
	/// - con represents SmartLinkContainer
	/// - lnk represents SmartLink ( link )
	/// With this scheme, every SmartLinkContainer has default link defined.
	/// </summary>
	public interface ISmartLinkContext
	{
		/// <summary>
		/// Gets an Uri object holding the current request Uri. 
		/// Uri passed to SmartLinksContext constructor and QueryParameterName
		/// override should be treaten different from this property.
		/// </summary>
		_UriBuilder Uri { get; }

		/// <summary>
		/// Gets URL of smart links extensions directory.
		/// </summary>
		string SmartLinksFolder { get; }

		/// <summary>
		/// Gets script loader Url.
		/// </summary>
		string ScriptLoaderUrl { get; }

		/// <summary>
		/// Checks whether file specified by Url is available
		/// </summary>
		/// <param name="name"></param>
		void CheckFile(string name);

		/// <summary>
		/// Stores script in the clientside buffer specifying it's key ( IDIS ).
		/// </summary>
		/// <param name="key"></param>
		/// <param name="code"></param>
		void RegisterScriptBlock(string key, string code);

		/// <summary>
		/// Stores script in the clientside buffer specifying callback to generate it ( IDIS ).
		/// </summary>
		/// <param name="key"></param>
		/// <param name="code"></param>
		void RegisterScriptBlock(string key, GetStringDelegate code);

		/// <summary>
		/// Gets current HttpContext instance.
		/// </summary>
		HttpContext HttpContext { get; }
	}
}
