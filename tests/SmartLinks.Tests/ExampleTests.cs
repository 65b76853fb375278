using System.IO;
using System.Net;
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

		[Fact]
		public void PageScriptNamesEveryItemOfTheXmlFile()
		{
			XmlDocument menu = new XmlDocument();
			menu.Load(Path.Combine(Path.GetDirectoryName(typeof(ExampleTests).Assembly.Location),
				"../../../../001_GarsaViaWebUISmartLinks/example/menu.xml"));

			Assert.Equal("(sllmh" + Tree(menu.DocumentElement) + ")", MenuLinkTests.ScriptTree(Get("Default.aspx")));
		}

		[Fact]
		public void ClickUrlFromThePageRaisesServerClickWithTheItemsTarget()
		{
			string url = Regex.Match(Get("Default.aspx"), "_\\d+\\(\"Staff.csv\",\"([^\"]+)\"").Groups[1].Value;

			Assert.Contains("<span id=\"Clicked\">fileRecent2</span>", Get(url));
		}
	}
}
