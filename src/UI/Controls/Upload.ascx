<%@ Control Language="C#" AutoEventWireup="false" Inherits="DotNetNuke.Modules.DreamSlider.UI.Controls.Upload" %>
<asp:FileUpload ID="fileUpload" runat="server" /> <asp:Panel ID="panStatus" runat="server" style="display:inline" /><asp:HiddenField ID="UploadedFileName" runat="server" />
