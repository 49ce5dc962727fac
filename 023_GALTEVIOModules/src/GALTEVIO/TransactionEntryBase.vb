' Serves as the abstract base for remote-object handlers, where each subclass supplies getData,
' updateData and deleteData over ASObject requests. Saving goes through updateDM, which passes the
' table, key field and insert, update and delete callbacks to DataManager.update and returns its
' Array. findKey looks up a replacement key in an array of old/new key pairs.
Imports GALTEVIO.Modules
Imports System.Data.OleDb
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.CommonFunctions
Imports GALTEVIO.Framework.WJFormulaProcessing

Namespace Global.GALTEVIO
Public MustInherit Class TransactionEntryBase
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Abstract Methods and Fields and Methods"

    Public MustOverride Function getData(ByVal request As ASObject) As ASObject
    Public MustOverride Function updateData(ByVal request As ASObject) As ASObject
    Public MustOverride Function deleteData(ByVal request As ASObject) As ASObject

#End Region

#Region " Protected Methods and Fields"

    Protected Sub New()
        'Called from derived classes	

    End Sub

    ''' <summary>
    ''' Wraps the raw ASObject in a new DataManager and defers to the overload below, so both entry
    ''' points save the same way.
    ''' </summary>
    Public Function updateDM(ByVal dm As ASObject, ByVal tableName As String, ByVal primaryKeyField As String, ByRef insertFunction As DataManager.UpdateMethodCall, _
   ByVal updateFunction As DataManager.UpdateMethodCall, ByVal deleteFunction As DataManager.DeleteMethodCall, Optional ByVal sortInserted As Boolean = False) As Array
        Return updateDM(New DataManager(dm), tableName, primaryKeyField, insertFunction, updateFunction, deleteFunction, sortInserted)
    End Function

    Public Function updateDM(ByVal dm As DataManager, ByVal tableName As String, ByVal primaryKeyField As String, ByRef insertFunction As DataManager.UpdateMethodCall, _
    ByVal updateFunction As DataManager.UpdateMethodCall, ByVal deleteFunction As DataManager.DeleteMethodCall, Optional ByVal sortInserted As Boolean = False) As Array
        Return dm.update(tableName, primaryKeyField, insertFunction, updateFunction, deleteFunction, sortInserted)
    End Function

    ''' <summary>
    ''' Returns the NewKey of the first element whose OldKey matches and whose NewKey is positive,
    ''' or 0 when none does or the array is empty. Elements are read late-bound, so each one must
    ''' expose OldKey and NewKey. For pairs (-1, 0) and (-1, 57), findKey(arr, -1) skips the first
    ''' pair and returns 57.
    ''' </summary>
    Protected Function findKey(ByVal keyMapArray As Array, ByVal oldKey As Long) As Long
        Dim foundKey As Long = 0
        For Each keyMap As Object In keyMapArray
            If keyMap.OldKey = oldKey AndAlso keyMap.NewKey > 0 Then foundKey = keyMap.NewKey
            If foundKey > 0 Then Exit For
        Next
        Return foundKey
    End Function

#End Region

End Class
End Namespace
