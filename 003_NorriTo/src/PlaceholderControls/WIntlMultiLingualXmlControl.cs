using System;
using System.Drawing;
using System.Diagnostics;
using System.Xml;
using System.Xml.Xsl;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel;
using Microsoft.ContentManagement.Publishing;
using Microsoft.ContentManagement.Publishing.Extensions.Placeholders;
using Microsoft.ContentManagement.WebControls;

namespace NorriTo.PlaceholderControls
{
	/// <summary>
	/// HELPER CLASS
	/// </summary>
	[ToolboxData("<{0}:WIntlMultiLingualXmlControlHelper runat=server></{0}:WIntlMultiLingualXmlControlHelper>")]
	public class WIntlMultiLingualXmlControlHelper : WebControl 
	{
		private TextBox tbxXmlContent;
		private XmlDataDocument xmlDataDoc;

		/// <summary>
		/// Initializes the International Xml settings page.
		/// </summary>
		public WIntlMultiLingualXmlControlHelper()
		{
		}

		/// <summary>
		/// Primary function used to create the Xml Data Document for the webform.
		/// </summary>
		public XmlDataDocument CreateXmlDataDoc(string xmlString)
		{
			// An empty placeholder gives an empty document; stored XML that fails to parse is an
			// error, so that no caller shows it as blank content or saves over it.
			try
			{
				this.xmlDataDoc = new XmlDataDocument();
				// With no resolver, a DTD or external entity named in the stored XML is never
				// fetched while loading.
				this.xmlDataDoc.XmlResolver = null;
				this.xmlDataDoc.LoadXml( xmlString );
				
				return this.xmlDataDoc;
			}
			catch(Exception exp)
			{
				string strMsg = exp.Message;
				if(!String.IsNullOrEmpty(xmlString))
					throw;
			}
			return this.xmlDataDoc;
		}

		/// <summary>
		/// Function used to populate initial values of placeholder when authoring and displaying
		/// on the screen, this procedure is called from the OnDataBindings function.
		/// </summary>
		private void PopulateInitialValues()
		{
			CmsHttpContext cmsHttpContext = CmsHttpContext.Current;
			XmlPlaceholder plhXmlContent = (XmlPlaceholder)cmsHttpContext.Posting.Placeholders["XmlContent"];
			
			// Equals(null) is called on the cast result, so a missing placeholder throws here
			// rather than skipping the assignment.
			if(!plhXmlContent.Equals(null))
			{
				tbxXmlContent.Text = plhXmlContent.XmlAsString;
			}
		}

		protected override void OnDataBinding(EventArgs e)
		{
			base.OnDataBinding(e);
			PopulateInitialValues();
		}

		/// <summary>
		/// Event fired when the control is created on the page. In InitializeComponent the event was created.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			// Create the controls that will be rendered.
			this.tbxXmlContent = new TextBox();
			// Placeholder text shown until PopulateInitialValues overwrites it from the posting.
			this.tbxXmlContent.Text = "XmlContent";
			this.tbxXmlContent.CssClass = this.CssClass;
		
			//
			// CreateChildControls()
			//
			this.EnsureChildControls();

			//
			// Always call the base function! :)
			//
			base.OnInit (e);
		
		}   

