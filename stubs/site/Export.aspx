<%@ Page Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Framework.ExportPage" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Export / Import</title></head>
<body>
<form id="Form" runat="server" enctype="multipart/form-data">
<h2>Export</h2>
<p><asp:HyperLink ID="lnkSave" runat="server" Text="Save as file" /></p>
<p><asp:TextBox ID="txtContent" runat="server" EnableViewState="false" TextMode="MultiLine" Rows="20" Columns="100" /></p>
<h2>Import</h2>
<p>Content from a file <asp:FileUpload ID="fileContent" runat="server" /> or the box above, into <asp:DropDownList ID="ddlModule" runat="server" />
<asp:Button ID="cmdImport" runat="server" Text="Import" /> <asp:Label ID="lblMessage" runat="server" /></p>
<p><a href="Default.aspx">Home</a></p>
</form>
</body>
</html>
