<%@ Control Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Modules.DreamSlider.ControlPanel" %>
<div class="DreamSlider-cotrolpanel">
<ul class="Tabs">
<li id="li1"><asp:LinkButton ID="cmdSettings" runat="server" Text="Settings" CausesValidation="false" /></li>
<li id="li2"><asp:LinkButton ID="cmdSlides" runat="server" Text="Slides" CausesValidation="false" /></li>
<li id="li3"><asp:LinkButton ID="cmdTemplates" runat="server" Text="Templates" CausesValidation="false" /></li>
<li id="li4"><asp:LinkButton ID="cmdAbout" runat="server" Text="About" CausesValidation="false" /></li>
<li id="li5"><asp:LinkButton ID="cmdReturn" runat="server" Text="Return" CausesValidation="false" /></li>
</ul>
<div class="Content"><asp:PlaceHolder ID="phContainer" runat="server" /></div>
<div class="Footer"><asp:Label ID="lblProductVersion" runat="server" /> <asp:Label ID="lblCopyRight" runat="server" /></div>
</div>
