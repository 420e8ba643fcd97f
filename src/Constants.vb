' Holds shared compile-time values: the product name and key, vendor web addresses, and the module
' install folder. Product_Name also feeds the About label and the CSS class name that About.ascx
' builds.
Imports DotNetNuke

Public Class Constants

    Public Const Product_Name As String = "DreamSlider"
    Public Const Product_Key As String = "DS"
    Public Const Product_LicenseManger_URL As String = "http://www.vendor-site.example/desktopModules/productlicensing/CheckLicense.aspx"
    Public Const IS_Assembly As Boolean = True
    Public Const Support_Forums_URL As String = "http://www.vendor-site.example/Forums.aspx"
    Public Const Product_Updates_URL As String = "http://www.vendor-site.example/download.aspx"
    Public Const Activation_Key_Status_URL As String = "http://www.vendor-site.example/tabid/72/Default.aspx"
    ''' <summary>
    ''' The path starts with "~", so it is application-relative and must be resolved before it is
    ''' used as a URL or file path.
    ''' </summary>
    Public Const Directory_Path As String = "~\DesktopModules\DreamSlider\"
    Public Const Module_Folder_Name As String = "DreamSlider"

End Class
