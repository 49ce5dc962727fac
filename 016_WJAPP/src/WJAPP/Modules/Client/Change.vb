' Serves remote calls from the client for change requests raised against a project or a campaign.
' It prepares the add and edit screens, saves a request together with its custom fields, and
' manages the spec sheets attached to it. It also checks whether an entity already has an open
' request and submits a request for approval. Every other public function first calls initRequest,
' then reads its inputs from parms, places results in data or response, and returns SetResponse.
' Private helpers run the lookups and build ASObject payloads whose custom fields come from
' CFManager, so they depend on the state that initRequest sets up.
Imports System.Data
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Client
	''' <summary>
	''' Remote handler for change requests. It gets companyKey, userKey, clientCompanyKey, parms,
	''' data and response from its base class.
	''' </summary>
	Public Class Change
		Inherits GALTEVIO.Framework.RemoteObjectHandler

		''' <summary>
		''' Ignores the caller's validateClientLogin and always passes True, so every entry point in
		''' this class also validates the client login, whatever an overriding caller asks for.
		''' </summary>
		Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
			Return MyBase.initRequest(request, validateTicket, True)
		End Function
		''' <summary>
		''' Returns the active change definitions that this company and user may access, in data
		''' "table", so the client can pick one before calling initEdit.
		''' </summary>
		Function initAdd(request As ASObject) As ASObject
			If initRequest(request) = False Then Return response
			If checkAccess("", 0, "cr_addchanges,client_cradd") = False Then Return setResponseAccessDenied()
			' Package setup runs only when the client reports it has not loaded yet, so repeat
			' calls skip that work.
			If Not (loaded("loaded")) Then
				packageSetup(data)
			End If
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@Active", 1)
			d.AddParameter("@UserKey", userKey)
			addTable(d.ExecuteDataTable("sptChangeDefGetListAccess"), "table")

			Return setResponse()
		End Function
		''' <summary>
		''' Builds a new, unsaved change request from a change definition and an optional project or
		''' campaign. As built here it carries no ChangeKey, so updateData treats it as an insert.
		''' </summary>
		Function initEdit(request As ASObject) As ASObject
			If initRequest(request) = False Then Return response
			If checkAccess("", 0, "cr_addchanges,client_cradd") = False Then Return setResponseAccessDenied()

			Dim changeDefKey As Long
			Dim entity As String
			Dim entityKey As Long
			Dim changeKey As Long
			Dim rowKey As Long
			Dim folder As String

			If Not loaded("loaded") Then
				' Runs on the first load only, like initAdd, and also prepares WebDAV for the
				' folder options looked up below.
				packageSetup(data, "", "prjeditspecs,client_editprojectspecs,prjviewspecs,client_praddnewspec,client_projectspecs,client_editprojectspecs,prjInfo")
				WebDAVUtils.initWebdav(companyKey, userKey, data)

			End If

			' Missing parameters default to 0 or an empty string. An entityKey of 0 takes the
			' logged-in client company branch further down.
			changeDefKey = OverrideBlank(parms.Item("changeDefKey"), 0)
			entity = OverrideBlank(parms.Item("entity"), "")
			entityKey = OverrideBlank(parms.Item("entityKey"), 0)

			Dim changeDef As ASObject
			Dim changeReq As ASObject
			Dim eDef As DataRow
			Dim client As datarow

			changeDef = getChangeDefInfo(changeDefKey)
			changeReq = New ASObject
			changeReq("ChangeDefKey") = changeDefKey

			' When the definition asks for it, the current user becomes the requester. If no user
			' row is found, the three requester fields stay unset.
			If OverrideNull(changeDef("UseDefaultNameAndEmail"), 0) = 1 Then
				'need to reload details for requested by: person
				Dim uDef As DataRow
				uDef = GetUserRow(userKey)
				If uDef IsNot Nothing Then

					changeReq("RequestedByKey") = userKey
					changeReq("RequestedBy") = OverrideNull(uDef("FirstName")) & " " & OverrideNull(uDef("LastName"))
					changeReq("NotifyEmail") = OverrideNull(uDef("Email"))

				End If
			End If

			' Any entity other than "Project" is read as a campaign. For example, entity "" with
			' entityKey 5 loads campaign 5 and sets TypeOfChangeRequest to 2. Projects use type 1.
			If entityKey > 0 Then
				Dim objectData As DataRow
				Dim eReq As New ASObject
				If entity = "Project" Then
					objectData = GetProjectRow(entityKey)
					changeReq("EntityNumber") = objectData("ProjectNumber")
					changeReq("EntityName") = objectData("ProjectName")
					changeReq("EntityKey") = entityKey
					changeReq("TypeOfChangeRequest") = 1
					changeReq("Entity") = "Project"
					changeReq("folderOptions") = WebDAVUtils.getFolder(request, companyKey, userKey, entityKey)
				Else
					objectData = GetCampaignRow(entityKey)
					changeReq("EntityNumber") = objectData("CampaignID")
					changeReq("EntityName") = objectData("CampaignName")
					changeReq("EntityKey") = entityKey
					changeReq("TypeOfChangeRequest") = 2
					changeReq("Entity") = "Campaign"
					changeReq("folderOptions") = WebDAVUtils.getFolder(request, companyKey, userKey, entityKey)
				End If

				' The client comes from the project or campaign row, not from the logged-in client
				' company, and only when that row's ClientKey is positive.
				If OverrideBlank(objectData("ClientKey"), 0) > 0 Then
					changeReq("ClientKey") = objectData("ClientKey")


					Dim company As DataRow
					company = GetCompanyRow(CType(objectData("ClientKey"), Long))
					If company IsNot Nothing Then
						changeReq("ClientID") = OverrideNull(company("CustomerID"))
						changeReq("ClientName") = OverrideNull(company("CompanyName"))
					End If

					' ParentCompanyKey is set when the company is a parent or has a parent. It
					' takes ParentCompanyKey when that is not null, otherwise the company's own
					' key. For example, a parent company with a null ParentCompanyKey and
					' CompanyKey 42 gives 42, and a child whose ParentCompanyKey is 7 gives 7.
					If company IsNot Nothing AndAlso (OverrideNull(company("ParentCompany"), 0) = 1 Or _
					   OverrideNull(company("ParentCompanyKey"), 0) > 0) Then
						'this is a parent company - so set the child company key for the Project CFs to current logged in company
						changeReq("ParentCompanyKey") = CType(OverrideNull(company("ParentCompanyKey"), OverrideNull(company("CompanyKey"))), Long)
					End If

				End If

			Else
				' With no entity chosen, the logged-in client company, when positive, fills the
				' client fields, and the request is always typed as a project.
				If clientCompanyKey > 0 Then
					changeReq("ClientKey") = clientCompanyKey

					Dim rCompany As datarow
					rCompany = GetCompanyRow(clientCompanyKey)
					If rCompany IsNot Nothing Then
						changeReq("ClientID") = OverrideNull(rCompany("CustomerID"))
						changeReq("ClientName") = OverrideNull(rCompany("CompanyName"))
					End If

					If rCompany IsNot Nothing AndAlso (OverrideNull(rCompany("ParentCompany"), 0) = 1 Or _
					   OverrideNull(rCompany("ParentCompanyKey"), 0) > 0) Then
						'this is a parent company - so set the child company key for the Project CFs to current logged in company
						changeReq("ParentCompanyKey") = CType(OverrideNull(rCompany("ParentCompanyKey"), OverrideNull(rCompany("CompanyKey"))), Long)
					End If

				End If
				changeReq("TypeOfChangeRequest") = 1
				changeReq("Entity") = "Project"
			End If

			Dim cfObject As New CFManager
			' Passes 0 where the other loaders pass a stored CustomFieldKey, so the definition's
			' field set comes back without any saved record's values.
			changeReq("CF") = cfObject.loadCF(changeDef("FieldSetKey"), 0, False, userKey)
			data("changeReq") = changeReq
			data("changeDef") = changeDef
			Return SetResponse()

		End Function
		''' <summary>
		''' Copies the custom fields of a project or campaign into a new record tied to the change,
		''' as type "ChangeEntity". It returns the entity row with CF and CustomFieldKey pointing at
		''' that copy. updateData calls it only right after inserting a change.
		''' </summary>
		Private Function loadSelectedEntity(ByVal Entity As String, ByVal EntityKey As Long, ByVal ChangeKey As Long) As ASObject
			Dim cf As New CFManager
			Dim objectData As ASObject
			Dim fsk As Long
			Dim ck As Long

			If Entity = "Project" Then
				d.RemoveParameters(False)
				d.AddParameter("@ProjectKey", EntityKey)
				objectData = d.ExecuteASObject("[sptProjectGet]")
				fsk = cf.getFieldSetKey("Project", companyKey)
			Else
				d.RemoveParameters(False)
				d.AddParameter("@CampaignKey", EntityKey)
				d.AddParameter("@UserKey", userKey)
				objectData = d.ExecuteASObject("[sptCampaignGet]")
				fsk = cf.getFieldSetKey("Campaign", companyKey)
			End If

			' load custom fields
			Dim efields As ASObject
			' A null CustomFieldKey on the entity row becomes 0 before the entity's values are
			' loaded.
			efields = cf.loadCF(fsk, OverrideNull(objectData("CustomFieldKey"), 0), False, userKey)

			'always disconnect them from customfieldkey in the tProject|tCampaign Record.
			efields("CustomFieldKey") = 0
			objectData("CF") = efields

			' The key returned by the save replaces the entity's own key in the result, so
			' updateData reports the snapshot key as entityCustomFieldKey.
			ck = cf.save(objectData("CF"), "ChangeEntity", ChangeKey, userKey)
			objectData("CustomFieldKey") = ck

			Return objectData
		End Function

		''' <summary>
		''' Loads one spec sheet and attaches its custom fields, using the sheet's field set and its
		''' CustomFieldKey, with null read as 0. deleteSpec and updateSpec use it to send back a
		''' fresh copy after a write.
		''' </summary>
		Private Function loadSpecSheet(ByVal specSheetKey As Long) As ASObject
			Dim cf As CFManager
			Dim spec As ASObject
			d.RemoveParameters(False)
			d.AddParameter("@SpecSheetKey", OverrideBlank(specSheetKey, 0))
			spec = d.ExecuteASObject("sptSpecSheetGet")
			cf = New CFManager
			spec("CF") = cf.loadCF(spec("FieldSetKey"), OverrideNull(spec("CustomFieldKey"), 0), False, userKey)
			Return spec

		End Function

		''' <summary>
		''' Lists the company's active field sets for the "Spec" entity as ASObjects, each with an
		''' empty CF, in data "specs". These are the definitions addSpec can create a sheet from.
		''' </summary>
		Function loadSpecDefs(ByVal request As ASObject) As ASObject
			If initRequest(request) = False Then Return response
			Dim table As DataTable
			Dim cf As CFManager
			Dim ro As ASObject
			Dim myList As ArrayList

			d.RemoveParameters(False)
			d.AddParameter("@OwnerEntityKey", companyKey)
			d.AddParameter("@AssociatedEntity", "Spec")
			d.AddParameter("@Active", 1)
			table = d.ExecuteDataTable("spCF_tFieldSetGetList")
			cf = New CFManager
			myList = New ArrayList

			For Each r As DataRow In table.Rows
				ro = New ASObject
				ro = u.getASObjectFromDataRow(r)
				' Loaded with key 0 because these are definitions, not saved sheets.
				ro("CF") = cf.loadCF(r("FieldSetKey"), 0, False, userKey)
				myList.Add(ro)
			Next

			data("specs") = myList.ToArray()
			Return SetResponse()
		End Function

		''' <summary>
		''' Entry point that fills data "specs". It defaults the entity to "ChangeRequest" and a
		''' missing changeKey to 0.
		''' </summary>
		Function getSpecsForChangeRequests(ByVal request As ASObject) As ASObject
			If initRequest(request) = False Then Return response
			getSpecsForChangeRequest(OverrideBlank(parms.Item("changeKey"), 0), OverrideBlank(parms.Item("entity"), "ChangeRequest"))
			Return SetResponse()
		End Function

		''' <summary>
		''' Needs access to the tChange record. It creates a spec sheet from the given field set for
		''' this change, then returns the refreshed spec list so the client can replace its copy.
		''' </summary>
		Function addSpec(ByVal request As ASObject) As ASObject
			If initRequest(request) = False Then Return response
			Dim changeKey As Long
			changeKey = OverrideBlank(parms.Item("changeKey"), 0)
			If checkAccess("tChange", changeKey) = False Then Return setResponseAccessDenied()
			d.RemoveParameters(False)
			d.AddParameter("@Change", changeKey)
			d.AddParameter("@FieldSetKey", OverrideBlank(parms.Item("fieldSetKey"), 0))
			d.AddParameter("@UserKey", userKey)
			d.ExecNonQuery("sptSpecSheetInsertFromSpecDef")
			getSpecsForChangeRequest(changeKey, "ChangeRequest")
			Return setResponse()
		End Function

		''' <summary>
		''' Deletes a spec sheet version and echoes both keys back. When a revised sheet key is
		''' given, that sheet is reloaded and sent as approvedSpecSheet so the client can show it in
		''' place of the removed one.
		''' </summary>
		Function deleteSpec(ByVal request As ASObject) As ASObject
			If initRequest(request) = False Then Return response
			Dim specSheetKey As Long
			Dim revisedSpecSheetKey As Long

			specSheetKey = OverrideBlank(parms.Item("specSheetKey"), 0)
			revisedSpecSheetKey = OverrideBlank(parms.Item("revisedSpecSheetKey"), 0)

			d.RemoveParameters(False)
			d.AddParameter("@SpecSheetKey", specSheetKey)
			d.AddParameter("@UserKey", userKey)
			d.ExecNonQuery("sptSpecSheetVersionDelete")

			data("removeSpecSheetKey") = specSheetKey
			data("revisedSpecSheetKey") = revisedSpecSheetKey

			Dim approvedSheet As ASObject = Nothing
			' A revisedSpecSheetKey of 0 or less leaves approvedSpecSheet out of data.
			If revisedSpecSheetKey > 0 Then
				approvedSheet = loadSpecSheet(revisedSpecSheetKey)
				data("approvedSpecSheet") = approvedSheet
			End If
			Return setResponse()
		End Function

		''' <summary>
		''' Fills data "specs" with every spec sheet of an entity. Each sheet gets IsRevised 0 and
		''' its own saved custom field values. addSpec passes a change key with "ChangeRequest",
		''' while updateData passes the project or campaign key with its entity name.
		''' </summary>
		Private Sub getSpecsForChangeRequest(ByVal entityKey As Long, ByVal entity As String)

			d.RemoveParameters(False)
			d.AddParameter("@Entity", entity)
			d.AddParameter("@EntityKey", entityKey)
			d.AddParameter("@UserKey", userKey)

			Dim table As DataTable = d.ExecuteDataTable("sptSpecSheetGetList")
			Dim cf As CFManager
			Dim ro As ASObject
			Dim myList As ArrayList

			cf = New CFManager
			myList = New ArrayList
			Dim myRevisedList As New ArrayList
			For Each r As DataRow In table.Rows
				ro = New ASObject
				ro = u.getASObjectFromDataRow(r)
				ro("IsRevised") = 0
				ro("CF") = cf.loadCF(r("FieldSetKey"), OverrideNull(r("CustomFieldKey"), 0), False, userKey)
				myList.Add(ro)
			Next

			data("specs") = myList.ToArray()

		End Sub
		''' <summary>
		''' Reads a single change definition row as an ASObject. initEdit reads
		''' UseDefaultNameAndEmail and FieldSetKey from it.
		''' </summary>
		Private Function getChangeDefInfo(ByVal changeDefKey As Long) As ASObject
			d.RemoveParameters(False)
			d.AddParameter("@ChangeDefKey", changeDefKey)
			Return getASObjectFromDataRow(d.ExecuteDataRow("sptChangeDefGet"))
		End Function

		Private Function getSpecsForDef(ByVal changeDefKey As Long) As DataTable
			d.RemoveParameters(False)
			d.AddParameter("@ChangeDefKey", changeDefKey)
			Return d.ExecuteDataTable("sptChangeDefSpecGetList")
		End Function

		''' <summary>
		''' Sets data "valid" to True only when entityKey is positive and no change request for that
		''' entity has Status below 4. Any entity other than "Project" is counted against campaigns.
		''' </summary>
		Function validEntity(ByVal request As ASObject) As ASObject
			If initRequest(request) = False Then Return response

			Dim isValid As Boolean = False
			Dim entityKey As Long
			Dim entity As String
			Dim sql As String = ""
			Dim openChangeRequestCount As Integer = 0

			entityKey = OverrideBlank(parms.Item("entityKey"), 0)
			entity = OverrideBlank(parms.Item("entity"), "")

			' Example: a project with one change in status 2 counts 1, so valid stays False. An
			' entityKey of 0 skips the query and also returns False.
			If entityKey > 0 Then
				d.RemoveParameters(False)

				If entity = "Project" Then
					sql = "Select Count(*) From tChange (nolock) where EntityKey = " + entityKey.ToString + " And Entity = 'Project' And Status < 4"
				Else
					sql = "Select Count(*) From tChange (nolock) where EntityKey = " + entityKey.ToString + " And Entity = 'Campaign' And Status < 4"
				End If
				openChangeRequestCount = d.ExecScalar(CommandType.Text, sql)

				If openChangeRequestCount = 0 Then isValid = True
			End If

			data("valid") = isValid

			Return SetResponse()
		End Function

		''' <summary>
		''' Inserts or updates a change request and its custom fields. On insert, it also snapshots
		''' the entity's custom fields and reloads its spec sheets. The response always carries
		''' changeKey and newVersionNumber.
		''' </summary>
		Function updateData(ByVal request As ASObject) As ASObject
			If initRequest(request) = False Then Return response
			Dim changeReq As Object
			changeReq = parms.Item("changeReq")
			Dim changeKey As Long, entityKey As Long, clientKey As Long, customFieldKey As Long, entityCustomFieldKey As Long
			Dim entity As String
			changeKey = OverrideBlank(changeReq("ChangeKey"), 0)
			entityKey = OverrideBlank(changeReq("EntityKey"), 0)
			entity = OverrideBlank(changeReq("Entity"), "")

			Dim newEntityRecord As Boolean = True
			Dim cRow As DataRow = Nothing

			clientKey = OverrideBlank(changeReq("ClientKey"), 0)
			' An empty entity returns at once with changeKey -9999, before any validation or
			' write.
			If entity.Length = 0 Then
				response("changeKey") = -9999
				Return SetResponse()
			End If

			' The looked-up client is used only by the insert below. The update passes ClientKey
			' exactly as it arrived in changeReq.
			If entity = "Campaign" And clientKey = 0 Then
				'on adds via API CampaignPlan process - client most likely will not be included - look it up here
				Dim cMP As DataRow
				cMP = GetCampaignRow(entityKey)
				clientKey = OverrideBlank(cMP("ClientKey"), 0)
			End If
			Dim cf = New CFManager
			' Set before validation, so a failed validation with a positive ChangeKey still counts
			' as an existing record.
			If changeKey > 0 Then newEntityRecord = False
			' When validation fails, nothing is written. The response keeps the ChangeKey as sent
			' and newVersionNumber 0, because cRow stays Nothing.
			If cf.validate(changeReq("CF")) Then
				If changeKey > 0 Then

					If checkAccess("tChange", changeKey) = False Then Return setResponseAccessDenied()
					d.RemoveParameters(False)
					d.AddParameter("@ChangeKey", changeKey)
					d.AddParameter("@UserKey", userKey)
					d.AddParameter("@CompanyKey", companyKey)
					d.AddParameter("@ClientKey", OverrideBlank(changeReq("ClientKey"), 0))
					d.AddParameter("@Subject", OverrideBlank(changeReq("Subject")))
					d.AddParameter("@Description", OverrideBlank(changeReq("Description")))
					d.AddParameter("@Entity", OverrideBlank(changeReq("Entity")))
					d.AddParameter("@EntityKey", OverrideBlank(changeReq("EntityKey"), 0))
					d.AddParameter("@Status", OverrideBlank(changeReq("Status"), 1))
					d.AddParameter("@DateCompleted", DBNull.Value)
					d.AddParameter("@RequestedBy", OverrideBlank(changeReq("RequestedBy")))
					d.AddParameter("@RequestedByKey", OverrideBlank(changeReq("RequestedByKey"), 0))
					d.AddParameter("@NotifyEmail", OverrideBlank(changeReq("NotifyEmail")))
					d.AddParameter("@AttachmentFolder", OverrideBlank(changeReq("AttachmentFolder")))
					d.ExecNonQuery("sptChangeUpdate")
					' Only a return of -1 stops here, with error code "-2". Other negative returns
					' go on to reload the row and log the update.
					If d.ReturnValue < 0 Then
						' stored procedure returned an error
						If d.ReturnValue = -1 Then
							' this entity has been updated by someone else. 
							appendError("-2", "row")
							Return setResponse()
						End If
					End If
					cRow = GetChangeRequestRow(changeKey)
					' The version number is read from the row reloaded after the update, so the
					' log matches what was just saved.
					LogEvent(companyKey, userKey, "Change Request", changeKey, "Updated", 0, "This change request was updated.", cRow("VersionNumber").ToString(), , 0)
				Else

					d.RemoveParameters(False)
					d.AddParameter("@CompanyKey", companyKey)
					d.AddParameter("@ClientKey", clientKey)
					d.AddParameter("@Subject", OverrideBlank(changeReq("Subject")))
					d.AddParameter("@Description", OverrideBlank(changeReq("Description")))
					d.AddParameter("@ChangeDefKey", OverrideBlank(changeReq("ChangeDefKey")))
					d.AddParameter("@CustomFieldKey", 0)
					d.AddParameter("@EntityCustomFieldKey", 0)
					d.AddParameter("@Entity", OverrideBlank(changeReq("Entity")))
					d.AddParameter("@EntityKey", OverrideBlank(changeReq("EntityKey"), 0))
					d.AddParameter("@Status", 1)
					d.AddParameter("@RequestedBy", OverrideBlank(changeReq("RequestedBy")))
					d.AddParameter("@RequestedByKey", OverrideBlank(changeReq("RequestedByKey"), 0))
					d.AddParameter("@NotifyEmail", OverrideBlank(changeReq("NotifyEmail")))
					d.AddParameter("@AttachmentFolder", OverrideBlank(changeReq("AttachmentFolder")))
					' Output parameter holding the new change's key, read back once the insert
					' succeeds.
					d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
					d.ExecNonQuery("sptChangeInsert")
					' Any recorded error returns before the identity is read, so no custom fields
					' are saved for a failed insert.
					If d.ErrorCount = 0 Then
						If d.ReturnValue < 0 Then
							' stored procedure returned an error
							If d.ReturnValue = -1 Then
								' this entity has been updated by someone else. 
								appendError("-1", "row")
								Return setResponse()
							End If
						End If
					Else
						Return setResponse()
					End If
					' From here on, changeKey is the new record's key, which the custom field save
					' and the entity snapshot are tied to.
					changeKey = d.GetParameterValue("@oIdentity")
					cRow = GetChangeRequestRow(changeKey)
					LogEvent(companyKey, userKey, "Change Request", changeKey, "Created", 0, "This change request was created.", "1", , 0)
				End If

				' Saves the change's own custom fields as type "Change". Its key is returned to
				' the client only when positive.
				customFieldKey = cf.save(changeReq("CF"), "Change", changeKey, userKey)

				'log cf updates.
				If newEntityRecord = False Then
					' Each value the save reports as changed gets its own log entry, tagged with
					' the version just loaded.
					For Each s As String In cf.ChangedValues
						LogEvent(companyKey, userKey, "Change Request", changeKey, "CF_Field Updated", 0, s, cRow("VersionNumber"), , 0)
					Next
				Else
					'new entity record - we have to push the entity object too (Project, Campaign)
					Dim entityDetail As ASObject
					' Must run after the insert, because the snapshot is saved against the new
					' changeKey.
					entityDetail = loadSelectedEntity(entity, entityKey, changeKey)
					entityCustomFieldKey = entityDetail("CustomFieldKey")
					data("entityDetail") = entityDetail
					' Called with the entity, not the change, so data "specs" holds that project's
					' or campaign's spec sheets.
					getSpecsForChangeRequest(entityKey, entity)
				End If
			Else
				'validation errors will need to be mapped to the view
				For Each e As ASObject In cf.errors
					appendError(e("message"), "row")
				Next
			End If

			' Stays 0 whenever no change row was reloaded.
			Dim newVersionNumber As Integer
			If cRow IsNot Nothing Then
				newVersionNumber = cRow("VersionNumber")
			End If
			' These keys are added only when positive, so clients must treat them as optional.
			If customFieldKey > 0 Then
				response("customFieldKey") = customFieldKey
			End If

			If entityCustomFieldKey > 0 Then
				response("entityCustomFieldKey") = entityCustomFieldKey
			End If

			response("newVersionNumber") = newVersionNumber
			response("changeKey") = changeKey
			Return SetResponse()
		End Function

		''' <summary>
		''' Validates and saves the change's snapshot of entity custom fields as type
		''' "ChangeEntity". It needs access to the change. The entity payload is read from the parms
		''' entry named entiyDetail, so callers must send that exact key.
		''' </summary>
		Function updateEntityData(ByVal request As ASObject) As ASObject
			If initRequest(request) = False Then Return response
			Dim changeReq As Object, entityDetail As Object
			Dim changeKey As Long
			Dim cf As CFManager


			changeReq = parms.Item("changeReq")
			entityDetail = parms.Item("entiyDetail")

			changeKey = OverrideBlank(changeReq("ChangeKey"), 0)
			If checkAccess("tChange", changeKey) = False Then Return setResponseAccessDenied()
			cf = New CFManager
			If cf.validate(entityDetail("CF")) Then
				cf.save(entityDetail("CF"), "ChangeEntity", changeKey, userKey)

			Else 'validation errors will need to be mapped to the view
				For Each e As ASObject In cf.errors
					appendError(e("message"), "row")
				Next
			End If
			response("changeKey") = changeKey
			Return SetResponse()
		End Function

		''' <summary>
		''' Saves a spec sheet through a single procedure. A positive SpecSheetKey means an update
		''' of that sheet, and anything else inserts a new one. It then saves the sheet's custom
		''' fields and logs what changed.
		''' </summary>
		Function updateSpec(ByVal request As ASObject) As ASObject
			If initRequest(request) = False Then Return response
			Dim newSpecData As Object
			Dim entity As String
			Dim entityKey As Long
			Dim revised As Boolean
			Dim specSheetKey As Long
			Dim SpecId As String = String.Empty
			Dim FullSpecID As String = String.Empty
			Dim LogDesc As String = String.Empty
			Dim LogNotes As String = String.Empty
			Dim newRevised As Boolean = True
			Dim notChanged As Boolean = False

			newSpecData = parms.Item("newSpecData")
			entity = OverrideBlank(parms.Item("entity"))
			entityKey = OverrideBlank(parms.Item("entityKey"), 0)
			revised = OverrideBlank(parms.Item("revised"), False)
			specSheetKey = OverrideBlank(newSpecData("SpecSheetKey"), 0)

			Dim rEntity As DataRow
			Dim oldSpec As ASObject = Nothing
			Dim newSpec As ASObject = Nothing
			Dim revisedSpec As ASObject = Nothing

			' For updates, the revised flag from the caller is dropped, and the stored sheet is
			' kept so the Subject and Description comparison below can use it.
			If specSheetKey > 0 Then 'if there is a SpecSheet key - then this is an update (and NOT an Add or Revision)
				revised = False
				newRevised = False
				d.RemoveParameters(False)
				d.AddParameter("@SpecSheetKey", specSheetKey)
				oldSpec = d.ExecuteASObject("sptSpecSheetGet")
			End If

			Dim cf As New CFManager

			' On validation failure nothing is saved. The custom field errors are returned twice,
			' as the list apiErrors and as the array errors.
			If cf.validate(newSpecData("CF")) Then
				d.RemoveParameters(False)
				d.AddParameter("@SpecSheetKey", specSheetKey)
				d.AddParameter("@Subject", DBValue(OverrideBlank(newSpecData("Subject"))))
				d.AddParameter("@Description", DBValue(OverrideBlank(newSpecData("Description"))))
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@Entity", entity)
				d.AddParameter("@EntityKey", entityKey)
				d.AddParameter("@FieldSetKey", OverrideBlank(newSpecData("FieldSetKey"), 0))
				d.AddParameter("@CustomFieldKey", OverrideBlank(newSpecData("CustomFieldKey"), 0))
				d.AddParameter("@ChangeKey", OverrideBlank(newSpecData("ChangeKey"), 0))
				d.AddParameter("@RevisedSpecSheetKey", OverrideBlank(newSpecData("RevisedSpecSheetKey"), 0))

				d.ExecNonQuery("sptSpecSheetChangeUpdate")
				' The procedure's return value is taken as the saved sheet's key. Zero or less is
				' treated as a failed save.
				data("specSheetKey") = d.ReturnValue

				If data("specSheetKey") <= 0 Then
					appendError("|0|There was an error updating this Specification|", "row") ' TEXTRES
				Else

					Dim customFieldKey As Long
					customFieldKey = cf.save(newSpecData("CF"), "Spec", data("specSheetKey"), userKey)
					data("newSpecSheetCustomFieldKey") = customFieldKey
					data("revisedSpecSheetKey") = OverrideBlank(newSpecData("RevisedSpecSheetKey"), 0)

					' Insert path. The new sheet is sent as specNew. The caller's revised flag
					' only changes the event name and notes, and adds the same object as
					' specRevised.
					If newRevised = True Then
						data("justUpdate") = False
						newSpec = loadSpecSheet(data("specSheetKey"))
						revisedSpec = newSpec
						data("specNew") = newSpec
						SpecId = OverrideBlank(newSpec("SpecID"))
						FullSpecID = OverrideBlank(newSpec("FullSpecID"))
						LogNotes = "Spec Sheet Change Request Inserted - ID " + FullSpecID + " - " + OverrideBlank(newSpecData("Subject"))
						Dim EventDesc As String = "Spec Sheet Inserted"
						If revised = True Then 'already revised - this Legacy - mistake here on originating logic.
							data("specRevised") = revisedSpec
							SpecId = OverrideBlank(revisedSpec("SpecID"))
							FullSpecID = OverrideBlank(revisedSpec("FullSpecID"))
							EventDesc = "Spec Sheet Revised"
							LogNotes = "Spec Sheet Revised - ID " + FullSpecID + " - " + OverrideBlank(newSpecData("Subject"))
						End If
						' Project events pass entityKey as the sixth LogEvent argument, while
						' campaign events pass 0 there and entityKey last. Any other entity logs
						' nothing.
						If entity = "Project" Then
							rEntity = GetProjectRow(entityKey)
							LogDesc = OverrideBlank(rEntity("ProjectNumber")) & "  -  " & OverrideBlank(rEntity("ProjectName"))
							LogEvent(companyKey, userKey, "Spec Sheets", CType(data("specSheetKey"), Long), EventDesc, entityKey, LogNotes, LogDesc, , 0)
						End If

						If entity = "Campaign" Then
							Dim cmpRow As datarow
							cmpRow = GetCampaignRow(entityKey)
							LogDesc = OverrideBlank(cmpRow("CampaignID"))
							LogEvent(companyKey, userKey, "Spec Sheets", CType(data("specSheetKey"), Long), _
									 EventDesc, 0, LogNotes, LogDesc, , entityKey)

						End If

					Else
						' saving existing spec. There was no revision made.
						revisedSpec = loadSpecSheet(data("specSheetKey"))
						' Update path. The reloaded sheet goes back as specRevised, and justUpdate
						' True tells the client no new sheet was created.
						data("specRevised") = revisedSpec
						data("justUpdate") = True
						SpecId = OverrideBlank(oldSpec("SpecID"))
						FullSpecID = OverrideBlank(oldSpec("FullSpecID"))

						' Compares against the top-level parms Subject and Description, not the
						' values inside newSpecData. For example, a stored Subject "A" and parms
						' Subject "B" log "Subject changed to: 'B' from 'A'".
						If OverrideBlank(oldSpec("Subject")) <> OverrideBlank(parms.Item("Subject")) Then
							notChanged = True 'something was updated on the header/other tabs - not the spec sheet tab
							LogNotes = "Spec Sheet Revised Updated - ID " & FullSpecID & " - Subject changed to: '" & OverrideBlank(parms.Item("Subject")) & "' from '" & OverrideBlank(oldSpec("Subject")) & "'"
							LogEvent(companyKey, userKey, "Spec Sheets", specSheetKey, "Spec Sheet Updated", 0, LogNotes, SpecId, , 0)
						End If
						If OverrideBlank(oldSpec("Description")) <> OverrideBlank(parms.Item("Description")) Then
							notChanged = True 'something was updated on the header/other tabs - not the spec sheet tab
							LogNotes = "Spec Sheet Revised Updated - ID " & FullSpecID & " - " & OverrideBlank(oldSpec("Subject")) & " - Description changed to: '" & OverrideBlank(parms.Item("Description")) & "' from '" & OverrideBlank(oldSpec("Description")) & "'"
							LogEvent(companyKey, userKey, "Spec Sheets", specSheetKey, "Spec Sheet Updated", 0, LogNotes, SpecId, , 0)
						End If

					End If
				End If
			Else
				response("apiErrors") = cf.errors
				response("errors") = cf.errors.ToArray()
			End If

			Return SetResponse()
		End Function

		''' <summary>
		''' Needs access to the change and every required spec sheet field filled in. It then hands
		''' the same request to the project change handler's sendForApproval, reloads the change,
		''' and reports whether it was auto-approved.
		''' </summary>
		Function submit(ByVal request As ASObject) As ASObject
			If initRequest(request) = False Then Return response

			Dim changeKey As Long
			Dim entity As String
			changeKey = OverrideBlank(parms.Item("changeRequest")("ChangeKey"), 0)
			entity = OverrideBlank(parms.Item("changeRequest")("Entity"), "")

			If checkAccess("tChange", changeKey) = False Then Return setResponseAccessDenied()

			' An incomplete spec sheet stops the submit before anything is sent for approval.
			If specSheetComplete(changeKey, entity) = False Then
				appendError("All required Spec Sheet fields must be completed prior to submitting for Approval.", "row") 'TEXTRES
				Return setResponse()
			Else
				Dim approvers As String
				' submit for approval.
				'This submission here checks to see if the requestBy field matches a person(s) that can adavance the approval automatically
				' if they match - then just consider the user the approver.
				' if NOT - send an email to the Account Team on the Entity

				Dim ra = New RemoteObjectRequest(request)

				' This local response holds the other handler's reply. The error check reads it,
				' while appendError and SetResponse below act on this handler's own state.
				Dim c As New WJAPP.Modules.Projects.Change
				Dim response As ASObject
				Dim autoApproved As Boolean

				response = c.sendForApproval(ra)
				' Defaults to False when the other handler's data has no autoApproved value.
				autoApproved = OverrideBlank(response("data")("autoApproved"), False)

				' Errors from the approval call are reduced to the single code "-300". The change
				' is still reloaded and returned.
				If responseErrorsExist(response) Then
					appendError("-300", "row")
				End If

				d.RemoveParameters(False)
				d.AddParameter("@ChangeKey", changeKey)
				data("changeData") = d.ExecuteASObject("sptChangeGet")

				data("autoApproved") = autoApproved
				Return SetResponse()
			End If

		End Function
		''' <summary>
		''' Returns True unless some spec sheet on the change is missing a value for an active
		''' required field in its own field set. A field with DisplayWhen = 1 counts only when the
		''' value of its controlling field equals DisplayWhenValue. A change with no spec sheets is
		''' complete.
		''' </summary>
		Private Function specSheetComplete(ByVal changeKey As Long, ByVal entity As String) As Boolean
			Dim sql = "IF EXISTS (select ss.SpecSheetKey " & vbCrLf
			sql += "             from tSpecSheet ss (nolock) INNER JOIN tFieldSet fs (nolock) on fs.FieldSetKey    = ss.FieldSetKey and " & vbCrLf
			sql += "                                                            fs.OwnerEntityKey = " & companyKey & " " & vbCrLf
			sql += "                                INNER JOIN tFieldDef fd (nolock) on fd.OwnerEntityKey = fs.OwnerEntityKey and " & vbCrLf
			sql += "                                                          fd.AssociatedEntity = fs.AssociatedEntity COLLATE DATABASE_DEFAULT " & vbCrLf
			sql += "                                 LEFT JOIN tFieldValue fv (nolock) on fv.ObjectFieldSetKey = ss.CustomFieldKey and " & vbCrLf
			sql += "                                                                    fv.FieldDefKey = fd.FieldDefKey " & vbCrLf
			sql += "                                 Left Join tFieldValue fv2 (nolock) on fv2.ObjectFieldSetKey = ss.CustomFieldKey and " & vbCrLf
			sql += "                                                               fv2.FieldDefKey = fd.DisplayWhenFieldDefKey " & vbCrLf
			sql += "                                INNER JOIN tFieldSetField fsf (nolock) on fsf.FieldSetKey = fs.FieldSetKey and " & vbCrLf
			sql += "                                                                  fsf.FieldDefKey = fd.FieldDefKey " & vbCrLf
			sql += "            where ss.ChangeKey = '" & changeKey & "'" & vbCrLf
			sql += "              and fv.FieldValue is null " & vbCrLf
			sql += "              and fd.Active = 1 " & vbCrLf
			sql += "              and fd.Required = 1 " & vbCrLf
			' Example: a required field shown only when another field equals "Print" does not
			' block submission when that field holds "Web".
			sql += "              and ((fd.DisplayWhen <> 1) " & vbCrLf
			sql += "               or  (fd.DisplayWhen = 1 " & vbCrLf
			sql += "              and   fd.DisplayWhenValue = fv2.FieldValue))) " & vbCrLf
			sql += "   select 0 as [Complete] " & vbCrLf
			sql += "ELSE " & vbCrLf
			sql += "   Select 1 As [Complete] " & vbCrLf

			d.RemoveParameters(False)
			Dim retVal As Integer = d.ExecScalar(CommandType.Text, sql)

			' The query yields 1 when no missing value is found. Any other result, including 0,
			' means incomplete.
			If retVal = 1 Then
				Return True
			Else
				Return False
			End If
		End Function
	End Class
End Namespace
