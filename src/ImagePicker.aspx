<%@ Page Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Modules.DreamSlider.ImagePicker" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Pick a file</title>
<script type="text/javascript">
function pick(a) {
  var o = window.opener, f = o && o.document.getElementById(document.getElementById('hfopenerControl').value);
  if (f) f.value = a.getAttribute('data-path');
  window.close();
  return false;
}
</script>
</head>
<body>
<form id="Form" runat="server" enctype="multipart/form-data">
<asp:HiddenField ID="hfopenerControl" runat="server" />
<p>Folder <asp:DropDownList ID="ddlDirectories" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlDirectories_SelectedIndexChanged" />
<asp:FileUpload ID="fuUploadFile" runat="server" /> <asp:LinkButton ID="upload" runat="server" Text="Upload" /></p>
<asp:DataList ID="datalistImages" runat="server" RepeatColumns="5" CellPadding="4">
  <ItemTemplate><a href="#" data-path='<%# Eval("RelativePath") %>' onclick="return pick(this);" style="text-align:center;display:block"><asp:Image ID="itemImage" runat="server" ImageUrl='<%# Eval("RelativePath") %>' Width="90" Height="90" /><br /><asp:Label ID="itemLabel" runat="server" Text='<%# Eval("Name") %>' /></a></ItemTemplate>
</asp:DataList>
</form>
</body>
</html>
