' Exposes general ledger classes through the API by overriding the base handler for each HTTP
' verb. DELETE and GET read an encrypted classKey from the query string, decrypt it and pass it to
' the GL class module, while POST and PUT send each item of the request array through an EDI
' importer for GL classes. Results and errors are not returned; each handler fills shared
' base-class state through data, errors, appendSuccess and appendError. Keys sent back to the
' caller are encrypted first.
Imports GALTEVIO.Framework
Imports System.Collections.Generic
Imports System.Collections
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class GLClasses
	Inherits APIBase

	Sub New(ByVal path As String)
		MyBase.New()
		Me.path = path
	End Sub

	'DELETE
	Public Overrides Sub deleteHandler()
		' Deletes are rejected through responseInvalid unless the AllowAPIDeletes setting converts
		' to true, with False supplied to convertBoolean as the default.
		If Not CBool(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)) = True Then
			responseInvalid()
			Exit Sub
		End If
		Dim c As New MELVOTRO.Modules.Admin.GL.GLClass
		Dim q As New RemoteObjectRequest(companyKey, userKey)
		Dim r As New ASObject
		Try
			' A missing query string, a missing classKey and an empty classKey all record the same
			' error code -504, and no delete is attempted.
			If request.QueryString.HasKeys Then
				If Not request.QueryString("classKey") Is Nothing Then
					If request.QueryString("classKey").Length = 0 Then
						errors.Add("-504")
					Else
						Dim d As New DataManager
						Dim list As New ArrayList()
						Dim info As New ASObject
						' The delete is sent as a DataManager whose deletedItems holds one row
						' with the decrypted ClassKey, passed to updateClass as the lines
						' parameter rather than through a separate delete call.
						info("ClassKey") = Decrypt(request.QueryString("classKey"))
						list.Add(info)
						d.deletedItems = list.ToArray()
						q.clearParams()
						q.addParam("lines", d.toASObject())
						c.updateClass(q)
						r.Add("message", "GL Class Deleted.")
						appendSuccess(r)
					End If
				Else
					errors.Add("-504")
				End If
			Else
				errors.Add("-504")
			End If

		Catch ex As Exception
			' Any exception raised while decrypting or updating is reported as a 500 carrying the
			' exception message.
			appendError("Unknown error: " & ex.Message, "", 500, Nothing)
		Finally

		End Try
	End Sub

	'GET
	Public Overrides Sub getHandler()
		Dim f As New RemoteObjectRequest(companyKey, userKey)
		Dim p1 As Array = u.OverrideBlank(path).Split(New Char() {"/"c})
		Dim data2 As New ASObject
		Dim classes As New DataTable
		Dim classKey As Long = 0
		Dim mgr As New MELVOTRO.Modules.Admin.GL.GLClass()

		Dim myKey As String = "ClassKey"
		Dim myQS As String = "classKey"
		Dim myObj As String = "glClass"

		Try
			' A non-empty classKey fetches one class through getData. No query string or no
			' classKey lists every class from loadClasses. An empty classKey only records -504 and
			' leaves classes as an empty DataTable.
			If request.QueryString.HasKeys Then
				If Not request.QueryString(myQS) Is Nothing Then
					If request.QueryString(myQS).Length > 0 Then
						classKey = Decrypt(request.QueryString(myQS))
						f.clearParams()
						f.addParam(myKey, classKey)
						Dim rtn As ASObject = mgr.getData(f)
						' getData reports access separately; when accessDenied is set, error -905
						' for glClass is written and the handler returns before anything is added
						' to data.
						If CBool(rtn("accessDenied")) Then
							data2.Clear()
							data2.Add("error", responseErrors("-905", myObj, Nothing))
							appendError(data2)
							Exit Sub
						End If

						classes = rtn("data")("table")
					Else
						errors.Add("-504")
					End If
				Else
					f.clearParams()

					Dim rtn As ASObject = mgr.loadClasses(f)

					classes = rtn("data")("list")
				End If
			Else
				f.clearParams()

				Dim rtn As ASObject = mgr.loadClasses(f)

				classes = rtn("data")("list")
			End If

			' When isZap is 1 the row list is wrapped in one more ArrayList, so the caller gets
			' [[rows]] instead of [rows].
			If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
				Dim list As New ArrayList()
				list.Add(getArrayListFromDataTable(classes, Nothing, Nothing))
				data.Add(myObj, list)
			Else
				data.Add(myObj, getArrayListFromDataTable(classes, Nothing, Nothing))
			End If

		Catch ex As Exception
			appendError("Unknown error: " & ex.Message, "", 500, Nothing)
		Finally

		End Try
	End Sub

	'POST

	Public Overrides Sub postHandler()

		Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.GLClasses, companyKey, userKey)
		Dim r As New ASObject
		Dim d As New ASObject
		Dim info As New ASObject

		' Batches must hold 1 to 100 items: more than 100 gives -500 and an empty array gives
		' -501, both as 400 before any item is processed.
		If parms("array").Length > 100 Then
			r.Clear()
			r.Add("error", responseErrors("-500", "glClass", Nothing))
			appendError(r)
			setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Exit Sub
		End If
		If parms("array").Length = 0 Then
			r.Clear()
			r.Add("error", responseErrors("-501", "glClass", Nothing))
			appendError(r)
			setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Exit Sub
		End If
		' Items are handled one at a time, so a failing item adds an error entry while the others
		' can still succeed, giving a mixed response.
		For Each item As Object In parms("array")
			r = New ASObject
			d = New ASObject
			info = New ASObject

			addGLClassFields(info, item)

			' Passing False here and True in putHandler is the only difference between the POST
			' and PUT handlers.
			d = edi.ProcessData(info, False)
			If d.ContainsKey("errors") Then
				Dim d2 As New ASObject

				' A non-blank gridKey from the item is stored in the shared gridKey field before
				' responseErrors builds the error entry.
				If u.OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
				d2.Add("error", responseErrors(d, "glClass", StatusCodes.BAD_REQUEST))
				appendError(d2)
			Else
				If d.ContainsKey("ClassKey") Then
					' The saved ClassKey is returned encrypted, next to the submitted item echoed
					' back as data.
					r.Add("classKey", Encrypt(d("ClassKey")))
				End If
				r.Add("data", item)

				appendSuccess(r)
			End If

		Next
	End Sub

	'PUT
	Public Overrides Sub putHandler()

		Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.GLClasses, companyKey, userKey)
		Dim r As New ASObject
		Dim d As New ASObject
		Dim info As New ASObject

		If parms("array").Length > 100 Then
			r.Clear()
			r.Add("error", responseErrors("-500", "glClass", Nothing))
			appendError(r)
			setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Exit Sub
		End If
		If parms("array").Length = 0 Then
			r.Clear()
			r.Add("error", responseErrors("-501", "glClass", Nothing))
			appendError(r)
			setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Exit Sub
		End If
		For Each item In parms("array")
			r = New ASObject
			d = New ASObject
			info = New ASObject

			addGLClassFields(info, item)
			d = edi.ProcessData(info, True)
			If d.ContainsKey("errors") Then
				Dim d2 As New ASObject
				If u.OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
				d2.Add("error", responseErrors(d, "glClass", StatusCodes.BAD_REQUEST))
				appendError(d2)
			Else
				If d.ContainsKey("ClassKey") Then
					r.Add("classKey", Encrypt(d("ClassKey")))
				End If
				r.Add("data", item)

				appendSuccess(r)
			End If

		Next
	End Sub

	Private Sub addGLClassFields(ByVal dest As ASObject, ByVal src As Object)
		' Maps the API's camelCase names onto column names; classKey is the only field passed
		' True, and officeID and departmentID feed OfficeKey and DepartmentKey.
		dest("isImport") = isImport
		addField(dest, src, "ClassID", "classID", False, Nothing)
		addField(dest, src, "ClassKey", "classKey", True, Nothing)
		addField(dest, src, "ClassName", "className", False, Nothing)
		addField(dest, src, "Description", "description", False, Nothing)
		addField(dest, src, "Active", "active", False, Nothing)
		addField(dest, src, "OfficeKey", "officeID", False, Nothing)
		addField(dest, src, "DepartmentKey", "departmentID", False, Nothing)

	End Sub
End Class
End Namespace
