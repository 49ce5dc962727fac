''' <summary>
''' Sends a body to a number, returning success and keeping the last SMSResponse.
''' </summary>
Friend Interface ISMSClient
    Function send(ByVal toNumber As String, ByVal body As String) As Boolean
    ReadOnly Property lastResponse As SMSResponse
End Interface
