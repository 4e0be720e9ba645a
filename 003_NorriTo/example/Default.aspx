<%@ Page Language="C#" %>
<%@ Register TagPrefix="norrito" Namespace="NorriTo" Assembly="NorriTo" %>
<%@ Register TagPrefix="placeholders" Namespace="NorriTo.PlaceholderControls" Assembly="NorriTo" %>
<script runat="server">
	// The example's one template page: the sample repository's postings name it as theirs.
	// Add mode=authoring to a posting's address to edit its XML placeholder. The breadcrumb starts
	// at Products for the pages below it, and at the root channel for the others.
	protected void Page_Load(object sender, EventArgs e)
	{
		XmlContentHelper.DataBind();
	}
</script>
<html>
<head>
	<meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
	<title>NorriTo example</title>
	<style type="text/css">
		.selectedTopChannel { font-weight: bold; }
		.MenuItem, .MenuItemBox { font-family: Verdana, sans-serif; font-size: 12px; }
		.breadcrumb { font-size: 12px; }
	</style>
	<script type="text/javascript">
		// The global navigation calls this on hovering an item: that item's dropdown is shown
		// under it, and every other dropdown is moved out of sight.
		function changeMenu(index, left) {
			for (var i = 0; i < arrHiddenMenus.length; i++)
				arrHiddenMenus[i].style.left = "-200px";
			document.getElementById("hiddenmenu" + index).style.left = left + "px";
		}
	</script>
</head>
<body>
	<form id="TemplateForm" method="post" runat="server">
		<norrito:WIntlDhtmlGlobalNavigationControl id="GlobalNavigation" runat="server" />
		<div style="margin-top: 100px">
			<norrito:WIntlBreadcrumbControl id="Breadcrumb" runat="server" TopChannel="/Channels/Products" ChannelName="DisplayName" />
			<table>
				<tr>
					<td valign="top"><norrito:WIntlNavigationControl id="Navigation" runat="server" /></td>
					<td valign="top">
						<placeholders:WIntlMultiLingualXmlPlaceholder id="XmlContent" runat="server"
							PlaceholderToBind="XmlContent" XsltStylesheet="~/sample.xslt" />
						<asp:Button id="Save" runat="server" Text="Save" />
						<placeholders:WIntlMultiLingualXmlControlHelper id="XmlContentHelper" runat="server" />
					</td>
				</tr>
			</table>
		</div>
	</form>
</body>
</html>
