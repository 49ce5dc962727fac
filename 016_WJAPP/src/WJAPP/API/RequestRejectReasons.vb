' REST handlers for request reject reasons. Reads return the full list from the admin module.
' Creates and updates take a batch of 1 to 100 items and send each one, mapped to database column
' names, through an EDI import. Each item gets its own success entry, carrying the encrypted new
' key, or its own error entry. Deletes are refused unless the AllowAPIDeletes setting is on. When
' allowed, the encrypted key in the query string is decrypted and sent as a deleted item through
' the admin update routine.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports MELVOTRO
Imports WJAPP.Framework

Namespace WJAPP.API
	Public Class RequestRejectReasons
		Inherits APIBase

		Public Sub New(path As String)
			Me.path = path
		End Sub

		Public Overrides Sub deleteHandler()
			' False is the fallback, so deletes are refused unless AllowAPIDeletes converts to
			' true.
			Dim allowAPIDeletes As Boolean = CBool(convertBoolean(GetAppSetting("AllowAPIDeletes"), False))

			If Not allowAPIDeletes Then
				responseInvalid()
			Else
				Dim admin As New MELVOTRO.Modules.Admin.Project.RequestRejectReason
				Dim req As New RemoteObjectRequest(companyKey, userKey)
				Dim cell As New com.TheSilentGroup.Fluorine.ASObject
				Try
					' A missing query string, a missing rejectReasonKey or an empty one each add
					' error -504, and nothing is deleted.
					If request.QueryString.HasKeys Then
						If request.QueryString.Item("rejectReasonKey") IsNot Nothing Then
							If request.QueryString.Item("rejectReasonKey").Length > 0 Then
								Dim dm As New GALTEVIO.Framework.DataManager
								Dim arr As New ArrayList()

								Dim o As New com.TheSilentGroup.Fluorine.ASObject
								' The key arrives in the encrypted form that post and put return,
								' so it must be decrypted to the raw database key.
								o.Item("RequestRejectReasonKey") = Decrypt(request.QueryString.Item("rejectReasonKey"))
								arr.Add(o)

								' Deletion reuses the update routine by sending a single row in
								' deletedItems, with nothing added or changed.
								dm.deletedItems = arr.ToArray
								req.clearParams()
								req.addParam("lines", dm.toASObject)
								admin.updateRequestRejectReasons(req)
								cell.Add("message", "Reject Reason Deleted.")
								appendSuccess(cell)
							Else
								errors.Add("-504")
							End If
						Else
							errors.Add("-504")
						End If
					Else
						errors.Add("-504")
					End If
				Catch ex As Exception
					appendError("Unknown error: " & ex.Message, "", 500)
				Finally

				End Try
			End If
		End Sub

		Public Overrides Sub getHandler()
			Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			Dim parts As Array = OverrideBlank(path).Split("/")
			Dim cell As New com.TheSilentGroup.Fluorine.ASObject
			Dim dt As New DataTable
			Dim admin As New MELVOTRO.Modules.Admin.Project.RequestRejectReason
			Dim obj As String = "requestRejectReason"

			Try
				req.clearParams()
				Dim results As ASObject = admin.loadRequestRejectReasons(req)
				dt = results.Item("data")("list")

				' With isZap equal to 1, the list is wrapped in a one-element ArrayList. Any other
				' value returns the list itself.
				If OverrideBlank(request.QueryString.Item("isZap"), 0) = 1 Then
					Dim l As New ArrayList()
					l.Add(getArrayListFromDataTable(dt))
					data.Add(obj, l)
				Else
					data.Add(obj, getArrayListFromDataTable(dt))
				End If

			Catch ex As Exception
				appendError("Unknown error: " & ex.Message, "", 500)
			Finally

			End Try
		End Sub

		Public Overrides Sub postHandler()
			Dim EDI As New EDI(EDI.ImportType.RequestRejectReasons, companyKey, userKey)
			Dim result As New com.TheSilentGroup.Fluorine.ASObject
			Dim response As New com.TheSilentGroup.Fluorine.ASObject
			Dim dest As New com.TheSilentGroup.Fluorine.ASObject

			' More than 100 items gives error -500 with a too-many-requests status. An empty array
			' gives -501 with bad request. In both cases no item is processed.
			If parms.Item("array").Length > 100 Then
				result.Clear()
				result.Add("error", responseErrors("-500", "requestRejectReason"))
				appendError(result)
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
			ElseIf parms.Item("array").Length = 0 Then
				result.Clear()
				result.Add("error", responseErrors("-501", "requestRejectReason"))
				appendError(result)
				setupResponse(context, StatusCodes.BAD_REQUEST)
			Else
				' Items are handled on their own, so one failure does not stop the rest. The
				' response can mix success and error entries.
				For Each item As Object In parms.Item("array")
					result = New com.TheSilentGroup.Fluorine.ASObject
					response = New com.TheSilentGroup.Fluorine.ASObject
					dest = New com.TheSilentGroup.Fluorine.ASObject

					addRequestRejectReasonFields(dest, item)
					response = EDI.ProcessData(dest)

					If response.ContainsKey("errors") Then
						Dim er As New com.TheSilentGroup.Fluorine.ASObject

						' gridKey is only replaced when the item supplies a non-blank one. A later
						' failing item without one leaves the earlier item's gridKey in place.
						If OverrideBlank(item("gridKey")).Length > 0 Then
							gridKey = item("gridKey")
						End If

						er.Add("error", responseErrors(response, "requestRejectReason", StatusCodes.BAD_REQUEST))
						appendError(er)
					Else
						If response.ContainsKey("RequestRejectReasonKey") Then
							' The new key is encrypted before it is returned, which is the form
							' deleteHandler expects to decrypt.
							result.Add("requestRejectReasonKey", Encrypt(response.Item("RequestRejectReasonKey")))
						End If
						result.Add("data", item)

						appendSuccess(result)
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' The body matches postHandler line for line, so changes to the batch limits or to
		''' per-item handling must be made in both.
		''' </summary>
		Public Overrides Sub putHandler()
			Dim EDI As New EDI(EDI.ImportType.RequestRejectReasons, companyKey, userKey)
			Dim result As New com.TheSilentGroup.Fluorine.ASObject
			Dim response As New com.TheSilentGroup.Fluorine.ASObject
			Dim dest As New com.TheSilentGroup.Fluorine.ASObject

			If parms.Item("array").Length > 100 Then
				result.Clear()
				result.Add("error", responseErrors("-500", "requestRejectReason"))
				appendError(result)
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
			ElseIf parms.Item("array").Length = 0 Then
				result.Clear()
				result.Add("error", responseErrors("-501", "requestRejectReason"))
				appendError(result)
				setupResponse(context, StatusCodes.BAD_REQUEST)
			Else
				For Each item As Object In parms.Item("array")
					result = New com.TheSilentGroup.Fluorine.ASObject
					response = New com.TheSilentGroup.Fluorine.ASObject
					dest = New com.TheSilentGroup.Fluorine.ASObject

					addRequestRejectReasonFields(dest, item)
					response = EDI.ProcessData(dest)

					If response.ContainsKey("errors") Then
						Dim er As New com.TheSilentGroup.Fluorine.ASObject

						If OverrideBlank(item("gridKey")).Length > 0 Then
							gridKey = item("gridKey")
						End If

						er.Add("error", responseErrors(response, "requestRejectReason", StatusCodes.BAD_REQUEST))
						appendError(er)
					Else
						If response.ContainsKey("RequestRejectReasonKey") Then
							result.Add("requestRejectReasonKey", Encrypt(response.Item("RequestRejectReasonKey")))
						End If
						result.Add("data", item)

						appendSuccess(result)
					End If
				Next
			End If
		End Sub


		''' <summary>
		''' Maps API property names to database column names and passes the instance's isImport flag
		''' along. RequestRejectReasonKey is not mapped here.
		''' </summary>
		Private Sub addRequestRejectReasonFields(dest As com.TheSilentGroup.Fluorine.ASObject, src As Object)
			'REQUEST REJECT REASON FIELDS **********************************************
			' Database column name | Equivalent API property name
			'*******************************************************
			dest.Item("isImport") = isImport
			' Object.RequestRejectReasonKey	 |  NA - Encrypted internally.
			addField(dest, src, "ReasonName", "reasonName")
			addField(dest, src, "Description", "description")
			addField(dest, src, "Active", "active")
		End Sub
	End Class

End Namespace
