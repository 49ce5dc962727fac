Namespace Global.GALTEVIO.myEmma
    ''' <summary>
    ''' One key/value pair of the Emma web service: auth_info, member_info, flags and the other
    ''' parameter arrays are lists of these (SOAP-encoded in urn:emmaWebService).
    ''' </summary>
    <System.SerializableAttribute(),
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:emmaWebService")>
    Public Class KeyValue
        Public key As String
        Public value As String
    End Class
End Namespace
