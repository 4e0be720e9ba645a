using Microsoft.ContentManagement.Publishing;
using Microsoft.Web.UI.WebControls;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Web;
using System.Web.UI;


namespace NorriTo
{
	/// <summary>
	/// An ASP.NET server control derived from Microsoft.Web.UI.WebControls.TreeView to dynamically generate Navigation.
	/// </summary>
	[ToolboxData("<{0}:WIntlNavigationControl runat=server></{0}:WIntlNavigationControl>"),
	Designer(typeof(NorriTo.Design.WIntlNavigationDesigner)),
	ToolboxBitmapAttribute(typeof(WIntlNavigationControl), "WIntlToolBoxImage.bmp")
	]
	public class WIntlNavigationControl : Microsoft.Web.UI.WebControls.TreeView
	{
		private string				text;
		private string				startChannel;
		private string				designText;
		private string				cssClass;
		private string				linkTarget;
		private string				hidePageName;			
		private enumNameOptions		enumNameOption;
		/// <summary>
		/// Set by CreateChildControls or FindStartChannel; it is kept on the instance, so a value
		/// found earlier is reused if it is not cleared.
		/// </summary>
		private Channel				CurrentStartChannel = null;
		private string				culturePref;
		private string				CustomPropName;
		private string ChannelStyle;
		private string PostingStyle;

		public enum enumNameOptions
		{
			Name,
			DisplayName
		}

		#region Constructor
		/// <summary>
		/// Initializes the Left Navigation settings page.
		/// </summary>
		public WIntlNavigationControl():base() 
		{
			this.startChannel = "Channels";		
			this.linkTarget = "_Self";

			//Write out to trace log immediately
			string delim = " :: ";

			// default 
			this.ChannelStyle = "color : #336633;"+
			"text-decoration : none; " +
			"font-weight:bold;";
    
			// Styles for Postings below Channel.
			this.PostingStyle = "margin-center : 1em;" +
			"color : #336633;" +
			"text-decoration : none;" +
			"margin-left : 0px;";

			Trace.WriteLine(System.DateTime.Now + delim + "Control" + delim + "Left Navigation Control" + delim + "This is the constructor for the Left Navigation Control.");			
			Trace.Flush();
		}
		
		#endregion

		#region Properties
		[Bindable(true),
		Category("Appearance"),
		DefaultValue("Left Navigation Control")
		]
		public string Text
		{
			get { return text;  }
			set { text = value; }
		}

		[Category("Navigation"),
		DefaultValue("Channels"),
		Description("Start Channel"),
		Browsable(true),
		]
		public string StartChannel
		{
			get { return startChannel; } 
			set { startChannel = value; }
		}

		private bool ShouldSerializeStartChannel()
		{
			return true;
		}

		[Category("Navigation"),
		DefaultValue("_Self"),
		Description("Link Target"),
		Browsable(true)
		]
		public string LinkTarget
		{
			get { return linkTarget; } 
			set { linkTarget = value; }
		}

		private bool ShouldSerializeLinkTarget()
		{
			return true;
		}
		
		[Category("LeftNavigation"),
		Description("The Channel name type used in the breadcrumb. Options are 'DisplayName' and 'Name'.")		
		]
		public enumNameOptions NameOptions
		{
			get { return enumNameOption; }
			set { enumNameOption = value; }
		}

		private bool ShouldSerializeNameOpions()
		{
			return true;
		}

		[Category("Navigation"),
		Description("Text that appears in design view."),
		DefaultValue("LeftNavigation"),
		Browsable(true)
		]
		public string DesignText
		{
			get { return designText; }
			set { designText = value; }
		}

		private bool ShouldSerializeDesignText()
		{
			return true;
		}

		[Category("Appearance"),
		Description("Default CSS Style for the control."),
		Browsable(true)
		]
		public override string CssClass 
		{
			get { return cssClass; } 
			set { cssClass = value; }
		}

		private bool ShouldSerializeCssClass()
		{
			return true;
		}
		
		[Category("LeftNavigation"),
		Description("Optional hidden page name.")
		]
		public string HiddenPage
		{
			get { return hidePageName; } 
			set { hidePageName = value; }
		}

		private bool ShouldSerializeHiddenPage()
		{
			return true;
		}

		#endregion
		
		#region Create Child Controls method
		
