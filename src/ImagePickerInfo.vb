''' <summary>
''' One file listed by the image picker.
''' </summary>
Public Class ImagePickerInfo
    Public Property Name As String
    Public Property RelativePath As String
    Public Property FileSize As String
End Class
