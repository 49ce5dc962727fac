' Handles remote requests for meeting-type setup, stored as calendar types: it fetches one type,
' loads the company's list, saves edited lines, moves one type to a new display order, and
' validates imported rows. Each public handler runs initRequest first and returns its response
' untouched on failure, then checks access or the adminsetup_CM right. Saving goes through
' updateDM. It calls updateMeetingTypeLine for new and existing lines and deleteMeetingTypeLine
' for removed ones, and its result is sent back as keyMap.
Imports com
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager

Namespace WJAPP.Modules.Admin
Public Class CMX
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

	Public Function getData(request As TheSilentGroup.Fluorine.ASObject) As TheSilentGroup.Fluorine.ASObject
		If Not Me.initRequest(request) Then
			Return Me.response
		End If

		' The table name and the requested key are passed to checkAccess together with the right,
		' unlike the list handler, which passes only the right.
		If Not Me.checkAccess("tCalendarType",Me.parms("calendarTypeKey"),"adminsetup_CM") Then
			Return Me.setResponseAccessDenied()
		End If
		Me.d.RemoveParameters(False)
		Me.d.AddParameter("@CalendarTypeKey", Me.u.OverrideBlank(Me.parms("calendarTypeKey"), 0, ""))
		Dim table As DataTable = Me.d.ExecuteDataTable("sptCalendarTypeGet")
		Me.addTable(table, "table")

		Return Me.setResponse()
	End Function

	Public Function loadmeetingTypes(request As TheSilentGroup.Fluorine.ASObject) As TheSilentGroup.Fluorine.ASObject
		If Not Me.initRequest(request) Then
			Return Me.response
		End If

		If Not Me.checkAccess(,,"adminsetup_CM") Then
			Return Me.setResponseAccessDenied()
		End If

		' The setup package covers both adminsetup_CM and adminsetup_meetingrequest. It is built
		' only while the loaded flag is not set, so a later load returns just the list.
		If Not Me.loaded("loaded") Then
			Me.packageSetup(Me.data,,"adminsetup_CM,adminsetup_meetingrequest",,"meetingTypeSetup")
		End If

		Me.d.RemoveParameters(False)
		Me.d.AddParameter("@CompanyKey", Me.companyKey)
		Me.d.AddParameter("@InitFieldSetKeys", 1)
		Dim table As DataTable = Me.d.ExecuteDataTable("sptCalendarTypeGetList")
		Me.addTable(table,"list")

		Return Me.setResponse()
	End Function

	Private Function deleteMeetingTypeLine(item As TheSilentGroup.Fluorine.ASObject) As Object
		Me.d.RemoveParameters(False)
		Me.d.AddParameter("@CalendarTypeKey",item("CalendarTypeKey"))
		Me.d.ExecNonQuery("sptCalendarTypeDelete")
		If Me.d.ReturnValue < 0 Then 
			' The reported code is one below ReturnValue: a return of -2 is appended as "-3".
			Me.appendError((Me.d.ReturnValue-1).ToString,"row",item("CalendarTypeKey"),"adminMeetingType")
			Return False
		End If
		Return True
	End Function

	Public Function updateMeetingTypes(request As TheSilentGroup.Fluorine.ASObject) As TheSilentGroup.Fluorine.ASObject
		If Not Me.initRequest(request) Then
			Return Me.response
		End If

		If Not Me.hasRight("adminsetup_CM") Then
			Return Me.setResponseAccessDenied()
		End If

		' The same method serves both update delegates, so inserts and edits share
		' sptCalendarTypeUpdate.
		Me.response("keyMap") = Me.updateDM(Me.parms("lines"),"lines","CalendarTypeKey",
		New UpdateMethodCall(AddressOf Me.updateMeetingTypeLine),
		New UpdateMethodCall(AddressOf Me.updateMeetingTypeLine),
		New DeleteMethodCall(AddressOf Me.deleteMeetingTypeLine))

		Return Me.setResponse()
	End Function

	Private Function updateMeetingTypeLine(item As TheSilentGroup.Fluorine.ASObject) As Long
		Try
			Me.d.RemoveParameters(False)
			Me.d.AddParameter("@CalendarTypeKey", Me.u.OverrideBlank(item("CalendarTypeKey"), 0, ""))
			Me.d.AddParameter("@CompanyKey", Me.companyKey)
			Me.d.AddParameter("@TypeName", Me.u.DBValue(item("TypeName")))
			Me.d.AddParameter("@TypeColor", Me.u.DBValue(item("TypeColor")))
			Me.d.AddParameter("@DisplayOrder", Me.u.OverrideBlank(item("DisplayOrder"), 0, ""))
			Me.d.AddParameter("@UseApproval", Me.u.OverrideBlank(item("UseApproval"), 0, ""))
			Me.d.ExecNonQuery("sptCalendarTypeUpdate")
			' ReturnValue becomes the key, e.g. 8, which is stored in Me.data and the response and
			' returned to updateDM. An exception instead reports a row error and returns -1.
			Dim calendarTypeKey As Long = Me.d.ReturnValue
			Me.data("CalendarTypeKey") = calendarTypeKey
			Me.response("CalendarTypeKey") = calendarTypeKey
			Return calendarTypeKey
		Catch ex As Exception
			Me.appendError(ex.Message,"row")
			Return -1
		End Try
	End Function

	Public Function updateMeetingTypeDisplayOrder(request As TheSilentGroup.Fluorine.ASObject) As TheSilentGroup.Fluorine.ASObject
		If Not Me.initRequest(request) Then
			Return Me.response
		End If

		If Not Me.hasRight("adminsetup_CM") Then
			Return Me.setResponseAccessDenied()
		End If

		Me.d.RemoveParameters(False)
		Me.d.AddParameter("@CompanyKey", Me.companyKey)
		' dragKey names the type being moved and displayOrder its target position. The procedure's
		' result table is sent back as list, in place of the whole ordering.
		Me.d.AddParameter("@InsertedCalendarTypeKey", Me.parms("dragKey"))
		Me.d.AddParameter("@InsertedDisplayOrder", Me.parms("displayOrder"))
		Dim table As DataTable = Me.d.ExecuteDataTable("sptCalendarTypeDisplayOrderUpdate")
		Me.addTable(table, "list")

		Return Me.setResponse()
	End Function

	''' <summary>
	''' Active gets True as the second argument to validBoolean, while TypeName and TypeColor are
	''' limited to 200 and 50. The result is True only when no row errors exist.
	''' </summary>
	Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
		With validation
			.validBoolean("Active",True)
			.validLength("TypeName",200)
			.validLength("TypeColor",50)
		End With
		Return Not validation.rowErrorsExist
	End Function


	''' <summary>
	''' TypeName is the only required field; the result follows rowErrorsExist as in prepImport.
	''' </summary>
	Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
		With validation
			.required("TypeName")

		End With
		Return Not validation.rowErrorsExist
	End Function

End Class

End Namespace
