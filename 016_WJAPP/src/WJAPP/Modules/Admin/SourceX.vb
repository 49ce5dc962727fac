' Server-side handlers for three admin lists (sources, charge codes and departments) that each
' read one record, load the company's list, save a batch of edited lines and validate imported
' rows. Each public request method starts with initRequest and returns the current response at
' once if that fails. It then checks a right before running any stored procedure. Saves hand the
' posted "lines" to updateDM with two update callbacks and one delete callback; in every class
' both update slots point to the same line method. Line methods clear parameters before each call,
' since updateDM may run them once per line within a single request.
Imports System.Data.SqlDbType
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
	''' <summary>
	''' Source records, keyed by SourceKey. All three public request methods in this class gate on
	''' the adminsetup_CM right.
	''' </summary>
	Public Class SourceX
		Inherits RemoteObjectHandler
		Implements IValidation

		Public Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			If Not checkAccess(, , "adminsetup_CM") Then Return setResponseAccessDenied()
			With data
				d.RemoveParameters()
				' The request parameter is read as sourceKey, in lower camel case, while posted
				' lines carry the column name SourceKey.
				d.AddParameter("@SourceKey", u.OverrideBlank(parms("sourceKey"), 0, ""))
				Dim dt As DataTable = d.ExecuteDataTable("sptSourceGet")
				' A single record is returned under "table", and the list loads use "list", so the
				' client must read each result by that name.
				addTable(dt, "table")
				Return setResponse()
			End With
		End Function

		Public Function loadSources(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			If Not checkAccess(, , "adminsetup_CM") Then Return setResponseAccessDenied()
			packageSetup(data, , "adminsetup_CM", , "adminSource")
			With data
				d.RemoveParameters()
				' The list is limited to the caller's companyKey, and the same key is sent again
				' when each line is saved.
				d.AddParameter("@CompanyKey", companyKey)
				Dim dt As DataTable = d.ExecuteDataTable("sptSourceGetList")
				addTable(dt, "list")
				Return setResponse()
			End With
		End Function

		Public Function updateSources(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			If Not hasRight("adminsetup_CM") Then Return setResponseAccessDenied()

			' The third argument names SourceKey as the key field of each line, and whatever
			' updateDM returns goes back to the client as keyMap.
			response("keyMap") = updateDM(parms("lines"), "lines", "SourceKey", New DataManager.UpdateMethodCall(AddressOf updateSourceLine), New DataManager.UpdateMethodCall(AddressOf updateSourceLine), New DataManager.DeleteMethodCall(AddressOf deleteSourceLine))
			Return setResponse()
		End Function

		''' <summary>
		''' Serves both update slots, so new and existing lines go through the same sptSourceUpdate
		''' call and differ only in the SourceKey sent. The ReturnValue is taken as the saved key.
		''' For example, a return of -3 appends "-3" as a row error tagged with the line's original
		''' SourceKey and returns -3, while a return of 57 stores 57 in data and response and
		''' returns it.
		''' </summary>
		Private Function updateSourceLine(ByVal item As com.TheSilentGroup.Fluorine.ASObject) As Long
			d.RemoveParameters()
			d.AddParameter("@SourceKey", u.OverrideBlank(item("SourceKey"), 0, ""))
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@SourceName", u.DBValue(item("SourceName")))
			d.AddParameter("@Active", u.OverrideBlank(item("Active"), 0, ""))

			d.ExecNonQuery("sptSourceUpdate")
			Dim sourceKey As Long = d.ReturnValue
			If sourceKey < 0 Then
				appendError(sourceKey.ToString, "row", item("SourceKey"), "adminSource")
				Return sourceKey
			End If
			' These two slots are overwritten for every saved line, so after a batch they hold
			' only the last line's key.
			data("SourceKey") = sourceKey
			response("SourceKey") = sourceKey

			Return sourceKey
		End Function

		''' <summary>
		''' The posted SourceKey is sent unchanged. Any negative ReturnValue becomes the error text
		''' itself, so -1 is reported as "-1" for that row.
		''' </summary>
		Private Sub deleteSourceLine(ByVal item As com.TheSilentGroup.Fluorine.ASObject)
			d.RemoveParameters()
			d.AddParameter("@SourceKey", item("SourceKey"))
			d.ExecNonQuery("sptSourceDelete")
			If d.ReturnValue < 0 Then
				appendError(d.ReturnValue.ToString, "row", item("SourceKey"), "adminSource")
			End If
		End Sub

		''' <summary>
		''' Limits SourceName to 200 characters and checks Active as a boolean. The result is the
		''' negation of rowErrorsExist after these checks.
		''' </summary>
		Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
			With validation
				.validLength("SourceName", 200)
				.validBoolean("Active", False)
			End With
			Return Not validation.rowErrorsExist
		End Function
		''' <summary>
		''' SourceName is the only required field, so a row with just a name passes this step.
		''' </summary>
		Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
			With validation
				.required("SourceName")
			End With
			Return Not validation.rowErrorsExist
		End Function
	End Class

	''' <summary>
	''' Charge-code records keyed by CBCodeKey, each pairing a ProjectNumber with a TaskNumber. The
	''' list and save methods gate on the adminsetup_globaloptionslists right.
	''' </summary>
	Public Class ChargeCodeX
		Inherits RemoteObjectHandler
		Implements IValidation

		Public Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			With data
				d.RemoveParameters()
				d.AddParameter("@CBCodeKey", u.OverrideBlank(parms("CBCodeKey"), 0, ""))
				Dim dt As DataTable = d.ExecuteDataTable("sptCBCodeGet")
				addTable(dt, "table")
				Return setResponse()
			End With
		End Function

		Public Function loadCBCodes(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			If Not checkAccess(, , "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
			packageSetup(data, , , "ProjectNumStyle", , )
			With data
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@Active", -1)
				Dim dt As DataTable = d.ExecuteDataTable("sptCBCodeGetList")
				addTable(dt, "list")
				Return setResponse()
			End With
		End Function

		Public Function updateCBCode(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

			' Follows the same batch pattern as SourceX, with updateCBCodeLine filling both update
			' slots and deleteCBCodeLine handling removals.
			response("keyMap") = updateDM(parms("lines"), "lines", "CBCodeKey", New DataManager.UpdateMethodCall(AddressOf updateCBCodeLine), New DataManager.UpdateMethodCall(AddressOf updateCBCodeLine), New DataManager.DeleteMethodCall(AddressOf deleteCBCodeLine))
			Return setResponse()
		End Function

		Private Function insertCBCodeLine(ByVal item As com.TheSilentGroup.Fluorine.ASObject) As Long
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, item("ProjectNumber"))
			d.AddParameter("@TaskNumber", SqlDbType.VarChar, 100, item("TaskNumber"))
			d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(item("Active"), 0, ""))
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptCBCodeInsert")
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					appendError("This record could not be added", "row", item("CBCodeKey"), "adminCBCode")
				End If
			End If
			response("CBCodeKey") = d.ReturnValue
			Return d.ReturnValue
		End Function


		''' <summary>
		''' The key passes through DBValue and then OverrideNull, both with 0 as the extra argument.
		''' Only a ReturnValue of -1 adds a message. Any other value, including another negative
		''' such as -2, is still written to response and returned without a row error.
		''' </summary>
		Private Function updateCBCodeLine(ByVal item As com.TheSilentGroup.Fluorine.ASObject) As Long
			d.RemoveParameters()
			d.AddParameter("@CBCodeKey", u.OverrideNull(u.DBValue(item("CBCodeKey"), 0), 0))
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			' The VarChar length of 100 matches the 100-character limits that prepImport checks
			' for ProjectNumber and TaskNumber.
			d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, item("ProjectNumber"))
			d.AddParameter("@TaskNumber", SqlDbType.VarChar, 100, item("TaskNumber"))
			d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(item("Active"), 0, ""))
			d.ExecNonQuery("sptCBCodeUpdate")
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					appendError("This record could not be updated", "row", item("CBCodeKey"), "adminCBCode")
				End If
			End If
			response("CBCodeKey") = d.ReturnValue
			Return d.ReturnValue
		End Function

		''' <summary>
		''' Maps the procedure's negative codes to messages: -2 reports use on an export file and -1
		''' reports use on a project. Any other negative value falls through the Select and adds no
		''' error.
		''' </summary>
		Public Sub deleteCBCodeLine(ByVal item As com.TheSilentGroup.Fluorine.ASObject)
			d.RemoveParameters()
			d.AddParameter("@CBCodeKey", item("CBCodeKey"))
			d.ExecNonQuery("sptCBCodeDelete")
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -2
						appendError("The code could not be deleted because it has already been used on export file", "row", item("CBCodeKey"), "adminCBCode")
					Case -1
						appendError("The code could not be deleted because it has already been used on a project", "row", item("CBCodeKey"), "adminCBCode")
				End Select
			End If
		End Sub

		''' <summary>
		''' These length checks match the VarChar(100) parameters sent by updateCBCodeLine, so an
		''' imported row that passes here fits those parameters.
		''' </summary>
		Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
			With validation
				.validLength("ProjectNumber", 100)
				.validLength("TaskNumber", 100)
				.validBoolean("Active", True)
			End With
			Return Not validation.rowErrorsExist
		End Function
		''' <summary>
		''' Both parts of the code pair are required, and a row missing either one fails.
		''' </summary>
		Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
			With validation
				.required("ProjectNumber")
				.required("TaskNumber")
			End With
			Return Not validation.rowErrorsExist
		End Function
	End Class

	''' <summary>
	''' Department records keyed by DepartmentKey. They carry a name, an Active flag and a
	''' DepartmentColor, and the list and save methods gate on the adminsetup_globaloptionslists
	''' right.
	''' </summary>
	Public Class DepartmentX
		Inherits RemoteObjectHandler
		Implements IValidation

		Public Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			With data
				d.RemoveParameters()
				d.AddParameter("@DepartmentKey", u.OverrideBlank(parms("DepartmentKey"), 0, ""))
				Dim dt As DataTable = d.ExecuteDataTable("sptDepartmentGet")
				addTable(dt, "table")
				Return setResponse()
			End With
		End Function

		Public Function loadDepartments(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			If Not checkAccess(, , "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
			packageSetup(data, , , "ProjectNumStyle", , )
			With data
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@Active", -1)
				Dim dt As DataTable = d.ExecuteDataTable("sptDepartmentGetList")
				addTable(dt, "list")
				Return setResponse()
			End With
		End Function

		Public Function updateDepartment(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
			response("keyMap") = updateDM(parms("lines"), "lines", "DepartmentKey", New DataManager.UpdateMethodCall(AddressOf updateDepartmentLine), New DataManager.UpdateMethodCall(AddressOf updateDepartmentLine), New DataManager.DeleteMethodCall(AddressOf deleteDepartmentLine))
			Return setResponse()
		End Function

		''' <summary>
		''' Like the charge-code line, this sends the key through DBValue and OverrideNull with 0
		''' and serves both update slots of updateDM. It also sends DepartmentColor, which goes
		''' through OverrideBlank with only one extra argument.
		''' </summary>
		Private Function updateDepartmentLine(ByVal item As com.TheSilentGroup.Fluorine.ASObject) As Long
			d.RemoveParameters()
			d.AddParameter("@DepartmentKey", u.OverrideNull(u.DBValue(item("DepartmentKey"), 0), 0))
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@DepartmentName", u.DBValue(item("DepartmentName")))
			d.AddParameter("@Active", u.OverrideBlank(item("Active"), 0, ""))
			d.AddParameter("@DepartmentColor", u.OverrideBlank(item("DepartmentColor"), ""))
			d.ExecNonQuery("sptDepartmentUpdate")
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					appendError((d.ReturnValue - 1).ToString, "row", item("DepartmentKey"), "adminDepartment")
				End If
			End If
			' The ReturnValue is written to response and returned whether or not it is negative.
			response("DepartmentKey") = d.ReturnValue
			Return d.ReturnValue
		End Function

		''' <summary>
		''' Every negative ReturnValue from sptDepartmentDelete is appended as a row error whose
		''' text is the number itself.
		''' </summary>
		Public Sub deleteDepartmentLine(ByVal item As com.TheSilentGroup.Fluorine.ASObject)
			d.RemoveParameters()
			d.AddParameter("@DepartmentKey", item("DepartmentKey"))
			d.ExecNonQuery("sptDepartmentDelete")
			If d.ReturnValue < 0 Then
				appendError(d.ReturnValue.ToString, "row", item("DepartmentKey"), "adminDepartment")
			End If
		End Sub

		''' <summary>
		''' Applies the same 200-character name limit as sources, but Active is checked with True
		''' here, as in ChargeCodeX, where SourceX passes False.
		''' </summary>
		Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
			With validation
				.validLength("DepartmentName", 200)
				.validBoolean("Active", True)
			End With
			Return Not validation.rowErrorsExist
		End Function
		''' <summary>
		''' DepartmentName is the only required field, and DepartmentColor is not checked at import.
		''' </summary>
		Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
			With validation
				.required("DepartmentName")
			End With
			Return Not validation.rowErrorsExist
		End Function
	End Class
End Namespace
