/*
 * Renders a breadcrumb trail for the current content-management posting as a one-row table of
 * links. CreateChildControls picks a language-named custom property from the browser's first
 * preferred language. PopulateBreadTable then resolves a start channel, and BreadStepArray
 * collects channels from it upward until it reaches the top channel or the root. The reversed list
 * becomes link cells, each followed by a separator cell, and a last plain-text cell holds the
 * posting's name. CustomPropName is shared state that must be set before the table is built, which
 * CreateChildControls does.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Diagnostics;
using Microsoft.ContentManagement.Publishing;
using Microsoft.ContentManagement.Publishing.Extensions.Placeholders;
using Microsoft.ContentManagement.WebControls;
using Microsoft.ContentManagement.WebControls.Design;
using NorriTo.Design;

namespace NorriTo
{
	//Defines your control's name, location and iconic image in the VS.NET toolbox
	[
		ToolboxData("<{0}:WIntlBreadcrumbControl runat=server></{0}:WIntlBreadcrumbControl>"),
		ToolboxBitmap(typeof(WIntlBreadcrumbControl), "WIntlToolBoxImage.bmp"),
		Designer(typeof(WIntlBreadcrumbDesigner))
	]
	public class WIntlBreadcrumbControl : WebControl, INamingContainer
	{
		#region Private variables
		private string text;
		//Text that appears in breadcrumb in context mode
		private string designText = "IxrelixInternational > Breadcrumb > Control";
		//Text that appears in breadcrumb in design mode

		private string cssClass = "breadcrumb";
		//CSS class

		private string topChannel = "/Channels";
		//Top channel
		private string startChannel;
		//Starting channel
		private string separator = "&nbsp;&nbsp;&gt;&nbsp;&nbsp;&nbsp;";

		/// <summary>
		/// Custom property name looked up on each channel and on the posting to get a localized
		/// label; it is set per request in CreateChildControls before any lookup.
		/// </summary>
		private string CustomPropName;
		private string culturePref;

		private string SeparatorString = " :: ";
		#endregion

		#region constructor

		/// <SUMMARY>
		///Creates a new <code>WIntlBreadcrumbControl</code>
		/// </SUMMARY>
		public WIntlBreadcrumbControl()
		{
			// Every construction writes a timestamped line to the System.Diagnostics trace
			// listeners and flushes them at once.
			Trace.WriteLine(DateTime.Now + SeparatorString + "Control" + SeparatorString
				+ "Breadcrumb Control" + SeparatorString + "This is the constructor for the Breadcrumb Control.");
			Trace.Flush();
		}

		#endregion
		
		#region Properties

		/// <SUMMARY>
		///Gets or sets breadcrumb's text property.
		/// </SUMMARY>
		[
			Bindable(true),
			Category("Appearance"),
			DefaultValue("")
		]
		public string Text
		{
			get { return text; }
			set { text = value; }
		}

		/// <SUMMARY>
		///Gets or sets breadcrumb's BreadcrumbDesignText property.
		/// </SUMMARY>
		[
			Category("Breadcrumb"),
			Browsable(true),
			Description("Text that appears in design view.")
		]
		public string DesignText
		{
			get { return designText; }
			set { designText = value; }
		}

		/// <summary>
		/// Returning true makes the designer persist DesignText in the page markup even when it
		/// still holds its default value; the other ShouldSerialize methods do the same for their
		/// properties.
		/// </summary>
		private bool ShouldSerializeDesignText()
		{ return true; }
        
        /// <SUMMARY>
		///Gets or sets breadcrumb's CSS style property.
		/// </SUMMARY>
		[
			Category("Appearance"),
			Browsable(true),
			Description("CSS Style for the breadcrumb control.") 
		]
		public override string CssClass
		{
			get { return cssClass; }
			set { cssClass = value; }
		}

		private bool ShouldSerializeCssClass()
		{ return true; }

		/// <SUMMARY>
		///Gets or sets breadcrumb's topChannel property.
		/// </SUMMARY>
		[
			Category("Breadcrumb"),
			Description("The top limit to the breadcrumb trail. Defined by the path to the top Channel.") 
		]
		public string TopChannel
		{
			get { return topChannel; }
			set { topChannel = value; }
        }
        
        private bool ShouldSerializeTopChannel()
		{ return true; }

		/// <SUMMARY>
		///Gets or sets breadcrumb's startChannel property.
		/// </SUMMARY>
		[
			Category("Breadcrumb"),
			Description("The start Shannel of the breadcrumb trail. Defined by the path to the start Channel.") 
		]
		public string StartChannel
		{
			get { return startChannel; }
			set { startChannel = value; }
        }
        
        private bool ShouldSerializeStartChannel()
		{ return true; }

        /// <summary>
        /// The field below is left uninitialized, so ChannelName defaults to Name, the first enum
        /// member.
        /// </summary>
        public enum enumChannelNameOptions {Name, DisplayName}
        private enumChannelNameOptions enumChannelName; 

        /// <SUMMARY>
        ///Gets or sets breadcrumb's ChannelName property.
        /// </SUMMARY>
        [
            Category("Breadcrumb"),
            Description("The Channel name type used in the breadcrumb. Options are 'DisplayName' and 'Name'.")
        ]
        public enumChannelNameOptions ChannelName
        {
            get { return enumChannelName; }
            set { enumChannelName = value; }
        }

        private bool ShouldSerializeChannelName()
        { return true; }
        
        /// <SUMMARY>
		///Gets or sets breadcrumb's separatorString property.
		/// </SUMMARY>
		[
			Category("Breadcrumb"),
			Description("The separator HTML used in the breadcrumb.") 
		]
		public string Separator
		{
			get { return separator; }
			set { separator = value; }
        }
        
        private bool ShouldSerializeSeparator()
		{ return true; }

		#endregion

		#region Methods

		/// <SUMMARY> This is the main method of the control. It builds the breadcrumb </SUMMARY>
		protected override void CreateChildControls()
		{
			base.CreateChildControls();

			// Only the first two letters of the first Accept-Language entry count, lowercased
			// after cutting: "de-DE" gives "de" and German, and "EN-us" gives "en". No header, or
			// an entry shorter than two characters, leaves an empty string, which falls to the
			// English default.
			culturePref = "";
			HttpRequest request = this.Context.Request;
			if (request.UserLanguages != null && request.UserLanguages.Length > 0 && request.UserLanguages[0].Length >= 2)
				culturePref = request.UserLanguages[0].Substring(0, 2);
			culturePref = culturePref.ToLower();

			switch(culturePref)
			{
				case "en":
					CustomPropName = "English";
					break;
				case "ja":
					CustomPropName = "Japanese";
					break;
				case "de":
					CustomPropName = "German";
					break;
				case "he":
					CustomPropName = "Hebrew";
					break;
				default:
					CustomPropName = "English";
					break;
			}

			Table tblBread = new Table();
			PopulateBreadTable(tblBread);
			this.Controls.Add(tblBread);
		}

		/// <summary>
		/// Recursively appends chChannel and each parent to the list, nearest first, and returns
		/// the same list. The stopping channel is TopChannel when the current posting lies under
		/// it, and the root channel otherwise. The top channel is looked up again on every
		/// recursive step.
		/// </summary>
		private ArrayList BreadStepArray(Channel chChannel, ArrayList arBreadcrumbArray)
		{
			// Grab the current context 
			CmsHttpContext cms = CmsHttpContext.Current;

			Channel chTopChannel; 
			if (TopChannel != null)
			{
				chTopChannel = (Channel)cms.Searches.GetByPath(TopChannel);
			}
			else
			{
				chTopChannel = cms.RootChannel; 
			}

			// A TopChannel path that finds nothing stops the walk before anything is added, so the
			// trail shows only the posting name.
			if (chTopChannel == null)
				return arBreadcrumbArray;

			Channel chStartChannel;
			if ((cms.Posting.IsDescendantOf(chTopChannel))) 
				chStartChannel = chTopChannel;
			else
				chStartChannel = cms.RootChannel;
			if (chStartChannel == null)
				chStartChannel = cms.RootChannel;
			
			// The recursion ends at chStartChannel, matched by Guid, or at the root when the walk
			// never meets it.
			if (chChannel.Guid == chStartChannel.Guid || chChannel.Parent == null)
			{
				arBreadcrumbArray.Add(chChannel);
				return arBreadcrumbArray;
			}
			else
			{
				// Example: starting at Widgets under Products under Top, with Top as the stopping
				// channel, the list grows Widgets, Products, Top, and the Guid match on Top ends
				// the recursion.
				arBreadcrumbArray.Add(chChannel);
				return BreadStepArray(chChannel.Parent, arBreadcrumbArray);
			}
		}

		private Table PopulateBreadTable(Table tblBread)
		{
			// Grab the current context 
			CmsHttpContext cms = CmsHttpContext.Current;

			tblBread.CssClass = CssClass;
			TableRow tableRow = new TableRow(); 
			tblBread.Rows.Add(tableRow);
			TableCell tableCell;
			HtmlAnchor tableLink;

			Channel chStartChannel;
			// A StartChannel path overrides the channel of the current request; if either yields
			// nothing, the table is returned with an empty row.
			if (StartChannel != null)
				chStartChannel = (Channel)cms.Searches.GetByPath(StartChannel);
			else
				chStartChannel = cms.Channel;
			if (chStartChannel == null)
				return tblBread;

			ArrayList arBreadcrumbArray = new ArrayList();
			ArrayList arBreadcrumbArrayLocalized = BreadStepArray(chStartChannel, arBreadcrumbArray);

			// BreadStepArray builds the list leaf-first, so reversing it puts the top channel in
			// the first cell.
			arBreadcrumbArrayLocalized.Reverse();

			if (arBreadcrumbArrayLocalized.Count > 0) 
			{ 
				foreach (Channel breadStep in arBreadcrumbArrayLocalized) 
				{
					// A localized custom property, when present, wins over both Name and
					// DisplayName; ChannelName only chooses the fallback. Every label is
					// HTML-encoded, while the URL is set as it is.
					CustomProperty cpCustomProperty = breadStep.CustomProperties[CustomPropName];

					tableLink = new HtmlAnchor();
					if(ChannelName.ToString() == "Name")
					{
						if (cpCustomProperty != null)
							tableLink.InnerHtml = HttpUtility.HtmlEncode(cpCustomProperty.Value);
						else
							tableLink.InnerHtml = HttpUtility.HtmlEncode(breadStep.Name);
					}
					else
					{
						if (cpCustomProperty != null)
							tableLink.InnerHtml = HttpUtility.HtmlEncode(cpCustomProperty.Value);
						else
							tableLink.InnerHtml = HttpUtility.HtmlEncode(breadStep.DisplayName);
					}
					tableLink.HRef = breadStep.Url;

					tableCell = new TableCell();
					tableCell.Controls.Add(tableLink);
					tableCell.Wrap = false;
					tableRow.Cells.Add(tableCell);

					// Every channel, the last one included, gets a separator cell after it, so a
					// separator always comes just before the posting cell.
					tableCell = new TableCell();
					// Separator is inserted as raw HTML and not encoded, so entity markup such as
					// &nbsp; and &gt; renders as spacing and an arrow.
					tableCell.Text += Separator;
					tableCell.Wrap = false;
					tableRow.Cells.Add(tableCell); 
				}
			}

			tableCell = new TableCell();

			// The last cell is text, not a link, and names the current posting rather than a
			// channel, again preferring the localized custom property.
			Posting post = cms.Posting;
			CustomProperty cpCustomPropertyLocal = post.CustomProperties[CustomPropName];
			if (cpCustomPropertyLocal != null)
				tableCell.Text += HttpUtility.HtmlEncode(cpCustomPropertyLocal.Value);
			else
				tableCell.Text += HttpUtility.HtmlEncode(post.DisplayName); 

			tableCell.Wrap = false;
			tableRow.Cells.Add(tableCell);
			
			return tblBread;
		}

		#endregion
	}
}
