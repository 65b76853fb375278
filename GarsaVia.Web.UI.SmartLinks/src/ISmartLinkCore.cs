namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web.UI;

	/// <summary>
	/// Summary description for ISmartLinkCore.
	/// </summary>
	public interface ISmartLinkCore: ICore, ISmartLinkControl
	{
		#region internal interface

		/// <summary>
		/// Gets a value indicating whether control instance has been data bound.
		/// </summary>
		bool IsDataBound { get; }

		/// <summary>
		/// Saves the state of the control.
		/// </summary>
		/// <param name="savedState"></param>
		/// <returns></returns>
		object SaveViewState(object savedState);

		/// <summary>
		/// Loads the state of the control.
		/// </summary>
		/// <param name="savedState"></param>
		/// <returns></returns>
		object LoadViewState(object savedState);

		/// <summary>
		/// Gets client side object instance.
		/// </summary>
		ClientSideObjectImpl ClientSideObject { get; }

		/// <summary>
		/// Returns an HRef attribute value with the specified attribute added
		/// on the end.
		/// </summary>
		/// <param name="attribute"></param>
		/// <returns></returns>
		string ConstructAttributedHRef(string attribute);

		/// <summary>
		/// Same as the one-argument overload, but builds the HRef from the given base URL instead
		/// of the link's own.
		/// </summary>
		string ConstructAttributedHRef(string attribute, string baseUrl);

		/// <summary>
		/// Gets unique query parameter name from SmartLinks context associated with this link instance.
		/// </summary>
		string QueryParamName { get; }

		/// <summary>
		/// Gets SmartLinks context query parameter value for this link.
		/// </summary>
		string UriParamValue { get; }

		/// <summary>
		/// Prepares server controls.
		/// </summary>
		void OnCreateChildControls();
		#endregion
	}
}
