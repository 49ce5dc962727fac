Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework
Public Class LookupUtils

	''' <summary>
	''' Returns a plain Array so either packageLookupList overload can take prompt entries supplied
	''' as JSON.
	''' </summary>
	Public Shared Function deserializeArray(ByVal json As String) As Array
		Dim s As New GALTEVIO.Framework.Converters.WJsonSerializer
		Return s.DeserializeArray(json)
	End Function
	'Function overload for deserializing a List(Of ASObject) in the page into the fields object structure
	Public Shared Function packageLookupList(ByVal arr As Array, ByVal labelField As String, ByVal keyField As String, Optional ByVal idField As String = "", Optional ByVal additionalFields As String = "", Optional ByVal activeField As String = "", Optional ByVal promptEmpty As Boolean = False, Optional ByVal promptAll As Boolean = False, Optional ByVal promptAllValue As Long = 0, Optional ByVal promptAllText As String = "All", Optional ByVal promptArrayJSON As String = "") As Array
		' Output order is fixed: the prompt entries from setComboDefaults, then the entries from
		' promptArrayJSON, then the data rows.
		Dim a As New ArrayList
		Dim itm As ASObject
		Dim atf() As String = additionalFields.Split("|")
		' True when no activeField is given, in which case every row is kept; otherwise a row is
		' kept only when its active column equals 1 and a null counts as 0.
		Dim hasActiveField As Boolean = activeField.Length = 0
		Dim isActive As Boolean
		Dim u As New GALTEVIO.Framework.Utilities
		Dim maxLkup As Long	'get the MaxLookups value
		' Caps how many rows are read, not how many items are returned: inactive rows count toward
		' it, and the prompt entries do not.
		maxLkup = u.OverrideBlank(u.GetAppSetting("MaxLookups"), 500, "")	'get the MaxLookups value or use 500
		Dim lkupCnt As Long = 0

		setComboDefaults(a, promptEmpty, promptAll, promptAllValue, promptAllText)
		'unserialize any promptArrayJSON into the a
		If promptArrayJSON.Length > 0 Then
			' The nested call passes no activeField, so every JSON entry is kept. It also passes
			' no promptArrayJSON, so it does not recurse again. The MaxLookups cap applies to
			' these entries too.
			a.AddRange(packageLookupList(deserializeArray(promptArrayJSON), labelField, keyField, idField, additionalFields))
		End If
		For Each r As ASObject In arr	'each data row returned
			If hasActiveField Then
				isActive = True
			Else	'has an active field - set the value
				isActive = u.OverrideNull(r(activeField), 0) = 1
			End If
			' The check runs before the increment. With the default of 500, rows stop being read
			' once 500 have been counted.
			If lkupCnt >= maxLkup Then Exit For
			lkupCnt += 1
			If isActive Then	'is active
				itm = New ASObject
				itm("k") = r(keyField) 'set the keyfield
				itm("l") = r(labelField) 'set the labelfield
				If idField.Length > 0 Then itm("i") = r(idField)	'set the id field if it exists
				' Without this guard, "".Split("|") would give one empty field name.
				If additionalFields.Length > 0 Then	'set additional fields if there are any
					For Each fld As String In atf
						itm(fld) = r(fld)
					Next
				End If
				a.Add(itm)
			End If
		Next
		Return a.ToArray
	End Function

	'overload with a multi column data source
	Public Shared Function packageLookupList(ByVal tbl As DataTable, ByVal labelField As String, ByVal keyField As String, Optional ByVal idField As String = "", Optional ByVal additionalFields As String = "", Optional ByVal activeField As String = "", Optional ByVal promptEmpty As Boolean = False, Optional ByVal promptAll As Boolean = False, Optional ByVal promptAllValue As Long = 0, Optional ByVal promptAllText As String = "All", Optional ByVal promptArrayJSON As String = "", Optional ByVal altLabel As String = "", Optional ByVal promptBlank As Boolean = False, Optional ByVal promptBlankValue As Long = 0, Optional ByVal promptBlankText As String = "Is Blank") As Array
		Dim a As New ArrayList
		Dim itm As ASObject
		Dim atf() As String = additionalFields.Split("|")
		Dim hasActiveField As Boolean = activeField.Length = 0
		Dim isActive As Boolean
		Dim u As New GALTEVIO.Framework.Utilities

		setComboDefaults(a, promptEmpty, promptAll, promptAllValue, promptAllText, promptBlank, promptBlankValue, promptBlankText)
		'unserialize any promptArrayJSON into the a
		If promptArrayJSON.Length > 0 Then
			a.AddRange(packageLookupList(deserializeArray(promptArrayJSON), labelField, keyField, idField, additionalFields))
		End If
		For Each r As DataRow In tbl.Rows	'each data row returned
			If hasActiveField Then
				isActive = True
			Else	'has an active field - set the value
				isActive = u.OverrideNull(r(activeField), 0) = 1
			End If
			If isActive Then	'is active
				itm = New ASObject
				itm("k") = r(keyField) 'set the keyfield
				' altLabel names a column to show first. A row whose altLabel value is blank or
				' null falls back to labelField.
				If altLabel = "" Then
					itm("l") = r(labelField) 'set the labelfield
				Else
					If u.OverrideBlank(r(altLabel), "").Length > 0 Then
						itm("l") = r(altLabel) 'set the labelfield
					Else 'use the original
						itm("l") = r(labelField) 'set the labelfield
					End If
				End If
				If idField.Length > 0 Then itm("i") = r(idField)	'set the id field if it exists
				If additionalFields.Length > 0 Then	'set additional fields if there are any
					For Each fld As String In atf
						' Skips empty segments, so "A||B" or a trailing "|" adds only A and B.
						If fld.Length > 0 Then
							itm(fld) = r(fld)
						End If
					Next
				End If
				a.Add(itm)
			End If
		Next
		Return a.ToArray
	End Function
	''' <summary>
	''' Entries are added in the order (None), All, Blank. The (None) key is an empty string, while
	''' All and Blank use the Long values passed in.
	''' </summary>
	Public Shared Sub setComboDefaults(ByRef itemList As ArrayList, ByVal promptEmpty As Boolean, ByVal promptAll As Boolean, ByVal promptAllValue As Long, ByVal promptAllText As String, Optional ByVal promptBlank As Boolean = False, Optional ByVal promptBlankValue As Long = 0, Optional ByVal promptBlankText As String = "")
		Dim a As New ASObject
		If promptEmpty Then
			a = New ASObject
			a("k") = ""
			a("l") = "(None)"
			itemList.Add(a)
		End If
		If promptAll Then
			a = New ASObject
			a("k") = promptAllValue
			a("l") = promptAllText
			itemList.Add(a)
		End If
		If promptBlank Then
			a = New ASObject
			a("k") = promptBlankValue
			a("l") = promptBlankText
			itemList.Add(a)
		End If
	End Sub
	'standard script to create a datatable with all initial load info
	Public Shared Function initLoadTable(ByVal list As String, ByVal userKey As Long, ByVal companyKey As Long, Optional d As GALTEVIO.Framework.DAL = Nothing) As DataTable

		If d Is Nothing Then	'create the DAL object if an instance from fields isn't passed in
			d = New GALTEVIO.Framework.DAL
		End If
		' Clears parameters left on a DAL that the caller passes in, so only these four reach
		' spInitLoad.
		d.RemoveParameters()
		d.AddParameter("@List", list)
		d.AddParameter("@CheckTime", DBNull.Value)
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@UserKey", userKey)
		Return d.ExecuteDataTable("spInitLoad")

	End Function
	'standard script to get a comma-separated string of folders a user can view from the CMFoldersTree recordset
	Public Shared Function getFolders(ByVal list As String, ByVal companyKey As Long, ByVal userKey As Long, ByVal rights As GALTEVIO.Framework.Rights, Optional d As GALTEVIO.Framework.DAL = Nothing) As String
		If d Is Nothing Then d = New GALTEVIO.Framework.DAL
		Dim u As New GALTEVIO.Framework.Utilities
		Dim fo As String = ""
		Dim vw As DataView
		vw = LookupUtils.initLoadTable(list, userKey, companyKey, d).DefaultView
		If Not vw Is Nothing Then
			vw.RowFilter = "CanView=1"
			For Each rv As DataRowView In vw
				If fo.Length = 0 Then
					fo &= u.OverrideNull(rv("CMFolderKey"), 0)
				Else
					fo &= "," & u.OverrideNull(rv("CMFolderKey"), 0)
				End If
			Next
		End If
		Return fo
	End Function
End Class

End Namespace
