''' <summary>
''' Provides string encryption and hashing in two classes. Encryptor drives one Chilkat Crypt2
''' object and sets it per call for AES-128 in CBC mode or for MD5; DigestAuthentication relies on
''' its MD5Hash. EncryptorNet does the same jobs with a .NET SymmetricAlgorithm chosen when it is
''' constructed. Each class keeps its cipher object in a field and sets the key and settings on that
''' shared object before using it.
''' </summary>
Public Class Encryptor
    ''' <summary>
    ''' Shared by every method; each method sets the properties it relies on before it encrypts,
    ''' decrypts or hashes.
    ''' </summary>
    Private crypt As Chilkat.Crypt2
    ''' <summary>
    ''' ASCII conversion turns characters outside ASCII into '?', so non-ASCII text does not
    ''' round-trip through the raw-byte paths.
    ''' </summary>
    Private byteConv As New System.Text.ASCIIEncoding
    ''' <summary>
    ''' Unlocks the Chilkat bundle when the object is built; Encrypt repeats the unlock if crypt is
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        crypt = New Chilkat.Crypt2
        Dim unlock As Chilkat.Global = New Chilkat.Global
        unlock.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
    End Sub
    ''' <summary>
    ''' Sets byteConv to Nothing, so any later call that converts bytes, including MD5Hash, raises a
    ''' null reference error.
    ''' </summary>
    Public Sub Dispose()
        byteConv = Nothing
        crypt.Dispose()
    End Sub
    ''' <summary>
    ''' An empty or Nothing Source returns "" before the cipher is touched. When ReturnHex is True
    ''' the ciphertext is hex; otherwise its bytes are read back as an ASCII string.
    ''' </summary>
    Public Function [Encrypt](ByVal Source As String, ByVal Key As String, Optional ByVal ReturnHex As Boolean = True) As String
        If Source Is Nothing Then Return ""
        If Source.Length = 0 Then Return ""

        If crypt Is Nothing Then
            crypt = New Chilkat.Crypt2
            Dim unlock As Chilkat.Global = New Chilkat.Global
            unlock.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
        End If

        'AES encryption, CBC mode.
        crypt.CryptAlgorithm = "aes"
        crypt.CipherMode = "cbc"
        crypt.KeyLength = 128
        crypt.PaddingScheme = 0
        crypt.EncodingMode = "hex"

        'An initialization vector is required if CbcMode is used.
        crypt.SetEncodedIV("", "ascii")

        crypt.SetEncodedKey(Key, "ascii")

        'Encrypt a string...
        If ReturnHex Then
            Return crypt.EncryptStringENC(Source)
        Else
            Return byteConv.GetString(crypt.EncryptString(Source))
        End If

    End Function
    ''' <summary>
    ''' Repeats Encrypt's settings, so text encrypted with the same key decrypts here when HexString
    ''' matches ReturnHex. EncodingMode is set only on the hex path.
    ''' </summary>
    Public Function Decrypt(ByVal Source As String, ByVal Key As String, Optional ByVal HexString As Boolean = True) As String
        'AES encryption, CBC mode.
        crypt.CryptAlgorithm = "aes"
        crypt.CipherMode = "cbc"
        crypt.KeyLength = 128
        crypt.PaddingScheme = 0

        'An initialization vector is required if CbcMode is used.
        crypt.SetEncodedIV("", "ascii")

        crypt.SetEncodedKey(Key, "ascii")

        'Decrypt a string...
        If HexString Then
            crypt.EncodingMode = "hex"
            Return crypt.DecryptStringENC(Source)
        Else
            Return crypt.DecryptString(byteConv.GetBytes(Source))
        End If

    End Function
    ''' <summary>
    ''' The hashed text is Source followed by Key. DigestAuthentication lower-cases the hex result
    ''' before comparing.
    ''' </summary>
    Public Function MD5Hash(ByVal Source As String, Optional ByVal Key As String = "", Optional ByVal ReturnHex As Boolean = True) As String
        crypt.HashAlgorithm = "md5"
        crypt.EncodingMode = "hex"
        crypt.SecretKey = byteConv.GetBytes(Key)
        If ReturnHex Then
            Return crypt.HashStringENC(Source & Key)
        Else
            Return byteConv.GetString(crypt.HashString(Source & Key))
        End If

    End Function
End Class
''' <summary>
''' Failures in the cipher step return "" and record a message in ErrorText. ErrorText keeps that
''' message even after a later call succeeds.
''' </summary>
Public Class EncryptorNet
    Private _CryptoService As System.Security.Cryptography.SymmetricAlgorithm
    Private msError As String = ""
    Public Enum Providers As Integer
        DES = 0
        RC2 = 1
        Rijndael = 2
    End Enum
    Public ReadOnly Property ErrorText() As String
        Get
            Return msError
        End Get
    End Property
    ''' <summary>
    ''' Picks the provider from the enum and uses Rijndael when none is given.
    ''' </summary>
    Public Sub New(Optional ByVal NetSelected As Providers = Providers.Rijndael)
        Select Case NetSelected
            Case Providers.DES 'Least secure method
                _CryptoService = New System.Security.Cryptography.DESCryptoServiceProvider
            Case Providers.RC2 'Better than DES, alternative to Rijndael
                _CryptoService = New System.Security.Cryptography.RC2CryptoServiceProvider
            Case Providers.Rijndael 'Rijndael, best and fastest of the three.
                _CryptoService = New System.Security.Cryptography.RijndaelManaged
        End Select
    End Sub
    Public Sub New(ByVal ServiceProvider As System.Security.Cryptography.SymmetricAlgorithm)
        _CryptoService = ServiceProvider
    End Sub
    Private Function GetLegalKey(ByVal Key As String) As Byte()
        'Pads keys inserted with some extra characters so that it
        'will match one of the three accepted key sizes.
        Dim tmpKey As String
        Dim KeySize As Integer
        If _CryptoService.LegalKeySizes.Length > 0 Then
            'Key sizes are in bits and this function works in bytes.
            'The LegalKeySizes property returns a structure per range of key
            'sizes.
            KeySize = _CryptoService.LegalKeySizes(0).MinSize
            ' Grows the size from the first range's minimum in SkipSize steps until it covers the
            ' key, then pads with spaces. For Rijndael (128 to 256 bits, step 64), a 10-character
            ' key (80 bits) stays at 128 and is padded to 16 bytes. A 20-character key (160 bits)
            ' steps to 192 and is padded to 24 bytes.
            While (Key.Length * 8) > KeySize
                KeySize += _CryptoService.LegalKeySizes(0).SkipSize
            End While
            tmpKey = Key.PadRight(KeySize / 8, " ")
        Else
            tmpKey = Key
        End If
        'Convert the secret key to a byte array and set it as the cipher key. 
        GetLegalKey = System.Text.ASCIIEncoding.ASCII.GetBytes(tmpKey)
    End Function
    Public Function Encrypt(ByVal Source As String, ByVal Key As String, Optional ByVal UseHex As Boolean = True) As String
        Dim plainText As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(Source)
        Dim plainStream As New System.IO.MemoryStream

        Dim keyBytes As Byte() = GetLegalKey(Key)
        _CryptoService.Key = keyBytes

        'Set up encryptor
        Try
            ' Output is written through the CryptoStream into plainStream, which ends up holding
            ' the ciphertext. FlushFinalBlock writes the final padded block before the bytes are
            ' read.
            Dim strmEncrypt As System.Security.Cryptography.ICryptoTransform = _
            _CryptoService.CreateEncryptor()

            'Perform the encryption, storing output into the cipher stream
            Dim csEncrypt As New System.Security.Cryptography.CryptoStream(plainStream, strmEncrypt, System.Security.Cryptography.CryptoStreamMode.Write)
            csEncrypt.Write(plainText, 0, plainText.Length)
            csEncrypt.FlushFinalBlock()

            If UseHex Then
                Dim temp As Byte() = plainStream.ToArray
                Dim encStr As String = ""
                Dim tmp As Long = 0
                While tmp < temp.Length
                    ' Hex drops leading zeros, so byte 10 becomes "A" while 255 becomes "FF";
                    ' bytes do not map to a fixed two characters.
                    encStr &= Hex(temp(tmp))
                    tmp += 1
                End While
                Return encStr.ToUpper
            Else
                ' Base64 is the only form Decrypt reads, so text meant for Decrypt must come from
                ' this branch.
                Return Convert.ToBase64String(plainStream.ToArray)
            End If

        Catch ex As Exception
            msError = "The value could not be encrypted"
            Return ""
        End Try
    End Function
    Public Function Decrypt(ByVal Source As String, ByVal Key As String) As String
        ' This conversion sits outside the Try, so input that is not Base64 raises FormatException
        ' to the caller instead of returning "".
        Dim plainText As Byte() = Convert.FromBase64String(Source)
        Dim plainStream As New System.IO.MemoryStream(plainText, 0, plainText.Length)

        Dim keyBytes As Byte() = GetLegalKey(Key)
        ' Set the private key
        _CryptoService.Key = keyBytes
        ' The key bytes also serve as the IV.
        _CryptoService.IV = keyBytes
        Dim strmDecrypt As System.Security.Cryptography.ICryptoTransform = _
             _CryptoService.CreateDecryptor()
        Try

            'Read cipherstream and pass text into a StreamReader
            Dim csDecrypt As New System.Security.Cryptography.CryptoStream(plainStream, strmDecrypt, System.Security.Cryptography.CryptoStreamMode.Read)
            Return New System.IO.StreamReader(csDecrypt).ReadToEnd()

        Catch ex As Exception
            msError = "The value could not be decrypted"
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the 16 hash bytes decoded as ASCII text, not hex; bytes above 127 become '?'.
    ''' </summary>
    Public Function MD5Hash(ByVal Source As String, Optional ByVal Key As String = "") As String
        Dim ascEncoding As New System.Text.ASCIIEncoding
        Dim md5Prov As New System.Security.Cryptography.MD5CryptoServiceProvider
        Return (ascEncoding.GetString(md5Prov.ComputeHash(ascEncoding.GetBytes(Source & Key))))
    End Function
End Class
