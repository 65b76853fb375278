/*
 * Abstract web control whose settings all live in a core object. Until the core exists, settings
 * are kept in a PropertyBag keyed by name. InitCore, called from OnInit, creates the real
 * ISmartLinkCore and copies each bag entry onto its matching property or field by reflection.
 * Properties go through GetCoreValue and SetCoreValue, which use the bag or reflection depending
 * on which is present. Rendering goes either through the core or through a template control loaded
 * from TemplateUrl. Core events are re-raised as this control's events, and the postback
 * interfaces forward to handler methods.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Reflection;
using System.Resources;
using System.Collections.Specialized;
using System.Security.Permissions;

namespace GarsaVia.Web.UI.SmartLinks
{
	[
	DefaultEvent("ServerClick"),
	TemplateType(typeof(ISmartLink)),
	TemplateType(typeof(ISmartLinkTemplate))
	]
	public abstract partial class SmartLinkBase : WebControl, ISmartLinkControl, ISmartLink, IControl, IClientSideExtensions, IPostBackDataHandler, IPostBackEventHandler
	{
		#region Constructors
		/// <summary>
		/// Set after the design-time defaults are seeded into the bag, so seeding happens at most
		/// once.
		/// </summary>
		bool propertyBagInitialized = false;
		public SmartLinkBase()
		{
			// View state is off by default, which matches the DefaultValue(false) on the
			// EnableViewState override.
			EnableViewState = false;
			CreatePropertyBag();
		}

		/// <summary>
		/// Template settings are plain fields, not core values, so InitCore does not copy them and
		/// they stay on the control.
		/// </summary>
		string templateUrl = null;
		System.Web.UI.Control templateControl = null;

		public SmartLinkBase(string tag) : base(tag)
		{
			EnableViewState = false;
			CreatePropertyBag();
		}
		#endregion Constructors

		#region Designer Support
		/// <summary>
		/// Puts the control in bag mode. SmartLinkCore, which is an 'as' cast, is null, so
		/// GetCoreValue and SetCoreValue read and write the bag by name.
		/// </summary>
		protected virtual void CreatePropertyBag()
		{
			this.core = new PropertyBag();
		}

		/// <summary>
		/// Fills a key only when it is still null, so values already set by the page or the
		/// designer are kept.
		/// </summary>
		protected void SetDefaultDesignTimeValue(string name, object value)
		{
			PropertyBag bag = (PropertyBag)Core;
			if (bag[name] == null)
				bag[name] = value;
		}

		/// <summary>
		/// Seeds bool and enum defaults. Getters that unbox, such as Default with (bool), then find
		/// a value in the designer instead of null.
		/// </summary>
		protected virtual void InitializedDesignTimePropertyBag(PropertyBag bag)
		{
			SetDefaultDesignTimeValue("PassThrough", false);
			SetDefaultDesignTimeValue("EventModel", EventModel.Alternative);
			SetDefaultDesignTimeValue("Selected", false);
			SetDefaultDesignTimeValue("Default", false);
			SetDefaultDesignTimeValue("EnablePostBack", false);
			SetDefaultDesignTimeValue("EnableRichDHTML", true);
			SetDefaultDesignTimeValue("ContentLinkingMode", ContentLinkingMode.Default);
			SetDefaultDesignTimeValue("Behavior", LinkBehavior.Default);

			SetDefaultDesignTimeValue("EnableCookie", true);
			SetDefaultDesignTimeValue("EnableSecurity", false);
		}
		#endregion

		protected object Core
		{
			get
			{
				return core;
			}
		}

		/// <summary>
		/// Null while Core is still the PropertyBag, which is before InitCore and throughout design
		/// mode.
		/// </summary>
		protected ISmartLinkCore SmartLinkCore
		{
			get
			{
				return Core as ISmartLinkCore;
			}
		}

		[DefaultValue(false)]
		public override bool EnableViewState
		{
			get
			{
				return base.EnableViewState;
			}
			set
			{
				base.EnableViewState = value;
			}
		}

		/// <summary>
		/// The core wraps the base view state. On load it unwraps savedState before the base sees
		/// it, and SaveViewState wraps the base result, so the two calls must stay paired.
		/// </summary>
		protected override void LoadViewState(object savedState)
		{
			base.LoadViewState(SmartLinkCore.LoadViewState(savedState));
		}

		protected override object SaveViewState()
		{
			return SmartLinkCore.SaveViewState(base.SaveViewState());
		}

		/// <summary>
		/// With a real core, name must match a property or field found by
		/// SmartLinkUtils.GetMemberByName, and any other member kind throws ArgumentException.
		/// Without a core, the value is stored in the bag.
		/// </summary>
		public void SetCoreValue(string name, object value)
		{
			if (SmartLinkCore != null)
			{
				MemberInfo member = SmartLinkUtils.GetMemberByName(Core, name);

				if (member.MemberType == MemberTypes.Property)
				{
					((PropertyInfo)member).SetValue(core, value, emptyArray);
				}
				else if (member.MemberType == MemberTypes.Field)
				{
					((FieldInfo)member).SetValue(core, value);
				}
				else throw new ArgumentException("Unsupported member type");
			}
			else
			{
				// In the designer, the first bag access seeds the defaults. Defaults only fill
				// null keys, so they never replace a value that was set explicitly.
				if ( !propertyBagInitialized
					&& Site != null && Site.DesignMode)
				{
					InitializedDesignTimePropertyBag((PropertyBag)Core);
					propertyBagInitialized = true;
				}
				((PropertyBag)Core)[name] = value;
			}
		}

		/// <summary>
		/// Mirrors SetCoreValue. In bag mode, a name that was never set returns null, so a getter
		/// that unboxes it gets null.
		/// </summary>
		public object GetCoreValue(string name)
		{
			if (SmartLinkCore != null)
			{
				MemberInfo member = SmartLinkUtils.GetMemberByName(Core, name);

				if (member.MemberType == MemberTypes.Property)
					return ((PropertyInfo)member).GetValue(core, emptyArray);
				else if (member.MemberType == MemberTypes.Field)
					return ((FieldInfo)member).GetValue(core);
				else throw new ArgumentException("Unsupported member type");
			}
			else
			{
				if ( !propertyBagInitialized
					&& Site != null && Site.DesignMode)
				{
					InitializedDesignTimePropertyBag((PropertyBag)Core);
					propertyBagInitialized = true;
				}
				return ((PropertyBag)Core)[name];
			}
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		Category("Appearance")
		]
		public string TemplateUrl
		{
			get
			{
				return templateUrl;
			}
			
			set
			{
				templateUrl = value;
			}
		}

		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public System.Web.UI.Control Template
		{
			get
			{
				return templateControl;
			}

			set
			{
				templateControl = value;
			}
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		DefaultValue(false)
		]
		public virtual bool Default
		{
			get
			{
				return (bool)GetCoreValue("Default");
			}
			set
			{
				SetCoreValue("Default", value);
			}
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		DefaultValue(false),
		Category("Behavior")
		]
		public bool EnablePostBack
		{
			get
			{
				return (bool)GetCoreValue("EnablePostBack");
			}
			set
			{
				SetCoreValue("EnablePostBack", value);
			}
		}

		[
		Browsable(false),
		Category("Behavior")
		]
		public bool EnableRichDHTML
		{
			get
			{
				return (bool)GetCoreValue("EnableRichDHTML");
			}
			set
			{
				SetCoreValue("EnableRichDHTML", value);
			}
		}

		[
		DefaultValue(false),
		Category("Behavior")
		]
		public bool EnableSecurity
		{
			get
			{
				return (bool)GetCoreValue("EnableSecurity");
			}
			set
			{
				SetCoreValue("EnableSecurity", value);
			}
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		DefaultValue(EventModel.Alternative),
		Category("Behavior")
		]
		public EventModel EventModel
		{
			get
			{
				return (EventModel)GetCoreValue("EventModel");
			}
			set
			{
				SetCoreValue("EventModel", value);
			}
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		Category("Client Side")
		]
		public string OnClick
		{
			get
			{
				return (string)GetCoreValue("OnClick");
			}
			set
			{
				SetCoreValue("OnClick", value);
			}
		}

		[
		Browsable(false),
		PersistenceMode(PersistenceMode.Attribute),
		Category("Client Side")
		]
		public string OnRightClick
		{
			get
			{
				return (string)GetCoreValue("OnRightClick");
			}
			set
			{
				SetCoreValue("OnRightClick", value);
			}
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		Category("Client Side")
		]
		public string OnMouseOver
		{
			get
			{
				return (string)GetCoreValue("OnMouseOver");
			}
			set
			{
				SetCoreValue("OnMouseOver", value);
			}
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		Category("Client Side")
		]
		public string OnMouseOut
		{
			get
			{
				return (string)GetCoreValue("OnMouseOut");
			}
			set
			{
				SetCoreValue("OnMouseOut", value);
			}
		}

		#region IControl Members

		IElement IControl.Element
		{
			get
			{
				return this;
			}
		}

		System.Web.UI.Control IElement.Control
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
				return Core;
			}
		}
		#endregion

		#region IClientSideExtensions Members

		[
		Browsable(false),
		PersistenceMode(PersistenceMode.Attribute),
		DefaultValue(null)
		]
		public string CookiePath
		{
			get
			{
				return (string)GetCoreValue("CookiePath");
			}
			set
			{
				SetCoreValue("CookiePath", value);
			}
		}

		[
		Browsable(false),
		PersistenceMode(PersistenceMode.Attribute),
		DefaultValue(null)
		]
		public string CookieName
		{
			get
			{
				return (string)GetCoreValue("CookieName");
			}
			set
			{
				SetCoreValue("CookieName", value);
			}
		}

		/// <summary>
		/// Designer serialization hook: SmartLinksFolder is written only when it is not null and
		/// differs from "~/SmartLinks".
		/// </summary>
		internal bool ShouldSerializeSmartLinksFolder()
		{
			return SmartLinksFolder!=null && SmartLinksFolder!="~/SmartLinks";
		}

		[Browsable(false)]
		public string SmartLinksFolder
		{
			get
			{
				return (string)GetCoreValue("SmartLinksFolder");
			}
			set
			{
				SetCoreValue("SmartLinksFolder", value);
			}
		}

		#endregion

		#region IClientObject Members

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string InstanceExpression
		{
			get
			{
				// Reads the real core with no bag fallback, so InitCore must have created a core.
				return SmartLinkCore.InstanceExpression;
			}
		}
		#endregion

		#region IClientSideEvents Members

		public event LinkEventHandler ServerClick;

		#endregion

		#region Implementation 
		/// <summary>
		/// When no template is assigned and TemplateUrl is non-empty, this resolves the URL against
		/// the core's control, loads it as a user control, and checks it against every
		/// TemplateTypeAttribute on this class and its bases.
		/// </summary>
		protected override void CreateChildControls()
		{
			if (Template==null && TemplateUrl!=null && TemplateUrl!=string.Empty)
			{
				string t = SmartLinkCore.Control.ResolveUrl(TemplateUrl);
				// In cookieless session mode the resolved URL is cleaned of the session ID before
				// LoadControl.
				if (Context.Session != null && Context.Session.IsCookieless)
					t = SmartLinkUtils.CleanUrlFromSessionID(t);
				Template = Page.LoadControl(t);

				object[] atts = GetType().GetCustomAttributes(typeof(TemplateTypeAttribute), true);
				Type tt = Template.GetType();

				foreach(TemplateTypeAttribute att in atts)
				{
					Type et = att.Type;
				
					// Interface requirements are matched by simple name through GetInterface.
					// Class requirements need the exact type or a subclass. The first mismatch
					// throws ArgumentException.
					if (et.IsInterface)
					{
						if (tt.GetInterface(et.Name) == null)
							throw new ArgumentException("Incompatible template used. Control requires template to implement interface \"" + att.Type.FullName + "\".");
					}
					else
					{
						if (!(tt == et || tt.IsSubclassOf(et)))
							throw new ArgumentException("Incompatible template used. Control requires template to be inherited from \"" + att.Type.FullName + "\".");
					}
				}
			}

			if (this.Template != null)
			{
				// A template, whether loaded here or assigned directly, is cast to
				// ISmartLinkTemplate, which throws if it does not implement it. It is bound to the
				// core, and Origin becomes this control before the template joins Controls. A
				// directly assigned template skips the attribute check above.
				ISmartLinkTemplate tt = (ISmartLinkTemplate)Template;
				tt.Init(SmartLinkCore);
				SmartLinkCore.Origin = this;

				Controls.Add(Template);
				// Marking children as created stops EnsureChildControls from calling this again.
				this.ChildControlsCreated = true;
			}
			else
				base.CreateChildControls();
		}

		#region Element Interface
		[Browsable(false)]
		public bool CoreInitialized
		{
			get
			{
				return coreInitialized;
			}
		}

		bool coreInitialized = false;
		object core = null;

		/// <summary>
		/// Runs at most once. In the designer it only sets the flag and keeps the bag. Otherwise it
		/// takes the supplied core or calls CreateSmartLinkCore, replays each bag entry onto the
		/// new core, and subscribes to the core's events so they surface on this control.
		/// </summary>
		public virtual void InitCore(ISmartLinkCore coreInstance)
		{
			if (CoreInitialized)
			{
				return;
			}
			coreInitialized = true;
			if (   Site != null && Site.DesignMode)
			{
				return;
			}
			// The bag is captured before core is overwritten, so settings made before Init carry
			// over.
			PropertyBag bag = core as PropertyBag;
			if (coreInstance == null)
				core = CreateSmartLinkCore();
			else
				core = coreInstance;

			if (bag != null)
			{
				// A key whose member is neither a property nor a field throws ArgumentException.
				// coreInitialized is already true at that point, so a later call returns at once.
				foreach(string key in bag)
				{
					MemberInfo member = SmartLinkUtils.GetMemberByName(core, key);
					if (member.MemberType == MemberTypes.Property)
					{
						object value = bag[key];
						((PropertyInfo)member).SetValue(core, value, emptyArray);
					}
					else if (member.MemberType == MemberTypes.Field)
					{
						((FieldInfo)member).SetValue(core, bag[key]);
					}
					else throw new ArgumentException("Unsupported member type");
				}
			}

			SmartLinkCore.ContentLinked += new ContentLinkedHandler(OnContentLinked);
			SmartLinkCore.CheckPermissions += new LinkEventHandler(OnCheckPermissions);
			SmartLinkCore.PermissionDenied += new LinkEventHandler(OnPermissionDenied);
			SmartLinkCore.RequestProcessed += new EventHandler(OnTemplateRequestProcessed);
		}

		/// <summary>
		/// The core is created before base.OnInit raises Init, so Init handlers already see the
		/// real core.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			InitCore(null);
			base.OnInit (e);
		}

		protected abstract ISmartLinkCore CreateSmartLinkCore();

		[Browsable(false)]
		public string StaticUrl
		{
			get
			{
				return (string)GetCoreValue("StaticUrl");
			}
			set
			{
				SetCoreValue("StaticUrl", value);
			}
		}

		/// <summary>
		/// Resolves relative to Origin's naming container. The template path sets Origin to this
		/// control.
		/// </summary>
		public string ResolveBaseUrl(string url)
		{
			return Origin.NamingContainer.ResolveUrl(url);
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public System.Web.UI.Control Origin
		{
			get
			{
				return (System.Web.UI.Control)GetCoreValue("Origin");
			}

			set
			{
				SetCoreValue("Origin", value);
			}
		}

		public System.Web.UI.Control FindContentContainer(string name)
		{
			return Origin.NamingContainer.FindControl(name);
		}

		/// <summary>
		/// A null or empty path returns null without calling LoadControl.
		/// </summary>
		public System.Web.UI.Control LoadContentControl(string path)
		{
			if (path == null || path == string.Empty)
				return null;

			return Page.LoadControl(path);
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		DefaultValue(ContentLinkingMode.Default),
		Category("Content Linking")
		]
		public ContentLinkingMode ContentLinkingMode
		{
			get
			{
				return (ContentLinkingMode)GetCoreValue("ContentLinkingMode");
			}
			set
			{
				SetCoreValue("ContentLinkingMode", value);
			}
		}

		[
		Browsable(false)
		]
		public string BaseUrl
		{
			get
			{
				return (string)GetCoreValue("BaseUrl");
			}
			set
			{
				SetCoreValue("BaseUrl", value);
			}
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		Category("Content Linking")
		]
		public string ContentContainer
		{
			get
			{
				return (string)GetCoreValue("ContentContainer");
			}
			set
			{
				SetCoreValue("ContentContainer", value);
			}
		}

		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public Control ContentContainerControl
		{
			get
			{
				return (System.Web.UI.Control)GetCoreValue("ContentContainerControl");
			}
			set
			{
				SetCoreValue("ContentContainerControl", value);
			}
		}

		[
		Browsable(false)
		]
		public bool IsContentLinked
		{
			get
			{
				// In bag mode there is no core to ask, so this reports false instead of reading a
				// stored value.
				if (SmartLinkCore == null)
					return false;
				
				return SmartLinkCore.IsContentLinked;
			}
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		Category("Content Linking")
		]
		public string ContentControlUrl
		{
			get
			{
				return (string)GetCoreValue("ContentControlUrl");
			}
			set
			{
				SetCoreValue("ContentControlUrl", value);
			}
		}

		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public System.Web.UI.Control ContentControl
		{
			get
			{
				return (System.Web.UI.Control)GetCoreValue("ContentControl");
			}
			set
			{
				SetCoreValue("ContentControl", value);
			}
		}

		public event ContentLinkedHandler ContentLinked;
		#endregion

		#region CSS Scripts
		/// <summary>
		/// Designer serialization hook: CSSFile is written only when it is non-empty.
		/// </summary>
		internal bool ShouldSerializaCSSFile()
		{
			return CSSFile!=null && CSSFile!=string.Empty;
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		Category("Appearance")
		]
		public string CSSFile
		{
			get
			{
				return (string) GetCoreValue("CSSFile");
			}
			set
			{
				SetCoreValue("CSSFile", value);
			}
		}

		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public GetStringDelegate GetCSSFile
		{
			get
			{
				return (GetStringDelegate)GetCoreValue("GetCSSFile");
			}
			set
			{
				SetCoreValue("GetCSSFile", value);
			}
		}

		#endregion

		/// <summary>
		/// InitCore subscribes these relays to the core's events. They pass the core's sender on
		/// unchanged.
		/// </summary>
		protected virtual void OnCheckPermissions(object sender, LinkEventArgs e)
		{
			if (CheckPermissions!=null)
				CheckPermissions(sender, e);
		}
		public event LinkEventHandler CheckPermissions;

		protected virtual void OnPermissionDenied(object sender, LinkEventArgs e)
		{
			if (PermissionDenied!=null)
				PermissionDenied(sender, e);
		}
		public event LinkEventHandler PermissionDenied;


		#region ISmartLink Members

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		DefaultValue(false),
		Category("Behavior")
		]
		public bool PassThrough
		{
			get
			{
				return (bool)GetCoreValue("PassThrough");
			}

			set
			{
				SetCoreValue("PassThrough", value);
			}
		}

		[
		Browsable(true),
		PersistenceMode(PersistenceMode.Attribute),
		DefaultValue(LinkBehavior.Default),
		Category("Behavior")
		]
		public LinkBehavior Behavior
		{
			get
			{
				return (LinkBehavior)GetCoreValue("Behavior");
			}
			set
			{
				SetCoreValue("Behavior", value);
			}
		}

		/// <summary>
		/// Returns null in bag mode instead of throwing; it needs InitCore for a value.
		/// </summary>
		[Browsable(false)]
		public ISmartLinkContainer Container
		{
			get
			{
				if (SmartLinkCore == null)
					return null;
				return SmartLinkCore.Container;
			}
		}

		[Browsable(false)]
		public ISmartLinkContext SmartLinkContext
		{
			get
			{
				if (SmartLinkCore == null)
					return null;
				return SmartLinkCore.SmartLinkContext;
			}
		}

		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public ISmartLinkContainer Visibility
		{
			get
			{
				return (ISmartLinkContainer)GetCoreValue("Visibility");
			}
			set
			{
				SetCoreValue("Visibility", value);
			}
		}

		public string QueryID
		{
			get
			{
				return (string)GetCoreValue("QueryID");
			}
			set
			{
				SetCoreValue("QueryID", value);
			}
		}

		/// <summary>
		/// Raises ServerClick and bubbles it only when the core accepts the event, and returns
		/// whether that happened.
		/// </summary>
		bool ISmartLink.FireServerEvent(EventArgs e)
		{
			if (SmartLinkCore.FireServerEvent(e))
			{
				OnServerClick(e);
				return true;
			}
			return false;
		}

		/// <summary>
		/// These forward to the core with no bag fallback, so they need InitCore to have run.
		/// </summary>
		public void FalsifyParam(IQueryParameters queryParams, QueryParam param)
		{
			SmartLinkCore.FalsifyParam(queryParams, param);
		}

		public string Target
		{
			get
			{
				return (string)GetCoreValue("Target");
			}

			set
			{
				SetCoreValue("Target", value);
			}
		}

		public void SimulateClick(EventArgs e)
		{
			SmartLinkCore.SimulateClick(e);
		}

		#endregion

		#region IPostBackDataHandler Members

		/// <summary>
		/// The postback interfaces are implemented explicitly and forward to the On* methods, which
		/// derived code can supply.
		/// </summary>
		bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
		{
			return OnLoadPostData(postDataKey, postCollection);
		}

		void IPostBackDataHandler.RaisePostDataChangedEvent()
		{
			OnRaisePostDataChangedEvent();
		}

		#endregion

		#region IPostBackEventHandler Members

		void IPostBackEventHandler.RaisePostBackEvent(string eventArgument)
		{
			OnRaisePostBackEvent(eventArgument);
		}

		#endregion

		/// <summary>
		/// With a template, base.Render writes the tag and the template child. Without one, the
		/// core renders first and then OnRender writes the control's own markup.
		/// </summary>
		protected override void Render(HtmlTextWriter writer)
		{
			if (Template != null)
			{
				base.Render(writer);
			}
			else
			{
				SmartLinkCore.OnControlRender(writer);
				OnRender(writer);
			}
		}

		protected override void OnPreRender(EventArgs e)
		{
			base.OnPreRender (e);
			// Each instance asks the shared root context to render the script blocks during its
			// own PreRender.
			IRootContext root = RootContext.GetContext(Context, Page);
			if (root != null)
				root.RenderScriptBlocks();
		}

		protected virtual void OnRender(HtmlTextWriter writer)
		{
			if (Template == null)
				base.Render(writer);
		}

		protected virtual void OnServerClick(EventArgs e)
		{
			// The cast requires LinkEventArgs. After local handlers run, the event bubbles to
			// parent controls.
			if (ServerClick != null) ServerClick(this, (LinkEventArgs)e);

			RaiseBubbleEvent(this, e);
		}

		protected virtual void OnContentLinked(object sender, ContentLinkedEventArgs e)
		{
			if (ContentLinked!=null)
				ContentLinked(sender, e);
		}

		public event EventHandler RequestProcessed;
		/// <summary>
		/// Re-raises the core's RequestProcessed with this control as sender, whereas the
		/// permission and content relays keep the original sender.
		/// </summary>
		private void OnTemplateRequestProcessed(object sender, EventArgs e)
		{
			if (RequestProcessed != null)
				RequestProcessed(this, e);
		}
	
		private void OnTemplateServerClick(object sender, LinkEventArgs e)
		{
			if (ServerClick != null)
				ServerClick(this, e);
		}

		/// <summary>
		/// Empty index-argument array shared by every reflective get and set of a non-indexed
		/// property.
		/// </summary>
		static object[] emptyArray = new object[0];
		#endregion Implementation
	}
}
