' Base for grid editors that save a batch of client edits in one call: updateAll validates the
' request, then updateAllInternal applies the inserted, updated and deleted items from the dmParm
' object in that order and returns new keys under keyMap.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Public MustInherit Class GridEntryBase
	Inherits StandardEditBase

	Protected dmParm As String = "data"
	Protected tableName As String = ""

	Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
		Return Nothing
	End Function

	Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As Array) As DataSet
		Return Nothing
	End Function

	Public Overridable Function updateAll(ByVal request As ASObject) As ASObject
		If Me.initRequest(request, True, False)
			updateAllInternal()
			Return Me.setResponse()
		End if
		Return response
	End Function

	Protected Overridable Sub updateAllInternal()
		Dim parms As ASObject = CType(Me.parms(dmParm), ASObject)
		Dim rowKey As Long
		Dim i As Long
		Dim keyMapList As New KeyMap

		If Not parms Is Nothing
			Dim a = CType(parms("insertedItems"), Array)
			For i = 0 To a.Length - 1
				rowKey = updateData(CType(a(i), ASObject))
				If rowKey > 0
					' Only inserts that return a positive key are mapped, pairing the row's
					' client-side primary key value under tableName with the stored key.
					keyMapList.addKey(tableName, u.OverrideBlank(a(i)(primaryKeyField), 0, ""), rowKey)
				End If
			Next

			a = CType(parms("updatedItems"), Array)
			For i = 0 To a.Length - 1
				updateData(CType(a(i), ASObject))
			Next

			a = CType(parms("deletedItems"), Array)
			For i = 0 To a.Length - 1
				deleteData(CLng(u.OverrideBlank(a(i)(primaryKeyField))))
			Next
		End If

		response("keyMap") = keyMapList.getList
	End Sub
End Class
