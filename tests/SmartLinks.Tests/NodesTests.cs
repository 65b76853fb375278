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
	}
}
