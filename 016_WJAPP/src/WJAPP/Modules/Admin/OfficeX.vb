' Serves office records for the current company: getData fetches one office, loadOffices returns
' the whole office list, the company default time zone and a WebDAV server lookup, and
' updateOffice saves a batch of edited lines. The batch goes through updateDM, which calls
' updateOfficeLine for inserts and updates and deleteOfficeLine for deletes. RescheduleProjects is
' shifted to local time with each office's own TimeZoneIndex, or the company's, on load, and
' shifted back to UTC with the same fallback on save. Each entry point begins with initRequest and
' ends with setResponse. prepImport and validateData hold the import rules for IValidation.
#Region " Imports "

Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Imports com.TheSilentGroup.Fluorine

#End Region

Namespace WJAPP.Modules.Admin

#Region " OfficeX "

	Public Class OfficeX
		Inherits RemoteObjectHandler
		Implements IValidation

		''	*********************************************
		''	Function:		OfficeX getData
		''	*********************************************
		Public Function getData(ByVal request As ASObject) As ASObject

			' If initRequest fails, the response it has already filled is returned untouched.
			If Not initRequest(request) Then Return response

			d.RemoveParameters()
			d.AddParameter("@OfficeKey", u.OverrideBlank(parms("OfficeKey"), 0, ""))
			d.AddParameter("@OfficeID", u.OverrideBlank(parms("OfficeID")))
			d.AddParameter("@CompanyKey", companyKey)
			Dim table = d.ExecuteDataTable("sptOfficeGet")
			addTable(table)

			Return setResponse()
		End Function

		Function loadOffices(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			' The list is guarded by checkAccess, while updateOffice uses hasRight, both on the
			' same right name.
			If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then
				Return setResponseAccessDenied()
			End If

			packageSetup(data, , , "ProjectNumStyle")

			' 35 is the company time zone used when sptCompanyGet returns no row; it is also the
			' fallback handed to u.OverrideNull.
			Dim timeZoneIndex As Long = 35
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			Dim companyRow = d.ExecuteDataRow("sptCompanyGet")
			If Not companyRow Is Nothing Then
				timeZoneIndex = u.OverrideNull(companyRow("TimeZoneIndex"), 35)
			End If

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@Active", -1)
			Dim table = d.ExecuteDataTable("sptOfficeGetList")
			For Each row As DataRow In table.Rows
				' CultureName is filled only for rows whose OfficeCulture is above 0; other rows
				' keep what the procedure returned.
				If u.OverrideNull(row("OfficeCulture"), 0) > 0 Then
					Dim cultureKey = CType(row("OfficeCulture"), Integer)
					row("CultureName") = u.ci(cultureKey).EnglishName
				End If
				' A blank office TimeZoneIndex falls back to the company value, the same rule
				' updateOfficeLine applies with ToUTCTime, so a loaded date saves back unchanged.
				u.RowToLocalTime(row, "RescheduleProjects", u.OverrideBlank(row("TimeZoneIndex"), timeZoneIndex))
			Next
			' Exposes the same fallback used for the conversion above.
			data("defaultTimeZone") = timeZoneIndex

			addTable(table, "list")

			''	List of Webdav servers
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			data("servers") = WJAPP.Framework.LookupUtils.packageLookupList(d.ExecuteDataTable("sptWebDavServerGetList"), "Name", "WebDavServerKey")

			Return setResponse()

		End Function

		Function updateOffice(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then Return response

			If Not hasRight("adminsetup_globaloptionslists") Then
				Return setResponseAccessDenied()
			End If

			' One callback, updateOfficeLine, handles both inserted and updated lines; the key map
			' from updateDM is put on the response.
			response("keyMap") = updateDM(parms("lines"), "lines", "OfficeKey", New DataManager.UpdateMethodCall(AddressOf updateOfficeLine), New DataManager.UpdateMethodCall(AddressOf updateOfficeLine), New DataManager.DeleteMethodCall(AddressOf deleteOfficeLine))

			Return setResponse()

		End Function

		Private Function updateOfficeLine(ByVal item As ASObject) As Long
			' The company time zone is read again for each saved line, with the same default of 35
			' as loadOffices.
			Dim timeZoneIndex As Long = 35
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			Dim companyRow = d.ExecuteDataRow("sptCompanyGet")
			If Not companyRow Is Nothing Then
				timeZoneIndex = u.OverrideNull(companyRow("TimeZoneIndex"), 35)
			End If

			d.RemoveParameters()
			d.AddParameter("@OfficeKey", u.DBValue(item("OfficeKey"), 0))
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@OfficeID", u.DBValue(item("OfficeID")))
			d.AddParameter("@OfficeName", u.DBValue(item("OfficeName")))
			d.AddParameter("@ProjectNumPrefix", u.DBValue(item("ProjectNumPrefix")))
			d.AddParameter("@NextProjectNum", u.OverrideBlank(item("NextProjectNum"), 0))
			d.AddParameter("@Active", u.OverrideBlank(item("Active"), 0))

			d.AddParameter("@AddressKey", u.OverrideBlank(item("AddressKey"), 0))
			d.AddParameter("@WebDavServerKey", u.OverrideBlank(item("WebDavServerKey"), 0))
			' A blank OfficeCulture is sent as 0.
			d.AddParameter("@OfficeCulture", u.DBValue(u.OverrideBlank(item("OfficeCulture"), 0), 0))

			' A blank date saves DBNull. Otherwise the entered local time goes to UTC with the
			' line's TimeZoneIndex or the company fallback. IIf evaluates both branches, so
			' ToUTCTime also runs on Date.MinValue when the date is blank.
			d.AddParameter("@RescheduleProjects", u.DBDateValue(IIf(u.OverrideBlank(item("RescheduleProjects")) = "", DBNull.Value, u.ToUTCTime(u.OverrideBlank(item("RescheduleProjects"), Date.MinValue), u.OverrideBlank(item("TimeZoneIndex"), timeZoneIndex)))))

			d.AddParameter("@WJApp", 1)
			d.AddParameter("@TimeZoneIndex", u.DBValue(item("TimeZoneIndex")))

			d.AddParameter("@OfficeColor", u.OverrideBlank(item("OfficeColor"), ""))

			d.ExecNonQuery("sptOfficeUpdate")

			' A negative return is reported as an error but is still returned and written to
			' response OfficeKey.
			Dim keyValue As Long = d.ReturnValue
			If keyValue < 0 Then
				appendError(d.ReturnValue.ToString, "row", item("OfficeKey"), "adminOffice")
			End If
			response("OfficeKey") = keyValue
			Return keyValue

		End Function

		Public Sub deleteOfficeLine(ByVal item As ASObject)
			d.RemoveParameters()
			d.AddParameter("@OfficeKey", item("OfficeKey"))
			d.ExecNonQuery("sptOfficeDelete")
			If d.ReturnValue < 0 Then
				appendError(d.ReturnValue.ToString, "row", item("OfficeKey"), "adminOffice")
			End If
		End Sub
		Public Function updateEDI(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			' initRequest runs once here and again inside updateOffice.
			response = updateOffice(request)
			' When the top level has no OfficeKey, it is copied from response("data").
			If Not response.ContainsKey("OfficeKey") Then response.Add("OfficeKey", response("data")("OfficeKey"))
			Return response
		End Function

		''' <summary>
		''' Checks lengths, that NextProjectNum is a number and that Active is a boolean; any row
		''' error makes it return False.
		''' </summary>
		Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
			With validation
				.validLength("OfficeID", 50)
				.validLength("OfficeName", 200)
				.validNumber("NextProjectNum", 0, False)
				.validLength("ProjectNumPrefix", 20)
				.validBoolean("Active", True)

			End With

			Return Not validation.rowErrorsExist
		End Function

		''' <summary>
		''' OfficeID and OfficeName must both be present.
		''' </summary>
		Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
			With validation
				.required("OfficeID")
				.required("OfficeName")
			End With

			Return Not validation.rowErrorsExist
		End Function
	End Class

#End Region

End Namespace
