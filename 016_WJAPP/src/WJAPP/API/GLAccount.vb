' Exposes general-ledger accounts over HTTP, with a handler for each of DELETE, GET, POST and PUT.
' Reads and deletes go through the GL admin module, while creates and updates go through an EDI
' import of type GLAccounts. Keys are decrypted on the way in and encrypted on the way out, so
' clients only ever see the encrypted form. The three batch handlers all reject more than 100
' items or an empty array. Each item in a batch is reported on its own through appendSuccess or
' appendError.
Imports System.Web
Imports WJAPP
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.InEBank
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework

Namespace WJAPP.API
	Public Class GLAccount
		Inherits APIBase

		''' <summary>
		''' Only stores the route path in the inherited field; all request state is read later from
		''' the base class.
		''' </summary>
		Sub New(ByVal path As String)
			Me.path = path
		End Sub

#Region "HTTP Methods"
#Region "DELETE"
		''' <summary>
		''' Deletes are refused outright unless the AllowAPIDeletes app setting converts to True,
		''' with False passed as the fallback.
		''' </summary>
		Public Overrides Sub deleteHandler()
			If Not CBool(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)) Then
				responseInvalid()
				Exit Sub
			End If
			Dim gl As New WJAPP.Modules.Admin.GL()
			Dim req As New RemoteObjectRequest(companyKey, userKey)
			Dim error_data As New ASObject
			Dim result As ASObject
			' The size checks run before any item is touched, so a batch of 101 accounts deletes
			' none of them and returns 429; an empty array returns 400.
			If parms("array").Length > 100 Then
				error_data.Clear()
				error_data.Add("error", responseErrors("-900", "glAccountUpdate"))
				appendError(error_data)
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
			ElseIf parms("array").Length = 0 Then
				error_data.Clear()
				error_data.Add("error", responseErrors("-901", "glAccountUpdate"))
				appendError(error_data)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Else

				' error_data and req are reused across iterations, which is why both are cleared
				' first. A failing item is reported and the loop moves on to the next one.
				For Each obj In parms("array")
					error_data.Clear()
					req.clearParams()
					' The client sends the encrypted key; only the decrypted value goes to the
					' module, while the response echoes the key as the client sent it.
					req.addParam("GLAccountKey", Decrypt(u.OverrideBlank(obj("glAccountKey"))))

					result = gl.deleteGLAccount(req)
					error_data.Add("glAccountKey", obj("glAccountKey"))
					' errorsExist is tested before accessDenied, so an item that sets both is
					' reported as an error rather than a warning.
					If gl.errorsExist Then
						error_data.Add("error", responseErrors(result, "glAccountUpdate", StatusCodes.BAD_REQUEST))
						appendError(error_data)
					ElseIf gl.accessDenied Then
						error_data.Add("warning", "There was a problem deleting this key. Either you do not have access or the key does not exist")
						appendError(error_data)
					Else
						appendSuccess(error_data)
					End If
				Next
			End If
		End Sub

#End Region

