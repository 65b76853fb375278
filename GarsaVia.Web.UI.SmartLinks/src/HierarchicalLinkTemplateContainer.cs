/*
 * Holds two small types for hierarchical links. One is a naming-container control, hidden from the
 * designer toolbox, that privately keeps the link it was built for. The other is read-only event
 * arguments pairing a link with a content control.
 */
using System;
using System.ComponentModel;
using System.Web.UI;

namespace GarsaVia.Web.UI.SmartLinks
{
	#region HierarchicalLinkTemplateContainer

	[ToolboxItem(false)] 
	public class HierarchicalLinkTemplateContainer : Control, INamingContainer
	{
		public HierarchicalLinkTemplateContainer(IHierarchicalLink link)
		{
			this.link = link;
		}

		private IHierarchicalLink link;
	}
	#endregion

	#region ContentLinkedEventArgs

	public class ContentLinkedEventArgs : EventArgs
	{
		public ContentLinkedEventArgs(ISmartLink link, Control contentControl)
		{
			this.link = link;
			this.contentControl = contentControl;
		}

		public ISmartLink Link
		{
			get
			{
				return link;
			}
		}

		public Control ContentControl
		{
			get
			{
				return contentControl;
			}
		}
		private ISmartLink link;
		private Control contentControl;
	}
	#endregion
}
