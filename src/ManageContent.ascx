<%@ Control Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Modules.DreamSlider.ManageContent" %>
<p><asp:HyperLink ID="lnkAdd" runat="server" Text="Add slide" /></p>
<asp:GridView ID="grdSlides" runat="server" AutoGenerateColumns="false" EmptyDataText="No slides yet." CellPadding="4" GridLines="Horizontal">
  <Columns>
    <asp:HyperLinkField Text="Edit" DataNavigateUrlFields="ItemId" />
    <asp:BoundField DataField="SortOrder" HeaderText="Order" />
    <asp:BoundField DataField="Title" HeaderText="Title" />
    <asp:BoundField DataField="Mode" HeaderText="Mode (0 image, 1 modules, 2 media)" />
    <asp:BoundField DataField="Locale" HeaderText="Language" />
    <asp:CheckBoxField DataField="IsEnabled" HeaderText="Enabled" />
    <asp:TemplateField><ItemTemplate><asp:LinkButton runat="server" CommandName="Del" CommandArgument='<%# Eval("ItemId") %>' Text="Delete" OnClientClick="return confirm('Delete this slide?');" /></ItemTemplate></asp:TemplateField>
  </Columns>
</asp:GridView>
