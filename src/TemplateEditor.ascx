<%@ Control Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Modules.DreamSlider.TemplateEditor" %>
<%@ Register TagPrefix="dnn" TagName="Label" Src="~/controls/LabelControl.ascx" %>
<%@ Register TagPrefix="ds" TagName="Label" Src="UI/Controls/LabelControl.ascx" %>
<asp:Literal ID="ActiveTab" runat="server" />
<script type="text/javascript" src="DesktopModules/DreamSlider/Resources/jQueryUI/jquery-ui.min.js"></script>
<script type="text/javascript">$.ui.dialog.prototype.options.appendTo = 'form';</script>
<div class="DreamSlider-editor">
  <table>
    <tr><td><ds:Label ID="lblName" runat="server" Text="Template" /></td><td><asp:TextBox ID="txtName" runat="server" ReadOnly="true" /></td>
      <td rowspan="6"><asp:Image ID="imgTemplate" runat="server" /></td></tr>
    <tr><td><dnn:Label ID="lblDescription" runat="server" /></td><td><asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" Rows="3" Columns="40" /></td></tr>
    <tr><td><ds:Label ID="lblCategory" runat="server" Text="Category" /></td><td><asp:TextBox ID="txtCategory" runat="server" /></td></tr>
    <tr><td><ds:Label ID="lblAuthor" runat="server" Text="Author" /></td><td><asp:TextBox ID="txtAuthor" runat="server" /></td></tr>
    <tr><td><ds:Label ID="lblEmail" runat="server" Text="Email" /></td><td><asp:TextBox ID="txtEmail" runat="server" /></td></tr>
    <tr><td><dnn:Label ID="lblReleaseDate" runat="server" /></td><td><asp:TextBox ID="txtReleaseDate" runat="server" />
      <asp:HyperLink ID="cmdReleaseDate" runat="server"><asp:Image ID="imgReleaseDate" runat="server" AlternateText="Calendar" /></asp:HyperLink></td></tr>
  </table>
  <p><a id="template-dialog-link" href="#">template.html</a> | <a id="style-dialog-link" href="#">style.css</a></p>
  <div id="template-dialog" class="dialog" title="template.html">
    <asp:TextBox ID="txtTemplate" runat="server" TextMode="MultiLine" CssClass="code" />
    <table id="tblTokenHelp" runat="server" class="tokens">
      <tr><th>Token</th><th>Value</th></tr>
      <tr><td>[CONTAINERID]</td><td>id of the slideshow element</td></tr>
      <tr><td>[MODULEID]</td><td>module id</td></tr>
      <tr><td>[SLIDECOUNT]</td><td>number of slides</td></tr>
      <tr><td>[WIDTH] [HEIGHT]</td><td>slideshow size</td></tr>
      <tr><td>[SWITCHEVENT]</td><td>event that switches slides</td></tr>
      <tr><td>[ORIENTATION]</td><td>orientation</td></tr>
      <tr><td>[SHOWCONTROLLER] [ROUNDCORNERS] [SHOWINTROTEXT] [SHOWTOOLTIP]</td><td>settings (true/false)</td></tr>
      <tr><td>[IMAGEQUALITY] [RESIZEMODE] [SERVERCACHE] [CLIENTCACHE] [CLIENTCACHEEXPIRATION]</td><td>image settings</td></tr>
      <tr><td>[IMAGEHANDLERURL]</td><td>image handler address</td></tr>
      <tr><td>[IF:NAME]...[/IF:NAME]</td><td>kept only when setting NAME is true</td></tr>
      <tr><td>[SLIDES]...[/SLIDES]</td><td>repeated for each slide, with:</td></tr>
      <tr><td>[ITEMID] [INDEX]</td><td>slide id, position from 1</td></tr>
      <tr><td>[SLIDE]</td><td>image with link, modules or media player</td></tr>
      <tr><td>[IMAGEURL] [IMAGEALT] [THUMBNAILURL] [THUMBNAILALT]</td><td>slide images</td></tr>
      <tr><td>[LINK] [TITLE] [SUBTITLE] [DESCRIPTION]</td><td>slide texts and link</td></tr>
      <tr><td>[INTROTEXT]</td><td>intro text box</td></tr>
      <tr><td>[TOOLTIPCLASS]</td><td>tooltip class</td></tr>
    </table>
  </div>
  <div id="style-dialog" class="dialog" title="style.css">
    <asp:TextBox ID="txtStyle" runat="server" TextMode="MultiLine" CssClass="code" />
  </div>
  <p><asp:LinkButton ID="cmdUpdate" runat="server" Text="Update" /> <asp:LinkButton ID="cmdReturn" runat="server" Text="Return" /></p>
  <asp:Label ID="lblError" runat="server" CssClass="NormalRed" />
  <div class="filemanager">
    <asp:LinkButton ID="cmdRefresh" runat="server"><asp:Image ID="imgRefresh" runat="server" /> <asp:Label ID="lblRefresh" runat="server" /></asp:LinkButton>
    <asp:LinkButton ID="cmdCopyFiles" runat="server"><asp:Image ID="imgCopyFiles" runat="server" /> <asp:Label ID="lblCopyFiles" runat="server" /></asp:LinkButton>
    <asp:LinkButton ID="cmdCutFiles" runat="server"><asp:Image ID="imgCutFiles" runat="server" /> <asp:Label ID="lblCutFiles" runat="server" /></asp:LinkButton>
    <asp:LinkButton ID="cmdPasteFiles" runat="server"><asp:Image ID="imgPasteFiles" runat="server" /> <asp:Label ID="lblPasteFiles" runat="server" /></asp:LinkButton>
    <asp:LinkButton ID="cmdDeleteFiles" runat="server" OnClientClick="return OnDeleteFilesClick();"><asp:Image ID="imgDeleteFiles" runat="server" /> <asp:Label ID="lblDeleteFiles" runat="server" /></asp:LinkButton>
    | <asp:FileUpload ID="uploadUploadFile" runat="server" /> <asp:ImageButton ID="cmdUploadFile" runat="server" /> <asp:Label ID="lblUploadFile" runat="server" />
    <asp:DataGrid ID="gridFileManager" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" PagerStyle-Visible="false" CellPadding="3" Width="100%" SelectedItemStyle-BackColor="#eef">
      <Columns>
        <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkChecked" runat="server" /></ItemTemplate></asp:TemplateColumn>
        <asp:TemplateColumn HeaderText="File">
          <ItemTemplate><asp:Image ID="imgFileName" runat="server" /> <asp:LinkButton ID="cmdSelectFile" runat="server" CommandName="Select"><asp:Label ID="lblFileName" runat="server" CssClass="HasTooltip" /></asp:LinkButton></ItemTemplate>
          <EditItemTemplate><asp:Image ID="imgFileName" runat="server" /> <asp:TextBox ID="txtEditName" runat="server" Text='<%# Eval("filename") %>' /></EditItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="size" HeaderText="KB" />
        <asp:BoundColumn DataField="Date" HeaderText="Date" />
        <asp:TemplateColumn>
          <ItemTemplate>
            <asp:LinkButton ID="cmdRenameFile" runat="server" CommandName="Edit"><asp:Image ID="imgRenameFile" runat="server" /></asp:LinkButton>
            <asp:HyperLink ID="cmdDownloadFile" runat="server" NavigateUrl='<%# Eval("linkpath", "~/DesktopModules/DreamSlider/DownloadProvider.aspx?File={0}") %>'><asp:Image ID="imgDownloadFile" runat="server" /></asp:HyperLink>
            <asp:LinkButton ID="cmdUnzipFile" runat="server" CommandName="Unzip"><asp:Image ID="imgUnzipFile" runat="server" /></asp:LinkButton>
            <asp:LinkButton ID="cmdDeleteFile" runat="server" CommandName="Delete" OnClientClick="return OnDeleteFileClick();"><asp:Image ID="imgDeleteFile" runat="server" /></asp:LinkButton>
          </ItemTemplate>
          <EditItemTemplate>
            <asp:LinkButton ID="cmdUpdateFile" runat="server" CommandName="Update"><asp:Image ID="imgUpdateFile" runat="server" /></asp:LinkButton>
            <asp:LinkButton ID="cmdCancelFile" runat="server" CommandName="Cancel"><asp:Image ID="imgCancelFile" runat="server" /></asp:LinkButton>
            <asp:LinkButton ID="cmdUnzipFile" runat="server" CommandName="Unzip"><asp:Image ID="imgUnzipFile" runat="server" /></asp:LinkButton>
          </EditItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:ImageButton ID="cmdNavFirst" runat="server" /> <asp:ImageButton ID="cmdNavPrevious" runat="server" />
    <asp:Label ID="lblCounter" runat="server" />
    <asp:ImageButton ID="cmdNavNext" runat="server" /> <asp:ImageButton ID="cmdNavLast" runat="server" />
    <asp:Label ID="lblSpaceUsed" runat="server" />
  </div>
</div>
