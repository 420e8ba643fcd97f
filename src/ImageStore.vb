Imports System.IO

''' <summary>
''' The image handler's server cache. Each image is kept as one file, named by its ID, in a
''' folder.
''' </summary>
Class ImageStore
    Implements IImageStore

    Private ReadOnly Folder As String

    Public Sub New(ByVal strFolder As String)
        Folder = strFolder
    End Sub

    ''' <summary>
    ''' Writes the data under the ID, creating the folder first when it does not exist yet.
    ''' </summary>
    Public Sub Add(ByVal strId As String, ByVal arrData As Byte()) Implements IImageStore.Add
        Directory.CreateDirectory(Folder)
        File.WriteAllBytes(Path.Combine(Folder, strId), arrData)
    End Sub

    ''' <summary>
    ''' Writes the stored copy to the response when the cache folder holds one, and returns
    ''' whether it did.
    ''' </summary>
    Public Function TryTransmitIfContains(ByVal strId As String, ByVal objResponse As HttpResponseBase, ByVal strCacheFolder As String) As Boolean Implements IImageStore.TryTransmitIfContains
        Dim strFileName As String = Path.Combine(strCacheFolder, strId)
        If Not File.Exists(strFileName) Then Return False
        objResponse.BinaryWrite(File.ReadAllBytes(strFileName))
        Return True
    End Function

End Class
