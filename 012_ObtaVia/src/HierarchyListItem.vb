''' <summary>
''' Records an item's type and whether it existed when looked up.
''' </summary>
Public Class HierarchyListItem

    Public type As String
    Public exists As Boolean

    Public Sub New(ByVal type As String, ByVal exists As Boolean)
        Me.type = type
        Me.exists = exists
    End Sub


End Class
