/*
 * Renders the navigation control at design time as its DesignText string. Initialize must run
 * first, since it stores the component that GetDesignTimeHtml reads.
 */
using System.ComponentModel;
using System.IO;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.WebControls;
using Microsoft.Web.UI.WebControls;

using Microsoft.ContentManagement.WebControls;
using Microsoft.ContentManagement.Publishing;

namespace NorriTo.Design
{
	public class WIntlNavigationDesigner : ControlDesigner
	{
		private WIntlNavigationControl navigationControl;

		public override string GetDesignTimeHtml() 
		{
			StringWriter strWriter = new StringWriter();
			HtmlTextWriter textWriter = new HtmlTextWriter(strWriter);

			textWriter.Write(navigationControl.DesignText);
			GetPersistInnerHtml();

			return strWriter.ToString();
		}

		public override void Initialize(IComponent component) 
		{
			base.Initialize(component);
			// The cast throws InvalidCastException if this designer is attached to a component of
			// any other type.
			navigationControl = (WIntlNavigationControl)component;
		}
	}
}
