using System;
using System.IO;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using GarsaVia.Web.UI.SmartLinks;

namespace SmartLinks.Tests
{
	/// <summary>
	/// Runs a page holding a MenuLink bound to an XML file inside an ASP.NET application whose
	/// folder is the test output, where the build puts the client scripts under SmartLinks/; the
	/// application loads its assemblies from its bin/.
	/// </summary>
	public class MenuPageHost : MarshalByRefObject
	{
		static MenuPageHost host;

		public static MenuPageHost Instance
		{
			get
			{
				if (host == null)
				{
					string dir = Path.GetDirectoryName(typeof(MenuPageHost).Assembly.Location);
					Directory.CreateDirectory(Path.Combine(dir, "bin"));
					foreach (string dll in Directory.GetFiles(dir, "*.dll"))
						File.Copy(dll, Path.Combine(Path.Combine(dir, "bin"), Path.GetFileName(dll)), true);
					host = (MenuPageHost)ApplicationHost.CreateApplicationHost(typeof(MenuPageHost), "/", dir);
				}
				return host;
			}
		}

		/// <summary>
		/// Requests Menu.aspx with the query; gives the response and the Target ServerClick got.
		/// </summary>
		public string[] Get(string xml, string query)
		{
			string file = Path.GetTempFileName();
			File.WriteAllText(file, xml);
			try
			{
				StringWriter output = new StringWriter();
				HttpContext context = new HttpContext(new SimpleWorkerRequest("Menu.aspx", query, output));
				HttpContext.Current = context;
				MenuPage page = new MenuPage(file);
				((IHttpHandler)page).ProcessRequest(context);
				context.Response.Flush();
				return new string[] { output.ToString(), page.Clicked };
			}
			finally
			{
				HttpContext.Current = null;
				File.Delete(file);
			}
		}
	}

	public class MenuPage : Page
	{
		public string Clicked;
		MenuLink menu = new MenuLink();
		string xmlFile;

		public MenuPage(string xmlFile)
		{
			this.xmlFile = xmlFile;
			AppRelativeVirtualPath = "~/Menu.aspx";
		}

		protected override void FrameworkInitialize()
		{
			base.FrameworkInitialize();
			HtmlForm form = new HtmlForm();
			Controls.Add(form);
			menu.ID = "Menu";
			menu.DataKeyField = "id";
			menu.TargetField = "Target";
			menu.LeafNodeNormal = new TextTemplate();
			menu.ServerClick += new LinkEventHandler(OnServerClick);
			form.Controls.Add(menu);
		}

		protected override void OnLoad(EventArgs e)
		{
			menu.XmlDataSource = xmlFile;
			menu.DataBind();
			base.OnLoad(e);
		}

		void OnServerClick(object sender, LinkEventArgs e)
		{
			Clicked = e.Link.Target;
		}

		/// <summary>
		/// An item template showing the node's Text, as markup with Container.Eval("Text") would.
		/// </summary>
		class TextTemplate : ITemplate
		{
			public void InstantiateIn(Control container)
			{
				Literal text = new Literal();
				text.DataBinding += delegate { text.Text = "<b>" + ((MenuLink.INodeTemplateContainer)container).Eval("Text") + "</b>"; };
				container.Controls.Add(text);
			}
		}
	}
}
