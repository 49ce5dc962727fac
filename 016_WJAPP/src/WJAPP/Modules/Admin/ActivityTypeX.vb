' Serves remote requests for activity-type setup: it reads one type, loads the company's list with
' its setup package, and saves batches of added, edited or removed lines. Each public handler
' calls initRequest first and returns the response unchanged if that fails, then checks the
' adminsetup_CM right before any database call. Saving hands the client's lines to updateDM, which
' calls back into the two private line methods. The IValidation pair checks imported rows.
Imports System.Web
Imports com
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager

Namespace WJAPP.Modules.Admin
Public Class ActivityTypeX
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

	Public Function getData(request As TheSilentGroup.Fluorine.ASObject) As TheSilentGroup.Fluorine.ASObject
		If Not Me.initRequest(request) Then
			Return Me.response
		End If

		If Not Me.checkAccess(,,"adminsetup_CM") Then
			Return Me.setResponseAccessDenied()
		End If

		' Parameters are cleared before every procedure call in this class, so nothing left from
		' an earlier call on Me.d is sent along.
		Me.d.RemoveParameters(False)
		Me.d.AddParameter("@ActivityTypeKey", Me.u.OverrideBlank(Me.parms("activityTypeKey"), 0, ""))
		Dim table As DataTable = Me.d.ExecuteDataTable("sptActivityTypeGet")
		Me.addTable(table, "table")
		Return Me.setResponse()
	End Function

	Public Function loadActivityTypes(request As TheSilentGroup.Fluorine.ASObject) As TheSilentGroup.Fluorine.ASObject
		If Not Me.initRequest(request) Then
			Return Me.response
		End If

		If Not Me.checkAccess(,,"adminsetup_CM") Then
			Return Me.setResponseAccessDenied()
		End If

		' The setup package is added to Me.data before the list query, so one response carries
		' both the activityTypeSetup settings and the list.
		Me.packageSetup(Me.data,,"adminsetup_CM",,"activityTypeSetup")

		Me.d.RemoveParameters(False)
		Me.d.AddParameter("@List", "tActivityType")
		Me.d.AddParameter("@CheckTime", DBNull.Value)
		Me.d.AddParameter("@CompanyKey", Me.companyKey)
		Me.d.AddParameter("@UserKey", Me.userKey)

		Dim table As DataTable = Me.d.ExecuteDataTable("spInitLoad")
		Me.addTable(table, "list")

		Return Me.setResponse()
	End Function

	Public Function updateActivityTypes(request As TheSilentGroup.Fluorine.ASObject) As TheSilentGroup.Fluorine.ASObject
		If Not Me.initRequest(request) Then
			Return Me.response
		End If

		If Not Me.hasRight("adminsetup_CM") Then
			Return Me.setResponseAccessDenied()
		End If

		' One method is passed as both update delegates, so new and existing lines go through the
		' same procedure; whatever updateDM returns is sent to the client as keyMap.
		Me.response("keyMap") = Me.updateDM(Me.parms("lines"),"lines","ActivityTypeKey",
		New UpdateMethodCall(AddressOf Me.updateActivityTypeLine),
		New UpdateMethodCall(AddressOf Me.updateActivityTypeLine),
		New DeleteMethodCall(AddressOf Me.deleteActivityTypeLine))

		Return Me.setResponse()
	End Function


	''' <summary>
	''' Saves one line and yields its key from ReturnValue. A negative ReturnValue is reported
	''' against the line's ActivityTypeKey under adminActivityType instead. An exception becomes a
	''' row error and returns -1.
	''' </summary>
	Private Function updateActivityTypeLine(item As TheSilentGroup.Fluorine.ASObject) As Long
		Try
			' Update header
			Me.d.RemoveParameters(False)
			Me.d.AddParameter("@ActivityTypeKey", Me.u.OverrideBlank(item("ActivityTypeKey"), 0, ""))
			Me.d.AddParameter("@CompanyKey", Me.companyKey)
			Me.d.AddParameter("@TypeName", Me.u.DBValue(item("TypeName")))
			Me.d.AddParameter("@Active", Me.u.OverrideBlank(item("Active"), 0, ""))
			Me.d.AddParameter("@AutoRollDate", Me.u.OverrideBlank(item("AutoRollDate"), 0, ""))
			Me.d.AddParameter("@TypeColor", Me.u.DBValue(item("TypeColor")))
			Me.d.AddParameter("@Description", Me.u.DBValue(item("Description")))
			Me.d.ExecNonQuery("sptActivityTypeUpdate")
			If Me.d.ReturnValue < 0 Then 
				Me.appendError(Me.d.ReturnValue.ToString,"row",item("ActivityTypeKey"),"adminActivityType")
				Return False
			End If
			' A non-negative ReturnValue, e.g. 12, is taken as the saved key and written to both
			' Me.data and the response.
			Dim activityTypeKey As Long = Me.d.ReturnValue
			Me.data("ActivityTypeKey") = activityTypeKey
			Me.response("activityTypeKey") = activityTypeKey
			Return activityTypeKey
			
		Catch ex As Exception
			Me.appendError(ex.Message,"row")
			Return -1
		End Try
	End Function

	''' <summary>
	''' A negative ReturnValue, e.g. -3, is appended as "-3" against the item's key and gives False;
	''' any other value gives True.
	''' </summary>
	Private Function deleteActivityTypeLine(item As TheSilentGroup.Fluorine.ASObject) As Object
		Me.d.RemoveParameters(False)
		Me.d.AddParameter("@ActivityTypeKey",item("ActivityTypeKey"))
		Me.d.ExecNonQuery("sptActivityTypeDelete")
		If Me.d.ReturnValue < 0 Then 
			Me.appendError(Me.d.ReturnValue.ToString,"row",item("ActivityTypeKey"),"adminActivityType")
			Return False
		End If
		Return True
	End Function
	''' <summary>
	''' Gives True only when no row errors exist once the length and boolean checks have run.
	''' </summary>
	Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
		With validation
			.validLength("TypeName",500)
			.validBoolean("Active",False)
			.validBoolean("AutoRollDate",False)

		End With
		Return Not validation.rowErrorsExist
	End Function


	''' <summary>
	''' TypeName is the only required field here.
	''' </summary>
	Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
		With validation
			.required("TypeName")

		End With
		Return Not validation.rowErrorsExist
	End Function

End Class

End Namespace
