' Implements a sink that stores raw data (like images) for retrieval via HTTP,
' preventing timing attacks that could be exploited to discover valid data IDs.
Interface IImageStore
	' Stores the given data under the given ID
	Sub Add(ByVal id As String, ByVal data As Byte())

	' Checks if the data store contains the given ID. If the ID is present, the
	' corresponding raw data is set onto the given response and the function returns
	' true. If the ID is not present, the data store undergoes no observable state
	' change, the response is not touched and the function returns false. In both
	' cases, the amount of time taken to carry out this operation is roughly the same.
	Function TryTransmitIfContains(ByVal id As String, ByVal response As System.Web.HttpResponseBase, ByVal cachePath As String) As Boolean
End Interface
