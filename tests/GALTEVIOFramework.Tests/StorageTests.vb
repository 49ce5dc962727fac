<Collection("web context")>
Public Class StorageTests

    Private Shared Function Hmac(key As Byte(), data As String) As Byte()
        Using h As New HMACSHA256(key)
            Return h.ComputeHash(Encoding.UTF8.GetBytes(data))
        End Using
    End Function

    Private Shared Function Hex(bytes As Byte()) As String
        Return String.Concat(bytes.Select(Function(b) b.ToString("x2")))
    End Function

    <Fact>
    Public Sub AmazonWebDAV_PresignedPutUrlCarriesValidSignature()
        ' The bucket is the server's root path; the keys travel encrypted in its token.
        Dim token As String = New Utilities().Encrypt("AKIAIOSFODNN7EXAMPLE" & AmazonWebDAV.AUTH_TOKEN_DELIMITER & "wJalrXUtnFEMI/K7MDENG/bPxRfiCYEXAMPLEKEY", True, False)
        Dim wd As New AmazonWebDAV(1, 1, Nothing, New WebDAVServerOptions("https://s3.eu-west-1.amazonaws.com", "", "", "", "", WebDAV.ServerType.AMAZON, "", "", "", "examplebucket", token, 0))
        Assert.Equal("AKIAIOSFODNN7EXAMPLE", wd.accessKey)
        Dim url As New Uri(wd.generatePresignedPutUrl("docs/plan a.pdf", "application/pdf", 15))
        Assert.Equal("examplebucket.s3.eu-west-1.amazonaws.com", url.Host)
        Assert.Equal("/docs%2Fplan%20a.pdf", url.AbsolutePath)

        Dim query As String = url.Query.TrimStart("?"c)
        Dim signatureAt As Integer = query.IndexOf("&X-Amz-Signature=")
        Dim signedQuery As String = query.Substring(0, signatureAt)
        Dim amzDate As String = Web.HttpUtility.ParseQueryString(query)("X-Amz-Date")
        Assert.Contains("X-Amz-Credential=AKIAIOSFODNN7EXAMPLE%2F" & amzDate.Substring(0, 8) & "%2Feu-west-1%2Fs3%2Faws4_request", signedQuery)
        Assert.Contains("X-Amz-Expires=900", signedQuery)

        ' Recompute the signature as the SigV4 specification defines it.
        Dim canonical As String = "PUT" & vbLf & url.AbsolutePath & vbLf & signedQuery & vbLf &
            "content-type:application/pdf" & vbLf & "host:" & url.Host & vbLf & vbLf & "content-type;host" & vbLf & "UNSIGNED-PAYLOAD"
        Dim scope As String = amzDate.Substring(0, 8) & "/eu-west-1/s3/aws4_request"
        Dim toSign As String = "AWS4-HMAC-SHA256" & vbLf & amzDate & vbLf & scope & vbLf & Hex(SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(canonical)))
        Dim key As Byte() = Hmac(Hmac(Hmac(Hmac(Encoding.UTF8.GetBytes("AWS4" & wd.secretAccessKey), amzDate.Substring(0, 8)), "eu-west-1"), "s3"), "aws4_request")
        Assert.Equal(Hex(Hmac(key, toSign)), query.Substring(signatureAt + "&X-Amz-Signature=".Length))
    End Sub

End Class
