/*
 * Unit tests of a menu link's in-memory node tree, covering moving nodes between parents, the
 * order of binding events, the single default node, and restoring a node from saved state. They
 * also cover inherited lookups that find nothing, toggling query parameters, and relative links
 * under a cookieless session. Most tests create a MenuLink and call InitCore(null) before they
 * touch RootNode.
 */
using System;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Xml;
using GarsaVia.Web.UI.SmartLinks;
using Xunit;

namespace SmartLinks.Tests
{
	public class NodesTests
	{
		/// <summary>
		/// A layout manager type declared in the test assembly, not in the library.
		/// </summary>
		class ColumnLayout : MenuLink.VerticalLayoutManager { }

		[Fact]
		public void AddedAndInsertedNodesLandUnderTheirParent()
		{
			MenuLink link = new MenuLink();
			link.InitCore(null);
			IHierarchicalLinkNode root = link.RootNode;
			IHierarchicalLinkNode file = root.Nodes.Add();
			IHierarchicalLinkNode edit = root.Nodes.Add();
			IHierarchicalLinkNode quit = file.Nodes.Add();

			// Insert throws while the node is still in its old parent's list, so it is removed
			// first. Remove leaves Parent set, which Insert needs because it rejects a node with
			// no parent.
			file.Nodes.Remove(quit);
			edit.Nodes.Add(quit);
			Assert.Same(edit, quit.Parent);
			Assert.Same(quit, edit.Nodes[0]);

			edit.Nodes.Remove(quit);
			// Index 1 places the node between file and edit, since Insert passes the index
			// straight to the list.
			root.Nodes.Insert(1, quit);
			Assert.Same(root, quit.Parent);
			Assert.Same(quit, root.Nodes[1]);
		}

		[Fact]
		public void BindingRaisesNodeCreatedBeforeEachNodesNodeDataBound()
		{
			MenuLink link = new MenuLink();
			link.InitCore(null);
			string events = "";
			link.NodeCreated += delegate(object sender, HierarchicalLinkNodeEventArgs e)
				{ events += "created " + ((XmlElement)e.Node.DataItem).GetAttribute("id") + ";"; };
			link.NodeDataBound += delegate(object sender, HierarchicalLinkNodeEventArgs e)
				{ events += "bound " + ((XmlElement)e.Node.DataItem).GetAttribute("id") + ";"; };
			link.XmlDataSource = ExampleTests.MenuXml;
			link.DataBind();

			XmlDocument menu = new XmlDocument();
			menu.Load(ExampleTests.MenuXml);
			// The root node takes the document element: binding binds it but does not create it.
			string expected = "bound ;";
			// GetElementsByTagName returns item elements in document order, so this expects each
			// node to be created and then bound, parent before its children.
			foreach (XmlElement item in menu.GetElementsByTagName("item"))
				expected += "created " + item.GetAttribute("id") + ";bound " + item.GetAttribute("id") + ";";
			Assert.Equal(expected, events);
		}

		[Fact]
		public void DefaultSetToFalseClearsOnlyItsOwnNode()
		{
			MenuLink link = new MenuLink();
			link.InitCore(null);
			IHierarchicalLinkNode file = link.RootNode.Nodes.Add(), edit = link.RootNode.Nodes.Add();
			file.QueryID = "file";
			edit.QueryID = "edit";

			file.Default = true;
			// Edit is not the default, so setting false leaves file recorded as the default.
			edit.Default = false;
			Assert.Equal("file", link.DefaultNodeID);
			// File is now the default, so the setter clears the core's DefaultNodeID.
			file.Default = false;
			Assert.Null(link.DefaultNodeID);
		}

		[Fact]
		public void LayoutManagerOfAnotherAssemblyComesBackFromTheSavedState()
		{
			MenuLink link = new MenuLink();
			link.InitCore(null);
			IMenuLinkNode file = (IMenuLinkNode)link.RootNode.Nodes.Add(), copy = (IMenuLinkNode)link.RootNode.Nodes.Add();
			file.LayoutManager = new ColumnLayout();

			// The copy can only get its layout manager from the dictionary that file saved.
			copy.Load(file.Save());
			Assert.IsType<ColumnLayout>(copy.LayoutManager);
		}

		[Fact]
		public void InheritedValueFoundNowhereGivesTheDefaultEachTime()
		{
			MenuLink link = new MenuLink();
			link.InitCore(null);
			IHierarchicalLinkNode file = link.RootNode.Nodes.Add();

			// Nothing supplies Tip, so the inherited Eval caches a null miss. The second call
			// checks that the cached miss still gives the default.
			Assert.Equal("none", file.GetValue("Tip", "none", true));
			Assert.Equal("none", file.GetValue("Tip", "none", true));
		}

		[Fact]
		public void CheckLinkRemovesItsParameterFromTheAddressWhenPresentAndAddsItWhenAbsent()
		{
			HttpContext context = new HttpContext(new HttpRequest("", "http://localhost/Board.aspx?In=1", "In=1"), new HttpResponse(TextWriter.Null));
			ISmartLinkContainer root = RootContext.GetContext(context, new Page());

			// Check toggles the parameter: In=1 is already in the request query and is removed,
			// while Out=1 is absent and is added.
			SmartLinkContainerCore.FalsifyQueryParam(root, new QueryParam("In", "1"), LinkBehavior.Check);
			SmartLinkContainerCore.FalsifyQueryParam(root, new QueryParam("Out", "1"), LinkBehavior.Check);
			Assert.Equal("Out=1", root.Uri.Query);
		}

		[Fact]
		public void CookielessLinkOfAQueryAloneStaysOnTheSamePage()
		{
			// The session segment in the path must not change a link that is only a query string.
			Assert.Equal("?Menu=file", SmartLinkUtils.MakeRelative(new Uri("http://localhost/app/(s1)/Board.aspx"), true, "?Menu=file"));
		}
	}
}
