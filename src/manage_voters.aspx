<%@ Page Language="VB" AutoEventWireup="false" Inherits="manage_voters" %>
<%@ Register TagPrefix="uc" TagName="header_html" Src="header_html.ascx" %>
<%@ Register TagPrefix="uc" TagName="header" Src="header.ascx" %>
<%@ Register TagPrefix="uc" TagName="left_menu" Src="left_menu.ascx" %>
<html>
<uc:header_html id="Header_html1" runat="server" />
<body>
<uc:header id="Header1" runat="server" />
<uc:left_menu id="Left_menu1" runat="server" />
<p><%= mesg_out %></p>
<table>
<tr><th>User name</th><th>Name</th><th>E-mail</th></tr>
<% For Each row As Object In d_list.Rows %>
<tr><td><a href="add_edit_voters.aspx?action=edit&amp;voter_id=<%= row("voter_id") %>"><%= Server.HtmlEncode(row("voter_user_name").ToString()) %></a></td>
<td><%= Server.HtmlEncode(row("voter_name").ToString()) %></td><td><%= Server.HtmlEncode(row("voter_email_id").ToString()) %></td></tr>
<% Next %>
</table>
<p><a href="add_edit_voters.aspx">Add a voter</a></p>
</body>
</html>
