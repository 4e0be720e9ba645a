/*
 * A web page that fills its literals and labels with localized text and builds a left navigation
 * menu from the content-management root channel's child channels. OnInit takes the ResourceManager
 * from application state before Load fires, and Page_Load depends on that order. On a postback,
 * Page_Load runs before the click handlers. It first sets the four labels to the MCMS strings, and
 * a handler for either link button may then overwrite them.
 */
namespace McmsHomeport
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Web.UI;
	using Microsoft.ContentManagement.Publishing;
	using System.Resources;

	/// <summary>
	///		Summary description for McmsHomeport.
	/// </summary>
	public class McmsHomeport : System.Web.UI.Page
	{
		#region Web Form Designer generated code

		protected System.Web.UI.WebControls.Table tablePressRelease;
		protected System.Web.UI.WebControls.Literal LTMcmsNews;
		protected System.Web.UI.WebControls.Literal LTCommunityWebPage;
		protected System.Web.UI.WebControls.Literal LTDownloads;
		protected System.Web.UI.WebControls.Literal LTWhitePapers;
		protected System.Web.UI.WebControls.Literal LTKBArticles;
		protected System.Web.UI.WebControls.Literal LTMSPress;
		protected System.Web.UI.WebControls.Literal LTGotDotNet;
		protected System.Web.UI.WebControls.Literal LeftNav;

		protected System.Web.UI.WebControls.Label LBMCMS;
		protected System.Web.UI.WebControls.Label LBMCMSContent;
		protected System.Web.UI.WebControls.Label LBMCMSRelatedLinks;
		protected System.Web.UI.WebControls.Label LBMCMSRelatedLinksContent;
		protected System.Web.UI.WebControls.LinkButton BTMcmsHomeport;
		protected System.Web.UI.WebControls.LinkButton BTNetEnterpriseServer;

		/// <summary>
		/// Not created here but read from the application-state entry
		/// "McmsHomeportResourceManager". If that entry is absent, this is null and the first
		/// GetString call in Page_Load throws.
		/// </summary>
		protected System.Resources.ResourceManager LocalizationResourceManager;

		private void Page_Load(object sender, System.EventArgs e)
		{
			
			LTMcmsNews.Text = LocalizationResourceManager.GetString("LTMcmsNews");
			LTCommunityWebPage.Text = LocalizationResourceManager.GetString("LTCommunityWebPage");
			LTDownloads.Text = LocalizationResourceManager.GetString("LTDownloads");
			LTWhitePapers.Text = LocalizationResourceManager.GetString("LTWhitePapers");
			LTGotDotNet.Text = LocalizationResourceManager.GetString("LTGotDotNet");
			//Bread Crumb Toggle
			BTMcmsHomeport.Text = LocalizationResourceManager.GetString("McmsHomeport");
			BTNetEnterpriseServer.Text = LocalizationResourceManager.GetString("NetEnterpriseServer");

			
			// These labels are reset to the MCMS strings on every request, so they show that set
			// unless a click handler replaces it later in the same request.
			LBMCMS.Text = LocalizationResourceManager.GetString("MCMS");
			LBMCMSContent.Text = LocalizationResourceManager.GetString("MCMSText");
			LBMCMSRelatedLinks.Text = LocalizationResourceManager.GetString("MCMSRelatedLinks");
			LBMCMSRelatedLinksContent.Text = LocalizationResourceManager.GetString("MCMSRelatedLinksContent");

			// Gives access to the content-management system for the current request, from which
			// the root channel is read.
			CmsHttpContext CmsContext = CmsHttpContext.Current;
			
			// Reassigned on every request, so no channel carries over between requests.
			CurrentStartChannel = CmsContext.RootChannel; //get initial channel
			
			// start building navigational elements
			LeftNav.Text = "";

			// Skips the loop when the root has a null or empty child collection, which leaves
			// LeftNav as an empty string.
			if(CurrentStartChannel.Channels != null && CurrentStartChannel.Channels.Count > 0)
			{
				foreach( Channel childChannel in CurrentStartChannel.Channels )
				{
					// Appends one table per child channel, in collection order. For a channel
					// named News, the table id is "menuNews", and the mouseout script tests
					// menuNews.contains before calling rolloff. The cell links to the channel's
					// Url and shows its Name.
					LeftNav.Text = LeftNav.Text + "<table class=\"menuBar\" id=\"menu" + childChannel.Name + "\" onmouseout=\"if (document.readyState=='complete') if (!(menu" + childChannel.Name + ").contains(window.event.toElement) ) {rolloff(this);cancelDelay();}\" onmouseover=\"if (document.readyState=='complete') {rollon(this); delayRemove();}\" style=\"WIDTH: 201px; HEIGHT: 19px\" cellSpacing=\"0\" cellPadding=\"0\" width=\"201\" border=\"0\"><tbody><tr><td width=\"17\"><IMG height=\"1\" src=\"/MCMS/McmsHomeport/Images/Trans.gif\" width=\"17\" border=\"0\"></td><td class=\"menuBarFont\" align=\"left\" width=\"100%\"><a href=" + childChannel.Url + ">" + childChannel.Name + "</a></td></tr></tbody></table>";
				}
			}
		}
		
		/// <summary>
		/// Uses the same four keys as Page_Load, so this click shows the same text that a plain
		/// load shows.
		/// </summary>
		private void BTMcmsHomeport_Click(object sender, System.EventArgs e)
		{
			LBMCMS.Text = LocalizationResourceManager.GetString("MCMS");
			LBMCMSContent.Text = LocalizationResourceManager.GetString("MCMSText");
			LBMCMSRelatedLinks.Text = LocalizationResourceManager.GetString("MCMSRelatedLinks");
			LBMCMSRelatedLinksContent.Text = LocalizationResourceManager.GetString("MCMSRelatedLinksContent");	
		}

		/// <summary>
		/// Replaces the MCMS text with the NetEnterpriseServer set, but only for this response,
		/// because the next load resets it.
		/// </summary>
		private void BTNetEnterpriseServer_Click(object sender, System.EventArgs e)
		{
			LBMCMS.Text = LocalizationResourceManager.GetString("NetEnterpriseServer");
			LBMCMSContent.Text = LocalizationResourceManager.GetString("NETServersContent");
			LBMCMSRelatedLinks.Text = LocalizationResourceManager.GetString("RelatedLinks");
			LBMCMSRelatedLinksContent.Text = LocalizationResourceManager.GetString("NETRelatedLinkContent");
		}

		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			// The base class runs its init first, and then the manager is loaded so that Page_Load
			// can use it.
			base.OnInit(e);
			LocalizationResourceManager = 
				(System.Resources.ResourceManager) Application["McmsHomeportResourceManager"];
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.ID = "McmsHomeport";
			this.BTMcmsHomeport.Click += new System.EventHandler(this.BTMcmsHomeport_Click);
			this.BTNetEnterpriseServer.Click += new System.EventHandler(this.BTNetEnterpriseServer_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Set by Page_Load from the root channel and only read within that method.
		/// </summary>
		private Channel CurrentStartChannel = null;
	}
}
