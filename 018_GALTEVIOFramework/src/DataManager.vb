' Holds one batch of client changes as three arrays of ASObject records (inserted, updated and
' deleted) and applies them through delegates supplied by the caller. The arrays come from an
' incoming ASObject, from a flat list sorted by an action flag and key, or start empty, and
' toASObject packs them back under the same three keys. update runs updates, then inserts, then
' deletes, and gathers each new insert id in a KeyMap. setParentKey lets child records that still
' carry a parent's old key take that parent's new id.
Imports com.TheSilentGroup.Fluorine
Public Class DataManager

    ''' <summary>
    ''' For inserts the returned Long is read as the new record id; update ignores what
    ''' updateFunction returns.
    ''' </summary>
    Public Delegate Function UpdateMethodCall(ByVal item As ASObject) As Long
    Public Delegate Sub DeleteMethodCall(ByVal item As ASObject)

    Public insertedItems As Array
    Public updatedItems As Array
    Public deletedItems As Array
    Dim u As New Utilities

    Public Sub New()
        Dim a As New ArrayList
        insertedItems = a.ToArray
        updatedItems = a.ToArray
        deletedItems = a.ToArray
    End Sub
    ''' <summary>
    ''' A Nothing argument gives three empty arrays. Otherwise the arrays are taken from dm
    ''' unchecked, and update and setParentKey skip any array that is Nothing.
    ''' </summary>
    Public Sub New(ByVal dm As ASObject)
        If dm Is Nothing Then
            Dim a As New ArrayList
            insertedItems = a.ToArray
            updatedItems = a.ToArray
            deletedItems = a.ToArray
        Else
            insertedItems = dm.Item("insertedItems")
            updatedItems = dm.Item("updatedItems")
            deletedItems = dm.Item("deletedItems")
        End If
    End Sub

    Public Function toASObject() As ASObject
        Dim a As New ASObject
        a.Item("insertedItems") = insertedItems
        a.Item("updatedItems") = updatedItems
        a.Item("deletedItems") = deletedItems
        Return a
    End Function
    Public Function update(ByVal tableName As String, ByVal primaryKeyField As String, ByRef insertFunction As UpdateMethodCall, ByVal updateFunction As UpdateMethodCall, ByVal deleteFunction As DeleteMethodCall, Optional ByVal sortInserted As Boolean = False) As Array
        Dim keyMap As New KeyMap
        If Me.updatedItems IsNot Nothing Then
            'process updates first since inserts might have been to update instead
            Dim a As Array = Me.updatedItems
            For i As Long = 0 To (a.Length - 1)
                updateFunction(a(i))
            Next
        End If
        If Me.insertedItems IsNot Nothing Then
            'process inserts next
            Dim a As Array = Me.insertedItems
            ' sortArray compares each pair i<j and swaps when the earlier value of the field is
            ' smaller.
            If sortInserted Then sortArray(a, primaryKeyField)
            Dim newId As Long
            For i As Integer = 0 To a.Length - 1
                newId = insertFunction(a(i))
                ' A mapping is recorded only when the insert returned an id above zero and both
                ' names are non-empty. It links the item's own key value, passed through
                ' u.OverrideBlank, to the new id.
                If (newId > 0 And tableName.Length > 0 And primaryKeyField.Length > 0) Then
                    keyMap.addKey(tableName, u.OverrideBlank(a(i)(primaryKeyField), 0L, ""), newId)
                End If
            Next
        End If
        If Me.deletedItems IsNot Nothing Then
            'process deletes next
            Dim a As Array = Me.deletedItems
            For i As Integer = 0 To a.Length - 1
                deleteFunction(a(i))
            Next
        End If
        ' The KeyMap is local, so only the ids from this call are returned.
        Return keyMap.getList
    End Function

    Public Sub loadFromListOfObject(ByVal items As List(Of ASObject), ByVal keyField As String)
        Dim deleted As New ArrayList
        Dim inserted As New ArrayList
        Dim updated As New ArrayList
        For Each a As ASObject In items
            ' An "delete" action wins whatever the key is. Other records go by their key: for
            ' example 12 goes to updates, while 0 or -3 goes to inserts.
            If a.Item("Action") = "delete" Then
                deleted.Add(a)
            Else
                If a.Item(keyField) > 0 Then 'has primary key so update
                    updated.Add(a)
                Else 'no primary key so insert
                    inserted.Add(a)
                End If
            End If
        Next
        ' These assignments replace all three arrays, discarding any earlier contents.
        deletedItems = deleted.ToArray
        insertedItems = inserted.ToArray
        updatedItems = updated.ToArray
    End Sub

    Private Sub sortArray(ByVal arr As Array, ByVal field As String)
        For i As Long = 0 To arr.Length - 2
            For j As Long = i + 1 To arr.Length - 1
                If arr(i)(field) < arr(j)(field) Then
                    Swap(arr(i), arr(j))
                End If
            Next
        Next
    End Sub
    Private Sub Swap(ByRef a As Object, ByRef b As Object)
        Dim c As Object
        c = a
        a = b
        b = c
    End Sub

    ''' <summary>
    ''' Example: with oldKeyValue -1 and newKeyValue 57, any record in the three arrays whose
    ''' parentKeyField is -1 becomes 57. Other records keep their value.
    ''' </summary>
    Public Sub setParentKey(ByVal parentKeyField As String, ByVal oldKeyValue As Long, ByVal newKeyValue As Long)
        If Me.insertedItems IsNot Nothing Then setParentKeyForArray(Me.insertedItems, parentKeyField, oldKeyValue, newKeyValue)
        If Me.updatedItems IsNot Nothing Then setParentKeyForArray(Me.updatedItems, parentKeyField, oldKeyValue, newKeyValue)
        If Me.deletedItems IsNot Nothing Then setParentKeyForArray(Me.deletedItems, parentKeyField, oldKeyValue, newKeyValue)
    End Sub
    Private Sub setParentKeyForArray(ByVal items As Array, ByVal parentKeyField As String, ByVal oldKeyValue As Long, ByVal newKeyValue As Long)
        For i As Long = 0 To items.Length - 1
            Dim item As ASObject = items(i)
            ' Nothing entries are skipped rather than read.
            If item IsNot Nothing Then
                If u.OverrideBlank(item(parentKeyField), 0L, "") = oldKeyValue Then
                    item(parentKeyField) = newKeyValue
                End If
            End If
        Next
    End Sub

End Class
