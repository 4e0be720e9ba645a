/*
 * Checks the NorriTo site over HTTP: the breadcrumb, the global navigation and its dropdowns, the
 * navigation tree, the XML placeholder in presentation and authoring, saving it, the helper
 * control, and the designers' design-time text. The helpers cut parts out of the returned HTML
 * with regexes and decode them into plain strings or arrays, so the tests can compare exact
 * values. The language argument becomes the Accept-Language header, and null sends none. The save
 * test writes the repository file, so later reads of the Hardware default posting see what it
 * stored.
 */
using System.Collections.Specialized;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using Xunit;

public class ExampleTests
{
	/// <summary>
	/// The posting path goes into the query unencoded, and mode is appended as given, so it must
	/// begin with "&amp;", as in "&amp;mode=authoring".
	/// </summary>
	private static string Get(string posting, string language, string mode = "")
	{
		return Site.Get("/NorriTo/Default.aspx?posting=" + posting + mode, language);
	}

	/// <summary>The breadcrumb's steps, each "text" or, when linked, "text@posting path".</summary>
	private static string[] Trail(string page)
	{
		// Group 1 is the optional link's posting value and group 2 the text, which may not begin
		// with "<" or "&", so cells that open with an entity are skipped. For example, a link to
		// posting=%2fChannels%2fProducts%2fdefault with the text Produkte gives
		// "Produkte@/Channels/Products/default".
		return Regex.Matches(page, "<td style=\"white-space:nowrap;\">(?:<a href=\"[^\"]*posting=([^\"]*)\">)?([^<&][^<]*)")
			.Cast<Match>().Select(step => step.Groups[2].Value + (step.Groups[1].Success ? "@" + WebUtility.UrlDecode(step.Groups[1].Value) : "")).ToArray();
	}

	private static string Tree(string page)
	{
		// Singleline lets ".*?" span line breaks, and the lazy match stops at the first "</div>".
		string tree = Regex.Match(page, "<div id=\"Navigation\">\\s*(.*?)\\s*</div>", RegexOptions.Singleline).Groups[1].Value;
		// Links lose their attributes, so the expected tree compares only the nesting and the
		// text.
		return WebUtility.HtmlDecode(Regex.Replace(tree, "<a [^>]*>", "<a>"));
	}

	private static string[] Boxes(string page)
	{
		// Takes only text areas whose name starts with XmlContent, in page order; "\s*" drops the
		// line break after the tag.
		return Regex.Matches(page, "<textarea [^>]*name=\"XmlContent[^>]*>\\s*([^<]*)</textarea>").Cast<Match>()
			.Select(box => WebUtility.HtmlDecode(box.Groups[1].Value)).ToArray();
	}

	private static string Presentation(string page)
	{
		// Yields the inner markup up to the first "</span></span>".
		return Regex.Match(page, "<span id=\"XmlContent\"><span>(.*?)</span></span>").Groups[1].Value;
	}

	[Fact]
	public void BreadcrumbRunsFromTheTopChannelWithTranslatedNamesAndThePostingLast()
	{
		Assert.Equal(new[] { "Produkte@/Channels/Products/default", "Programme@/Channels/Products/Software/default", "Editor" },
			Trail(Get("/Channels/Products/Software/Editor", "de-CH")));
	}

	[Fact]
	public void BreadcrumbOutsideTheTopChannelRunsFromTheRootWithDisplayNamesWhereNoTranslationIs()
	{
		// Without a German translation, the "he" request shows display names such as "Latest
		// News".
		Assert.Equal(new[] { "Channels@/Channels/default", "Latest News@/Channels/News/default", "Product Launch" },
			Trail(Get("/Channels/News/Launch", "he")));
	}

	[Fact]
	public void GlobalNavigationShowsTheCurrentSectionFirstAndItsChildrenWithTheirDropdowns()
	{
		string page = Get("/Channels/News/Press/default", "ja");
		// Each item becomes "text:class"; the optional " | " separator is not captured.
		var items = Regex.Matches(page, "class=\"(\\w+)\">(?: \\| )?([^<]*)</span>").Cast<Match>().Select(item => item.Groups[2].Value + ":" + item.Groups[1].Value);
		Assert.Equal(new[] { "Latest News:nonselectedTopChannel", "Press:selectedTopChannel" }, items);
		Assert.Contains("<script>   arrHiddenMenus = new Array(hiddenmenu0,hiddenmenu1)</script>", page);

		page = Get("/Channels/default", "ja");
		// The root channel's default posting is current here, so "Channels" is the selected item.
		items = Regex.Matches(page, "class=\"(\\w+)TopChannel\">(?: \\| )?([^<]*)</span>").Cast<Match>().Select(item => item.Groups[2].Value + ":" + item.Groups[1].Value);
		Assert.Equal(new[] { "Channels:selected", "製品:nonselected", "Latest News:nonselected", "会社概要:nonselected" }, items);
		Assert.Contains("onMouseOver=\"changeMenu(1, 94)\"", page);
		Assert.Contains("id=\"hiddenmenu1\"><table border=\"0\" cellpadding=\"3\" cellspacing=\"0\"><tr><td class=\"nonselectedMenuChannel\"><a href=\"/NorriTo/Default.aspx?posting=%2fChannels%2fProducts%2fSoftware%2fdefault\"><span nowrap=\"nowrap\" class=\"MenuItemBox\">ソフトウェア</span></a></td></tr><tr><td class=\"nonselectedMenuChannel\"><a href=\"/NorriTo/Default.aspx?posting=%2fChannels%2fProducts%2fHardware%2fdefault\"><span nowrap=\"nowrap\" class=\"MenuItemBox\">Hardware Line</span></a></td></tr></table></div>", page);
	}

