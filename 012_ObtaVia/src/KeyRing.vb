Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' KeyRing - the secret store for minted tickets.
''' Secrets live server-side in appSettings (WJKeyRing), one base64 key per id;
''' the first entry is the ACTIVE key used to mint, the other ids are only used
''' to validate items protected with them.
''' </summary>

Public NotInheritable Class KeyRing

    Public Const SETTING As String = "WJKeyRing"

    Private Const IV_BYTES As Integer = 16
    Private Const TAG_BYTES As Integer = 32
    Private Const MIN_KEY_BYTES As Integer = 32

    ''' <summary>
    ''' Parsed once per app domain and then reused. Later edits to the WJKeyRing setting are seen
    ''' only after the domain reloads.
    ''' </summary>
    Private Shared _keys As List(Of KeyValuePair(Of String, Byte()))
    Private Shared ReadOnly _lock As Object = New Object()

    Private Sub New()
    End Sub

    ' split on ";", split each at the first ":" into id + base64key, trim,
    ' ids validated, too-short keys skipped
    Private Shared Function Keys() As List(Of KeyValuePair(Of String, Byte()))
        ' Fast path without the lock. _keys is assigned only after the list is complete, so a
        ' reader never sees a half-built ring.
        If _keys IsNot Nothing Then Return _keys

        SyncLock _lock
            If _keys Is Nothing Then
                Dim list As New List(Of KeyValuePair(Of String, Byte()))
                Dim raw As String = ConfigurationManager.AppSettings(SETTING)
                ' A missing setting yields an empty ring, so IsConfigured is False and Protect
                ' throws.
                If raw Is Nothing Then raw = ""
                For Each part In raw.Split(";"c)
                    Dim sep As Integer = part.IndexOf(":"c)
                    ' Skips a piece with no colon, or with the colon first (an empty id). Empty
                    ' pieces from a stray ";" also end here.
                    If sep <= 0 Then Continue For
                    Dim id As String = part.Substring(0, sep).Trim
                    If Not ValidId(id) Then Continue For
                    Dim key As Byte()
                    Try
                        ' Bad base64 drops just this entry rather than failing the whole ring.
                        key = Convert.FromBase64String(part.Substring(sep + 1).Trim)
                    Catch
                        Continue For
                    End Try
                    ' A skipped entry does not stop the scan. If the first listed key is rejected,
                    ' the next valid one becomes the active minting key.
                    If key.Length < MIN_KEY_BYTES Then Continue For
                    ' Order is kept. With a repeated id, Unprotect uses the first one.
                    list.Add(New KeyValuePair(Of String, Byte())(id, key))
                Next
                _keys = list
            End If
        End SyncLock
        Return _keys
    End Function

    ' ids prefix protected texts, so keep them short and header-safe
    Private Shared Function ValidId(id As String) As Boolean
        If id.Length = 0 OrElse id.Length > 8 Then Return False
        For Each c In id
            ' Letters and digits at or below "z" are exactly ASCII 0-9, A-Z and a-z. An id
            ' therefore never holds the "." separator and passes through Encoding.ASCII in Tag
            ' unchanged.
            If Not (Char.IsLetterOrDigit(c) AndAlso c <= "z"c) Then Return False
        Next
        Return True
    End Function

    Public Shared ReadOnly Property IsConfigured As Boolean
        Get
            Return Keys().Count > 0
        End Get
    End Property

    ' one master key -> independent sub-keys per label
    Private Shared Function Derive(key As Byte(), label As String) As Byte()
        ' HMAC-SHA256 over the label yields 32 bytes, which fits both the AES-256 key and the tag
        ' key.
        Using mac As New HMACSHA256(key)
            Return mac.ComputeHash(Encoding.UTF8.GetBytes(label))
        End Using
    End Function

    ' HMAC over id + the body - changing the id to steer an item to another
    ' key breaks the tag
    Private Shared Function Tag(key As Byte(), purpose As String, id As String,
                                body As Byte(), offset As Integer, count As Integer) As Byte()
        ' The purpose is part of the label, so a packet protected for one purpose fails the tag
        ' check under any other.
        Using mac As New HMACSHA256(Derive(key, "WJ.mac|" & purpose))
            ' Ids contain no ".", so the boundary between id and body in the MAC input is
            ' unambiguous.
            Dim tid As Byte() = Encoding.ASCII.GetBytes(id & "."c)
            mac.TransformBlock(tid, 0, tid.Length, Nothing, 0)
            mac.TransformFinalBlock(body, offset, count)
            Return mac.Hash
        End Using
    End Function

    ''' <summary>
    ''' Encrypts + signs plain bytes -> "&lt;id&gt;.&lt;base64url( iv | cipher | tag )&gt;".
    ''' </summary>
    Public Shared Function Protect(purpose As String, plain As Byte()) As String
        Dim ks As List(Of KeyValuePair(Of String, Byte())) = Keys()
        If ks.Count = 0 Then Throw New InvalidOperationException("WJKeyRing is not configured")

        Dim id As String = ks(0).Key
        Dim key As Byte() = ks(0).Value
        ' A fresh random IV is made per call, so protecting the same bytes twice gives different
        ' texts.
        Dim iv(IV_BYTES - 1) As Byte
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            rng.GetBytes(iv)
        End Using

        Dim cipherBytes As Byte()
        Using alg As Aes = Aes.Create()
            alg.KeySize = 256
            alg.Mode = CipherMode.CBC
            alg.Padding = PaddingMode.PKCS7
            alg.Key = Derive(key, "WJ.enc|" & purpose)
            alg.IV = iv
            Using enc As ICryptoTransform = alg.CreateEncryptor()
                cipherBytes = enc.TransformFinalBlock(plain, 0, plain.Length)
            End Using
        End Using

        ' Size example: 40 plain bytes pad to 48 cipher bytes, because PKCS7 always adds 1-16
        ' bytes. The packet is then 16 + 48 + 32 = 96 bytes, or 128 base64url chars.
        Dim packet(IV_BYTES + cipherBytes.Length + TAG_BYTES - 1) As Byte
        Buffer.BlockCopy(iv, 0, packet, 0, IV_BYTES)
        Buffer.BlockCopy(cipherBytes, 0, packet, IV_BYTES, cipherBytes.Length)
        ' Encrypt-then-MAC: the tag covers the IV and ciphertext and fills the last 32 bytes.
        Buffer.BlockCopy(Tag(key, purpose, id, packet, 0, IV_BYTES + cipherBytes.Length), 0,
                         packet, IV_BYTES + cipherBytes.Length, TAG_BYTES)
        Return id & "."c & Base64UrlEncode(packet)
    End Function

    ''' <summary>
    ''' Inverse of Protect - resolves the embedded key id through the keyring.
    ''' Returns Nothing on an unknown id, a foreign purpose or a tampered packet.
    ''' Never throws.
    ''' </summary>
    Public Shared Function Unprotect(purpose As String, protectedText As String) As Byte()
        Try
            If String.IsNullOrEmpty(protectedText) Then Return Nothing
            Dim sep As Integer = protectedText.IndexOf("."c)
            If sep <= 0 Then Return Nothing
            ' The id is not validated here; it only has to match a ring id exactly.
            Dim id As String = protectedText.Substring(0, sep)

            Dim key As Byte() = Nothing
            For Each kv In Keys()
                If kv.Key = id Then key = kv.Value : Exit For
            Next
            If key Is Nothing Then Return Nothing

            Dim packet As Byte() = Base64UrlDecode(protectedText.Substring(sep + 1))
            ' Anything shorter than IV plus tag cannot be a Protect output.
            If packet Is Nothing OrElse packet.Length < IV_BYTES + TAG_BYTES Then Return Nothing
            Dim cipherLen As Integer = packet.Length - IV_BYTES - TAG_BYTES
            If cipherLen Mod IV_BYTES <> 0 Then Return Nothing ' any valid ciphertext is whole 16-byte blocks

            ' tag first, constant-time, before the cipher is ever touched
            Dim expected As Byte() = Tag(key, purpose, id, packet, 0, IV_BYTES + cipherLen)
            ' Every byte difference is OR-ed in with no early exit, so the compare time does not
            ' depend on where the first mismatch is.
            Dim diff As Integer = 0
            For i As Integer = 0 To TAG_BYTES - 1
                diff = diff Or (expected(i) Xor packet(IV_BYTES + cipherLen + i))
            Next
            If diff <> 0 Then Return Nothing

            Dim iv(IV_BYTES - 1) As Byte
            Buffer.BlockCopy(packet, 0, iv, 0, IV_BYTES)
            Using alg As Aes = Aes.Create()
                alg.KeySize = 256
                alg.Mode = CipherMode.CBC
                alg.Padding = PaddingMode.PKCS7
                ' Must use the same label as Protect, or every packet fails to decrypt.
                alg.Key = Derive(key, "WJ.enc|" & purpose)
                alg.IV = iv
                Using dec As ICryptoTransform = alg.CreateDecryptor()
                    Return dec.TransformFinalBlock(packet, IV_BYTES, cipherLen)
                End Using
            End Using
        Catch
            ' Padding failures and any other exception end here as Nothing.
            Return Nothing
        End Try
    End Function

    ' base64url: unpadded, url-safe - usable in urls, query strings and headers
    Public Shared Function Base64UrlEncode(data As Byte()) As String
        ' Example: 2 bytes encode to "AAA=" and come out as "AAA".
        Return Convert.ToBase64String(data).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
    End Function

    Public Shared Function Base64UrlDecode(text As String) As Byte()
        Try
            Dim s As String = text.Replace("-"c, "+"c).Replace("_"c, "/"c)
            ' Restores the padding that Base64UrlEncode trimmed. A length of 1 mod 4 cannot come
            ' from any byte count.
            Select Case s.Length Mod 4
                Case 2
                    s &= "=="
                Case 3
                    s &= "="
                Case 1
                    Return Nothing
            End Select
            Return Convert.FromBase64String(s)
        Catch
            ' Null or invalid text returns Nothing rather than throwing.
            Return Nothing
        End Try
    End Function

End Class
