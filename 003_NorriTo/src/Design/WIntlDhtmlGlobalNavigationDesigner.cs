using System.Web.UI;
using System.Web.UI.Design;
using System.IO;

// In order for our designer to work properly we need to make sure
// we have properly included the using statements for the areas of
// .NET framework we will utilize.


namespace NorriTo.Design
{
	public class WIntlDhtmlGlobalNavigationDesigner : ControlDesigner 
	{
		private WIntlDhtmlGlobalNavigationControl myControl;

		/// <summary>
		/// Shows a plain div holding DesignText in the control's CSS class instead of rendering the
		/// live menu, which needs a CMS context.
		/// </summary>
		public override string GetDesignTimeHtml()
		{
			//This method defines how your control should look at designtime
			StringWriter sw = new StringWriter ();
			HtmlTextWriter tw = new HtmlTextWriter (sw);
			tw.Write("<div class='" + myControl.CssClass + "'>");
			tw.Write (myControl.DesignText);
			tw.Write  ("</div>");
		
			base.GetPersistInnerHtml ();
			return sw.ToString();
        }
        
        public override void Initialize(System.ComponentModel.IComponent component)
		{
			base.Initialize (component);
			// The Designer attribute ties this designer only to WIntlDhtmlGlobalNavigationControl,
			// so this cast matches the component it receives.
			this.myControl = (WIntlDhtmlGlobalNavigationControl) component;
		}
	}
}
