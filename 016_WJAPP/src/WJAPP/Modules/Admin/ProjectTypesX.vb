' Serves remote admin requests for project types: it reads, lists, saves and deletes them, along
' with the services and users linked to each one, through stored procedures. Each public entry
' point calls initRequest first and returns the prepared response if that fails. updateProjectType
' hands the submitted lines to updateDM, passing updateProjectTypeLine for both update callbacks
' and deleteProjectTypeLine for deletions. updateEDI wraps a single record and sends it down that
' same path. The shared data object d is reused for every command, so its parameters are cleared
' before each new call.
Imports GALTEVIO.API
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO

Namespace WJAPP.Modules.Admin
	Public Class ProjectTypesX
		Inherits RemoteObjectHandler
		Implements IValidation

		''' <summary>
		''' Returns the rows from sptProjectTypeGet under "table", filtered by key, name and
		''' company. A blank ProjectTypeKey is sent as 0.
		''' </summary>
		Public Function getData(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			d.RemoveParameters()
			d.AddParameter("@ProjectTypeKey", u.OverrideBlank(parms.Item("ProjectTypeKey"), 0))
			d.AddParameter("@ProjectTypeName", u.OverrideBlank(parms.Item("ProjectTypeName")))
			d.AddParameter("@CompanyKey", companyKey)
			Dim dt As DataTable = d.ExecuteDataTable("sptProjectTypeGet")
			addTable(dt, "table")
			Return setResponse()
		End Function

		Public Function loadProjectTypes(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then
				Return setResponseAccessDenied()
			End If

			' packageSetup runs only while the client has not set the "loaded" flag.
			If loaded("loaded") = False Then
				packageSetup(data, "", "adminUserSettings", "AvalaraEnabled", "projectTypeSetup")
			End If

			'Load Services
			Dim lookup = New CommonFunctions.Lookup
			' These request arguments are used only by lookup.contact below, whose "table" result
			' becomes the "users" list.
			Dim args As New RemoteObjectRequest(companyKey, userKey)
			args.addParam("searchMode", "projectTeam")
			args.addParam("activeOnly", True)

			' No RemoveParameters happens between this and sptServiceGetList, so @CompanyKey is
			' still attached when the service list is fetched.
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)

			' Tables 0, 1 and 3 are sent and table 2 is not, so this procedure must return at
			' least four result sets.
			Dim ds As DataSet = d.ExecuteDataset("sptProjectTypeGetAllDetails")
			addTable(ds.Tables.Item(0), "list")
			addTable(ds.Tables.Item(1), "selectedServices")
			addTable(ds.Tables.Item(3), "selectedUsers")
			addTable(d.ExecuteDataTable("sptServiceGetList"), "services")

			addTable(CType(lookup.contact(args).Item("data")("table"), DataTable), "users")

			Return setResponse()

		End Function
		''' <summary>
		''' A negative ReturnValue from the delete procedure is recorded through appendError
		''' together with the key, instead of being raised as an exception.
		''' </summary>
		Private Sub deleteProjectTypeLine(dataItem As ASObject)
			Dim projectTypeKey As Long = u.OverrideBlank(dataItem.Item("ProjectTypeKey"), 0)
			d.RemoveParameters()
			d.AddParameter("@ProjectTypeKey", projectTypeKey)
			d.ExecNonQuery("sptProjectTypeDelete")
			If d.ReturnValue < 0 Then
				appendError("This Project Type could not be deleted.", "delete", projectTypeKey)
			End If
		End Sub

		Public Function updateProjectType(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			If Not hasRight("adminsetup_globaloptionslists") Then
				Return setResponseAccessDenied()
			End If

			' The key map that updateDM builds from the per-line return values is sent back to the
			' client under "keyMap". updateEDI reads it from there.
			response.Item("keyMap") = updateDM(parms.Item("lines"), "lines", "ProjectTypeKey", New DataManager.UpdateMethodCall(AddressOf updateProjectTypeLine), New DataManager.UpdateMethodCall(AddressOf updateProjectTypeLine), New DataManager.DeleteMethodCall(AddressOf deleteProjectTypeLine))
			Return setResponse()
		End Function

		''' <summary>
		''' Saves one line and returns the key from sptProjectTypeUpdate, or a negative code. The
		''' existing row is read before the save so that a tax code change can be logged once the
		''' save succeeds.
		''' </summary>
		Public Function updateProjectTypeLine(item As ASObject) As Long
			Dim projectTypeKey As Long = u.OverrideBlank(item.Item("ProjectTypeKey"), 0)
			Dim desc As String
			d.RemoveParameters()
			d.AddParameter("@ProjectTypeKey", projectTypeKey)
			' If no row comes back, for example when there is no stored record for this key, all
			' of the tax-code logging below is skipped.
			Dim oldAvalaraTaxCodeKey As DataRow = d.ExecuteDataRow("sptProjectTypeGet")
			desc = ""

			d.RemoveParameters()
			d.AddParameter("@ProjectTypeKey", SqlDbType.Int, 16, u.OverrideBlank(item.Item("ProjectTypeKey"), 0))
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@ProjectTypeColor", SqlDbType.VarChar, 50, u.DBValue(item.Item("ProjectTypeColor")))
			d.AddParameter("@ProjectTypeName", u.DBValue(item.Item("ProjectTypeName")))
			d.AddParameter("@Description", u.DBValue(item.Item("Description")))
			d.AddParameter("@Subject1", u.DBValue(item.Item("Subject1")))
			d.AddParameter("@Subject2", u.DBValue(item.Item("Subject2")))
			d.AddParameter("@Subject3", u.DBValue(item.Item("Subject3")))
			d.AddParameter("@Subject4", u.DBValue(item.Item("Subject4")))
			d.AddParameter("@Subject5", u.DBValue(item.Item("Subject5")))
			d.AddParameter("@Subject6", u.DBValue(item.Item("Subject6")))
			d.AddParameter("@Subject7", u.DBValue(item.Item("Subject7")))
			d.AddParameter("@Subject8", u.DBValue(item.Item("Subject8")))
			d.AddParameter("@Subject9", u.DBValue(item.Item("Subject9")))
			d.AddParameter("@Subject10", u.DBValue(item.Item("Subject10")))
			d.AddParameter("@Subject11", u.DBValue(item.Item("Subject11")))
			d.AddParameter("@Subject12", u.DBValue(item.Item("Subject12")))
			d.AddParameter("@ProjectNumPrefix", SqlDbType.VarChar, 20, u.DBValue(item.Item("ProjectNumPrefix")))
			d.AddParameter("@NextProjectNum", SqlDbType.Int, 16, u.OverrideBlank(item.Item("NextProjectNum"), 0))
			d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(item.Item("Active")))
			d.AddParameter("@AvalaraTaxCodeKey", u.DBValue(item.Item("AvalaraTaxCodeKey")))
			d.ExecNonQuery("sptProjectTypeUpdate")

			' The procedure's return value replaces the key. -1 means a duplicate and gets a
			' message. Any other negative value adds no message but still skips logging and the
			' child rows.
			projectTypeKey = d.ReturnValue
			If projectTypeKey < 0 Then
				Select Case projectTypeKey
					Case -1
						appendError("A duplicate Project Type is preventing this record from being saved.", "row")
				End Select
			Else
				' Blank and null tax keys are compared as 0. Example: old 5 and new 7 logs
				' "changed from"; old 5 and new 0 logs "was removed"; old 0 and new 7 logs
				' "updated to". Equal keys log nothing.
				If Not (oldAvalaraTaxCodeKey Is Nothing) Then
					'Save data to event log if tax code was changed manually
					If u.OverrideBlank(oldAvalaraTaxCodeKey("AvalaraTaxCodeKey"), 0) <> u.OverrideBlank(item.Item("AvalaraTaxCodeKey"), 0) Then
						'There is no need to show data in Subject and Message because they will be needed to select in event log if necessary
						If (u.OverrideNull(item.Item("AvalaraTaxCodeKey"), 0) <> u.OverrideNull((oldAvalaraTaxCodeKey("AvalaraTaxCodeKey")), 0)) And u.OverrideBlank(oldAvalaraTaxCodeKey("AvalaraTaxCodeKey"), 0) > 0 Then
							' Inside this branch the old key is positive, so the only choice left
							' is whether a new code replaced it or it was cleared.
							If u.OverrideBlank(item.Item("AvalaraTaxCodeKey"), 0) > 0 Then
								desc = "Avalara Tax Code was changed from '" & f.GetAvalaraTaxCode(u.OverrideBlank(oldAvalaraTaxCodeKey("AvalaraTaxCodeKey"), 0)) & "' to '" & f.GetAvalaraTaxCode(u.OverrideBlank(item.Item("AvalaraTaxCodeKey"), 0)) & "'"
							Else
								desc = "Avalara Tax Code '" & f.GetAvalaraTaxCode(u.OverrideBlank(oldAvalaraTaxCodeKey("AvalaraTaxCodeKey"), 0)) & "' was removed"
							End If

							f.LogEvent(companyKey, userKey, "Project Type", projectTypeKey, "Avalara Tax Code Changed", , desc, u.DBValue(item.Item("ProjectTypeName")))
						End If
						' This covers a code being set where the old row had none.
						If (u.OverrideNull(item.Item("AvalaraTaxCodeKey"), 0) <> u.OverrideNull((oldAvalaraTaxCodeKey("AvalaraTaxCodeKey")), 0)) And u.OverrideBlank(oldAvalaraTaxCodeKey("AvalaraTaxCodeKey"), 0) = 0 Then
							desc = "Avalara Tax Code was updated to '" & f.GetAvalaraTaxCode(u.OverrideBlank(item.Item("AvalaraTaxCodeKey"), 0)) & "'"
							f.LogEvent(companyKey, userKey, "Project Type", projectTypeKey, "Avalara Tax Code Changed", , desc, u.DBValue(item.Item("ProjectTypeName")))
						End If
					End If
				End If
			End If

			' The key is reported even when it is a negative error code.
			data.Add("ProjectTypeKey", projectTypeKey)

			' The child rows are replaced rather than merged. Every existing service and user link
			' is deleted, then one insert runs for each comma-separated key submitted.
			If projectTypeKey > 0 Then
				Dim sql As String
				'if the project type was saved, remove the current services and users and add what was submitted
				d.RemoveParameters()
				d.AddParameter("@projectTypeKey", projectTypeKey.ToString)
				sql = "DELETE FROM tProjectTypeService WHERE ProjectTypeKey = @projectTypeKey"
				d.ExecNonQuery(CommandType.Text, sql)
				' Example: ServiceKeys "3,8" gives two calls to sptProjectTypeServiceInsert, with
				' ServiceKey "3" and then "8".
				Dim services As Array = u.OverrideBlank(item.Item("ServiceKeys"), String.Empty).Split(",")
				For Each service In services
					d.RemoveParameters()
					d.AddParameter("@ProjectTypeKey", projectTypeKey)
					d.AddParameter("@ServiceKey", service)
					d.ExecNonQuery("sptProjectTypeServiceInsert")
				Next

				d.RemoveParameters()
				d.AddParameter("@ProjectTypeKey", projectTypeKey)
				sql = "DELETE FROM tProjectTypeUser WHERE ProjectTypeKey = @projectTypeKey"
				d.ExecNonQuery(CommandType.Text, sql)
				Dim members As Array = u.OverrideBlank(item.Item("UserKeys"), String.Empty).Split(",")
				For Each member In members
					d.RemoveParameters()
					d.AddParameter("@ProjectTypeKey", projectTypeKey)
					d.AddParameter("@UserKey", member)
					d.ExecNonQuery("sptProjectTypeUserInsert")
				Next
			End If

			Return projectTypeKey
		End Function

		''' <summary>
		''' Lets a caller save one project type without building the lines packet. The wrapped
		''' record is sent back through updateProjectType, which runs initRequest and the access
		''' check again on the new packet.
		''' </summary>
		Public Function updateEDI(request As ASObject) As ASObject

			If Not initRequest(request) Then
				Return response
			End If

			'Build a new common DataManager object with the data.
			Dim dm As New DataManager
			Dim recs As New List(Of ASObject)
			recs.Add(parms.Item("ProjectType"))
			dm.loadFromListOfObject(recs, "ProjectTypeKey")

			'Build a packet
			Dim params As New RemoteObjectRequest(companyKey, userKey)
			params.clearParams()
			' updateProjectType reads the lines from parms under "lines", so the DataManager
			' output is placed there.
			params("parameters")("lines") = dm.toASObject

			response = updateProjectType(params)

			' The key map is missing when updateProjectType returned early, for example on an
			' access denial, and then the response is passed through unchanged.
			If response("keyMap") Is Nothing Then Return response
			If response("keyMap").Length > 0 Then
				' When a key map exists, the new key of entry "0" is used. Otherwise the key
				' submitted in the record is echoed back.
				response.Add("projectTypeKey", response("keyMap")("0").NewKey)
			Else
				If recs.Count > 0 Then
					response.Add("projectTypeKey", recs.Item(0).Item("ProjectTypeKey"))
				End If
			End If

			Return response

		End Function

		''' <summary>
		''' Sets import length limits that match the sizes used in updateProjectTypeLine where they
		''' are given, such as 20 for ProjectNumPrefix. It returns False as soon as any row error
		''' has been recorded.
		''' </summary>
		Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
			With validation
				.validLength("ProjectTypeName", 100)
				.validLength("Description", 500)
				.validLength("ProjectNumPrefix", 20)
				.validLength("Subject1", 200)
				.validLength("Subject2", 200)
				.validLength("Subject3", 200)
				.validLength("Subject4", 200)
				.validLength("Subject5", 200)
				.validLength("Subject6", 200)
				.validLength("Subject7", 200)
				.validLength("Subject8", 200)
				.validLength("Subject9", 200)
				.validLength("Subject10", 200)
				.validLength("Subject11", 200)
				.validLength("Subject12", 200)
				.validNumber("NextProjectNum", , False)
				.validBoolean("Active", False)
				Return Not .rowErrorsExist
			End With
		End Function

		''' <summary>
		''' The only required field is ProjectTypeName. The method fails if any row errors exist,
		''' including errors left over from prepImport.
		''' </summary>
		Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
			With validation
				.required("ProjectTypeName")
				Return Not .rowErrorsExist
			End With
		End Function
	End Class
End Namespace
