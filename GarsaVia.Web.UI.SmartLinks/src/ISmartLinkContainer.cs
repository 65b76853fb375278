namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Web.UI;
	using System.Collections;

	/// <summary>
	/// Contract for a container of smart links. The container keeps its state in the query string
	/// and holds one active link and one default link.
	/// </summary>
	public interface ISmartLinkContainer: IElement
	{
		/// <summary>
		/// Visibility propagation ( if not null )
		/// - Global visibility makes all child controls visible ignoring the superior one ( and is the root of all visibilities ).
		/// - Inherited visibility passes superior visibilty to child tree.
		/// - Local visibility restores default visibility ( and is the root of scoped visibilities ).
		/// - Custom visibility falls back to default visibilty. ( Is assigned by user ( for internal use ) ).
		/// </summary>
		ISmartLinkContainer Visibility { get; set; }

		/// <summary>
		/// Excludes parameter from the current Url reverting to the previous state.
		/// </summary>
		/// <param name="param"></param>
		/// <param name="theway"></param>
		void FalsifyParam(QueryParam param, object theway);

		/// <summary>
		/// Gets Uri builder.
		/// </summary>
		_UriBuilder Uri { get; }

		/// <summary>
		/// Sets query parameter to it's default value on the current level.
		/// </summary>
		/// <param name="param"></param>
		/// <param name="replace"></param>
		void CleanUri(QueryParam param, bool replace);

		/// <summary>
		/// Sets query parameter to it's default value on the current and the child ( including active ) tree.
		/// </summary>
		/// <param name="exclude"></param>
		/// <param name="param"></param>
		/// <param name="replace"></param>
		void CleanUriRecursively(ISmartLinkContainer exclude, QueryParam param, bool replace);

		/// <summary>
		/// Sets query parameter to it's default value on the child ( including active ) tree.
		/// </summary>
		/// <param name="exclude"></param>
		/// <param name="param"></param>
		/// <param name="replace"></param>
		void CleanChildUriRecursively(ISmartLinkContainer exclude, QueryParam param, bool replace);

		/// <summary>
		/// The link that is currently selected in this container. The context scheme says every
		/// container has a default link.
		/// </summary>
		ISmartLink ActiveLink { get; }

		/// <summary>
		/// Gets or sets default link.
		/// </summary>
		ISmartLink DefaultLink { get; set; }

		/// <summary>
		/// Gets or sets container control instance. If null, compatibility mode should be assumed.
		/// </summary>
		Control ContentContainerControl { get; set; }

		/// <summary>
		/// Gets or sets container name.
		/// </summary>
		string ContentContainer { get; set; }

		/// <summary>
		/// Fires LinkClick event. Returns a value indicating whether processing
		/// is to be continued.
		/// </summary>
		/// <param name="link"></param>
		/// <param name="e"></param>
		/// <returns></returns>
		bool FireBubbledEvent(ISmartLinkControl link, EventArgs e);

		/// <summary>
		/// Fires when Smart Link has been clicked. False value should be returned if
		/// further processing is not allowed.
		/// </summary>
		event LinkEventHandler LinkClick;

		/// <summary>
		/// Sets how far this container's visibility reaches. See VisibilityScope for the Global,
		/// Inherited, Local and Custom rules.
		/// </summary>
		VisibilityScope Scope { get; set; }

		/// <summary>
		/// Gets restricted parameters collection.
		/// </summary>
		IList RestrictedParams { get; }

		/// <summary>
		/// Called when child control has been loaded. If fireOnContainerLoad is set, it is Load()
		/// sunstitution.
		/// </summary>
		/// <param name="ctrl"></param>
		/// <param name="fireOnContainerLoad"></param>
		void OnChildControlLoaded(Control ctrl, bool fireOnContainerLoad);
	}
}
