<%@ Page Language="C#" %>
<%@ Import Namespace="System.ComponentModel" %>
<script runat="server">
	// Does the design host's part for the three controls that name a designer: the designer that
	// the control's Designer attribute names, initialized with the control, gives its design-time view.
	// The navigation control has no design text of its own; the page gives it one, as a designer would.
	protected override void Render(HtmlTextWriter writer)
	{
		foreach (Control control in new Control[] { new NorriTo.WIntlBreadcrumbControl(), new NorriTo.WIntlDhtmlGlobalNavigationControl(), new NorriTo.WIntlNavigationControl { DesignText = "Navigation Control" } })
		{
			var attribute = (DesignerAttribute)control.GetType().GetCustomAttributes(typeof(DesignerAttribute), false)[0];
			object designer = Activator.CreateInstance(Type.GetType(attribute.DesignerTypeName));
			designer.GetType().GetMethod("Initialize").Invoke(designer, new object[] { control });
			writer.Write(designer.GetType().GetMethod("GetDesignTimeHtml").Invoke(designer, null) + "\n");
		}
	}
</script>
