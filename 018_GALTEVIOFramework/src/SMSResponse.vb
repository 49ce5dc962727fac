''' <summary>
''' Holds the provider's reply fields for one SMS send, each starting as an empty string.
''' </summary>
Public Class SMSResponse
    Public toNumber As String = ""
    Public id As String = ""
    Public status As String = ""
    Public errorCode As String = ""
    Public errorMessage As String = ""
End Class
