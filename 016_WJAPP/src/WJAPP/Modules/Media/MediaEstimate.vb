' Server-side handlers for media estimates. Each public function takes a request, runs initRequest
' and a rights or record check, runs SQL or stored procedures on the shared connection cn, and
' puts the results into data before returning setResponse(). Every command starts with
' cn.RemoveParameters(), so it sends only the parameters added after that call. Insert and delete
' turn their change messages into activity objects, and when the project key is positive they pass
' them to Setup.notifyUsersOfChanges through NotifyUsers. The load functions run packageSetup only
' while loaded("loaded") is false.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.Projects

Namespace WJAPP.Modules.Media
''' <summary>
''' Every public function follows the same order: initRequest, an access check, the database work,
''' then setResponse. If initRequest fails, the function returns response as it stands, with no
''' checks run.
''' </summary>
Public Class MediaEstimate
	Inherits RemoteObjectHandler

	''' <summary>
	''' Sends the setup package for a new estimate. The package is only built when the client has
	''' not yet reported it as loaded.
	''' </summary>
	Public Function loadAdd(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		If Not hasRight("media_editestimate") Then Return setResponseAccessDenied()

		If Not loaded("loaded") Then
			Dim sPackage As String = ""
			Dim sTables As String = "media_editestimate"
			' loadEdit builds the same column list. The two packages differ only in their tables
			' string, where loadEdit also asks for useActivities.
			Dim sColumns As String = "RequireTasks,UseTasks,UseOffice,RequireOffice"
			sColumns += ",UseGLCompany,RequireGLCompany,DefaultGLCompanyKey"
			sColumns += ",UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName"
			sColumns += ",MultiCurrency,CurrencyID"
			sColumns += ",IOOrderDisplayMode,BCOrderDisplayMode"
			sColumns += ",RequireDivisions,RequireProducts"
			Dim sKeys As String = "mediaEstimate"

			packageSetup(data, sPackage, sTables, sColumns, sKeys)
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Same rights check as loadAdd. packageSetup gets an empty column string and no keys argument
	''' here.
	''' </summary>
	Public Function loadDash(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		If Not hasRight("media_editestimate") Then Return setResponseAccessDenied()

		Dim sPackage As String = ""
		Dim sTables As String = "media_editestimate"
		Dim sColumns As String = ""

		If Not loaded("loaded") Then
			packageSetup(data, sPackage, sTables, sColumns)
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Lists the estimates of the current company for a dashboard, narrowed to one project when a
	''' project key is given.
	''' </summary>
	Public Function getDashList(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		If Not hasRight("media_editestimate") Then Return setResponseAccessDenied()

		' A blank projectKey becomes 0, which sends the query to the else branch, so every
		' estimate of the company is listed.
		Dim projectKey As String = OverrideBlank(parms("projectKey"), 0, "")
		Dim dt As DataTable
		Dim sSQL As String = ""
		cn.RemoveParameters()
		If projectKey > 0 Then
			' In SQL Server, a null EstimateID makes EstimateID + '-' null, and isnull turns it
			' into ''. So ID "E1" with name "Radio" gives "E1-Radio", while a null ID gives just
			' "Radio".
			sSQL = "select *, isnull(EstimateID + '-', '') + isnull(EstimateName, '') as FullEstimateName from tMediaEstimate (nolock) where ProjectKey = @ProjectKey and CompanyKey = @CompanyKey"
			cn.AddParameter("@ProjectKey", projectKey)
			cn.AddParameter("@CompanyKey", companyKey)
		Else
			sSQL = "select *, isnull(EstimateID + '-', '') + isnull(EstimateName, '') as FullEstimateName from tMediaEstimate (nolock) where CompanyKey = @CompanyKey"
			cn.AddParameter("@CompanyKey", companyKey)
		End If
		' The sort is appended after whichever where clause was chosen, so both branches are
		' ordered by the display name.
		sSQL += " order by FullEstimateName "
		dt = cn.ExecuteDataTable(CommandType.Text, sSQL)
		addTable(dt, "mediaestimates")

		Return setResponse()
	End Function

	''' <summary>
	''' Loads one estimate for editing, together with its purchase orders and the active divisions
	''' and products of the estimate's client.
	''' </summary>
	Public Function loadEdit(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		' A blank key becomes 0. checkAccess then checks that record of tMediaEstimate against the
		' media_editestimate right.
		Dim estimateKey As Long = OverrideBlank(parms("MediaEstimateKey"), 0, "")
		If Not checkAccess("tMediaEstimate", estimateKey, "media_editestimate") Then Return setResponseAccessDenied()

		If Not loaded("loaded") Then
			Dim sPackage As String = ""
			Dim sTables As String = "media_editestimate,useActivities"
			Dim sColumns As String = "RequireTasks,UseTasks,UseOffice,RequireOffice"
			sColumns += ",UseGLCompany,RequireGLCompany,DefaultGLCompanyKey"
			sColumns += ",UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName"
			sColumns += ",MultiCurrency,CurrencyID"
			sColumns += ",IOOrderDisplayMode,BCOrderDisplayMode"
			sColumns += ",RequireDivisions,RequireProducts"
			Dim sKeys As String = "mediaEstimate"

			packageSetup(data, sPackage, sTables, sColumns, sKeys)
		End If

		cn.RemoveParameters()
		cn.AddParameter("@MediaEstimateKey", estimateKey)
		Dim oEstimate As ASObject = cn.ExecuteASObject("sptMediaEstimateGet")
		Dim clientKey As Long
		' clientKey keeps its default of 0 when the procedure returned nothing. The division and
		' product lists below are then queried with client key 0.
		If cn.Populated Then
			clientKey = OverrideNull(oEstimate("ClientKey"), 0)
		End If
		data.Add("mediaEstimate", oEstimate)
		' Records the open in app history, using the estimate's EstimateID as its label.
		logAppHistory(companyKey, userKey, "Media", "media.estimates.edit", estimateKey, OverrideBlank(oEstimate("EstimateID"), ""), "", "i-media")

		cn.RemoveParameters()
		cn.AddParameter("@MediaEstimateKey", estimateKey)
		dt = cn.ExecuteDataTable("sptPurchaseOrderGetForMediaEstimate")
		addTable(dt, "orders")


		cn.RemoveParameters()
		cn.AddParameter("@ClientKey", clientKey)
		cn.AddParameter("@ClientDivisionKey", DBNull.Value)
		dt = cn.ExecuteDataTable("sptClientDivisionGetActiveList")
		' The "division" entry is added only when rows came back, so the client must handle its
		' absence. The same applies to "product" below.
		If cn.Populated Then
			data.Add("division", dt)
		End If

		cn.RemoveParameters()
		cn.AddParameter("@ClientKey", clientKey)
		dt = cn.ExecuteDataTable("sptClientProductGetActiveList")
		If cn.Populated Then
			data.Add("product", dt)
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Reloads only the orders of an estimate. It uses the same procedure and table name as
	''' loadEdit, so the client can refresh that one grid.
	''' </summary>
	Public Function getOrders(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim estimateKey As Long = OverrideBlank(parms("MediaEstimateKey"), 0, "")
		If Not checkAccess("tMediaEstimate", estimateKey, "media_editestimate") Then Return setResponseAccessDenied()
		cn.RemoveParameters()
		cn.AddParameter("@MediaEstimateKey", estimateKey)
		dt = cn.ExecuteDataTable("sptPurchaseOrderGetForMediaEstimate")
		addTable(dt, "orders")

		Return setResponse()
	End Function

	''' <summary>
	''' Creates an estimate from the request parameters and returns its new key. It logs the event
	''' and notifies the project's users.
	''' </summary>
	Public Function insertData(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim estimateKey As Long
		' estimateKey has not been assigned yet, so checkAccess receives key 0 for the new record.
		If Not checkAccess("tMediaEstimate", estimateKey, "media_editestimate") Then Return setResponseAccessDenied()

		Dim activities As ArrayList = New ArrayList
		cn.RemoveParameters()
		cn.AddParameter("@CompanyKey", companyKey)
		' Key fields go through DBValue with 0 as the second argument, and text and date fields
		' without it. Active and the two display modes default to 1 when blank, and the bill-at
		' values default to 0.
		cn.AddParameter("@ClientKey", DBValue(parms("ClientKey")))
		cn.AddParameter("@EstimateID", DBValue(parms("EstimateID")))
		cn.AddParameter("@EstimateName", DBValue(parms("EstimateName")))
		cn.AddParameter("@CampaignKey", DBValue(parms("CampaignKey"), 0))
		cn.AddParameter("@ProjectKey", DBValue(parms("ProjectKey"), 0))
		cn.AddParameter("@TaskKey", DBValue(parms("TaskKey"), 0))
		cn.AddParameter("@ClientDivisionKey", DBValue(parms("ClientDivisionKey"), 0))
		cn.AddParameter("@ClientProductKey", DBValue(parms("ClientProductKey"), 0))
		cn.AddParameter("@Description", DBValue(parms("Description")))
		cn.AddParameter("@FlightStartDate", DBValue(parms("FlightStartDate")))
		cn.AddParameter("@FlightEndDate", DBValue(parms("FlightEndDate")))
		cn.AddParameter("@FlightInterval", DBValue(parms("FlightInterval")))
		cn.AddParameter("@Active", OverrideBlank(parms("Active"), 1, ""))
		cn.AddParameter("@IOOrderDisplayMode", OverrideBlank(parms("IOOrderDisplayMode"), 1, ""))
		cn.AddParameter("@BCOrderDisplayMode", OverrideBlank(parms("BCOrderDisplayMode"), 1, ""))
		cn.AddParameter("@ClassKey", DBValue(parms("ClassKey"), 0))
		cn.AddParameter("@GLCompanyKey", DBValue(parms("GLCompanyKey"), 0))
		cn.AddParameter("@OfficeKey", DBValue(parms("OfficeKey"), 0))
		cn.AddParameter("@IOBillAt", OverrideBlank(parms("IOBillAt"), 0, ""))
		cn.AddParameter("@BCBillAt", OverrideBlank(parms("BCBillAt"), 0, ""))
		' The output identity parameter holds the new estimate key. It is read only after the
		' insert reports success.
		cn.AddIdentity("@oIdentity")
		cn.ExecNonQuery("sptMediaEstimateInsert")

		If cn.ErrorCount = 0 Then
			' A return value of zero or more means success, and -1 adds error "-1" for "row". Any
			' other negative value falls through with no error added.
			Select Case cn.ReturnValue
				Case Is >= 0
					estimateKey = cn.GetIdentity("@oIdentity")
					' With EstimateID "E1" and EstimateName "Radio", this gives "Media Estimate
					' 'E1-Radio' was added ".
					Dim changedVals As String = "Media Estimate '" & OverrideBlank(parms("EstimateID"), "") & "-" & OverrideBlank(parms("EstimateName"), "") & "' was added "
					LogEvent(companyKey, userKey, "Media Estimate", estimateKey, "Inserted", OverrideBlank(parms("ProjectKey"), 0, ""), changedVals, OverrideBlank(parms("EstimateID"), ""), OverrideBlank(parms("ClientID"), ""))
					addChangeValue(activities, "Media Estimate", GetUserName(userKey), changedVals)
				Case -1
					appendError("-1", "row")  ' insert failed
			End Select
		End If

		' The key is always returned. After a failed insert it is still 0.
		data.Add("key", estimateKey)
		' Notification needs both a recorded activity and a positive project key. And evaluates
		' both sides even when activities is empty.
		If activities.Count > 0 And OverrideBlank(parms("ProjectKey"), 0, "") > 0 Then
			NotifyUsers(parms("ProjectKey"), activities)
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Wraps the project key and change list in a RemoteObjectRequest for the current company and
	''' user, and hands it to Setup.notifyUsersOfChanges. The function's response is discarded.
	''' </summary>
	Public Sub NotifyUsers(projectKey As Long, notifyChangedVals As Object)
		Dim oProject As New Setup
		Dim oRequest As New RemoteObjectRequest(companyKey, userKey)
		oRequest.addParam("projectKey", projectKey)
		oRequest.addParam("notifyChangedVals", notifyChangedVals)
		oProject.notifyUsersOfChanges(oRequest)
	End Sub

	''' <summary>
	''' Adds one activity entry with the changed column name, the user name and the message text.
	''' This is the shape passed on through NotifyUsers.
	''' </summary>
	Private Sub addChangeValue(arr As ArrayList, columnName As String, modifiedBy As String, message As String)
		Dim obj As New ASObject
		obj("columnName") = columnName
		obj("modifiedBy") = modifiedBy
		obj("message") = message
		arr.Add(obj)
	End Sub

	''' <summary>
	''' Saves an existing estimate with the same parameter set as insertData plus its key and no
	''' identity. Unlike insert and delete, it builds no activity list and notifies no users.
	''' </summary>
	Public Function updateData(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim estimateKey As Long = OverrideBlank(parms("MediaEstimateKey"), 0, "")
		If Not checkAccess("tMediaEstimate", estimateKey, "media_editestimate") Then Return setResponseAccessDenied()

		cn.RemoveParameters()
		cn.AddParameter("@MediaEstimateKey", estimateKey)
		cn.AddParameter("@CompanyKey", companyKey)
		cn.AddParameter("@ClientKey", DBValue(parms("ClientKey")))
		cn.AddParameter("@EstimateID", DBValue(parms("EstimateID")))
		cn.AddParameter("@EstimateName", DBValue(parms("EstimateName")))
		cn.AddParameter("@CampaignKey", DBValue(parms("CampaignKey"), 0))
		cn.AddParameter("@ProjectKey", DBValue(parms("ProjectKey"), 0))
		cn.AddParameter("@TaskKey", DBValue(parms("TaskKey"), 0))
		cn.AddParameter("@ClientDivisionKey", DBValue(parms("ClientDivisionKey"), 0))
		cn.AddParameter("@ClientProductKey", DBValue(parms("ClientProductKey"), 0))
		cn.AddParameter("@Description", DBValue(parms("Description")))
		cn.AddParameter("@FlightStartDate", DBValue(parms("FlightStartDate")))
		cn.AddParameter("@FlightEndDate", DBValue(parms("FlightEndDate")))
		cn.AddParameter("@FlightInterval", DBValue(parms("FlightInterval")))
		cn.AddParameter("@Active", OverrideBlank(parms("Active"), 1, ""))
		cn.AddParameter("@IOOrderDisplayMode", OverrideBlank(parms("IOOrderDisplayMode"), 1, ""))
		cn.AddParameter("@BCOrderDisplayMode", OverrideBlank(parms("BCOrderDisplayMode"), 1, ""))
		cn.AddParameter("@ClassKey", DBValue(parms("ClassKey"), 0))
		cn.AddParameter("@GLCompanyKey", DBValue(parms("GLCompanyKey"), 0))
		cn.AddParameter("@OfficeKey", DBValue(parms("OfficeKey"), 0))
		cn.AddParameter("@IOBillAt", OverrideBlank(parms("IOBillAt"), 0, ""))
		cn.AddParameter("@BCBillAt", OverrideBlank(parms("BCBillAt"), 0, ""))
		cn.ExecNonQuery("sptMediaEstimateUpdate")

		If cn.ErrorCount = 0 Then
			Select Case cn.ReturnValue
				Case Is >= 0
					' The message uses only EstimateID, for example "Media Estimate E1 was
					' updated."
					Dim changedVals As String = "Media Estimate " & OverrideBlank(parms("EstimateID"), "") & " was updated."
					LogEvent(companyKey, userKey, "Media Estimate", estimateKey, "Updated", OverrideBlank(parms("ProjectKey"), 0, ""), changedVals, OverrideBlank(parms("EstimateID"), ""), OverrideBlank(parms("ClientID"), ""))

				Case -1
					appendError("-1", "row")  ' update failed
			End Select
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Runs the procedure that updates the dates of an estimate's orders.
	''' </summary>
	Public Function updateOrders(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim estimateKey As Long = OverrideBlank(parms("MediaEstimateKey"), 0, "")
		If Not checkAccess("tMediaEstimate", estimateKey, "media_editestimate") Then Return setResponseAccessDenied()

		cn.RemoveParameters()
		' The key is passed with an explicit SqlDbType.Int and size 16, unlike the other calls in
		' this class.
		cn.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, estimateKey)
		cn.ExecNonQuery("sptMediaEstimateUpdateOrders")

		' Only the return value is checked here, not ErrorCount. A return of -1 gives a readable
		' message about orders falling outside the flight dates, and other negative values add no
		' error.
		If cn.ReturnValue < 0 Then
			Select Case cn.ReturnValue
				Case -1
					appendError("The order dates could not be updated.  There are orders for this estimate that are before or after the flight dates specified.", "row")
			End Select
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Deletes an estimate, logs the removal and notifies the project's users.
	''' </summary>
	Public Function deleteData(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim activities As ArrayList = New ArrayList
		Dim mediaEstimateKey As Long = OverrideBlank(parms("MediaEstimateKey"), 0, "")
		If Not checkAccess("tMediaEstimate", mediaEstimateKey, "media_editestimate") Then Return setResponseAccessDenied()

		' The row is read before the delete so that its ID and name are still available for the
		' log message afterwards.
		Dim drMediaEstimate As DataRow = GetMediaEstimateRow(mediaEstimateKey)
		' EstimateID "E1" with EstimateName "Radio" gives "E1-Radio". A null name gives "E1-".
		Dim diplayLabel As String = OverrideBlank(drMediaEstimate("EstimateID"), "") & "-" & OverrideNull(drMediaEstimate("EstimateName"), "")

		cn.RemoveParameters()
		cn.AddParameter("@MediaEstimateKey", mediaEstimateKey)
		cn.ExecNonQuery("sptMediaEstimateDelete")

		If cn.ErrorCount = 0 Then
			Select Case cn.ReturnValue
				Case Is >= 0
					Dim changedVals As String = "Media Estimate '" & diplayLabel & "' was removed "
					' The label comes from the stored row, but the EstimateID, ClientID and
					' ProjectKey passed to LogEvent come from the request parameters.
					LogEvent(companyKey, userKey, "Media Estimate", mediaEstimateKey, "Deleted", OverrideBlank(parms("ProjectKey"), 0, ""), changedVals, OverrideBlank(parms("EstimateID"), ""), OverrideBlank(parms("ClientID"), ""))
					addChangeValue(activities, "Media Estimate", GetUserName(userKey), changedVals)
				Case -1
					appendError("-1", "row")  ' delete failed
			End Select
		End If

		If activities.Count > 0 And OverrideBlank(parms("ProjectKey"), 0, "") > 0 Then
			NotifyUsers(OverrideBlank(parms("ProjectKey"), 0, ""), activities)
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Returns a client's default bill-at values together with its active divisions and products,
	''' for filling the estimate form when a client is picked.
	''' </summary>
	Public Function GetClientDefaults(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim clientKey As Long = OverrideBlank(parms("ClientKey"), 0, "")
		Dim ioBillAt As Long = 0
		Dim bcBillAt As Long = 0
		' The client is looked up with GetCompanyRow. If no row is found, both bill-at values stay
		' 0.
		Dim drCompany As DataRow = GetCompanyRow(clientKey)
		If drCompany IsNot Nothing Then
			ioBillAt = OverrideNull(drCompany("IOBillAt"), 0)
			bcBillAt = OverrideNull(drCompany("BCBillAt"), 0)
		End If
		data.Add("IOBillAt", ioBillAt)
		data.Add("BCBillAt", bcBillAt)

		'get divisions
		cn.RemoveParameters()
		cn.AddParameter("@ClientKey", clientKey)
		cn.AddParameter("@ClientDivisionKey", DBNull.Value)
		Dim dt As DataTable = cn.ExecuteDataTable("sptClientDivisionGetActiveList")
		If cn.Populated Then
			data.Add("division", dt)
		End If
		'get products
		cn.RemoveParameters()
		cn.AddParameter("@ClientKey", clientKey)
		dt = cn.ExecuteDataTable("sptClientProductGetActiveList")
		If cn.Populated Then
			data.Add("product", dt)
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Returns a project's GL company, office, class, client, names and flight settings so the
	''' estimate form can take them over when a project is picked.
	''' </summary>
	Public Function GetProjectDefaults(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")
		Dim glCompanyKey As Long = 0
		Dim glCompanyID As String = ""
		Dim glCompanyName As String = ""
		Dim flightInterval As Long = 0
		Dim officeKey As Long = 0
		Dim officeID As String = ""
		Dim officeName As String = ""
		Dim classKey As Long = 0
		Dim classID As String = ""
		Dim className As String = ""
		Dim clientKey As Long = 0
		Dim clientID As String = ""
		Dim clientName As String = ""
		Dim projectNumber As String = ""
		Dim projectName As String = ""

		cn.RemoveParameters()
		cn.AddParameter("@ProjectKey", projectKey)
		' GetLockCompany is sent as 0 of type Long.
		cn.AddParameter("@GetLockCompany", 0L)
		' The defaults set above stay in place when no project row comes back. Every key below is
		' then still sent, with 0 or "".
		Dim drProject As DataRow = cn.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGetBasic")
		If drProject IsNot Nothing Then
			glCompanyKey = OverrideNull(drProject("GLCompanyKey"), 0)
			glCompanyID = OverrideNull(drProject("GLCompanyID"), "")
			glCompanyName = OverrideNull(drProject("GLCompanyName"), "")
			officeKey = OverrideNull(drProject("OfficeKey"), 0)
			officeID = OverrideNull(drProject("OfficeID"), "")
			officeName = OverrideNull(drProject("OfficeName"), "")
			classKey = OverrideNull(drProject("ClassKey"), 0)
			classID = OverrideNull(drProject("ClassID"), "")
			className = OverrideNull(drProject("ClassName"), "")
			clientKey = OverrideNull(drProject("ClientKey"), 0)
			' ClientID is read from the row's CustomerID column.
			clientID = OverrideNull(drProject("CustomerID"), "")
			clientName = OverrideNull(drProject("ClientName"), "")
			projectNumber = OverrideNull(drProject("ProjectNumber"), "")
			projectName = OverrideNull(drProject("ProjectName"), "")
			flightInterval = OverrideNull(drProject("FlightInterval"), 0)
			' The flight dates are added only when a project row exists, and are passed through as
			' stored, nulls included.
			data.Add("FlightStartDate", drProject("FlightStartDate"))
			data.Add("FlightEndDate", drProject("FlightEndDate"))

		End If

		data.Add("GLCompanyKey", glCompanyKey)
		data.Add("GLCompanyID", glCompanyID)
		data.Add("GLCompanyName", glCompanyName)

		data.Add("OfficeKey", officeKey)
		data.Add("OfficeID", officeID)
		data.Add("OfficeName", officeName)

		data.Add("ClassKey", classKey)
		data.Add("ClassID", classID)
		data.Add("ClassName", className)

		data.Add("ClientKey", clientKey)
		data.Add("ClientID", clientID)
		data.Add("ClientName", clientName)

		' ProjectKey echoes the requested key even when no project was found.
		data.Add("ProjectKey", projectKey)
		data.Add("ProjectNumber", projectNumber)
		data.Add("ProjectName", projectName)

		data.Add("FlightInterval", flightInterval)

		Return setResponse()
	End Function

End Class
End Namespace
