// Stand-in for System.Web.UI.Design.ControlDesigner (System.Design), whose constructor throws
// NotImplementedException under Mono. 003_NorriTo's designers build against this one.
using System.ComponentModel;
using System.IO;

namespace System.Web.UI.Design
{
	public class ControlDesigner
	{
		private Control control;

		public virtual void Initialize(IComponent component)
		{
			control = (Control)component;
		}

		/// <summary>The control as it renders.</summary>
		public virtual string GetDesignTimeHtml()
		{
			return Render(control);
		}

		/// <summary>The markup of the control's child controls, which it persists inside its tag.</summary>
		public virtual string GetPersistInnerHtml()
		{
			string html = "";
			foreach (Control child in control.Controls)
				html += Render(child);
			return html;
		}

		private static string Render(Control target)
		{
			var writer = new StringWriter();
			target.RenderControl(new HtmlTextWriter(writer));
			return writer.ToString();
		}
	}
}
