''' <summary>
''' Sends a text message through a provider client picked when the object is built, then logs each
''' attempt with a stored procedure. The company and user keys given to the constructor go into
''' every log row. The constructor has to set up the client before send can run. send hands the
''' message to the client, then reads the client's lastResponse to fill the log.
''' </summary>
Public Class SMS
    Public Enum Provider
        Twilio = 1
    End Enum
    Dim _provider As Provider = Provider.Twilio
    Private client As ISMSClient
    Private companyKey, userKey As Long

    Public Sub New(companyKey As Long, userKey As Long, Optional SMSprovider As Provider = Provider.Twilio)
        Me.companyKey = companyKey
        Me.userKey = userKey
        _provider = SMSprovider

        ' Twilio is the only enum value, and it is also the default, so the client is always a
        ' TwilioSMS.
        Select Case _provider
            Case Provider.Twilio
                client = New TwilioSMS()
        End Select
    End Sub

    Public Function send(toNumber As String, body As String) As Boolean
        Dim dal As New DAL
        Dim u As New Utilities

        Dim success As Boolean = client.send(toNumber, body)
        ' This is read right after client.send, so it describes this send and not an earlier one.
        Dim r As SMSResponse = client.lastResponse

        With r
            dal.RemoveParameters(False)
            dal.AddParameter("@CompanyKey", companyKey, 0, 0)
            dal.AddParameter("@UserKey", userKey, 0, 0)
            ' The logged number comes from the provider's response, not from the toNumber
            ' argument.
            dal.AddParameter("@ToNumber", .toNumber, 0, 0)
            dal.AddParameter("@Body", body, 0, 0)
            dal.AddParameter("@Success", u.DBBoolValue(success), 0, 0)
            dal.AddParameter("@ID", .id, 0, 0)
            dal.AddParameter("@ResponseStatus", .status, 0, 0)
            dal.AddParameter("@ErrorCode", .errorCode, 0, 0)
            dal.AddParameter("@ErrorMessage", .errorMessage, 0, 0)
        End With

        ' The row is written whether or not the send succeeded, and the result is returned only
        ' after logging.
        dal.ExecNonQuery("sptSMSSendLogInsert")

        Return success
    End Function
End Class
