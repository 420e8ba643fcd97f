<%@ Page Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Modules.DreamSlider.ImageCropper" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Crop image</title>
<link rel="stylesheet" type="text/css" href="Resources/Jcrop/jquery.Jcrop.min.css" />
<script type="text/javascript" src="../../Resources/Shared/Scripts/jquery/jquery.min.js"></script>
<script type="text/javascript" src="Resources/Jcrop/jquery.Jcrop.min.js"></script>
</head>
<body>
<form id="Form" runat="server">
<p><asp:LinkButton ID="cmdCrop" runat="server" /> <asp:LinkButton ID="cmdReturn" runat="server" CausesValidation="false" /></p>
<asp:Image ID="imgCrop" runat="server" />
<asp:HiddenField ID="X" runat="server" /><asp:HiddenField ID="Y" runat="server" /><asp:HiddenField ID="W" runat="server" /><asp:HiddenField ID="H" runat="server" />
</form>
<script type="text/javascript">
jQuery(function ($) {
  $('#imgCrop').Jcrop({ boxWidth: 760, boxHeight: 520, onSelect: function (c) {
    $('#X').val(Math.round(c.x)); $('#Y').val(Math.round(c.y)); $('#W').val(Math.round(c.w)); $('#H').val(Math.round(c.h));
  } });
});
</script>
</body>
</html>