		/// <summary>
		/// The literal fragments open a table, close the first cell and row, then open the cell
		/// that holds the text box; the final literal closes cell, row and table, so the pieces
		/// must be added in this order.
		/// </summary>
		protected override void CreateChildControls()
		{
			// Set wrapper HTML for xml controls
			string sectionStart = "<table>";
			sectionStart = sectionStart + "<tr>";
			sectionStart = sectionStart + "<td colspan='2' class='" + this.CssClass + "'>";
				
			string sectionMiddle = "</td>";		
			sectionMiddle = sectionMiddle + "</tr><tr>";
			sectionMiddle = sectionMiddle + "<td class='" + this.CssClass + "'>";

			Controls.Add(new LiteralControl(sectionStart));
			
			//
			//XML Section
			//
			sectionStart = sectionMiddle + "</td>";
			sectionStart = sectionStart + "Xml Content1" + "<br>";
			sectionStart = sectionStart + "<td class='" + this.CssClass + "'>";
			Controls.Add(new LiteralControl(sectionStart));
			
			//Add textbox control
			this.tbxXmlContent.Height = Unit.Pixel(200);
			this.tbxXmlContent.Columns= 100;
			this.tbxXmlContent.TextMode = TextBoxMode.MultiLine;
			this.tbxXmlContent.Wrap = true;
			this.tbxXmlContent.BackColor = Color.Blue;

			Controls.Add(this.tbxXmlContent);
			//End add control

			Controls.Add(new LiteralControl("</td>" + "</tr>" + "</table>"));			
			//End Xml Section
		}
	}

	/// <summary>
	/// WIntlMultiLingualXmlPlaceholder
	/// </summary>
	[ToolboxData("<{0}:WIntlMultiLingualXmlPlaceholder runat=server></{0}:WIntlMultiLingualXmlPlaceholder>"),
	ToolboxBitmap(typeof(WIntlMultiLingualXmlPlaceholder), "PlaceholderControls.NorriTo.bmp")
	]
	public class WIntlMultiLingualXmlPlaceholder : BasePlaceholderControl
	{
		private WIntlMultiLingualXmlControlHelper WIntlMultiLingualXmlControlHelper;
		private Panel pnlCtrl;
		private TextBox tbxXmlContentDe;
		private TextBox tbxXmlContentEn;
		private TextBox tbxXmlContentJa;
		private TextBox tbxXmlContentHe;
		private Label lblEn;
		private Label lblJa;
		private Label lblDe;
		private Label lblHe;

		private LiteralControl xmlControl;
		private Label lblXmlContent;

		public WIntlMultiLingualXmlPlaceholder()
		{	
			// The helper is only used to parse stored XML; it is never added to the control tree.
			this.WIntlMultiLingualXmlControlHelper = new WIntlMultiLingualXmlControlHelper();

			// instantiate
			xmlControl = new LiteralControl();
			lblXmlContent = new Label();
		
			this.pnlCtrl = new Panel();
			this.tbxXmlContentDe = new TextBox();
			this.tbxXmlContentEn = new TextBox();
			this.tbxXmlContentJa = new TextBox();
			this.tbxXmlContentHe = new TextBox();
			this.lblEn = new Label();
			this.lblJa = new Label();
			this.lblDe = new Label();
			this.lblHe = new Label();

			// The panel holds label and box pairs in the order English, Japanese, German, Hebrew,
			// matching the element order written by SavePlaceholderContent.
			this.Controls.Add(this.pnlCtrl);
			this.pnlCtrl.Controls.Add(this.lblEn);
			this.pnlCtrl.Controls.Add(this.tbxXmlContentEn);
			this.pnlCtrl.Controls.Add(this.lblJa);
			this.pnlCtrl.Controls.Add(this.tbxXmlContentJa);
			this.pnlCtrl.Controls.Add(this.lblDe);
			this.pnlCtrl.Controls.Add(this.tbxXmlContentDe);
			this.pnlCtrl.Controls.Add(this.lblHe);
			this.pnlCtrl.Controls.Add(this.tbxXmlContentHe);

			string delim = " :: ";
			Trace.WriteLine(System.DateTime.Now + delim + "Control" + delim + "International Xml Control" + delim + "This is the constructor for the International Xml Control.");
			
			//Write out to trace log immediately
			Trace.Flush();
		}
		
		[Category("Appearance"),
		Bindable(true),
		Browsable(true)
		]
		public string XsltStylesheet
		{
			get
			{
				// ViewState holds null until the property is set; an empty string means no
				// stylesheet, and Transform then renders nothing.
				string s = (String)ViewState["XsltStylesheet"];
				return ((s == null) ? string.Empty : s);
			}

			set
			{
				ViewState["XsltStylesheet"] = value;
			}
		}
		
		/// <summary>
		/// The init method..
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			base.OnInit(e);
		}

		protected override void CreateAuthoringChildControls(BaseModeContainer authorContainer)
		{
			//Create the TextBox control
			this.pnlCtrl.Height = Unit.Pixel(200);
			this.pnlCtrl.Width = Unit.Pixel(200);

			this.tbxXmlContentEn.Height = Unit.Pixel(50);
			this.tbxXmlContentEn.Columns= 50;
			this.tbxXmlContentEn.TextMode = TextBoxMode.MultiLine;
			this.tbxXmlContentEn.Wrap = true;

			this.tbxXmlContentJa.Height = Unit.Pixel(50);
			this.tbxXmlContentJa.Columns= 50;
			this.tbxXmlContentJa.TextMode = TextBoxMode.MultiLine;
			this.tbxXmlContentJa.Wrap = true;

			this.tbxXmlContentDe.Height = Unit.Pixel(50);
			this.tbxXmlContentDe.Columns= 50;
			this.tbxXmlContentDe.TextMode = TextBoxMode.MultiLine;
			this.tbxXmlContentDe.Wrap = true;

			this.tbxXmlContentHe.Height = Unit.Pixel(50);
			this.tbxXmlContentHe.Columns= 50;
			this.tbxXmlContentHe.TextMode = TextBoxMode.MultiLine;
			this.tbxXmlContentHe.Wrap = true;

			//Add Culture info lables.
			this.lblEn.Text = "English:";
			// Each label after the first starts with a newline to separate it from the previous
			// box.
			this.lblJa.Text = "\nJapanese:";
			this.lblDe.Text = "\nDeutsch:";
			this.lblHe.Text = "\nעברית:";

			//end culture info labels.

			authorContainer.Controls.Add(this.pnlCtrl);
		}

		protected override void CreatePresentationChildControls(BaseModeContainer presentationContainer)
		{
			//Add the control to the Controls collection
			presentationContainer.Controls.Add(xmlControl);
			presentationContainer.Controls.Add(lblXmlContent);
		}
		
		protected override void LoadPlaceholderContentForPresentation(PlaceholderControlEventArgs e)
		{	
			XmlPlaceholder plhXmlContent = (XmlPlaceholder)this.BoundPlaceholder;

			string xmlContent = plhXmlContent.XmlAsString;
			XmlDataDocument xmlDoc = this.WIntlMultiLingualXmlControlHelper.CreateXmlDataDoc(xmlContent);

			// The reader's text depends on the browser language, not on anything stored per
			// reader.
			string displayContent = Transform(xmlDoc);
			lblXmlContent.Text = displayContent;

			// The panel is hidden in presentation so the editor boxes never render for readers.
			this.pnlCtrl.Visible = false;
		}

		protected override void LoadPlaceholderContentForAuthoring(PlaceholderControlEventArgs e)
		{
			XmlPlaceholder plhXmlContent = (XmlPlaceholder)this.BoundPlaceholder;

			string xmlContent = plhXmlContent.XmlAsString;
			XmlDataDocument xmlDoc = this.WIntlMultiLingualXmlControlHelper.CreateXmlDataDoc(xmlContent);

			//Get specific xml information on the fields during Authoring NOT PRESENTATION.
			this.tbxXmlContentEn.Text = Transform(xmlDoc, "EN");
			this.tbxXmlContentJa.Text = Transform(xmlDoc, "JA");
			this.tbxXmlContentDe.Text = Transform(xmlDoc, "DE");
			this.tbxXmlContentHe.Text = Transform(xmlDoc, "HE");

			this.pnlCtrl.Visible = true;
		}

		protected override void OnPopulatingDefaultContent(PlaceholderControlCancelEventArgs e)
		{
			try
			{
				// The same placeholder text goes into all four boxes, so an unedited save stores
				// it once per language.
				string strDefaultContent = "<defaultContent>Enter XML</defaultContent>";

				this.tbxXmlContentEn.Text = strDefaultContent;
				this.tbxXmlContentDe.Text = strDefaultContent;
				this.tbxXmlContentJa.Text = strDefaultContent;
				this.tbxXmlContentHe.Text = strDefaultContent;

				pnlCtrl.Visible = true;
			}
			catch(Exception exp)
			{
				string strMyError = exp.Message;
			}
		}

		protected override void SavePlaceholderContent(PlaceholderControlSaveEventArgs e)
		{
			XmlPlaceholder plhXmlContent = (XmlPlaceholder)this.BoundPlaceholder;

			if(!plhXmlContent.Equals(null))
			{
				// Markup typed by an editor becomes child elements; text that is not well-formed
				// XML, such as "a<b" or "Fish & Chips", is stored escaped.
				string strXmlString = "<sample>";
				strXmlString = strXmlString + "<EN>" + XmlFragment(this.tbxXmlContentEn.Text) + "</EN>";
				strXmlString = strXmlString + "<JA>" + XmlFragment(this.tbxXmlContentJa.Text) + "</JA>";
				strXmlString = strXmlString + "<DE>" + XmlFragment(this.tbxXmlContentDe.Text) + "</DE>";
				strXmlString = strXmlString + "<HE>" + XmlFragment(this.tbxXmlContentHe.Text) + "</HE>";
				strXmlString = strXmlString + "</sample>";

				plhXmlContent.XmlAsString = strXmlString;
			}
		}

		/// <summary>
		/// The box text as it is when it is well-formed XML content, else escaped as text.
		/// </summary>
		private string XmlFragment(string boxText)
		{
			try
			{
				new XmlDocument().LoadXml("<sample>" + boxText + "</sample>");
				return boxText;
			}
			catch(XmlException)
			{
				return System.Security.SecurityElement.Escape(boxText);
			}
		}
		
		private string Transform(XmlDataDocument xmlDoc)
		{
			try
			{
				string sHTML = "";

				// English is the fallback: with no Accept-Language header, and where no text is
				// stored for the reader's language.
				string sCultureToSearch = "EN";
				if(HttpContext.Current.Request.UserLanguages != null)
				{
					string sCurUsrCult = HttpContext.Current.Request.UserLanguages[0];
					// Keeps the first two letters upper-cased, e.g. "de-CH" gives "DE", matching the
					// tag names written on save.
					sCultureToSearch = sCurUsrCult.Substring(0,2).ToUpper();
				}
				
				XmlDataDocument xdoc = new XmlDataDocument();
				if(!this.XsltStylesheet.Equals(string.Empty))
				{	
					XslTransform xslt = new XslTransform();

					//Get specific xml information on the fields during presentation NOT AUTHORING.
					XmlNodeList nodeLocale = xmlDoc.GetElementsByTagName(sCultureToSearch);
					if(nodeLocale.Count == 0)
					{
						sCultureToSearch = "EN";
						nodeLocale = xmlDoc.GetElementsByTagName(sCultureToSearch);
					}

					// That language's content, markup and escapes as stored, is rewrapped in a
					// single element named after the culture for the stylesheet.
					sHTML = nodeLocale.Item(0).InnerXml;
					xdoc.LoadXml("<?xml version='1.0' ?>" + "<" + sCultureToSearch + ">" + sHTML + "</" + sCultureToSearch + ">");

					// The stylesheet path is resolved relative to the application, so it must be a
					// virtual path such as "~/x.xslt".
					string stylesheetName = this.Context.Server.MapPath(this.XsltStylesheet);
					xslt.Load(stylesheetName);
					
					StringWriter sw = new StringWriter();
					xslt.Transform(xdoc.CreateNavigator(), null, sw);
					sHTML = sw.GetStringBuilder().ToString(); 
				}
				
				return sHTML;
			}
			catch(Exception exp)
			{
				string strMyErr = exp.Message;
				return "";
			}

		}

		private string Transform( XmlDataDocument xmlDoc, string LocaleString)
		{
			try
			{
				string sHTML = "";

				XmlNodeList nodeLocale = xmlDoc.GetElementsByTagName(LocaleString);

				sHTML = nodeLocale.Item(0).InnerXml;
				
				return sHTML;
			}
			catch(Exception exp)
			{
				string strMyErr = exp.Message;
				return "";
			}
		}
	}
}
