' Parses an underscore-separated attachment name into its entity, entity key and added date,
' leaving every field at its default when the path is empty or has fewer than five parts.
Imports GALTEVIO.Utilities

Public Class AttachmentProperties
    Public entity As String
    Public entityKey As Long
    Public dateAdded As DateTime
    Public size As Long
    Private u As New Utilities

    Public Sub New(Optional ByVal path As String = "")
        If path.Length = 0 Then Exit Sub

        Dim a As String() = path.Split("_")
        If a.Length >= 5 Then
            entity = u.OverrideBlank(a(0))
            entityKey = u.OverrideBlank(a(1), 0, "")
            Try
                ' Parts 2, 3 and 4 are read as year, month and day; an impossible date falls back
                ' to today.
                dateAdded = New DateTime(u.OverrideBlank(a(2), 0, ""), u.OverrideBlank(a(3), 0, ""), u.OverrideBlank(a(4), 0, ""))
            Catch ex As Exception
                dateAdded = Today
            End Try
        End If
    End Sub

End Class
