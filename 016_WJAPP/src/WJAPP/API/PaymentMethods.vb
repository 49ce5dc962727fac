' Exposes payment method records through the APIBase REST handlers. GET returns one method or the
' whole list from the Billing PaymentMethods module, and DELETE removes one method by routing a
' deletedItems list through updateData. POST and PUT feed each array element to the EDI importer
' of type paymentMethodCSV, after addPaymentMethodFields has built its post object. Results are
' appended per element, so one bad element does not stop the rest.
Imports MELVOTRO
Imports MELVOTRO.Modules
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class PaymentMethods
	Inherits WJAPP.API.APIBase
	Public Sub New(ByVal path As String)
		Me.path = path
	End Sub

	Public Overrides Sub deleteHandler()
		Dim allowDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
		' Unless the AllowAPIDeletes setting resolves to True (False is the fallback),
		' responseInvalid answers and nothing is deleted.
		If Not allowDelete Then responseInvalid() : Exit Sub
		Dim paymentMethods As New MELVOTRO.Modules.Admin.Billing.PaymentMethods()
		Dim row As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
		Dim rtn As New ASObject

		Try
			' Error code -504 is added when the query string is empty or paymentMethodKey is
			' absent or blank.
			If request.QueryString.HasKeys Then
				If Not request.QueryString("paymentMethodKey") Is Nothing Then
					If request.QueryString("paymentMethodKey").Length > 0 Then
						' The delete is expressed as a DataManager holding one deleted row keyed
						' by CheckMethodKey, passed to updateData under the lines parameter.
						Dim dm As New GALTEVIO.Framework.DataManager()
						Dim dl As New ArrayList()
						Dim del As New ASObject()
						del("CheckMethodKey") = Decrypt(request.QueryString("paymentMethodKey"))
						dl.Add(del)
						dm.deletedItems = dl.ToArray()

						row.clearParams()
						row.addParam("lines", dm.toASObject())
						paymentMethods.updateData(row)

						rtn.Add("message", "Payment Method Deleted.")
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
			' An exception from Decrypt or updateData becomes a 500 with its message, and the
			' success message is skipped.
			appendError("Unknown error: " & ex.Message, "", 500)
		Finally

		End Try
	End Sub

	Public Overrides Sub getHandler()
		Dim row As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
		Dim p As Array = u.OverrideBlank(path).Split("/")
		Dim _paymentMethodKey As Long = 0
		Dim paymentMethods As New MELVOTRO.Modules.Admin.Billing.PaymentMethods
		Dim dt As New DataTable

		Try
			' A present but blank paymentMethodKey adds -504 and leaves dt as the empty table
			' built above; only a missing key loads the full list.
			If Not request.QueryString("paymentMethodKey") Is Nothing Then
				If Not request.QueryString("paymentMethodKey") Is Nothing Then

					If request.QueryString("paymentMethodKey").Length > 0 Then
						_paymentMethodKey = Decrypt(request.QueryString("paymentMethodKey"))
						row.clearParams()
						row.addParam("paymentMethodKey", _paymentMethodKey)
						Dim ds As ASObject = paymentMethods.getData(row)
						' getData puts its rows under data.table, while loadPaymentMethods below
						' uses data.list.
						dt = ds("data")("table")
					Else
						errors.Add("-504")
					End If
				End If
			Else
				row.clearParams()
				Dim ds As ASObject = paymentMethods.loadPaymentMethods(row)
				dt = ds("data")("list")
			End If

			' isZap=1 nests the converted rows inside a one-element list, for example [[m1,m2]]
			' rather than [m1,m2].
			If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
				Dim l As New ArrayList
				l.Add(getArrayListFromDataTable(dt, Nothing, Nothing))
				data.Add("paymentMethod", l)
			Else
				data.Add("paymentMethod", getArrayListFromDataTable(dt, Nothing, Nothing))
			End If
		Catch ex As Exception
			appendError("Unknown error: " & ex.Message, "", 500)
		Finally

		End Try
	End Sub

	Public Overrides Sub postHandler()
		Dim paymentMethods As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.paymentMethodCSV, companyKey, userKey)
		Dim line As New ASObject
		Dim result As New ASObject
		Dim post As New ASObject

		' Size checks run before any element: more than 100 gives -500 with TOO_MANY_REQUESTS, an
		' empty array gives -501 with BAD_REQUEST.
		If parms("array").Length > 100 Then
			line.Clear()
			line.Add("error", responseErrors("-500", "paymentMethods"))
			appendError(line)
			setupResponse(Context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
		ElseIf parms("array").Length = 0 Then
			line.Clear()
			line.Add("error", responseErrors("-501", "paymentMethods"))
			appendError(line)
			setupResponse(Context, StatusCodes.BAD_REQUEST, 0, "application/json")
		Else
			' Each element gets its own line, result and post objects, so no entry carries fields
			' from an earlier one.
			For Each i In parms("array")
				line = New ASObject
				result = New ASObject
				post = New ASObject

				addPaymentMethodFields(post, i)

				result = paymentMethods.ProcessData(post, False)

				If result.ContainsKey("errors") Then
					Dim rtn As New ASObject

					' The failing element's gridKey, when non-blank, is stored before
					' responseErrors builds the error entry.
					If u.OverrideBlank(i("gridKey")).Length > 0 Then gridKey = i("gridKey")
					rtn.Add("error", responseErrors(result, "paymentMethods", StatusCodes.BAD_REQUEST))
					appendError(rtn)
				Else
					' The success entry holds the encrypted PaymentMethodKey, if the importer
					' returned one, plus the submitted element.
					If result.ContainsKey("PaymentMethodKey") Then line.Add("paymentMethodKey", Encrypt(result("PaymentMethodKey")))

					line.Add("data", i)
					appendSuccess(line)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Mirrors postHandler step for step, with the same limits, importer type and per-element
	''' reporting.
	''' </summary>
	Public Overrides Sub putHandler()
		Dim paymentMethods As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.paymentMethodCSV, companyKey, userKey)
		Dim line As New ASObject
		Dim result As New ASObject
		Dim post As New ASObject

		If parms("array").Length > 100 Then
			line.Clear()
			line.Add("error", responseErrors("-500", "paymentMethods"))
			appendError(line)
			setupResponse(Context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
		ElseIf parms("array").Length = 0 Then
			line.Clear()
			line.Add("error", responseErrors("-501", "paymentMethods"))
			appendError(line)
			setupResponse(Context, StatusCodes.BAD_REQUEST, 0, "application/json")
		Else
			For Each i In parms("array")
				line = New ASObject
				result = New ASObject
				post = New ASObject

				addPaymentMethodFields(post, i)

				result = paymentMethods.ProcessData(post, False)

				If result.ContainsKey("errors") Then
					Dim rtn As New ASObject

					If u.OverrideBlank(i("gridKey")).Length > 0 Then gridKey = i("gridKey")
					rtn.Add("error", responseErrors(result, "paymentMethods", StatusCodes.BAD_REQUEST))
					appendError(rtn)
				Else
					If result.ContainsKey("PaymentMethodKey") Then line.Add("paymentMethodKey", Encrypt(result("PaymentMethodKey")))

					line.Add("data", i)
					appendSuccess(line)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Only isImport, checkMethod and active are copied into the post, each paired with its stored
	''' column name.
	''' </summary>
	Private Sub addPaymentMethodFields(ByVal dest As ASObject, ByVal src As Object)
		dest("isImport") = isImport
		addField(dest, src, "CheckMethod", "checkMethod", False, Nothing)
		addField(dest, src, "Active", "active", False, Nothing)
	End Sub
End Class
End Namespace
