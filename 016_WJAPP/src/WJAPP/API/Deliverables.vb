' Exposes deliverable records through the API by overriding the base class's get, post, put and
' delete handlers. GET takes either an encrypted deliverableKey, which is checked with a stored
' procedure and then loaded through a detail service, or a plain deliverableID, which is passed to
' the projects module. POST and PUT take a batch of 1 to 100 items. Each item's camelCase fields,
' plus custom fields chosen by deliverable type, are mapped onto import fields and passed to an
' EDI importer, which records a success or an error entry for that item. DELETE runs only when an
' app setting allows it, and it loads the record first to get the project key and name that the
' delete call needs.
Imports System.Data
Imports com.TheSilentGroup.Fluorine

Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Modules.Projects

Namespace WJAPP.API
	Public Class Deliverables : Inherits APIBase
		Sub New(path As String)
			Me.path = path
		End Sub

		''' <summary>
		''' Handles Get request
		''' </summary>
		Public Overrides Sub getHandler()
			Dim results As New ASObject
			Dim deliverables As New WJAPP.Modules.Projects.Deliverables
			Dim deliverableKey As Int64 = 0
			Dim roh As New RemoteObjectRequest(Me.companyKey, Me.userKey)
			Dim roData As New ASObject
			Try
				If request.QueryString.HasKeys Then
					' deliverableKey is checked first, so when both query values are given,
					' deliverableID is ignored.
					If (OverrideBlank(request.QueryString("deliverableKey")).Length > 0) Then
						Try
							' Any decryption failure becomes a 400 response and returns before any
							' lookup.
							deliverableKey = APIBase.Decrypt(request.QueryString("deliverableKey"))
						Catch
							appendError("deliverableKey is invalid.", "", 0, StatusCodes.BAD_REQUEST)
							APIBase.setupResponse(Context, APIBase.StatusCodes.BAD_REQUEST)
							Return
						End Try

						addAuthorizedDeliverable(deliverableKey)
					ElseIf Not request.QueryString("deliverableID") Is Nothing Then
						If (request.QueryString("deliverableID").Length > 0) Then
							roh.clearParams()
							roh.addParam("DeliverableID", request.QueryString("deliverableID"))
							results = deliverables.getDeliverableByID(roh)
							' The module's accessDenied flag is checked before results is read, so
							' a denied lookup adds only the access-denied entry.
							If deliverables.accessDenied Then
								appendAccessDenied("deliverable")
								Exit Sub
							Else
								data.Add("deliverable", camelCaseASObject(results("data")("deliverable")))
							End If
						End If
					End If
				End If
			Catch ex As Exception
				' Any exception, including a missing data or deliverable entry in results, is
				' reported with its message instead of propagating.
				appendError("Unknown error: " & ex.Message, "", 500)
			End Try
		End Sub
		''' <summary>
		''' Loads a single deliverable by key through the shared API detail service.
		''' </summary>
		''' <param name="key">Record key to load.</param>
		Private Sub addAuthorizedDeliverable(key As Int64)
			' Db is shared, so parameters from earlier calls are cleared before the key is added.
			Db.RemoveParameters(False)
			Db.AddParameter("@ReviewDeliverableKey", key)
			Dim dt As DataTable = Db.ExecuteDataTable("sptReviewDeliverableGet")
			' The row check runs before the detail service, so an unknown key gets a 404 without
			' the service being called.
			If dt Is Nothing OrElse dt.Rows.Count = 0 Then
				appendError("The Deliverable was not found.", "", 0, StatusCodes.NOT_FOUND)
				APIBase.setupResponse(Context, APIBase.StatusCodes.NOT_FOUND)
				Exit Sub
			End If

			Dim result As APIEntityDetailResult = New APIEntityDetailService(Me.companyKey, Me.userKey).Load("tReviewDeliverable", key, APIFieldSecuritySurface.ApprovalDetail)
			' The status decides the response: Allowed adds the record, AccessDenied adds the
			' denied entry, Failed gives a 500, and any other status gives a 404.
			Select Case result.Status
				Case APIEntityDetailStatus.Allowed
					data.Add("deliverable", result.Record)
				Case APIEntityDetailStatus.AccessDenied
					appendAccessDenied("deliverable")
				Case APIEntityDetailStatus.Failed
					appendError("Deliverable detail could not be loaded.", "", 0, StatusCodes.INTERNAL_SERVER_ERROR)
					APIBase.setupResponse(Context, APIBase.StatusCodes.INTERNAL_SERVER_ERROR)
				Case Else
					appendError("The Deliverable was not found.", "", 0, StatusCodes.NOT_FOUND)
					APIBase.setupResponse(Context, APIBase.StatusCodes.NOT_FOUND)
			End Select
		End Sub
		''' <summary>
		''' Loads a single deliverable by key as an API detail result.
		''' </summary>
		''' <param name="key">Record key to load.</param>
		Friend Function LoadAPIDetail(key As Int64) As APIEntityDetailResult
			' Uses the projects module instead of the detail service. Denial is checked first, and
			' each missing level (response, data, deliverable) becomes a NotFound result; on
			' success the record is camel-cased.
			Dim deliverablesModule As New WJAPP.Modules.Projects.Deliverables
			Dim roh As New RemoteObjectRequest(Me.companyKey, Me.userKey)
			roh.addParam("ReviewDeliverableKey", key)
			Dim response As ASObject = deliverablesModule.loadSingleDeliverable(roh)
			If deliverablesModule.accessDenied Then
				Return APIEntityDetailResult.DeniedResult("deliverables", key)
			End If
			' A response that carries errors is treated as not found and is never returned as a
			' record.
			If response Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(response) OrElse Not response.ContainsKey("data") Then
				Return APIEntityDetailResult.NotFoundResult("deliverables", key)
			End If
			Dim data As ASObject = TryCast(response("data"), ASObject)
			If data Is Nothing OrElse Not data.ContainsKey("deliverable") Then
				Return APIEntityDetailResult.NotFoundResult("deliverables", key)
			End If
			Dim deliverable As ASObject = TryCast(data("deliverable"), ASObject)
			If deliverable Is Nothing Then
				Return APIEntityDetailResult.NotFoundResult("deliverables", key)
			End If
			Return APIEntityDetailResult.AllowedResult("deliverables", key, camelCaseASObject(deliverable))
		End Function
		''' <summary>
		''' Handles Post request
		''' </summary>
		Public Overrides Sub postHandler()

			Dim intReturn As Integer
			Dim edi As New EDI(EDI.ImportType.Deliverables, Me.companyKey, Me.userKey)
			Dim results As New ASObject
			Dim [error] As New ASObject
			Dim fields As New ASObject

			' For example, 101 items give a 429 with error -900 and an empty array gives a 400
			' with -901. In both cases no item is processed.
			If parms("array").Length > 100 Then
				[error].Clear()
				[error].Add("error", responseErrors("-900", "deliverables"))
				appendError([error])
				APIBase.setupResponse(Context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
				Exit Sub
			ElseIf parms("array").Length = 0 Then
				[error].Clear()
				[error].Add("error", responseErrors("-901", "deliverables"))
				appendError([error])
				APIBase.setupResponse(Context, APIBase.StatusCodes.BAD_REQUEST)
				Exit Sub
			End If

			For Each item As Object In parms("array")
				' Fresh objects for each item keep appended entries from sharing state; [error]
				' holds the success entry or the error entry for this item.
				[error] = New ASObject
				results = New ASObject
				fields = New ASObject
				intReturn = 0

				' itemKey is copied only when it is non-blank, so a blank key is never passed to
				' the importer.
				If (OverrideBlank(item("itemKey")).Length > 0) Then
					addField(fields, item, "ItemKey", "itemKey", True)
				End If
				addDeliverableFields(fields, item)

				results = edi.ProcessData(fields)
				' The encrypted key is added before the errors check, so a failed item can still
				' report a key.
				If results.ContainsKey("DeliverableKey") Then
					[error].Add("deliverableKey", APIBase.Encrypt(results("DeliverableKey")))
				End If
				' Failure is decided only by an errors entry in the importer's results.
				If results.ContainsKey("errors") Then
					If (OverrideBlank(item("gridKey")).Length > 0) Then
						' GridKey is set before the error is built and is cleared when the item has none.
						GridKey = CStr(item("gridKey"))
					Else
						GridKey = String.Empty
					End If
					' result set from remote object
					[error].Add("error", responseErrors(results, "deliverables", APIBase.StatusCodes.BAD_REQUEST))
					appendError([error])
				Else
					' The success entry echoes the item as submitted, not the stored record.
					[error].Add("data", item)
					appendSuccess([error])
				End If
			Next
		End Sub
		''' <summary>
		''' Handles Put request
		''' </summary>
		Public Overrides Sub putHandler()

			Dim intReturn As Integer
			Dim edi As New EDI(EDI.ImportType.Deliverables, Me.companyKey, Me.userKey)
			Dim results As New ASObject
			Dim [error] As New ASObject
			Dim fields As New ASObject

			If parms("array").Length > 100 Then
				[error].Clear()
				[error].Add("error", responseErrors("-900", "deliverables"))
				appendError([error])
				APIBase.setupResponse(Context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
				Exit Sub
			ElseIf parms("array").Length = 0 Then
				[error].Clear()
				[error].Add("error", responseErrors("-901", "deliverables"))
				appendError([error])
				APIBase.setupResponse(Context, APIBase.StatusCodes.BAD_REQUEST)
				Exit Sub
			End If

			For Each item As Object In parms("array")
				[error] = New ASObject
				results = New ASObject
				fields = New ASObject
				intReturn = 0

				If (OverrideBlank(item("itemKey")).Length > 0) Then
					addField(fields, item, "ItemKey", "itemKey", True)
				End If

				addDeliverableFields(fields, item)
				' Passing True to ProcessData is the only difference between this loop and the one
				' in postHandler.
				results = edi.ProcessData(fields, True)
				If results.ContainsKey("DeliverableKey") Then
					[error].Add("deliverableKey", APIBase.Encrypt(results("DeliverableKey")))
				End If
				If results.ContainsKey("errors") Then
					If (OverrideBlank(item("gridKey")).Length > 0) Then
						GridKey = CStr(item("gridKey"))
					Else
						GridKey = String.Empty
					End If
					' result set from remote object
					[error].Add("error", responseErrors(results, "deliverables", APIBase.StatusCodes.BAD_REQUEST))
					appendError([error])
				Else
					[error].Add("data", item)
					appendSuccess([error])
				End If
			Next
		End Sub
		''' <summary>
		''' Handles Delete request
		''' </summary>
		Public Overrides Sub deleteHandler()
			' Deletes are refused unless the setting converts to True; False is the fallback
			' passed to convertBoolean.
			Dim allowDeletes As Boolean = CBool(convertBoolean(GetAppSetting("AllowAPIDeletes"), False))
			If Not allowDeletes Then
				responseInvalid()
				Exit Sub
			End If

			Dim deliverableKey As Int64 = 0
			Dim deliverables As New WJAPP.Modules.Projects.Deliverables
			Dim roh As New RemoteObjectRequest(Me.companyKey, Me.userKey)
			Dim results As New ASObject
			Try
				If request.QueryString.HasKeys Then
					If Not request.QueryString("deliverableKey") Is Nothing Then
						If (request.QueryString("deliverableKey").Length > 0) Then
							' Decryption is not wrapped here, so a bad key is handled by the outer
							' Catch.
							deliverableKey = APIBase.Decrypt(request.QueryString("deliverableKey"))
							roh.clearParams()
							roh.addParam("ReviewDeliverableKey", deliverableKey)
							' The record is loaded first because deleteData also receives
							' ProjectKey and DeliverableName; null values fall back to 0 and an
							' empty string.
							Dim deliverable As ASObject = deliverables.loadSingleDeliverable(roh)
							Dim dataValues As Object = deliverable("data")("deliverable")
							roh.addParam("ProjectKey", OverrideNull(dataValues("ProjectKey"), 0))
							roh.addParam("DeliverableName", OverrideNull(dataValues("DeliverableName"), String.Empty))
							deliverables.deleteData(roh)
							results.Add("message", "Deliverable Deleted.")
							appendSuccess(results)
						Else
							' A blank key, a missing key or an empty query string each add error
							' code -504 instead of setting a response status.
							Me.errors.Add("-504")
						End If
					Else
						Me.errors.Add("-504")
					End If
				Else
					Me.errors.Add("-504")
				End If
			Catch ex As Exception
				appendError("Unknown error: " & ex.Message, "", 500)
			Finally
			End Try
		End Sub
		''' <remarks>
		''' All custom field logic for the Deliverable screen starts with fieldSet of
		''' the selected Deliverable Type.
		''' </remarks>
		Private Sub addDeliverableFields(deliverableData As ASObject, item As ASObject)
			' isImport comes from the instance, so every item in a batch gets the same value.
			deliverableData("isImport") = Me.isImport
			' Each addField copies a camelCase item value into its PascalCase import field; only
			' itemKey in the handlers passes True.
			addField(deliverableData, item, "Approved", "approved", False)
			addField(deliverableData, item, "ApprovedDate", "approvedDate", False)
			addField(deliverableData, item, "DeliverableID", "deliverableID", False)
			addField(deliverableData, item, "DeliverableName", "deliverableName", False)
			addField(deliverableData, item, "DeliverableStatus", "deliverableStatus", False)
			addField(deliverableData, item, "DeliverableType", "deliverableType", False)
			addField(deliverableData, item, "Description", "description", False)
			addField(deliverableData, item, "DueDate", "dueDate", False)
			addField(deliverableData, item, "OwnerID", "ownerID", False)
			addField(deliverableData, item, "ProjectNumber", "projectNumber", False)
			addField(deliverableData, item, "TaskID", "taskID", False)

			Dim bolFieldsAdded As Boolean = False


			' Type-specific custom fields win. For example, a type whose row has fieldSetKey 12
			' loads the CF_DeliverableType_ set for that field set, while an unknown type or a
			' fieldSetKey of 0 falls back to the generic CF_Deliverable_ set.
			If Not IsNothing(item("deliverableType")) Then
				Dim deliverableType As DataRow = getDeliverableType(item("deliverableType").ToString)

				If Not IsNothing(deliverableType) Then
					If OverrideBlank(deliverableType("fieldSetKey"), 0, "") > 0 Then
						addCustomFields("DeliverableType", "CF_DeliverableType_", deliverableData, item, , , deliverableType("fieldSetKey"))
						bolFieldsAdded = True

					End If
				End If
			End If

			' bolFieldsAdded guarantees exactly one custom field set is added per item.
			If Not bolFieldsAdded Then
				addCustomFields("Deliverable", "CF_Deliverable_", deliverableData, item)
			End If

		End Sub

		''' <summary>
		''' Get the Deliverable Type row, which holds its custom fieldSetKey
		''' </summary>
		Private Function getDeliverableType(deliverableType As String) As DataRow
			Db.RemoveParameters(False)
			Db.AddParameter("@CompanyKey", companyKey)
			' The type name is cut to its first 100 characters before the lookup.
			Db.AddParameter("@TypeName", Left(deliverableType, 100))

			' Assigning to the function name returns the row, which the caller checks for Nothing
			' before reading fieldSetKey.
			getDeliverableType = Db.ExecuteDataRow("sptDeliverableTypeGetByTypeName")

		End Function

	End Class
End Namespace
