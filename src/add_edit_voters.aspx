<%@ Page Language="VB" AutoEventWireup="false" Inherits="add_edit_voters" %>
<%@ Register TagPrefix="uc" TagName="header_html" Src="header_html.ascx" %>
<%@ Register TagPrefix="uc" TagName="header" Src="header.ascx" %>
<%@ Register TagPrefix="uc" TagName="left_menu" Src="left_menu.ascx" %>
<html>
<uc:header_html id="Header_html1" runat="server" />
<body>
<uc:header id="Header1" runat="server" />
<uc:left_menu id="Left_menu1" runat="server" />
<p><%= mesg_out %></p>
<form method="post">
<input type="hidden" name="action" value="<%= action_out %>" />
User name: <input name="voter_user_name" value="<%= Server.HtmlEncode(voter_user_name) %>" /><br />
Name: <input name="voter_name" value="<%= Server.HtmlEncode(voter_name) %>" /><br />
E-mail: <input name="voter_email_id" value="<%= Server.HtmlEncode(voter_email_id) %>" /><br />
<input type="submit" value="Save" />
</form>
</body>
</html>
