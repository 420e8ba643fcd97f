' A StringWriter over a supplied StringBuilder whose Encoding reports the given encoding instead
' of the base writer's UTF-16, which XML writers then declare.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization


Public Class StringWriterWithEncoding
    Inherits StringWriter

    Dim m_encoding As Encoding

    Public Sub New(ByVal sb As StringBuilder, ByVal encoding As Encoding)
        MyBase.New(sb)
        m_encoding = encoding
    End Sub

    Public Overrides ReadOnly Property Encoding() As Encoding
        Get
            Return m_encoding
        End Get
    End Property
End Class
