' Loads one report definition for the client and returns it together with everything needed to
' edit and run it. A positive reportKey reads a saved report through the stored procedure and
' derives its view. Zero or negative keys build a report from a built-in definition in the
' searches tree. Access is checked, edit rights are worked out from report type and user rights,
' and the field, condition and group definitions are parsed or copied from defaults. The view's
' standard and view-specific nodes are merged with custom fields, and the results are written into
' data before setResponse builds the reply.
Imports System.Web
Imports System.Web.HttpContext
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.SectionReportModel
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    ''' <summary>
    ''' Shared data-access helper for this partial class; its parameter list is cleared before each
    ''' stored-procedure call so values from earlier calls are not sent again.
    ''' </summary>
    Private sqlh As GALTEVIO.Framework.DAL = d

#Region " Report Creation & Viewing "




    ''' <summary>
    ''' Returns setResponse() carrying view, columns, conditions, groups, their defaults, report and
    ''' widths in data. Any exception is recorded as errors and still answered through setResponse.
    ''' A failed initRequest returns the existing response unchanged.
    ''' </summary>
    Public Function loadReport(ByVal request As ASObject) As ASObject

        ' initRequest must succeed before parms, userKey, companyKey and data are read below.
        If initRequest(request) Then
            Try

                ' A missing or blank reportKey becomes 0, which selects the built-in definition
                ' path further down.
                Dim reportKey As Long = OverrideBlank(parms("reportKey"), 0L)
                Dim ownerLogin As Boolean = False
                ' Session and rights objects are bound to the current user; the session supplies
                ' saved column widths and the rights object decides canEdit.
                Dim tmpSession As New AppSession(userKey)
                Dim tmpRights As New Rights(userKey)

                Dim report As New ASObject
                Dim view As New ASObject
                Dim isLocked As Boolean = False
                Dim viewKey As Long
                Dim lockedResult As Long

                ' Only saved reports are read from the database here; for other keys viewKey stays
                ' 0 until it is taken from the built-in definition.
                If reportKey > 0 Then
                    sqlh.RemoveParameters()
                    sqlh.AddParameter("ReportKey", reportKey)
                    report = sqlh.ExecuteASObject("sptReportGet")
                    ' A saved report with no ViewKey gets one from its ReportID, and the derived
                    ' value is written back into the report object. For example, ReportID
                    ' "CampaignPLMulti" with a null ViewKey becomes 5101. Unknown IDs get -1, so a
                    ' saved report never reaches the later viewKey = 0 fallback.
                    viewKey = OverrideNull(report("ViewKey"), 0L)
                    If viewKey = 0 Then
                        Select Case OverrideNull(report("ReportID"), "")
                            Case "FinancialProfitByClientMulti"
                                viewKey = 5200
                            Case "ProjectBudgetAnalysis"
                                viewKey = 5010
                            Case "FinancialProfitByProjectMulti"
                                viewKey = 5100
                            Case "CampaignPLMulti"
                                viewKey = 5101
                            Case Else
                                viewKey = -1
                        End Select
                        report("ViewKey") = viewKey
                    End If

                    ' ownerLogin comes from the view node's ClientLogin flag and is passed to
                    ' checkAccess below.
                    If viewKey > 0 Then

                        Dim vNode As ASObject = findNode(views("children"), "V" & viewKey.ToString)
                        ownerLogin = OverrideBlank(vNode("ClientLogin"), False)

                        ' These four views are locked: their default columns, conditions and
                        ' groups come from the built-in definition whose reportKey is the negative
                        ' value here. For example, view 5101 uses the node with reportKey
                        ' "-51010". Every other view takes its defaults from the saved report.
                        Select Case viewKey
                            Case 5010
                                lockedResult = -50010
                                isLocked = True
                            Case 5100
                                lockedResult = -51000
                                isLocked = True
                            Case 5101
                                lockedResult = -51010
                                isLocked = True
                            Case 5200
                                lockedResult = -52000
                                isLocked = True
                            Case Else
                                lockedResult = 0L
                                isLocked = False
                        End Select
                    End If

                End If

                ' When reportKey is 0, ownerLogin is still False, so the check runs with the
                ' default owner setting.
                If checkAccess("tReport", reportKey, "", True, , ownerLogin) = False Then
                    Return setResponseAccessDenied()
                End If

                ' IIf evaluates both branches, so an empty ASObject is always built, even when the
                ' caller supplied otherOptions.
                Dim otherOptions As ASObject = IIf(parms.ContainsKey("otherOptions"), parms("otherOptions"), New ASObject)

                ' Column widths are stored per report in the user session under
                ' "CustomReportWidths" plus the key; "{}" is returned when nothing has been saved
                ' yet.
                Dim widths As String = tmpSession.getValue("CustomReportWidths" & reportKey, "{}")

                ' Package data (session, rights, prefs) is set up only once per load state, using
                ' values the caller passed in parms.
                If Not loaded("loaded") Then
                    packageSetup(data, OverrideBlank(parms("session")), OverrideBlank(parms("rights")), OverrideBlank(parms("prefs")))
                End If

                Dim fieldDefinition As ASObject
                Dim defaultColumns As ASObject
                Dim groupByDefinition As ASObject
                Dim defaultGroups As ASObject
                Dim conditionDefinition As ASObject
                Dim defaultConditions As ASObject

                If reportKey > 0 Then

                    'set access
                    report("canEdit") = False

                    ' canEdit starts False and is raised only by the rules below. Type 1 needs
                    ' admineditlisting, type 3 is always editable, and every other type needs
                    ' reportsdesign. A private report is editable only by the user who owns it.
                    Select Case report("ReportType")

                        Case 1 'admin listing

                            If tmpRights.hasRight("admineditlisting") Then
                                If report("Private") = 1 Then
                                    If OverrideNull(report("UserKey"), 0L) = userKey Then
                                        report("canEdit") = True
                                    End If
                                Else
                                    report("canEdit") = True
                                End If
                            End If

                        Case 3

                            report("canEdit") = True

                        Case Else

                            ' Non-listing, non-performance reports are logged to the user's recent
                            ' history unless otherOptions.saveRecent is explicitly false.
                            If OverrideBlank(otherOptions("saveRecent"), True) Then
                                f.logAppHistory(companyKey, userKey, "Reports", "reports.custom", reportKey, report("Name"), "", "i-reports")
                            End If

                            If tmpRights.hasRight("reportsdesign") Then
                                If report("Private") = 1 Then
                                    If OverrideNull(report("UserKey"), 0L) = userKey Then
                                        report("canEdit") = True
                                    End If
                                Else
                                    report("canEdit") = True
                                End If
                            End If

                    End Select

                    ' A null definition column parses as an empty root element, so each definition
                    ' still has a children collection.
                    fieldDefinition = XMLToASObject2Level(OverrideNull(report("FieldDefinition"), "<fields />"))
                    conditionDefinition = XMLToASObject2Level(OverrideNull(report("ConditionDefinition"), "<conditions />"))
                    groupByDefinition = XMLToASObject2Level(OverrideNull(report("GroupByDefinition"), "<groups />"))

                    ' Locked views take defaults from the built-in tree, while the working
                    ' definitions above still come from the saved report. This lets the client
                    ' compare the saved layout against the standard one.
                    If isLocked = True Then

                        Dim defRoot As New ASObject
                        defRoot = findNode(searches("children"), lockedResult.ToString, "reportKey")
                        defaultColumns = findNode(defRoot("children"), "fields")
                        defaultConditions = findNode(defRoot("children"), "conditions")
                        defaultGroups = findNode(defRoot("children"), "groups")

                    Else

                        ' Unlocked reports use their own saved definitions as defaults, parsed a
                        ' second time so they are separate objects from the working definitions.
                        defaultColumns = XMLToASObject2Level(OverrideNull(report("FieldDefinition"), "<fields />"))
                        defaultConditions = XMLToASObject2Level(OverrideNull(report("ConditionDefinition"), "<conditions />"))
                        defaultGroups = XMLToASObject2Level(OverrideNull(report("GroupByDefinition"), "<groups />"))

                    End If

                    ' The raw XML is removed so it is not sent back inside report; the parsed
                    ' forms go out through data instead.
                    report.Remove("FieldDefinition")
                    report.Remove("ConditionDefinition")
                    report.Remove("GroupByDefinition")

                    'Performance X-Axis only
                    If report("ReportType") = 3 Then

                        'Performance X-Axis only
                        If fieldDefinition("children").Length > 0 Then

                            ' For performance reports, the first three fields in order become the
                            ' X axis, the Y axis and the series; any further fields are ignored.
                            Dim children As Array = fieldDefinition("children")
                            Dim innerName As String
                            Dim calculated As Int16
                            Dim i As Integer = 0
                            ' And here is not short-circuited; both bounds are checked on every
                            ' pass, and the loop stops at whichever limit is reached first.
                            While i < children.Length And i < 3
                                innerName = children(i)("name")
                                calculated = OverrideBlank(children(i)("calculated"), 0L, "")
                                Select Case i

                                    Case 0
                                        report("XAxis") = innerName
                                        If calculated = 1 Then report("XAisInnerText") = OverrideBlank(children(i)("innerText"), "")

                                    Case 1
                                        report("YAxis") = innerName
                                        ' Rollup comes from the Y-axis field's groupBy, defaulting
                                        ' to "6"; calculated axes also pass their innerText
                                        ' through.
                                        report("Rollup") = OverrideBlank(children(1)("groupBy"), "6")
                                        If calculated = 1 Then report("YAxisInnerText") = OverrideBlank(children(i)("innerText"), "")

                                    Case 2
                                        report("Series") = innerName
                                        If calculated = 1 Then report("SeriesInnerText") = OverrideBlank(children(i)("innerText"), "")

                                End Select
                                i += 1
                            End While

                        Else

                            ' With no fields yet, the rollup defaults to "6", labelled Sum.
                            report("Rollup") = "6"
                            report("RollupLabel") = "Sum"

                        End If

                    Else

                        ' For other report types, the field list is scanned before it is returned.
                        For Each field As ASObject In fieldDefinition("children")

                            ' Fields whose names start with "TL " are forced to the date data
                            ' type.
                            If (field("name").ToString.StartsWith("TL ")) Then
                                field("dataType") = "date"
                            End If

                        Next

                    End If

                Else

                    ' Built-in definitions are found in the searches tree by the report key as
                    ' text, and the view key comes from that node.
                    Dim defRoot As New ASObject
                    defRoot = findNode(searches("children"), reportKey.ToString, "reportKey")
                    viewKey = defRoot("viewKey")

                    Dim node As ASObject = findNode(views("children"), "V" & viewKey.ToString)
                    ' Dynamic views and other built-in views both use the node's fields,
                    ' conditions and groups as working and default definitions. They differ in
                    ' edit rights, AutoRun, DefaultReportKey and ReportType.
                    If node("Type") = "dynamic" Then
                        fieldDefinition = findNode(defRoot("children"), "fields")
                        conditionDefinition = findNode(defRoot("children"), "conditions")
                        groupByDefinition = findNode(defRoot("children"), "groups")
                        defaultColumns = findNode(defRoot("children"), "fields")
                        defaultConditions = findNode(defRoot("children"), "conditions")
                        defaultGroups = findNode(defRoot("children"), "groups")

                        ' Dynamic built-ins need reportsdesign to be edited, get ReportType 2 and
                        ' never auto-run.
                        If tmpRights.getRight("reportsdesign") Then
                            report("canEdit") = True
                        End If
                        report("AutoRun") = 0
                        report("ApplicationVersion") = 2
                        report("AutoExpandGroups") = 1
                        report("CompanyKey") = companyKey
                        report("DefaultReportKey") = -1
                        report("GroupBy") = 0


                        report("ReportID") = defRoot("nodeName")
                        report("LockedColumns") = 0
                        report("Name") = defRoot("displayName")
                        report("Orientation") = 0
                        report("Private") = 0
                        report("ReportHeading1") = defRoot("displayName")
                        report("ReportHeading1Align") = 1
                        report("ReportHeading2Align") = 1
                        ' ReportKey 0 marks the report as not yet saved.
                        report("ReportKey") = 0
                        report("ReportType") = 2


                        report("UserKey") = userKey
                        report("ViewKey") = viewKey
                    Else
                        ' The remaining built-in views reuse the node's definitions the same way
                        ' the dynamic branch does.
                        fieldDefinition = findNode(defRoot("children"), "fields")
                        conditionDefinition = findNode(defRoot("children"), "conditions")
                        groupByDefinition = findNode(defRoot("children"), "groups")
                        defaultColumns = findNode(defRoot("children"), "fields")
                        defaultConditions = findNode(defRoot("children"), "conditions")
                        defaultGroups = findNode(defRoot("children"), "groups")

                        report("canEdit") = False

                        ' Listing views need admineditlisting to be edited; any other non-dynamic
                        ' view needs reportsdesign.
                        If node("Type") = "listing" Then
                            If tmpRights.getRight("admineditlisting") Then
                                report("canEdit") = True
                            End If
                        Else
                            If tmpRights.getRight("reportsdesign") Then
                                report("canEdit") = True
                            End If
                        End If

                        ' AutoRun is taken from the node and defaults to 0. DefaultReportKey
                        ' records which built-in definition the report started from.
                        report("AutoRun") = OverrideBlank(defRoot("autoRun"), 0L, "")
                        report("ApplicationVersion") = 2
                        report("AutoExpandGroups") = 1
                        report("CompanyKey") = companyKey
                        report("DefaultReportKey") = defRoot("reportKey")
                        report("GroupBy") = 0


                        report("ReportID") = defRoot("nodeName")
                        report("LockedColumns") = 0
                        report("Name") = defRoot("displayName")
                        report("Orientation") = 0
                        report("Private") = 0
                        report("ReportHeading1") = defRoot("displayName")
                        report("ReportHeading1Align") = 1
                        report("ReportHeading2Align") = 1
                        report("ReportKey") = 0
                        ' Views below 1000 give ReportType 0; for example, view 5010 gives 1, the
                        ' admin listing type handled above.
                        If viewKey < 1000 Then
                            report("ReportType") = 0

                        Else
                            report("ReportType") = 1
                        End If

                        report("UserKey") = userKey
                        report("ViewKey") = viewKey
                    End If


                End If


                ' viewKey is still 0 only when the built-in node carried no viewKey. Known
                ' ReportIDs are then mapped, with two alias spellings sharing the same view.
                If viewKey = 0 Then
                    Select Case report("ReportID")
                        Case "ProjectBudgetAnalysis"
                            viewKey = 5010
                        Case "ProjectBudgetByProjectMulti"
                            viewKey = 5010
                        Case "FinancialProfitByClientMulti", "ProfitByClientMulti"
                            viewKey = 5200
                        Case "FinancialProfitByProjectMulti", "ProfitByProjectMulti"
                            viewKey = 5100
                    End Select

                    report("ViewKey") = viewKey
                End If

                ' Standard view nodes are added first. Same-named nodes from the report's own view
                ' then replace them, so view-specific settings win.
                Dim standard As ASObject = findNode(views("children"), "standard")

                For Each item As ASObject In standard("children")
                    view(item("nodeName")) = item
                Next

                ' From here on, standard refers to the report's own view node, which supplies the
                ' timeline flag, custom-field attributes, search fields and description.
                standard = findNode(views("children"), "V" & viewKey)

                For Each item As ASObject In standard("children")
                    view(item("nodeName")) = item
                Next

                ' Views that declare timeline fields switch the timeline on for the report.
                If OverrideBlank(standard("TimelineFields"), False) Then
                    report("ShowTimeline") = 1
                End If

                ' Custom-field slots 1 to MAX_CF take their entity, label and field-set entity
                ' from attributes on the view node, named with the slot index by cfAttr.
                For i = 1 To MAX_CF
                    cfDir(i).Entity = OverrideBlank(standard(cfAttr("Entity", i)))
                    cfDir(i).Label = OverrideBlank(standard(cfAttr("CFLabel", i)))
                    cfDir(i).FieldSetEntity = OverrideBlank(standard(cfAttr("CFFieldSetEntity", i)))
                Next

                ' Runs after cfDir is filled for this view; every entry of customFieldArr is then
                ' added to the view by name.
                getPlatCustomFields()

                For Each item As ASObject In customFieldArr
                    view(item("name")) = item
                Next

                ' searchFieldOptions is sent as an empty string when the view has none, so the key
                ' is always present.
                report("search") = standard("searchFields")
                If Not standard("searchFieldOptions") Is Nothing Then
                    report("searchFieldOptions") = standard("searchFieldOptions")
                Else
                    report("searchFieldOptions") = ""

                End If

                ' Type 2 reports never auto-run; this also covers saved dynamic reports.
                If report("ReportType") = 2 Then
                    report("AutoRun") = 0
                End If
                ' The lab flag is computed only when the caller passed a non-blank labs option.
                If OverrideBlank(otherOptions("labs")).Length <> 0 Then
                    report("hasLab") = hasLab(otherOptions("labs"))
                End If
                ''Removing the default parameter for API report requests
                If IsAPI Then
                    ' Prompted conditions lose their default parameters for API calls, so the
                    ' values must come from the request.
                    For Each condition As ASObject In conditionDefinition("children")
                        If condition("prompt") = "1" Then
                            condition("parameter1") = ""
                            condition("parameter2") = ""
                        End If
                    Next
                End If

                ' Working and default definitions go out separately so the client can reset to the
                ' defaults.
                data("view") = view
                data("columns") = fieldDefinition
                data("conditions") = conditionDefinition
                data("groups") = groupByDefinition

                data("defaultColumns") = defaultColumns
                data("defaultConditions") = defaultConditions
                data("defaultGroups") = defaultGroups
                data("report") = report
                data("widths") = widths

                ' The dataset description comes from the report's own view node.
                data("dataset") = OverrideBlank(standard("Description"))

            Catch ex As Exception

                ' The message and an encrypted stack trace are each recorded as a row error; the
                ' method still returns through setResponse.
                appendError(ex.Message, "row")
                appendError(Encrypt(ex.StackTrace, True), "row")

            End Try

            ' Builds the reply from data and any errors appended above.
            Return setResponse()

        Else

            ' initRequest failed, so the response it prepared is returned untouched.
            Return response

        End If

    End Function
#End Region

End Class
End Namespace
