<%@ Control Language="VB" AutoEventWireup="false" Inherits="header_html" %>
<head><title>Online Voting</title></head>
