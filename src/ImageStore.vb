Imports System.IO

''' <summary>The image handler's server cache: one file per id in a folder.</summary>
Class ImageStore
    Implements IImageStore
    Private ReadOnly Folder As String

    Public Sub New(ByVal folder As String)
        Me.Folder = folder
    End Sub

    Public Sub Add(ByVal id As String, ByVal data As Byte()) Implements IImageStore.Add
        Directory.CreateDirectory(Folder)
        File.WriteAllBytes(Path.Combine(Folder, id), data)
    End Sub

    Public Function TryTransmitIfContains(ByVal id As String, ByVal response As HttpResponseBase, ByVal TheCachePath As String) As Boolean Implements IImageStore.TryTransmitIfContains
        Dim f As String = Path.Combine(TheCachePath, id)
        If Not File.Exists(f) Then Return False
        response.BinaryWrite(File.ReadAllBytes(f))
        Return True
    End Function
End Class
