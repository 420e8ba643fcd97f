Imports System.Diagnostics.CodeAnalysis

''' <summary>
''' Not a Flags enum, so Fit and Crop are exclusive and never combined.
''' </summary>
<SuppressMessage("Microsoft.Naming", "CA1717:OnlyFlagsEnumsShouldHavePluralNames")> _
Public Enum ImageResizeMode
	' Summary:
	'     The image is resized to fit in the specified area, and no part of it is
	'     cropped.
	Fit = 0
	'
	' Summary:
	'     The image is resized to fill the entire area, and parts of it may be cropped.
	Crop = 1
End Enum
