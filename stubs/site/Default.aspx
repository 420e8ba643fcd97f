<%@ Page Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Framework.CDefault" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>Example Portal</title></head>
<body>
<form id="Form" runat="server" enctype="multipart/form-data">
<div id="ContentPane" runat="server"></div>
</form>
</body>
</html>
