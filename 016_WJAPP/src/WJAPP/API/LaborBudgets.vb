' Exposes labor budgets through the API base class's HTTP verb handlers. GET and DELETE take an
' encrypted laborBudgetKey from the query string, decrypt it, and pass it to the GL LaborBudgets
' module to load the budget and, for DELETE, remove it. POST and PUT run the same logic: they take
' a batch of budgets from parms("array"), map each one into import field names with
' addBudgetFields, and run it through EDI.ProcessData in parent/child mode. Each budget then gets
' its own success or error entry. generateBudgetResponse turns a loaded budget into the outgoing
' field names.
Imports System.Web
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.API
	Public Class LaborBudgets
		Inherits WJAPP.API.APIBase

		Public Sub New(path As String)
			Me.path = path
		End Sub

		''' <summary>
		''' Deletes run only when the AllowAPIDeletes app setting converts to True, with False as
		''' the fallback; otherwise the request is answered as invalid before any lookup.
		''' </summary>
		Public Overrides Sub deleteHandler()
			Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
			If Not allowDeletes Then
				responseInvalid()
				Exit Sub
			End If

			Dim budget As New WJAPP.Modules.GL.LaborBudgets()
			Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			Dim payload As New ASObject()

			Try
				If Me.request.QueryString.HasKeys() Then
					If Not Me.request.QueryString("laborBudgetKey") Is Nothing Then
						If Me.request.QueryString("laborBudgetKey").Length > 0 Then
							' The key reaches the client only in encrypted form, so it is
							' decrypted here and stored as an Integer before it is used as a
							' parameter.
							Dim laborBudgetKey As Integer = APIBase.Decrypt(Me.request.QueryString("laborBudgetKey"))
							request.clearParams()
							request.addParam("LaborBudgetKey", laborBudgetKey)
							' The budget is loaded first so that, when a "budget" object comes
							' back under "data", it can be added to the same request that
							' deleteBudget receives along with the key.
							Dim budgetResult As ASObject = budget.loadBudget(request)

							If Not IsNothing(budgetResult("data")("budget")) Then
								request.addParam("budget", budgetResult("data")("budget"))
							End If

							budget.deleteBudget(request)
							payload.Add("message", "Labor Budget Deleted.")
							appendSuccess(payload)
						Else
							' Every missing-key case reports the same -504 code: an empty key
							' here, an absent key below, or a query string with no keys at all.
							errors.Add("-504")
						End If
					Else
						errors.Add("-504")
					End If
				Else
					errors.Add("-504")
				End If
			Catch ex As Exception
				appendError("Unknown error: " & ex.Message, "", 500L)
			Finally
			End Try

		End Sub

		''' <summary>
		''' Uses the same three-step key check as deleteHandler, and a missing or empty key also
		''' reports -504.
		''' </summary>
		Public Overrides Sub getHandler()
			Dim budget As New WJAPP.Modules.GL.LaborBudgets()
			Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

			Try
				If Me.request.QueryString.HasKeys() Then
					If Not Me.request.QueryString("laborBudgetKey") Is Nothing Then
						If Me.request.QueryString("laborBudgetKey").Length > 0 Then
							request.clearParams()
							request.addParam("LaborBudgetKey", APIBase.Decrypt(Me.request.QueryString("laborBudgetKey")))
							Dim budgetResult As ASObject = budget.loadBudget(request)
							' Only the "data" member of the load result is reshaped, and it is
							' returned under "laborBudget".
							data.Add("laborBudget", generateBudgetResponse(budgetResult("data")))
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
				appendError("Unknown error: " & ex.Message, "", 500L)
			Finally
			End Try

		End Sub

		Public Overrides Sub postHandler()
			Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.LaborBudgets, companyKey, userKey)
			Dim importData As New ASObject
			Dim rtn As New ASObject
			Dim tmp As New ASObject
			Dim laborBudgetKey As Long = 0

			' A batch must hold 1 to 100 budgets. With 101 or more, the handler reports -900 with
			' status 429; with none, it reports -901 with status 400. In both cases nothing is
			' imported.
			If parms("array").Length > 100 Then
				tmp.Clear()
				tmp.Add("error", responseErrors(CInt("-900"), "financialBudget"))
				appendError(tmp)
				APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
				Exit Sub
			ElseIf parms("array").Length = 0 Then
				tmp.Clear()
				tmp.Add("error", responseErrors(CInt("-901"), "financialBudget"))
				appendError(tmp)
				APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub
			End If

			' Each budget is handled independently, so a failing entry still lets later entries be
			' imported. The shared tmp, rtn and importData objects are reset first so nothing
			' carries over from the previous entry.
			For Each budget As ASObject In parms("array")
				tmp.Clear()
				rtn.Clear()
				importData.Clear()
				laborBudgetKey = 0

				addBudgetFields(importData, budget)

				' Parent/child mode is set before every ProcessData call, so the header and its
				' details list are handed over together.
				edi.parentChildMode = True
				rtn = edi.ProcessData(importData, False)

				' A blank or missing LaborBudgetKey in the EDI result falls back to 0L, and then
				' no key is added to the response entry.
				laborBudgetKey = u.OverrideBlank(rtn("LaborBudgetKey"), 0L, "")

				If laborBudgetKey > 0 Then
					tmp.Add("laborBudgetKey", Encrypt(laborBudgetKey))
				End If

				' On failure, the EDI errors are formatted with a BAD_REQUEST status. On success,
				' the caller's own budget object is echoed back as "data".
				If rtn.ContainsKey("errors") Then
					tmp.Add("error", responseErrors(rtn, "financialBudget", APIBase.StatusCodes.BAD_REQUEST))
				Else
					tmp.Add("data", budget)
				End If

				If rtn.ContainsKey("errors") Then
					' Only a failing budget with a non-blank gridKey updates the inherited gridKey
					' field, so with several such failures the last one wins.
					If u.OverrideBlank(budget("gridKey")).Length > 0 Then
						gridKey = budget("gridKey")
					End If

					appendError(tmp)
				Else
					appendSuccess(tmp)
				End If
			Next

		End Sub

		''' <summary>
		''' This body matches postHandler line for line, so a change to one handler should be
		''' mirrored in the other.
		''' </summary>
		Public Overrides Sub putHandler()
			Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.LaborBudgets, companyKey, userKey)
			Dim importData As New ASObject
			Dim rtn As New ASObject
			Dim tmp As New ASObject
			Dim laborBudgetKey As Long = 0

			If parms("array").Length > 100 Then
				tmp.Clear()
				tmp.Add("error", responseErrors(CInt("-900"), "financialBudget"))
				appendError(tmp)
				APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
				Exit Sub
			ElseIf parms("array").Length = 0 Then
				tmp.Clear()
				tmp.Add("error", responseErrors(CInt("-901"), "financialBudget"))
				appendError(tmp)
				APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub
			End If

			For Each budget As ASObject In parms("array")
				tmp.Clear()
				rtn.Clear()
				importData.Clear()
				laborBudgetKey = 0

				addBudgetFields(importData, budget)

				edi.parentChildMode = True
				rtn = edi.ProcessData(importData, False)

				laborBudgetKey = u.OverrideBlank(rtn("LaborBudgetKey"), 0L, "")

				If laborBudgetKey > 0 Then
					tmp.Add("laborBudgetKey", Encrypt(laborBudgetKey))
				End If

				If rtn.ContainsKey("errors") Then
					tmp.Add("error", responseErrors(rtn, "financialBudget", APIBase.StatusCodes.BAD_REQUEST))
				Else
					tmp.Add("data", budget)
				End If

				If rtn.ContainsKey("errors") Then
					If u.OverrideBlank(budget("gridKey")).Length > 0 Then
						gridKey = budget("gridKey")
					End If

					appendError(tmp)
				Else
					appendSuccess(tmp)
				End If
			Next

		End Sub

		''' <summary>
		''' Copies the API's camelCase fields into the capitalised names the import expects, and
		''' carries the base class's isImport flag along.
		''' </summary>
		Private Sub addBudgetFields(ByRef dest As ASObject, ByRef src As ASObject)
			dest("isImport") = isImport
			Dim lines As New ArrayList
			Dim line As New ASObject

			addField(dest, src, "BudgetName", "budgetName", False, Nothing)
			addField(dest, src, "Active", "active", False, Nothing)

			' Details are mapped only when the caller sends them. Otherwise importData holds just
			' the header fields.
			If src.ContainsKey("details") Then
				Dim negativeCounter as integer = 0
				For Each detail As ASObject In src("details")
					' The header's importMap is copied onto each detail so that every detail line
					' carries the same map.
					If src.ContainsKey("importMap") Then
						detail("importMap") = src("importMap")
					End If
					line = New ASObject
					' Each detail gets its own decreasing negative number: -1 for the first, -2
					' for the second, and so on. It is passed to addField together with
					' LaborBudgetDetailKey.
					negativeCounter -= 1
					addField(line, detail, "LaborBudgetDetailKey", "laborBudgetDetailKey", True, negativeCounter)
				    ' The import's UserKey field is filled from the caller's email value.
				    addField(line, detail, "UserKey", "email", False, Nothing)
				    addField(line, detail, "UserComments", "userComments", False, Nothing)
				    addField(line, detail, "EditComments", "editComments", False, Nothing)
				    ' The twelve numbered periods each carry available hours, target hours and
				    ' target dollars, mapped one to one by number.
				    addField(line, detail, "AvailableHours1", "availableHours1", False, Nothing)
				    addField(line, detail, "TargetHours1", "targetHours1", False, Nothing)
				    addField(line, detail, "TargetDollars1", "targetDollars1", False, Nothing)
				    addField(line, detail, "AvailableHours2", "availableHours2", False, Nothing)
				    addField(line, detail, "TargetHours2", "targetHours2", False, Nothing)
				    addField(line, detail, "TargetDollars2", "targetDollars2", False, Nothing)
				    addField(line, detail, "AvailableHours3", "availableHours3", False, Nothing)
				    addField(line, detail, "TargetHours3", "targetHours3", False, Nothing)
				    addField(line, detail, "TargetDollars3", "targetDollars3", False, Nothing)
				    addField(line, detail, "AvailableHours4", "availableHours4", False, Nothing)
				    addField(line, detail, "TargetHours4", "targetHours4", False, Nothing)
				    addField(line, detail, "TargetDollars4", "targetDollars4", False, Nothing)
				    addField(line, detail, "AvailableHours5", "availableHours5", False, Nothing)
				    addField(line, detail, "TargetHours5", "targetHours5", False, Nothing)
				    addField(line, detail, "TargetDollars5", "targetDollars5", False, Nothing)
				    addField(line, detail, "AvailableHours6", "availableHours6", False, Nothing)
				    addField(line, detail, "TargetHours6", "targetHours6", False, Nothing)
				    addField(line, detail, "TargetDollars6", "targetDollars6", False, Nothing)
				    addField(line, detail, "AvailableHours7", "availableHours7", False, Nothing)
				    addField(line, detail, "TargetHours7", "targetHours7", False, Nothing)
				    addField(line, detail, "TargetDollars7", "targetDollars7", False, Nothing)
				    addField(line, detail, "AvailableHours8", "availableHours8", False, Nothing)
				    addField(line, detail, "TargetHours8", "targetHours8", False, Nothing)
				    addField(line, detail, "TargetDollars8", "targetDollars8", False, Nothing)
				    addField(line, detail, "AvailableHours9", "availableHours9", False, Nothing)
				    addField(line, detail, "TargetHours9", "targetHours9", False, Nothing)
				    addField(line, detail, "TargetDollars9", "targetDollars9", False, Nothing)
				    addField(line, detail, "AvailableHours10", "availableHours10", False, Nothing)
				    addField(line, detail, "TargetHours10", "targetHours10", False, Nothing)
				    addField(line, detail, "TargetDollars10", "targetDollars10", False, Nothing)
				    addField(line, detail, "AvailableHours11", "availableHours11", False, Nothing)
				    addField(line, detail, "TargetHours11", "targetHours11", False, Nothing)
				    addField(line, detail, "TargetDollars11", "targetDollars11", False, Nothing)
				    addField(line, detail, "AvailableHours12", "availableHours12", False, Nothing)
				    addField(line, detail, "TargetHours12", "targetHours12", False, Nothing)
				    addField(line, detail, "TargetDollars12", "targetDollars12", False, Nothing)
					addField(line, detail, "ChildGridKey", "childGridKey", False, Nothing)
					lines.Add(line)
				Next

				' The collected lines are turned into an array before they are stored under
				' "details".
				dest.Add("details", lines.ToArray)
			End If


		End Sub

		''' <summary>
		''' Expects "budget" to be an ASObject and "budgetdetails" to be a DataTable. A different
		''' type makes CType throw, and getHandler's catch turns that into a 500 error.
		''' </summary>
		Private Function generateBudgetResponse(ByVal laborBudget As ASObject) As ASObject
			Dim budget As New ASObject
			Dim lines As New ASObject
			Dim arrLines As New ArrayList

			With CType(laborBudget("budget"), ASObject)
				' The key is encrypted again, so clients only ever see the encrypted form that the
				' GET and DELETE handlers decrypt.
				budget.Add("laborBudgetKey", APIBase.Encrypt(.Item("LaborBudgetKey")))
				budget.Add("active", .Item("Active"))
				budget.Add("budgetName", .Item("BudgetName"))
			End With

			With CType(laborBudget("budgetdetails"), System.Data.DataTable)
				' Detail rows are converted straight from the DataTable without renaming, unlike
				' the header fields above.
				budget.Add("lines", getArrayListFromDataTable(CType(laborBudget("budgetdetails"), System.Data.DataTable), Nothing, Nothing))
			End With


			Return budget
		End Function

	End Class
End Namespace