	[Fact]
	public void NavigationTreeExpandsThePathToTheCurrentChannelAndLeavesOutDefaultPostings()
	{
		Assert.Equal("<ul><li><a>Products</a><ul><li><a>Software</a><ul><li><a>Editor</a></li></ul></li><li><a>Hardware</a></li><li><a>Overview</a></li></ul></li><li><a>News</a></li><li><a>About</a></li></ul>",
			Tree(Get("/Channels/Products/Software/Editor", "fr")));
	}

	[Fact]
	public void XmlPlaceholderPresentsTheReadersLanguageThroughTheStylesheet()
	{
		Assert.Equal("<div class=\"xmlContent\">Der Editor</div>", Presentation(Get("/Channels/Products/Software/Editor", "de-CH")));
		Assert.Equal("<div class=\"xmlContent\">The editor</div>", Presentation(Get("/Channels/Products/Software/Editor", "he")));
		// With no Accept-Language header, the page shows the same English text as for "he".
		Assert.Equal("<div class=\"xmlContent\">The editor</div>", Presentation(Get("/Channels/Products/Software/Editor", null)));
	}

	[Fact]
	public void XmlPlaceholderAuthoringFillsTheFourBoxesFromTheStoredXml()
	{
		// The boxes run English, Japanese, German, Hebrew; the Hebrew box is empty here.
		Assert.Equal(new[] { "The editor", "エディター", "Der Editor", "" }, Boxes(Get("/Channels/Products/Software/Editor", "en", "&mode=authoring")));
	}

	[Fact]
	public void XmlPlaceholderAuthoringOfAnEmptyPlaceholderGivesTheDefaultContent()
	{
		// Each of the four boxes shows the default content when the placeholder is empty.
		Assert.Equal(Enumerable.Repeat("<defaultContent>Enter XML</defaultContent>", 4), Boxes(Get("/Channels/News/Launch", "en", "&mode=authoring")));
	}

	[Fact]
	public void XmlPlaceholderSaveStoresTheFourLanguagesAndTheNextPresentationShowsThem()
	{
		string path = "/NorriTo/Default.aspx?posting=/Channels/Products/Hardware/default&mode=authoring";
		string page = Site.Get(path);
		var boxes = Regex.Matches(page, "<textarea [^>]*name=\"(XmlContent[^\"]*)\"").Cast<Match>().Select(box => box.Groups[1].Value).ToArray();
		// The "Save" field posts as the button would; PostBack keeps the page's hidden fields and
		// view state.
		page = Site.PostBack(path, page, new NameValueCollection { { boxes[0], "A <b>new</b> line" }, { boxes[1], "新しい" }, { boxes[2], "Neu & besser" }, { boxes[3], "חדש" }, { "Save", "Save" } });

		Assert.Contains("<span>English:</span>", page);
		Assert.Equal("<div class=\"xmlContent\">A new line</div>", Presentation(Get("/Channels/Products/Hardware/default", "en")));
		Assert.Equal("<div class=\"xmlContent\">Neu &amp; besser</div>", Presentation(Get("/Channels/Products/Hardware/default", "de")));
		Assert.Equal(new[] { "A <b>new</b> line", "新しい", "Neu &amp; besser", "חדש" }, Boxes(Site.Get(path)));
		// In the stored XML the "&" is escaped as "&amp;", and the page encodes it again, which
		// gives "&amp;amp;".
		Assert.Contains("&lt;sample&gt;&lt;EN&gt;A &lt;b&gt;new&lt;/b&gt; line&lt;/EN&gt;&lt;JA&gt;新しい&lt;/JA&gt;&lt;DE&gt;Neu &amp;amp; besser&lt;/DE&gt;&lt;HE&gt;חדש&lt;/HE&gt;&lt;/sample&gt;</textarea>", Get("/Channels/Products/Hardware/default", "ja"));
	}

	[Fact]
	public void HelperControlShowsThePostingsXmlContentAfterDataBinding()
	{
		Assert.Contains("&lt;sample&gt;&lt;EN&gt;About Woodgrove&lt;/EN&gt;", Get("/Channels/About/default", "en"));
	}

	[Fact]
	public void DesignersGiveTheirControlsDesignText()
	{
		// The lines end with "\n" only, so the design page must answer with LF line ends.
		Assert.Equal("<div class='breadcrumb'>IxrelixInternational > Breadcrumb > Control</div>\n<div class=''>IxrelixInternational Dhtml Global Navigation Control</div>\nNavigation Control\n",
			Site.Get("/NorriTo/Design.aspx"));
	}
}
