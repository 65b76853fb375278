/*
 * Server-side core of a link control that keeps the link's settings, stores them in view state,
 * works out on each request whether the link was clicked from a query parameter, raises click and
 * content-linked events, and builds the link's href so that following it changes the link's state.
 * The constructor sets Origin to the control. OnControlInit resolves the CSS URL, registers a
 * default link and records the initial selection. The first of the container or control load calls
 * runs DoOnLoad, which calls ProcessRequestData, which may call FireServerEvent. PreRender sets
 * content visibility and cleans the URI, and Render links the stylesheet. The inFireLoop flag
 * guards FireServerEvent against re-entry, and defaultProcessingDone and LinkContent make
 * load-time steps run only once.
 */
using System;
using System.Web;
using System.Reflection;
using System.Collections;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Web.UI;
using System.IO;

namespace GarsaVia.Web.UI.SmartLinks
{
    /// <exclude/>
    public abstract class SmartLinkCore : CoreBase, ISmartLinkCore, ISmartLinkContext 
    {
        /// <summary>
        /// Nothing is checked here; the call goes straight to the root context.
        /// </summary>
        public void CheckFile(string name)
        {
            RootContext.CheckFile(name);
        }

        private bool enableSecurity = false;
        public bool EnableSecurity
        {
            get
            {
                return enableSecurity;
            }
            set
            {
                enableSecurity = value;
            }
        }

        /// <summary>
        /// Both SmartLinksFolder and ScriptLoaderUrl are read from the root context each time and
        /// are not stored per link.
        /// </summary>
        public String SmartLinksFolder
        {
            get
            {
                return RootContext.SmartLinksFolder;
            }
        }

        public String ScriptLoaderUrl
        {
            get
            {
                return RootContext.ScriptLoaderUrl;
            }
        }

