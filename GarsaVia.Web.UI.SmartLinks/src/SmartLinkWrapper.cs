/*
 * Wraps a smart link control that sits among this user control's children and exposes its members
 * as this control's own: nearly every property, method and event forwards through
 * AgregatedSmartLink to that child. AgregatedControl finds and caches the first child implementing
 * IControl, or in the designer asks the subclass for an object through CreateDesignTimeDummy.
 * OnInit then points Origin at the wrapper and turns the child's content URL and content container
 * ID into values resolved against this control's naming container. The forwarding members work
 * only once a matching child exists, because until then each access dereferences null.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.ComponentModel;
	using System.Web.Security;
    using System.Security.Permissions;

	/// <summary>
	/// Callers must hold full trust and Medium ASP.NET hosting permission; ToolboxItem(false) keeps
	/// the abstract wrapper out of the designer toolbox.
	/// </summary>
	[PermissionSet(SecurityAction.Demand, Unrestricted=true), AspNetHostingPermission(SecurityAction.Demand, Level=AspNetHostingPermissionLevel.Medium)]
	[ToolboxItem(false)]
	public abstract class SmartLinkWrapper : UserControl, ISmartLinkControl, ISmartLink, IElement, IClientSideExtensions, IClientSideObject, IClientSideEvents, ISmartLinkTemplate, IControl
	{
		/// <summary>
		/// Cached child, or design-time object, that all forwarding goes to; it stays null until
		/// AgregatedControl finds one, so the lookup repeats on each access until then.
		/// </summary>
		private IControl agregatedSmartLink = null;

		/// <summary>
		/// View state is off for the wrapper itself, since it keeps no values of its own; every
		/// setting is read from and written to the aggregated element.
		/// </summary>
		public SmartLinkWrapper()
		{
			this.EnableViewState = false;			
		}

		#region agregated smart link

		/// <summary>
		/// This and the forwarders below delegate straight to the aggregated element, so each
		/// throws NullReferenceException if no child implementing IControl exists yet.
		/// </summary>
		public string ResolveBaseUrl(string url)
		{
			return AgregatedSmartLink.ResolveBaseUrl(url);
		}

		/// <summary>
		/// Supplies the object AgregatedControl uses in design mode, where children are not
		/// searched; it must implement both IControl and IComponent, since the result is cast to
		/// each.
		/// </summary>
		protected abstract object CreateDesignTimeDummy();

		[Browsable(false)]
		public bool EnableSecurity
		{
			get
			{
				return AgregatedSmartLink.EnableSecurity;
			}

			set
			{
				AgregatedSmartLink.EnableSecurity = value;
			}
		}		

		[Browsable(false)]
		public string StaticUrl
		{
			get
			{
				return AgregatedSmartLink.StaticUrl;
			}

			set
			{
				AgregatedSmartLink.StaticUrl = value;
			}
		}

		[Browsable(false)]
		public System.Web.UI.Control Origin
		{
			get
			{
				return AgregatedSmartLink.Origin;
			}
			set
			{
				AgregatedSmartLink.Origin = value;
			}
		}
		

		[Browsable(false)]
		public ContentLinkingMode ContentLinkingMode
		{
			get
			{
				return AgregatedSmartLink.ContentLinkingMode;
			}

			set
			{
				AgregatedSmartLink.ContentLinkingMode = value;
			}
		}

		public void FalsifyParam(IQueryParameters queryParams, QueryParam param)
		{
			AgregatedSmartLink.FalsifyParam(queryParams, param);
		}

		public void SimulateClick(EventArgs e)
		{
			AgregatedSmartLink.SimulateClick(e);
		}

		/// <summary>
		/// Lazily resolves the control everything forwards to and caches it in agregatedSmartLink;
		/// it is virtual so a subclass can pick the target another way.
		/// </summary>
		[Browsable(false)]
		protected virtual IControl AgregatedControl
		{
			get
			{
				if(agregatedSmartLink == null)
				{
					// In the designer, a new object from CreateDesignTimeDummy is used and given
					// this control's Site.
					if(Site != null && Site.DesignMode)
					{
						agregatedSmartLink = (IControl)CreateDesignTimeDummy();
						((IComponent)agregatedSmartLink).Site = Site;
					}
					else
					{
						// Takes the first direct child implementing IControl. The assignment
						// inside the test leaves null after each non-matching child, so with no
						// match the field stays null and the next access searches again.
						foreach(Control ctrl in Controls)						
							if((agregatedSmartLink = ctrl as IControl) != null)
								break;
					}					
				}

				return agregatedSmartLink;
			}
		}

		/// <summary>
		/// The forwarding target is the element of the aggregated control, not the control object
		/// itself; the cast throws InvalidCastException if that element does not implement
		/// ISmartLinkControl.
		/// </summary>
		protected ISmartLinkControl AgregatedSmartLink
		{
			get
			{
				return (ISmartLinkControl)AgregatedControl.Element;
			}
		}

		
		[Browsable(false)]
		public string BaseUrl
		{
			get
			{
				return AgregatedSmartLink.BaseUrl;
			}

			set
			{
				AgregatedSmartLink.BaseUrl = value;
			}
		}
		
		/// <summary>
		/// Handlers are stored on the aggregated element, not on the wrapper, so subscribing
		/// requires the child to exist and removal goes to that same element.
		/// </summary>
		public event LinkEventHandler ServerClick
		{
			add
			{
				AgregatedSmartLink.ServerClick += value;
			}

			remove
			{
				AgregatedSmartLink.ServerClick -= value;
			}
		}

		public event EventHandler RequestProcessed
		{
			add
			{
				AgregatedSmartLink.RequestProcessed += value;
			}

			remove
			{
				AgregatedSmartLink.RequestProcessed -= value;
			}
		}
		
		public event LinkEventHandler CheckPermissions
		{
			add
			{
				AgregatedSmartLink.CheckPermissions += value;
			}

			remove
			{
				AgregatedSmartLink.CheckPermissions -= value;
			}
		}



		public event LinkEventHandler PermissionDenied
		{
			add
			{
				AgregatedSmartLink.PermissionDenied += value;
			}

			remove
			{
				AgregatedSmartLink.PermissionDenied -= value;
			}
		}

		/// <summary>
		/// Rewrites Origin before the base initialisation runs; after base.OnInit it converts the
		/// child's content URL and container ID into values bound to this control's naming
		/// container.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			// Design mode only runs the base initialisation; the steps below need the runtime
			// naming container and child.
			if(Site != null && Site.DesignMode)
			{
				base.OnInit(e);
				return;
			}

			// When Origin still refers to the aggregated element itself, it is set to the wrapper,
			// so code reading Origin sees this user control rather than its inner child; any other
			// Origin value is kept.
			if(Origin == AgregatedSmartLink)
				Origin = this;

			base.OnInit(e);

			// A non-empty ContentControlUrl is resolved against the naming container; for example
			// "~/Parts/Content.ascx" in an application rooted at "/app" becomes
			// "/app/Parts/Content.ascx". A null or empty value is left unchanged.
			if(this.AgregatedSmartLink.ContentControlUrl != null && this.AgregatedSmartLink.ContentControlUrl != String.Empty)
				this.AgregatedSmartLink.ContentControlUrl = this.NamingContainer.ResolveUrl(this.AgregatedSmartLink.ContentControlUrl);
			// A non-empty ContentContainer ID is looked up in the naming container and the found
			// control is stored; if no control has that ID, FindControl returns null and
			// ContentContainerControl becomes null.
			if(this.AgregatedSmartLink.ContentContainer != null && this.AgregatedSmartLink.ContentContainer != String.Empty)
				this.AgregatedSmartLink.ContentContainerControl = this.NamingContainer.FindControl(this.AgregatedSmartLink.ContentContainer);
		}
		
		/// <summary>
		/// Virtual so a subclass can redirect content container handling; the base version is a
		/// plain forwarder, like ContentContainer, ContentControl and ContentControlUrl.
		/// </summary>
		[Browsable(false)]
		virtual public Control ContentContainerControl
		{
			get
			{
				return AgregatedSmartLink.ContentContainerControl;
			}

			set
			{
				AgregatedSmartLink.ContentContainerControl = value;
			}
		}

		[Browsable(false)]
		virtual public string ContentContainer
		{
			get
			{
				return AgregatedSmartLink.ContentContainer;
			}

			set
			{
				AgregatedSmartLink.ContentContainer = value;
			}
		}

		public Control FindContentContainer(string name)
		{
			return AgregatedSmartLink.FindContentContainer(name);
		}

		public Control LoadContentControl(string path)
		{
			return AgregatedSmartLink.LoadContentControl(path);
		}

		[Browsable(false)]
		public bool IsContentLinked
		{
			get
			{
				return AgregatedSmartLink.IsContentLinked;
			}
		}


		[Browsable(false)]
		virtual public Control ContentControl
		{
			get
			{
				return AgregatedSmartLink.ContentControl;
			}

			set
			{
				AgregatedSmartLink.ContentControl = value;
			}
		}

		[Browsable(false)]
		virtual public string ContentControlUrl
		{
			get
			{
				return AgregatedSmartLink.ContentControlUrl;
			}

			set
			{
				AgregatedSmartLink.ContentControlUrl = value;
			}
		}

		

		[Browsable(false)]
		public bool PassThrough
		{
			get
			{
				return AgregatedSmartLink.PassThrough;
			}

			set
			{
				AgregatedSmartLink.PassThrough = value;
			}
		}

		[Browsable(false)]
		public LinkBehavior Behavior
		{
			get
			{
				return AgregatedSmartLink.Behavior;
			}

			set
			{
				AgregatedSmartLink.Behavior = value;
			}
		}

		[Browsable(false)]
		public ISmartLinkContainer Container
		{
			get
			{
				return AgregatedSmartLink.Container;
			}
		}

		[Browsable(false)]
		public ISmartLinkContext SmartLinkContext
		{
			get
			{
				return AgregatedSmartLink.SmartLinkContext;
			}
		}
		
	

		[Browsable(false)]
		public ISmartLinkContainer Visibility
		{
			get
			{
				return AgregatedSmartLink.Visibility;
			}

			set
			{
				AgregatedSmartLink.Visibility = value;
			}
		}

		[Browsable(false)]
		public string QueryID
		{
			get
			{
				return AgregatedSmartLink.QueryID;
			}

			set
			{
				AgregatedSmartLink.QueryID = value;
			}
		}
		
		[Browsable(false)]
		public bool EnablePostBack
		{
			get
			{
				return AgregatedSmartLink.EnablePostBack;
			}

			set
			{
				AgregatedSmartLink.EnablePostBack = value;
			}
		}



		[Browsable(false)]
		public bool EnableRichDHTML
		{
			get
			{
				return AgregatedSmartLink.EnableRichDHTML;
			}

			set
			{
				AgregatedSmartLink.EnableRichDHTML = value;
			}
		}

		[Browsable(false)]
		public EventModel EventModel
		{
			get
			{
				return AgregatedSmartLink.EventModel;
			}

			set
			{
				AgregatedSmartLink.EventModel = value;
			}
		}
		
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string InstanceExpression
		{
			get
			{
				return AgregatedSmartLink.InstanceExpression;
			}
		}
		

		public string OnClick
		{
			get
			{
				return AgregatedSmartLink.OnClick;
			}

			set
			{
				AgregatedSmartLink.OnClick = value;
			}
		}

		public string OnRightClick
		{
			get
			{
				return AgregatedSmartLink.OnRightClick;
			}

			set
			{
				AgregatedSmartLink.OnRightClick = value;
			}
		}

		public string OnMouseOver
		{
			get
			{
				return AgregatedSmartLink.OnMouseOver;
			}

			set
			{
				AgregatedSmartLink.OnMouseOver = value;
			}
		}

		public string OnMouseOut
		{
			get
			{
				return AgregatedSmartLink.OnMouseOut;
			}

			set
			{
				AgregatedSmartLink.OnMouseOut = value;
			}
		}

		/// <summary>
		/// The wrapper reports itself as the element's ASP.NET control, so callers going through
		/// IElement see this user control and not the child.
		/// </summary>
		Control IElement.Control
		{
			get
			{
				return this;
			}
		}

		/// <summary>
		/// Element is the wrapper itself, while Core comes from the aggregated control, so the
		/// child's core is presented behind the wrapper's own element.
		/// </summary>
		IElement IControl.Element
		{
			get
			{
				return this;
			}
		}

		object IControl.Core
		{
			get
			{
				return AgregatedControl.Core;
			}
		}

		/// <summary>
		/// Template initialisation is routed through the explicit IControl.InitCore, which hands
		/// the core to the aggregated control.
		/// </summary>
		void ISmartLinkTemplate.Init(ISmartLinkCore coreInstance)
		{
			((IControl)this).InitCore(coreInstance);
		}

		void IControl.InitCore(ISmartLinkCore coreInstance)
		{
			AgregatedControl.InitCore(coreInstance);
		}

		/// <summary>
		/// Unlike Core and InitCore, these go through the aggregated element cast to IControl, so
		/// that element must also implement IControl or an InvalidCastException is thrown.
		/// </summary>
		public object GetCoreValue(string name)
		{
			IControl ctrl = (IControl)AgregatedSmartLink;

			return ctrl.GetCoreValue(name);
		}

		public void SetCoreValue(string name, object value)
		{
			IControl ctrl = (IControl)AgregatedSmartLink;

			ctrl.SetCoreValue(name, value);
		}
			

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public GetStringDelegate GetCSSFile
		{
			get
			{
				return AgregatedSmartLink.GetCSSFile;
			}

			set
			{
				AgregatedSmartLink.GetCSSFile = value;
			}
		}

		[Browsable(false)]
		public string TemplateUrl
		{
			get
			{
				return AgregatedSmartLink.TemplateUrl;
			}

			set
			{
				AgregatedSmartLink.TemplateUrl = value;
			}
		}
		
		[Browsable(false)]
		public Control Template
		{
			get
			{
				return AgregatedSmartLink.Template;
			}

			set
			{
				AgregatedSmartLink.Template = value;
			}
		}
		

		[Browsable(false)]
		public string CookiePath
		{
			get
			{
				return AgregatedSmartLink.CookiePath;
			}

			set
			{
				AgregatedSmartLink.CookiePath = value;
			}
		}

		[Browsable(false)]
		public string CookieName
		{
			get
			{
				return AgregatedSmartLink.CookieName;
			}

			set
			{
				AgregatedSmartLink.CookieName = value;
			}
		}

	
		[Browsable(false)]
		public string Target
		{
			get
			{
				return AgregatedSmartLink.Target;
			}

			set
			{
				AgregatedSmartLink.Target = value;
			}
		}
		
		[Browsable(false)]
		public string CSSFile
		{
			get
			{
				return AgregatedSmartLink.CSSFile;
			}

			set
			{
				AgregatedSmartLink.CSSFile = value;
			}
		}

		public event ContentLinkedHandler ContentLinked
		{
			add
			{
				AgregatedSmartLink.ContentLinked += value;
			}

			remove
			{
				AgregatedSmartLink.ContentLinked -= value;
			}
		}

		/// <summary>
		/// Explicit, so it is reachable only through ISmartLink; the result is whatever the
		/// aggregated element returns.
		/// </summary>
		bool ISmartLink.FireServerEvent(EventArgs e)
		{
			return AgregatedSmartLink.FireServerEvent(e);
		}

        #endregion agregated smart link
    }
}
