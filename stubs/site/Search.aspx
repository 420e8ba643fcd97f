<%@ Page Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Framework.SearchPage" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Search</title></head>
<body>
<form id="Form" runat="server">
<p><asp:TextBox ID="txtSearch" runat="server" /> <asp:Button ID="cmdSearch" runat="server" Text="Search" /></p>
<ul><asp:PlaceHolder ID="phResults" runat="server" /></ul>
<p><a href="Default.aspx">Home</a></p>
</form>
</body>
</html>
