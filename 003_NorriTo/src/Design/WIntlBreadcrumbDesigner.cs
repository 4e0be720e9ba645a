using System.Web.UI;
using System.Web.UI.Design;
using System.IO;

// In order for our designer to work properly we need to make sure
// we have properly included the using statements for the areas of
// .NET framework we will utilize.

namespace NorriTo.Design
{
	public class WIntlBreadcrumbDesigner : ControlDesigner
	{
		private WIntlBreadcrumbControl breadcrumbControl;

		/// <summary>
		/// Shows a plain div holding DesignText in the control's CSS class instead of running the
		/// live CMS lookup, which the designer cannot perform.
		/// </summary>
		public override string GetDesignTimeHtml()
		{
			//This method defines how your control should look at designtime
			StringWriter sw = new StringWriter();
			HtmlTextWriter tw = new HtmlTextWriter(sw);
			tw.Write("<div class='" + breadcrumbControl.CssClass + "'>");
			tw.Write(breadcrumbControl.DesignText);
			tw.Write("</div>");
		
			base.GetPersistInnerHtml();
			return sw.ToString();
        }
        
        public override void Initialize(System.ComponentModel.IComponent component) 
		{
			base.Initialize(component);
			// The designer is attached only to WIntlBreadcrumbControl through its Designer
			// attribute, so this cast matches the component it receives.
			this.breadcrumbControl = (WIntlBreadcrumbControl) component;
		}
	}
}
