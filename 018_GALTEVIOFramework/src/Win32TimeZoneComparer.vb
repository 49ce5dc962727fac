''' <summary>
''' Orders zones as Windows lists them: by standard offset from UTC, then by display name.
''' </summary>
Public Class Win32TimeZoneComparer
    Implements IComparer

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim a As Win32TimeZone = TryCast(x, Win32TimeZone)
        Dim b As Win32TimeZone = TryCast(y, Win32TimeZone)
        If a Is Nothing OrElse b Is Nothing Then Return If(a Is Nothing, If(b Is Nothing, 0, -1), 1)
        Dim result As Integer = a.StandardOffset.CompareTo(b.StandardOffset)
        If result <> 0 Then Return result
        Return String.Compare(a.DisplayName, b.DisplayName, StringComparison.Ordinal)
    End Function
End Class
