<%@ Page Language="C#" AutoEventWireup="false" Inherits="McmsHomeport.McmsHomeport" %>
<%@ Register TagPrefix="uc1" TagName="McmsHeader" Src="McmsHeader.ascx" %>
<html>
<head>
	<title>Homeport</title>
	<style type="text/css">
		.menuBar { background-color: #ffffff; }
		.menuBarOver { background-color: #dde6f0; }
		.menuBarFont { font-family: Verdana, sans-serif; font-size: 11px; }
	</style>
	<script type="text/javascript">
		// The left menu's tables call these: a table is highlighted while the pointer is on it,
		// and the highlight of one the pointer has left is removed after a short delay.
		var removeTimer = null;
		function rollon(menu) { menu.className = "menuBarOver"; }
		function rolloff(menu) { menu.className = "menuBar"; }
		function delayRemove() { window.clearTimeout(removeTimer); }
		function cancelDelay() {
			removeTimer = window.setTimeout(function () {
				var tables = document.getElementsByTagName("table");
				for (var i = 0; i < tables.length; i++)
					if (tables[i].className == "menuBarOver") rolloff(tables[i]);
			}, 500);
		}
	</script>
</head>
<body>
	<form id="McmsHomeportForm" method="post" runat="server">
		<uc1:McmsHeader id="McmsHeader1" runat="server" />
		<table cellspacing="0" cellpadding="4" width="100%">
			<tr>
				<td valign="top" width="201"><asp:Literal id="LeftNav" runat="server" /></td>
				<td valign="top">
					<asp:LinkButton id="BTMcmsHomeport" runat="server" /> |
					<asp:LinkButton id="BTNetEnterpriseServer" runat="server" />
					<h2><asp:Label id="LBMCMS" runat="server" /></h2>
					<p><asp:Label id="LBMCMSContent" runat="server" /></p>
					<h3><asp:Label id="LBMCMSRelatedLinks" runat="server" /></h3>
					<p><asp:Label id="LBMCMSRelatedLinksContent" runat="server" /></p>
				</td>
				<td valign="top" width="200">
					<asp:Table id="tablePressRelease" runat="server">
						<asp:TableRow><asp:TableCell><asp:Literal id="LTMcmsNews" runat="server" /></asp:TableCell></asp:TableRow>
						<asp:TableRow><asp:TableCell><asp:Literal id="LTCommunityWebPage" runat="server" /></asp:TableCell></asp:TableRow>
						<asp:TableRow><asp:TableCell><asp:Literal id="LTDownloads" runat="server" /></asp:TableCell></asp:TableRow>
						<asp:TableRow><asp:TableCell><asp:Literal id="LTWhitePapers" runat="server" /></asp:TableCell></asp:TableRow>
						<asp:TableRow><asp:TableCell><asp:Literal id="LTKBArticles" runat="server" /></asp:TableCell></asp:TableRow>
						<asp:TableRow><asp:TableCell><asp:Literal id="LTMSPress" runat="server" /></asp:TableCell></asp:TableRow>
						<asp:TableRow><asp:TableCell><asp:Literal id="LTGotDotNet" runat="server" /></asp:TableCell></asp:TableRow>
					</asp:Table>
				</td>
			</tr>
		</table>
	</form>
</body>
</html>
