<%@ Control Language="C#" AutoEventWireup="false" Inherits="McmsHomeport.McmsHeader" %>
<table class="header" cellspacing="0" cellpadding="4" width="100%">
	<tr>
		<td><asp:Literal id="LTHeaderMcms" runat="server" /></td>
		<td><asp:Literal id="LTHeaderSupport" runat="server" /></td>
		<td><asp:Literal id="LTHeaderSearch" runat="server" /></td>
		<td><asp:Literal id="LTHeaderMicrosoftHome" runat="server" /></td>
		<td align="right"><asp:Button id="McmsHomeport1" runat="server" Text="Homeport" /></td>
	</tr>
</table>
