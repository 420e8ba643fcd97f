<%@ Control Language="C#" AutoEventWireup="false" %>
<div id="ContentPane" runat="server"></div>
