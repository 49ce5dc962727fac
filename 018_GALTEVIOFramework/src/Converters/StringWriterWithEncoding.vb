Namespace Converters
    ''' <summary>
    ''' A StringWriter that reports the given encoding instead of UTF-16, so writers that declare
    ''' the encoding (XML, JSON) name the one the text is meant for.
    ''' </summary>
    Public Class StringWriterWithEncoding
        Inherits StringWriter

        Private ReadOnly _encoding As Encoding

        Public Sub New(ByVal builder As StringBuilder, ByVal encoding As Encoding)
            MyBase.New(builder)
            _encoding = encoding
        End Sub

        Public Overrides ReadOnly Property Encoding As Encoding
            Get
                Return _encoding
            End Get
        End Property
    End Class
End Namespace
