' Runs a saved report through an API request and returns its listing. runAPIReport loads the
' report definition with loadReport, copies caller-supplied prompt values into the definition's
' prompted conditions, adds company preferences, and passes the result to runListing. runListing
' sets up the user's culture, time zone and client-login company, checks access and the
' definition, maps the view's custom field directories, and then fetches and packages data through
' either the listing path or the dynamic custom-field path. Both methods work through shared class
' state such as parms, rptView, columnInfo and IsAPI, and runAPIReport sets IsAPI before
' runListing reads it.
Imports System.Data.SqlClient
Imports System.Web.HttpUtility
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GALTEVIO.Framework.BatchHandlers
Imports GrapeCity.ActiveReports.Export.Html
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Html.Section

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' runListing fills these from the report's columns, groups and conditions, and
    ''' reportDefinitionError checks them before any data is fetched.
    ''' </summary>
    Dim rptFields, rptGroups, rptConditions As Object

    ''' <summary>
    ''' Set to True when the Customizations preference contains "calrario"; it is never set back to
    ''' False here.
    ''' </summary>
    Dim customCalraRio As Boolean
    ''' <summary>
    ''' Replaced only when a caller passes an object, so a call without one keeps the earlier value.
    ''' </summary>
    Dim ApiObject As Object



    Public Function runAPIReport(ByVal request As ASObject, Optional currentApiObject As Object = Nothing) As ASObject
        Dim searchText As String
        ' initRequest fills parms from the request; if it fails, the already prepared response is
        ' returned without loading anything.
        If (Not initRequest(request, True, False)) Then Return response
        If currentApiObject IsNot Nothing Then
            ApiObject = currentApiObject
        End If

        UseCalcCaption = OverrideBlank(parms("useCalcCaption"), False, "")

        searchText = OverrideBlank(parms("searchText"))
        Dim rrReport As New RemoteObjectRequest(companyKey, userKey)
        rrReport.addParam("reportKey", parms("reportKey"))
        rrReport.addParam("prompts", parms("prompts"))
        ' A link-key request makes the listing export CSV data only.
        Dim isLinkKey As Boolean = OverrideBlank(parms("isLinkKey"), False, "")
        apiReportCFMaximum = OverrideBlank(parms("apiReportCFMaximum"), 0, "")
        ' Set before loadReport and runListing so both run in API mode; runListing uses it to add
        ' hideFields and apiFields and to record API report stats.
        IsAPI = True
        Dim rptDef As ASObject = loadReport(rrReport)

        Dim rrList As New RemoteObjectRequest(companyKey, userKey)
        rrList.addParam("report", rptDef("data"))
        rrList.addParam("restrictOptions", New ASObject)
        rrList.addParam("searchText", searchText)
        If isLinkKey Then
            rrList.addParam("ExportType", ReportRunManager.exportType.CSV_DATA_ONLY)
        End If
        ' The prompt loop below edits fields of the loaded definition's condition children, and
        ' rrList was given that same definition.
        Dim conditions As ASObject = rptDef("data")("conditions")
        If parms.ContainsKey("prompts") Then
            Dim prompts As ArrayList = parms("prompts")
            ' For each prompt, only the first matching condition field is updated, because Exit
            ' For ends the inner loop on a match.
            For Each condition As ASObject In prompts
                For Each field As ASObject In conditions("children")
                    ' The match ignores case and requires the field to be marked as a prompt
                    ' (prompt = 1); the field's name is compared with the prompt's name.
                    If OverrideBlank(condition("name")).ToLower = field("name").toLower And OverrideBlank(field("prompt"), 0, "") = 1 Then
                        Select Case OverrideBlank(field("dataType"), "string").ToLower
                            Case "date", "datetime"
                                If Not IsDate(OverrideBlank(condition("parameter1"))) Then
                                    Throw New Exception("Parameter1 is not a valid date")
                                Else
                                    ' A valid date is rewritten in the current culture's short
                                    ' date format, so any time part is dropped.
                                    condition("parameter1") = DateTime.Parse(condition("parameter1")).ToShortDateString
                                End If
                                ' parameter2 is optional and is checked only when it is not
                                ' absent or blank.
                                If OverrideBlank(condition("parameter2")) <> "" Then
                                    If Not IsDate(OverrideBlank(condition("parameter2"))) Then
                                        Throw New Exception("Parameter2 is not a valid date")
                                    Else
                                        condition("parameter2") = DateTime.Parse(condition("parameter2")).ToShortDateString
                                    End If
                                End If
                        End Select
                        ' An "Any Of" condition takes the prompt's raw value into parameter1 and
                        ' leaves parameter2 unchanged.
                        If OverrideBlank(field("conditionName")).ToLower = "Any Of".ToLower Then
                            field("parameter1") = OverrideBlank(condition("raw"))
                        Else
                            field("parameter1") = OverrideBlank(condition("parameter1"))
                            field("parameter2") = OverrideBlank(condition("parameter2"))
                        End If

                        Exit For
                    ElseIf OverrideBlank(condition("name")).ToLower = OverrideBlank(field("promptText")).ToLower And OverrideBlank(field("prompt"), 0, "") = 1 And OverrideBlank(field("calculated"), 0, "") = 1 Then
                        Select Case OverrideBlank(field("dataType"), "string").ToLower
                            Case "date", "datetime"
                                If Not IsDate(OverrideBlank(condition("parameter1"))) Then
                                    Throw New Exception("Parameter1 is not a valid date")
                                End If
                                If OverrideBlank(condition("parameter2")) <> "" AndAlso Not IsDate(OverrideBlank(condition("parameter2"))) Then
                                    Throw New Exception("Parameter2 is not a valid date")
                                End If
                        End Select
                        field("parameter1") = OverrideBlank(condition("parameter1"))
                        field("parameter2") = OverrideBlank(condition("parameter2"))
                        Exit For
                    End If
                Next
            Next
        End If
        Dim secur As New GALTEVIO.Framework.Rights(userKey, companyKey, True)
        Dim prefVals As ASObject = secur.loadPreferences(companyKey, "CustomReportAssignedProjectOnly,Customizations")
        rrList.addParam("customizations", OverrideBlank(prefVals("Customizations")))
        rrList.addParam("customReportAssignedProjectOnly", OverrideBlank(prefVals("CustomReportAssignedProjectOnly")))
        Return runListing(rrList)
    End Function

    ''' <summary>
    ''' Builds the listing for a report definition found in parms("report"), sent either by
    ''' runAPIReport or directly by a caller.
    ''' </summary>
    Public Function runListing(ByVal request As ASObject) As ASObject

        If (Not initRequest(request, True, False)) Then Return response
        Try
            ' The 900-second timeout and the open connection last through all data calls; each
            ' early return below switches auto-close back on first.
            db.CommandTimeOut = 900
            db.AutoCloseConnection = False 'keeps the connection open in between database calls

            s = New AppSession(userKey)
            Dim secur As New GALTEVIO.Framework.Rights(userKey, True)
            ' Defaults of 1033 for culture and 35 for time zone index apply when the user has no
            ' value set.
            culture = OverrideBlank(permissions.user("PrintCulture"), 1033, "")
            timeZoneIndex = OverrideBlank(permissions.user("TimeZoneIndex"), 35, "")
            SetUserDates()
            currentUserClientLogin = OverrideBlank(secur.ClientLogin, False, "")
            ' For a client login, a parent company uses its own key as the parent key, a child
            ' company uses its ParentCompanyKey, and otherwise the parent key is 0.
            If currentUserClientLogin = True Then
                currentClientLoginCompanyKey = secur.userASObject("CompanyKey")
                If currentClientLoginCompanyKey > 0 Then
                    Dim companyRow As DataRow = f.GetCompanyRow(currentClientLoginCompanyKey)
                    If OverrideBlank(companyRow("ParentCompany"), 0, "") = 1 Then
                        currentClientLoginCompanyIsParent = True
                        currentClientLoginParentCompanyKey = currentClientLoginCompanyKey
                    Else
                        If OverrideBlank(companyRow("ParentCompanyKey"), 0, "") > 0 Then
                            currentClientLoginParentCompanyKey = companyRow("ParentCompanyKey")
                        Else
                            currentClientLoginParentCompanyKey = 0
                        End If
                    End If
                Else
                    currentClientLoginCompanyKey = 0
                End If
            Else
                currentClientLoginCompanyKey = 0
            End If
            loadPreferences("")
            exportType = OverrideBlank(parms("ExportType"), 0, "")
            autoPrint = OverrideBlank(parms("AutoPrint"), False, "")
            searchText = scrubFreeSQLParameter(OverrideBlank(parms("searchText")), True)
            calendarReportKey = OverrideBlank(request("calendarReportKey"), 0, "")
            ' The report object is created only when an export type is requested; 0 means an
            ' on-screen listing.
            If exportType > 0 Then
                createRpt()
            End If

            Dim customizations As String = LCase(OverrideNull(Me.permissions.Pref("Customizations")))
            ' The preference string is lower-cased first, so the binary compare still matches any
            ' casing of "calrario".
            If InStr(customizations, "calrario", vbBinaryCompare) > 0 Then
                customCalraRio = True
            End If

            rptDef = parms("report")("report")
            reportKey = rptDef("ReportKey")
            reportID = OverrideBlank(rptDef("ReportID"))
            Dim viewKey As String = rptDef("ViewKey")
            rptConditions = parms("report")("conditions")
            rptFields = parms("report")("columns")
            rptGroups = parms("report")("groups")
            ' Views are looked up by "V" plus the view key, so ViewKey 12 finds node "V12".
            rptView = findNode(views("children"), "V" & viewKey.ToString)
            If Not canRunReport(reportKey, rptView) Then
                db.AutoCloseConnection = True
                Return setResponseAccessDenied()
            End If

            ' Any non-empty error text stops the run and returns those errors HTML-encoded.
            Dim errs As String = reportDefinitionError(rptFields, rptGroups, rptConditions)
            If errs.Length > 0 Then
                appendError(HtmlEncode(errs), "row", "", "")
                db.AutoCloseConnection = True
                Return response
            End If

            ' With CFLabel "Task" the prefix becomes "CF_Task_"; without a label it is "CF_".
            If rptView.ContainsKey("CFLabel") Then
                cfDir(1).Prefix = "CF_" + rptView("CFLabel") + "_"
            Else
                cfDir(1).Prefix = "CF_"
            End If
            cfDir(1).KeyField = OverrideBlank(rptView("CFKeyField"))
            cfDir(1).Entity = OverrideBlank(rptView("Entity"))
            cfDir(1).Label = OverrideBlank(rptView("CFLabel"))
            cfDir(1).FieldSetEntity = OverrideBlank(rptView("CFFieldSetEntity"))
            Dim c As Integer
            For c = 2 To MAX_CF
                ' Slots 2 to MAX_CF always get "CF_" plus the label plus "_", so an absent label
                ' gives "CF__".
                cfDir(c).Prefix = "CF_" + OverrideBlank(rptView(cfAttr("CFLabel", c))) + "_"
                cfDir(c).KeyField = OverrideBlank(rptView(cfAttr("CFKeyField", c)))
                cfDir(c).Entity = OverrideBlank(rptView(cfAttr("Entity", c)))
                cfDir(c).Label = OverrideBlank(rptView(cfAttr("CFLabel", c)))
                cfDir(c).FieldSetEntity = OverrideBlank(rptView(cfAttr("CFFieldSetEntity", c)))
            Next

            useTimelineFields = OverrideBlank(rptView("TimelineFields"), False, "")

            rptViewName = rptView("Name")
            hideFields = OverrideBlank(rptView("HideFields"))
            ' An empty HideFields value splits into a single empty entry.
            rptHideFields = hideFields.Split(",")

            searchFields = OverrideBlank(rptView("searchFields"))
            searchFieldOptions = OverrideBlank(rptView("searchFieldOptions"))

            'organize the column definitions into an asObject indexed by activefield name
            Dim entities As ASObject = findNode(views("children"), "standard")
            ' Standard entity columns go in first, so a view child with the same node name
            ' replaces them below.
            For Each entity As ASObject In entities("children")
                columnInfo(entity("nodeName")) = entity
            Next

            For Each child As ASObject In rptView("children")
                ' Children without a nodeName are keyed by their fieldName.
                columnInfo(OverrideBlank(child("nodeName"), OverrideBlank(child("fieldName")))) = child
                If IsNothing(child("showUserFullName")) = False Then
                    ' The key uses spaces in place of underscores, so "Assigned_To" is stored as
                    ' "Assigned To".
                    fullNameCond.Add(child("nodeName").Replace("_", " "), child("showUserFullName").ToString.ToLower)
                End If
            Next
            Dim reportType As Long = OverrideBlank(rptDef("ReportType"), 0, "")

            ' Report types 0, 1 and 3 use the listing path; type 2 and types above 3 use the
            ' dynamic custom-field path.
            If reportType < 2 Or reportType = 3 Then
                If Not errorsExist() Then
                    getListingData()
                    packageResults()
                    If IsAPI Then
                        data.Add("hideFields", hideFields)
                        data.Add("apiFields", OverrideBlank(rptView("ApiFields")))
                        updateAPIReportStats(reportKey)
                    Else
                        updateReportStats(reportKey)
                    End If
                End If

            Else
                ' Custom fields are loaded and added to columnInfo by name before the dynamic data
                ' is fetched, so packaging can find their definitions.
                getPlatCustomFields()
                For Each child As ASObject In customFieldArr
                    columnInfo(child("name")) = child
                Next
                If Not errorsExist() Then
                    getDynamicData()
                    packageResults()
                    ' The dynamic temp table is dropped only after packageResults has read its
                    ' rows.
                    dropDynamicTempTable()
                    If IsAPI Then
                        data.Add("hideFields", hideFields)
                        data.Add("apiFields", OverrideBlank(rptView("ApiFields")))
                        updateAPIReportStats(reportKey)
                    Else
                        updateReportStats(reportKey)
                    End If
                End If

            End If
        Catch ex As Exception
            ' The exception message and the encrypted stack trace go into the response errors, and
            ' setResponse still runs afterwards.
            appendError(ex.Message & Encrypt(ex.StackTrace, True, False, False), "row", "", "")
        End Try

        Return setResponse()
    End Function

End Class
End Namespace
