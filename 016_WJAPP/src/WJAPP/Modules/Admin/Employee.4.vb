' Part of the Employee remote handler: it gives the allowed user count, emails a welcome message
' to a comma-separated list of users, and tells the client whether the company has a welcome
' message stored. Both public methods start with initRequest, hand back the untouched response
' when it fails, and otherwise finish through setResponse.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
Partial Public Class Employee
    Inherits RemoteObjectHandler
    Implements IValidation

    Private Function getMaxUserCount() As Int32
        ' Development installs return -1 instead of the application-level MaxUserCount value.
        If u.GetAppSetting("InstallLocation") = "Development" Then
            Return -1
        Else
            Return CType(System.Web.HttpContext.Current.Application("MaxUserCount"), Int32)
        End If
    End Function

    Public Function sendWelcomeEmail(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim userKeys As String = u.OverrideBlank(parms("userKeys"))
        If userKeys.Length = 0 Then
            Return setResponse()
        End If

        Dim EmailSender As New EmailV2(companyKey, userKey)
        Dim keys As Array = userKeys.Split(","c)
        ' The For Each converts each comma-separated piece to Long, so "12,15" yields keys 12 and
        ' 15, and a non-numeric piece throws.
        For Each ukey As Long In keys
            Dim dr As DataRow = f.GetUserRow(ukey)
            If Not dr Is Nothing Then
                Dim toemail As String = u.OverrideNull(dr("Email"))
                Dim fullname As String = u.OverrideNull(dr("FirstName")) & " " & u.OverrideNull(dr("LastName"))

                If toemail.Length > 0 Then
                    With EmailSender
                        ' One sender is reused for every user, so it is cleared before each
                        ' message is built.
                        .clearAll(False)

                        Dim templateid As Long = .processEmailPage(EmailV2.EmailType.WelcomeMessage, 0, Nothing, False, Nothing)
                        ' Mail goes out only when processEmailPage returns a positive template id;
                        ' otherwise the user is skipped with no error.
                        If templateid > 0 Then
                            .addTo(toemail, fullname)
                            .subject = .localizeSubject("|43838|Welcome Message|", EmailV2.EmailType.WelcomeMessage)
                            .sendMail("", "", 0, "", 0, True, True)
                        End If
                    End With
                End If
            End If
        Next

        Return setResponse()
    End Function

    Public Function initUpdateMultiple(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        Dim dr As DataRow = d.ExecuteDataRow("sptPreferenceWelcomeGet")
        If Not dr Is Nothing Then
            ' True only when the stored message is non-empty; if no row comes back, welcomeMessage
            ' is never set.
            data("welcomeMessage") = (u.OverrideNull(dr("WelcomeMessage")).Length > 0)
        End If

        Return setResponse()
    End Function

End Class
End Namespace
