''' <summary>
''' OAuth 1.0 request signing (RFC 5849): timestamp, nonce, the normalized request and its
''' signature, and the percent-encoding OAuth uses.
''' </summary>
Public Class OAuthBase

    ''' <summary>
    ''' RFC 3986 unreserved characters; UrlEncode leaves only these unencoded.
    ''' </summary>
    Private Const UNRESERVED_CHARS As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789-_.~"
    ''' <summary>
    ''' One generator is shared by all instances, so GenerateNonce locks it; Random is not safe for
    ''' use from several threads at once.
    ''' </summary>
    Private Shared ReadOnly random As New Random()

    ''' <summary>
    ''' Percent-encodes every byte of the UTF-8 text except the unreserved characters, with
    ''' upper-case hex as OAuth requires.
    ''' </summary>
    Public Shared Function UrlEncode(ByVal value As String) As String
        Dim result As New StringBuilder
        ' Nothing encodes as "". Each UTF-8 byte is encoded on its own, so "é" becomes "%C3%A9"
        ' and a space "%20".
        For Each b As Byte In Encoding.UTF8.GetBytes(If(value, ""))
            Dim c As Char = ChrW(b)
            If b < 128 AndAlso UNRESERVED_CHARS.IndexOf(c) >= 0 Then
                result.Append(c)
            Else
                result.Append("%"c).Append(b.ToString("X2"))
            End If
        Next
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Seconds since 1970-01-01 UTC.
    ''' </summary>
    Public Function GenerateTimeStamp() As String
        ' CLng rounds the fractional seconds to the nearest whole second rather than cutting them
        ' off.
        Return CLng((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds).ToString()
    End Function

    Public Function GenerateNonce() As String
        SyncLock random
            ' The upper bound is exclusive, so nonces run from 123400 to 9999998, six or seven
            ' digits.
            Return random.Next(123400, 9999999).ToString()
        End SyncLock
    End Function

    ''' <summary>
    ''' Signs the request; normalizedUrl and normalizedRequestParameters receive the URL without
    ''' its query and the sorted, encoded parameters (query and oauth_*) that were signed.
    ''' </summary>
    Friend Function GenerateSignature(ByVal url As Uri, ByVal consumerKey As String, ByVal consumerSecret As String, ByVal token As String, ByVal tokenSecret As String,
                                      ByVal httpMethod As String, ByVal timeStamp As String, ByVal nonce As String, ByVal signatureType As SignatureTypes,
                                      ByRef normalizedUrl As String, ByRef normalizedRequestParameters As String) As String
        ' RSA-SHA1 is refused before either ByRef output is set.
        If signatureType = SignatureTypes.RSASHA1 Then Throw New NotSupportedException("RSA-SHA1 signing needs a private key")
        Dim parameters As New List(Of KeyValuePair(Of String, String))
        Dim query As String = url.Query.TrimStart("?"c)
        If query.Length > 0 Then
            For Each pair As String In query.Split("&"c)
                ' Query oauth_ pairs are dropped so only the values passed in are signed; empty
                ' pairs, as in "a=1&&b=2", are skipped.
                If pair.Length = 0 OrElse pair.StartsWith("oauth_") Then Continue For
                Dim eq As Integer = pair.IndexOf("="c)
                Dim name As String = Uri.UnescapeDataString(If(eq < 0, pair, pair.Substring(0, eq)))
                ' A pair without "=" is signed with an empty value; names and values are decoded
                ' here and encoded again by UrlEncode.
                Dim value As String = If(eq < 0, "", Uri.UnescapeDataString(pair.Substring(eq + 1)))
                parameters.Add(New KeyValuePair(Of String, String)(name, value))
            Next
        End If
        parameters.Add(New KeyValuePair(Of String, String)("oauth_consumer_key", consumerKey))
        parameters.Add(New KeyValuePair(Of String, String)("oauth_nonce", nonce))
        parameters.Add(New KeyValuePair(Of String, String)("oauth_signature_method", If(signatureType = SignatureTypes.HMACSHA1, "HMAC-SHA1", "PLAINTEXT")))
        parameters.Add(New KeyValuePair(Of String, String)("oauth_timestamp", timeStamp))
        ' oauth_token is left out when no token is given.
        If Not String.IsNullOrEmpty(token) Then parameters.Add(New KeyValuePair(Of String, String)("oauth_token", token))
        parameters.Add(New KeyValuePair(Of String, String)("oauth_version", "1.0"))

        ' Sorting is by encoded name, then encoded value, in ordinal order; duplicate names are
        ' all kept.
        Dim encoded = parameters.Select(Function(p) New KeyValuePair(Of String, String)(UrlEncode(p.Key), UrlEncode(p.Value))) _
            .OrderBy(Function(p) p.Key, StringComparer.Ordinal).ThenBy(Function(p) p.Value, StringComparer.Ordinal)
        normalizedRequestParameters = String.Join("&", encoded.Select(Function(p) p.Key & "=" & p.Value))

        normalizedUrl = url.Scheme & "://" & url.Host
        ' Port 80 for http and 443 for https is dropped; an https URL on port 8443 keeps ":8443".
        If Not ((url.Scheme = "http" AndAlso url.Port = 80) OrElse (url.Scheme = "https" AndAlso url.Port = 443)) Then normalizedUrl &= ":" & url.Port
        ' AbsolutePath holds neither query nor fragment.
        normalizedUrl &= url.AbsolutePath

        ' Both secrets are encoded and joined with "&"; with no token secret the key ends in "&".
        ' PLAINTEXT returns this key as the signature.
        Dim key As String = UrlEncode(consumerSecret) & "&" & UrlEncode(If(tokenSecret, ""))
        If signatureType = SignatureTypes.PLAINTEXT Then Return key

        ' The parameter string is encoded again as a whole, so "a=1&b=2" appears as
        ' "a%3D1%26b%3D2".
        Dim baseString As String = httpMethod.ToUpperInvariant() & "&" & UrlEncode(normalizedUrl) & "&" & UrlEncode(normalizedRequestParameters)
        ' ASCII encoding loses nothing here, as key and base string hold only encoded ASCII text.
        Using hmac As New HMACSHA1(Encoding.ASCII.GetBytes(key))
            Return Convert.ToBase64String(hmac.ComputeHash(Encoding.ASCII.GetBytes(baseString)))
        End Using
    End Function

End Class
