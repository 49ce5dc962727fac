' Serves the client side of a project request over remote calls. Each public method first calls
' initRequest, checks access and runs stored procedures through the shared data helper d. It then
' returns the inherited response, filled from the data collection. initAdd and initEdit load setup
' for a new request, and initEdit moves the due date forward by a count of working days that skips
' weekends and blockout dates. updateData inserts or updates the request and its custom fields.
' The spec-sheet methods add, copy, delete, reorder and load the sheets attached to a request, and
' most return the refreshed list from getSpecsForRequest. submit checks required spec fields,
' stores billing splits, can recompute the due date, and passes the request to the projects
' module's approval routine.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.RemoteObjectHandler
Imports WJAPP.Framework.LookupUtils
Imports GALTEVIO.Framework.CommonFunctions.ListManager
Imports GALTEVIO.Framework.CommonFunctions
Imports WJAPP.Modules.Projects
Imports GALTEVIO.Framework.ControlFactory

Namespace WJAPP.Modules.Client
	''' <summary>
	''' Every entry point depends on the inherited state that initRequest fills (parms, data,
	''' response, companyKey, userKey, clientCompanyKey), so initRequest must run before anything
	''' else in a call.
	''' </summary>
	Public Class Request
		Inherits GALTEVIO.Framework.RemoteObjectHandler

		''' <summary>
		''' Ignores the caller's validateClientLogin and always passes True, so every method here
		''' requires a client login as well as the ticket check.
		''' </summary>
		Public Overrides Function initRequest(ByVal request As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
			Return MyBase.initRequest(request, validateTicket, True)
		End Function

		Public Function initAdd(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			' When initRequest fails, the base class has already filled response, so it is
			' returned unchanged.
			If Not initRequest(request) Then Return response
			If Not checkAccess("", 0, "client_pradd,pr_addrequests") Then Return setResponseAccessDenied()

			' The setup package, with the listed preference names, is only built when the caller
			' has not marked it as already loaded, which keeps it out of repeated calls.
			If Not loaded("loaded") Then
				packageSetup(data, "", "", "RequireCampaignProjectClientMatch,SplitBilling,SplitBillingClientVisible,RequireProducts,RequireDivisions,ProjectNumStyle")
			End If


			With d
				.RemoveParameters(False)
				.AddParameter("@CompanyKey", companyKey)
				.AddParameter("@Active", 1)
				.AddParameter("@UserKey", userKey)
				' Returns only active request definitions that this user may access within the
				' company, added to the response as an unnamed table.
				addTable(.ExecuteDataTable("sptRequestDefGetListAccess"))
			End With

			Return setResponse()
		End Function

		Public Function initEdit(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			' A missing or blank requestDefKey becomes 0, and the access check below then runs
			' against tRequestDef key 0.
			Dim requestDefKey As Int64 = OverrideBlank(parms("requestDefKey"), 0)

			If Not checkAccess("tRequestDef", requestDefKey, "client_pradd,pr_addrequests,client_praddnewspec") Then Return setResponseAccessDenied()

			If Not loaded("loaded") Then

				' This package also includes the edit view settings and the tDeliverableType list.
				' It is skipped on reloads, the same as in initAdd.
				packageSetup(data, "", "", "RequestExtendDueDate,RequireProducts,RequireDivisions,EmployeePrimaryContact", "projectRequestEdit", "tDeliverableType")
				GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)

			End If

			Dim cffm As New CFManager

			' The definition row becomes the projReq object sent to the client, and the steps
			' below add default values to it before it is stored in data.
			Dim projReq As com.TheSilentGroup.Fluorine.ASObject = getRequestDefInfo(requestDefKey)

			projReq("RequestDefKey") = requestDefKey

			' If the definition asks for default name and email, the requester fields are filled
			' from the cached user row. If the row is not in the cache, the fields stay as the
			' definition returned them.
			If OverrideNull(projReq("UseDefaultNameAndEmail"), 0) = 1 Then
				Dim userRow As DataRow = fullCacheFuncs.GetUserRow(userKey)
				If Not userRow Is Nothing Then
					projReq("RequestedByKey") = userKey
					projReq("RequestedBy") = OverrideNull(userRow("FirstName")) + " " + OverrideNull(userRow("LastName"))
					projReq("NotifyEmail") = OverrideNull(userRow("Email"))
				End If
			End If

			' A clientCompanyKey above 0 ties the caller to a client company, so the client fields
			' are filled from the cached company row.
			If clientCompanyKey > 0 Then
				projReq("ClientKey") = clientCompanyKey

				Dim companyRow As DataRow = fullCacheFuncs.GetCompanyRow(clientCompanyKey)

				If Not companyRow Is Nothing Then
					projReq("ClientID") = OverrideNull(companyRow("CustomerID"))
					projReq("ClientName") = OverrideNull(companyRow("CompanyName"))
					projReq("DoNotUse") = OverrideNull(companyRow("DoNotUse"))
				End If

				' A company with a parent gets that parent's key. A company flagged ParentCompany
				' = 1 with no parent key gets its own CompanyKey. For example, company 42 flagged
				' as parent gives 42, and company 43 whose parent is 42 also gives 42.
				If Not companyRow Is Nothing AndAlso (OverrideNull(companyRow("ParentCompany"), 0) = 1 Or OverrideNull(companyRow("ParentCompanyKey"), 0) > 0) Then

					projReq("ParentCompanyKey") = OverrideNull(companyRow("ParentCompanyKey"), companyRow("CompanyKey"))

				End If

			End If

			' Key 0 loads an empty custom-field set for the definition's field set, ready for new
			' values.
			projReq("CF") = cffm.loadCF(projReq("FieldSetKey"), 0, False, userKey)

			data("projReq") = projReq

			Dim specs As Array = getArrayFromDataTable(getSpecsForDef(requestDefKey))

			Dim spec As com.TheSilentGroup.Fluorine.ASObject

			For Each spec In specs
				' Definition specs get a negative SKey, so RequestDefSpecKey 15 becomes -15. This
				' keeps them apart from saved spec sheets, whose SKey is the positive SpecSheetKey
				' (see getSpecsForRequest).
				spec("SKey") = OverrideBlank(spec("RequestDefSpecKey"), 0) * -1
			Next

			data("specs") = specs

			Dim dDate As Date

			' The due date is only set when the definition requires a minimum number of days.
			If projReq("MinDays") > 0 Then
				dDate = Today.AddDays(projReq("MinDays"))

				Dim cfm As New ListManager
				cfm.companyKey = companyKey
				cfm.userKey = userKey

				' Blockout dates are only filtered when the schedule cache exists. Otherwise the
				' else branch counts plain weekdays.
				Dim blockout As BlockoutDays = cfm.getBlockOutOnScheduleAll(False, True, Nothing, Nothing, Nothing, True, "Client/Request/initEdit")

				If blockout.cacheExists Then

					Dim view As DataView = blockout.blockoutCache.DefaultView
					' Only rows whose UserKey is -1 are used as blockout dates.
					view.RowFilter = "UserKey = -1"

					' Holds the distinct CalendarDate strings. Each candidate day is looked up by
					' the string from cfm.getDayFormat, so both must use the same text format.
					Dim h As New Hashtable

					For Each blackRow As DataRowView In view

						Dim bDate As String = OverrideNull(blackRow.Item("CalendarDate"))

						If Not h.Contains(bDate) Then h.Add(bDate, bDate)

					Next

					Dim cnt As Integer = 0

					dDate = Today

					Dim loop_cntr As Integer = 0

					' Counts forward from tomorrow, adding one for each weekday that is not a
					' blockout date, until MinDays is reached. Example: today is Friday and
					' MinDays is 2. Saturday and Sunday are skipped, Monday counts 1 and Tuesday
					' counts 2, so the result is Tuesday. If Monday were a blockout date, the
					' result would be Wednesday. The 500-pass limit ends the loop even if that
					' many days never qualify, leaving dDate at the last day tried.
					While cnt < projReq("MinDays") And loop_cntr < 500

						loop_cntr = loop_cntr + 1

						dDate = dDate.AddDays(1)
						If Not dDate.DayOfWeek = DayOfWeek.Saturday And Not dDate.DayOfWeek = DayOfWeek.Sunday Then

							Dim dFormat As String = cfm.getDayFormat(dDate)
							If Not h.Contains(dFormat) Then cnt = cnt + 1

						End If


					End While

				Else

					Dim cnt As Integer = 0

					dDate = Today

					Dim loop_cntr As Integer = 0

					' Same count as above, but with no blockout lookup, so only Saturdays and
					' Sundays are skipped.
					While cnt < projReq("MinDays") And loop_cntr < 500

						loop_cntr = loop_cntr + 1

						dDate = dDate.AddDays(1)
						If Not dDate.DayOfWeek = DayOfWeek.Saturday And Not dDate.DayOfWeek = DayOfWeek.Sunday Then

							Dim dFormat As String = cfm.getDayFormat(dDate)

							cnt = cnt + 1

						End If


					End While

				End If

				' The computed date is sent both as the request's due date and as minDate.
				projReq("DueDate") = dDate
				data("minDate") = dDate
			End If

			Return setResponse()
		End Function

		''' <summary>
		''' Returns the specs defined for a request definition. initEdit turns them into the initial
		''' spec list with negative SKeys.
		''' </summary>
		Private Function getSpecsForDef(ByVal requestDefKey As Int64) As DataTable
			With d
				.RemoveParameters(False)
				.AddParameter("@RequestDefKey", requestDefKey)
				Return .ExecuteDataTable("sptRequestDefSpecGetList")
			End With
		End Function

		''' <summary>
		''' This public overload reads requestKey from parms (blank becomes 0) and calls the private
		''' Int64 overload.
		''' </summary>
		Public Function getSpecsForRequest(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			Dim requestKey As Int64 = OverrideBlank(parms("requestKey"), 0)

			data("table") = getSpecsForRequest(requestKey)

			Return setResponse()
		End Function

		''' <summary>
		''' Lists the spec sheets attached to one project request. SKey is copied from SpecSheetKey,
		''' so saved sheets always carry positive keys. Most spec-sheet methods below call this to
		''' return the refreshed list.
		''' </summary>
		Private Function getSpecsForRequest(ByVal requestKey As Int64) As Array

			With d
				.RemoveParameters(False)
				.AddParameter("@Entity", "ProjectRequest")
				.AddParameter("@EntityKey", requestKey)
				Dim t_array As Array = getArrayFromDataTable(d.ExecuteDataTable("sptSpecSheetGetList"))

				Dim item As com.TheSilentGroup.Fluorine.ASObject

				For Each item In t_array
					item("SKey") = item("SpecSheetKey")
				Next

				Return t_array
			End With
		End Function

		''' <summary>
		''' Lists the company's active field sets for the "Spec" entity, each with an empty
		''' custom-field set, so the client can choose a spec sheet type to add.
		''' </summary>
		Public Function getAddSpecList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			Dim dt As DataTable

			With d
				.RemoveParameters(False)
				.AddParameter("@OwnerEntityKey", companyKey)
				.AddParameter("@AssociatedEntity", "Spec")
				.AddParameter("@Active", 1)

				dt = .ExecuteDataTable("spCF_tFieldSetGetList")

			End With

			Dim cfm As New CFManager

			Dim al As New ArrayList

			Dim row As DataRow
			Dim item As com.TheSilentGroup.Fluorine.ASObject

			' Add each specification to an arraylist

			For Each row In dt.Rows

				item = New com.TheSilentGroup.Fluorine.ASObject()

				item = getASObjectFromDataRow(row)

				' Each entry gets an empty custom-field set (key 0) built from its own field set.
				item("CF") = cfm.loadCF(row("FieldSetKey"), 0, False, userKey)

				al.Add(item)

			Next

			data("table") = al.ToArray

			Return setResponse()
		End Function

		''' <summary>
		''' Like getAddSpecList, but limited to the specs allowed by the given request definition.
		''' CLng needs requestDefKey to be present and numeric.
		''' </summary>
		Public Function getAvailableSpecList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			Dim requestDefKey As Int64 = CLng(parms("requestDefKey"))

			Dim dt As DataTable

			With d
				.RemoveParameters(False)
				.AddParameter("@RequestDefKey", requestDefKey)
				dt = .ExecuteDataTable("sptRequestDefListSpecGet")
			End With

			Dim cfm As New CFManager

			Dim al As New ArrayList

			Dim row As DataRow
			Dim item As com.TheSilentGroup.Fluorine.ASObject

			' Add each specification to an arraylist

			For Each row In dt.Rows

				item = New com.TheSilentGroup.Fluorine.ASObject()

				item = getASObjectFromDataRow(row)

				item("CF") = cfm.loadCF(row("FieldSetKey"), 0, False, userKey)

				al.Add(item)

			Next

			data("table") = al.ToArray

			Return setResponse()
		End Function

		Public Function getAvailableTypeList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			' Returns the request types allowed by the definition, under the "types" key.
			Dim requestDefKey As Int64 = CLng(parms("requestDefKey"))

			With d
				.RemoveParameters(False)
				.AddParameter("@RequestDefKey", requestDefKey)
				addTable(.ExecuteDataTable("sptRequestDefListTypeGet"), "types")
			End With

			Return setResponse()
		End Function

		''' <summary>
		''' Loads one spec sheet by key. Access is checked through its parent request before any
		''' custom-field data is loaded.
		''' </summary>
		Public Function loadSpecSheet(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			Dim specSheet As com.TheSilentGroup.Fluorine.ASObject

			With d
				.RemoveParameters(False)
				.AddParameter("@SpecSheetKey", OverrideBlank(parms("specSheetKey"), 0))
				specSheet = .ExecuteASObject("sptSpecSheetGet")
			End With

			'The specSheet contains a Custom Field even if it is empty. If there are no values that are visible to the user, then set 'CF' to the 
			'blank value returned from the spec sheet. If values exist that the user can change, then set the user changeable values in 'CF' so the view
			'will display the custom field section.

			Dim cfm As New CFManager

			If Not canAccessSpecSheet(specSheet) Then Return setResponseAccessDenied()

			Dim cf As com.TheSilentGroup.Fluorine.ASObject = cfm.loadCF(specSheet("FieldSetKey"), OverrideNull(specSheet("CustomFieldKey"), 0), False, userKey)

			' forceCF starts as True and becomes False as soon as any field whose DisplayType is
			' not 8, 11 or 12 has a non-empty value. Example: an empty text field plus a filled
			' field of DisplayType 12 leaves forceCF True. A sheet with no CustomFieldKey sets it
			' False directly, because cf is already the empty set.
			Dim forceCF As Boolean = True

			If OverrideNull(specSheet("CustomFieldKey"), 0) > 0 Then

				For Each f As Object In cf("fields")

					' Custom-field values are keyed as "f" followed by the FieldDefKey, so
					' FieldDefKey 7 is read from values("f7").
					Dim k As String = "f" & f("FieldDefKey").ToString()

					If f("DisplayType") <> 12 And f("DisplayType") <> 8 And f("DisplayType") <> 11 Then
						If Len(OverrideBlank(cf("values")(k))) <> 0 Then forceCF = False
					End If
				Next

			Else
				forceCF = False
			End If

			If forceCF Then

				specSheet("CF") = cfm.loadCF(specSheet("FieldSetKey"), 0, False, userKey)

			Else

				specSheet("CF") = cf

			End If

			data("specSheet") = specSheet

			Return setResponse()
		End Function

		''' <summary>
		''' Returns the client's active divisions as a lookup list that includes "All" and "Is
		''' Blank" entries. Passing DBNull for the division key does not narrow the list to one
		''' division.
		''' </summary>
		Public Function getClientDivisionList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			Dim clientKey As Int64 = OverrideBlank(parms("ClientKey"), 0)

			'has all active divisions
			With d
				.RemoveParameters(False)
				.AddParameter("@ClientKey", clientKey)
				.AddParameter("@ClientDivisionKey", DBNull.Value)
				Dim divDt As DataTable = .ExecuteDataTable("sptClientDivisionGetActiveList")
				Dim divList As Array = WJAPP.Framework.LookupUtils.packageLookupList(divDt, "DivisionName", "ClientDivisionKey", "", "", "", False, False, 0L, "All", "", "", False, 0L, "Is Blank")
				data.Add("division", divList)
			End With

			' This method and getClientProductList finish with setEndTime and return response
			' directly, not through setResponse.
			setEndTime()

			Return response

		End Function

		Public Function getClientProductList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			Dim clientKey As Int64 = OverrideBlank(parms("ClientKey"), 0)
			' A blank division key becomes 0 and is passed to the product query unchanged.
			Dim clientDivisionKey As Int64 = OverrideBlank(parms("ClientDivisionKey"), 0)

			With d
				.RemoveParameters(False)
				.AddParameter("@ClientKey", clientKey)
				.AddParameter("@ClientDivisionKey", clientDivisionKey)
				dt = .ExecuteDataTable("sptClientProductGetDivisonList")
				Dim prodList As Array = WJAPP.Framework.LookupUtils.packageLookupList(dt, "ProductName", "ClientProductKey", "", "", "", False, False, 0L, "All", "", "", False, 0L, "Is Blank")
				data.Add("product", prodList)
			End With

			setEndTime()

			Return response

		End Function

		''' <summary>
		''' Saves the request header from parms("projReq"). It updates when RequestKey is above 0
		''' and inserts otherwise, then saves the custom fields and returns the request ID and its
		''' spec sheets.
		''' </summary>
		Public Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			Dim projReq As com.TheSilentGroup.Fluorine.ASObject = parms("projReq")

			Dim requestKey As Int64 = OverrideBlank(projReq("RequestKey"), 0)

			Dim isAdd As Boolean = True

			Dim projectRequestRow As DataRow

			Dim cfm As New CFManager

			' isAdd is kept so that per-field change events are only logged for updates.
			If requestKey > 0 Then isAdd = False

			' Custom fields are validated before anything is written. If validation fails, nothing
			' is saved and each CFManager error message is added to the response.
			If cfm.validate(projReq("CF")) Then

				If requestKey > 0 Then

					' An update needs access to the existing tRequest row. An insert instead needs
					' the client key to pass clientKeyAllowed.
					If Not checkAccess("tRequest", requestKey) Then Return setResponseAccessDenied()

					With d
						.RemoveParameters(False)
						.AddParameter("@RequestKey", requestKey)
						.AddParameter("@UserKey", userKey)
						.AddParameter("@CompanyKey", companyKey)

						.AddParameter("@ClientKey", OverrideBlank(projReq("ClientKey"), 0))
						.AddParameter("@RequestedBy", OverrideBlank(projReq("RequestedBy")))
						.AddParameter("@NotifyEmail", OverrideBlank(projReq("NotifyEmail")))
						.AddParameter("@DateCompleted", DBNull.Value)
						.AddParameter("@Subject", OverrideBlank(projReq("Subject")))
						.AddParameter("@ClientProjectNumber", OverrideBlank(projReq("ClientProjectNumber")))
						.AddParameter("@DueDate", DBDateValue(projReq("DueDate")))
						.AddParameter("@ProjectDescription", OverrideBlank(projReq("ProjectDescription")))
						.AddParameter("@CampaignID", OverrideBlank(projReq("CampaignID")))
						.AddParameter("@RequestedByKey", OverrideBlank(projReq("RequestedByKey"), 0))
						.AddParameter("@CampaignSegmentKey", DBValue(projReq("CampaignSegmentKey")))

						.ExecNonQuery("sptRequestUpdate")

						' A return value of -1 from the update procedure adds error code "-2".
						If .ReturnValue < 0 Then
							If .ReturnValue = -1 Then appendError("-2", "row")
						End If

						' The row is read from the cache after the write so that its RequestID
						' goes into the log entry.
						projectRequestRow = fullCacheFuncs.GetProjectRequestRow(requestKey)

						fullCacheFuncs.LogEvent(companyKey, userKey, "Project Request", requestKey, "Updated", 0, "This project request was updated.", projectRequestRow("RequestID"))
					End With


				Else

					If Not clientKeyAllowed(OverrideBlank(projReq("ClientKey"), 0)) Then Return setResponseAccessDenied()

					With d
						.RemoveParameters(False)
						.AddParameter("@CompanyKey", companyKey)
						.AddParameter("@ClientKey", OverrideBlank(projReq("ClientKey"), 0))
						.AddParameter("@RequestDefKey", OverrideBlank(projReq("RequestDefKey"), 0))
						.AddParameter("@CustomFieldKey", OverrideBlank(projReq("CustomFieldKey"), 0))
						.AddParameter("@Prefix", OverrideBlank(projReq("RequestPrefix")))
						' No number is passed. Only the prefix taken from RequestPrefix is sent.
						.AddParameter("@NextNumber", DBNull.Value)
						.AddParameter("@EnteredByKey", userKey)
						.AddParameter("@RequestedBy", OverrideBlank(projReq("RequestedBy")))
						.AddParameter("@NotifyEmail", OverrideBlank(projReq("NotifyEmail")))
						.AddParameter("@DateAdded", Now.ToShortDateString())
						.AddParameter("@Subject", OverrideBlank(projReq("Subject")))
						.AddParameter("@ClientProjectNumber", OverrideBlank(projReq("ClientProjectNumber")))
						.AddParameter("@DueDate", DBDateValue(projReq("DueDate")))
						.AddParameter("@ProjectDescription", OverrideBlank(projReq("ProjectDescription")))
						.AddParameter("@CampaignID", OverrideBlank(projReq("CampaignID")))
						.AddParameter("@RequestedByKey", OverrideBlank(projReq("RequestedByKey"), 0))
						.AddParameter("@ClientDivisionKey", DBValue(projReq("ClientDivisionKey")))
						.AddParameter("@ClientProductKey", DBValue(projReq("ClientProductKey")))
						.AddParameter("@CampaignSegmentKey", DBValue(projReq("CampaignSegmentKey")))
						' The output parameter returns the key of the new row and is read after
						' the insert.
						.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

						.ExecNonQuery("sptRequestInsert")

						' Error code "-1" with an early return happens only when the call itself
						' reported no errors and returned -1. In that case the identity is never
						' read.
						If .ErrorCount = 0 Then
							If .ReturnValue < 0 Then
								If .ReturnValue = -1 Then
									appendError("-1", "row")
									Return setResponse()
								End If
							End If
						End If

						' From here on, requestKey holds the new key, which is used for the
						' custom-field save, logging, the spec list and the response.
						requestKey = .GetParameterValue("@oIdentity")

						projectRequestRow = fullCacheFuncs.GetProjectRequestRow(requestKey)

						fullCacheFuncs.LogEvent(companyKey, userKey, "Project Request", requestKey, "Created", 0, "This project request was created.", projectRequestRow("RequestID"))
					End With
				End If

				' Runs after the insert or update so that a new request already has its key.
				' Values are stored under the "RequestDef" entity with the request's key.
				cfm.save(projReq("CF"), "RequestDef", requestKey, userKey)

				If Not isAdd Then

					' On an update, each custom-field change reported by CFManager gets its own
					' log entry.
					For Each cv As String In cfm.ChangedValues

						fullCacheFuncs.LogEvent(companyKey, userKey, "Project Request", requestKey, "CF_Field Updated", 0, cv, projectRequestRow("RequestID"))

					Next

				End If

				data("requestID") = OverrideBlank(projectRequestRow("RequestID"))
				data("specs") = getSpecsForRequest(requestKey)

			Else

				Dim cfError As com.TheSilentGroup.Fluorine.ASObject

				For Each cfError In cfm.errors
					appendError(cfError("message"), "row")
				Next

			End If

			' requestKey goes back even after a validation failure: 0 for a new request, or the
			' existing key for an edit.
			response("requestKey") = requestKey

			Return setResponse()
		End Function

		''' <summary>
		''' Creates a spec sheet from a field-set definition under a request the caller can access,
		''' then returns the refreshed list.
		''' </summary>
		Public Function addSpec(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			Dim RequestKey As Int64 = OverrideBlank(parms("requestKey"), 0)

			If Not checkAccess("tRequest", RequestKey) Then Return setResponseAccessDenied()


			With d
				.RemoveParameters(False)
				.AddParameter("@RequestKey", RequestKey)
				.AddParameter("@FieldSetKey", OverrideBlank(parms("fieldSetKey"), 0))
				.AddParameter("@UserKey", userKey)

				.ExecNonQuery("sptSpecSheetInsertFromSpecDef")

			End With

			data("specs") = getSpecsForRequest(RequestKey)

			Return setResponse()

		End Function

		Public Function updateSpec(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			' Passes the spec to the projects module's updateSpec through a new request wrapper
			' built for this company and user, with its parameters set to parms("spec").
			Dim rhSpecs As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			Dim specs As New WJAPP.Modules.Projects.Specs

			rhSpecs.clearParams()

			rhSpecs("parameters") = parms("spec")

			Dim resp As com.TheSilentGroup.Fluorine.ASObject = specs.updateSpec(rhSpecs)

			' Errors from the projects module are copied into this response, and specSheetKey is
			' not set.
			If responseErrorsExist(resp) Then
				response("errors") = resp("errors")
				Return setResponse()
			End If

			data("specSheetKey") = resp("data")("specSheetKey")
			data("subject") = OverrideBlank(parms("spec")("Subject"))

			Return setResponse()

		End Function


		''' <summary>
		''' Reads the sheet first so canAccessSpecSheet can check its parent request. The parameters
		''' are then cleared and rebuilt with UserKey for the delete.
		''' </summary>
		Public Function deleteSpec(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			With d
				.RemoveParameters(False)
				.AddParameter("@SpecSheetKey", OverrideBlank(parms("specSheetKey"), 0))
				If Not canAccessSpecSheet(.ExecuteASObject("sptSpecSheetGet")) Then Return setResponseAccessDenied()
				.RemoveParameters(False)
				.AddParameter("@SpecSheetKey", OverrideBlank(parms("specSheetKey"), 0))
				.AddParameter("@UserKey", userKey)
				.ExecNonQuery("sptSpecSheetDelete")

			End With

			' The refreshed list uses the requestKey the caller sends, not the deleted sheet's
			' EntityKey.
			data("specs") = getSpecsForRequest(OverrideBlank(parms("requestKey"), 0))

			Return setResponse()
		End Function


		Public Function copySpec(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			Dim specSheetKey As Int64 = OverrideBlank(parms("specSheetKey"), 0)
			Dim specSheet As com.TheSilentGroup.Fluorine.ASObject

			With d
				'Copy custom fields
				.RemoveParameters(False)
				.AddParameter("@SpecSheetKey", specSheetKey)
				specSheet = .ExecuteASObject("sptSpecSheetGet")
			End With

			Dim cfm As New CFManager

			' The access check runs before anything is copied, so nothing is written for a sheet
			' that is denied.
			If Not canAccessSpecSheet(specSheet) Then Return setResponseAccessDenied()

			' The custom-field values are copied first, so the new sheet can point to the copy
			' through @NewCustomFieldKey. A sheet with no custom field passes 0.
			Dim customFieldKey As Int64 = cfm.Copy(OverrideNull(specSheet("CustomFieldKey"), 0), userKey)

			With d
				'Copy Specheet
				.RemoveParameters(False)
				.AddParameter("@SpecSheetKey", specSheetKey)
				.AddParameter("@UserKey", userKey)
				.AddParameter("@NewCustomFieldKey", customFieldKey)
				.ExecNonQuery("sptSpecSheetCopy")

				' The copy procedure's return value is returned as the new sheet's key.
				response("specSheetKey") = .ReturnValue

			End With

			data("specs") = getSpecsForRequest(OverrideBlank(parms("requestKey"), 0))


			Return setResponse()
		End Function


		Public Function updateSpecDisplayOrder(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response
			Dim specList As Array = parms("specList")

			Dim requestSpec As com.TheSilentGroup.Fluorine.ASObject

			' Writes the DisplayOrder of each item in the list. Missing values become 0. The Try
			' block means one failed row does not stop the rest.
			For Each requestSpec In specList

				With d

					Try
						.RemoveParameters(False)
						.ExecNonQuery(CommandType.Text, "UPDATE tSpecSheet SET DisplayOrder = " + OverrideBlank(requestSpec("DisplayOrder"), 0).ToString + " WHERE SpecSheetKey = " + OverrideBlank(requestSpec("SpecSheetKey"), 0).ToString, True)
					Catch ex As Exception

					End Try

				End With

			Next

			data("specs") = getSpecsForRequest(OverrideBlank(parms("requestKey"), 0))

			Return setResponse()
		End Function

		''' <summary>
		''' Reads the request definition row and converts it to an ASObject for initEdit.
		''' </summary>
		Private Function getRequestDefInfo(ByVal requestDefKey As Int64) As com.TheSilentGroup.Fluorine.ASObject

			With d
				.RemoveParameters(False)
				.AddParameter("@RequestDefKey", requestDefKey)
				Return getASObjectFromDataRow(.ExecuteDataRow("sptRequestDefGet"))
			End With

		End Function

		''' <summary>
		''' Submits a request for approval in this order: access check, required-field check,
		''' billing splits, optional due-date update, approval hand-off, and reload of the request
		''' row.
		''' </summary>
		Public Function submit(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			Dim requestKey As Int64 = OverrideBlank(parms("projectRequest")("RequestKey"), 0)

			Dim updateDueDate As Boolean = OverrideBlank(parms("updateDueDate"), False)

			If Not (checkAccess("tRequest", requestKey)) Then Return setResponseAccessDenied()

			' If any required spec field is empty, the method returns with that error before
			' splits or approval are touched.
			If Not (specSheetComplete(requestKey)) Then
				appendError("All required Spec Sheet fields must be completed prior to submitting for Approval.", "row")
				Return setResponse()
			End If

			Dim splits As Array = parms("splits")

			' Splits are optional. Each split is inserted with its ClientKey and a Split converted
			' to a double, with 0.0 as the default.
			If Not IsNothing(splits) Then
				If splits.Length > 0 Then
					Dim item As com.TheSilentGroup.Fluorine.ASObject

					For Each item In splits
						With d
							.RemoveParameters(False)
							.AddParameter("@RequestKey", requestKey)
							.AddParameter("@ClientKey", item("ClientKey"))
							.AddParameter("@Split", OverrideBlank(item("Split"), 0.0, "", DBType.DBDouble))
							.ExecNonQuery("sptRequestSplitInsert")
						End With
					Next
				End If
			End If

			' The due date is only recalculated when the caller asks for it and MinDays is above
			' 0. It uses the same working-day count as initEdit, so Friday plus 2 days gives
			' Tuesday.
			If updateDueDate Then

				Dim minDays As Integer = OverrideBlank(parms("projectRequest")("MinDays"), 0)

				If minDays > 0 Then
					Dim dDate As Date = Today
					Dim cfm As New ListManager
					cfm.companyKey = companyKey
					cfm.userKey = userKey

					Dim blockout As BlockoutDays = cfm.getBlockOutOnScheduleAll(False, True, Nothing, Nothing, Nothing, True, "Client/Request/submit")

					If blockout.cacheExists Then

						Dim view As DataView = blockout.blockoutCache.DefaultView
						view.RowFilter = "UserKey = -1"

						Dim h As New Hashtable

						Dim blackRow As DataRowView

						For Each blackRow In view

							Dim bDate As String = OverrideNull(blackRow.Item("CalendarDate"))

							If Not h.Contains(bDate) Then h.Add(bDate, bDate)

						Next

						Dim cnt As Integer = 0

						dDate = Today

						Dim loop_cntr As Integer = 0

						While cnt < minDays And loop_cntr < 500

							loop_cntr = loop_cntr + 1

							dDate = dDate.AddDays(1)

							If Not dDate.DayOfWeek = DayOfWeek.Saturday And Not dDate.DayOfWeek = DayOfWeek.Sunday Then

								Dim dFormat As String = cfm.getDayFormat(dDate)
								If Not h.Contains(dFormat) Then cnt = cnt + 1

							End If


						End While

					Else

						Dim cnt As Integer = 0

						dDate = Today


						Dim loop_cntr As Integer = 0

						While cnt < minDays And loop_cntr < 500

							loop_cntr = loop_cntr + 1

							dDate = dDate.AddDays(1)

							If Not dDate.DayOfWeek = DayOfWeek.Saturday And Not dDate.DayOfWeek = DayOfWeek.Sunday Then

								Dim dFormat As String = cfm.getDayFormat(dDate)

								cnt = cnt + 1

							End If

						End While
					End If

					' The new date is written back into parms("projectRequest").
					parms("projectRequest")("DueDate") = dDate

				End If
			End If

			'now send request for approval
			Dim sendApprovalRH As New GALTEVIO.Framework.RemoteObjectRequest(request)
			Dim sendApprovalRemoteObject As New WJAPP.Modules.Projects.Request

			' Approval is handled by the projects module's sendForApprovalV2, using a request
			' wrapper built from the original incoming request.
			Dim sendApprovalRO As com.TheSilentGroup.Fluorine.ASObject = sendApprovalRemoteObject.sendForApprovalV2(sendApprovalRH)

			' An approval failure only adds error code "-3". The request row is still reloaded and
			' returned.
			If responseErrorsExist(sendApprovalRO) Then
				appendError("-3", "row")
			End If

			With d
				.RemoveParameters(False)
				.AddParameter("@RequestKey", requestKey)

				data("requestData") = .ExecuteASObject("sptRequestGet")

			End With

			Return setResponse()

		End Function

		''' <summary>
		''' Returns False for a missing sheet or one not attached to a ProjectRequest. Otherwise
		''' access follows the sheet's parent request.
		''' </summary>
		Private Function canAccessSpecSheet(ByVal specSheet As com.TheSilentGroup.Fluorine.ASObject) As Boolean
			If specSheet Is Nothing Then Return False
			If OverrideBlank(specSheet("Entity")) <> "ProjectRequest" Then Return False
			Return checkAccess("tRequest", OverrideBlank(specSheet("EntityKey"), 0))
		End Function

		''' <summary>
		''' Allows any key when clientCompanyKey is 0 or below, and always allows the caller's own
		''' company. Otherwise the target must be the family parent or a company under that parent.
		''' Example: caller company 43 with parent 42 may use 42 or any company whose
		''' ParentCompanyKey is 42. A caller company with no parent counts as the parent itself.
		''' Companies not found in the cache are refused.
		''' </summary>
		Private Function clientKeyAllowed(ByVal clientKey As Int64) As Boolean
			If clientCompanyKey <= 0 OrElse clientKey = clientCompanyKey Then Return True
			Dim ownRow As DataRow = fullCacheFuncs.GetCompanyRow(clientCompanyKey)
			Dim clientRow As DataRow = fullCacheFuncs.GetCompanyRow(clientKey)
			If ownRow Is Nothing OrElse clientRow Is Nothing Then Return False
			Dim parentKey As Int64 = OverrideNull(ownRow("ParentCompanyKey"), 0)
			If parentKey <= 0 Then parentKey = clientCompanyKey
			Return clientKey = parentKey OrElse OverrideNull(clientRow("ParentCompanyKey"), 0) = parentKey
		End Function

		''' <summary>
		''' The query returns Complete = 0 if any spec sheet of the request has an active, required
		''' field from this company's field set with a null value, and 1 otherwise. A conditional
		''' field (DisplayWhen = 1) only counts when its controlling field's value equals
		''' DisplayWhenValue. Because fv is an inner join, only fields that have a value row with a
		''' null FieldValue are treated as missing.
		''' </summary>
		Private Function specSheetComplete(ByVal requestKey As Int64) As Boolean

			Dim txtSQL As String = "IF EXISTS (select ss.SpecSheetKey " & ControlChars.NewLine
			txtSQL = txtSQL + "             from tSpecSheet ss (nolock) INNER JOIN tFieldSet fs (nolock) on fs.FieldSetKey    = ss.FieldSetKey and " & ControlChars.NewLine
			txtSQL = txtSQL + "                                                            fs.OwnerEntityKey = " & companyKey & " " & ControlChars.NewLine
			txtSQL = txtSQL + "                                INNER JOIN tFieldDef fd (nolock) on fd.OwnerEntityKey = fs.OwnerEntityKey and " & ControlChars.NewLine
			txtSQL = txtSQL + "                                                          fd.AssociatedEntity = fs.AssociatedEntity COLLATE DATABASE_DEFAULT " & ControlChars.NewLine
			txtSQL = txtSQL + "                                INNER JOIN tFieldValue fv (nolock) on fv.ObjectFieldSetKey = ss.CustomFieldKey and " & ControlChars.NewLine
			txtSQL = txtSQL + "                                                                    fv.FieldDefKey = fd.FieldDefKey " & ControlChars.NewLine
			txtSQL = txtSQL + "                                 Left Join tFieldValue fv2 (nolock) on fv2.ObjectFieldSetKey = ss.CustomFieldKey and " & ControlChars.NewLine
			txtSQL = txtSQL + "                                                               fv2.FieldDefKey = fd.DisplayWhenFieldDefKey " & ControlChars.NewLine
			txtSQL = txtSQL + "                                INNER JOIN tFieldSetField fsf (nolock) on fsf.FieldSetKey = fs.FieldSetKey and " & ControlChars.NewLine
			txtSQL = txtSQL + "                                                                  fsf.FieldDefKey = fd.FieldDefKey " & ControlChars.NewLine
			txtSQL = txtSQL + "            where ss.Entity = 'ProjectRequest' " & ControlChars.NewLine
			txtSQL = txtSQL + "              and ss.EntityKey =  " & requestKey & ControlChars.NewLine
			txtSQL = txtSQL + "              and fv.FieldValue is null " & ControlChars.NewLine
			txtSQL = txtSQL + "              and fd.Active = 1 " & ControlChars.NewLine
			txtSQL = txtSQL + "              and fd.Required = 1 " & ControlChars.NewLine
			txtSQL = txtSQL + "              and ((fd.DisplayWhen <> 1) " & ControlChars.NewLine
			txtSQL = txtSQL + "               or  (fd.DisplayWhen = 1 " & ControlChars.NewLine
			txtSQL = txtSQL + "              and   fd.DisplayWhenValue = fv2.FieldValue  COLLATE DATABASE_DEFAULT ))) " & ControlChars.NewLine
			txtSQL = txtSQL + "   select 0 as [Complete] " & ControlChars.NewLine
			txtSQL = txtSQL + "ELSE " & ControlChars.NewLine
			txtSQL = txtSQL + "   Select 1 As [Complete] " & ControlChars.NewLine

			Dim complete As Integer
			With d
				.RemoveParameters(False)
				complete = .ExecScalar(CommandType.Text, txtSQL)
			End With

			' Only a scalar result of 1 means complete. Any other result blocks submit.
			If complete = 1 Then
				Return True
			Else
				Return False
			End If

		End Function
	End Class

End Namespace
