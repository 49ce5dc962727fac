Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Web
Imports System.Text.RegularExpressions

Class Encryptor2

    Public Shared Function EncryptStringToBytes(plainText As String, Key() As Byte, IV() As Byte) As Byte()
        ' Check arguments.
        If plainText Is Nothing OrElse plainText.Length <= 0 Then Throw New ArgumentNullException("plainText")
        If Key Is Nothing OrElse Key.Length <= 0 Then Throw New ArgumentNullException("Key")
        If IV Is Nothing OrElse IV.Length <= 0 Then Throw New ArgumentNullException("Key")
        Dim encrypted() As Byte
        ' Create an Aes object
        ' with the specified Key and IV.
        Using aesAlg As Aes = Aes.Create()
            aesAlg.Key = Key
            aesAlg.IV = IV
            ' Create an encryptor to perform the stream transform.
            Dim encryptor As ICryptoTransform = aesAlg.CreateEncryptor(aesAlg.Key, aesAlg.IV)
            ' Create the streams used for encryption.
            Using msEncrypt As New MemoryStream()
                Using csEncrypt As New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)
                    Using swEncrypt As New StreamWriter(csEncrypt)
                        'Write all data to the stream.
                        swEncrypt.Write(plainText)
                    End Using
                    encrypted = msEncrypt.ToArray()
                End Using
            End Using
        End Using
        ' Return the encrypted bytes from the memory stream.
        Return encrypted
    End Function 'EncryptStringToBytes

    Public Shared Function DecryptStringFromBytes(cipherText() As Byte, Key() As Byte, IV() As Byte) As String
        ' Check arguments.
        If cipherText Is Nothing OrElse cipherText.Length <= 0 Then Throw New ArgumentNullException("cipherText")
        If Key Is Nothing OrElse Key.Length <= 0 Then Throw New ArgumentNullException("Key")
        If IV Is Nothing OrElse IV.Length <= 0 Then Throw New ArgumentNullException("Key")
        ' Declare the string used to hold
        ' the decrypted text.
        Dim plaintext As String = Nothing
        ' Create an Aes object
        ' with the specified Key and IV.
        Using aesAlg As Aes = Aes.Create()
            aesAlg.Key = Key
            aesAlg.IV = IV
            ' Create a decryptor to perform the stream transform.
            Dim decryptor As ICryptoTransform = aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV)
            ' Create the streams used for decryption.
            Using msDecrypt As New MemoryStream(cipherText)
                Using csDecrypt As New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)
                    Using srDecrypt As New StreamReader(csDecrypt)
                        ' Read the decrypted bytes from the decrypting stream
                        ' and place them in a string.
                        plaintext = srDecrypt.ReadToEnd()
                    End Using
                End Using
            End Using
        End Using
        Return plaintext
    End Function 'DecryptStringFromBytes

    Public Shared Function ComputeHash(val As String, Optional publicToken As String = "") As String
        Dim sha512 As SHA512 = System.Security.Cryptography.SHA512.Create()
        Dim utf8 As New UTF8Encoding
        Dim hash As Byte()
        hash = utf8.GetBytes(val)
        hash = sha512.ComputeHash(hash)
        If IsBase64(publicToken) Then
            Return Convert.ToBase64String(hash)
        Else
            Return HttpServerUtility.UrlTokenEncode(hash)
        End If
    End Function

   
    Private Shared Function IsBase64(val) As Boolean
        Dim RG As New Regex("^([A-Za-z0-9+\/]{4})*([A-Za-z0-9+\/]{4}|[A-Za-z0-9+\/]{3}=|[A-Za-z0-9+\/]{2}==)$")
        Try
            Dim M As Match = RG.Match(val)
            If M.Success Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
