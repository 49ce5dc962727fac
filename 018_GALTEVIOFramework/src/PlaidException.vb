' Exception that can carry an ASObject status payload, set through the value constructor.
Imports System
Imports com.TheSilentGroup.Fluorine
 
Public Class PlaidException
    Inherits Exception
    Public Property status As ASObject
    Public Sub New()

    End Sub

    Public Sub New(ByVal value As ASObject)
        status = value
    End Sub


End Class
