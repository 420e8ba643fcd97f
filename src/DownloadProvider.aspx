<%@ Page Language="C#" AutoEventWireup="true" Inherits="DotNetNuke.Modules.DreamSlider.DownloadProvider" %>