        /// <summary>
        /// The Synchronized attribute on these add and remove accessors locks on this instance, so
        /// concurrent subscribers do not lose updates to the delegate field.
        /// </summary>
        private LinkEventHandler _checkPermissions;
        public event LinkEventHandler CheckPermissions
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _checkPermissions += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _checkPermissions -= value;
            }
        }

        private LinkEventHandler _permissionDenied;
        public event LinkEventHandler PermissionDenied
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _permissionDenied += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _permissionDenied -= value;
            }
        }

        /// <summary>
        /// The sender is Origin rather than Control, and the args carry no exception; Origin equals
        /// Control unless it has been reassigned.
        /// </summary>
        protected void FireCheckPermissions(ISmartLink link)
        {
            if (_checkPermissions != null)
            {
                _checkPermissions(Origin, new LinkEventArgs(link, null));
            }
        }

        /// <summary>
        /// Same as FireCheckPermissions, except the exception is passed along in the args; no
        /// handlers means nothing happens.
        /// </summary>
        protected void FirePermissionDenied(ISmartLink link, Exception e)
        {
            if (_permissionDenied != null)
            {
                _permissionDenied(Origin, new LinkEventArgs(link, e));
            }
        }

        /// <summary>
        /// Returns a two-element array: slot 0 is the caller's base state, passed through
        /// untouched, and slot 1 is a Hashtable holding only the settings that have a value, so
        /// unset ones cost nothing in view state.
        /// </summary>
        public virtual object SaveViewState(object baseState)
        {
            var arr = new object[2];
            arr[0] = baseState;

            Hashtable table = new Hashtable();

            // Null and empty strings are both skipped, so LoadViewState leaves those properties at
            // their current values.
            if (TemplateUrl != null && TemplateUrl != String.Empty)
            {
                table["TemplateUrl"] = TemplateUrl;
            }

            if (CSSFile != null && CSSFile != String.Empty)
            {
                table["CSSFile"] = CSSFile;
            }

            if (ContentContainer != null && ContentContainer != String.Empty)
            {
                table["ContentContainer"] = ContentContainer;
            }
            // Only null is skipped for BaseUrl. When no value was set, its getter returns the
            // context URI's path, so that derived path is what gets saved, and LoadViewState then
            // sets it as an explicit value.
            if (BaseUrl != null)
            {
                table["BaseUrl"] = BaseUrl;
            }
            if (StaticUrl != null)
            {
                table["StaticUrl"] = StaticUrl;
            }
            if (Target != null && Target != String.Empty)
            {
                table["Target"] = Target;
            }
            if (ContentControlUrl != null && ContentControlUrl != String.Empty)
            {
                table["ContentControlUrl"] = ContentControlUrl;
            }

            if (OnClick != null && OnClick != String.Empty)
            {
                table["OnClick"] = OnClick;
            }
            if (OnRightClick != null && OnRightClick != String.Empty)
            {
                table["OnRightClick"] = OnRightClick;
            }
            if (OnMouseOver != null && OnMouseOver != String.Empty)
            {
                table["OnMouseOver"] = OnMouseOver;
            }
            if (OnMouseOut != null && OnMouseOut != String.Empty)
            {
                table["OnMouseOut"] = OnMouseOut;
            }

            arr[1] = table;

            return arr;
        }

        /// <summary>
        /// Precondition: savedState must be the array produced by SaveViewState; a null or shorter
        /// array throws. Keys that are absent leave properties unchanged. The returned slot 0 is
        /// for the caller to hand to its base class.
        /// </summary>
        public virtual object LoadViewState(object savedState)
        {
            object[] state = (object[])savedState;

            Hashtable table = (Hashtable)state[1];
            object val;
            {
                val = table["TemplateUrl"];
                if (val != null)
                {
                    TemplateUrl = (String)val;
                }
            }
            {
                val = table["CSSFile"];
                if (val != null)
                {
                    // Going through the CSSFile setter, rather than the field, re-resolves
                    // cssFileSrc through Origin.
                    CSSFile = (String)val;
                }
            }

            {
                val = table["ContentContainer"];
                if (val != null)
                {
                    // The ContentContainer setter also drops the cached container control, so the
                    // restored name is looked up again.
                    ContentContainer = (String)val;
                }
            }
            {
                val = table["BaseUrl"];
                if (val != null)
                {
                    BaseUrl = (String)val;
                }
            }
            {
                val = table["StaticUrl"];
                if (val != null)
                {
                    StaticUrl = (String)val;
                }
            }
            {
                val = table["Target"];
                if (val != null)
                {
                    Target = (String)val;
                }
            }
            {
                val = table["ContentControlUrl"];
                if (val != null)
                {
                    ContentControlUrl = (String)val;
                }
            }

            {
                val = table["OnClick"];
                if (val != null)
                {
                    OnClick = (String)val;
                }
            }
            {
                val = table["OnRightClick"];
                if (val != null)
                {
                    OnRightClick = (String)val;
                }
            }
            {
                val = table["OnMouseOver"];
                if (val != null)
                {
                    OnMouseOver = (String)val;
                }
            }
            {
                val = table["OnMouseOut"];
                if (val != null)
                {
                    OnMouseOut = (String)val;
                }
            }

            return state[0];
        }
        /// <summary>
        /// The Alternative default makes ProcessRequestData read the request query string on every
        /// load.
        /// </summary>
        private EventModel eventMode = EventModel.Alternative;
        public EventModel EventModel
        {
            get
            {
                return eventMode;
            }
            set
            {
                eventMode = value;
            }
        }

        /// <summary>
        /// Created lazily by the abstract CreateClientSideObject on first access, then reused for
        /// the life of this core.
        /// </summary>
        private ClientSideObjectImpl clientSideObject;
        public ClientSideObjectImpl ClientSideObject
        {
            get
            {
                if (clientSideObject == null)
                {
                    clientSideObject = CreateClientSideObject();
                }
                return clientSideObject;
            }
        }

        public String InstanceExpression
        {
            get
            {
                return ClientSideObject.InstanceExpression;
            }
        }

        private String onClick = null;
        public String OnClick
        {
            get
            {
                return onClick;
            }
            set
            {
                onClick = value;
            }
        }

        private String onRightClick = null;
        public String OnRightClick
        {
            get
            {
                return onRightClick;
            }
            set
            {
                onRightClick = value;
            }
        }

        private String onMouseOver = null;
        public String OnMouseOver
        {
            get
            {
                return onMouseOver;
            }
            set
            {
                onMouseOver = value;
            }
        }

        private String onMouseOut = null;
        public String OnMouseOut
        {
            get
            {
                return onMouseOut;
            }
            set
            {
                onMouseOut = value;
            }
        }
        /// <summary>
        /// For Radio behavior, Selected is derived from whether the container's active link is this
        /// control, and the stored field is ignored. For example, a Radio link reads false after
        /// Selected = true if Container.ActiveLink is another control.
        /// </summary>
        private bool selected = false;
        public bool Selected
        {
            get
            {
                if (Behavior == LinkBehavior.Radio)
                {
                    return Container.ActiveLink == Control;
                }
                return selected;
            }
            set
            {
                selected = value;
            }
        }

        /// <summary>
        /// When no name is set, the control's ClientID is returned on each read without being
        /// cached; with no control it returns null.
        /// </summary>
        private String cookieName = null;
        public String CookieName
        {
            get
            {
                if (cookieName == null && Control != null)
                {
                    return Control.ClientID;
                }
                return cookieName;
            }
            set
            {
                cookieName = value;
            }
        }

        /// <summary>
        /// The application path is cached on the first read that has an HttpContext. Without one
        /// the result stays null and is tried again next time.
        /// </summary>
        private String cookiePath = null;
        public String CookiePath
        {
            get
            {
                if (cookiePath == null && HttpContext != null)
                {
                    cookiePath = (HttpContext.Request.ApplicationPath);
                }
                return cookiePath;
            }
            set
            {
                cookiePath = value;
            }
        }

        /// <summary>
        /// Raised from FireServerClick with this core as sender, not the control.
        /// </summary>
        private LinkEventHandler _serverClick;
        public event LinkEventHandler ServerClick
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _serverClick += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _serverClick -= value;
            }
        }        

        /// <summary>
        /// TemplateUrl and Template live on the control itself, so Control must implement
        /// ISmartLinkControl or the cast throws.
        /// </summary>
        public String TemplateUrl
        {
            get
            {
                return ((ISmartLinkControl)Control).TemplateUrl;
            }
            set
            {
                ((ISmartLinkControl)Control).TemplateUrl = value;
            }
        }
        public Control Template
        {
            get
            {
                return ((ISmartLinkControl)Control).Template;
            }
            set
            {
                ((ISmartLinkControl)Control).Template = value;
            }
        }

        private String target = null;
        public String Target
        {
            get
            {
                return target;
            }
            set
            {
                target = value;
            }
        }
        /// <summary>
        /// cssFileSrc is the resolved stylesheet URL used at render. It is set by the CSSFile
        /// setter through Origin, or by OnControlInit through ResolveBaseUrl if it is still null
        /// then.
        /// </summary>
        private String cssFileSrc = null;
        private String cssFile = null;
        public String CSSFile
        {
            get
            {
                return cssFile;
            }
            set
            {
                cssFile = value;
                // When Origin is not yet set, cssFileSrc is cleared and resolution is left to
                // OnControlInit.
                if (Origin != null && cssFile != null && cssFile != String.Empty)
                {
                    cssFileSrc = Origin.ResolveUrl(cssFile);
                }
                else
                {
                    cssFileSrc = null;
                }
            }
        }

        /// <summary>
        /// When set, this delegate is asked first at render; if it returns null, cssFileSrc is
        /// used.
        /// </summary>
        private GetStringDelegate getCSSFile = null;
        public GetStringDelegate GetCSSFile
        {
            get
            {
                return getCSSFile;
            }
            set
            {
                getCSSFile = value;
            }
        }

        /// <summary>
        /// A non-null StaticUrl is returned as is by BuildHRef, bypassing all query-string
        /// handling.
        /// </summary>
        private String staticUrl = null;
        public String StaticUrl
        {
            get
            {
                return staticUrl;
            }
            set
            {
                staticUrl = value;
            }
        }

        /// <summary>
        /// Set to Control in the constructor. It is the sender of the permission events, the base
        /// for resolving CSSFile, and the first choice for the default QueryID.
        /// </summary>
        private Control origin;
        public Control Origin
        {
            get
            {
                return origin;
            }
            set
            {
                origin = value;
            }
        }


        /// <summary>
        /// Delegates to the control when it implements ISmartLinkControl; otherwise it looks up the
        /// ID in the control's naming container.
        /// </summary>
        public Control FindContentContainer(String name)
        {
            ISmartLinkControl cont = Control as ISmartLinkControl;
            if (cont != null)
            {
                return cont.FindContentContainer(name);
            }
            else
            {
                return Control.NamingContainer.FindControl(name);
            }
        }

        /// <summary>
        /// A null or empty path yields null, with no load attempted. Otherwise the path is resolved
        /// against the naming container before Page.LoadControl.
        /// </summary>
        public Control LoadContentControl(String path)
        {
            if (path == null || path == String.Empty)
            {
                return null;
            }
            ISmartLinkControl cont = Control as ISmartLinkControl;
            if (cont != null)
            {
                return cont.LoadContentControl(path);
            }
            else
            {
                return Control.Page.LoadControl(Control.NamingContainer.ResolveUrl(path));
            }
        }
        private String contentContainerField = null;
        public String ContentContainerField
        {
            get
            {
                return contentContainerField;
            }
            set
            {
                contentContainerField = value;
            }
        }

        /// <summary>
        /// In Default mode a click replaces the container's children with the content control. In
        /// Visibility mode the content is added hidden at load and shown at PreRender only when the
        /// link is Selected.
        /// </summary>
        private ContentLinkingMode contentLinkingMode = ContentLinkingMode.Default;
        public ContentLinkingMode ContentLinkingMode
        {
            get
            {
                return contentLinkingMode;
            }
            set
            {
                contentLinkingMode = value;
            }
        }

        /// <summary>
        /// With no explicit value, this returns the context URI's path on each read. It is not
        /// cached, so it follows the container or root URI.
        /// </summary>
        private String baseUrl = null;
        public String BaseUrl
        {
            get
            {
                if (baseUrl == null)
                {
                    return SmartLinkContext.Uri.Path;
                }
                return baseUrl;
            }
            set
            {
                baseUrl = value;
            }
        }

        private bool enablePostBack = false;
        public bool EnablePostBack
        {
            get
            {
                return enablePostBack;
            }
            set
            {
                enablePostBack = value;
            }
        }

        private bool enableRichDHTML = false;
        public bool EnableRichDHTML
        {
            get
            {
                return enableRichDHTML;
            }
            set
            {
                enableRichDHTML = value;
            }
        }

        /// <summary>
        /// With no ContentContainer name, the container's control is returned on every read and
        /// nothing is cached. With a name, a found control is cached, but a null lookup is retried
        /// on the next read.
        /// </summary>
        private Control contentContainerControl = null;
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
                    else
                    {
                        contentContainerControl = FindContentContainer(ContentContainer);
                    }
                }
                return contentContainerControl;

            }
            set
            {
                contentContainerControl = value;
            }
        }

        private String contentContainer = null;
        public String ContentContainer
        {
            get
            {
                return contentContainer;
            }
            set
            {
                // Clearing the cache forces a fresh lookup under the new name.
                contentContainerControl = null;
                // An empty string is stored as null, so the container's content container is used
                // instead.
                if (value != null && value == String.Empty)
                {
                    contentContainer = null;
                }
                else
                {
                    contentContainer = value;
                }
            }
        }

        /// <summary>
        /// Reads the contentControl field rather than the ContentControl property, so this check
        /// does not load the control.
        /// </summary>
        public bool IsContentLinked
        {
            get
            {
                return contentControl != null || ContentControlUrl != null;
            }
        }
        private Control contentControl = null;
        public Control ContentControl
        {
            get
            {
                // Loaded once from the URL and cached. If loading returns null, the next read
                // tries again.
                if (contentControl == null && contentControlUrl != null)
                {
                    contentControl = LoadContentControl(contentControlUrl);
                }
                return contentControl;
            }
            set
            {
                contentControl = value;
            }
        }

        private String contentControlUrl = null;
        public String ContentControlUrl
        {
            get
            {
                return contentControlUrl;
            }
            set
            {
                contentControlUrl = value;
            }
        }

        /// <summary>
        /// When true, FireServerEvent leaves the click's query parameter in the request URI for
        /// other links to see.
        /// </summary>
        private bool passThrough = false;
        public bool PassThrough
        {
            get
            {
                return passThrough;
            }
            set
            {
                passThrough = value;
            }
        }

        private LinkBehavior behavior = LinkBehavior.Default;
        public LinkBehavior Behavior
        {
            get
            {
                return behavior;
            }
            set
            {
                behavior = value;
            }
        }

        /// <summary>
        /// Hides the base Element with the ISmartLink type; the cast throws if the base element is
        /// of another type.
        /// </summary>
        protected ISmartLink Element
        {
            get
            {
                return (ISmartLink)base.Element;
            }
        }

        /// <summary>
        /// Without an explicit value, the container's Visibility is returned uncached.
        /// SimulateClick and PrepareCleanUri use this and need it to be non-null.
        /// </summary>
        private ISmartLinkContainer visibility;
        public ISmartLinkContainer Visibility
        {
            get
            {
                if (visibility == null && Container != null)
                {
                    return Container.Visibility;
                }
                return visibility;
            }
            set
            {
                visibility = value;
            }
        }

        /// <summary>
        /// The getter returns true when set locally. Otherwise it asks whether the container's
        /// DefaultLink is this link's Element. The setter acts only on a change: it registers this
        /// core as the container's default, or clears the default only if it is this core.
        /// </summary>
        private bool defaultLink = false;
        public bool Default
        {
            get
            {
                if (defaultLink || Container == null)
                {
                    return defaultLink;
                }
                return Container.DefaultLink == Element;
            }
            set
            {
                if (defaultLink != value)
                {
                    defaultLink = value;
                    if (Container != null)
                    {
                        if (defaultLink)
                        {
                            Container.DefaultLink = this;
                        }
                        else
                        {
                            if (Container.DefaultLink == this)
                            {
                                Container.DefaultLink = null;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Built with no attributes, using the current Selected state.
        /// </summary>
        public string HRef
        {
            get
            {
                return BuildHRef((String)null);
            }
        }

        public String ConstructAttributedHRef(String attribute)
        {
            return BuildHRef(attribute);
        }

        /// <summary>
        /// The baseUrl overload also replaces the URI path, resolved through ResolveBaseUrl.
        /// </summary>
        public String ConstructAttributedHRef(String attribute, String baseUrl)
        {
            return BuildHRef(attribute, baseUrl);
        }

        public abstract bool IsDataBound
        {
            get;
        }

        protected abstract ClientSideObjectImpl CreateClientSideObject();

        /// <summary>
        /// Returns this, so the explicitly implemented ISmartLinkContext.Uri can be reached, for
        /// example from BaseUrl and BuildHRef.
        /// </summary>
        public ISmartLinkContext SmartLinkContext
        {
            get
            {
                return this;
            }
        }
        /// <summary>
        /// A link inside a container builds on the container's URI; otherwise it uses the root
        /// context's URI.
        /// </summary>
        _UriBuilder ISmartLinkContext.Uri
        {
            get
            {
                if (Container != null)
                {
                    return Container.Uri;
                }
                else
                {
                    return RootContext.Uri;
                }
            }
        }

        /// <summary>
        /// Captured at OnControlInit, before request processing can change Selected. BuildHRef
        /// compares against it for non-Default, non-Radio links.
        /// </summary>
        private bool initialClickState = false;
        public bool InitialClickState
        {
            get
            {
                return initialClickState;
            }
        }

        /// <summary>
        /// Origin is assigned after the base constructor runs, so it starts out as the control
        /// passed in.
        /// </summary>
        public SmartLinkCore(HttpContext httpContext, Control control, ISmartLink smartLink): base(httpContext, control, smartLink)
        {
            origin = Control;
        }

        /// <summary>
        /// CSS resolution here covers a CSSFile set while Origin was null. Default registers this
        /// link with its container, and the initial click state is saved before load-time
        /// processing.
        /// </summary>
        protected override void OnControlInit(EventArgs e)
        {
            base.OnControlInit(e);
            if (cssFileSrc == null && cssFile != null && cssFile != String.Empty)
            {
                cssFileSrc = ResolveBaseUrl(cssFile);
            }
            if (Default)
            {
                Container.DefaultLink = this;
            }
            initialClickState = Selected;
        }

        /// <summary>
        /// Both this and OnControlLoad lead to DoOnLoad, and the onLoadProcessed flag ensures only
        /// the first caller does any work.
        /// </summary>
        public override void OnContainerLoad(EventArgs e)
        {
            base.OnContainerLoad(e);
            DoOnLoad(e);
        }

        /// <summary>
        /// This does not call the base; base.OnControlLoad is called from DoOnLoad instead, so it
        /// runs once whichever load path comes first. Nothing runs here when the control has no
        /// naming container.
        /// </summary>
        protected override void OnControlLoad(EventArgs e)
        {
            if (Control.NamingContainer != null)
            {
                DoOnLoad(e);
            }
        }

        private bool onLoadProcessed = false;
        private bool defaultProcessingDone = false;
        /// <summary>
        /// Hook for subclasses, run before base.OnControlLoad and request processing.
        /// </summary>
        protected virtual void DoOnLoad()
        {

        }

        /// <summary>
        /// The order is: set the guard, call the hook, call base load, mark default processing
        /// done, process the request, then raise RequestProcessed. defaultProcessingDone is set
        /// before ProcessRequestData, so a SimulateClick from a handler fired during processing
        /// does not process the request again.
        /// </summary>
        protected virtual void DoOnLoad(EventArgs e)
        {
            if (onLoadProcessed)
            {
                return;
            }
            onLoadProcessed = true;
            DoOnLoad();
            base.OnControlLoad(e);
            defaultProcessingDone = true;
            ProcessRequestData();
            OnRequestProcessed(EventArgs.Empty);
        }

        /// <summary>
        /// Raised by FireRequestProcessed with the control, not this core, as sender.
        /// </summary>
        private EventHandler _requestProcessed;
        public event System.EventHandler RequestProcessed
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _requestProcessed += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _requestProcessed -= value;
            }
        }

        protected void FireRequestProcessed(EventArgs e)
        {
            if (_requestProcessed != null)
            {
                _requestProcessed(Control, e);
            }
        }

        protected virtual void OnRequestProcessed(EventArgs e)
        {
            FireRequestProcessed(e);
        }

        /// <summary>
        /// In Visibility mode the content control, which may be loaded here by the ContentControl
        /// getter, is shown exactly when the link is Selected.
        /// </summary>
        protected virtual void FinalizeLinkedContentControls()
        {
            if (ContentContainerControl != null && IsContentLinked && this.ContentLinkingMode == ContentLinkingMode.Visibility)
            {
                ContentControl.Visible = Selected;
            }
        }

        public void OnCreateChildControls()
        {
        }

        /// <summary>
        /// Content visibility is settled before the base PreRender, and the URI cleanup runs after
        /// it.
        /// </summary>
        protected override void OnControlPreRender(EventArgs e)
        {
            FinalizeLinkedContentControls();
            base.OnControlPreRender(e);
            PrepareCleanUri();
        }

        /// <summary>
        /// For Radio, any parameter with the same name is replaced, so only one choice remains.
        /// Otherwise the exact name/value pair is toggled: for example, with m=a already present it
        /// is removed, and without it, it is added.
        /// </summary>
        public virtual void FalsifyParam(IQueryParameters queryParams, QueryParam param)
        {
            if (Behavior == LinkBehavior.Radio)
            {
                queryParams.Remove(param.Name);
                queryParams.Add(param);
            }
            else
            {
                if (queryParams.IndexOf(param.Name, param.Value) == -1)
                {
                    queryParams.Add(param);
                }
                else
                {
                    queryParams.Remove(param.Name, param.Value);
                }
            }
        }

        /// <summary>
        /// The base renders first, then the stylesheet link. A URL from the GetCSSFile delegate
        /// wins over cssFileSrc, and no link is written when both are null.
        /// </summary>
        protected override void OnControlRender(HtmlTextWriter writer)
        {
            base.OnControlRender(writer);
            string href = null;
            if (GetCSSFile != null)
            {
                href = GetCSSFile();
            }
            if (href == null)
            {
                href = cssFileSrc;
            }
            if (href != null)
            {
                RootContext.LinkCssFile(href, writer);
            }
        }

        /// <summary>
        /// Both overloads hand script registration to the root context through its
        /// ISmartLinkContext interface.
        /// </summary>
        public void RegisterScriptBlock(String key, string code)
        {
            ((ISmartLinkContext)RootContext).RegisterScriptBlock(key, code);
        }

        public void RegisterScriptBlock(String key, GetStringDelegate code)
        {
            ((ISmartLinkContext)RootContext).RegisterScriptBlock(key, code);
        }

        /// <summary>
        /// Reads an embedded resource of this assembly as text. The name must be the full manifest
        /// resource name; an unknown name gives a null stream, and the StreamReader constructor
        /// then throws.
        /// </summary>
        internal static String LoadTextResource(String name)
        {
            using (StreamReader reader = new StreamReader(typeof(SmartLinkCore).Assembly.GetManifestResourceStream(name)))
                return reader.ReadToEnd();
        }


        /// <summary>
        /// Raises a click from server code. The parameter comes from the args when they carry one,
        /// otherwise from the link's own name and value.
        /// </summary>
        public void SimulateClick(EventArgs e)
        {
            InvertHref = Selected;
            QueryParam param;
            LinkClickEventArgs args = e as LinkClickEventArgs;
            if (args != null && args.QueryParam != null)
            {
                param = args.QueryParam;
            }
            else
            {
                param = new QueryParam(QueryParamName, UriParamValue);
            }
            // InFireLoop is cleared so that FireServerEvent is not skipped when this is called
            // from inside a handler. The finally block restores the caller's value even if a
            // handler throws.
            bool inFireLoop = InFireLoop;
            InFireLoop = false;
            try
            {
                // If load processing has not run yet, the request is processed first, so content
                // is pre-linked and any click in the request is handled before this simulated
                // click.
                if (!defaultProcessingDone)
                {
                    ProcessRequestData();
                }
                // The parameter is toggled through the Visibility container before the event is
                // fired.
                Visibility.FalsifyParam(param, (ISmartLink)Control);
                FireServerEvent(new LinkClickEventArgs(param));
            }
            finally
            {
                InFireLoop = inFireLoop;
            }
        }

        /// <summary>
        /// Adds the content control to its container, hidden, once at load in Visibility mode;
        /// FinalizeLinkedContentControls decides at PreRender whether it is shown. It reads
        /// everything through the control's interface, so Control must implement ISmartLinkControl.
        /// </summary>
        protected virtual void PreLinkContentControls()
        {
            ISmartLinkControl link = (ISmartLinkControl)Control;
            if (link.ContentContainerControl != null && link.IsContentLinked && link.ContentLinkingMode == ContentLinkingMode.Visibility)
            {
                link.ContentControl.Visible = false;
                link.ContentContainerControl.Controls.Add(link.ContentControl);
            }
        }

        protected virtual bool InvertHref
        {
            get
            {
                return _invertedHref;
            }
            set
            {
                _invertedHref = value;
            }
        }

        private bool _invertedHref = false;

        /// <summary>
        /// Starts true and is cleared after the first pre-link, so repeated ProcessRequestData
        /// calls do not add the content control twice.
        /// </summary>
        private bool linkContent = true;
        protected bool LinkContent
        {
            get
            {
                return linkContent;
            }
            set
            {
                linkContent = value;
            }
        }
        /// <summary>
        /// Only the Alternative event model reads the query string here.
        /// </summary>
        protected virtual void ProcessRequestData()
        {
            if (LinkContent)
            {
                PreLinkContentControls();
                LinkContent = false;
            }
            if (EventModel == EventModel.Alternative)
            {
                InvertHref = Selected;
                QueryParam param;
                // Inside a container, the parameter must match both the name and this link's
                // value, because links there share the name. At the root, a match on the name
                // alone counts.
                if (Container != RootContext)
                {
                    param = RootContext.RequestUri.QueryParams[QueryParamName, UriParamValue];
                }
                else
                {
                    param = RootContext.RequestUri.QueryParams[QueryParamName];
                }
                // A link that is already Selected fires even without a parameter. With a null
                // QueryParam, FireServerEvent neither changes Selected nor removes any parameter,
                // but it still runs content linking.
                if (param != null || InvertHref)
                {
                    FireServerEvent(new LinkClickEventArgs(param));
                }
            }
        }

        /// <summary>
        /// Set to true after the handlers of each completed FireServerEvent; nothing here clears
        /// it.
        /// </summary>
        private bool eventFired = false;
        protected bool EventFired
        {
            get
            {
                return eventFired;
            }
            set
            {
                eventFired = value;
            }
        }

        /// <summary>
        /// Re-entry guard for FireServerEvent, also saved and restored by SimulateClick.
        /// </summary>
        private bool inFireLoop = false;
        protected bool InFireLoop
        {
            get
            {
                return inFireLoop;
            }
            set
            {
                inFireLoop = value;
            }
        }

        /// <summary>
        /// The sender is this core, unlike RequestProcessed, whose sender is the control.
        /// </summary>
        protected void FireServerClick(LinkEventArgs args)
        {
            if (_serverClick != null)
            {
                _serverClick(this, args);
            }
        }

        /// <summary>
        /// Returns true at once if a fire is already in progress. Otherwise it raises ServerClick
        /// and the element's event, updates selection and the request URI, links content, and
        /// returns false.
        /// </summary>
        public virtual bool FireServerEvent(EventArgs e)
        {
            if (inFireLoop)
            {
                return true;
            }
            inFireLoop = true;
            try
            {
                LinkEventArgs args = new LinkEventArgs(this, e);
                FireServerClick(args);
                Element.FireServerEvent(args);
                eventFired = true;
                LinkClickEventArgs clickArgs = e as LinkClickEventArgs;
                // Selection changes only when the click carried a parameter: Check toggles, so a
                // selected Check link becomes unselected, and every other behavior sets Selected
                // to true.
                if (clickArgs != null && clickArgs.QueryParam != null)
                {
                    if (Behavior == LinkBehavior.Check)
                    {
                        Selected = !Selected;
                    }
                    else
                    {
                        Selected = true;
                    }
                }

                // The consumed parameter is removed from the request URI unless PassThrough is
                // set. A Radio link removes every value under the name, and other links remove
                // only the exact pair.
                if (clickArgs != null && !PassThrough && clickArgs.QueryParam != null)
                {
                    if (Behavior != LinkBehavior.Radio)
                    {
                        RootContext.RequestUri.QueryParams.Remove(clickArgs.QueryParam);
                    }
                    else
                    {
                        RootContext.RequestUri.QueryParams.Remove(clickArgs.QueryParam.Name);
                    }
                }

                ISmartLinkControl link = (ISmartLinkControl)Control;
                // Content is linked only for a selected link that has both content and a
                // container. Default mode swaps the container's children and tells the container;
                // ContentLinked fires in both modes.
                if (link.IsContentLinked && link.ContentContainerControl != null && Selected)
                {
                    if (link.ContentLinkingMode == ContentLinkingMode.Default)
                    {
                        link.ContentContainerControl.Controls.Clear();
                        link.ContentContainerControl.Controls.Add(link.ContentControl);
                        Container.OnChildControlLoaded(link.ContentControl, false);
                    }
                    FireContentLinked(Control, link, link.ContentControl);
                }
            }
            finally
            {
                // The guard is reset in finally, so a throwing handler does not leave later fires
                // blocked.
                inFireLoop = false;
            }
            return false;
        }

        private ContentLinkedHandler _contentLinked;
        public event ContentLinkedHandler ContentLinked
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _contentLinked += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _contentLinked -= value;
            }
        }

        /// <summary>
        /// Raises ContentLinked, then notifies the content control either through IContentControl
        /// or, failing that, through a public OnContentLinked(Control, ISmartLink) method found by
        /// reflection.
        /// </summary>
        protected void FireContentLinked(Control sender, ISmartLink link, Control contentControl)
        {
            if (_contentLinked != null)
            {
                _contentLinked(sender, new ContentLinkedEventArgs(link, contentControl));
            }
            IContentControl cont = contentControl as IContentControl;
            if (cont != null)
            {
                cont.OnContentLinked(sender, link);
            }
            else
            {
                MethodInfo m = contentControl.GetType().GetMethod("OnContentLinked", new Type[] { typeof(Control), typeof(ISmartLink) });
                if (m != null)
                {
                    // The reflected method is invoked on link.ContentControl; at the only call in
                    // this class, that is the same object as contentControl.
                    m.Invoke(link.ContentControl, new Object[] { sender, link });
                }
            }
        }

        /// <summary>
        /// Only runs when the visibility scope has a container. A Default link passes its exact
        /// name and value, and other behaviors pass the name with a null value.
        /// </summary>
        protected virtual void PrepareCleanUri()
        {
            if (Visibility.Container != null)
            {
                if (Behavior == LinkBehavior.Default)
                {
                    Visibility.Container.CleanUriRecursively(Visibility, new QueryParam(QueryParamName, UriParamValue), false);
                }
                else
                {
                    Visibility.Container.CleanUriRecursively(Visibility, new QueryParam(QueryParamName, (String)null), false);
                }
            }
        }



        /// <summary>
        /// Links in a container with a QueryID share that name and differ by UriParamValue;
        /// otherwise each link uses its own QueryID.
        /// </summary>
        public String QueryParamName
        {
            get
            {
                if (Container != null && Container.QueryID != null)
                {
                    return Container.QueryID;
                }
                return QueryID;
            }
        }

        private String queryID = null;
        /// <summary>
        /// Without an explicit value, the UniqueID of Origin, or of Control when Origin is null, is
        /// returned uncached.
        /// </summary>
        public virtual String QueryID
        {
            get
            {
                if (queryID == null)
                {
                    if (Origin == null)
                    {
                        return Control.UniqueID;
                    }
                    else
                    {
                        return Origin.UniqueID;
                    }


                }
                return queryID;
            }
            set
            {
                queryID = value;
            }
        }

        /// <summary>
        /// Empty by default; a non-empty value is appended to UriParamValue after a plus sign.
        /// </summary>
        public virtual String EventArgument
        {
            get
            {
                return "";
            }
        }


        /// <summary>
        /// The value identifies the link only when the name is shared by a container. For example,
        /// container QueryID "tabs", Control.UniqueID "x" and EventArgument "2" give tabs=x+2.
        /// Without a container QueryID the value starts empty, so an EventArgument "2" gives "+2".
        /// </summary>
        public virtual String UriParamValue
        {
            get
            {
                String s;

                if (Container != null && Container.QueryID != null)
                {
                    if (queryID != null)
                    {
                        s = queryID;
                    }
                    else
                    {
                        s = Control.UniqueID;
                    }
                }
                else
                {
                    s = "";
                }

                if (EventArgument != "")
                {
                    s += "+" + EventArgument;
                }
                return s;
            }
        }

        /// <summary>
        /// These overloads fill in the missing baseUrl or clicked state, the latter defaulting to
        /// the current Selected.
        /// </summary>
        internal String BuildHRef(String attributes, bool clicked)
        {
            return BuildHRef(attributes, null, clicked);
        }

        internal String BuildHRef(String attributes, String baseUrl)
        {
            return BuildHRef(attributes, baseUrl, Selected);
        }
        /// <summary>
        /// Delegates to the control when it implements ISmartLinkControl; otherwise it resolves
        /// against the naming container.
        /// </summary>
        public String ResolveBaseUrl(String url)
        {
            ISmartLinkControl control = Control as ISmartLinkControl;
            if (control != null)
            {
                return control.ResolveBaseUrl(url);
            }
            else
            {
                return Control.NamingContainer.ResolveUrl(url);
            }
        }

        /// <summary>
        /// Builds the href from a new _UriBuilder made from the context URI. It returns StaticUrl
        /// when one is set, and null when there is no context URI.
        /// </summary>
        internal String BuildHRef(String attributes, String baseUrl, bool clicked)
        {
            if (StaticUrl != null)
            {
                return StaticUrl;
            }
            if (SmartLinkContext.Uri == null)
            {
                return null;
            }
            _UriBuilder uri;
            uri = new _UriBuilder(SmartLinkContext.Uri);
            // A given baseUrl replaces the path, and the root context decides whether the result
            // is made relative.
            if (baseUrl != null)
            {
                uri.MakeRelative = RootContext.RelativeUrlBase;
                uri.Path = ResolveBaseUrl(baseUrl);
            }
            QueryParam param = new QueryParam(QueryParamName, UriParamValue, attributes);
            if (Behavior == LinkBehavior.Default)
            {
                // A Default link inside a container removes every parameter matching its own, then
                // appends it. At the root, every parameter with the name is removed first.
                if (Container != RootContext)
                {
                    int index;
                    while ((index = uri.QueryParams.IndexOf(param)) != -1)
                    {
                        uri.QueryParams.RemoveAt(index);
                    }
                }
                else
                {
                    uri.QueryParams.Remove(param.Name);
                }
                uri.QueryParams.Add(param);
            }
            else if (Behavior == LinkBehavior.Radio)
            {
                // Radio leaves a single parameter under the name, holding this link's value.
                uri.QueryParams.Replace(param);
            }
            else
            {
                // For other behaviors, when clicked differs from the initial state the parameter
                // is dropped, so following the href goes back. For example, a link that started
                // unselected and is now selected gets an href without its parameter. Otherwise the
                // parameter is moved or added to the end.
                if (InitialClickState == true && clicked == false || InitialClickState == false && clicked == true)
                {
                    uri.QueryParams.Remove(param);
                }
                else
                {
                    int index = uri.QueryParams.IndexOf(param);
                    if (index == -1)
                    {
                        uri.QueryParams.Add(param);
                    }
                    else
                    {
                        uri.QueryParams.RemoveAt(index);
                        uri.QueryParams.Add(param);
                    }
                }
            }
            return (uri.Uri.ToString());
        }


        /// <summary>
        /// Virtual entry point used by HRef and ConstructAttributedHRef(attribute); by default it
        /// builds with the current Selected state.
        /// </summary>
        protected virtual String BuildHRef(String attributes)
        {
            return BuildHRef(attributes, Selected);
        }
    }
}
