<%@ Control Language="VB" AutoEventWireup="false" Inherits="left_menu" %>
<p><a href="manage_voters.aspx">Voters</a> | <a href="add_edit_voters.aspx">Add a voter</a></p>
