Imports System
Imports System.Data
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports wjf = GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Converters


Namespace Project

' This class is used by FlashRemoting to redirect remote service calls
Public Class PublishCalendar
	Inherits GALTEVIO.Framework.RemoteObjectHandler

	Private ser As WJsonSerializer


	''' <summary>
	''' Reads one calendar. Its Criteria column holds JSON that is turned into an ASObject. When no
	''' row is found the response carries no criteria.
	''' </summary>
	Function getData(ByVal request As ASObject) As ASObject
		' required to load an empty response object
		If Not initRequest(request) Then Return response

		Dim lKey As Long = u.OverrideBlank(parms("PublishCalendarKey"), 0)
		d.RemoveParameters()
		d.AddParameter("@PublishCalendarKey", lKey)
		Dim dr As DataRow = d.ExecuteDataRow("sptPublishCalendarGet")

		If dr IsNot Nothing Then
			Dim item As ASObject = getASObjectFromDataRow(dr)

			ser = New WJsonSerializer
			Dim criteria As ASObject = ser.DeserializeObject(u.OverrideBlank(item!Criteria))

			' The key and name overwrite any entries of the same name in the stored JSON.
			criteria("PublishCalendarKey") = lKey
			criteria("PublishCalendarName") = u.OverrideBlank(item!PublishCalendarName)
			response("criteria") = criteria

			' Security groups are returned unless the caller passes getSecurityData False.
			If u.OverrideBlank(parms("getSecurityData"), True) Then
				d.RemoveParameters()
				d.AddParameter("@PublishCalendarKey", lKey)
				addTable(d.ExecuteDataTable("sptPublishCalendarSecurityGetList"), "securityGroups")
			End If

		End If

		Return setResponse()
	End Function

	Function update(ByVal request As ASObject) As ASObject
		' required to load an empty response object
		If Not initRequest(request) Then Return response

		Dim item As ASObject = parms("item")

		' If SecurityGroupKeys is absent or not an array, groups stays Nothing and the security
		' rows are left untouched.
		Dim groups As Array	' maybe we don't want to update group security (if parm is absent)
		If item("SecurityGroupKeys") IsNot Nothing Then If TypeOf item("SecurityGroupKeys") Is Array Then groups = item("SecurityGroupKeys")

		Dim lKey As Long = u.OverrideBlank(item("PublishCalendarKey"), 0)
		Dim sName As String = u.OverrideBlank(item("PublishCalendarName"))

		' set these to null so we can exclude them from the update parm string
		item("SecurityGroupKeys") = Nothing
		item("PublishCalendarKey") = Nothing
		item("NewPublishCalendarName") = Nothing		' make sure this gets removed if present
		item("PublishCalendarName") = Nothing			' this needs to come from the sptPublishCalendarUpdate param

		' serialize the rest of these settings for processing on the server
		ser = New WJsonSerializer
		' Dates in the criteria are written as local timestamps with no offset.
		Dim sCriteria As String = ser.SerializeASObject(item, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")

		d.RemoveParameters()
		d.AddParameter("@PublishCalendarKey", lKey)
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@PublishCalendarName", sName)
		d.AddParameter("@Criteria", sCriteria)
		d.ExecNonQuery("sptPublishCalendarUpdate")
		' The procedure's return value becomes the key that is sent back and used for the security
		' rows below.
		lKey = d.ReturnValue

		response("PublishCalendarKey") = lKey

		' Security is replaced wholesale: every row for the calendar is deleted, then one row is
		' inserted per group. An empty array clears all access rows.
		If groups IsNot Nothing Then
			Dim sSQL As String = "DELETE tPublishCalendarSecurity WHERE PublishCalendarKey = " & CStr(lKey)
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, sSQL, True)

			' Each element must convert to Long.
			For Each group As Long In groups
				sSQL = "INSERT tPublishCalendarSecurity (PublishCalendarKey, SecurityGroupKey) VALUES (" & lKey.ToString & ", " & group.ToString & ")"
				d.ExecNonQuery(CommandType.Text, sSQL, True)
			Next
		End If

		Return setResponse()
	End Function

	Function delete(ByVal request As ASObject) As ASObject
		' required to load an empty response object
		If Not initRequest(request) Then Return response


		d.RemoveParameters()
		d.AddParameter("@PublishCalendarKey", u.OverrideBlank(parms("PublishCalendarKey"), 0))
		d.ExecNonQuery("sptPublishCalendarDelete")

		Return setResponse()
	End Function

	''' <summary>
	''' Loads the calendar criteria without security data, then passes them to the traffic task
	''' query under a fresh request for this company and user. Nothing is added if the calendar or
	''' its criteria are missing.
	''' </summary>
	Function getTasks(ByVal request As ASObject) As ASObject
		' required to load an empty response object
		If Not initRequest(request) Then Return response

		Dim oRequest As New GALTEVIO.Framework.RemoteObjectRequest(request)
		oRequest.addParam("getSecurityData", False)

		' get the criteria first
		Dim getCriteriaResponse As ASObject = getData(oRequest)

		If getCriteriaResponse IsNot Nothing Then
			Dim criteria As ASObject = getCriteriaResponse!criteria

			If criteria IsNot Nothing Then
				response("criteria") = criteria

				oRequest = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
				oRequest.addParam("Criteria", criteria)

				Dim oTraffic As New Traffic
				getCriteriaResponse = oTraffic.getTrafficCalendarTasks(oRequest)

				response("getTasksResponse") = getCriteriaResponse
			End If
		End If

		Return setResponse()
	End Function
	

End Class

End Namespace
