' Wraps one Chilkat Crypt2 object to give AES-128 CBC string encryption and decryption and an MD5
' digest, after unlocking the Chilkat bundle in the constructor. When the unlock status is not 2
' on an install whose InstallLocation is Release, the constructor sends a notice through
' EmailTrialLicenseMessage before creating the shared crypt instance. Encrypt, Decrypt and MD5Hash
' all reconfigure that single instance on each call, so any setting a method does not assign keeps
' the value left by the previous call. Dispose releases the instance.
Imports Chilkat
Imports System.Text
Imports System.Windows.Forms
Imports System.Security.Cryptography

Public Class Encryptor

    ''' <summary>
    ''' Shared by every method, so algorithm, mode, key and encoding must be set again before each
    ''' use.
    ''' </summary>
    Private crypt As Chilkat.Crypt2
    ''' <summary>
    ''' Used on the raw-byte paths and for the MD5 secret key; characters above 127 are encoded as
    ''' '?'.
    ''' </summary>
    Private byteConv As New ASCIIEncoding()

    Public Sub New()
        Dim u As New Utilities
        Dim glob As New [Global]
        glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
        Dim status As Integer = glob.UnlockStatus
        ' Not applies to the comparison only, so the mail goes out when the status differs from 2
        ' and InstallLocation is exactly "Release".
        If Not status = 2 And u.OverrideBlank(u.GetAppSetting("InstallLocation"), "") = "Release" Then
            EmailTrialLicenseMessage()
        End If

        crypt = New Crypt2()
    End Sub

    ''' <summary>
    ''' Mails a trial-license notice using SMTP settings from app configuration; if SendEmail
    ''' returns False or anything in the Try throws, the same text goes to logfile.wjlog instead.
    ''' </summary>
    Public Sub EmailTrialLicenseMessage()
        Dim u As New Utilities
        Try

            Dim MailObj As New MailMan
            MailObj.SmtpHost = u.GetAppSetting("SMTPServer")
            MailObj.SmtpUsername = u.GetAppSetting("SMTPUserID")
            MailObj.SmtpPassword = u.GetAppSetting("SMTPPassword")
            MailObj.SmtpAuthMethod = u.GetAppSetting("SMTPAuthMethod")
            ' 25 is passed as the fallback for a blank SMTPPort setting.
            MailObj.SmtpPort = u.OverrideBlank(u.GetAppSetting("SMTPPort"), 25L, "")


            ' SMTPSSL selects transport security: 1 gives implicit SSL, 2 gives STARTTLS, 0 or
            ' blank gives neither, and any other value leaves MailMan's own settings untouched.
            If u.OverrideBlank(u.GetAppSetting("SMTPSSL"), "0") = "1" Then
                MailObj.SmtpSsl = True
                MailObj.StartTLS = False
            ElseIf u.OverrideBlank(u.GetAppSetting("SMTPSSL"), "0") = "2" Then
                MailObj.SmtpSsl = False
                MailObj.StartTLS = True
            ElseIf u.OverrideBlank(u.GetAppSetting("SMTPSSL"), "0") = "0" Then
                MailObj.SmtpSsl = False
                MailObj.StartTLS = False
            End If

            Dim Email As New Email
            Email.AddTo("Product Dev", "support@vendor.example")
            Email.From = "system@vendor.example"
            Email.Subject = "Chilkat License Invalid"
            Email.Body = "The Chilkat license is in trial mode for " & u.OverrideBlank(u.GetAppSetting("InstallLocation"), "InstallLocation is blank") & ", " & u.OverrideBlank(u.GetAppSetting("PublicSiteAddress"), "PublicSiteAddress is blank")

            If Not MailObj.SendEmail(Email) Then
                u.logToFile("The Chilkat license is in trial mode for " & u.OverrideBlank(u.GetAppSetting("InstallLocation"), "InstallLocation is blank") & ", " & u.OverrideBlank(u.GetAppSetting("PublicSiteAddress"), "PublicSiteAddress is blank"), 1, "logfile.wjlog")
            End If

        Catch ex As Exception
            u.logToFile("The Chilkat license is in trial mode for " & u.OverrideBlank(u.GetAppSetting("InstallLocation"), "InstallLocation is blank") & ", " & u.OverrideBlank(u.GetAppSetting("PublicSiteAddress"), "PublicSiteAddress is blank"), 1, "logfile.wjlog")
        End Try


    End Sub

    Public Sub Dispose()
        byteConv = Nothing
        crypt.Dispose()
    End Sub

    ''' <summary>
    ''' AES-128 CBC with the key read as ASCII text; keys longer than 16 characters are cut to 16,
    ''' so two keys sharing their first 16 characters encrypt alike, and Key must not be Nothing.
    ''' Nothing or empty Source returns "". The IV is set the same way on every call, so equal
    ''' plaintexts under equal keys give equal ciphertexts; with ReturnHex the result is hex text.
    ''' </summary>
    Public Function Encrypt(ByVal Source As String, ByVal Key As String, Optional ReturnHex As Boolean = True) As String

        If Source Is Nothing Then Return ""
        If Source.Length = 0 Then Return ""

        If Key.Length > 16 Then Key = Key.Substring(0, 16)

        If crypt Is Nothing Then
            crypt = New Crypt2()
        End If
        crypt.CryptAlgorithm = "aes"
        crypt.CipherMode = "cbc"
        crypt.KeyLength = 128
        crypt.PaddingScheme = 0
        crypt.EncodingMode = "hex"
        crypt.SetEncodedIV("", "ascii")
        crypt.SetEncodedKey(Key, "ascii")
        If ReturnHex Then
            Return crypt.EncryptStringENC(Source)
        Else
            Dim b As Byte() = crypt.EncryptString(Source)
            Dim result As String = byteConv.GetString(b)
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Applies the same algorithm, key trimming and IV as Encrypt so that its hex output decrypts
    ''' with the same key; it relies on crypt having been created by the constructor. The non-hex
    ''' branch turns Source's characters back into bytes through ASCII.
    ''' </summary>
    Public Function Decrypt(ByVal Source As String, ByVal Key As String, Optional HexString As Boolean = True) As String

        If Key.Length > 16 Then Key = Key.Substring(0, 16)

        crypt.CryptAlgorithm = "aes"
        crypt.CipherMode = "cbc"

        crypt.KeyLength = 128
        crypt.PaddingScheme = 0
        crypt.SetEncodedIV("", "ascii")
        crypt.SetEncodedKey(Key, "ascii")

        If HexString Then
            crypt.EncodingMode = "hex"
            Return crypt.DecryptStringENC(Source)
        Else
            Return crypt.DecryptString(byteConv.GetBytes(Source))
        End If


    End Function

    ''' <summary>
    ''' Hashes Source followed by Key. The hex branch returns 32 hex characters for the 16-byte
    ''' digest; the other branch maps each digest byte to one ISO-8859-1 character, giving a
    ''' 16-character string that can carry any byte value.
    ''' </summary>
    Public Function MD5Hash(ByVal Source As String, Optional Key As String = "", Optional ByVal ReturnHex As Boolean = True) As String

        crypt.HashAlgorithm = "md5"
        crypt.EncodingMode = "hex"
        crypt.SecretKey = byteConv.GetBytes(Key)
        If ReturnHex Then
            Dim result As String = crypt.HashStringENC(Source & Key)
            Return result
        Else
            Dim b() As Byte
            b = crypt.HashString(Source & Key)
            Return Encoding.GetEncoding("iso-8859-1").GetString(b)
        End If


    End Function

End Class
