' Encrypts and decrypts strings with one SymmetricAlgorithm, chosen as DES, RC2 or Rijndael by
' enum or passed in ready-made. Encrypt and Decrypt both run the text key through GetLegalKey, set
' the result as the algorithm key and reuse its leading bytes as the IV, so the same key string
' yields the same key and IV in both directions. Decrypt accepts the hex or Base64 that Encrypt
' produces, telling them apart in FromText. Failures inside the Try blocks return an empty string
' and store a message in ErrorText, which keeps the last message and is not cleared on success.
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Public Class EncryptorNet

  Private _CryptoService As SymmetricAlgorithm
  Private msError As String = ""

  Public ReadOnly Property ErrorText() As String
    Get
      Return msError
    End Get
  End Property


  Public Enum Providers
    DES
    RC2
    Rijndael
  End Enum

  Public Sub New(Optional ByVal NetSelected As Providers = Providers.Rijndael)

    Select Case NetSelected

      Case Providers.DES
        _CryptoService = New DESCryptoServiceProvider

      Case Providers.RC2
        _CryptoService = New RC2CryptoServiceProvider

      Case Providers.Rijndael
        _CryptoService = New RijndaelManaged

    End Select

  End Sub

  Public Sub New(ByVal ServiceProvider As SymmetricAlgorithm)

    _CryptoService = ServiceProvider

  End Sub


  ''' <summary>
  ''' Chooses the smallest size from the first LegalKeySizes entry that holds the key's bits, capped
  ''' at MaxSize, then pads with spaces or truncates to that many bytes. With Rijndael (128 to 256,
  ''' step 64) a 10-character key stays at 128 bits and becomes 16 bytes with 6 trailing spaces, a
  ''' 20-character key (160 bits) steps to 192 and 24 bytes, and a 40-character key is cut to 32
  ''' bytes.
  ''' </summary>
  Private Function GetLegalKey(ByVal Key As String) As Byte()

    Dim sTemp As String

    If _CryptoService.LegalKeySizes.Length > 0 Then

      Dim lessSize As Integer = 0
      Dim moreSize As Integer = _CryptoService.LegalKeySizes(0).MinSize

      While (Key.Length * 8) > moreSize AndAlso moreSize < _CryptoService.LegalKeySizes(0).MaxSize
        lessSize = moreSize
        moreSize += _CryptoService.LegalKeySizes(0).SkipSize
      End While

      sTemp = Key.PadRight(moreSize / 8, " ").Substring(0, moreSize \ 8)

    Else
      sTemp = Key
    End If

    ' Characters above 127 become '?', so keys differing only in those characters give the same
    ' bytes.
    Return ASCIIEncoding.ASCII.GetBytes(sTemp)

  End Function

  ''' <summary>
  ''' Reads Source as hex only when its length is even and it holds nothing but uppercase hex
  ''' digits, as Encrypt emits; anything else is decoded as Base64, which throws on bad input and is
  ''' caught in Decrypt. Text valid both ways, such as "ABCD", is read as hex.
  ''' </summary>
  Private Function FromText(ByVal Source As String) As Byte()

    If Source.Length Mod 2 = 0 AndAlso System.Text.RegularExpressions.Regex.IsMatch(Source, "^[0-9A-F]*$") Then
      Dim b(Source.Length \ 2 - 1) As Byte
      For i As Integer = 0 To b.Length - 1
        b(i) = Convert.ToByte(Source.Substring(i * 2, 2), 16)
      Next
      Return b
    End If

    Return Convert.FromBase64String(Source)

  End Function

  ''' <summary>
  ''' Source is taken as UTF-8 before the Try, so it must not be Nothing.
  ''' </summary>
  Public Function Encrypt(ByVal Source As String, ByVal Key As String, Optional ByVal UseHex As Boolean = True) As String

    Dim Output As String

    Dim sourceBytes() As Byte = Encoding.UTF8.GetBytes(Source)
    Dim ms As New MemoryStream()

    Dim byteHash As Byte() = GetLegalKey(Key)
    _CryptoService.Key = byteHash
    ' The key is assigned first; ReDim Preserve then builds a new one-block array for the IV. A
    ' 24-byte Rijndael key keeps its first 16 bytes, while a 5-byte RC2 key is padded with three
    ' zero bytes to RC2's 8-byte block.
    ReDim Preserve byteHash(_CryptoService.BlockSize \ 8 - 1)
    _CryptoService.IV = byteHash

    Try

      Dim ic As ICryptoTransform = _CryptoService.CreateEncryptor()
      Dim cs As New CryptoStream(ms, ic, CryptoStreamMode.Write)

      cs.Write(sourceBytes, 0, sourceBytes.Length)
      cs.FlushFinalBlock()

      If UseHex Then
        Dim HexRet As String = ""
        Dim b() As Byte = ms.ToArray
        ' Two uppercase hex digits per byte, matching the pattern FromText checks for.
        For i As Long = 0 To b.Length - 1
          HexRet = HexRet & b(i).ToString("X2")
        Next
        Output = HexRet.ToUpper
      Else
        Output = Convert.ToBase64String(ms.ToArray())
      End If

    Catch

      msError = "The value could not be encrypted"
      Output = ""

    End Try

    Return Output

  End Function

  ''' <summary>
  ''' Reads the plaintext back through a StreamReader, whose default UTF-8 matches the encoding
  ''' Encrypt uses; a wrong key or corrupt data usually fails at the padding check and lands in the
  ''' Catch.
  ''' </summary>
  Public Function Decrypt(ByVal Source As String, ByVal Key As String) As String

    Dim Output As String

    Try

      Dim sourceBytes() As Byte = FromText(Source)

      Dim ms As New MemoryStream(sourceBytes, 0, sourceBytes.Length)

      Dim byteHash As Byte() = GetLegalKey(Key)
      _CryptoService.Key = byteHash
      ReDim Preserve byteHash(_CryptoService.BlockSize \ 8 - 1)
      _CryptoService.IV = byteHash

      Dim ic As ICryptoTransform = _CryptoService.CreateDecryptor()

      Dim cs As New CryptoStream(ms, ic, CryptoStreamMode.Read)
      Dim RDR As New StreamReader(cs)
      Output = RDR.ReadToEnd

    Catch

      msError = "The value could not be decrypted"
      Output = ""

    End Try

    Return Output

  End Function

  ''' <summary>
  ''' Hashes the ASCII bytes of Source followed by Key and maps each of the 16 digest bytes to one
  ''' ISO-8859-1 character.
  ''' </summary>
  Public Function MD5Hash(ByVal Source As String, Optional ByVal Key As String = "") As String


    Dim CryptoService As New MD5CryptoServiceProvider
    Dim ascii As New ASCIIEncoding

    Dim Ret As String = Encoding.GetEncoding("iso-8859-1").GetString(CryptoService.ComputeHash(ascii.GetBytes(Source & Key)))

    Return Ret

  End Function

End Class
