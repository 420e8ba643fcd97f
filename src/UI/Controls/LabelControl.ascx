<%@ Control Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Modules.DreamSlider.UI.Controls.labelcontrol" %>
<span class="dsLabel"><asp:Label ID="lblLabel" runat="server" /> <asp:Image ID="ImageHelp" runat="server" AlternateText="?" /></span>
