' Exposes GL companies through the same per-verb handler pattern used for GL classes. DELETE
' decrypts glCompanyKey and passes it straight to deleteGLCompany. GET returns either the table of
' a single company row or the full list from loadGLCompanies. POST and PUT feed each item of the
' request array to an EDI importer for GL companies, and on success they read the saved key from a
' nested data object in the importer's result.
Imports GALTEVIO.Framework
Imports System.Collections.Generic
Imports System.Collections
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class GLCompanies
	Inherits APIBase

	Sub New(ByVal path As String)
		MyBase.New()
		Me.path = path
	End Sub

	'DELETE
	Public Overrides Sub deleteHandler()
		' Deletes are rejected through responseInvalid unless the AllowAPIDeletes setting converts
		' to true, with False as the default.
		If Not CBool(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)) = True Then
			responseInvalid()
			Exit Sub
		End If
		Dim mgr As New WJAPP.Modules.Admin.GLCompany
		Dim r As New RemoteObjectRequest(companyKey, userKey)
		Dim d2 As New ASObject
		Dim d As New ASObject
		Try
			' A missing query string, a missing glCompanyKey and an empty glCompanyKey all record
			' error code -504 without calling the module.
			If request.QueryString.HasKeys Then
				If Not request.QueryString("glCompanyKey") Is Nothing Then
					If request.QueryString("glCompanyKey").Length = 0 Then
						errors.Add("-504")
					Else
						Dim dm As New DataManager
						r.clearParams()
						' The decrypted key is the only parameter sent; unlike GL classes, no
						' deletedItems list is built.
						r.addParam("glCompanyKey", Decrypt(request.QueryString("glCompanyKey")))
						mgr.deleteGLCompany(r)
						d2.Add("message", "Billing Item Deleted.")
						appendSuccess(d2)
					End If
				Else
					errors.Add("-504")
				End If
			Else
				errors.Add("-504")
			End If

		Catch ex As Exception
			appendError("Unknown error: " & ex.Message, "", 500, Nothing)
		Finally

		End Try
	End Sub

	'GET
	Public Overrides Sub getHandler()
		Dim r As New RemoteObjectRequest(companyKey, userKey)
		Dim p As Array = u.OverrideBlank(path).Split(New Char() {"/"c})
		Dim d As New ASObject
		Dim dt As New DataTable
		Dim gl As New WJAPP.Modules.Admin.GLCompany
		Dim myObj As String = "glCompany"
		Dim gccKey As Long = 0
		Dim hasQS As Boolean = request.QueryString.HasKeys
		Dim hasKey As Boolean = u.OverrideBlank(request.QueryString("glCompanyKey")).Length > 0

		Try

			' A single company is returned only when a non-empty glCompanyKey is present; any
			' other query string, including one with an empty key, falls through to the full list.
			If hasQS And hasKey Then
				gccKey = Decrypt(request.QueryString("glCompanyKey"))
				Dim r1 As DataRow

				r1 = ag.GetGLCompanyRow(gccKey)

				' The response is built from r1.Table, the table the returned row belongs to.
				data.Add(myObj, getArrayListFromDataTable(r1.Table, Nothing, Nothing))
			Else
				r.clearParams()
				Dim g As ASObject = gl.loadGLCompanies(r)

				dt = g("data")("glcompanies")

				' The isZap wrapping applies only to the list branch, so a single-company response
				' is never wrapped.
				If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
					Dim list As New ArrayList()
					list.Add(getArrayListFromDataTable(dt, Nothing, Nothing))
					data.Add(myObj, list)
				Else
					data.Add(myObj, getArrayListFromDataTable(dt, Nothing, Nothing))
				End If
			End If

		Catch ex As Exception
			appendError("Unknown error: " & ex.Message, "", 500, Nothing)
		Finally

		End Try
	End Sub

	'POST

	Public Overrides Sub postHandler()

		Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.GLCompanies, companyKey, userKey)
		Dim r As New ASObject
		Dim d As New ASObject
		Dim info As New ASObject

		' More than 100 items gives -500 with TOO_MANY_REQUESTS, while an empty array gives -501
		' with BAD_REQUEST; both stop before any item is processed.
		If parms("array").Length > 100 Then
			r.Clear()
			r.Add("error", responseErrors("-500", "glcompanies", Nothing))
			appendError(r)
			setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
			Exit Sub
		End If
		If parms("array").Length = 0 Then
			r.Clear()
			r.Add("error", responseErrors("-501", "glcompanies", Nothing))
			appendError(r)
			setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Exit Sub
		End If
		' Each item is imported on its own, so one failure adds an error entry while the other
		' items still proceed.
		For Each item As Object In parms("array")
			r = New ASObject
			d = New ASObject
			info = New ASObject

			addEntityFields(info, item)
			' POST passes False, so items are processed as new records; PUT passes True.
			d = edi.ProcessData(info, False)
			If d.ContainsKey("errors") Then
				Dim d2 As New ASObject

				' A non-blank gridKey from the item is stored in the shared gridKey field before
				' the error entry is built.
				If u.OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
				d2.Add("error", responseErrors(d, "glcompanies", StatusCodes.BAD_REQUEST))
				appendError(d2)
			Else
				' The importer nests the saved key under data, which is indexed here without a
				' check, and the key is encrypted before being returned with the echoed item.
				If d("data").ContainsKey("GLCompanyKey") Then
					r.Add("glCompanyKey", Encrypt(d("data")("GLCompanyKey")))
				End If
				r.Add("data", item)

				appendSuccess(r)
			End If

		Next

	End Sub

	'PUT
	Public Overrides Sub putHandler()

		Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.GLCompanies, companyKey, userKey)
		Dim r As New ASObject
		Dim d As New ASObject
		Dim info As New ASObject

		' The limits match POST: more than 100 items gives -500 with TOO_MANY_REQUESTS, and an
		' empty array gives -501 with BAD_REQUEST.
		If parms("array").Length > 100 Then
			r.Clear()
			r.Add("error", responseErrors("-500", "glcompanies", Nothing))
			appendError(r)
			setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
			Exit Sub
		End If
		If parms("array").Length = 0 Then
			r.Clear()
			r.Add("error", responseErrors("-501", "glcompanies", Nothing))
			appendError(r)
			setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Exit Sub
		End If
		For Each item In parms("array")
			r = New ASObject
			d = New ASObject
			info = New ASObject

			addEntityFields(info, item)
			d = edi.ProcessData(info, True)
			If d.ContainsKey("errors") Then
				Dim d2 As New ASObject

				If u.OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
				d2.Add("error", responseErrors(d, "glcompanies", StatusCodes.BAD_REQUEST))
				appendError(d2)
			Else
				' On success the saved GLCompanyKey is read from the nested data object and
				' returned encrypted next to the echoed item.
				If d("data").ContainsKey("GLCompanyKey") Then
					r.Add("glCompanyKey", Encrypt(d("data")("GLCompanyKey")))
				End If
				r.Add("data", item)

				appendSuccess(r)
			End If

		Next
	End Sub

	Private Sub addEntityFields(ByVal dest As ASObject, ByVal src As Object)
		' addressName and addressKey both target AddressKey, with addressKey added second and as
		' the only call passing True; bankAccountNumber maps to BankAccountKey.
		dest("isImport") = isImport

		addField(dest, src, "BankAccountKey", "bankAccountNumber", False, Nothing)
		addField(dest, src, "GLCompanyName", "glCompanyName", False, Nothing)
		addField(dest, src, "GLCompanyID", "glCompanyID", False, Nothing)
		addField(dest, src, "Active", "active", False, Nothing)
		addField(dest, src, "AddressKey", "addressName", False, Nothing)
		addField(dest, src, "AddressKey", "addressKey", True, Nothing)
		addField(dest, src, "Fax", "fax", False, Nothing)
		addField(dest, src, "PrintedName", "printedName", False, Nothing)
		addField(dest, src, "Phone", "phone", False, Nothing)
		addField(dest, src, "EINNumber", "eINNumber", False, Nothing)
		addField(dest, src, "StateEINNumber", "stateEINNumber", False, Nothing)
		addField(dest, src, "WebSite", "webSite", False, Nothing)

	End Sub

End Class
End Namespace
