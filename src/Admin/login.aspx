<%@ Page Language="VB" MasterPageFile="masterpage.master" CodePage="65001" CodeBehind="login.aspx.vb" Inherits="login" %>
<asp:Content ID="Content" ContentPlaceHolderID="Content" Runat="Server">
<p class="aspnetmaker ewTitle"><%= Language.Phrase("Login") %></p>
<% If login_page.Message <> "" Then %>
<p class="ewErrorMessage"><%= login_page.Message %></p>
<% End If %>
<form name="flogin" id="flogin" method="post" action="login.aspx">
<table border="0" cellspacing="0" cellpadding="4">
	<tr><td><%= Language.Phrase("Username") %></td><td><input type="text" name="username" id="username" value="<%= Server.HtmlEncode(login_page.Username) %>" /></td></tr>
	<tr><td><%= Language.Phrase("Password") %></td><td><input type="password" name="password" id="password" /></td></tr>
	<tr><td>&nbsp;</td><td><label><input type="checkbox" name="rememberme" id="rememberme" value="1" /><%= Language.Phrase("RememberMe") %></label></td></tr>
	<tr><td>&nbsp;</td><td><input type="submit" name="btnsubmit" id="btnsubmit" value="<%= Language.Phrase("Login") %>" /></td></tr>
</table>
</form>
</asp:Content>
