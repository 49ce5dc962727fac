' Handles the current company's offices: it reads one office, lists offices, saves and deletes
' office lines, and validates imported rows. Each request method calls initRequest first and
' returns the already prepared response if that fails. Every stored procedure call clears the
' shared d parameters and then adds its own. updateOffice passes the submitted lines to updateDM,
' with updateOfficeLine as both update callbacks and deleteOfficeLine for deletions.
' RescheduleProjects is converted to local time when listed and back to UTC when saved, using the
' office time zone or the company default.
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
Public Class Office
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation


    ' -----------------------------------------------------
    ' Global Options > Lists > Numbering Styles
    Function getData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return Me.response

        d.RemoveParameters()
        ' A blank OfficeKey becomes 0, and the current companyKey is always sent with the key and
        ' ID.
        d.AddParameter("@OfficeKey", u.OverrideBlank(parms.Item("OfficeKey"), 0), 0)
        d.AddParameter("@OfficeID", u.OverrideBlank(parms.Item("OfficeID")), 0)
        d.AddParameter("@CompanyKey", Me.companyKey, 0)
        Dim table As DataTable = d.ExecuteDataTable("sptOfficeGet")

        '' Set Line Item
        Me.addTable(table, "table")

        Return Me.setResponse()

    End Function


    ' -----------------------------------------------------
    Function loadOffices(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return Me.response
        ' Reading a single office with getData skips this access check, but listing requires it.
        If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return Me.setResponseAccessDenied()

        packageSetup(Me.Data, , , "ProjectNumStyle")

        '' Set company default timezone
        Dim defaultTimeZone As Long = 35
        ' The time zone falls back to 35 when there is no company row or its TimeZoneIndex is
        ' null. updateOfficeLine repeats this lookup, so loading and saving use the same fallback.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", Me.companyKey, 0)
        Dim companyRow As DataRow = d.ExecuteDataRow("sptCompanyGet")
        If Not companyRow Is Nothing Then defaultTimeZone = u.OverrideNull(companyRow("TimeZoneIndex"), 35)

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", Me.companyKey, 0)
        d.AddParameter("@Active", -1)
        Dim table As DataTable = d.ExecuteDataTable("sptOfficeGetList")
        For Each row As DataRow In table.Rows
            '' Converts culture value to string reprensenation
            If u.OverrideNull(row("OfficeCulture"), 0) > 0 Then
                ' OfficeCulture is used as an index into u.ci only when it is above zero, so a
                ' zero or null value leaves CultureName as returned.
                Dim index As Integer = row("OfficeCulture")
                row("CultureName") = u.ci(index).EnglishName
            End If
            ' A row with a blank TimeZoneIndex is converted with the company default instead.
            u.RowToLocalTime(row, "RescheduleProjects", u.OverrideBlank(row("TimeZoneIndex"), defaultTimeZone))
        Next
        ' The default is sent to the client so it has a zone for offices that have none.
        Me.Data("defaultTimeZone") = defaultTimeZone
        Me.addTable(table, "list")

        '' List of WebDavServers
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", Me.companyKey, 0)
        Dim servers = d.ExecuteDataTable("sptWebDavServerGetList")
        ' WebDAV servers are sent as a lookup list of Name paired with WebDavServerKey.
        Me.Data("servers") = LookupUtils.packageLookupList(servers, "Name", "WebDavServerKey")

        Return Me.setResponse()

    End Function

    ' -----------------------------------------------------
    Function updateOffice(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return Me.response
        If Not hasRight("adminsetup_globaloptionslists") Then Return Me.setResponseAccessDenied()

        ' keyMap holds whatever updateDM returns for the processed lines.
        Me.response("keyMap") = Me.updateDM(parms.Item("lines"), "lines", "OfficeKey", New DataManager.UpdateMethodCall(AddressOf Me.updateOfficeLine), New DataManager.UpdateMethodCall(AddressOf Me.updateOfficeLine), New DataManager.DeleteMethodCall(AddressOf Me.deleteOfficeLine))

        Return Me.setResponse()

    End Function

    '----------------------------------------------------------
    Private Function updateOfficeLine(ByVal item As ASObject) As Long

        '' Set company default timezone
        Dim defaultTimeZone As Long = 35
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", Me.companyKey, 0)
        Dim companyRow As DataRow = d.ExecuteDataRow("sptCompanyGet")
        If Not companyRow Is Nothing Then defaultTimeZone = u.OverrideNull(companyRow("TimeZoneIndex"), 35)

        d.RemoveParameters()
        d.AddParameter("@OfficeKey", u.DBValue(item.Item("OfficeKey"), 0), 0)
        d.AddParameter("@CompanyKey", Me.companyKey, 0)
        d.AddParameter("@OfficeID", u.DBValue(item.Item("OfficeID")), 0)
        d.AddParameter("@OfficeName", u.DBValue(item.Item("OfficeName")), 0)
        d.AddParameter("@ProjectNumPrefix", u.DBValue(item.Item("ProjectNumPrefix")), 0)
        d.AddParameter("@NextProjectNum", u.OverrideBlank(item.Item("NextProjectNum"), 0), 0)
        d.AddParameter("@Active", u.OverrideBlank(item.Item("Active"), 0), 0)
        d.AddParameter("@AddressKey", u.OverrideBlank(item.Item("AddressKey"), 0), 0)
        d.AddParameter("@WebDavServerKey", u.OverrideBlank(item.Item("WebDavServerKey"), 0), 0)
        d.AddParameter("@OfficeCulture", u.DBValue(u.OverrideBlank(item.Item("OfficeCulture"), 0), 0), 0)
        ' A blank RescheduleProjects is saved as DBNull. Otherwise the local date is converted to
        ' UTC with the line's TimeZoneIndex, or with the company default when that is blank. This
        ' mirrors the conversion done in loadOffices.
        d.AddParameter("@RescheduleProjects", u.DBDateValue(IIf(u.OverrideBlank(item.Item("RescheduleProjects")) = "", DBNull.Value, u.ToUTCTime(u.OverrideBlank(item.Item("RescheduleProjects"), Date.MinValue), CInt(u.OverrideBlank(item.Item("TimeZoneIndex"), defaultTimeZone)))), False), 0)
        d.AddParameter("@WJApp", 1, 0)
        ' The saved TimeZoneIndex is the submitted value, so the default only affects the
        ' conversion above and is never stored.
        d.AddParameter("@TimeZoneIndex", u.DBValue(item.Item("TimeZoneIndex")), 0)
        d.AddParameter("@OfficeColor", u.OverrideBlank(item.Item("OfficeColor"), ""))

        d.ExecNonQuery("sptOfficeUpdate")

        ' A negative return value is recorded as an error against the submitted OfficeKey, yet it
        ' is still put on the response and returned to updateDM.
        Dim key As Long = d.ReturnValue
        If key < 0 Then
            Me.appendError(d.ReturnValue, "row", item.Item("OfficeKey"), "adminOffice")
        End If

        ' Each line overwrites this entry, so with several lines the last one processed wins.
        Me.response("OfficeKey") = key
        Return key

    End Function

    ' -----------------------------------------------------
    Public Sub deleteOfficeLine(ByVal item As ASObject)

        '' Only offices of the current company may be deleted
        d.RemoveParameters()
        d.AddParameter("@OfficeKey", u.OverrideBlank(item.Item("OfficeKey"), 0), 0)
        d.AddParameter("@OfficeID", u.OverrideBlank(item.Item("OfficeID")), 0)
        d.AddParameter("@CompanyKey", Me.companyKey, 0)
        ' If the key and ID give no row for this company, nothing is deleted and no error is
        ' recorded.
        Dim owned As DataTable = d.ExecuteDataTable("sptOfficeGet")
        If owned Is Nothing OrElse owned.Rows.Count = 0 Then Return

        d.RemoveParameters()
        ' Only the raw OfficeKey reaches the delete, so the check above is the only thing tying
        ' the deletion to the company.
        d.AddParameter("@OfficeKey", item.Item("OfficeKey"), 0)

        d.ExecNonQuery("sptOfficeDelete")
        If d.ReturnValue < 0 Then
            Me.appendError(d.ReturnValue, "row", item.Item("OfficeKey"), "adminOffice")
        End If

    End Sub

    ' -----------------------------------------------------
    Function updateEDI(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return Me.response

        ' updateOffice runs initRequest again on the same request, and its response replaces the
        ' current one.
        Me.response = updateOffice(request)

        '' Add OfficeKey from data when no office line has set it
        If Not Me.response.ContainsKey("OfficeKey") Then Me.response.Add("OfficeKey", Me.response.Item("data")("OfficeKey"))

        Return Me.response

    End Function

#Region "Validation"

    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.prepImport

        ' Checks field lengths and the formats of the number and boolean fields. Presence is
        ' checked in validateData.
        With validation

            .validLength("OfficeID", 50)
            .validLength("OfficeName", 200)

            .validNumber("NextProjectNum")
            .validLength("ProjectNumPrefix", 20)
            .validBoolean("Active")

        End With

        ' The result is false whenever the validation reports row errors after these checks.
        Return Not validation.rowErrorsExist()

    End Function
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

        With validation

            ' Only OfficeID and OfficeName are required. Every other field may be missing.
            .required("OfficeID")
            .required("OfficeName")

        End With

        Return Not validation.rowErrorsExist()

    End Function

#End Region

End Class
End Namespace
