' Provides the user-profile save and the webhook management calls of a remote-object handler whose
' request, response, session and database state (userKey, companyKey, parms, data, d, u) live on
' the class and its base. Each request method first calls initRequest and returns the prepared
' response when it fails. It then runs stored procedures through d, adds results to data, and
' returns setResponse. resubmitHook hands a single hook to the private sendData, which posts the
' payload, logs each outcome and, for one specific failure, asks the site's own hooks API to
' delete the hook.
Imports nsoftware.InEBank
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports System.Data
Imports System.Net.Mail
Imports WJAPP.Modules.Common

Namespace WJAPP.Modules.Common
Partial Public Class Common
    Inherits GALTEVIO.Framework.RemoteObjectHandler


    ''' <summary>
    ''' Saves the user's own profile from the client's user object. Validation runs first and stops
    ''' the update on failure. Session values and related records change only when the stored
    ''' procedure reports success.
    ''' </summary>
    Public Sub updateUser(user)
        Dim f As New Functions
        Dim dbs As New DBSession

        ' The session record is loaded before anything changes so the later SetValue calls and
        ' Save write into the current user's stored session.
        dbs.Load("user", userKey, False)

        Dim errTip As String = ""

        Dim newPassword As String = u.OverrideBlank(user("NewPassword"), "")
        Dim newTimeZoneIndex As Long = user("TimeZoneIndex")
        ' The class-level time zone is captured before the update so the comparison after a
        ' successful save can detect a change.
        Dim oldTimeZoneIndex As Long = timeZoneIndex

        Dim rndCodeGen As New Random
        Dim rndCode As Integer = rndCodeGen.Next(0, 9)

        '#5559
        If newPassword.Length > 0 Then
            ' Format rules are checked on the plain text before encryption; a negative result
            ' reports the message left in errTip and returns without touching the database.
            Dim rtnPWError As Integer = f.ValidatePasswordFormat(newPassword, user("UserID").ToString.Trim, userKey, errTip)
            If rtnPWError < 0 Then
                appendError(errTip, "row")
                Return
            End If
        End If

        d.RemoveParameters()
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@FirstName", u.DBValue(user("FirstName")))
        d.AddParameter("@LastName", u.DBValue(user("LastName")))
        d.AddParameter("@Salutation", SqlDbType.VarChar, APP_PAIRING_EXPIRATION_MINUTES, u.DBValue(user("Salutation")))
        d.AddParameter("@Phone1", SqlDbType.VarChar, 50, u.DBValue(user("Phone1")))
        d.AddParameter("@Phone2", SqlDbType.VarChar, 50, u.DBValue(user("Phone2")))
        d.AddParameter("@Cell", SqlDbType.VarChar, 50, u.DBValue(user("Cell")))
        d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(user("Fax")))
        d.AddParameter("@Pager", SqlDbType.VarChar, 50, u.DBValue(user("Pager")))
        d.AddParameter("@Title", u.DBValue(user("Title")))
        d.AddParameter("@Email", SqlDbType.VarChar, 100, u.DBValue(user("Email")))
        d.AddParameter("@Signature", u.DBValue(user("Signature")))
        d.AddParameter("@Position", SqlDbType.VarChar, 50, DBNull.Value)
        d.AddParameter("@UserID", SqlDbType.VarChar, 100, u.DBValue(user("UserID").ToString.Trim))
        ' The password is encrypted only when one was supplied, so newPassword stays empty when
        ' the user kept the old one.
        If newPassword.Length > 0 Then newPassword = u.Encrypt(newPassword, True, False)
        d.AddParameter("@NewPassword", SqlDbType.VarChar, 500, u.DBValue(newPassword))
        d.AddParameter("@ContactMethod", DBNull.Value)
        d.AddParameter("@InOutStatus", SqlDbType.VarChar, APP_PAIRING_EXPIRATION_MINUTES, u.DBValue(user("InOutStatus")))
        d.AddParameter("@BackupApprover", SqlDbType.VarChar, APP_PAIRING_EXPIRATION_MINUTES, u.DBValue(user("BackupApprover")))
        d.AddParameter("@InOutNotes", SqlDbType.VarChar, 255, u.DBValue(user("InOutNotes")))
        d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, u.DBValue(user("TimeZoneIndex")))
        d.AddParameter("@DefaultReminderTime", SqlDbType.Int, 16, u.DBValue(user("DefaultReminderTime")))
        d.AddParameter("@SystemMessage", SqlDbType.TinyInt, 16, u.DBValue(user("SystemMessage")))
        d.AddParameter("@SyncMLDirection", user("SyncMLDirection"))
        d.AddParameter("@CalendarReminder", user("CalendarReminder"))
        d.AddParameter("@DefaultCalendarColor", user("DefaultCalendarColor"))
        d.AddParameter("@TwoFactorSendPref", u.OverrideBlank(user("TwoFactorSendPref"), 0, ""))
        d.AddParameter("@Theme", u.DBValue(user("Theme"), 0))
        d.AddParameter("@SecurityChange", u.OverrideBlank(user("SecurityChange"), 0, ""))
        d.AddParameter("@SuspendAdmin", u.OverrideBlank(user("SuspendAdmin"), 0, ""))
        d.AddParameter("@SecurityGroupKey", u.OverrideBlank(user("SecurityGroupKey"), 0, ""))
        d.AddParameter("@UserBackgroundColor", SqlDbType.VarChar, 30, u.DBValue(user("UserBackgroundColor")))
        d.AddParameter("@UserBarColor", SqlDbType.VarChar, 30, u.DBValue(user("UserBarColor")))
        d.AddParameter("@UserMenuColor", SqlDbType.VarChar, 30, u.DBValue(user("UserMenuColor")))
        d.AddParameter("@UserAccentColor", SqlDbType.VarChar, 30, u.DBValue(user("UserAccentColor")))
        d.AddParameter("@UserBodyColor", SqlDbType.VarChar, 20, u.DBValue(user("UserBodyColor")))
        d.AddParameter("@UserDarkMode", SqlDbType.VarChar, APP_PAIRING_EXPIRATION_MINUTES, u.DBValue(user("UserDarkMode")))
        d.ExecNonQuery("sptUserMyInfoUpdateDORLEMEX")

        ' Each known negative code from the procedure is mapped to a user-facing message. Any
        ' other negative value is treated as failure with no message, and all the follow-up steps
        ' are skipped.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    appendError("There is already a user with the same User ID", "row")
                Case -2
                    appendError("This password has already been used", "row")
                Case -3
                    appendError("A two factor authentication send code preference is required", "row")
            End Select
        Else

            If newTimeZoneIndex <> oldTimeZoneIndex Then

                ' Existing calendar events are shifted from the old zone to the new one only after
                ' the profile save succeeded and only when the index actually changed.
                f.ChangeTimeZoneCalendarEvents(userKey, CInt(oldTimeZoneIndex), CInt(newTimeZoneIndex))

            End If

            ' The logged email is replaced only when a non-blank email was sent, so clearing the
            ' field does not blank the session value.
            If u.OverrideBlank(user("Email"), "").Length > 0 Then
                dbs.SetValue("LoggedEmail", user("Email"))
            End If

            dbs.SetValue("LoggedTimeZoneIndex", newTimeZoneIndex)
            dbs.SetValue("LoggedDefaultReminderTime", user("DefaultReminderTime"))
            dbs.SetValue("AutoMaximize", user("AutoMaximize"))
            dbs.SetValue("CollapseSchedule", user("CollapseSchedule"))
            dbs.SetValue("ProjectDefaultSection", user("ProjectDefaultSection"))
            ' Nothing set above reaches the stored session until Save runs.
            dbs.Save()

            ' newPassword now holds the encrypted value, but its length still shows whether a new
            ' password was supplied, so the change is logged only in that case.
            If newPassword.Length > 0 Then
                f.LogEvent(companyKey, userKey, "User", user("UserKey"), "Change", 0, "Password was changed", u.OverrideBlank(user("FirstName"), "") & " " & u.OverrideBlank(user("LastName"), ""))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the user comments recorded in the action log for one entity of the current company,
    ''' with action dates converted to the caller's local time.
    ''' </summary>
    Public Function getActionLogComments(request As ASObject) As ASObject

        If Not initRequest(request, , ) Then Return response

        Dim entity As String = u.OverrideBlank(parms("Entity"))
        ' A missing EntityKey becomes 0 instead of failing the conversion to Long.
        Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0, "")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        dt = d.ExecuteDataTable("sptActionLogGetUserComments")
        u.TableToLocalTime(dt, "ActionDate", 0, userKey)

        ' The comments key is added only when the query returned rows, so the client must handle
        ' its absence.
        If d.Populated Then data.Add("comments", dt)
        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the company's hook list together with the current user's public token, which the
    ''' client needs to register hooks.
    ''' </summary>
    Public Function getHooks(request As ASObject) As ASObject

        If Not initRequest(request, , ) Then Return response
        Dim myHooks As New API.Hooks(companyKey)
        data.Add("hooks", myHooks.getHookList(companyKey))
        Dim user As DataRow = f.GetUserRow(userKey)
        data.Add("publicUserToken", u.OverrideBlank(user("PublicUserToken")))

        Return setResponse()

    End Function

    Public Function getHooksQueue(request As ASObject) As ASObject

        If Not initRequest(request, , ) Then Return response
        d.RemoveParameters()
        d.AddParameter("CompanyKey", companyKey)
        ' The procedure is expected to return two result sets: the first is sent as the active
        ' queue and the second as the archived entries.
        Dim ds As DataSet = d.ExecuteDataset("sptApiQueueGetListByCompanyKey")
        data.Add("hooks", ds.Tables(0))
        data.Add("archivedHooks", ds.Tables(1))

        Return setResponse()

    End Function

    ''' <summary>
    ''' Applies the client's grid changes in three passes: inserts, then updates, then deletes. Any
    ''' of the three arrays may be absent.
    ''' </summary>
    Public Function updateHooks(request As ASObject) As ASObject

        If Not initRequest(request, , ) Then Return response
        Dim myHooks As New API.Hooks(companyKey, userKey)
        Dim insertedItems As Array = parms("data")("insertedItems")
        Dim updatedItems As Array = parms("data")("updatedItems")
        Dim deletedItems As Array = parms("data")("deletedItems")

        If insertedItems IsNot Nothing Then
            For i As Integer = 0 To insertedItems.Length - 1
                ' d is replaced by the object updateHook returns so its ReturnValue can be read. A
                ' failing item adds an error but the loop continues with the rest.
                d = myHooks.updateHook(insertedItems(i))
                If d.ReturnValue < 0 Then
                    appendError("This hook already exists. Either change the URL or choose a different event.", "row")
                End If
            Next
        End If

        If updatedItems IsNot Nothing Then
            For i As Integer = 0 To updatedItems.Length - 1
                d = myHooks.updateHook(updatedItems(i))
                If d.ReturnValue < 0 Then
                    appendError("Please double check your data.  Make sure you have a user token.", "row")
                End If
            Next
        End If

        If deletedItems IsNot Nothing Then
            For i As Integer = 0 To deletedItems.Length - 1
                ' Delete results are not checked, so a failed delete produces no error message.
                d = myHooks.deleteHook(deletedItems(i)("apiHookKey"))
            Next
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Rebuilds the payload for one hook and sends it again, returning the send result or error
    ''' text to the client.
    ''' </summary>
    Public Function resubmitHook(request As ASObject) As ASObject

        If Not initRequest(request, , ) Then Return response

        Dim item As ASObject = parms("hook")
        ' The local data shadows the class-level response collection, which is why the result is
        ' added through Me.data.
        Dim data As String = getData(item)
        Dim result As String = sendData(item, data)
        Me.data.Add("results", result)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Posts the payload to the hook's URL and returns a status string. Every outcome is written to
    ''' the event log against the hook's entity. Exceptions are caught, so callers always get text
    ''' back, never an exception.
    ''' </summary>
    Private Function sendData(hookItem As ASObject, ByVal data As String) As String
        Try
            Dim result As String = ""

            ' An empty payload is not posted; it is logged and reported as "Data is empty".
            If data.Length = 0 Then
                f.LogEvent(companyKey, userKey, hookItem("Entity"), hookItem("EntityKey"), "---------DATA IS EMPTY ... check if key got deleted.  Nothing to send --- ")
                result = "Data is empty"
            Else
                result = u.httpPostXMLReturnStatusCode(hookItem("Url"), data)
                f.LogEvent(companyKey, userKey, hookItem("Entity"), hookItem("EntityKey"), "---------RESULT FOR URL --- " & hookItem("Url"))
                f.LogEvent(companyKey, userKey, hookItem("Entity"), hookItem("EntityKey"), result)
            End If

            ' Errors collected by u override whatever result was set above, including the
            ' empty-data message, and are logged in HTML form.
            If u.ErrorCount > 0 Then
                result = u.ErrorGetHTML(True)
                f.LogEvent(companyKey, userKey, hookItem("Entity"), hookItem("EntityKey"), "Error Count greater than 0")
                f.LogEvent(companyKey, userKey, hookItem("Entity"), hookItem("EntityKey"), u.ErrorGetHTML(True))
            End If

            ' For Zapier URLs, a 410 Gone reply is taken to mean the subscription no longer
            ' exists. The hook is then deleted through the site's own hooks API, using the hook's
            ' access and user tokens.
            If u.OverrideBlank(hookItem("Url")).Contains("zapier.com") Then
                If result = "The remote server returned an error:  (410) Gone." Then
                    Dim data1 As New ASObject
                    data1.Add("APIAccessToken", hookItem("APIAccessToken"))
                    data1.Add("UserToken", hookItem("UserToken"))
                    Dim hookEndpoint As String = u.EndsWith(publicSiteUrl, "/") & "api/beta1/hooks/"
                    If hookEndpoint.Length > 0 Then
                        ' The hook key is encrypted, converted to UTF-8 bytes and URL-token
                        ' encoded, so it can be placed in the DELETE path.
                        Dim data2 As Byte() = System.Text.Encoding.UTF8.GetBytes(u.Encrypt(hookItem("ApiHookKey"), True, True))
                        u.httpPostXMLReturnStatusCode(hookEndpoint & System.Web.HttpServerUtility.UrlTokenEncode(data2), "", 180000, "DELETE", "application/json", data1)
                    End If
                End If
            End If

            Return result

        Catch ex As Exception
            f.LogEvent(companyKey, userKey, hookItem("Entity"), hookItem("EntityKey"), "Send Data Exception")
            f.LogEvent(companyKey, userKey, hookItem("Entity"), hookItem("EntityKey"), ex.Message)
            Return ex.Message
        End Try
    End Function

End Class
End Namespace
