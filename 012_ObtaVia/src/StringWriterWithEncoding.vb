''' <summary>
''' A StringWriter that reports the encoding it is given, so an XmlWriter over it declares that
''' encoding (a plain StringWriter always reports UTF-16).
''' </summary>
Public Class StringWriterWithEncoding
    Inherits StringWriter

    Private ReadOnly _encoding As Encoding

    Public Sub New(ByVal sb As StringBuilder, ByVal encoding As Encoding)
        MyBase.New(sb)
        _encoding = encoding
    End Sub

    Public Overrides ReadOnly Property Encoding() As Encoding
        Get
            Return _encoding
        End Get
    End Property
End Class
