<%@ Control Language="VB" AutoEventWireup="false" Inherits="header" %>
<h1>Online Voting</h1>