		protected override void CreateChildControls()																			{
			// Start with clean controls
			base.CreateChildControls();

			// Get current context information
			CmsHttpContext cmsContext = CmsHttpContext.Current;

			// For Trace output
			this.Page.Trace.Write("Navigation Control", "Finding Parent Channel");

			#region Globalization related code
			// Reset for each build so a request without a usable language falls to the English
			// default below.
			culturePref = "";

			HttpRequest objRequest = this.Context.Request;
			if(objRequest.UserLanguages != null && objRequest.UserLanguages.Length > 0 && objRequest.UserLanguages[0].Length >= 2)
				culturePref = objRequest.UserLanguages[0].Substring(0,2).ToLower();
		
			// The custom property name per language; any other language code uses the English
			// property.
			switch(culturePref)
			{
				case "en":
					this.CustomPropName = "English";
					break;
				case "ja":
					this.CustomPropName = "Japanese";
					break;
				case "de":
					this.CustomPropName = "German";
					break;
				case "he":
					this.CustomPropName = "Hebrew";
					break;
				default:
					this.CustomPropName = "English";
					break;
			}
			#endregion
		
			// Find start channel to match up with provided start channel
			if(this.StartChannel.ToLower() == cmsContext.RootChannel.Name.ToLower())
				CurrentStartChannel = cmsContext.RootChannel;
			else
				FindStartChannel(cmsContext.RootChannel.Channels);
			// If no channel matches StartChannel by name or display name, the tree starts at the
			// root.
			if(CurrentStartChannel == null)
				CurrentStartChannel = cmsContext.RootChannel;
			
			// cleanup existing nodes
			this.Nodes.Clear();
			
			// create two TreeNodeTypes to manage formatting (channel and posting)
			TreeNodeType tntChannel = new TreeNodeType();
			TreeNodeType tntPosting = new TreeNodeType();
			// Two node types are added every time this runs, so repeated calls keep growing
			// TreeNodeTypes.
			this.TreeNodeTypes.Add(tntChannel);
			this.TreeNodeTypes.Add(tntPosting);

			// Create Root node (non-viewable) as container for entire tree
			TreeNode tnParent = new TreeNode();
			// The start channel node is a temporary container; only its children reach the tree
			// view.
			tnParent.ID = "Root";
			tnParent.Text = HttpUtility.HtmlEncode(CurrentStartChannel.Name);
			tnParent.NavigateUrl = CurrentStartChannel.Url;
			tnParent.Target = this.LinkTarget;

			tnParent.DefaultStyle = CssCollection.FromString(ChannelStyle);
			tnParent.SelectedStyle = CssCollection.FromString(ChannelStyle);

			// Only create the tree for the start channel and below.
			if(CurrentStartChannel.Channels != null && CurrentStartChannel.Channels.Count > 0)
			{
				CreateTree(CurrentStartChannel, tnParent);
			}
			CreatePostings(CurrentStartChannel, tnParent);

			// Remove the root node and add the remaining tree to the tree view
			tnParent.Expandable = ExpandableValue.CheckOnce;
			
			// Removing and cloning detaches each child from the container so it can be added to
			// this tree view independently.
			tnParent.Remove();
			// rebuild tree, root is cloned so it is not associated with tntChannel when we remove from collection above. 
			foreach (TreeNode tn in tnParent.Nodes)
			{
				// need to clone current node because it has a tntChannel associated with it. 
				// We want independent node so we can add to TreeView below	
				this.Nodes.Add((TreeNode)tn.Clone());  
			}
			tnParent.Remove();
			
			// Always set to 1, bug in TreeView if Expand = 0
			this.ExpandLevel = 1;
			this.SelectExpands = true;
						
		}

