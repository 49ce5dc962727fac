''' <summary>
''' Exception that carries a Fluorine ASObject status, filled by the one-argument constructor.
''' </summary>
Public Class StrataException
    Inherits Exception
    Public Property status As com.TheSilentGroup.Fluorine.ASObject
    Sub New()
    End Sub
    Sub New(value As com.TheSilentGroup.Fluorine.ASObject)
        status = value
    End Sub
End Class
