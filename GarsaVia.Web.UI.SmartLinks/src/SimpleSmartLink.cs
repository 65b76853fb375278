/*
 * Event argument types for links: LinkEventArgs pairs a link with any extra argument object, and
 * LinkClickEventArgs carries one QueryParam; both use public, writable fields.
 */
using System;
using System.Web;
using System.Web.UI;

namespace GarsaVia.Web.UI.SmartLinks
{
	#region Link event args

	public class LinkEventArgs : EventArgs
	{
		public ISmartLink Link;
		public object Args;

		public LinkEventArgs(ISmartLink link, object args)
		{
			Link = link;
			Args = args;
		}
	}

	#endregion

	#region Link click event args	

	public class LinkClickEventArgs : EventArgs
	{
		public QueryParam QueryParam;

		public LinkClickEventArgs(QueryParam param)
		{
			this.QueryParam = param;
		}
	}

	#endregion
}
