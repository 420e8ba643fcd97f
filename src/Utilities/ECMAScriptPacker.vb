Namespace Utilities

    ''' <summary>
    ''' Script packer settings. The module only constructs it; scripts are registered as written.
    ''' </summary>
    Public Class ECMAScriptPacker

        Public Enum PackerEncoding
            None = 0
            Numeric = 10
            Mid = 36
            Normal = 62
            HighAscii = 95
        End Enum

        Public Property Encoding As PackerEncoding
        Public Property FastDecode As Boolean
        Public Property SpecialChars As Boolean

        Public Sub New(ByVal encoding As PackerEncoding, ByVal fastDecode As Boolean, ByVal specialChars As Boolean)
            Me.Encoding = encoding
            Me.FastDecode = fastDecode
            Me.SpecialChars = specialChars
        End Sub

    End Class

End Namespace
