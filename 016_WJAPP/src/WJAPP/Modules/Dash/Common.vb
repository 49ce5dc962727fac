' Serves the dashboard screens. Each public entry point first calls initRequest and, when it
' returns False, hands back the current response at once. Dashboard IDs are mapped to view-right
' names by one ten-case table, kept in getReportRight and repeated inline in loadDash and
' refreshGraphs. The private refreshGraphs overload asks the reporting manager for graphs and
' widgets and copies them into the shared data object before setResponse is returned. Layout
' saving, report creation, copying, importing and deleting build parameter sets for the named
' sptReport procedures. Where a new report key comes back, createReport, copyGraph and importGraph
' hand it to loadReport.
Namespace WJAPP.Modules.Dash
Public Class Common
	Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Checks only that the caller holds the right for the requested dashboard and adds nothing to
    ''' data itself.
    ''' </summary>
    Public Function initDashBoard(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        Dim reportID = u.OverrideBlank(parms.Item("reportID"))
        If Not getReportRight(reportID) Then Return setResponseAccessDenied()
        Return Me.setResponse
	End Function

    ''' <summary>
    ''' Maps a dashboard ID to its guarding right and asks getRight about it; for example
    ''' "AdminDash" checks "viewDashManager" and "PMnDash" checks "viewDashPM". An ID outside the
    ''' ten cases is passed to getRight as an empty name. refreshGraphs repeats this table instead
    ''' of calling here, so a new dashboard ID has to be added in both places.
    ''' </summary>
    Private Function getReportRight(ByVal reportID As String) As Boolean
        Dim rightName As String = ""
        Select Case reportID
            Case "CreativeDash"
                rightName = "viewDashCreative"
            Case "SalesDash"
                rightName = "viewDashSales"
            Case "PMnDash"
                rightName = "viewDashPM"
            Case "RMDash"
                rightName = "viewDashRM"
            Case "PurchasingDash"
                rightName = "viewDashPurchasing"
            Case "BillingDash"
                rightName = "viewDashBilling"
            Case "MediaDash"
                rightName = "viewDashMedia"
            Case "AccountingDash"
                rightName = "viewDashAccounting"
            Case "AdminDash"
                rightName = "viewDashManager"
            Case "OwnerDash"
                rightName = "viewDashOwner"
        End Select
        Return getRight(rightName)
    End Function

	Public Function loadDash(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        ' packageSetup runs only when loaded("loaded") is false; its list holds "reportsdesign"
        ' and the same ten dashboard rights as the table in getReportRight.
        If Not loaded("loaded") Then
            packageSetup(data, "", "reportsdesign,viewDashCreative,viewDashSales,viewDashPM,viewDashRM,viewDashPurchasing,viewDashBilling,viewDashMedia,viewDashAccounting,viewDashManager,viewDashOwner")
        End If

        'get the report or widget
        'need to load the report
        'then run it
        Dim reportID = u.OverrideBlank(parms.Item("reportID"))
        Dim rightName As String = ""
        Select Case reportID
            Case "CreativeDash"
                rightName = "viewDashCreative"
            Case "SalesDash"
                rightName = "viewDashSales"
            Case "PMnDash"
                rightName = "viewDashPM"
            Case "RMDash"
                rightName = "viewDashRM"
            Case "PurchasingDash"
                rightName = "viewDashPurchasing"
            Case "BillingDash"
                rightName = "viewDashBilling"
            Case "MediaDash"
                rightName = "viewDashMedia"
            Case "AccountingDash"
                rightName = "viewDashAccounting"
            Case "AdminDash"
                rightName = "viewDashManager"
            Case "OwnerDash"
                rightName = "viewDashOwner"
        End Select

        ' VB's And does not short-circuit, so getReportRight runs for every ID. Access is refused
        ' only when that check fails and the ID is neither "ProjectDashboard" nor "HomeDashboard",
        ' so those two pass without any dashboard right.
        If Not getReportRight(reportID) And reportID <> "ProjectDashboard" And reportID <> "HomeDashboard" Then Return setResponseAccessDenied()

        ' The three-argument call binds to the private refreshGraphs overload, which fills data
        ' with graphs, widgets and security groups before setResponse is returned.
        refreshGraphs(reportID, u.OverrideBlank(parms.Item("reportKey"), 0, ""), u.OverrideBlank(parms("securityGroupKey"), 0, ""))
        Return Me.setResponse
	End Function

	Public Function refreshGraphs(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        'get the report or widget
        'need to load the report
        'then run it
        Dim reportID = u.OverrideBlank(parms.Item("reportID"))
        Dim rightName As String = ""
        Select Case reportID
            Case "CreativeDash"
                rightName = "viewDashCreative"
            Case "SalesDash"
                rightName = "viewDashSales"
            Case "PMnDash"
                rightName = "viewDashPM"
            Case "RMDash"
                rightName = "viewDashRM"
            Case "PurchasingDash"
                rightName = "viewDashPurchasing"
            Case "BillingDash"
                rightName = "viewDashBilling"
            Case "MediaDash"
                rightName = "viewDashMedia"
            Case "AccountingDash"
                rightName = "viewDashAccounting"
            Case "AdminDash"
                rightName = "viewDashManager"
            Case "OwnerDash"
                rightName = "viewDashOwner"
        End Select

        ' A known dashboard ID needs its own view right. Any other ID is checked instead with
        ' hasRight against the two dashboard-admin right names, so unlisted dashboards are gated
        ' by those rights alone.
        If rightName.Length > 0 Then
            If Not getRight(rightName) Then Return setResponseAccessDenied()
        Else
            If Not hasRight("adminCompanyDashboards,adminPersonalDashboards", True) Then Return setResponseAccessDenied()
        End If

        ' The private overload's return value is discarded; only the lists it copies into data
        ' reach the caller.
        refreshGraphs(parms.Item("reportID"), u.OverrideBlank(parms.Item("reportKey"), 0, ""), u.OverrideBlank(parms.Item("securityGroupKey"), 0, ""))
        Return Me.setResponse
    End Function

    ''' <summary>
    ''' Builds a fresh request carrying the handler's company and user keys plus the three
    ''' parameters, asks ReportingManager.getGraphs for them, and copies the graphs, widgets and
    ''' securitygroups entries of the reply's data object into this handler's data. The local
    ''' response shadows the inherited field, so the handler's own response is not replaced; what is
    ''' returned is the manager's reply.
    ''' </summary>
    Private Function refreshGraphs(ByVal reportID As String, Optional ByVal reportKey As Long = 0, Optional ByVal securityGroupKey As Long = 0) As com.TheSilentGroup.Fluorine.ASObject

        Dim rptRequest As GALTEVIO.Framework.RemoteObjectRequest = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        rptRequest.addParam("reportID", reportID)
        rptRequest.addParam("reportKey", reportKey)
        rptRequest.addParam("securityGroupKey", securityGroupKey)

        Dim rpt As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
        Dim response As com.TheSilentGroup.Fluorine.ASObject = rpt.getGraphs(rptRequest)
        data.Item("graphs") = response.Item("data").Item("graphs")
        data.Item("widgets") = response.Item("data").Item("widgets")
        data.Item("securitygroups") = response.Item("data").Item("securitygroups")
        Return response
    End Function

    Public Function saveDashboardLayout(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return Me.response

        ' returnList collects only the reports created during this call, pairing each new
        ' ReportKey with the DisplayType sent as WidgetID.
        Dim returnList As New ArrayList
        Dim newReport As com.TheSilentGroup.Fluorine.ASObject

        ' parms("reports") must hold an Object() whose elements are ASObjects, or the cast in the
        ' loop header throws.
        For Each item As com.TheSilentGroup.Fluorine.ASObject In CType(parms.Item("reports"), Object())
            Dim reportKey As Long = u.OverrideBlank(item.Item("ReportKey"), 0, "")
            ' A ReportKey of 0 marks an unsaved widget. It is created first, and its new key is
            ' then used in the position block below, so new and existing widgets both reach the
            ' position update.
            If reportKey = 0 Then 'this is a graph that has not been saved
                reportKey = createReportInternal(item)

                newReport = New com.TheSilentGroup.Fluorine.ASObject
                newReport.Item("ReportKey") = reportKey
                newReport.Item("WidgetID") = item.Item("DisplayType")
                returnList.Add(newReport)
            End If

            ' This block follows createReportInternal, which sets up its own parameters on db, so
            ' it has to stay after that call.
            db.RemoveParameters(False)
            db.AddParameter("@ReportKey", reportKey)
            db.AddParameter("@XPos", item.Item("XPos"))
            db.AddParameter("@YPos", item.Item("YPos"))
            db.AddParameter("@Height", item.Item("Height"))
            db.AddParameter("@Width", item.Item("Width"))
            db.ExecNonQuery("sptReportUpdatePosition")

        Next
        ' The created keys go into response rather than data, and they are set before setResponse
        ' is called.
        response.Item("returnList") = returnList.ToArray

        Return setResponse()
    End Function

    ''' <summary>
    ''' Creates a report row from a widget item and returns db.ReturnValue, which callers take as
    ''' the new report key. Only the name, view, heading, report ID, display type, security group,
    ''' widget entity and widget tab come from the item. Everything else is fixed: Private 0,
    ''' AutoRun 1, MaxItemCount 12, the current user key as UserKey and UpdateByKey, and "Bar" as
    ''' the DisplayType fallback argument.
    ''' </summary>
    Private Function createReportInternal(ByVal item As com.TheSilentGroup.Fluorine.ASObject) As Long

        Dim isGraph As Boolean = u.OverrideBlank(item.Item("isGraph"), False, "")
        ' The report type is 3 for a graph, 5 when DisplayType is "Report", and 4 otherwise.
        ' isGraph is tested first, so an item with isGraph true and DisplayType "Report" gets 3,
        ' while one with isGraph false and DisplayType "Pie" gets 4.
        Dim reportType As Integer = 4
        If isGraph Then
            reportType = 3
        ElseIf u.OverrideBlank(item.Item("DisplayType")) = "Report" Then
            reportType = 5
        End If

        db.RemoveParameters(False)
        db.AddParameter("@ReportKey", 0)
        db.AddParameter("@Name", u.DBValue(u.OverrideBlank(item.Item("Name"))))
        db.AddParameter("@ReportType", reportType)
        db.AddParameter("@FieldDefinition", "")
        db.AddParameter("@Private", 0)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@ViewKey", u.DBValue(u.OverrideBlank(item.Item("ViewKey"))))
        db.AddParameter("@ReportHeading1", u.DBValue(u.OverrideBlank(item.Item("ReportHeading1"))))
        db.AddParameter("@ReportHeading1Align", 1)
        db.AddParameter("@ReportHeading2", DBNull.Value)
        db.AddParameter("@ReportHeading2Align", 1)
        db.AddParameter("@Orientation", 0)
        db.AddParameter("@ReportID", u.DBValue(item.Item("ReportID")))
        db.AddParameter("@GroupByDefinition", "")
        db.AddParameter("@ConditionDefinition", "")
        db.AddParameter("@LockedColumns", 0)
        db.AddParameter("@DefaultReportKey", 0)
        db.AddParameter("@AutoExpandGroups", 1)
        db.AddParameter("@ReportFilter", DBNull.Value)
        db.AddParameter("@GroupBy", 0)
        db.AddParameter("@ShowConditions", 0)
        db.AddParameter("@ReportGroupKey", 0)
        db.AddParameter("@AutoRun", 1)
        db.AddParameter("@Description", DBNull.Value)
        db.AddParameter("@UpdateByKey", userKey)
        db.AddParameter("@DisplayType", u.DBValue(u.OverrideBlank(item.Item("DisplayType"), "Bar")))
        db.AddParameter("@TabName", DBNull.Value)
        db.AddParameter("@DataTargetUpper", 0.0)
        db.AddParameter("@DataTargetLower", 0.0)
        db.AddParameter("@MaxItemCount", 12)
        db.AddParameter("@XAxisLabel", DBNull.Value)
        db.AddParameter("@YAxisLabel", DBNull.Value)
        db.AddParameter("@SecurityGroupKey", u.DBValue(u.OverrideBlank(item.Item("SecurityGroupKey"), 0, "")))
        db.AddParameter("@WidgetEntityKey", u.DBValue(u.OverrideBlank(item.Item("WidgetEntityKey"), 0, "")))
        db.AddParameter("@WidgetTabKey", u.DBValue(u.OverrideBlank(item.Item("WidgetTabKey"), 0, "")))
        db.ExecNonQuery("sptReportListingUpdateP")
        Return db.ReturnValue
    End Function

    ''' <summary>
    ''' Finds the chosen view among the children of rpt.views by comparing nodeName with the
    ''' request's viewKey. The loop has no early exit, so the last matching child wins. If nothing
    ''' matches, view stays Nothing and the first read after the loop throws.
    ''' </summary>
    Public Function createReport(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        Dim rpt As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
        Dim view As com.TheSilentGroup.Fluorine.ASObject = Nothing
        For Each child As com.TheSilentGroup.Fluorine.ASObject In rpt.views.Item("children")
            If child.Item("nodeName") = parms.Item("viewKey") Then view = child
        Next
        parms.Item("Name") = view.Item("Description")
        ' ViewKey drops the first character of the node name; for example, a nodeName of "x42"
        ' becomes "42".
        parms.Item("ViewKey") = view.Item("nodeName").ToString.Substring(1)
        parms.Item("ReportHeading1") = view.Item("Description")
        ' parms itself is passed, so any isGraph, DisplayType, ReportID or SecurityGroupKey sent
        ' with the request also shapes the new report, alongside the three fields set just above.
        Dim reportKey As Long = createReportInternal(Me.parms)
        Dim rptRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        rptRequest.addParam("reportKey", reportKey)
        ' The loaded report replaces the handler's response before setResponse, so the client
        ' receives loadReport's result rather than dashboard data.
        Me.response = rpt.loadReport(rptRequest)
        Return setResponse()
    End Function

    ''' <summary>
    ''' reportKey selects between two flows. With reportKey 0, a zero return value triggers a full
    ''' dashboard reload. With a non-zero key, updateCurrent echoes copyToCurrent; when the return
    ''' value is positive and copyToCurrent is set, the new report is loaded into newReportData.
    ''' </summary>
    Public Function copyGraph(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        Dim reportID As String = parms.Item("reportID")
        Dim reportKey As Long = u.OverrideBlank(parms("reportKey"), 0, "")
        Dim securityGroupKey As Long = u.OverrideBlank(parms("securityGroupKey"), 0, "")
        Dim copyToCurrent As Boolean = u.OverrideBlank(parms("copyToCurrent"), False, "")
        db.RemoveParameters(False)
        db.AddParameter("@ReportID", parms.Item("reportID"))
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@ReportKey", reportKey)
        db.AddParameter("@SecurityGroupKey", securityGroupKey)
        db.AddIdentity("@oIdentity")
        db.ExecNonQuery("sptReportCopyGraph")
        If reportKey = 0 Then
            If db.ReturnValue = 0 Then
                ' loadDash runs initRequest again on the same request and applies its own right
                ' checks and graph loading. Its return value is ignored, so the client gets
                ' whatever it leaves in data.
                loadDash(request)
            End If
        Else
            data.Item("updateCurrent") = copyToCurrent
            If db.ReturnValue > 0 And copyToCurrent Then
                Dim newReportKey As Long = db.ReturnValue
                Dim rptRequest As New com.TheSilentGroup.Fluorine.ASObject
                rptRequest.Item("reportKey") = newReportKey
                ' rpt is declared As Object, so loadReport is bound at run time, which compiles
                ' only with Option Strict off.
                Dim rpt As Object = New GALTEVIO.Reports.Framework.Platinum.ReportingManager()
                Dim loadRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                loadRequest.setParms(rptRequest)
                Dim response As com.TheSilentGroup.Fluorine.ASObject = rpt.loadReport(loadRequest)
                data.Item("newReportData") = response
            End If
        End If
        Return Me.setResponse
    End Function

    ''' <summary>
    ''' Builds a report row from the graph description in newGraph, marked Private = 1 and owned by
    ''' the current user and company, taking nearly every field from newGraph. Unlike
    ''' createReportInternal, it also passes XAxisHasCField, YAxisHasCField, SeriesHasCField and
    ''' DefaultReportView.
    ''' </summary>
    Public Function importGraph(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        ' CType throws if newGraph holds another type. A missing newGraph leaves it Nothing, and
        ' the first Item read below then throws.
        Dim newGraph = CType(parms.Item("newGraph"), com.TheSilentGroup.Fluorine.ASObject)
        Dim reportID As String = parms.Item("reportID")
        db.RemoveParameters(False)
        db.AddParameter("@ReportKey", 0)
        db.AddParameter("@Name", newGraph.Item("Name"))
        db.AddParameter("@ReportType", u.OverrideBlank(newGraph.Item("ReportType"), 0, ""))
        db.AddParameter("@FieldDefinition", u.DBValue(newGraph.Item("FieldDefinition")))
        db.AddParameter("@Private", 1)
        db.AddParameter("@UserKey", u.DBValue(userKey))
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@ViewKey", newGraph.Item("ViewKey"))
        db.AddParameter("@ReportHeading1", u.DBValue(newGraph.Item("ReportHeading1")))
        db.AddParameter("@ReportHeading1Align", u.DBValue(newGraph.Item("ReportHeading1Align")))
        db.AddParameter("@ReportHeading2", u.DBValue(newGraph.Item("ReportHeading2")))
        db.AddParameter("@ReportHeading2Align", u.DBValue(newGraph.Item("ReportHeading2Align")))
        db.AddParameter("@Orientation", u.OverrideBlank(newGraph.Item("Orientation"), 0, ""))
        ' ReportID comes from the top-level reportID parameter, so any ReportID inside newGraph is
        ' not used.
        db.AddParameter("@ReportID", u.DBValue(reportID))
        db.AddParameter("@GroupByDefinition", u.DBValue(newGraph.Item("GroupByDefinition")))
        db.AddParameter("@ConditionDefinition", u.DBValue(newGraph.Item("ConditionDefinition")))
        db.AddParameter("@LockedColumns", u.OverrideBlank(newGraph.Item("LockedColumns"), 0, ""))
        db.AddParameter("@DefaultReportKey", u.DBValue(u.OverrideBlank(newGraph.Item("DefaultReportKey"), 0, ""), 0))
        db.AddParameter("@AutoExpandGroups", u.OverrideBlank(newGraph.Item("AutoExpandGroups"), 0, ""))
        db.AddParameter("@ReportFilter", u.DBValue(newGraph.Item("ReportFilter")))
        db.AddParameter("@GroupBy", u.OverrideBlank(newGraph.Item("GroupBy"), 0, ""))
        db.AddParameter("@ShowConditions", u.OverrideBlank(newGraph.Item("ShowConditions"), 0, ""))
        db.AddParameter("@ReportGroupKey", u.OverrideBlank(newGraph.Item("ReportGroupKey"), 0, ""))
        db.AddParameter("@AutoRun", u.OverrideBlank(newGraph.Item("AutoRun"), 0, ""))
        db.AddParameter("@Description", u.DBValue(newGraph.Item("Description")))
        db.AddParameter("@UpdateByKey", userKey)
        db.AddParameter("@DisplayType", u.DBValue(u.OverrideBlank(newGraph.Item("DisplayType"))))
        db.AddParameter("@TabName", u.DBValue(newGraph.Item("TabName")))
        db.AddParameter("@DataTargetUpper", u.OverrideBlank(newGraph.Item("DataTargetUpper"), 0.0, "", 2))
        db.AddParameter("@DataTargetLower", u.OverrideBlank(newGraph.Item("DataTargetLower"), 0.0, "", 2))
        db.AddParameter("@MaxItemCount", u.OverrideBlank(newGraph.Item("MaxItemCount"), 12, ""))
        db.AddParameter("@XAxisLabel", u.DBValue(newGraph.Item("XAxisLabel")))
        db.AddParameter("@YAxisLabel", u.DBValue(newGraph.Item("YAxisLabel")))
        db.AddParameter("@XAxisHasCField", u.OverrideBlank(newGraph.Item("XAxisHasCField"), 0, ""))
        db.AddParameter("@YAxisHasCField", u.OverrideBlank(newGraph.Item("YAxisHasCField"), 0, ""))
        db.AddParameter("@SeriesHasCField", u.OverrideBlank(newGraph.Item("SeriesHasCField"), 0, ""))
        db.AddParameter("@DefaultReportView", u.OverrideBlank(newGraph.Item("DefaultReportView"), 0, ""))
        db.ExecNonQuery("sptReportListingUpdateP")
        ' A positive return value is taken as the new report key, loaded through ReportingManager
        ' and returned in newReportData. Otherwise the response carries no report data.
        If db.ReturnValue > 0 Then
            Dim newReportKey As Long = db.ReturnValue
            Dim rptRequest As New com.TheSilentGroup.Fluorine.ASObject
            rptRequest.Item("reportKey") = newReportKey
            ' rpt is typed Object, so loadReport below is late-bound, as in copyGraph.
            Dim rpt As Object = New Object
            rpt = New GALTEVIO.Reports.Framework.Platinum.ReportingManager()
            Dim loadRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            loadRequest.setParms(rptRequest)
            Dim response As com.TheSilentGroup.Fluorine.ASObject = rpt.loadReport(loadRequest)
            data.Item("newReportData") = response
        End If
        Return Me.setResponse
    End Function

    ''' <summary>
    ''' Passes the client's ReportKey through unchanged, with no fallback for a missing value, and
    ''' adds nothing to data.
    ''' </summary>
    Public Function deleteGraph(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        db.RemoveParameters(False)
        db.AddParameter("@ReportKey", parms.Item("ReportKey"))
        db.ExecNonQuery("sptReportDelete")
        Return Me.setResponse
    End Function

End Class
End Namespace
