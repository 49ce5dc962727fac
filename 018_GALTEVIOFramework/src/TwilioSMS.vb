' Sends a text message through Twilio's REST API and records the outcome in an SMSResponse that
' callers read through lastResponse. send normalizes the number with formatToNumber, switches to
' TLS 1.2 and initializes the client with account constants chosen at compile time. It then
' creates the message and copies its SID, status and error fields. A failure shows as False plus
' errorCode -2 for a blank number or -1 for any exception. Each call replaces the previous
' response, so read lastResponse before sending again.
Imports System.Net
Imports Twilio
Imports Twilio.Types
Imports Twilio.Rest.Api.V2010.Account

Public Class TwilioSMS
    Implements ISMSClient


#If DEBUG Then
    'Test Credentials
    Private Const ACCOUNT_SID As String = "YOUR_ACCOUNT_SID"
    Private Const AUTH_TOKEN As String = "YOUR_AUTH_TOKEN"
    Private Const FROM_NUMBER As String = "+15555550100"
#Else
    'Live Credentials
    Private Const ACCOUNT_SID As String = "YOUR_ACCOUNT_SID"
    Private Const AUTH_TOKEN As String = "YOUR_AUTH_TOKEN"
    Private Const FROM_NUMBER As String = "+15555550100"
#End If


    'You can find these values in the Twilio Console:
    'https://www.twilio.com/console/

    Private _lastResponse As SMSResponse

    ''' <summary>
    ''' Send SMS using Twilio SendMessage
    ''' </summary>
    ''' <param name="toNumber">E.164 Phone Number</param>
    ''' <param name="body">Body Text</param>
    ''' <returns>Boolean</returns>
    Public Function send(toNumber As String, body As String) As Boolean _
        Implements ISMSClient.send
        Dim U As Utilities = New Utilities
        Dim success As Boolean = False
        Try
            ' Each call starts with a fresh response, so fields from an earlier send never carry
            ' over.
            _lastResponse = New SMSResponse

            'Make sure number is in E.164 Format
            toNumber = formatToNumber(toNumber)
            ' The number is empty only when the input was blank, because formatToNumber otherwise
            ' always adds a "+" prefix.
            If toNumber.Length = 0 Then
                With _lastResponse
                    .status = "No To number specified"
                    .errorCode = -2
                End With
                Return False
            End If
            _lastResponse.toNumber = toNumber

            'Ensure Newer TLS Protocol is being used, required by Twilio
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            TwilioClient.Init(ACCOUNT_SID, AUTH_TOKEN)
            ' The empty argument slots skip the account SID and messaging service SID parameters,
            ' leaving recipient, sender and body.
            Dim mesg As MessageResource = MessageResource.Create(New PhoneNumber(toNumber),, New PhoneNumber(FROM_NUMBER),, body)
            'Returns MessageResource data. 
            With _lastResponse
                .id = mesg.Sid
                .status = mesg.Status.ToString
                .errorCode = U.OverrideBlank(mesg.ErrorCode)
                .errorMessage = U.OverrideBlank(mesg.ErrorMessage)
                ' Success means only that Twilio returned a message SID, not that the message was
                ' delivered; status may still read queued.
                success = U.OverrideBlank(.id).Length > 0
            End With

        Catch ex As Exception
            With _lastResponse
                .status = "Error sending SMS"
                .errorCode = -1
                .errorMessage = ex.Message
            End With
        End Try
        Return success
    End Function

    Public ReadOnly Property lastResponse As SMSResponse Implements ISMSClient.lastResponse
        Get
            ' The response is created on first read, so callers get an empty object rather than
            ' Nothing before any send.
            If _lastResponse Is Nothing Then _lastResponse = New SMSResponse
            Return _lastResponse
        End Get
    End Property

    ''' <summary>
    ''' Formats Numeric TO Number for Twilio E.164 Compliance
    ''' </summary>
    ''' <param name="toNumber"></param>
    ''' <returns></returns>
    Private Function formatToNumber(toNumber As String) As String
        Dim U As Utilities = New Utilities
        toNumber = U.OverrideBlank(toNumber)
        If toNumber.Length = 0 Then Return ""
        Dim includesCountryCode As Boolean = False
        If toNumber.StartsWith("+") Then includesCountryCode = True
        ' All non-digits are removed, for example "(212) 555-0100" becomes "2125550100".
        toNumber = Text.RegularExpressions.Regex.Replace(toNumber, "[^\d]", "")
        If includesCountryCode Then
            toNumber = "+" & toNumber
        Else
            ' Without a leading "+", country code 1 is assumed, so "2125550100" becomes
            ' "+12125550100".
            toNumber = "+1" & toNumber
        End If
        Return toNumber
    End Function
End Class
