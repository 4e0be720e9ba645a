/*
 * Writes a row of absolutely positioned menu headers: first for the top-level channel that holds
 * the current request, then one for each of its child channels. Each header is paired with an
 * offscreen drop-down div that lists that child's own sub-channels. Render chooses the base
 * channel, stores its Guid for IsRootChannel, and then writes markup left to right, advancing
 * leftPosition by an estimated text width and numbering elements through nV. Each drop-down id is
 * collected into an arrHiddenMenus script array, headers call changeMenu on mouse-over, and
 * SelectedRootChannel decides which header gets the selected CSS class.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Diagnostics;
using Microsoft.ContentManagement.Publishing;
using Microsoft.ContentManagement.WebControls;
using Microsoft.ContentManagement.WebControls.Design;
using Microsoft.ContentManagement.Publishing.Extensions.Placeholders;
using NorriTo.Design;

namespace NorriTo
{
	//Defines your control's name, location and iconic image in the VS.NET toolbox
	[
		ToolboxData("<{0}:WIntlDhtmlGlobalNavigationControl runat=server></{0}:WIntlDhtmlGlobalNavigationControl>"),
		ToolboxBitmap(typeof(WIntlDhtmlGlobalNavigationControl), "WIntlToolBoxImage.bmp"),
		Designer(typeof(WIntlDhtmlGlobalNavigationDesigner))
	]
	public class WIntlDhtmlGlobalNavigationControl : WebControl, INamingContainer
	{
		#region Private variables
		private string text;
		//Text that appears in WIntlDhtmlGlobalNavigation in context mode
		private string designText = "IxrelixInternational Dhtml Global Navigation Control";
		//Text that appears in WIntlDhtmlGlobalNavigation in design mode

		private string cssClass = "nonselectedTopChannel";
		//CSS class
		private string startChannel;
		//Starting channel
		private int leftPosition = 10;

		/// <summary>
		/// Vertical pixel offset for the header row; drop-down divs are placed 22 below it, and
		/// leftPosition, starting at 10, is the first header's horizontal offset.
		/// </summary>
		private int topPosition = 63;

		/// <summary>
		/// Localized-name state: CustomPropName is chosen from the browser language in Render, and
		/// the three name fields hold the HTML-encoded label currently being written.
		/// </summary>
		private string culturePref;
		private string CustomPropName;
		private string BaseChannelName;
		private string NavChannelName;
		private string SubChannelName;
		#endregion

		#region constructor

		/// <SUMMARY>
		///Creates a new <code>WIntlDhtmlGlobalNavigationControl</code>
		/// </SUMMARY>
		public WIntlDhtmlGlobalNavigationControl()
		{
			string SeparatorString = " :: ";
			Trace.WriteLine(DateTime.Now + SeparatorString + "Control" + SeparatorString
				+ "Dhtml Global Navigation Control" + SeparatorString + "This is the constructor for the Dhtml Global Navigation Control.");
			Trace.Flush(); 
		}

		#endregion
		
		#region Properties

		/// <SUMMARY>
		///Gets or sets WIntlDhtmlGlobalNavigation's text property.
		/// </SUMMARY>
		[
			Bindable(true),
			Category("Appearance"),
			DefaultValue("")
		]
		public string Text
		{
			get {return text;}
			set { text = value;}
		}

		/// <SUMMARY>
		///Gets or sets WIntlDhtmlGlobalNavigation's WIntlDhtmlGlobalNavigationDesignText property.
		/// </SUMMARY>
		[
			Category("WIntlDhtmlGlobalNavigation"),
			Browsable(true),
			Description("Text that appears in design view.")
		]
		public string DesignText
		{
			get { return designText; }
			set { designText = value; }
		}

		private bool ShouldSerializeDesignText()
		{ return true; }

		/// <SUMMARY>
		///Gets or sets WIntlDhtmlGlobalNavigation's TopPosition Position property.
		/// </SUMMARY>
		[
			Category("Appearance"),
			Browsable(true),
			Description("Starting Top Position for the WIntlDhtmlGlobalNavigation control.") 
		]
		public int TopPosition
		{
			get { return topPosition; }
			set { topPosition = value; }
		}

		private bool ShouldSerializeTopPosition()
		{ return true; }

		/// <SUMMARY>
		///Gets or sets WIntlDhtmlGlobalNavigation's LeftPosition property.
		/// </SUMMARY>
		[
			Category("Appearance"),
			Browsable(true),
			Description("Left Position for the WIntlDhtmlGlobalNavigation control.") 
		]
		public int LeftPosition
		{
			get { return leftPosition; }
			set { leftPosition = value; }
		}

		private bool ShouldSerializeLeftPosition()
		{ return true; }

		/// <SUMMARY>
		///Gets or sets breadcrumb's startChannel property.
		/// </SUMMARY>
		[
			Category("WIntlDhtmlGlobalNavigation"),
			Description("The start Shannel of the WIntlDhtmlGlobalNavigation trail. Defined by the path to the start Channel.") 
		]
		public string StartChannel
		{
			get { return startChannel; }
			set { startChannel = value; }
        }
        
		private bool ShouldSerializeStartChannel()
		{ return true; }

		public enum enumChannelNameOptions {Name, DisplayName}
		private enumChannelNameOptions enumChannelName; 

		/// <SUMMARY>
		///Gets or sets WIntlDhtmlGlobalNavigation's ChannelName property.
		/// </SUMMARY>
		[
			Category("WIntlDhtmlGlobalNavigation"),
			Description("The Channel name type used in the WIntlDhtmlGlobalNavigation. Options are 'DisplayName' and 'Name'.")
		]
		public enumChannelNameOptions ChannelName
		{
			get { return enumChannelName; }
			set { enumChannelName = value; }
        }
        
		private bool ShouldSerializeChannelName()
		{ return true; }
        
		/// <summary>
		/// Render-time state: NavRootChannelGUID must be set before SelectedRootChannel runs, nV
		/// numbers the menuN and hiddenmenuN element pairs, and Arraybuild accumulates the script
		/// array text. Render advances nV, leftPosition and Arraybuild, so their values after one
		/// render carry into any later render of the same instance.
		/// </summary>
		private string NavRootChannelGUID = "";
		private Channel objBaseChannel = null;

		private int nV = 0;
		private string Arraybuild = "    arrHiddenMenus = new Array(";
		private string NewLine = "  \n ";
		private string Separator = " | ";
		#endregion
		/// <SUMMARY> This is the main method of the control. It renders WIntlDhtmlGlobalNavigation </SUMMARY>
		protected override void Render(HtmlTextWriter writer)
		{
			// Grab the current context 
			CmsHttpContext cms = CmsHttpContext.Current;

			// Grab the root site and connected channels
			ChannelCollection chNavChannels = cms.RootChannel.Channels;

			// The two-letter language prefix works as in the breadcrumb control: "ja-JP" gives
			// Japanese, and anything unlisted or missing gives English.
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

			// Finds the child of the root whose subtree holds the current channel. The loop does
			// not stop at a match, so a later matching child would replace an earlier one.
			// Reassigning chNavChannels leaves the enumerated collection unchanged, because
			// foreach fixed it when the loop began.
			if (cms.Channel == cms.RootChannel)
				objBaseChannel = cms.Channel;
			else
			{
				Channel chCurChannel = cms.Channel;
				if (chNavChannels.Count > 0)
				{
					foreach (Channel objTopChannel in chNavChannels)
					{
						string chParentChannelPath = objTopChannel.Path;
						if(chCurChannel.IsDescendantOf(chParentChannelPath))
						{
							objBaseChannel = objTopChannel;
							chNavChannels = objBaseChannel.Channels;
						}
						else if(cms.Channel == objTopChannel)
						{
							objBaseChannel = objTopChannel;
							chNavChannels = objBaseChannel.Channels;
						}
					}
				}
			}

			// If nothing matched, the CMS root becomes the base.
			if (objBaseChannel == null)
				objBaseChannel = cms.RootChannel;

			NavRootChannelGUID = objBaseChannel.Guid;

			// The base header is marked selected only when the request is on the base channel
			// itself; cssClass keeps that value afterwards.
			if(objBaseChannel == cms.Channel)
				cssClass = "selectedTopChannel";

			// Header width is estimated at 8 pixels per character of DisplayName, even when a
			// custom property supplies the shown label. Example: a 6-character name at
			// leftPosition 10 gets width 48, and the next header starts at 10 + 48 + 20 = 78.
			int nChLength = objBaseChannel.DisplayName.Length;
			CustomProperty cpCustomProperty = objBaseChannel.CustomProperties[CustomPropName];
			if (cpCustomProperty != null)
				BaseChannelName = HttpUtility.HtmlEncode(cpCustomProperty.Value);
			else
				BaseChannelName = HttpUtility.HtmlEncode(objBaseChannel.DisplayName);
			
			//<!--Visible Tilelbar -->
			writer.Write("<table border=\"0\" cellpadding=\"2\" cellspacing=\"2\"><tr><td>&nbsp;</td></tr></table>");
			
			//<!-- Channel 1 LVL 1 Div Start -->
			writer.Write("<div nowrap=\"nowrap\" style=\"position:absolute; left:" + leftPosition + "; top:" + topPosition + "; width:" + (nChLength * 8) + ";\" id=\"menu" + nV + "\" class=\"MenuItem\" onMouseOver=\"changeMenu(" + nV + ", " + leftPosition + ")\";>&nbsp;");
			writer.Write("<a href='" + objBaseChannel.Url + "' name=\"menu" + nV + "\">");

			writer.Write("<span nowrap=\"nowrap\" class=\"" + cssClass  + "\">");
			writer.Write(BaseChannelName + "</span></a></div>" + NewLine + NewLine);
			//			<!-- Channel 1 LVL 1 Div End -->
			
			//			<!-- Channel 1 Drop Down Div Start -->
			writer.Write("<div nowrap=\"nowrap\" style=\"position:absolute; left:-200; top:" + (topPosition + 22) + ";\" id=\"hiddenmenu" + nV + "\"><table border=\"0\" cellpadding=\"0\" cellspacing=\"0\"><tr><td></td></tr></table></div>" + NewLine + NewLine);
			// The base channel's drop-down is an empty table but still gets an id in the array, so
			// the menu and hiddenmenu numbers stay aligned.
			Arraybuild += "hiddenmenu" + nV + ",";
			nV = nV + 1;
			leftPosition = leftPosition + (nChLength * 8) + 20;
			//			<!-- Channel 1 Drop Down Div End -->
			
			
			if (objBaseChannel.Channels.Count > 0)
			{
				foreach (Channel objNavChannel in objBaseChannel.Channels)
				{
					nChLength = objNavChannel.DisplayName.Length;

					CustomProperty cpCustomPropertyLocal = objNavChannel.CustomProperties[CustomPropName];
					if (cpCustomPropertyLocal != null)
						NavChannelName = HttpUtility.HtmlEncode(cpCustomPropertyLocal.Value);
					else
						NavChannelName = HttpUtility.HtmlEncode(objNavChannel.DisplayName);

					// Each child header repeats the base pattern: menuN sits at the running left
					// offset, SelectedRootChannel writes the CSS class in the middle of the class
					// attribute, and the label is prefixed by the " | " separator.
					writer.Write("<div nowrap=\"nowrap\" style=\"position:absolute; left:" + leftPosition + ";  top:" + topPosition + "; width:" + (nChLength * 8) + ";\" id=\"menu" + nV + "\" class=\"MenuItem\" onMouseOver=\"changeMenu(" + nV + ", " + leftPosition + ")\";>");
					writer.Write("<a href='" + objNavChannel.Url + "' name=\"menu" + nV + "\">");
					writer.Write("<span nowrap=\"nowrap\" class=\"");
					SelectedRootChannel(objNavChannel, cms.Channel, writer);
					writer.Write("\">" + Separator + NavChannelName + "</span></a>&nbsp;</div>" + NewLine + NewLine);
					
					// The drop-down starts at left -200, outside the visible area, and holds one
					// row per sub-channel of this child.
					writer.Write("<div nowrap=\"nowrap\" style=\"position:absolute; left:-200; top:" + (topPosition + 22) + ";\" id=\"hiddenmenu");
					
					writer.Write(nV + "\"><table border=\"0\" cellpadding=\"3\" cellspacing=\"0\">"); 
					PrintSubChannels(objNavChannel, writer);
					writer.Write("</table></div>" + NewLine + NewLine); 

					Arraybuild += "hiddenmenu" + nV + ",";
					nV = nV + 1;
					leftPosition = leftPosition + (nChLength * 8) + 20;
				}
			}

			// Because the base channel always adds an entry, a trailing comma is always present;
			// Substring(1, l - 2) drops it along with the first leading space. Example: "
			// arrHiddenMenus = new Array(hiddenmenu0,hiddenmenu1," becomes "   arrHiddenMenus =
			// new Array(hiddenmenu0,hiddenmenu1", and the closing parenthesis is added inside the
			// script tag.
			int l = Arraybuild.Length;
			Arraybuild = Arraybuild.Substring(1, l-2);

			writer.Write(NewLine + "<script>" + Arraybuild + ")</script>" + NewLine);
		}

		/// <summary>
		/// Writes one table row per direct child of objStartChannel, linking to its Url with the
		/// localized custom property or DisplayName as HTML-encoded text; nothing is written for a
		/// channel without children. Both branches emit the same markup and differ only in where
		/// the label comes from.
		/// </summary>
		public void PrintSubChannels(Channel objStartChannel, HtmlTextWriter writer)
		{
			if (objStartChannel.Channels.Count > 0)
			{
				foreach (Channel objSubChannel in objStartChannel.Channels)
				{
					CustomProperty cpCustomPropertyLocal = objSubChannel.CustomProperties[CustomPropName];
					if (cpCustomPropertyLocal != null)
					{
						SubChannelName = HttpUtility.HtmlEncode(cpCustomPropertyLocal.Value);
						writer.Write("<tr><td class=\"nonselectedMenuChannel\">"
							+ "<a href=\"" + objSubChannel.Url + "\"><span nowrap=\"nowrap\" class=\"MenuItemBox\">"
							+ SubChannelName + "</span></a></td></tr>");
					}
					else
					{
						SubChannelName = HttpUtility.HtmlEncode(objSubChannel.DisplayName);
						writer.Write("<tr><td class=\"nonselectedMenuChannel\"><a href=\""
							+ objSubChannel.Url + "\"><span nowrap=\"nowrap\" class=\"MenuItemBox\">"
							+ SubChannelName + "</span></a></td></tr>");
					}

				}
			}
		}

		/// <summary>
		/// Writes the class name for the header of objTheCurrentChannel. It walks up from the
		/// requested channel until it reaches the ancestor whose parent is the navigation base,
		/// then compares that ancestor's Guid with the header's. Example: with base B, a request on
		/// B/X/Y and header X, Y's parent X is not the base, so it recurses with X; X's parent is B
		/// and X matches, giving selectedTopChannel. A request on B itself gives the non-selected
		/// class for every header.
		/// </summary>
		private void SelectedRootChannel(Channel objTheCurrentChannel, Channel objCurrentSelectedChannel, HtmlTextWriter writer)
		{
			string selectedClassName = "";
			string nonSelctedClassName = "";

			selectedClassName = "selectedTopChannel";
			nonSelctedClassName = "nonselectedTopChannel";

			if (IsRootChannel(objCurrentSelectedChannel))
			{
				writer.Write(nonSelctedClassName);
				return;
			}

			if (!IsRootChannel(objCurrentSelectedChannel.Parent))
			{
				SelectedRootChannel(objTheCurrentChannel, objCurrentSelectedChannel.Parent, writer);
			}
			else if(objTheCurrentChannel.Guid == objCurrentSelectedChannel.Guid)
			{
				writer.Write(selectedClassName);
			}
			else
			{
				writer.Write(nonSelctedClassName);
			}
		}

		// Method to identify a root channel
		private bool IsRootChannel(Channel objRootChannel)
		{
			// Root here means the navigation base chosen in Render, compared by Guid string, not
			// the CMS root channel.
			bool bIsRootChannel = false;

			if (objRootChannel.Guid == NavRootChannelGUID)
			{
				bIsRootChannel = true;
			}

			return bIsRootChannel;
		}
	}
}
