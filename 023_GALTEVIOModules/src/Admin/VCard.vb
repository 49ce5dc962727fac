' Stores and returns one company's VCard user name and password, which are kept as preferences.
' SaveCredentials compares the incoming values with the stored ones; if either differs, it writes
' both and clears VCardToken. GetCredentials reads both preferences and decrypts the password
' before returning it.
Imports com.TheSilentGroup

Namespace Admin
    Public Class VCard
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        Public Function SaveCredentials(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

            If Not initRequest(request) Then Return response

            Dim actualVCardUName As String = f.GetPreference(companyKey, "VCardUserName")
            Dim actualVCardPwd As String = f.GetPreference(companyKey, "VCardPassword")

            Dim UserName As String = parms("VCardUserName")
            ' The password is encrypted before comparison because the stored preference holds the
            ' encrypted form, which GetCredentials decrypts.
            Dim Password As String = u.Encrypt(parms("VCardPassword"), True, True)

            ' A change to either value rewrites both and sets VCardToken to NULL. Unchanged
            ' credentials cause no write.
            If actualVCardUName <> UserName Or actualVCardPwd <> Password Then

                'New password so invalidate previous token
                Dim qs1 As String = "UPDATE tPreference SET VCardToken = NULL, " & _
                    " VCardUserName = '" & Replace(UserName, "'", "''") & "', VCardPassword = '" & Replace(Password, "'", "''") & "'" & _
                    " WHERE CompanyKey = " & companyKey

                d.ExecNonQuery(CommandType.Text, qs1)

            End If

            setEndTime()

            Return response

        End Function

        Function GetCredentials(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

            If Not initRequest(request) Then Return response

            Dim UserName As String = f.GetPreference(companyKey, "VCardUserName")
            Dim Password As String = f.GetPreference(companyKey, "VCardPassword")

            Dim UnEncryptedPassword As String = ""
            ' An empty stored password skips decryption, so "" is returned.
            If Password.Length > 0 Then UnEncryptedPassword = u.Decrypt(Password, True, True)

            data.Add("VCardUserName", UserName)
            data.Add("VCardPassword", UnEncryptedPassword)

            setEndTime()

            Return response


        End Function

    End Class

End Namespace
