' Serves the client-company API: GET reads one company and reshapes it for the caller, POST and
' PUT send batches of client records through the EDI company import, and DELETE removes batches of
' companies by key. Each batch handler first requires parms("array") to hold 1 to 100 records;
' otherwise it appends one error, sets the status and exits before touching any record. Every
' record then gets its own success or error entry, so a batch can partly succeed. Keys sent back
' pass through Encrypt, and incoming keys through Decrypt. GET uses generateClientResponse to
' build its output, and POST and PUT both use addClientFields to build their input.
Imports System.Web

Imports WJAPP
Imports GALTEVIO.Framework
Imports GALTEVIO.Utilities

Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.API
	''' -------------------------------------------------------
	''' <summary>
	''' API class to support requests on the Clients module. 
	''' </summary>
	''' -------------------------------------------------------
	Public Class Clients
		Inherits APIBase
		''' -------------------------------------------------------
		''' <summary>
		''' Constructor.
		''' </summary>
		''' <param name="path">The module path.</param>
		''' -------------------------------------------------------
		Public Sub New(ByVal path As String)
			' Stores the module path on the inherited path member. The base class works out which
			' handler to call.
			Me.path = path
		End Sub

		''' -------------------------------------------------------
		''' <summary>
		''' Handles the api request to delete a Company.
		''' </summary>
		''' -------------------------------------------------------
		Public Overrides Sub deleteHandler()
			'***********************************************
			'* Initialize
			'***********************************************
			Dim oCompany As New WJAPP.Modules.CM.Company
			' One request object, built with the caller's company and user keys, is reused for
			' every record in the batch. clearParams at the top of each iteration keeps one
			' record's deletedCompanyKey from carrying into the next.
			Dim oReq As New RemoteObjectRequest(companyKey, userKey)
			' One response object is shared by the whole loop and cleared for each record, so each
			' appended entry starts empty.
			Dim oResp As New ASObject

			'***********************************************
			'* Limit the batch size
			'***********************************************
			If parms("array").Length > 100 Then
				' More than 100 records rejects the whole batch with -900 and TOO_MANY_REQUESTS
				' before any delete runs. For example, 101 keys delete nothing, while 100 keys all
				' go through.
				oResp.Clear()
				oResp.Add("error", responseErrors("-900", "company", 0))
				appendError(oResp)
				setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
				Exit Sub
			End If

			' An empty array is rejected with -901 and BAD_REQUEST. Together with the check above,
			' only 1 to 100 records reach the loop.
			If parms("array").Length = 0 Then
				oResp.Clear()
				oResp.Add("error", responseErrors("-901", "company", 0))
				appendError(oResp)
				setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub
			End If

			'***********************************************
			'* Process each of the companys to delete.
			'***********************************************
			For Each rec In parms("array")
				'***********************************************
				'* Intialize
				'***********************************************
				oResp.Clear()
				' Clears the params left from the previous record. Without this, deleteCompany
				' would get two deletedCompanyKey entries.
				oReq.clearParams()

				'***********************************************
				'* Add the params.
				'***********************************************
				oReq.addParam("deletedCompanyKey", Me.Decrypt(OverrideBlank(rec("companyKey"))))

				' The key is run through OverrideBlank, decrypted and sent as deletedCompanyKey.
				' The outcome is read from oCompany's errorsExist and accessDenied flags. The
				' returned oReady is used only to build error text.
				Dim oReady As ASObject = oCompany.deleteCompany(oReq)

				' Echoes the key exactly as the caller sent it, still encrypted, so the caller can
				' match each result to its input.
				oResp.Add("companyKey", rec("companyKey"))

				' errorsExist is checked before accessDenied, so a record with both flags reports
				' the error. A denied or missing key still goes through appendError, but under a
				' "warning" entry.
				If oCompany.errorsExist Then
					oResp.Add("error", responseErrors(oReady, "company", APIBase.StatusCodes.BAD_REQUEST))
					appendError(oResp)

				ElseIf oCompany.accessDenied Then
					oResp.Add("warning", "There was a problem deleting this key. Either you do not have access or the key does not exist")
					appendError(oResp)

				Else
					' Success is reported with only the companyKey echo and no company data.
					appendSuccess(oResp)
				End If

			Next
		End Sub

		''' -------------------------------------------------------
		''' <summary>
		''' Gets a specific company based on the key provided.
		''' </summary>
		''' -------------------------------------------------------
		Public Overrides Sub getHandler()
			' Stays 0 unless a non-empty companyKey query value is decrypted into it.
			Dim lCompanyKey As Long = 0
			Dim oClient As New WJAPP.Modules.Billing.Client
			Dim oReq As New RemoteObjectRequest(companyKey, userKey)

			Try

				' Three nested checks: the query string must have keys, companyKey must be
				' present, and it must be non-empty. Failing any one calls responseInvalid and no
				' lookup runs.
				If request.QueryString.HasKeys() Then
					If request.QueryString("companyKey") IsNot Nothing Then
						'***********************************************
						'* Get a specific company by USER DEFINED KEY;
						'*reduces processing time on the GET
						'***********************************************
						If request.QueryString("companyKey").Length > 0 Then

							' The decrypted key is stored as a Long and becomes the companyKey
							' param for getCompany.
							lCompanyKey = Decrypt(request.QueryString("companyKey"))

							'***********************************************
							'* Send the request.
							'***********************************************
							oReq.clearParams()
							oReq.addParam("companyKey", lCompanyKey)

							' The response's data entry holds the company record plus the related
							' tables read below.
							Dim oResponse As ASObject = oClient.getCompany(oReq)

							'***********************************************
							'* Return the data
							'***********************************************
							Dim oCompany As ASObject = oResponse("data")("company")

							' addresses //
							Dim aExclude As ArrayList = New ArrayList()
							' These three lowercase column names are passed as exclusions when the
							' address table is turned into a list.
							aExclude.Add("entitykey")
							aExclude.Add("ownercompanykey")
							aExclude.Add("companykey")
							' Addresses, divisions and products are added to the company whether
							' or not they hold rows. GL access and contacts below are added only
							' when their tables are present.
							Dim aAddresses As ArrayList = getArrayListFromDataTable(oResponse("data")("addressList"), aExclude, Nothing)
							oCompany.Add("addresses", aAddresses)

							' clientDivisions //
							Dim aDivisions As ArrayList = getArrayListFromDataTable(oResponse("data")("clientDivisions"), Nothing, Nothing)
							oCompany.Add("clientDivisions", aDivisions)

							' client products //
							Dim aProducts As ArrayList = getArrayListFromDataTable(oResponse("data")("clientProducts"), Nothing, Nothing)
							oCompany.Add("clientProducts", aProducts)

							' tGLCompanyAccess //
							If oResponse("data")("tGLCompanyAccess") IsNot Nothing Then
								' The GL access list is stored as glAccess; generateClientResponse
								' later renames it glCompanies.
								Dim aGLAccess As ArrayList = getArrayListFromDataTable(oResponse("data")("tGLCompanyAccess"), Nothing, Nothing)
								oCompany.Add("glAccess", aGLAccess)
							End If

							' client contacts
							If oResponse("data")("clientContacts") IsNot Nothing Then
								' Contacts are attached under contacts only when the data holds a
								' clientContacts table.
								Dim aContacts As ArrayList = getArrayListFromDataTable(oResponse("data")("clientContacts"), Nothing, Nothing)
								oCompany.Add("contacts", aContacts)
							End If

							' When isZap resolves to 1, the company is wrapped in a one-element
							' list. Any other value, or a missing one given the 0L default,
							' returns the single object. Either way data gets one company entry.
							If OverrideBlank(request.QueryString("isZap"), 0L, "") = 1L Then
								Dim aCompanies As New ArrayList
								aCompanies.Add(generateClientResponse(oCompany, Nothing))
								data.Add("company", aCompanies)
							Else
								' returns a single item
								data.Add("company", generateClientResponse(oCompany, Nothing))
							End If
						Else
							responseInvalid()
						End If
					Else
						responseInvalid()
					End If
				Else
					responseInvalid()
				End If


			Catch ex As Exception
				' Any failure in the lookup or the mapping becomes a 500 error carrying the
				' exception message, and nothing is rethrown. data("company") is added only as the
				' last step, so a failure leaves it unset.
				Me.appendError("Unknown error: " & ex.Message, "", 500L, 0)
			Finally

			End Try
		End Sub

		''' -------------------------------------------------------
		''' <summary>
		''' Generic method used to generate the return response
		''' for a client.
		''' </summary>
		''' <param name="comp"></param>
		''' <param name="addr"></param>
		''' <returns></returns>
		''' -------------------------------------------------------
		Private Function generateClientResponse(ByVal comp As ASObject, Optional ByVal addr As ArrayList = Nothing) As ASObject
			' Copies a company record's PascalCase columns into camelCase response keys. Most
			' values pass through OverrideBlank, and key columns pass through Encrypt. The nested
			' lists set up by getHandler are copied only when non-blank, and addr, when given and
			' non-empty, supplies addresses directly.
			Dim oResponse As New ASObject

			' Five values leave encrypted: companyKey, accountManagerKey, createdBy, modifiedBy
			' and billingAddressKey. Callers must send them back in that form, because incoming
			' keys are decrypted.
			oResponse.Add("companyKey", Encrypt(comp("CompanyKey")))
			oResponse.Add("accountManagerKey", Encrypt(comp("AccountManagerKey")))
			' Dates are passed through unchanged when non-blank; otherwise the key is still added,
			' with an empty string.
			If OverrideBlank(comp("DateAdded")).Length > 0 Then oResponse.Add("dateAdded", comp("DateAdded")) Else oResponse.Add("dateAdded", "")
			If OverrideBlank(comp("DateUpdated")).Length > 0 Then oResponse.Add("dateUpdated", comp("DateUpdated")) Else oResponse.Add("dateUpdated", "")
			oResponse.Add("customerID", OverrideBlank(comp("CustomerID")))
			oResponse.Add("createdByName", OverrideBlank(comp("CreatedByName")))
			oResponse.Add("accountManagerName", OverrideBlank(comp("AccountManagerName")))

			oResponse.Add("companyName", OverrideBlank(comp("CompanyName")))
			oResponse.Add("vendor", OverrideBlank(comp("Vendor")))
			oResponse.Add("companyType", OverrideBlank(OverrideBlank(comp("CompanyTypeName"))))
			oResponse.Add("contactCount", OverrideBlank(comp("ContactCount")))
			oResponse.Add("createdBy", Encrypt(comp("CreatedBy")))
			' clientId repeats CustomerID, so customerID and clientId always carry the same value.
			oResponse.Add("clientId", OverrideBlank(comp("CustomerID")))
			oResponse.Add("modifiedBy", Encrypt(comp("ModifiedBy")))
			oResponse.Add("active", OverrideBlank(comp("Active")))
			oResponse.Add("webSite", OverrideBlank(comp("WebSite")))
			oResponse.Add("twitterID", OverrideBlank(comp("TwitterID")))
			' ContactOwnerName is not passed through OverrideBlank, so a missing value goes out as
			' it is. companyOwnerName on the next line reads the same column.
			oResponse.Add("contactOwnerName", comp("ContactOwnerName"))
			oResponse.Add("companyOwnerName", comp("ContactOwnerName"))
			oResponse.Add("billableClient", OverrideBlank(comp("BillableClient")))
			oResponse.Add("fax", OverrideBlank(comp("Fax")))
			oResponse.Add("phone", OverrideBlank(comp("Phone")))
			oResponse.Add("modifiedByName", OverrideBlank(comp("ModifiedByName")))
			oResponse.Add("comments", OverrideBlank(comp("Comments")))
			oResponse.Add("companySource", OverrideBlank(comp("SourceName")))
			oResponse.Add("billingManagerName", OverrideBlank(comp("BillingManagerName")))
			oResponse.Add("primaryContact", OverrideBlank(comp("ContactName")))
			oResponse.Add("folderName", OverrideBlank(comp("FolderName")))
			oResponse.Add("salesPersonName", OverrideBlank(comp("SalesPersonName")))
			oResponse.Add("oneInvoicePer", OverrideBlank(comp("OneInvoicePer")))

			oResponse.Add("defaultARLineFormat", OverrideBlank(comp("DefaultARLineFormat")))
			oResponse.Add("defaultFFLineFormat", OverrideBlank(comp("DefaultFFLineFormat")))

			oResponse.Add("dateConverted", OverrideBlank(comp("DateConverted")))
			oResponse.Add("glCompanyName", OverrideBlank(comp("GLCompanyName")))

			' billingAddressName comes from DBAddressName, while the billing address key is
			' encrypted on the next line.
			oResponse.Add("billingAddressName", OverrideBlank(comp("DBAddressName")))
			oResponse.Add("billingAddressKey", Encrypt(OverrideBlank(comp("BillingAddressKey"))))
			oResponse.Add("billingEmailContactName", OverrideBlank(comp("BillingEmailContactName")))
			oResponse.Add("billingName", OverrideBlank(comp("BillingName")))
			oResponse.Add("einNumber", OverrideBlank(comp("EINNumber")))
			oResponse.Add("estimateLaborTaxableDescription", OverrideBlank(comp("EstimateLaborTaxableDescription")))

			oResponse.Add("nextProjectNum", OverrideBlank(comp("NextProjectNum")))
			oResponse.Add("nextCampaignNum", OverrideBlank(comp("NextCampaignNum")))
			oResponse.Add("overhead", OverrideBlank(comp("Overhead")))
			oResponse.Add("parentCompany", OverrideBlank(comp("ParentCompany")))
			' Only a ParentCompanyKey above 0 is passed to ag.GetCompanyName, and its result
			' becomes parentCompanyName. A blank key resolves to 0 and yields an empty string.
			If OverrideBlank(comp("ParentCompanyKey"), 0L, "") > 0L Then
				oResponse.Add("parentCompanyName", ag.GetCompanyName(OverrideBlank(comp("ParentCompanyKey"))))
			Else
				oResponse.Add("parentCompanyName", "")
			End If

			oResponse.Add("defaultSalesAccountNumber", OverrideBlank(comp("DefaultSalesAccountNumber")))
			oResponse.Add("defaultARAccountNumber", OverrideBlank(comp("DefaultARAccountNumber")))
			oResponse.Add("layoutName", OverrideBlank(comp("LayoutName")))
			oResponse.Add("termsDescription", OverrideBlank(comp("TermsDescription")))
			oResponse.Add("getRateFrom", OverrideBlank(comp("GetRateFrom")))
			oResponse.Add("getMarkupFrom", OverrideBlank(comp("GetMarkupFrom")))
			oResponse.Add("ccReceipts", OverrideBlank(comp("CCReceipts")))
			oResponse.Add("achReceipts", OverrideBlank(comp("ACHReceipts")))
			oResponse.Add("projectManager", OverrideBlank(comp("ProjectManagerName")))

			oResponse.Add("projectColor", OverrideBlank(comp("ProjectColor")))

			' Custom field data is copied only when the record carries a CF entry.
			If comp("CF") IsNot Nothing Then oResponse.Add("CF", comp("CF"))
			' addresses
			If OverrideBlank(comp("addresses")).Length > 0 Then oResponse.Add("addresses", comp("addresses"))
			' getHandler passes Nothing here, so on that path addresses come only from
			' comp("addresses"), which getHandler filled.
			If addr IsNot Nothing Then
				If addr.Count > 0 Then
					oResponse.Add("addresses", addr.ToArray())
				End If
			End If

			' client divisions //
			If OverrideBlank(comp("clientDivisions")).Length > 0 Then oResponse.Add("clientDivisions", comp("clientDivisions"))

			' client products
			If OverrideBlank(comp("clientProducts")).Length > 0 Then oResponse.Add("clientProducts", comp("clientProducts"))

			' glAccess -- tGLCompanyAccess
			If OverrideBlank(comp("glAccess")).Length > 0 Then oResponse.Add("glCompanies", comp("glAccess"))

			'contacts
			If OverrideBlank(comp("contacts")).Length > 0 Then oResponse.Add("contacts", comp("contacts"))

			' Nested lists are renamed on output only for glAccess, which becomes glCompanies.
			' That matches the glCompanies name addClientFields reads on input.
			Return oResponse

		End Function

		''' -------------------------------------------------------
		''' <summary>
		''' Handles the post to create new Clients.
		''' </summary>
		''' -------------------------------------------------------
		Public Overrides Sub postHandler()

			'***********************************************
			'* Initialize
			'***********************************************
			Dim oEDI As New WJAPP.Framework.EDI(Framework.EDI.ImportType.Companies, companyKey, userKey)
			' One EDI importer for the Companies type, built with the caller's company and user
			' keys, handles every record in the batch.
			Dim oRecord As ASObject = New ASObject
			Dim oResp As ASObject = New ASObject
			Dim oResponse As New ASObject
			' Set again for each record from that record's own updateExisting value.
			Dim bUpdateExisting As Boolean

			'***********************************************
			'* Limit the batch size
			'***********************************************
			If parms("array").Length > 100 Then
				' Same 100-record cap as the other batch handlers: nothing is imported when it is
				' exceeded.
				oResponse.Clear()
				oResponse.Add("error", responseErrors("-900", "company", 0))
				appendError(oResponse)
				setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
				Exit Sub
			End If
			' An empty batch is rejected with -901 before any import.
			If parms("array").Length = 0 Then
				oResponse.Clear()
				oResponse.Add("error", responseErrors("-901", "company", 0))
				appendError(oResponse)
				setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub
			End If

			'***********************************************
			'* Process each of them
			'***********************************************
			For Each rec In parms("array")
				'***********************************************
				'* Intialize
				'***********************************************
				oResponse = New ASObject
				' Fresh objects for each record, so no field or error from an earlier record
				' reaches the next import or response.
				oResp = New ASObject
				oRecord = New ASObject

				'***********************************************
				'* Add the data fields
				'***********************************************
				addClientFields(oRecord, CType(rec, ASObject))
				' These two flags are forced to 1 after mapping, for every record, whatever the
				' input said. The mapped input field active sets Active, not ActiveClient.
				oRecord.Add("BillableClient", 1)
				oRecord.Add("ActiveClient", 1)

				' Only the POST path sets this flag on the record given to the import; putHandler
				' does not.
				oRecord("skip_cf_validation") = True ' We assume that if we're inserting data into the system, we have permissions to do so. 

				' A blank or missing updateExisting is treated as False. In that case ProcessData
				' is asked not to update an existing company.
				If OverrideBlank(rec("updateExisting"), False, "") Then
					bUpdateExisting = True
				Else
					bUpdateExisting = False
				End If
				'***********************************************
				'* Update
				'***********************************************
				oResp = oEDI.ProcessData(oRecord, bUpdateExisting)

				' On POST, the key returned by the import is sent back encrypted under CompanyKey;
				' PUT uses clientKey instead.
				If oResp.ContainsKey("CompanyKey") Then
					oResponse.Add("CompanyKey", Encrypt(oResp("CompanyKey")))
				End If

				'***********************************************
				'* Handle errors
				'***********************************************
				If oResp.ContainsKey("errors") Then
					' A non-empty gridKey is stored on the instance before the error is built. It
					' is never cleared in the loop, so later failing records without a gridKey
					' keep the last one set.
					If OverrideBlank(rec("gridKey")).Length > 0 Then Me.gridKey = rec("gridKey")

					oResponse.Add("error", responseErrors(oResp, "company", APIBase.StatusCodes.BAD_REQUEST))
					appendError(oResponse)
				Else
					' Success echoes the caller's own input record, not the stored values.
					oResponse.Add("data", rec)
					appendSuccess(oResponse)
				End If

			Next

		End Sub
		''' <summary>
		''' This handles the PUT request.
		''' </summary>
		Public Overrides Sub putHandler()
			'***********************************************
			'* Initialize
			'***********************************************
			Dim oEDI As New WJAPP.Framework.EDI(Framework.EDI.ImportType.Companies, companyKey, userKey)
			' Same setup as postHandler, but every record is sent with update set to True and
			' without skip_cf_validation.
			Dim oRecord As ASObject = New ASObject
			Dim oResp As ASObject = New ASObject
			Dim oResponse As New ASObject

			'***********************************************
			'* Limit the batch size
			'***********************************************
			If parms("array").Length > 100 Then
				' Same 1-to-100 batch guard as POST and DELETE.
				oResponse.Clear()
				oResponse.Add("error", responseErrors("-900", "company", 0))
				appendError(oResponse)
				setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
				Exit Sub
			End If
			If parms("array").Length = 0 Then
				oResponse.Clear()
				oResponse.Add("error", responseErrors("-901", "company", 0))
				appendError(oResponse)
				setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub
			End If

			'***********************************************
			'* Process each of them
			'***********************************************
			For Each rec In parms("array")
				'***********************************************
				'* Intialize
				'***********************************************
				oResponse = New ASObject
				' New objects for each record, as in postHandler.
				oResp = New ASObject
				oRecord = New ASObject

				'***********************************************
				'* Add the data fields
				'***********************************************
				addClientFields(oRecord, CType(rec, ASObject))
				' BillableClient and ActiveClient are forced to 1 here as well, so a PUT also sets
				' both flags on every record.
				oRecord.Add("BillableClient", 1)
				oRecord.Add("ActiveClient", 1)
				'***********************************************
				'* Update the Client utilizing the EDI Class.
				'***********************************************
				oResp = oEDI.ProcessData(oRecord, True)

				If oResp.ContainsKey("CompanyKey") Then
					' On PUT, the returned key goes back encrypted under clientKey rather than
					' CompanyKey.
					oResponse.Add("clientKey", Encrypt(oResp("CompanyKey")))
				End If

				'***********************************************
				'* Handle errors
				'***********************************************
				If oResp.ContainsKey("errors") Then
					' Same gridKey handling as POST: it is set only when the record supplies one
					' and carries over to later records.
					If OverrideBlank(rec("gridKey")).Length > 0 Then Me.gridKey = rec("gridKey")

					oResponse.Add("error", responseErrors(oResp, "company", APIBase.StatusCodes.BAD_REQUEST))
					appendError(oResponse)
				Else
					' The caller's input record is echoed back as the success data.
					oResponse.Add("data", rec)
					appendSuccess(oResponse)
				End If

			Next
		End Sub

		''' -------------------------------------------------------
		''' <summary>
		''' Manages the addition of Client fields to be processed
		''' by the enterprise business tier.
		''' </summary>
		''' <param name="dest">The target object.</param>
		''' <param name="src">The source object.</param>
		''' -------------------------------------------------------
		Private Sub addClientFields(ByVal dest As ASObject, ByVal src As ASObject)
			' The import record takes its isImport value from the instance, not from the caller's
			' record.
			dest("isImport") = isImport
			' Each call names the import field first and the request field second. CompanyKey can
			' be filled from either companyKey or clientKey. The fourth argument is True only on
			' names that carry a key, such as companyKey, clientKey and sourceKey.
			addField(dest, src, "CompanyKey", "companyKey", True, Nothing)
			addField(dest, src, "CompanyKey", "clientKey", True, Nothing)
			addField(dest, src, "CompanyName", "companyName", False, Nothing)
			addField(dest, src, "SourceKey", "sourceKey", True, Nothing)
			' SourceKey has a second source name, companySource, passed with False, alongside
			' sourceKey above.
			addField(dest, src, "SourceKey", "companySource", False, Nothing)
			addField(dest, src, "CompanyTypeKey", "companyType", False, Nothing)
			addField(dest, src, "BillingManagerKey", "billingManager", False, Nothing)
			addField(dest, src, "PrimaryContact", "primaryContact", False, Nothing)
			addField(dest, src, "Phone", "phone", False, Nothing)
			addField(dest, src, "Fax", "fax", False, Nothing)
			addField(dest, src, "WebSite", "website", False, Nothing)
			addField(dest, src, "TwitterID", "twitterID", False, Nothing)
			addField(dest, src, "Active", "active", False, Nothing)
			' CMFolderKey is read from folderName, the same name the GET response uses for the
			' folder's name.
			addField(dest, src, "CMFolderKey", "folderName", False, Nothing)
			addField(dest, src, "ContactOwnerKey", "contactOwner", False, Nothing)
			' ContactOwnerKey can come from contactOwner or companyOwner, matching the two owner
			' names the GET response returns.
			addField(dest, src, "ContactOwnerKey", "companyOwner", False, Nothing)
			addField(dest, src, "AccountManagerKey", "accountManager", False, Nothing)
			addField(dest, src, "ProjectManagerKey", "projectManager", False, Nothing)
			addField(dest, src, "ProjectManagerKey", "projectManagerKey", True, Nothing)
			addField(dest, src, "SalesPersonKey", "salesPerson", False, Nothing)
			addField(dest, src, "Comments", "comments", False, Nothing)
			addField(dest, src, "BillingContactFirstName", "billingContactFirstName", False, Nothing)
			addField(dest, src, "BillingContactLastName", "billingContactLastName", False, Nothing)
			addField(dest, src, "BillingContactEmail", "billingContactEmail", False, Nothing)
			addField(dest, src, "PrimaryContactFirstName", "primaryContactFirstName", False, Nothing)
			addField(dest, src, "PrimaryContactLastName", "primaryContactLastName", False, Nothing)
			addField(dest, src, "PrimaryContactEmail", "primaryContactEmail", False, Nothing)
			addField(dest, src, "CompanyAddressName", "addressName", False, Nothing)
			addField(dest, src, "CompanyAddress1", "address1", False, Nothing)
			addField(dest, src, "CompanyAddress2", "address2", False, Nothing)
			addField(dest, src, "CompanyAddress3", "address3", False, Nothing)
			addField(dest, src, "CompanyCity", "city", False, Nothing)
			addField(dest, src, "CompanyState", "state", False, Nothing)
			addField(dest, src, "CompanyPostalCode", "postalCode", False, Nothing)
			addField(dest, src, "CompanyCountry", "country", False, Nothing)
			addField(dest, src, "DateConverted", "dateConverted", False, Nothing)
			' The GL company list is read from glCompanies, the key generateClientResponse writes
			' glAccess to.
			addField(dest, src, "GLCompanies", "glCompanies", False, Nothing)
			' BillingAddressKey is read from billingAddressName, while GET returns the key under
			' billingAddressKey.
			addField(dest, src, "BillingAddressKey", "billingAddressName", False, Nothing)
			addField(dest, src, "BillingEmailContact", "billingEmailContact", False, Nothing)
			addField(dest, src, "BillingName", "billingName", False, Nothing)
			addField(dest, src, "CustomerID", "customerID", False, Nothing)
			addField(dest, src, "EINNumber", "einNumber", False, Nothing)
			addField(dest, src, "Overhead", "overhead", False, Nothing)
			addField(dest, src, "ParentCompany", "parentCompany", False, Nothing)
			' ParentCompanyKey can come from parentCompanyName, passed with False, or from
			' parentCompanyKey, passed with True.
			addField(dest, src, "ParentCompanyKey", "parentCompanyName", False, Nothing)
			addField(dest, src, "ParentCompanyKey", "parentCompanyKey", True, Nothing)
			addField(dest, src, "ClientDownloaded", "clientDownloaded", False, Nothing)
			addField(dest, src, "Divisions", "divisions", False, Nothing)
			addField(dest, src, "Products", "products", False, Nothing)
			addField(dest, src, "EstimateLaborTaxable", "estimateLaborTaxable", False, Nothing)
			addField(dest, src, "NextProjectNum", "nextProjectNum", False, Nothing)
			addField(dest, src, "NextCampaignNum", "nextCampaignNum", False, Nothing)
			addField(dest, src, "SalesTaxKey", "salesTaxID", False, Nothing)
			addField(dest, src, "SalesTax2Key", "salesTax2ID", False, Nothing)
			addField(dest, src, "DefaultSalesAccountKey", "defaultSalesAccount", False, Nothing)
			addField(dest, src, "DefaultARAccountKey", "defaultARAccount", False, Nothing)
			addField(dest, src, "InvoiceTemplateKey", "invoiceTemplate", False, Nothing)

			addField(dest, src, "LayoutKey", "layout", False, Nothing)

			addField(dest, src, "DefaultBillingMethod", "defaultBillingMethod", False, Nothing)
			addField(dest, src, "DefaultExpensesNotIncluded", "defaultExpensesNotIncluded", False, Nothing)
			addField(dest, src, "DefaultRetainerKey", "defaultRetainer", False, Nothing)
			' Several targets pair a name-style field passed with False with a Key-suffixed field
			' passed with True: retainer, payment terms, estimate template, team, rate sheets and
			' office.
			addField(dest, src, "DefaultRetainerKey", "defaultRetainerKey", True, Nothing)
			addField(dest, src, "OneInvoicePer", "oneInvoicePer", False, Nothing)

			addField(dest, src, "DefaultARLineFormat", "defaultARLineFormat", False, Nothing)
			addField(dest, src, "DefaultFFLineFormat", "defaultFFLineFormat", False, Nothing)

			addField(dest, src, "PaymentTermsKey", "paymentTerms", False, Nothing)
			addField(dest, src, "PaymentTermsKey", "paymentTermsKey", True, Nothing)
			addField(dest, src, "EstimateTemplateKey", "estimateTemplate", False, Nothing)
			addField(dest, src, "EstimateTemplateKey", "estimateTemplateKey", True, Nothing)
			addField(dest, src, "CardHolderName", "cardHolderName", False, Nothing)
			' Card and ACH fields are copied straight onto the import record under their business
			' names.
			addField(dest, src, "CCNumber", "ccNumber", False, Nothing)
			addField(dest, src, "ExpMonth", "expMonth", False, Nothing)
			addField(dest, src, "ExpYear", "expYear", False, Nothing)
			addField(dest, src, "CVV", "cVV", False, Nothing)
			addField(dest, src, "CCReceipts", "ccReceipts", False, Nothing)
			addField(dest, src, "ACHReceipts", "achReceipts", False, Nothing)
			addField(dest, src, "ACHAccountType", "achAccountType", False, Nothing)
			addField(dest, src, "ACHNameOnAccount", "achNameOnAccount", False, Nothing)
			addField(dest, src, "ACHRoutingNumber", "achRoutingNumber", False, Nothing)
			addField(dest, src, "ACHAccountNumber", "achAccountNumber", False, Nothing)
			addField(dest, src, "GLCompanyKey", "glCompany", False, Nothing)

			addField(dest, src, "DefaultTeamKey", "defaultTeam", False, Nothing)
			addField(dest, src, "DefaultTeamKey", "defaultTeamKey", True, Nothing)

			addField(dest, src, "GetRateFrom", "getRateFrom", False, Nothing)
			addField(dest, src, "HourlyRate", "hourlyRate", False, Nothing)
			addField(dest, src, "TimeRateSheetKey", "timeRateSheet", False, Nothing)
			addField(dest, src, "TimeRateSheetKey", "timeRateSheetKey", True, Nothing)
			addField(dest, src, "GetMarkupFrom", "getMarkupFrom", False, Nothing)
			addField(dest, src, "ItemMarkup", "itemMarkup", False, Nothing)
			addField(dest, src, "IOCommission", "ioCommission", False, Nothing)
			addField(dest, src, "BCCommission", "bcCommission", False, Nothing)
			addField(dest, src, "ItemRateSheetKey", "itemRateSheet", False, Nothing)
			addField(dest, src, "ItemRateSheetKey", "itemRateSheetKey", True, Nothing)
			addField(dest, src, "IOBillAt", "ioBillAt", False, Nothing)
			addField(dest, src, "BCBillAt", "bcBillAt", False, Nothing)


			addField(dest, src, "OfficeKey", "office", False, Nothing)
			addField(dest, src, "OfficeKey", "officeKey", True, Nothing)

			addField(dest, src, "LockLaborRate", "lockLaborRate", False, Nothing)
			addField(dest, src, "LockMarkupFrom", "lockMarkupFrom", False, Nothing)
			addField(dest, src, "ProjectColor", "projectColor", False, Nothing)

			' Custom fields go last, after the standard fields. The call passes the Company type,
			' the CF_General_ prefix, the record's CF entry and the CustomFieldKey name.
			addCustomFields("Company", "CF_General_", dest, src, "CF", "CustomFieldKey", 0L)
		End Sub

	End Class
End Namespace
