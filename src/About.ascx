<%@ Control Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Modules.DreamSlider.About" %>
<%@ Register TagPrefix="dnn" TagName="Label" Src="UI/Controls/LabelControl.ascx" %>
<asp:Literal ID="ActiveTab" runat="server" />
<fieldset>
<div class="row"><dnn:Label ID="plProductName" runat="server" /><asp:Label ID="lblProductName" runat="server" /></div>
<div class="row"><dnn:Label ID="plProductVersion" runat="server" /><asp:Label ID="lblProductVersion" runat="server" /></div>
<div class="row"><asp:LinkButton ID="lbSupportForums" runat="server" Text="Support forums" /> | <asp:LinkButton ID="lbProductUpdates" runat="server" Text="Product updates" /></div>
</fieldset>
