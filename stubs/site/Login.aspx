<%@ Page Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Framework.LoginPage" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Login</title></head>
<body>
<form id="Form" runat="server">
<p><asp:Label runat="server" AssociatedControlID="txtUsername" Text="User name" /> <asp:TextBox ID="txtUsername" runat="server" /></p>
<p><asp:Label runat="server" AssociatedControlID="txtPassword" Text="Password" /> <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></p>
<p><asp:Button ID="cmdLogin" runat="server" Text="Login" /> <asp:Label ID="lblMessage" runat="server" /></p>
</form>
</body>
</html>