#Region "GET"
		''' <summary>
		''' Looks up a single account by encrypted glAccountKey or by plain glAccountNumber. The key
		''' wins when both are given. A missing or empty parameter, or no query string at all, adds
		''' error -504.
		''' </summary>
		Public Overrides Sub getHandler()
			Dim gl As New WJAPP.Modules.Admin.GL()
			Dim req As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)

			Try
				If (request.QueryString.HasKeys()) Then
					If request.QueryString("glAccountKey") IsNot Nothing Then
						If request.QueryString("glAccountKey").Length() > 0 Then
							req.clearParams()
							req.addParam("GLAccountKey", Decrypt(request.QueryString("glAccountKey")))
							Dim result As ASObject = gl.getGLAccount(req)
							' The lookup result is assumed to hold data.glAccount. If it does not,
							' the cast or indexing throws and the Catch below reports it.
							Dim glData As ASObject = CType(result("data")("glAccount"), ASObject)
							Dim emptyKeyValues As ArrayList = New ArrayList()
							emptyKeyValues.Add("entitykey")
							emptyKeyValues.Add("ownercompanykey")
							emptyKeyValues.Add("companykey")
							' With isZap=1 the account is wrapped in a one-element list; any other
							' value, or none, returns the bare object.
							If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
								Dim glList As New ArrayList()
								glList.Add(generateResponse(glData))
								data.Add("glAccount", glList)
							Else
								data.Add("glAccount", generateResponse(glData))
							End If
						Else
							errors.Add("-504")
						End If
					ElseIf request.QueryString("glAccountNumber") IsNot Nothing Then
						If request.QueryString("glAccountNumber").Length() > 0 Then
							req.clearParams()
							req.addParam("glAccountNumber", request.QueryString("glAccountNumber"))
							Dim result As ASObject = gl.getGLAccountByNumber(req)
							Dim glData As ASObject = CType(result("data")("glAccount"), ASObject)
							Dim emptyKeyValues As ArrayList = New ArrayList()
							emptyKeyValues.Add("entitykey")
							emptyKeyValues.Add("ownercompanykey")
							emptyKeyValues.Add("companykey")
							data.Add("glAccount", generateResponse(glData))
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
				' Every exception in the lookup becomes one error entry carrying its message, not
				' a failed request.
				appendError("Unknown error: " & ex.Message)
			Finally
			End Try
		End Sub
#End Region

#Region "POST"
		''' <summary>
		''' Creates accounts by feeding each array item through the EDI importer, one item at a
		''' time.
		''' </summary>
		Public Overrides Sub postHandler()
			Dim eimp As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.GLAccounts, companyKey, userKey)
			Dim glData As New ASObject
			Dim info As New ASObject
			Dim error_data As New ASObject
			If parms("array").Length > 100 Then
				error_data.Clear()
				error_data.Add("error", responseErrors("-900", "glAccountUpdate"))
				appendError(error_data)
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
			ElseIf parms("array").Length = 0 Then
				error_data.Clear()
				error_data.Add("error", responseErrors("-901", "glAccountUpdate"))
				appendError(error_data)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Else
				' Items without a glAccountKey get negative placeholder keys, so three keyless
				' items receive -1, -2 and -3. The counter drops on every item, keyed or not.
				Dim nextKey As Integer = -1
				For Each gl In parms("array")
					error_data.Clear()
					info.Clear()
					glData.Clear()
					If gl("glAccountKey") Is Nothing Then
						' The placeholder is written back into the request item too, so it appears
						' in the echoed data on success.
						gl("glAccountKey") = nextKey
						addField(glData, gl, "GLAccountKey", "glAccountKey")
					End If
					AddGLAccountFields(glData, gl)
					info = eimp.ProcessData(glData)
					If (info("data")) IsNot Nothing Then
						' When the import flags UpdateDisplayOrderNewAdd = 1, display order is
						' recomputed through the GL module with an empty request.
						If u.OverrideNull(info("data")("UpdateDisplayOrderNewAdd"), 0) = 1 Then
							Dim req As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
							req.clearParams()
							Dim glModule As WJAPP.Modules.Admin.GL = New WJAPP.Modules.Admin.GL()
							Dim result As ASObject = glModule.updateGlAccountDisplayOrder(req)
						End If
					End If
					' Any key the import returns is encrypted before it goes back to the client,
					' whether the item succeeded or failed.
					If info.ContainsKey("GLAccountKey") Then
						error_data.Add("GLAccountKey", Encrypt(info("GLAccountKey")))
					End If
					' Success or failure is decided only by whether the import result contains an
					' errors entry.
					If info.ContainsKey("errors") Then ' failure
						error_data.Add("error", responseErrors(info, "glAccountUpdate", StatusCodes.BAD_REQUEST))
						appendError(error_data)
					Else
						error_data.Add("data", gl)
						appendSuccess(error_data)
					End If
					nextKey -= 1
				Next
			End If
		End Sub


#End Region

#Region "PUT"
		''' <summary>
		''' Mirrors POST, but passes True to ProcessData, assigns no placeholder keys and does no
		''' display-order update.
		''' </summary>
		Public Overrides Sub putHandler()
			Dim eimp As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.GLAccounts, companyKey, userKey)
			Dim glData As New ASObject
			Dim info As New ASObject
			Dim error_data As New ASObject
			If parms("array").Length > 100 Then
				error_data.Clear()
				error_data.Add("error", responseErrors("-900", "glAccountUpdate"))
				appendError(error_data)
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
			ElseIf parms("array").Length = 0 Then
				error_data.Clear()
				error_data.Add("error", responseErrors("-901", "glAccountUpdate"))
				appendError(error_data)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Else
				For Each gl In parms("array")
					error_data.Clear()
					info.Clear()
					glData.Clear()
					AddGLAccountFields(glData, gl)
					info = eimp.ProcessData(glData, True)
					If info.ContainsKey("GLAccountKey") Then
						error_data.Add("GLAccountKey", Encrypt(info("GLAccountKey")))
					End If
					If info.ContainsKey("errors") Then ' failure
						' On failure, the item's gridKey, if non-blank, is copied into the
						' inherited gridKey.
						If u.OverrideBlank(gl("gridKey")).Length > 0 Then gridKey = gl("gridKey")
						error_data.Add("error", responseErrors(info, "glAccountUpdate", StatusCodes.BAD_REQUEST))
						appendError(error_data)
					Else
						error_data.Add("data", gl)
						appendSuccess(error_data)
					End If
				Next
			End If
		End Sub

#End Region

#End Region

#Region "Helper Methods"

		''' <summary>
		''' Maps the client's camelCase fields onto the import's column names. ParentAccountKey is
		''' filled from parentAccountNumber and VendorKey from vendorID, so the import receives the
		''' number and ID under the key columns.
		''' </summary>
		Private Sub AddGLAccountFields(ByVal glAccountData As ASObject, ByVal item As Object)
			glAccountData("isImport") = isImport
			addField(glAccountData, item, "AccountNumber", "accountNumber")
			addField(glAccountData, item, "AccountName", "accountName")
			addField(glAccountData, item, "Description", "description")
			addField(glAccountData, item, "AccountType", "accountType")
			addField(glAccountData, item, "Rollup", "rollup")
			addField(glAccountData, item, "ParentAccountKey", "parentAccountNumber")
			addField(glAccountData, item, "PayrollExpense", "payrollExpense")
			addField(glAccountData, item, "FacilityExpense", "facilityExpense")
			addField(glAccountData, item, "LaborIncome", "laborIncome")
			addField(glAccountData, item, "BankAccountNumber", "bankAccountNumber")
			addField(glAccountData, item, "NextCheckNumber", "nextCheckNumber")
			addField(glAccountData, item, "Active", "active")
			addField(glAccountData, item, "NoJournalEntries", "noJournalEntries")
			addField(glAccountData, item, "CurrencyID", "currencyID")
			addField(glAccountData, item, "VendorKey", "vendorID")
		End Sub


		''' <summary>
		''' Builds the client-facing shape of an account. Keys are encrypted, text fields go through
		''' OverrideBlank, and CurrencyID and CreditCardUsers go through OverrideNull.
		''' </summary>
		Private Function generateResponse(gla As ASObject, Optional addr As ArrayList = Nothing) As ASObject
			Dim response As ASObject = New ASObject
			response.Add("glAccountKey", Encrypt(gla("GLAccountKey")))
			response.Add("companyKey", Encrypt(gla("CompanyKey")))
			response.Add("accountNumber", u.OverrideBlank(gla("AccountNumber")))
			response.Add("accountName", u.OverrideBlank(gla("AccountName")))
			response.Add("description", u.OverrideBlank(gla("Description")))
			response.Add("bankAccountNumber", u.OverrideBlank(gla("BankAccountNumber")))
			response.Add("nextCheckNumber", u.OverrideBlank(gla("NextCheckNumber")))
			response.Add("parentAccountKey", Encrypt(gla("ParentAccountKey")))
			response.Add("parentAccountNumber", u.OverrideBlank(gla("ParentAccountNumber")))
			response.Add("parentAccountName", u.OverrideBlank(gla("ParentAccountName")))
			response.Add("glCompanyID", u.OverrideBlank(gla("GLCompanyID")))
			response.Add("glCompanyName", u.OverrideBlank(gla("GLCompanyName")))
			response.Add("displayOrder", u.OverrideBlank(gla("DisplayOrder")))
			response.Add("active", u.OverrideBlank(gla("Active")))
			response.Add("noJournalEntries", u.OverrideBlank(gla("NoJournalEntries")))
			response.Add("rollup", u.OverrideBlank(gla("Rollup")))
			response.Add("currencyID", u.OverrideNull(gla("CurrencyID")))
			response.Add("creditCardUsers", u.OverrideNull(gla("CreditCardUsers")))
			' Vendor fields are added only when the account has a VendorKey or a VendorID;
			' otherwise they are left out of the response entirely.
			If (gla("VendorKey") IsNot Nothing OrElse gla("VendorID") IsNot Nothing) Then setVendorResponseFields(response, gla("VendorKey"), gla("VendorID"), gla("VendorName"), "")
			Return (response)
		End Function

#End Region

	End Class
End Namespace
