' Builds everything a client needs to open one report: the report record with an edit flag, its
' column, condition and group definitions, the view's fields plus custom fields, saved column
' widths and the dataset description. A positive reportKey loads a stored report through
' sptReportGet and parses its XML definitions. A zero or negative key instead looks the report up
' in the searches tree and builds a report record from that node. Both paths then resolve the view
' node, set the cfEntity and cfLabel fields ahead of getPlatCustomFields, and place every part in
' data before setResponse returns it.
Imports System.Web
Imports GALTEVIO.Framework
Imports WJAPP.Utility.ReportCriteriaUtility
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.User
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Framework.Reporting
    Partial Public Class ReportingManager
        Inherits RemoteObjectHandler

        'custom field varaiables


        Function loadReport(ByVal request As ASObject) As ASObject
            ' Returns the existing response when initRequest fails, before any parameter is read.
            If Not initRequest(request, True, False) Then Return response
            Dim reportKey As Long = parms("reportKey")

            ' The tReport access check runs for every key, including the zero or negative keys of
            ' built-in searches.
            If Not checkAccess("tReport", reportKey, "", True, False, False) Then Return setResponseAccessDenied()

            Dim report As New ASObject
            Dim views As New ASObject
            Dim appSession As New AppSession(Me.userKey)
            Dim userRights As New GALTEVIO.Framework.Rights(Me.userKey, False)

            Dim viewKey As Long
            Dim columns As ASObject
            Dim conditions As ASObject
            Dim groups As ASObject

            ' Widths are saved per report in the user's session under a suffixed key, e.g.
            ' "CustomReportWidths42" for report 42, with "{}" returned when nothing is saved.
            Dim widths As String = appSession.getValue("CustomReportWidths" & reportKey, "{}", "")

            ' Package setup runs only when not already loaded, with absent session, rights and
            ' prefs parameters replaced by blanks.
            If Not loaded("loaded") Then packageSetup(data, u.OverrideBlank(parms("session")), u.OverrideBlank(parms("rights")), u.OverrideBlank(parms("prefs")), "", "")

            If reportKey > 0 Then
                ' Clears earlier parameters on d so that only ReportKey reaches the procedure.
                d.RemoveParameters(False)

                d.AddParameter("ReportKey", reportKey, 0, 0)
                report = d.ExecuteASObject("sptReportGet")
                ' Edit permission starts false and is raised only by the rules below.
                report("canEdit") = False

                ' For ReportType 1, admins may edit; otherwise admineditlisting is needed, and a
                ' private report (Private = 1) is editable only by its owner. Other types first
                ' require reportsdesign and then apply the same checks.
                If (report("ReportType") = 1) Then

                    If (permissions.Admin) Then
                        report("canEdit") = True
                    Else
                        If userRights.hasRight("admineditlisting", True) Then
                            If (report("Private") = 1) Then
                                If (report("UserKey") = userKey) Then
                                    report("canEdit") = True
                                End If
                            Else
                                report("canEdit") = True
                            End If
                        End If
                    End If
                Else

                    If userRights.hasRight("reportsdesign", True) Then
                        If (permissions.Admin) Then
                            report("canEdit") = True
                        Else
                            If userRights.hasRight("admineditlisting", True) Then
                                If (report("Private") = 1) Then
                                    If (report("UserKey") = userKey) Then
                                        report("canEdit") = True
                                    End If
                                Else
                                    report("canEdit") = True
                                End If
                            End If
                        End If
                    End If
                End If

                ' Null definitions fall back to empty root elements, so the parser never receives
                ' a null definition.
                viewKey = u.OverrideNull(report("ViewKey"), 0L)
                columns = XMLToASObject2Level(u.OverrideNull(report("FieldDefinition"), "<fields />"))
                conditions = XMLToASObject2Level(u.OverrideNull(report("ConditionDefinition"), "<conditions />"))
                groups = XMLToASObject2Level(u.OverrideNull(report("GroupByDefinition"), "<groups />"))
                ' Removes the raw XML strings so that only their parsed forms are sent.
                report.Remove("FieldDefinition")
                report.Remove("ConditionDefinition")
                report.Remove("GroupByDefinition")

                ' Columns whose name starts with "TL " get the string data type, e.g. "TL Start"
                ' is sent as a string whatever type it was stored with.
                For Each item As ASObject In columns("children")

                    If item("name").ToString.StartsWith("TL ") Then
                        item("dataType") = "string"


                    End If

                Next

            Else
                Dim results As ASObject = New ASObject

                ' The search node is matched on its reportKey attribute; its viewKey then selects
                ' the view node named "V" plus that key, e.g. 5010 gives "V5010".
                results = findNode(searches("children"), reportKey.ToString, "reportKey")
                viewKey = results("viewKey")
                Dim viewResult As ASObject = findNode(Me.views("children"), "V" & viewKey.ToString)

                ' On dynamic views, editing needs both reportsdesign and reportsdesignOthers, and
                ' the record is built with ReportType 2.
                If (viewResult("Type") = "dynamic") Then

                    columns = findNode(results("children"), "fields")
                    conditions = findNode(results("children"), "conditions")
                    groups = findNode(results("children"), "groups")

                    If userRights.getRight("reportsdesign") And userRights.getRight("reportsdesignOthers") Then
                        report("canEdit") = True
                    End If

                    ' ReportKey is 0 in the built record, while DefaultReportKey keeps the
                    ' search's own key.
                    report("AutoRun") = 0
                    report("ApplicationVersion") = 2
                    report("AutoExpandGroups") = 1
                    report("CompanyKey") = Me.companyKey
                    report("DefaultReportKey") = results("reportKey")
                    report("GroupBy") = 0
                    report("ReportID") = results("nodeName")
                    report("LockedColumns") = 0
                    report("Name") = results("displayName")
                    report("Orientation") = 0
                    report("Private") = 0
                    report("ReportHeading1") = results("displayName")
                    report("ReportHeading1Align") = 1
                    report("ReportHeading2Align") = 1
                    report("ReportKey") = 0
                    report("ReportType") = 2
                    report("UserKey") = userKey
                    report("ViewKey") = viewKey

                Else

                    columns = findNode(results("children"), "fields")
                    conditions = findNode(results("children"), "conditions")
                    groups = findNode(results("children"), "groups")

                    report("canEdit") = False

                    ' Listing views need admineditlisting to edit; all other non-dynamic views
                    ' need reportsdesign.
                    If viewResult("Type") = "listing" Then

                        If userRights.getRight("admineditlisting") Then

                            report("canEdit") = True

                        End If
                    Else
                        If userRights.getRight("reportsdesign") Then

                            report("canEdit") = True

                        End If
                    End If

                    ' ShowTimeline is set only when TimelineFields evaluates true; a blank value
                    ' counts as False.
                    If u.OverrideBlank(viewResult("TimelineFields"), False, "") Then
                        report("ShowTimeline") = 1
                    End If

                    ' AutoRun comes from the search node, defaulting to 0 when blank.
                    report("AutoRun") = u.OverrideBlank(results("autoRun"), 0L, "")
                    report("ApplicationVersion") = 2
                    report("AutoExpandGroups") = 1
                    report("CompanyKey") = Me.companyKey
                    report("DefaultReportKey") = results("reportKey")
                    report("GroupBy") = 0
                    report("ReportID") = results("nodeName")
                    report("LockedColumns") = 0
                    report("Name") = results("displayName")
                    report("Orientation") = 0
                    report("Private") = 0
                    report("ReportHeading1") = results("displayName")
                    report("ReportHeading1Align") = 1
                    report("ReportHeading2Align") = 1
                    report("ReportKey") = 0
                    ' View keys below 1000 give ReportType 0 and larger keys give 1, e.g. 5010
                    ' yields 1.
                    If viewKey < 1000 Then
                        report("ReportType") = 0
                    Else
                        report("ReportType") = 1
                    End If

                    report("UserKey") = userKey
                    report("ViewKey") = viewKey

                End If

            End If

            ' When no view key was resolved, as with a stored report whose ViewKey is null, the
            ' budget IDs map to view 5010, the client profit IDs to 5200 and the project profit
            ' IDs to 5100. Any other ID keeps 0, so "V0" is looked up.
            If viewKey = 0 Then
                Select Case report("ReportID")

                    Case "ProjectBudgetAnalysis"
                        viewKey = 5010
                    Case "ProjectBudgetByProjectMulti"
                        viewKey = 5010
                    Case "FinancialProfitByClientMulti"
                        viewKey = 5200
                    Case "ProfitByClientMulti"
                        viewKey = 5200
                    Case "FinancialProfitByProjectMulti"
                        viewKey = 5100
                    Case "ProfitByProjectMulti"
                        viewKey = 5100
                End Select
                report("ViewKey") = viewKey
            End If
            Dim viewNode As ASObject = findNode(Me.views("children"), "V" & viewKey)

            ' The view's fields are keyed by nodeName; custom fields added below use the same
            ' object, so a custom field with a matching name replaces the view field.
            For Each childView As ASObject In viewNode("children")
                views(childView("nodeName")) = childView
            Next

            ' The custom-field entity and label pairs come from the view node and are assigned
            ' before getPlatCustomFields runs, ahead of the read of customFieldArr.
            cfEntity1 = u.OverrideBlank(viewNode("Entity"))
            cfLabel1 = u.OverrideBlank(viewNode("CFLabel"))
            cfEntity2 = u.OverrideBlank(viewNode("Entity2"))
            cfLabel2 = u.OverrideBlank(viewNode("CFLabel2"))
            cfEntity3 = u.OverrideBlank(viewNode("Entity3"))
            cfLabel3 = u.OverrideBlank(viewNode("CFLabel3"))
            'add custom fields

            getPlatCustomFields()
            For Each obj As ASObject In customFieldArr
                views(obj("name")) = obj
            Next


            ' Search fields are taken from the view node, not from the stored report.
            report("search") = viewNode("searchFields")


            ' ReportType 2 forces AutoRun to 0 for stored and built reports alike, overriding any
            ' earlier value.
            If report("ReportType") = 2 Then
                report("AutoRun") = 0
            End If

            ' These data keys are the payload that setResponse returns to the client.
            data("view") = views
            data("columns") = columns
            data("conditions") = conditions
            data("groups") = groups
            data("report") = report
            data("widths") = widths
            data("dataset") = u.OverrideBlank(viewNode("Description"))

            Return setResponse()
        End Function

    End Class
End Namespace
