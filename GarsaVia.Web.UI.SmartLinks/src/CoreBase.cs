/*
 * Base for a server-side core attached to a control. The constructor gets the page's root context,
 * registers a script block under the concrete type's full name, hooks the control's Init, Load and
 * PreRender events, and tries license validation. On Init it also hooks the naming container's
 * Load and resolves the nearest ISmartLinkContainer ancestor. Subclasses override the protected
 * virtual hooks, and rendering reaches them through the explicit ICore.OnControlRender.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;

namespace GarsaVia.Web.UI.SmartLinks
{
	public abstract class CoreBase : ICore
	{
		private HttpContext httpContext;
		private Control control;
		private License license = null;
		private IElement element;
		private ISmartLinkContainer container = null;
		private IRootContext rootContext;

		public CoreBase(HttpContext httpContext, Control control, IElement element)
		{
			this.httpContext = httpContext;
			this.control = control;
			this.element = element;

			// The result is cast and used on the next line, so a root context that is not an
			// ISmartLinkContext makes the constructor throw.
			this.rootContext = global::GarsaVia.Web.UI.SmartLinks.RootContext.GetContext(this.httpContext, this.control.Page);			
			((ISmartLinkContext)rootContext).RegisterScriptBlock(this.GetType().FullName, "");

			Control.Init += new EventHandler(OnControlInit);
			Control.Load += new EventHandler(OnControlLoad);
			Control.PreRender += new EventHandler(OnControlPreRender);

			// Any validation exception is swallowed, which leaves license null.
			try
			{
				license = LicenseManager.Validate(this.GetType(), this);
			}
			catch
			{
			}
		}

		protected virtual void OnPageLoad(object sender, EventArgs e)
		{
		}

		public virtual void OnContainerLoad(EventArgs e)
		{
		}


		private void OnControlInit(object sender, EventArgs e)
		{
			// This runs during the control's Init, so OnPageLoad fires later, when the naming
			// container loads.
			Control.NamingContainer.Load += new EventHandler(OnPageLoad);
			OnControlInit(e);
		}

		protected virtual void OnControlLoad(object sender, EventArgs e)
		{
			OnControlLoad(e);
		}

		private void OnControlPreRender(object sender, EventArgs e)
		{
			OnControlPreRender(e);
		}

		#region 
		public object Core
		{
			get
			{
				return this;
			}
		}

		public ISmartLinkContainer Container
		{
			get
			{
				return container;
			}
		}

		public IRootContext RootContext
		{
			get
			{
				return rootContext;
			}
		}

		public Control Control
		{
			get
			{
				return control;
			}
		}

		public HttpContext HttpContext
		{
			get
			{
				return httpContext;
			}
		}

		protected IElement Element
		{
			get
			{
				return element;
			}
		}
		#endregion

		protected virtual void OnControlInit(EventArgs e)
		{
			// Container stays null until Init. After Init it falls back to the root context, so it
			// is never null.
			container = FindContainer();
			if (container == null)
				container = RootContext;
		}

		protected virtual void OnControlLoad(EventArgs e)
		{
		}

		protected virtual void OnControlPreRender(EventArgs e)
		{
		}

		protected virtual void OnControlRender(HtmlTextWriter writer)
		{
		}

		void ICore.OnControlRender(HtmlTextWriter writer)
		{
			OnControlRender(writer);
		}

		#region Helpers
		protected ISmartLinkContainer FindContainer()
		{
			return FindContainer(Control.Parent);
		}

		protected ISmartLinkContainer FindContainer(Control parent)
		{
			// The walk starts at the control's parent, so the control itself is never matched. It
			// returns null once Parent runs out.
			while (parent != null)
			{
				if (parent is ISmartLinkContainer)
					return (ISmartLinkContainer)parent;
				parent = parent.Parent;
			}
			return null;
		}
		#endregion
	}
}
