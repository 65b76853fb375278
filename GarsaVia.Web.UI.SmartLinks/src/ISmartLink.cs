namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Web.UI;

	/// <summary>
	/// Base contract for every smart link. It carries URLs, a target, content linking and server
	/// click handling.
	/// </summary>
	public interface ISmartLink: IElement
	{
		/// <summary>
		/// Context that owns this link. Its query string parameter holds the path to the active
		/// link.
		/// </summary>
		ISmartLinkContext SmartLinkContext { get; }

		/// <summary>
		/// Gets or sets BaseUrl.
		/// </summary>
		string BaseUrl { get; set; }
		
		/// <summary>
		/// Gets or sets StaticUrl.
		/// </summary>
		string StaticUrl { get; set; }

		/// <summary>
		/// Gets or sets Target.
		/// </summary>
		string Target { get; set; }

		/// <summary>
		/// Gets or sets ContentControlUrl.
		/// </summary>
		string ContentControlUrl { get; set; }

		/// <summary>
		/// Gets or sets a value specifying whether post back is to be generated when clicked.
		/// </summary>
		bool EnablePostBack { get; set; }

		/// <summary>
		/// Gets a value specifying whether link is connected to a content control.
		/// </summary>
		bool IsContentLinked { get; }

		/// <summary>
		/// Gets or sets a content control instance.
		/// </summary>
		Control ContentControl { get; set; }

		/// <summary>
		/// Simulates click ({evt}:[this, {event args}]).
		/// </summary>
		/// <param name="e"></param>
		void SimulateClick(EventArgs e);

		/// <summary>
		/// Fires server click event.
		/// </summary>
		/// <returns></returns>
		bool FireServerEvent(EventArgs e);

		/// <summary>
		/// Fires when link has been clicked and post didi back has been generated.
		/// The returned value specifies whether the click is to be processed.
		/// </summary>
		event LinkEventHandler ServerClick;
	}
}