		private void CreateTree(Channel currentChannel, TreeNode parentNode)																{
			// iterate through any child channels, creating a TreeNode for each and 
			// calling the populate tree to create the tree nodes for areas 
			if(currentChannel.Channels != null && currentChannel.Channels.Count > 0)
			{
				foreach(Channel childChannel in currentChannel.Channels)
				{
					TreeNode tnItem = new TreeNode();
					// A per-language custom property overrides both Name and DisplayName, so
					// NameOptions matters only when that property is missing.
					CustomProperty cpCustomProperty = childChannel.CustomProperties[this.CustomPropName];
					if( this.NameOptions.ToString() == "Name")
					{
						if(cpCustomProperty != null)
							tnItem.Text = HttpUtility.HtmlEncode(cpCustomProperty.Value);
						else
							tnItem.Text =  HttpUtility.HtmlEncode(childChannel.Name.Trim());
					}
					else
					{
						if(cpCustomProperty != null)
							tnItem.Text = HttpUtility.HtmlEncode(cpCustomProperty.Value);
						else
							tnItem.Text = HttpUtility.HtmlEncode(childChannel.DisplayName.Trim());
					}
					
					tnItem.NavigateUrl = childChannel.Url;
					tnItem.Target = this.LinkTarget;

					tnItem.DefaultStyle = CssCollection.FromString(ChannelStyle);
					tnItem.SelectedStyle = CssCollection.FromString(ChannelStyle);

					parentNode.Nodes.Add(tnItem);

					// is the current channel equal to the child channel. 
					// If not, try to find if the channel is in the Current Channel Parents tree, expand this node

					if(CmsHttpContext.Current.Channel.Guid == childChannel.Guid)
					{
						tnItem.Expanded = true;
					}
					else
					{
						// Walks up from the current channel's parent until the start channel or
						// the top; a match means childChannel is an ancestor of the current page
						// and must be expanded.
						Channel cnParent = CmsHttpContext.Current.Channel.Parent;										
						bool found = false;

						while(cnParent != CurrentStartChannel && cnParent != null)
						{
							// Found equivelant channel, break out, this channel needs to be expanded in the Tree
							if(cnParent.Guid == childChannel.Guid)
							{
								found = true;
								break;
							}
							cnParent = cnParent.Parent;
						}

						// child Channel found in Parent Channel Collection so we expand this channel.
						if(found == true)
						{
							tnItem.Expanded = true;
						}
						else
						{
							tnItem.Expanded = false;
						}
					}

					// Do not pre-populate the tree, expand as user tries to open.
					tnItem.Expandable = ExpandableValue.Always;

					// If the node has been expanded then populate the tree.
					if(tnItem.Expanded == true)
					{
						CreateTree(childChannel, tnItem);
						CreatePostings(childChannel, tnItem);
					}
				}
			}
		}
		
		private void CreatePostings(Channel currentChannel, TreeNode currentNode)																{
			if(currentChannel.Postings != null && currentChannel.Postings.Count > 0)
			{
				foreach(Posting childPosting in currentChannel.Postings)
				{
					// Do not show Default Postings
					if(childPosting.Name.Trim().ToLower() != "default")
					{
						TreeNode tnItem = new TreeNode();
						CustomProperty cpCustomProperty = childPosting.CustomProperties[this.CustomPropName];
						if( this.NameOptions.ToString() == "Name")
						{
							if(cpCustomProperty != null)
								tnItem.Text = HttpUtility.HtmlEncode(cpCustomProperty.Value);
							else
								tnItem.Text =  HttpUtility.HtmlEncode(childPosting.Name.Trim());
						}
						else
						{
							if(cpCustomProperty != null)
								tnItem.Text = HttpUtility.HtmlEncode(cpCustomProperty.Value);
							else
								tnItem.Text = HttpUtility.HtmlEncode(childPosting.DisplayName.Trim());
						}
					
						tnItem.NavigateUrl = childPosting.Url;
						tnItem.Target = this.LinkTarget; 
											
						tnItem.DefaultStyle = CssCollection.FromString(PostingStyle);
						tnItem.SelectedStyle = CssCollection.FromString(PostingStyle);
												
						currentNode.Nodes.Add(tnItem);
					}
				}
			}
		}
		

		/// <summary>
		/// Depth first; the first match found is kept.
		/// </summary>
		private void FindStartChannel(ChannelCollection colRootChannels)
		{
			if(colRootChannels.Count > 0)
			{
				foreach(Channel cCurrent in colRootChannels)
				{
					if(cCurrent.Name.ToLower() == this.StartChannel.ToLower() || cCurrent.DisplayName.ToLower() == this.StartChannel.ToLower())
					{
						CurrentStartChannel = cCurrent;
						break;
					}
					else if(cCurrent.Channels.Count > 0)
					{
						FindStartChannel(cCurrent.Channels);
						if(CurrentStartChannel != null)
							break;
					}
				}
			}
		}
		#endregion
	}
}
