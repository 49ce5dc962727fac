' Serves a REST-style endpoint for saved report views. GET loads one report by the reportKey
' query-string value through ReportingManager and adds its "data" item to the response under
' "report". PUT saves a batch of report definitions, one stored-procedure call per item, and
' records a success or error entry for each. DELETE removes a report only when the AllowAPIDeletes
' setting is on, and POST throws NotImplementedException. The handlers share the base class's
' request, parms, data, context, companyKey, userKey and reportKey.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class View
    Inherits APIBase

    ''' <summary>
    ''' Keeps the route path on the base class's path field.
    ''' </summary>
    Sub New(ByVal path As String)
        Me.path = path
    End Sub

    ''' <summary>
    ''' Acts only when reportKey is present and non-empty; a non-numeric value makes Long.Parse
    ''' throw, and the message is recorded by the Catch.
    ''' </summary>
    Overrides Sub getHandler()
        Dim ro As New RemoteObjectRequest(companyKey, userKey)
        Dim rm As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
        Dim asResult As New ASObject

        Try
            If request.QueryString.HasKeys Then
                If request.QueryString("reportKey") IsNot Nothing Then
                    If request.QueryString("reportKey").Length > 0 Then
                        Dim reportKey As Long = Long.Parse(request.QueryString("reportKey"))

                        ' Clearing first ensures the request carries reportKey as its only
                        ' parameter.
                        ro.clearParams()
                        ro.addParam("reportKey", reportKey)
                        asResult = rm.loadReport(ro)

                    End If
                End If
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message)

        Finally

        End Try
        ' Outside the Try, so this line runs whether or not a report was loaded.
        data.Add("report", asResult.Item("data"))

    End Sub


    Overrides Sub postHandler()
        ' POST is not supported on this endpoint.
        Throw New NotImplementedException
    End Sub


    ''' <summary>
    ''' Expects parms("array") to hold the items to save. For example, 101 items give 429 with error
    ''' code -900, 0 items give 400 with -901, and 1 to 100 are processed one by one.
    ''' </summary>
    Overrides Sub putHandler()
        Dim asReport As New ASObject
        Dim asResponse As New ASObject
        Dim asListing As New ASObject

        If parms.Item("array").Length > 100 Then
            'Too many
            asListing.Clear()
            ' CInt turns the string "-900" into the integer -900.
            asListing.Add("error", responseErrors(CInt("-900"), "company"))
            appendError(asListing)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            Return

        ElseIf parms.Item("array").Length = 0 Then
            'Nothing to do
            asListing.Clear()
            asListing.Add("error", responseErrors(CInt("-901"), "company"))
            appendError(asListing)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Return

        Else
            ' saveListing overwrites Me.reportKey with each saved key, so the starting value is
            ' captured here and restored before every item. Without that, item two would start
            ' from item one's new key.
            Dim startReportKey = Me.reportKey
            For Each asReportInput As ASObject In parms.Item("array")
                asListing = New ASObject
                asResponse = New ASObject
                asReport = New ASObject

                Me.reportKey = startReportKey
                Dim reportKey As Long
                Try
                    ' A failure here skips only this item; Continue For moves on, so the rest of
                    ' the batch is still saved.
                    reportKey = saveListing(asReportInput)
                Catch ex As Exception
                    appendError("Unknown error: " & ex.Message)
                    Continue For
                End Try

                If asResponse.ContainsKey("errors") Then
                    ' Before the error entry is built, the item's gridKey, when non-blank, is
                    ' copied to the base class.
                    If u.OverrideBlank(asReportInput.Item("gridKey")).Length > 0 Then
                        Me.gridKey = asReportInput.Item("gridKey")
                    End If
                    asListing.Add("error", responseErrors(asResponse, "view", StatusCodes.BAD_REQUEST))
                    appendError(asListing)
                Else
                    ' The success entry echoes the submitted item and adds the saved key as a
                    ' string.
                    asListing.Add("data", asReportInput)
                    asListing.Add("reportKey", reportKey.ToString)
                    appendSuccess(asListing)
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Clears the parameters left from any earlier call, binds one parameter per report field, runs
    ''' sptReportListingUpdateP and returns the procedure's return value.
    ''' </summary>
    Private Function saveListing(ByVal asReport As ASObject) As Long
        d.RemoveParameters(False)
        d.AddParameter("@ReportKey", u.OverrideBlank(asReport.Item("reportKey"), 0L, ""))
        d.AddParameter("@Name", asReport.Item("name"))
        d.AddParameter("@ReportType", u.OverrideBlank(asReport.Item("reportType"), 0L, ""))
        d.AddParameter("@FieldDefinition", u.DBValue(asReport.Item("fieldDefinition")))
        ' Every report saved through this path is bound as private, whatever the input says.
        d.AddParameter("@Private", 1L)
        ' Ownership and audit keys come from the caller's context, not from the submitted item.
        d.AddParameter("@UserKey", u.DBValue(userKey))
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ViewKey", asReport.Item("viewKey"))
        d.AddParameter("@ReportHeading1", u.DBValue(asReport.Item("reportHeading1")))
        d.AddParameter("@ReportHeading1Align", u.DBValue(asReport.Item("reportHeading1Align")))
        d.AddParameter("@ReportHeading2", u.DBValue(asReport.Item("reportHeading2")))
        d.AddParameter("@ReportHeading2Align", u.DBValue(asReport.Item("reportHeading2Align")))
        d.AddParameter("@Orientation", u.OverrideBlank(asReport.Item("orientation"), 0L, ""))
        d.AddParameter("@ReportID", u.DBValue(asReport.Item("reportID")))
        d.AddParameter("@GroupByDefinition", u.DBValue(asReport.Item("groupByDefinition")))
        d.AddParameter("@ConditionDefinition", u.DBValue(asReport.Item("conditionDefinition")))
        d.AddParameter("@LockedColumns", u.OverrideBlank(asReport.Item("lockedColumns"), 0L, ""))
        d.AddParameter("@DefaultReportKey", u.DBValue(u.OverrideBlank(asReport.Item("defaultReportKey"), 0L, ""), 0L))
        d.AddParameter("@AutoExpandGroups", u.OverrideBlank(asReport.Item("autoExpandGroups"), 0L, ""))
        d.AddParameter("@ReportFilter", u.DBValue(asReport.Item("reportFilter")))
        d.AddParameter("@GroupBy", u.OverrideBlank(asReport.Item("groupBy"), 0L, ""))
        d.AddParameter("@ShowConditions", u.OverrideBlank(asReport.Item("showConditions"), 0L, ""))
        d.AddParameter("@ReportGroupKey", u.OverrideBlank(asReport.Item("reportGroupKey"), 0L, ""))
        d.AddParameter("@AutoRun", u.OverrideBlank(asReport.Item("autoRun"), 0L, ""))
        d.AddParameter("@Description", u.DBValue(asReport.Item("description")))
        d.AddParameter("@UpdateByKey", userKey)
        d.AddParameter("@DisplayType", u.DBValue(u.OverrideBlank(asReport.Item("displayType"))))
        d.AddParameter("@TabName", u.DBValue(asReport.Item("tabName")))
        d.AddParameter("@DataTargetUpper", u.OverrideBlank(asReport.Item("dataTargetUpper"), 0.0, "", 2))
        d.AddParameter("@DataTargetLower", u.OverrideBlank(asReport.Item("dataTargetLower"), 0.0, "", 2))
        d.AddParameter("@MaxItemCount", u.OverrideBlank(asReport.Item("maxItemCount"), 12L, ""))
        d.AddParameter("@XAxisLabel", u.DBValue(asReport.Item("xAxisLabel")))
        d.AddParameter("@YAxisLabel", u.DBValue(asReport.Item("yAxisLabel")))
        d.AddParameter("@PivotSettings", u.DBValue(asReport.Item("pivotSettings")))
        d.AddParameter("@XAxisHasCField", u.DBValue(asReport.Item("xAxisHasCField"), 0L))
        d.AddParameter("@YAxisHasCField", u.DBValue(asReport.Item("yAxisHasCField"), 0L))
        d.AddParameter("@SeriesHasCField", u.DBValue(asReport.Item("seriesHasCField"), 0L))

        d.ExecNonQuery("sptReportListingUpdateP")
        ' The procedure's return value becomes the report key, and it also replaces Me.reportKey.
        Me.reportKey = d.ReturnValue
        Return Me.reportKey
    End Function

    Overrides Sub deleteHandler()
        ' Deletion runs only when the AllowAPIDeletes setting converts to True; otherwise
        ' responseInvalid is used.
        Dim accessAllowed As Boolean = CBool(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False))

        If Not accessAllowed Then
            responseInvalid()

        Else
            Dim rm As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
            Dim ro As New RemoteObjectRequest(companyKey, userKey)


            Dim asResult As New ASObject

            Try
                If request.QueryString.HasKeys Then
                    If request.QueryString("reportKey") IsNot Nothing Then
                        If request.QueryString("reportKey").Length > 0 Then
                            ' CLng rounds a decimal string such as "12.6" to 13, while a
                            ' non-numeric value throws and is caught below.
                            Dim reportKey As Long = CLng(request.QueryString("reportKey"))

                            ro.clearParams()

                            Dim asReport As New ASObject
                            ' deleteView receives the key inside a nested object under "report",
                            ' as "ReportKey", unlike the flat reportKey parameter used by GET.
                            asReport.Add("ReportKey", reportKey)

                            ro.addParam("report", asReport)

                            rm.deleteView(ro)

                            ' The success message is added only if deleteView returned without
                            ' throwing.
                            asResult.Add("message", "Report Deleted.")
                            appendSuccess(asResult)

                        End If
                    End If
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)

            Finally

            End Try
        End If
    End Sub
End Class
End Namespace
