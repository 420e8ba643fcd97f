<%@ Control Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Modules.DreamSlider.Templates" %>
<%@ Register TagPrefix="ds" TagName="Label" Src="UI/Controls/LabelControl.ascx" %>
<asp:Literal ID="ActiveTab" runat="server" />
<div class="DreamSlider-templates">
  <p>
    <ds:Label ID="lblCategory" runat="server" />
    <asp:DropDownList ID="ddlCategory" runat="server" AutoPostBack="true" />
    <asp:FileUpload ID="fuImportTemplate" runat="server" />
    <asp:LinkButton ID="lbImportTemplate" runat="server" Text="Import template" />
  </p>
  <asp:DataList ID="dlTemplates" runat="server" RepeatColumns="3" RepeatDirection="Horizontal" CellPadding="8" ItemStyle-VerticalAlign="Top">
    <ItemTemplate>
      <asp:Image ID="Image" runat="server" Width="194" Height="110" /><br />
      <b><asp:Label ID="TemplateName" runat="server" /></b><br />
      <asp:Label ID="Description" runat="server" /><br />
      Category: <asp:Label ID="Category" runat="server" /><br />
      Author: <asp:Label ID="Author" runat="server" /> <asp:Label ID="Email" runat="server" /><br />
      Released: <asp:Label ID="ReleaseDate" runat="server" /><br />
      <asp:ImageButton ID="btnEdit" runat="server" ToolTip="Edit" AlternateText="Edit" />
      <asp:ImageButton ID="btnClone" runat="server" ToolTip="Clone" AlternateText="Clone" />
      <asp:ImageButton ID="btnExport" runat="server" ToolTip="Export" AlternateText="Export" />
      <asp:ImageButton ID="btnApply" runat="server" ToolTip="Apply to this module" AlternateText="Apply" />
      <asp:ImageButton ID="btnDelete" runat="server" ToolTip="Delete" AlternateText="Delete" />
    </ItemTemplate>
  </asp:DataList>
</div>
