using System.Xml;
using GarsaVia.Web.UI.SmartLinks;
using Xunit;

namespace SmartLinks.Tests
{
	public class NodesTests
	{
		[Fact]
		public void AddedAndInsertedNodesLandUnderTheirParent()
		{
			MenuLink link = new MenuLink();
			link.InitCore(null);
			IHierarchicalLinkNode root = link.RootNode;
			IHierarchicalLinkNode file = root.Nodes.Add();
			IHierarchicalLinkNode edit = root.Nodes.Add();
			IHierarchicalLinkNode quit = file.Nodes.Add();

			file.Nodes.Remove(quit);
			edit.Nodes.Add(quit);
			Assert.Same(edit, quit.Parent);
			Assert.Same(quit, edit.Nodes[0]);

			edit.Nodes.Remove(quit);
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
			foreach (XmlElement item in menu.GetElementsByTagName("item"))
				expected += "created " + item.GetAttribute("id") + ";bound " + item.GetAttribute("id") + ";";
			Assert.Equal(expected, events);
		}
	}
}
