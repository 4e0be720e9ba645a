/*
 * Checks the McmsHomeport page over HTTP through Site. The tests cover the header captions, the
 * labels whose texts come from the resources, the left menu built from the root channel's
 * children, and the two link buttons whose postbacks switch the label texts and switch them back.
 * The postback test feeds each response into the next PostBack, so the hidden fields and view
 * state of one step carry into the next.
 */
using System.Collections.Specialized;
using System.Linq;
using System.Text.RegularExpressions;
using Xunit;

public class HomeportTests
{
	private const string Page = "/MCMS/McmsHomeport/McmsHomeport.aspx";

	private static string Label(string page, string id)
	{
		// Gives the span's inner text, or "" when no span with that id matches, since a failed
		// group's Value is empty; the id goes into the pattern unescaped.
		return Regex.Match(page, "<span id=\"" + id + "\">([^<]*)</span>").Groups[1].Value;
	}

	[Fact]
	public void PageShowsTheHeaderCaptionsAndItsTextsFromTheResources()
	{
		string page = Site.Get(Page);
		// Dropping "\r" lets the expected "\n\t\t" runs match whether the server ends lines with
		// CRLF or LF.
		Assert.Contains("<td>Content Server Home</td>\n\t\t<td>Support</td>\n\t\t<td>Search</td>\n\t\t<td>Microsoft Home</td>", page.Replace("\r", ""));
		Assert.Contains("<td>Content Server News</td>", page);
		Assert.Contains("<td>GotDotNet</td>", page);
		Assert.Contains(">.NET Enterprise Server</a>", page);
		Assert.Equal("Content Management Server", Label(page, "LBMCMS"));
		Assert.Equal("Content Management Server Related Links", Label(page, "LBMCMSRelatedLinks"));
	}

	[Fact]
	public void LeftMenuListsTheRootChannelsChildrenAndTheirLinksOpenThem()
	{
		// The lazy ".*?" pairs each menu table with the first link after it: group 1 is the id
		// suffix, group 2 the unquoted href, group 3 the link text.
		var links = Regex.Matches(Site.Get(Page), "<table class=\"menuBar\" id=\"menu(\\w+)\".*?<a href=([^>]+)>(\\w+)</a>").Cast<Match>();
		Assert.Equal(new[] { "Products", "News", "About" }, links.Select(link => link.Groups[1].Value));
		Assert.Equal(new[] { "Products", "News", "About" }, links.Select(link => link.Groups[3].Value));
		// The second link, News, is fetched by its href as written, so the href must be a
		// site-rooted path.
		Assert.Contains("<td style=\"white-space:nowrap;\">News Home</td>", Site.Get(links.ElementAt(1).Groups[2].Value));
	}

	[Fact]
	public void EnterpriseServerLinkSwitchesTheTextsAndTheHomeportLinkSwitchesThemBack()
	{
		// "__EVENTTARGET" names the control whose postback event the page raises, as a link
		// button's script would set it.
		string page = Site.PostBack(Page, Site.Get(Page), new NameValueCollection { { "__EVENTTARGET", "BTNetEnterpriseServer" } });
		Assert.Equal(".NET Enterprise Server", Label(page, "LBMCMS"));
		Assert.StartsWith("The .NET Enterprise Servers are", Label(page, "LBMCMSContent"));
		Assert.Equal("Related Links", Label(page, "LBMCMSRelatedLinks"));
		Assert.StartsWith("Overviews and documentation", Label(page, "LBMCMSRelatedLinksContent"));

		// Posts back from the switched page, so this step starts from the state the first postback
		// left.
		page = Site.PostBack(Page, page, new NameValueCollection { { "__EVENTTARGET", "BTMcmsHomeport" } });
		Assert.Equal("Content Management Server", Label(page, "LBMCMS"));
		Assert.StartsWith("Product overview", Label(page, "LBMCMSRelatedLinksContent"));
	}
}
