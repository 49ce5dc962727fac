' Records which new key replaced each old key for a named table. Lookups scan the entries in the
' order they were added, return the first match, and return 0 when nothing matches.
Option Explicit On


Public Class KeyMap


    Private tables As ArrayList

    Public Sub New()
        tables = New ArrayList
    End Sub
    ''' <summary>
    ''' The array's elements must be TableItem objects, because findKey casts every entry to that
    ''' type.
    ''' </summary>
    Public Sub New(ByVal arr As Array)
        tables = New ArrayList(arr)
    End Sub
    Public Class TableItem
        Public TableName As String
        Public OldKey As Long
        Public NewKey As Long
        Sub New(ByVal tableName As String, ByVal oldKey As Long, ByVal newKey As Long)
            Me.TableName = tableName
            Me.OldKey = oldKey
            Me.NewKey = newKey
        End Sub
    End Class

    Public Sub addKey(ByVal tableName As String, ByVal oldKey As Long, ByVal newKey As Long)
        tables.Add(New TableItem(tableName, oldKey, newKey))
    End Sub

    Public Function getList() As Array
        Return tables.ToArray
    End Function

    ''' <summary>
    ''' Matches on the old key alone across all tables. After ("A",5,10) and ("B",5,20) are added,
    ''' findKey(5) returns 10 while findKey(5,"B") returns 20.
    ''' </summary>
    Public Function findKey(ByVal oldKey As Long) As Long
        Dim tableArr As Array = getList()
        Dim t As TableItem
        For i As Long = 0 To tableArr.Length - 1
            t = CType(tableArr(i), TableItem)
            If t.OldKey = oldKey Then
                Return t.NewKey
            End If
        Next
        ' A return of 0 means not found, so a mapping whose new key is 0 looks the same as a miss.
        Return 0
    End Function

    Public Function findKey(ByVal oldKey As Long, ByVal tableName As String) As Long
        Dim tableArr As Array = getList()
        Dim t As TableItem
        For i As Long = 0 To tableArr.Length - 1
            t = CType(tableArr(i), TableItem)
            If t.OldKey = oldKey And t.TableName = tableName Then
                Return t.NewKey
            End If
        Next
        Return 0
    End Function

End Class
