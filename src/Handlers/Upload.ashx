<%@ WebHandler Language="C#" Class="DotNetNuke.Modules.DreamSlider.UploadHandler" %>
