' Stand-in for DotNetNuke.Web's time zone combo box: a drop-down of Windows time zone ids.
Namespace DotNetNuke.Web.UI.WebControls
    Public Class DnnTimeZoneComboBox
        Inherits DropDownList

        ''' <summary>
        ''' This stub offers only these fixed ids, unlike DotNetNuke, which lists every time zone of
        ''' the system.
        ''' </summary>
        Private Shared ReadOnly Zones As String() = {"Dateline Standard Time", "Hawaiian Standard Time", "Alaskan Standard Time", "Pacific Standard Time", "Mountain Standard Time", "Central Standard Time", "Eastern Standard Time", "Atlantic Standard Time", "E. South America Standard Time", "UTC", "GMT Standard Time", "W. Europe Standard Time", "Central European Standard Time", "GTB Standard Time", "Russian Standard Time", "Arabian Standard Time", "India Standard Time", "China Standard Time", "Tokyo Standard Time", "AUS Eastern Standard Time", "New Zealand Standard Time"}

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            If Items.Count = 0 Then
                For Each z As String In Zones
                    Items.Add(New ListItem(z, z))
                Next
            End If
        End Sub
    End Class
End Namespace
