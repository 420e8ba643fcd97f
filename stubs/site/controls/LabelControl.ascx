<%@ Control Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.UI.UserControls.LabelControl" %>
<asp:Label ID="lblLabel" runat="server" CssClass="SubHead" />
