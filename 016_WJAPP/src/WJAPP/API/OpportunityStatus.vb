' Serves opportunity stage records over the REST handlers inherited from APIBase. GET reads one
' stage or the full list from OppStatus, and DELETE sends a one-row deletion through
' updateOppStatus. POST and PUT both pass each array element through the EDI importer of type
' opportunityCSV, after shaping it with addOpportunityStatusFields. Each element is reported
' separately with appendSuccess or appendError, so a batch can partly succeed. Stage keys come in
' through Decrypt and go back out through Encrypt.
Imports MELVOTRO
Imports MELVOTRO.Modules
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class OpportunityStatus
	Inherits WJAPP.API.APIBase
	Public Sub New(ByVal path As String)
		Me.path = path
	End Sub

	Public Overrides Sub deleteHandler()
		' Deletion is gated by the AllowAPIDeletes app setting, with False passed as the fallback;
		' when the gate is closed, responseInvalid answers and the method exits before any object
		' is built.
		Dim allowDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
		If Not allowDelete Then responseInvalid() : Exit Sub
		Dim opportunityStatus As New MELVOTRO.Modules.Admin.CM.OppStatus()
		Dim row As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
		Dim rtn As New ASObject

		Try
			' A request with no query string, no opportunityStatusKey or a blank one adds error
			' code -504 and deletes nothing.
			If request.QueryString.HasKeys Then
				If Not request.QueryString("opportunityStatusKey") Is Nothing Then
					If request.QueryString("opportunityStatusKey").Length > 0 Then
						' Deletion goes through the update path: a DataManager whose deletedItems
						' holds one row keyed by LeadStatusKey is handed to updateOppStatus as the
						' lines parameter.
						Dim dm As New GALTEVIO.Framework.DataManager()
						Dim dl As New ArrayList()
						Dim del As New ASObject()
						del("LeadStatusKey") = Decrypt(request.QueryString("opportunityStatusKey"))
						dl.Add(del)
						dm.deletedItems = dl.ToArray()

						row.clearParams()
						row.addParam("lines", dm.toASObject())
						opportunityStatus.updateOppStatus(row)

						rtn.Add("message", "Opportunity Stage Deleted.")
						appendSuccess(rtn)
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
			' Any exception from Decrypt or the update is reported as a 500 carrying its message,
			' so the success message is added only when updateOppStatus returns normally.
			appendError("Unknown error: " & ex.Message, "", 500)
		Finally

		End Try
	End Sub

	''' <summary>
	''' No opportunityStatusKey loads every stage through loadOppStatus. A non-blank opportunityStatusKey
	''' loads only that record.
	''' </summary>
	Public Overrides Sub getHandler()
		Dim row As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
		Dim p As Array = u.OverrideBlank(path).Split("/")
		Dim _opportunityStatusKey As Long = 0
		Dim opportunityStatus As New MELVOTRO.Modules.Admin.CM.OppStatus
		Dim dt As New DataTable

		' The presence of the key parameter, not its value, picks the branch: a present but blank
		' key adds -504, and the untouched empty DataTable is what gets converted below.
		Try
			If Not request.QueryString("opportunityStatusKey") Is Nothing Then
				If Not request.QueryString("opportunityStatusKey") Is Nothing Then

					If request.QueryString("opportunityStatusKey").Length > 0 Then
						_opportunityStatusKey = Decrypt(request.QueryString("opportunityStatusKey"))
						row.clearParams()
						row.addParam("opportunityStatusKey", _opportunityStatusKey)
						Dim ds As ASObject = opportunityStatus.getData(row)
						' The single-record call returns its rows under data.table, while the list
						' call below reads data.list.
						dt = ds("data")("table")
					Else
						errors.Add("-504")
					End If
				End If
			Else
				row.clearParams()
				Dim ds As ASObject = opportunityStatus.loadOppStatus(row)
				dt = ds("data")("list")
			End If

			' With isZap=1 the rows are wrapped in one more list, so three stages come back as
			' [[s1,s2,s3]] instead of [s1,s2,s3].
			If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
				Dim l As New ArrayList
				l.Add(getArrayListFromDataTable(dt, Nothing, Nothing))
				data.Add("opportunityStatus", l)
			Else
				data.Add("opportunityStatus", getArrayListFromDataTable(dt, Nothing, Nothing))
			End If
		Catch ex As Exception
			appendError("Unknown error: " & ex.Message, "", 500)
		Finally

		End Try
	End Sub

	Public Overrides Sub postHandler()
		Dim opportunityStatus As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.opportunityCSV, companyKey, userKey)
		Dim line As New ASObject
		Dim result As New ASObject
		Dim post As New ASObject

		' The batch must hold 1 to 100 elements: 101 rejects the whole request with -500 and
		' TOO_MANY_REQUESTS, and 0 gives -501 and BAD_REQUEST; in both cases no element is
		' processed.
		If parms("array").Length > 100 Then
			line.Clear()
			line.Add("error", responseErrors("-500", "opportunityStatus"))
			appendError(line)
			setupResponse(Context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
		ElseIf parms("array").Length = 0 Then
			line.Clear()
			line.Add("error", responseErrors("-501", "opportunityStatus"))
			appendError(line)
			setupResponse(Context, StatusCodes.BAD_REQUEST, 0, "application/json")
		Else
			' Fresh line, result and post objects per element keep one element's fields or outcome
			' from leaking into the next entry.
			For Each i In parms("array")
				line = New ASObject
				result = New ASObject
				post = New ASObject

				addOpportunityStatusFields(post, i)

				result = opportunityStatus.ProcessData(post, False)

				If result.ContainsKey("errors") Then
					Dim rtn As New ASObject

					' A non-blank gridKey from the failing element is stored before responseErrors
					' builds the entry.
					If u.OverrideBlank(i("gridKey")).Length > 0 Then gridKey = i("gridKey")
					rtn.Add("error", responseErrors(result, "opportunityStatus", StatusCodes.BAD_REQUEST))
					appendError(rtn)
				Else
					' The new key is encrypted only when the importer returns one, and the element
					' as sent is echoed under data.
					If result.ContainsKey("OpportunityStatusKey") Then line.Add("opportunityStatusKey", Encrypt(result("OpportunityStatusKey")))

					line.Add("data", i)
					appendSuccess(line)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Runs the same steps as postHandler, with the same 1 to 100 limit and per-element reporting.
	''' </summary>
	Public Overrides Sub putHandler()
		Dim opportunityStatus As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.opportunityCSV, companyKey, userKey)
		Dim line As New ASObject
		Dim result As New ASObject
		Dim post As New ASObject

		If parms("array").Length > 100 Then
			line.Clear()
			line.Add("error", responseErrors("-500", "opportunityStatus"))
			appendError(line)
			setupResponse(Context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
		ElseIf parms("array").Length = 0 Then
			line.Clear()
			line.Add("error", responseErrors("-501", "opportunityStatus"))
			appendError(line)
			setupResponse(Context, StatusCodes.BAD_REQUEST, 0, "application/json")
		Else
			For Each i In parms("array")
				line = New ASObject
				result = New ASObject
				post = New ASObject

				addOpportunityStatusFields(post, i)

				result = opportunityStatus.ProcessData(post, False)

				If result.ContainsKey("errors") Then
					Dim rtn As New ASObject

					If u.OverrideBlank(i("gridKey")).Length > 0 Then gridKey = i("gridKey")
					rtn.Add("error", responseErrors(result, "opportunityStatus", StatusCodes.BAD_REQUEST))
					appendError(rtn)
				Else
					If result.ContainsKey("OpportunityStatusKey") Then line.Add("opportunityStatusKey", Encrypt(result("OpportunityStatusKey")))

					line.Add("data", i)
					appendSuccess(line)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Sets isImport on the post and pairs each stored column name with its request field name, so
	''' only name, display order and active status reach the importer.
	''' </summary>
	Private Sub addOpportunityStatusFields(ByVal dest As ASObject, ByVal src As Object)
		dest("isImport") = isImport
		addField(dest, src, "LeadStatusName", "leadStatusName", False, Nothing)
		addField(dest, src, "DisplayOrder", "displayOrder", False, Nothing)
		addField(dest, src, "Active", "active", False, Nothing)
	End Sub
End Class
End Namespace
