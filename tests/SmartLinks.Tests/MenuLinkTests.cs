using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace SmartLinks.Tests
{
	public class MenuLinkTests
	{
		const string Xml = "<menu>" +
			"<item id='file' Text='File' Target='fileMenu'>" +
				"<item id='open' Text='Open' Target='fileOpen' />" +
				"<item id='recent' Text='Recent' Target='fileRecent'><item id='r1' Text='Report.txt' Target='fileRecent1' /></item>" +
			"</item>" +
			"<item id='quit' Text='Quit' Target='fileQuit' />" +
			"</menu>";

		/// <summary>
		/// The node tree of the client script, as "(first string argument, children...)" for each
		/// node constructor call of the structure the menu is created with.
		/// </summary>
		public static string ScriptTree(string page)
		{
			string structure = Regex.Match(page, @"var _\d+=(_\d+\(.*?\));\n").Groups[1].Value;
			StringBuilder tree = new StringBuilder();
			bool named = true;
			foreach (Match token in Regex.Matches(structure, "\"(?:[^\"\\\\]|\\\\.)*\"|[()]"))
			{
				if (token.Value == "(")
					named = false;
				else if (token.Value != ")" && named)
					continue;
				else if (token.Value != ")")
					named = true;
				tree.Append(token.Value.Trim('"'));
			}
			return tree.ToString();
		}

		[Fact]
		public void ScriptHoldsEachItemWithItsChildrenUnderIt()
		{
			string page = MenuPageHost.Instance.Get(Xml, "")[0];

			Assert.Equal("(sllmh(File(Open)(Recent(Report.txt)))(Quit))", ScriptTree(page));
			Assert.Contains("src=\"/SmartLinks/1_0_0_0/MenuLink.js\"", page);
		}

		[Fact]
		public void QueryStringClickRaisesServerClickWithTheNodesTarget()
		{
			Assert.Equal("fileRecent1", MenuPageHost.Instance.Get(Xml, "Menu=r1")[1]);
		}

		[Fact]
		public void ClickOnAnItemNoLongerInTheMenuRaisesNothing()
		{
			Assert.Null(MenuPageHost.Instance.Get(Xml, "Menu=gone")[1]);
		}
	}
}
