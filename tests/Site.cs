// For the sites' tests: requests to the sites as start-sites.sh serves them, at SITE_URL
// (http://127.0.0.1:8080 where it is unset).
using System;
using System.Collections.Specialized;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

static class Site
{
	private static readonly string Root = Environment.GetEnvironmentVariable("SITE_URL") ?? "http://127.0.0.1:8080";

	public static string Get(string path, string language = null)
	{
		using (var client = Client(language))
			return client.DownloadString(Root + path);
	}

	/// <summary>Posts the page's form back as a browser does: its hidden fields, its text areas as shown, and these.</summary>
	public static string PostBack(string path, string page, NameValueCollection fields, string language = null)
	{
		var form = new NameValueCollection();
		foreach (Match hidden in Regex.Matches(page, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]+\" value=\"([^\"]*)\""))
			form[hidden.Groups[1].Value] = WebUtility.HtmlDecode(hidden.Groups[2].Value);
		// A browser drops the one line break that follows <textarea>.
		foreach (Match box in Regex.Matches(page, "<textarea [^>]*name=\"([^\"]+)\"[^>]*>\r?\n?([^<]*)</textarea>"))
			form[box.Groups[1].Value] = WebUtility.HtmlDecode(box.Groups[2].Value);
		foreach (string name in fields)
			form[name] = fields[name];
		using (var client = Client(language))
			return Encoding.UTF8.GetString(client.UploadValues(Root + path, form));
	}

	private static WebClient Client(string language)
	{
		var client = new WebClient { Encoding = Encoding.UTF8 };
		if (language != null)
			client.Headers["Accept-Language"] = language;
		return client;
	}
}
