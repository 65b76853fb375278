using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using Xunit;

namespace SmartLinks.Tests
{
	/// <summary>
	/// The library's example page, served by "bash start.sh example".
	/// </summary>
	public class ExampleTests
	{
		const string Site = "http://127.0.0.1:8081/";

		/// <summary>The example's menu.xml, which the test pages bind too.</summary>
		internal static readonly string MenuXml = Path.Combine(Path.GetDirectoryName(typeof(ExampleTests).Assembly.Location),
			"../../../../GarsaVia.Web.UI.SmartLinks/example/menu.xml");

		static string Get(string url)
		{
			using (WebClient client = new WebClient())
				return client.DownloadString(Site + url);
		}

		static string Tree(XmlNode node)
		{
			string tree = "";
			foreach (XmlNode item in node.ChildNodes)
				if (item.NodeType == XmlNodeType.Element)
					tree += "(" + item.Attributes["Text"].Value + Tree(item) + ")";
			return tree;
		}

		/// <summary>
		/// The node tree of the client script, as "(first string argument, children...)" for each
		/// node constructor call of the structure the menu is created with.
		/// </summary>
		static string ScriptTree(string page)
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
		public void PageScriptNamesEveryItemOfTheXmlFile()
		{
			XmlDocument menu = new XmlDocument();
			menu.Load(MenuXml);

			Assert.Equal("(sllmh" + Tree(menu.DocumentElement) + ")", ScriptTree(Get("Default.aspx")));
		}

		[Fact]
		public void ClickUrlFromThePageRaisesServerClickWithTheItemsTarget()
		{
			string url = Regex.Match(Get("Default.aspx"), "_\\d+\\(\"Staff.csv\",\"([^\"]+)\"").Groups[1].Value;

			Assert.Contains("<span id=\"Clicked\">fileRecent2</span>", Get(url));
		}

		[Fact]
		public void ClickOnAnItemNoLongerInTheMenuRaisesNothing()
		{
			Assert.Contains("<span id=\"Clicked\"></span>", Get("Default.aspx?Menu=gone"));
		}
	}
}
