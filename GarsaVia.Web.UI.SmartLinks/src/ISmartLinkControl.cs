namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Web.UI;

	/// <summary>
	/// Full contract for a smart link server control. It covers templating, style sheets, cookies,
	/// content linking, security events and client-side events.
	/// </summary>
	public interface ISmartLinkControl: ISmartLink, IClientSideEvents, IClientSideObject
	{
		/// <summary>
		/// URL of the template control that is loaded to render this link.
		/// </summary>
		string TemplateUrl { get; set; }		

		/// <summary>
		/// Style sheet file linked to the page for this link.
		/// </summary>
		string CSSFile { get; set; }		

		/// <summary>
		/// Name of the content container the linked content control is loaded into.
		/// </summary>
		string ContentContainer { get; set; }		

		/// <summary>
		/// Event model this link uses on the client side.
		/// </summary>
		EventModel EventModel { get; set; }

		/// <summary>
		/// Container whose visibility this link follows.
		/// </summary>
		ISmartLinkContainer Visibility { get; set; }

		/// <summary>
		/// Cookie path used when this link keeps state in a cookie.
		/// </summary>
		string CookiePath { get; set; }

		/// <summary>
		/// Name of the cookie used when this link keeps state in a cookie.
		/// </summary>
		string CookieName { get; set; }

		/// <summary>
		/// Template control instance that renders this link.
		/// </summary>
		Control Template { get; set; }

		/// <summary>
		/// Callback that supplies the style sheet file URL, as an alternative to a fixed CSSFile
		/// value.
		/// </summary>
		GetStringDelegate GetCSSFile { get; set; }
		
		/// <summary>
		/// Gets or sets control origin.
		/// </summary>
		Control Origin { get; set; }
	
		/// <summary>
		/// Gets or sets container control instance.
		/// If null, compatibility is assumed.
		/// </summary>
		Control ContentContainerControl { get; set; }

		/// <summary>
		/// Gets or sets control behavior.
		/// </summary>
		LinkBehavior Behavior { get; set; }

		/// <summary>
		/// Gets or sets a value specifying whether server click requests serverside processing.
		/// </summary>
		bool PassThrough { get; set; }

		/// <summary>
		/// When set, rich DHTML elements are rendered using custom tags rather than
		/// bare HTML.
		/// </summary>
		bool EnableRichDHTML { get; set; }

		/// <summary>
		/// Adjusts relative Url (pointing to SmartLinks extensions) to Onlinestudio
		/// API ActiveX extension if needed.
		/// </summary>
		/// <param name="url"></param>
		/// <returns></returns>
		string ResolveBaseUrl(string url);

		/// <summary>
		/// Gets or sets content lining mode.
		/// </summary>
		ContentLinkingMode ContentLinkingMode { get; set; }

		/// <summary>
		/// Changes query string so the value specified by param is as it was before
		/// recent modifications.
		/// </summary>
		/// <param name="queryParams"></param>
		/// <param name="param"></param>
		void FalsifyParam(IQueryParameters queryParams, QueryParam param);

		/// <summary>
		/// Finds content container specified by name.
		/// </summary>
		/// <param name="name"></param>
		/// <returns></returns>
		Control FindContentContainer(string name);

		/// <summary>
		/// Loads content control specified by path.
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		Control LoadContentControl(string path);

		/// <summary>
		/// Fires when request has been processed.
		/// </summary>
		event EventHandler RequestProcessed;

		/// <summary>
		/// Fires when content control is about to be linked.
		/// </summary>
		event ContentLinkedHandler ContentLinked;

		/// <summary>
		/// Gets or sets a value specifying whether security-related processing is
		/// to be done.
		/// </summary>
		bool EnableSecurity { get; set; }

		/// <summary>
		/// Fires when control is checking for permissions.
		/// </summary>
		event LinkEventHandler CheckPermissions;

		/// <summary>
		/// Fires when permissions were denied to the user.
		/// </summary>
		event LinkEventHandler PermissionDenied;
	}
}
