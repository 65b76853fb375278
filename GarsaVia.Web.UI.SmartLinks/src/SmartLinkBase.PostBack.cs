using System.Collections.Specialized;

namespace GarsaVia.Web.UI.SmartLinks
{
	public abstract partial class SmartLinkBase
	{
		/// <summary>
		/// Loads the posted value of the control; the base has none.
		/// </summary>
		protected virtual bool OnLoadPostData(string postDataKey, NameValueCollection postCollection)
		{
			return false;
		}

		protected virtual void OnRaisePostDataChangedEvent()
		{
		}

		protected virtual void OnRaisePostBackEvent(string eventArgument)
		{
		}
	}
}
