// Stand-in for the content server's placeholder controls (Microsoft.ContentManagement.WebControls).
// A request is in authoring mode when its query string holds mode=authoring; otherwise it is
// presentation. An authoring postback saves the placeholder's content to the repository.
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using Microsoft.ContentManagement.Publishing;

namespace Microsoft.ContentManagement.WebControls
{
	public abstract class BasePlaceholderControl : WebControl, INamingContainer
	{
		public string PlaceholderToBind { get; set; }

		/// <summary>The current posting's placeholder named by PlaceholderToBind.</summary>
		public Placeholder BoundPlaceholder
		{
			get { return CmsHttpContext.Current.Posting.Placeholders[PlaceholderToBind]; }
		}

		private bool Authoring
		{
			get { return Context.Request.QueryString["mode"] == "authoring"; }
		}

		protected abstract void CreateAuthoringChildControls(BaseModeContainer authoringContainer);
		protected abstract void CreatePresentationChildControls(BaseModeContainer presentationContainer);
		protected abstract void LoadPlaceholderContentForAuthoring(PlaceholderControlEventArgs e);
		protected abstract void LoadPlaceholderContentForPresentation(PlaceholderControlEventArgs e);
		protected abstract void SavePlaceholderContent(PlaceholderControlSaveEventArgs e);

		protected virtual void OnPopulatingDefaultContent(PlaceholderControlCancelEventArgs e) { }

		/// <summary>The mode container is in place before view state loads, as it was when it was saved.</summary>
		protected override void OnInit(EventArgs e)
		{
			base.OnInit(e);
			EnsureChildControls();
		}

		protected override void CreateChildControls()
		{
			var container = new BaseModeContainer();
			Controls.Add(container);
			if (Authoring)
				CreateAuthoringChildControls(container);
			else
				CreatePresentationChildControls(container);
		}

		/// <summary>By Load the posted values are in the child controls.</summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			if (!Authoring)
				LoadPlaceholderContentForPresentation(new PlaceholderControlEventArgs());
			else if (Page.IsPostBack)
				SavePlaceholderContent(new PlaceholderControlSaveEventArgs());
			else if (BoundPlaceholder.Content.Length == 0)
				OnPopulatingDefaultContent(new PlaceholderControlCancelEventArgs());
			else
				LoadPlaceholderContentForAuthoring(new PlaceholderControlEventArgs());
		}
	}

	public class BaseModeContainer : Control { }

	public class PlaceholderControlEventArgs : EventArgs { }

	public class PlaceholderControlCancelEventArgs : PlaceholderControlEventArgs { }

	public class PlaceholderControlSaveEventArgs : PlaceholderControlEventArgs { }
}

namespace Microsoft.ContentManagement.WebControls.Design
{
	/// <summary>The namespace's one type, so that the library's import of it resolves.</summary>
	public class PlaceholderControlDesigner : System.Web.UI.Design.ControlDesigner { }
}
