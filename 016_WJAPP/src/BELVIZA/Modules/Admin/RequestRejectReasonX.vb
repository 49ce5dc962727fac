' Manages the company's reasons for rejecting requests. It provides a list load gated by the
' global option lists right, batch saves and deletes through updateDM, and import checks through
' IValidation. Unlike the sibling handlers, the line save writes the raw procedure return into
' response and data before judging it.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Namespace WJAPP.Modules.Admin
Public Class RequestRejectReasonX
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

	Function loadRequestRejectReasons(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response
		' Reading checks access through checkAccess, while saving uses hasRight; both test
		' adminsetup_globaloptionslists.
		If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
		packageSetup(data, , , "ProjectNumStyle")
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		' DBNull.Value is sent for @Active instead of a 0 or 1 flag.
		d.AddParameter("@Active", DBNull.Value)
		addTable(d.ExecuteDataTable("sptRequestRejectReasonGetList"), "list")
		Return setResponse()
	End Function

	Function updateRequestRejectReasons(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response
		If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
		' The lines are passed to updateDM directly, without a DataManager wrapper and without the
		' trailing True the other handlers pass.
		response.Item("keyMap") = updateDM(parms.Item("lines"), "lines", "RequestRejectReasonKey", AddressOf updateRequestRejectReasonLine, AddressOf updateRequestRejectReasonLine, AddressOf deleteRequestRejectReasonLine)
		Return setResponse()
	End Function

	Private Function updateRequestRejectReasonLine(ByVal item As ASObject) As Long
		d.RemoveParameters()
		' Both DBValue and OverrideBlank are given 0 as the fallback for the key.
		d.AddParameter("@RequestRejectReasonKey", OverrideBlank(DBValue(item.Item("RequestRejectReasonKey"), 0), 0))
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@ReasonName", DBValue(item.Item("ReasonName")))
		d.AddParameter("@Description", DBValue(item.Item("Description")))
		d.AddParameter("@Active", OverrideBlank(item.Item("Active"), 0))
		d.ExecNonQuery("sptRequestRejectReasonUpdate")
		' The return value is stored before it is checked, so a failure code such as -1 reaches
		' the client as the key.
		response.Item("RequestRejectReasonKey") = d.ReturnValue
		data.Item("RequestRejectReasonKey") = d.ReturnValue

		' Only -1 raises an error, reported as code -2 (that is, -1 minus 1); other negative
		' values add none. On any negative value, the function reaches End Function without a
		' Return and so yields Long's default of 0.
		If d.ReturnValue < 0 Then
			If d.ReturnValue = -1 Then
				appendError((d.ReturnValue - 1).ToString(), "row", item.Item("RequestRejectReasonKey"), "requestRejectReason")
			End If
		Else
			Return d.ReturnValue
		End If
	End Function

	Public Sub deleteRequestRejectReasonLine(ByVal item As ASObject)
		d.RemoveParameters()
		d.AddParameter("@RequestRejectReasonKey", item.Item("RequestRejectReasonKey"))
		d.ExecNonQuery("sptRequestRejectReasonDelete")

		If d.ReturnValue < 0 Then
			' Unlike the other handlers, deletes report the procedure's own negative code as the
			' error code.
			appendError(d.ReturnValue.ToString(), "row", item.Item("RequestRejectReasonKey"), "requestRejectReason")
		End If
	End Sub

	Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
		With validation
			.validBoolean("Active", True)
			.validLength("ReasonName", 200)
			.validLength("Description", 400)
			Return Not .rowErrorsExist()
		End With
	End Function

	Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
		With validation
			.required("ReasonName")
			Return Not .rowErrorsExist()
		End With
	End Function
End Class

End Namespace
