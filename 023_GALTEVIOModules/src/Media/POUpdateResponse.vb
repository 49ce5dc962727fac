' Public fields hold an update result: error flag and message, new number, revision and a Fluorine
' ASObject payload.
Imports com.TheSilentGroup.Fluorine

Namespace Media
Public Class POUpdateResponse
    Public key As Long
    Public keyMap As Array
    Public hasErrors As Boolean
    Public errorMsg As String
    Public newPONumber As String
    ''' <summary>
    ''' Starts at zero unless a caller assigns another revision.
    ''' </summary>
    Public revision As Integer = 0
    Public data As ASObject
End Class

End Namespace
