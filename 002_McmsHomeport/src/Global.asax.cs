namespace McmsHomeport
{
	using System;
	using System.Resources;
	using System.Web;

	/// <summary>
	///		Keeps the site's one ResourceManager in application state, where the page and the
	///		header read it.
	/// </summary>
	public class Global : HttpApplication
	{
		protected void Application_Start(object sender, EventArgs e)
		{
			Application["McmsHomeportResourceManager"] = new ResourceManager("McmsHomeport.Strings", typeof(Global).Assembly);
		}
	}
}
