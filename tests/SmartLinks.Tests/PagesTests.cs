/*
 * Fetches the served test pages over HTTP and checks their rendered markup and script. The tests
 * cover the event log order, script order and clicks for four menus on one page, and a user
 * control menu reached by a link and by a postback. They also check escaping inside script strings
 * and data-bound links on a page without session state.
 */
using System.Collections.Specialized;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace SmartLinks.Tests
{
	/// <summary>
	/// The library's test pages in pages/, served by test.sh as the example is.
	/// </summary>
	public class PagesTests
	{
		const string Site = "http://127.0.0.1:8084/";

		static string Get(string url)
		{
			using (WebClient client = new WebClient())
				return client.DownloadString(Site + url);
		}

		[Fact]
		public void RequestProcessedFollowsServerClickOncePerRequest()
		{
			// A single click URL must log ServerClick and then RequestProcessed, each once.
			Assert.Contains("<span id=\"Log\">ServerClick Menu1 fileRecent2;RequestProcessed Menu1;</span>",
				Get("Menus.aspx?Menu1=fileRecent2"));
		}

		[Fact]
		public void ScriptPlaceHolderWritesTheScriptsOfFourMenusInOrderAndEachMenuTakesItsClick()
		{
			string page = Get("Menus.aspx");
			// These four markers must appear in this order; on failure the message lists their
			// positions.
			int[] at = { page.IndexOf("slg="), page.IndexOf("SmartLinks.js"), page.IndexOf("MenuLink.js"), page.IndexOf("sls[") };
			Assert.True(0 <= at[0] && at[0] < at[1] && at[1] < at[2] && at[2] < at[3], string.Join(" ", at));

			// Each click URL names its own menu's parameter, and following it must raise that
			// menu's ServerClick.
			MatchCollection clicks = Regex.Matches(page, "\"Staff.csv\",\"(Menus.aspx\\?(Menu\\d)=[^\"]+)\"");
			Assert.Equal(4, clicks.Count);
			foreach (Match click in clicks)
				Assert.Contains("ServerClick " + click.Groups[2].Value + " fileRecent2;", Get(click.Groups[1].Value));
		}

		[Fact]
		public void UserMenuLinkControlRendersAndRaisesServerClickFromALinkAndFromAPostBack()
		{
			string page = Get("UserMenu.aspx");
			Assert.Contains("<span id=\"Clicked\">fileRecent2</span>",
				Get(Regex.Match(page, "\"Staff.csv\",\"(UserMenu.aspx\\?Linked=[^\"]+)\"").Groups[1].Value));

			NameValueCollection post = new NameValueCollection();
			// The form post reuses the page's view state and the first __doPostBack target, with
			// viewAudit as the event argument.
			post["__VIEWSTATE"] = Regex.Match(page, "id=\"__VIEWSTATE\" value=\"([^\"]*)\"").Groups[1].Value;
			post["__EVENTTARGET"] = Regex.Match(page, "__doPostBack\\('([^']+)'").Groups[1].Value;
			post["__EVENTARGUMENT"] = "viewAudit";
			using (WebClient client = new WebClient())
				Assert.Contains("<span id=\"Clicked\">viewAudit</span>",
					Encoding.UTF8.GetString(client.UploadValues(Site + "UserMenu.aspx", post)));
		}

		[Fact]
		public void ItemTextBackslashesAndTemplateLineBreaksAreEscapedInTheScript()
		{
			string page = Get("Shares.aspx");
			// In this verbatim string each backslash stands for itself, so the item text's
			// backslashes must appear doubled in the script.
			Assert.Contains(@"(""\\\\server\\staff"",", page);
			Assert.Contains(@"=""<div>\n"";", page);
		}

		[Fact]
		public void PageWithoutSessionStateLinksItemsUnderTheirDataBoundRoot()
		{
			// Without a session, StaticUrl passes false as the cookieless flag to MakeRelative,
			// and the link must still carry its data-bound root.
			Assert.Contains("\"shares/staff?Menu=staff\"", Get("NoSession.aspx"));
		}
	}
}
