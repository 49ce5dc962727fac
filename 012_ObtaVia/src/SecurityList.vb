Imports com.TheSilentGroup.Fluorine
Public Class SecurityList

    Private pathList As New ArrayList

    Public Sub New(ByVal arr As Array)
        For Each item As ASObject In arr
            pathList.Add(New SecurityItem(item))
        Next
    End Sub

    Public ReadOnly Property list() As Array
        Get
            Return pathList.ToArray()
        End Get
    End Property

    Public Function getFolderExcludedList(Optional ByVal startingPath As String = "") As Array
        'pathList should hold a sorted list of all security objects from shortest path to longest.

        Dim al As New ArrayList
        Dim hide As Boolean = (startingPath = "")
        startingPath = startingPath.ToUpper

        For Each item As SecurityItem In pathList
            'For finding paths that start with the startingPath, but do not have view folder rights set
            If Not hide And startingPath.Length <= item.path.Length Then
                If item.path.ToUpper.Substring(0, startingPath.Length) = startingPath Then
                    hide = True
                End If
            End If

            If hide Then
                'Turn off the hide after this because the next leaf directory may have full view rights.
                If startingPath.Length <= item.path.Length Then
                    If item.path.ToUpper.Substring(0, startingPath.Length) <> startingPath Then
                        hide = False
                    End If
                End If

                'Hide this item
                If hide And Not item.viewFolder Then
                    al.Add(item)
                End If
            End If
        Next

        Return al.ToArray
    End Function

End Class
