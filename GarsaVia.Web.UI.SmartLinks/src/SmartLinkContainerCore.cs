/*
 * Shared logic for container controls. It copies the parent's URI builder, keeps restricted
 * parameter names, a visibility scope and the active and default links, and walks the control
 * tree. Page load, control load and container load all lead to DoOnLoad, which runs once, and only
 * after the parent has a URI. It then notifies nested cores, so URIs are copied from the top down.
 * At pre-render the restricted parameters are cleaned from the URIs of other containers. At render
 * the default link fires if no link is active.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Collections.Specialized;
using System.Configuration;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml.Serialization;

namespace GarsaVia.Web.UI.SmartLinks
{
	public class SmartLinkContainerCore : CoreBase, ISmartLinkContainerCore
	{
		#region FalsifyQueryParam

		/// <summary>
		/// Radio removes every parameter with that name and then adds this one, so a=1 becomes a=2.
		/// Any other behavior toggles the exact pair: a=1 plus a=2 gives a=1&amp;a=2, and toggling
		/// a=2 again gives a=1. A link passed as the mode decides for itself. Children are visited
		/// even when this container has no URI.
		/// </summary>
		public static void FalsifyQueryParam(ISmartLinkContainer container, QueryParam param, object theway)
		{
			if (container.Uri != null)
			{
				if (theway is LinkBehavior)
				{
					LinkBehavior behavior = (LinkBehavior)theway;

					if (behavior == LinkBehavior.Radio)
					{
						container.Uri.QueryParams.Remove(param.Name);
						container.Uri.QueryParams.Add(param);
					}

					else if (container.Uri.QueryParams.IndexOf(param) == -1)
						container.Uri.QueryParams.Add(param);

					else
						container.Uri.QueryParams.Remove(param);
				}

				else if (theway is ISmartLinkControl)
				{
					ISmartLinkControl link = (ISmartLinkControl)theway;
					link.FalsifyParam(container.Uri.QueryParams, param);
				}
			}

			foreach (Control ctrl in container.Control.Controls)
				FalsifyQueryParam(ctrl, param, theway);
		}

		/// <summary>
		/// Controls that are not containers are skipped, but their children are still searched.
		/// </summary>
		public static void FalsifyQueryParam(Control control, QueryParam param, object theway)
		{
			ISmartLinkContainer container = control as ISmartLinkContainer;
			if (container != null)
			{
				FalsifyQueryParam(container, param, theway);
			}

			else
			{
				foreach (Control ctrl in control.Controls)
					FalsifyQueryParam(ctrl, param, theway);
			}
		}

		#endregion FalsifyQueryParam

		#region FalsifyParam

		public void FalsifyParam(QueryParam param, object theway)
		{
			FalsifyQueryParam(Control, param, theway);
		}

		#endregion FalsifyParam

		#region RestrictedParams

		/// <summary>
		/// Names that PrepareCleanUri removes from other containers' URIs at pre-render.
		/// </summary>
		StringCollection restrictedParams = new StringCollection();
		public IList RestrictedParams
		{
			get
			{
				return restrictedParams;
			}
		}

		#endregion RestrictedParams

		#region Scope

		private VisibilityScope scope = VisibilityScope.Inherited;
		public VisibilityScope Scope
		{
			get
			{
				return scope;
			}

			set
			{
				scope = value;
			}
		}

		#endregion

		#region RenderBounds

		/// <summary>
		/// Cached in static fields, so the result is shared across the AppDomain, and it is true
		/// only when SLFMode is "debug". When the setting is absent, slfMode stays null and the
		/// setting is read again on each access.
		/// </summary>
		public bool RenderBounds
		{
			get
			{
				if (slfMode == null)
				{
					try{slfMode = ConfigurationSettings.AppSettings["SLFMode"];}catch{}
					renderBounds = (slfMode == "debug");
				}

				return renderBounds;
			}
		}

		private static bool renderBounds = false;
		private static string slfMode = null;

		#endregion

		#region ContentContainer

		Control contentContainerControl = null;
		/// <summary>
		/// Looks up the ID in the naming container and caches the result. With no ID it asks the
		/// parent every time, without caching. Changing ContentContainer clears the cache.
		/// </summary>
		public Control ContentContainerControl
		{
			get
			{
				if (contentContainerControl == null)
				{
					if (ContentContainer == null)
					{
						return Container.ContentContainerControl;
					}

					contentContainerControl = Control.NamingContainer.FindControl(ContentContainer);
				}

				return contentContainerControl;
			}

			set
			{
				contentContainerControl = value;
			}
		}

		string contentContainer = null;
		public string ContentContainer
		{
			get
			{
				return contentContainer;
			}

			set
			{
				contentContainerControl = null;
				contentContainer = value;
			}
		}

		#endregion contentContainer

		#region LinkClick

		protected ISmartLinkContainer Element
		{
			get
			{
				return (ISmartLinkContainer)base.Element;
			}
		}

		/// <summary>
		/// Handlers are attached to the element itself, not kept by the core.
		/// </summary>
		public event LinkEventHandler LinkClick
		{
			add
			{
				Element.LinkClick += value;
			}

			remove
			{
				Element.LinkClick -= value;
			}
		}

		#endregion

		#region Visibility

		ISmartLinkContainer visibility = null;
		/// <summary>
		/// An explicit value wins. Inherited asks the parent, Global returns the root context, and
		/// any other scope returns the element itself.
		/// </summary>
		public ISmartLinkContainer Visibility
		{
			get
			{
				if (visibility != null)
					return visibility;

				else if (Scope == VisibilityScope.Inherited)
					return Container.Visibility;

				else if (Scope == VisibilityScope.Global)
					return RootContext;

				return Element;
			}

			set
			{
				visibility = value;
			}
		}

		#endregion

		#region ActiveLink

		private ISmartLink activeLink = null;
		public ISmartLink ActiveLink
		{
			get
			{ 
				return activeLink;
			}

			set
			{
				activeLink = value;
			}
		}

		#endregion

		#region DefaultLink

		private ISmartLink defaultLink = null;
		public ISmartLink DefaultLink
		{
			get
			{
				return defaultLink;
			}

			set
			{
				defaultLink = value;
			}
		}

		#endregion

		#region OnBubbleEvent

		/// <summary>
		/// Handles only links whose direct container is this element. It marks the active link and
		/// then returns whatever the element's FireBubbledEvent returns; any other source gives
		/// false.
		/// </summary>
		public bool OnBubbleEvent(object source, EventArgs e)
		{
			ISmartLinkControl link = source as ISmartLinkControl;
			if (link != null && link.Container == this.Element)
			{
				OnLinkClick(link, e);
				return this.FireBubbledEvent(link, e);
			}

			return false;
		}

		#endregion

		#region FireBubbledEvents

		public bool FireBubbledEvent(ISmartLinkControl link, EventArgs e)
		{
			return Element.FireBubbledEvent(link, e);
		}

		#endregion

		#region OnLinkClick

		/// <summary>
		/// Pass-through links never become the active link.
		/// </summary>
		protected virtual void OnLinkClick(ISmartLinkControl link, EventArgs e)
		{
			if (link.PassThrough == false)
				ActiveLink = (ISmartLink)link.Control;
		}

		#endregion

		#region OnPageLoad

		protected override void OnPageLoad(object sender, EventArgs e)
		{
			base.OnPageLoad (sender, e);
			DoOnLoad(e);
		}

		#endregion

		#region DoOnLoad

		private bool onLoadDone = false;
		/// <summary>
		/// Returning before the flag is set lets a later call run once the parent has a URI. The
		/// order is: copy the parent's URI, notify nested cores, then fire the default link if no
		/// link is active.
		/// </summary>
		protected virtual void DoOnLoad(EventArgs e)
		{
			if (this.Container == null || this.Container.Uri == null)
				return;

			if (onLoadDone)
				return;

			onLoadDone = true;

			if (uri == null)
				uri = new _UriBuilder(Container.Uri);

			InvokeOnContainerLoad(e);
			if (Element.ActiveLink == null && Element.DefaultLink != null)
				Element.DefaultLink.FireServerEvent(EventArgs.Empty);
		}

		#endregion

		#region OnContainerLoad

		public override void OnContainerLoad(EventArgs e)
		{
			this.DoOnLoad(e);
		}

		#endregion

		#region OnControlLoad

		/// <summary>
		/// The URI is copied even outside a naming container, but the load steps run only inside
		/// one.
		/// </summary>
		protected override void OnControlLoad(EventArgs e)
		{
			if (uri == null)
				uri = new _UriBuilder(Container.Uri);

			if (this.Control.NamingContainer != null)
				DoOnLoad(e);
		}

		private void InvokeOnContainerLoad(EventArgs e)
		{
			foreach (Control ctrl in Control.Controls)
				InvokeOnContainerLoad(ctrl, e);
		}

		/// <summary>
		/// Descent stops at the first control on each branch that has a core. Deeper controls are
		/// reached only through that core's own OnContainerLoad.
		/// </summary>
		private void InvokeOnContainerLoad(Control ctrl, EventArgs e)
		{
			IControl icontrol = ctrl as IControl;
			if (icontrol != null)
				((ICore)icontrol.Core).OnContainerLoad(e);
			else
			{
				foreach (Control childCtrl in ctrl.Controls)
					InvokeOnContainerLoad(childCtrl, e);
			}
		}

		public void OnChildControlLoaded(Control ctrl, bool fireOnContainerLoad)
		{
			if (fireOnContainerLoad)
				InvokeOnContainerLoad(ctrl, EventArgs.Empty);
		}

		#endregion

		#region PrepareCleanUri

		/// <summary>
		/// Each restricted name becomes a parameter with a null value, passed to the parent with
		/// this container excluded. Parents, their other children and the branches above clean it,
		/// while this container's own subtree keeps it.
		/// </summary>
		protected virtual void PrepareCleanUri()
		{
			if (RestrictedParams != null)
			{
				foreach (string restParam in RestrictedParams)
					Container.CleanUriRecursively(this, new QueryParam(restParam, null), false);
			}
		}

		#endregion

		#region OnControlPreRender

		protected override void OnControlPreRender(EventArgs e)
		{
			base.OnControlPreRender(e);
			PrepareCleanUri();
		}

		#endregion OnControlPreRender

		#region OnControlRender

		/// <summary>
		/// A second chance to fire the default link when load ended with no active link.
		/// </summary>
		protected override void OnControlRender(HtmlTextWriter writer)
		{
			if (Element.ActiveLink == null && Element.DefaultLink != null)
				Element.DefaultLink.FireServerEvent(EventArgs.Empty);

			base.OnControlRender(writer);
		}

		#endregion

		#region Uri

		/// <summary>
		/// Null until a load step copies the parent's URI.
		/// </summary>
		private _UriBuilder uri = null;

		public _UriBuilder Uri
		{
			get
			{
				return uri;
			}
		}

		#endregion

		#region QueryID

		string queryID = null;
		
		/// <summary>
		/// Falls back to the control's UniqueID when no ID has been set.
		/// </summary>
		public virtual string QueryID
		{
			get
			{
				if (queryID == null)
					return Control.UniqueID;

				return queryID;
			}

			set
			{
				queryID = value;
			}
		}

		#endregion QueryID

		#region CleanUri

		public virtual void CleanUri(QueryParam param, bool replace)
		{
			_UriBuilder.CleanUri(Uri, param, replace);
		}

		#endregion

		#region CleanUriRecursively

		/// <summary>
		/// Cleans this URI and the children except the excluded branch, then climbs to the parent
		/// with this as the excluded branch, until the root ends the walk.
		/// </summary>
		public virtual void CleanUriRecursively(ISmartLinkContainer exclude, QueryParam param, bool replace)
		{
			CleanUri(param, replace);
			CleanChildUriRecursively(exclude, param, replace);
			Container.CleanUriRecursively(this, param, replace);
		}

		#endregion

		#region CleanChildUriRecursively

		public virtual void CleanChildUriRecursively(ISmartLinkContainer exclude, QueryParam param, bool replace)
		{
			CleanChildUri(Control, exclude, param, replace);
		}

		/// <summary>
		/// Each child container cleans its own URI and then its children through its own methods,
		/// while other controls are looked through. The same exclude is passed down at every depth.
		/// </summary>
		public static void CleanChildUri(Control from, ISmartLinkContainer exclude, QueryParam param, bool replace)
		{
			foreach (Control control in from.Controls)
			{
				if (exclude == null || control != exclude.Control)
				{
					ISmartLinkContainer container = control as ISmartLinkContainer;

					if (container != null)
					{
						container.CleanUri(param, replace);
						container.CleanChildUriRecursively(exclude, param, replace);
					}
					else
						CleanChildUri(control, exclude, param, replace);
				}
			}
		}

		#endregion CleanChildUriRecursively

		#region Constructor

		public SmartLinkContainerCore(
			HttpContext httpContext,
			Control control,
			ISmartLinkContainer element) :
			base(httpContext, control, element)
		{
		}

		#endregion
	}
}
