namespace McmsHomeport
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Web.UI;
	using System.Resources;

	/// <summary>
	///		Summary description for McmsHeader.
	/// </summary>
	public abstract class McmsHeader : System.Web.UI.UserControl
	{
		protected Microsoft.Web.UI.WebControls.Toolbar cmtb;
		protected System.Web.UI.WebControls.Literal LTHeaderSupport;
		protected System.Web.UI.WebControls.Literal LTHeaderSearch;
		protected System.Web.UI.WebControls.Literal LTHeaderMicrosoftHome;
		protected System.Web.UI.WebControls.Literal LTHeaderMcms;
		protected System.Web.UI.WebControls.Button McmsHomeport1;
        
		protected System.Resources.ResourceManager LocalizationResourceManager;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Each header caption is looked up by resource key on every request, so the text
			// follows the culture the manager resolves for that request.
			LTHeaderMcms.Text = LocalizationResourceManager.GetString("McmsHome");
			LTHeaderSupport.Text = LocalizationResourceManager.GetString("Support");
			LTHeaderSearch.Text = LocalizationResourceManager.GetString("Search");
			LTHeaderMicrosoftHome.Text = LocalizationResourceManager.GetString("MSHome");			
		}

		#region Web Form Designer generated code
		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
			// Application state is read after base.OnInit, so the manager is set before Page_Load
			// runs. Page_Load needs an entry stored under "McmsHomeportResourceManager" at
			// application level; without it every GetString call fails.
			LocalizationResourceManager = (ResourceManager)Application["McmsHomeportResourceManager"];
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() 
		{   
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
		
	}
}
