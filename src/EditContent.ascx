<%@ Control Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Modules.DreamSlider.EditContent" %>
<%@ Register TagPrefix="ds" TagName="Upload" Src="UI/Controls/Upload.ascx" %>
<table class="DS-EditContent" cellpadding="3">
  <tr><td>Slide</td><td><asp:CheckBox ID="chkEnabled" runat="server" Text="Enabled" />
    Language <asp:DropDownList ID="ddlLocale" runat="server"><asp:ListItem Value="all">All languages</asp:ListItem></asp:DropDownList>
    Order <asp:TextBox ID="txtSortOrder" runat="server" Columns="4" />
    <asp:RegularExpressionValidator ID="valSortOrder" runat="server" ControlToValidate="txtSortOrder" ValidationExpression="^-?\d+$" ErrorMessage="Enter a whole number." Display="Dynamic" />
    <asp:RequiredFieldValidator ID="valSortOrderRequired" runat="server" ControlToValidate="txtSortOrder" ErrorMessage="Enter the order." Display="Dynamic" />
    <asp:RangeValidator ID="valSortOrderRange" runat="server" ControlToValidate="txtSortOrder" Type="Integer" MinimumValue="-2147483648" MaximumValue="2147483647" ErrorMessage="Enter a whole number from -2147483648 to 2147483647." Display="Dynamic" /></td></tr>
  <tr><td>Shows</td><td><asp:RadioButtonList ID="rblMode" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
    <asp:ListItem Value="0">Image</asp:ListItem><asp:ListItem Value="1">Modules</asp:ListItem><asp:ListItem Value="2">Media</asp:ListItem></asp:RadioButtonList></td></tr>
  <tr><td>Image</td><td><asp:TextBox ID="txtImagePath" runat="server" Columns="40" /> <asp:HyperLink ID="lnkImage" runat="server" Text="Pick" /> <asp:HyperLink ID="lnkCrop" runat="server" Text="Crop" />
    Alt <asp:TextBox ID="txtImageAlt" runat="server" /></td></tr>
  <tr><td>Upload image</td><td><ds:Upload ID="ctlUpload" runat="server" /></td></tr>
  <tr><td>Thumbnail</td><td><asp:TextBox ID="txtThumbnailPath" runat="server" Columns="40" /> <asp:HyperLink ID="lnkThumbnail" runat="server" Text="Pick" />
    Alt <asp:TextBox ID="txtThumbnailAlt" runat="server" /></td></tr>
  <tr><td>Link</td><td><asp:TextBox ID="txtLink" runat="server" Columns="40" /> <asp:CheckBox ID="chkTarget" runat="server" Text="New window" />
    <asp:CustomValidator ID="valLink" runat="server" ControlToValidate="txtLink" ErrorMessage="Enter a full URL." Display="Dynamic" /></td></tr>
  <tr><td>Intro text</td><td><asp:CheckBox ID="chkShowIntrotext" runat="server" Text="Show" /></td></tr>
  <tr><td>Title</td><td><asp:TextBox ID="txtTitle" runat="server" Columns="60" /></td></tr>
  <tr><td>Subtitle</td><td><asp:TextBox ID="txtSubTitle" runat="server" Columns="60" /></td></tr>
  <tr><td>Description</td><td><asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
  <tr><td>Content</td><td><asp:CheckBox ID="chkShowContent" runat="server" Text="Show" /><br /><asp:TextBox ID="txtContent" runat="server" TextMode="MultiLine" Rows="5" Columns="60" /></td></tr>
  <tr><td>Break line</td><td><asp:TextBox ID="txtBreakLine" runat="server" /></td></tr>
  <tr><td>Tooltip</td><td><asp:CheckBox ID="chkShowTooltip" runat="server" Text="Show" /><br /><asp:TextBox ID="txtTooltip" runat="server" TextMode="MultiLine" Rows="2" Columns="60" /></td></tr>
  <tr><td>Visible to</td><td><asp:CheckBoxList ID="cblRoles" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /> (none: everyone)</td></tr>
  <tr><td>Modules</td><td><asp:CheckBoxList ID="cblModules" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /> <asp:CheckBox ID="chkWrapModules" runat="server" Text="Wrap modules" /></td></tr>
  <tr><td>Media</td><td>File <asp:TextBox ID="MediaURL" runat="server" Columns="40" /> <asp:HyperLink ID="lnkMedia" runat="server" Text="Pick" />
    Preview image <asp:TextBox ID="MediaPreviewImageURL" runat="server" Columns="30" /> <asp:HyperLink ID="lnkPreview" runat="server" Text="Pick" /><br />
    Skin <asp:TextBox ID="MediaSkin" runat="server" Columns="10" />
    Autostart <asp:DropDownList ID="MediaAutostart" runat="server"><asp:ListItem>false</asp:ListItem><asp:ListItem>true</asp:ListItem></asp:DropDownList>
    Control bar <asp:DropDownList ID="MediaControlbar" runat="server"><asp:ListItem>bottom</asp:ListItem><asp:ListItem>over</asp:ListItem><asp:ListItem>none</asp:ListItem></asp:DropDownList>
    Repeat <asp:DropDownList ID="MediaRepeat" runat="server"><asp:ListItem>none</asp:ListItem><asp:ListItem>list</asp:ListItem><asp:ListItem>always</asp:ListItem><asp:ListItem>single</asp:ListItem></asp:DropDownList>
    Stretching <asp:DropDownList ID="MediaStretching" runat="server"><asp:ListItem>uniform</asp:ListItem><asp:ListItem>none</asp:ListItem><asp:ListItem>exactfit</asp:ListItem><asp:ListItem>fill</asp:ListItem></asp:DropDownList><br />
    Volume <asp:TextBox ID="MediaVolume" runat="server" Columns="3" Text="90" />
    <asp:RangeValidator ID="valVolume" runat="server" ControlToValidate="MediaVolume" Type="Integer" MinimumValue="0" MaximumValue="100" ErrorMessage="0 to 100." Display="Dynamic" />
    Window mode <asp:DropDownList ID="MediaWmode" runat="server"><asp:ListItem>opaque</asp:ListItem><asp:ListItem>transparent</asp:ListItem><asp:ListItem>window</asp:ListItem></asp:DropDownList>
    Width <asp:TextBox ID="MediaWidth" runat="server" Columns="4" /> Height <asp:TextBox ID="MediaHeight" runat="server" Columns="4" /></td></tr>
  <tr><td>Shown from</td><td><asp:TextBox ID="txtStartDate" runat="server" /> <asp:HyperLink ID="lnkStartDate" runat="server" Text="Calendar" />
    <asp:CustomValidator ID="valStartDate" runat="server" ControlToValidate="txtStartDate" ErrorMessage="Enter a date." Display="Dynamic" />
    until <asp:TextBox ID="txtEndDate" runat="server" /> <asp:HyperLink ID="lnkEndDate" runat="server" Text="Calendar" />
    <asp:CustomValidator ID="valEndDate" runat="server" ControlToValidate="txtEndDate" ErrorMessage="Enter a date." Display="Dynamic" /></td></tr>
  <tr><td>Search</td><td><asp:CheckBox ID="chkIsSearchable" runat="server" Text="Searchable" /> Summary <asp:TextBox ID="txtSearchSummary" runat="server" Columns="50" /></td></tr>
</table>
<p><asp:LinkButton ID="cmdUpdate" runat="server" Text="Save" /> <asp:HyperLink ID="lnkCancel" runat="server" Text="Cancel" /></p>
