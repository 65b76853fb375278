/*
 * Acts as the root of the container hierarchy for one request. GetContext stores it in
 * HttpContext.Items, so the code in that request shares one instance; with no HttpContext, a
 * single static design-time instance with no URIs is used. It holds the clean and request URI
 * builders, the resource folder, counters for client-side names and slots, and a registry of
 * script blocks that stay pending until a placeholder control or the response writes them. As the
 * top container, its Container is null and its Visibility is itself, and cleaning stops at its own
 * URI and the controls below the page.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.ComponentModel;
	using System.IO;
	using System.Collections;
	using System.Collections.Specialized;
	using System.Runtime.CompilerServices;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Xml.Serialization;
	using System.Configuration;

	public class RootContext :
		IRootContext,
		IClientSideScriptingSupport
	{
		#region DesignTimeContext

		/// <summary>
		/// Static, so every design-time caller in the AppDomain shares it.
		/// </summary>
		private static RootContext designTimeContext = null;

		/// <summary>
		/// The position of a string in this list is its index in the client-side sls array.
		/// </summary>
		private ArrayList renderedStrings = new ArrayList();

		#endregion

		#region CheckFile

		/// <summary>
		/// Maps the folder plus the name to a physical path, after removing any cookieless session
		/// segment, and throws if no file is there. It needs a live request.
		/// </summary>
		public void CheckFile(string name)
		{
			string path = SmartLinksFolder + name;

			if (HttpContext.Session != null && HttpContext.Session.IsCookieless)
				path = SmartLinkUtils.CleanUrlFromSessionID(path);

			path = HttpContext.Request.MapPath(path);

			if (!File.Exists(path))
				throw new Exception("Couldn't find file required. Path: " + path);
		}

		#endregion CheckFile

		#region RenderString

		/// <summary>
		/// Writes the assignment only the first time a text is seen. For example, "a" writes
		/// sls[0]="a"; and returns 0, while a second "a" returns 0 without writing. The text goes
		/// between the quotes unchanged.
		/// </summary>
		public int RenderString(string text, HtmlTextWriter writer)
		{
			int index = renderedStrings.IndexOf(text);
			if (index == -1)
			{
				index = renderedStrings.Add(text);
				writer.Write("sls[" + index + "]=\"" + text + "\";");
			}

			return index;
		}

		#endregion RenderString

		#region SmartLinksFolder;

		/// <summary>
		/// Set in the constructor from the SmartLinksFolder app setting, or else from a default
		/// folder named after the assembly version with its dots changed to underscores.
		/// </summary>
		private string smartLinksFolder;
		public string SmartLinksFolder
		{
			get
			{
				return smartLinksFolder;
			}
		}

		#endregion

		#region ScriptLoaderUrl

		private string scriptLoaderUrl = null;
		/// <summary>
		/// Built on first read: the folder is resolved against the page, the SmartLinksGSASPX
		/// setting is appended and the session segment is stripped. A script block that sets slg is
		/// registered at the same time. After that the cached field is no longer null, so the block
		/// is registered only once.
		/// </summary>
		public string ScriptLoaderUrl
		{
			get
			{
				if (scriptLoaderUrl == null)
				{
					scriptLoaderUrl = rootControl.Page.ResolveUrl(SmartLinksFolder);
					scriptLoaderUrl += ConfigurationSettings.AppSettings["SmartLinksGSASPX"];

					if (HttpContext.Session != null && HttpContext.Session.IsCookieless)
						scriptLoaderUrl = SmartLinkUtils.CleanUrlFromSessionID(scriptLoaderUrl);

					RegisterScriptBlock("scriptLoader", "<script language=\"javascript\"><!--\n" +
						"slg='" + scriptLoaderUrl + "'\n" + "//--></script>");
				}

				return scriptLoaderUrl;
			}
		}

		#endregion

		#region AllocateClientSideName

		private int clientSideNameIndex = 0;
		/// <summary>
		/// Returns "_0", "_1" and so on, unique within this context.
		/// </summary>
		public string AllocateClientSideName()
		{
			return "_" + (clientSideNameIndex++);
		}

		#endregion

		#region IClientSideScriptingSupport.AllocateInstanceSlot

		private int clientSideInstanceSlot = 0;
		/// <summary>
		/// Slots count up from 0 within this context, and GetInstanceExpression turns slot 3 into
		/// "sli[3]".
		/// </summary>
		int IClientSideScriptingSupport.AllocateInstanceSlot()
		{
			return clientSideInstanceSlot++;
		}

		#endregion

		#region IClientSideScriptingSupport.GetInstanceExpression

		string IClientSideScriptingSupport.GetInstanceExpression(int slot)
		{
			return "sli[" + slot  + "]";
		}

		#endregion

		#region LinkCssFile

		StringCollection cssFilesLinked = new StringCollection();
		/// <summary>
		/// Skips a null or empty source and writes each distinct href at most once per context.
		/// </summary>
		public void LinkCssFile(string src, HtmlTextWriter writer)
		{
			if (src == null || src == string.Empty || cssFilesLinked.Contains(src))
				return;

			writer.Write("<link rel=\"stylesheet\" type=\"text/css\" href=\"" + src + "\">");
			cssFilesLinked.Add(src);
		}

		#endregion

		#region RelativeUrlBase

		System.Uri relativeUrlBase;
		public System.Uri RelativeUrlBase
		{
			get
			{
				return relativeUrlBase;
			}
		}

		#endregion

		#region FalsifyParam

		/// <summary>
		/// Starts the parameter toggle at the page, which updates the URI of each nested container.
		/// </summary>
		public void FalsifyParam(QueryParam param, object theway)
		{
			SmartLinkContainerCore.FalsifyQueryParam(this, param, theway);
		}

		#endregion FalsifyParam

		#region Script Registration

		/// <summary>
		/// renderedScripts holds the keys already written, and scripts holds the pending blocks in
		/// the order they were registered.
		/// </summary>
		StringCollection renderedScripts = new StringCollection();
		OrderedDictionary scripts = new OrderedDictionary();

		public void RegisterScriptBlock(string key, string code)
		{
			RegisterScriptBlock(key, (object)code);
		}

		public void RegisterScriptBlock(string key, GetStringDelegate code)
		{
			RegisterScriptBlock(key, (object)code);
		}

		/// <summary>
		/// A null key or code throws. A key that has already been rendered is ignored, and a key
		/// that is already pending keeps its first code.
		/// </summary>
		private void RegisterScriptBlock(string key, object code)
		{
			if (key == null || code == null)
				throw new ArgumentException();

			if (renderedScripts.Contains(key))
				return;

			if (scripts.Contains(key))
			{
				if (code is string && (string)code == key && (string)scripts[key] == string.Empty)
					counter--;

				else
					counter++;
				return;
			}
			
			else if (code is string && (string)code == string.Empty)
				counter++;

			// Inserted before the first pending block, so it is written ahead of it. After it has
			// been rendered it is never added again.
			if (!scripts.Contains("smartlinks") && !renderedScripts.Contains("smartlinks"))
				scripts["smartlinks"] = new GetStringDelegate(GetScript);

			scripts[key] = code;
		}

		int counter = 0;

		private string GetScript()
		{
			return  "";
		}

		private Control scriptPlaceHolder = null;
		/// <summary>
		/// Once a placeholder is set, the parameterless RenderScriptBlocks writes nothing, and
		/// output waits for the placeholder's Render.
		/// </summary>
		public void RegisterScriptPlaceHolder(Control ctrl)
		{
			scriptPlaceHolder = ctrl;
		}

		/// <summary>
		/// Writes the pending blocks in registration order and runs delegates only at this point.
		/// It then records their keys as rendered and clears the pending list, so registering those
		/// keys again has no effect.
		/// </summary>
		public void RenderScriptBlocks(TextWriter writer)
		{
			foreach (string key in scripts.Keys)
			{
				object code = scripts[key];
				if (code is GetStringDelegate)
					writer.Write(((GetStringDelegate)code).Invoke());
				else
					writer.Write((string)code);

				renderedScripts.Add(key);
			}

			scripts.Clear();
		}

		/// <summary>
		/// Writes straight to the response, but only when no placeholder control has been
		/// registered.
		/// </summary>
		public void RenderScriptBlocks()
		{
			if (scriptPlaceHolder != null)
				return;

			foreach (string key in scripts.Keys)
			{
				object code = scripts[key];
				if (code is GetStringDelegate)
					HttpContext.Response.Write(((GetStringDelegate)code).Invoke());
				else
					HttpContext.Response.Write((string)code);

				renderedScripts.Add(key);
			}

			scripts.Clear();
		}

		#endregion

		#region RestrictedParams

		void ISmartLinkContainer.OnChildControlLoaded(Control ctrl, bool fireOnContainerLoad) {}
		/// <summary>
		/// The root restricts no parameters.
		/// </summary>
		public IList RestrictedParams
		{
			get
			{
				return null;
			}
		}

		#endregion

		#region ContentContainer

		/// <summary>
		/// The root has no content container, and the setter is ignored. Cores that have no content
		/// container ID fall back to their parent, so the chain ends here with null.
		/// </summary>
		public Control ContentContainerControl
		{
			get
			{
				return null;
			}

			set
			{
			}
		}

		public string ContentContainer
		{
			get
			{
				return null;
			}

			set
			{
			}
		}

		#endregion

		#region FireBubbledEvent

		/// <summary>
		/// Raises LinkClick with the link and returns false to the container core that forwarded
		/// the event.
		/// </summary>
		public bool FireBubbledEvent(ISmartLinkControl link, EventArgs e)
		{
			OnLinkClick(link, e);
			return false;
		}

		#endregion

		#region LinkClick

		LinkEventHandler linkClick;

		protected void OnLinkClick(ISmartLinkControl link, EventArgs e)
		{
			if (linkClick != null)
				linkClick(this, new LinkEventArgs(link, e));
		}

		/// <summary>
		/// The synchronized accessors lock on this instance while handlers are added or removed.
		/// </summary>
		public event LinkEventHandler LinkClick
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				linkClick += value;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				linkClick -= value;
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

		#region Visibility

		/// <summary>
		/// Returns itself and ignores assignments. Cores with inherited scope climb their parents
		/// until they reach this.
		/// </summary>
		public ISmartLinkContainer Visibility
		{
			get
			{
				return this;
			}

			set
			{
			}
		}

		public VisibilityScope Scope
		{
			get
			{
				return VisibilityScope.Local;
			}

			set
			{
			}
		}

		#endregion

		#region FixResponseEncoding

		/// <summary>
		/// Unless SmartLinks_DetectResponseEncoding is "False", this applies only to non-Gecko user
		/// agents whose browser major version is 4 or lower. It takes the first Accept-Charset
		/// entry, so "ISO-8859-1, utf-8" selects ISO-8859-1. Any exception, such as an unknown
		/// charset name, is swallowed and the encoding stays as it was.
		/// </summary>
		private void FixResponseEncoding()
		{
			try
			{
				if (ConfigurationSettings.AppSettings["SmartLinks_DetectResponseEncoding"] == "False")
					return;

				if (httpContext.Request.UserAgent == null ||
					httpContext.Request.UserAgent.IndexOf("Gecko") != -1)
				{
					return;
				}

				if (httpContext.Request.Browser == null || httpContext.Request.Browser.MajorVersion > 4)
					return;

				string charSet = httpContext.Request.Headers["Accept-Charset"];
				if (charSet == null || charSet == string.Empty)
					return;

				httpContext.Response.ContentEncoding = System.Text.Encoding.GetEncoding(charSet.Split(',')[0].Trim());
			}
			catch
			{
			}
		}

		#endregion

		#region Constructors

		private HttpContext httpContext;
		private Control rootControl;
		/// <summary>
		/// Both builders start from the same URL and cut position. CleanUri changes cleanUri,
		/// exposed as Uri, while RequestUri is left as constructed.
		/// </summary>
		private _UriBuilder requestUri, cleanUri;

		/// <summary>
		/// With a null HttpContext nothing else is set up, which gives the design-time instance.
		/// </summary>
		private RootContext(HttpContext httpContext, Control rootControl)
		{
			this.rootControl = rootControl;
			this.httpContext = httpContext;

			if (this.httpContext != null)
			{
				FixResponseEncoding();

				if (rootControl == null)
					throw new ArgumentException("RootControl argument can't be null (Nothing)");

				string url = httpContext.Request.Url.ToString();
				int i = url.IndexOf('?');
				if (i != -1)
					i = url.LastIndexOfAny(new char[]{'\\', '/'}, i);
				else
					i = url.LastIndexOfAny(new char[]{'\\', '/'});

				i += 1;

				cleanUri = new _UriBuilder(i, this.httpContext.Request.Url);
				requestUri = new _UriBuilder(i, this.httpContext.Request.Url);
				relativeUrlBase = new System.Uri(url.Substring(0, i));

				smartLinksFolder = ConfigurationSettings.AppSettings["SmartLinksFolder"];
				if (smartLinksFolder == null)
				{
					smartLinksFolder = "~/SmartLinks/" + SmartLinkUtils.Version.Replace('.', '_') + "/";
				}
			}
		}

		#endregion

		#region Control

		public Control Control
		{
			get
			{
				return rootControl;
			}
		}

		#endregion

		#region QueryID

		string queryID = null;
		public string QueryID
		{
			get
			{
				return queryID;
			}

			set
			{
				queryID = value;
			}
		}

		#endregion QueryID

		#region GetContext

		/// <summary>
		/// The context is cached in Items under the IRootContext type, so later calls in the same
		/// request get the stored instance, and the page from the first call becomes its root
		/// control.
		/// </summary>
		public static IRootContext GetContext(HttpContext httpContext, Page page)
		{
			if (httpContext == null)
			{
				if (designTimeContext == null)
				{
					designTimeContext = new RootContext(null, null);
				}

				return designTimeContext;
			}

			IRootContext context = (IRootContext)httpContext.Items[typeof(IRootContext)];
			if (context == null)
			{
				httpContext.Items.Add(typeof(IRootContext), context = new RootContext(httpContext, page));
			}

			return context;
		}

		#endregion

		#region CleanUri

		public virtual void CleanUri(QueryParam param, bool replace)
		{
			_UriBuilder.CleanUri(Uri, param, replace);
		}

		#endregion

		#region CleanUriRecursively

		/// <summary>
		/// The root has no parent, so the walk ends here. The exclude argument is the child branch
		/// that started the call, and it is not visited again.
		/// </summary>
		public virtual void CleanUriRecursively(ISmartLinkContainer exclude, QueryParam param, bool replace)
		{
			CleanUri(param, replace);
			CleanChildUriRecursively(exclude, param, replace);
		}

		#endregion

		#region CleanChildUriRecursively

		/// <summary>
		/// Starts at the page and walks every child control except the excluded branch.
		/// </summary>
		public virtual void CleanChildUriRecursively(ISmartLinkContainer exclude, QueryParam param, bool replace)
		{
			SmartLinkContainerCore.CleanChildUri(Control, exclude, param, replace);
		}

		#endregion CleanChildUriRecursively

		#region InheritVisibility
		
		public bool InheritVisibility
		{
			get
			{
				return false;
			}

			set
			{
			}
		}

		#endregion

		#region RequestUri

		public _UriBuilder RequestUri
		{
			get
			{
				return requestUri;
			}
		}

		#endregion

		#region Uri

		public _UriBuilder Uri
		{
			get
			{
				return cleanUri;
			}
		}

		#endregion

		#region HttpContext

		public HttpContext HttpContext
		{
			get
			{
				return httpContext;
			}
		}

		#endregion

		#region Container

		/// <summary>
		/// A null parent marks the top of the container chain.
		/// </summary>
		public ISmartLinkContainer Container
		{
			get
			{
				return null;
			}
		}

		#endregion
	}
}
