' Saves and deletes user report listings through stored procedures, and exports the report data
' already loaded on the class. Each public function calls initRequest first and returns the shared
' response unchanged if it fails; otherwise it reads parms, puts its results into data, and calls
' setEndTime. The export routine works from class state set elsewhere (dt, rptView, exportType,
' rptFields, rptHideFields, rptGroups, reportKey), builds rpt through createRptDef where needed,
' and uses errorsExist to stop later steps after any appendError. Option Strict Off allows the
' late-bound lookups and comparisons on ASObject values used throughout.
Option Strict Off
Imports GALTEVIO.Framework.DatabaseAccess
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Reporting

Imports System.Web.Mail
Imports System.IO
Imports com.TheSilentGroup.Fluorine
Imports csDoc = WJAPP.Framework.Documents.csProductInfo.csDoc
Imports GALTEVIO.Framework.Documents
Imports System.Threading
Imports System.Globalization
Imports ComponentSpace.SAML2
Imports System.Web

Namespace WJAPP.Framework.Reporting

Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Turns the column, condition and group-by objects into XML strings and stores them with the
    ''' report's settings through sptReportListingUpdateP. It then writes the selected security
    ''' groups under the key that procedure returns, and sends that key back in data("ReportKey").
    ''' </summary>
    Function saveListing(ByVal request As ASObject) As ASObject
        Dim columns As ASObject
        Dim conditions As ASObject
        Dim groups As ASObject
        Dim reportParms As ASObject
        Dim report As ASObject
        Dim security As Object()
        Dim colDefinition As String
        Dim condDefinition As String
        Dim gbDefinition As String
        Dim newName As String
        Dim securityKeys As String

        Dim sec As Object

        If initRequest(request, True, False) = False Then
            Return response
        Else
            reportParms = parms("report")
            columns = reportParms("columns")
            conditions = reportParms("conditions")
            groups = reportParms("groups")
            report = reportParms("report")
            security = reportParms("security")

            colDefinition = ASObjectToXMLString(columns)
            condDefinition = ASObjectToXMLString(conditions)
            gbDefinition = ASObjectToXMLString(groups)

            newName = OverrideBlank(report("NewName"))

            reportKey = report("ReportKey")

            ' A negative key is moved into DefaultReportKey and the listing is saved with key 0.
            ' For example, ReportKey -3 is sent as @ReportKey 0 and @DefaultReportKey -3.
            If reportKey < 0 Then
                report("DefaultReportKey") = reportKey
                reportKey = 0
            End If

            'handle report security
            securityKeys = ""
            ' Builds a pipe-delimited list of the selected group keys. For example, groups 4 and 9
            ' selected give "4|9"; no selection or no security array leaves an empty string.
            If security IsNot Nothing Then
                For Each sec In security
                    If sec("Selected") = 1 Then
                        If securityKeys.Length > 0 Then securityKeys &= "|"
                        securityKeys &= sec("SecurityGroupKey")
                    End If
                Next
            End If

            ' A private listing drops any group selection. A shared listing with no groups
            ' selected is made private and assigned to the current user, so a listing saved here
            ' ends up either private or tied to at least one group.
            If report("Private") = 1 Then
                securityKeys = ""
            Else
                If securityKeys.Length = 0 Then
                    report("Private") = 1
                    report("UserKey") = userKey
                End If
            End If

            ' Clears the parameters from any earlier call on the shared db object before building
            ' this call.
            db.RemoveParameters(False)
            db.AddParameter("@ReportKey", reportKey, 0, 0)
            db.AddParameter("@Name", report("Name"), 0, 0)
            db.AddParameter("@ReportType", OverrideBlank(report("ReportType"), 0, ""), 0, 0)
            db.AddParameter("@FieldDefinition", colDefinition, 0, 0)
            db.AddParameter("@Private", OverrideBlank(report("Private"), 0, ""), 0, 0)
            db.AddParameter("@UserKey", OverrideBlank(report("UserKey"), userKey, ""), 0, 0)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@ViewKey", report("ViewKey"), 0, 0)
            db.AddParameter("@ReportHeading1", DBValue(report("ReportHeading1")), 0, 0)
            db.AddParameter("@ReportHeading1Align", DBValue(report("ReportHeading1Align")), 0, 0)
            db.AddParameter("@ReportHeading2", DBValue(report("ReportHeading2")), 0, 0)
            db.AddParameter("@ReportHeading2Align", DBValue(report("ReportHeading2Align")), 0, 0)
            db.AddParameter("@Orientation", OverrideBlank(report("Orientation"), 0, ""), 0, 0)
            db.AddParameter("@ReportID", DBValue(report("ReportID")), 0, 0)
            db.AddParameter("@GroupByDefinition", gbDefinition, 0, 0)
            db.AddParameter("@ConditionDefinition", condDefinition, 0, 0)
            db.AddParameter("@LockedColumns", OverrideBlank(report("LockedColumns"), 0, ""), 0, 0)
            ' Carries the negative key moved out of ReportKey above, when there was one.
            db.AddParameter("@DefaultReportKey", DBValue(OverrideBlank(report("DefaultReportKey"), 0, ""), 0), 0, 0)
            db.AddParameter("@AutoExpandGroups", OverrideBlank(report("AutoExpandGroups"), 0, ""), 0, 0)
            db.AddParameter("@ReportFilter", DBValue(report("ReportFilter")), 0, 0)
            db.AddParameter("@GroupBy", OverrideBlank(report("GroupBy"), 0, ""), 0, 0)
            db.AddParameter("@ShowConditions", OverrideBlank(report("ShowConditions"), 0, ""), 0, 0)
            db.AddParameter("@ReportGroupKey", OverrideBlank(report("ReportGroupKey"), 0, ""), 0, 0)
            db.AddParameter("@AutoRun", OverrideBlank(report("AutoRun"), 0, ""), 0, 0)
            db.AddParameter("@Description", DBValue(report("Description")), 0, 0)
            db.ExecNonQuery("sptReportListingUpdateP")

            ' Security is written under the key returned by the procedure, not the key that was
            ' sent. This matters when 0 was sent.
            reportKey = db.ReturnValue
            data("ReportKey") = reportKey

            db.RemoveParameters(False)
            db.AddParameter("@ReportKey", reportKey, 0, 0)
            ' Sends the whole pipe-delimited list in one parameter, or an empty list for private
            ' listings.
            db.AddParameter("@MyKeys", DBValue(securityKeys), 0, 0)
            db.ExecNonQuery("spRptSecurityGroupInsert")

            setEndTime()
            Return response
        End If

    End Function

    Function deleteView(ByVal request As ASObject) As ASObject
        Dim report As ASObject

        If initRequest(request, True, False) = False Then
            Return response
        Else

            report = parms("report")

            reportKey = OverrideBlank(report("ReportKey"), 0, "")

            ' The marker row keeps only the type, view, ReportID and DefaultReportKey from the
            ' request. Every other definition field is null or 0.
            If reportKey <= 0 Then
                db.RemoveParameters(False)
                db.AddParameter("@Name", "Deleted Standard View", 0, 0)
                db.AddParameter("@ReportType", OverrideBlank(report("ReportType"), 0, ""), 0, 0)
                db.AddParameter("@FieldDefinition", DBNull.Value, 0, 0)
                db.AddParameter("@Private", 0, 0, 0)
                db.AddParameter("@UserKey", userKey, 0, 0)
                db.AddParameter("@CompanyKey", companyKey, 0, 0)
                db.AddParameter("@ViewKey", report("ViewKey"), 0, 0)
                db.AddParameter("@ReportHeading1", DBNull.Value, 0, 0)
                db.AddParameter("@ReportHeading1Align", 0, 0, 0)
                db.AddParameter("@ReportHeading2", DBNull.Value, 0, 0)
                db.AddParameter("@ReportHeading2Align", 0, 0, 0)
                db.AddParameter("@Orientation", 0, 0, 0)
                db.AddParameter("@ReportID", DBValue(report("ReportID")), 0, 0)
                db.AddParameter("@GroupByDefinition", DBNull.Value, 0, 0)
                db.AddParameter("@ConditionDefinition", DBNull.Value, 0, 0)
                db.AddParameter("@LockedColumns", 0, 0, 0)
                db.AddParameter("@DefaultReportKey", OverrideBlank(report("DefaultReportKey"), 0, ""), 0, 0)
                db.AddParameter("@AutoExpandGroups", 0, 0, 0)
                db.AddParameter("@Deleted", 1, 0, 0)
                db.AddParameter("@ReportFilter", DBNull.Value, 0, 0)
                db.AddParameter("@GroupBy", 0, 0, 0)
                db.AddParameter("@ShowConditions", 0, 0, 0)
                db.AddParameter("@ReportGroupKey", 0, 0, 0)
                ' Registers the identity output parameter the insert procedure expects. Its value
                ' is not read here.
                db.AddIdentity("@oIdentity")
                db.ExecNonQuery("sptReportListingInsert")
            Else
                'delete it
                db.RemoveParameters(False)
                db.AddParameter("@ReportKey", reportKey, 0, 0)
                db.ExecNonQuery("sptReportDelete")

            End If

            data("viewDeleted") = True
            setEndTime()

            Return response
        End If
    End Function
    ''' <summary>
    ''' Exports dt according to exportType. Type 8 returns CSV text in the response, and type 9
    ''' writes report.csv to disk. Type 4 and every other value build and run rpt, then export it to
    ''' a file whose link goes back in data.
    ''' </summary>
    Private Sub export()
        Dim reportRM As New GALTEVIO.Framework.Reports.ReportRunManager
        Dim exportCulture As CultureInfo

        Dim reportNode As ASObject
        Dim dtRow As DataRow

        'init RMan
        Try
            ' Every later step uses reportRM for culture, paths and fonts. If initialization
            ' fails, the error is recorded and nothing is exported.
            reportRM.initReport(companyKey, userKey, culture, timeZoneIndex, False, "")
        Catch excep As Exception
            appendError("The report could not be initialized", "row", "", "")
            Exit Sub
        End Try


        'run the report

        If rptView IsNot Nothing Then
            'darabase stores encoded html so decode it
            For Each reportNode In rptView("children")
                If reportNode("columnType") = "html" Then
                    Dim s As String
                    s = reportNode("nodeName")
                    If dt.Columns.Contains(s) Then
                        For Each dtRow In dt.Rows
                            dtRow(s) = StripHTML(OverrideNull(dtRow(s)), True)
                        Next
                    End If
                End If
            Next
        End If

        If exportType = 8 Then

            'CSV

            'check if hidden fields should be included
            If OverrideBlank(parms("includeHiddenFieldsInCSV"), False, "") Then
                response("hiddenFields") = Join(rptHideFields, ",")
                If rptGroups IsNot Nothing Then response("groupCount") = rptGroups("children").Count
            End If
            ' Built from dt.DefaultView, so any sort or row filter on the view shapes the CSV. The
            ' raw table is also added as "rawData".
            response("dataCSV") = CSVRunReport(dt.DefaultView, reportRM.culture).ToString
            response("rptFields") = rptFields
            addTable(dt, "rawData", "")
        Else
            If exportType = 9 Then
                'check if the binary path exists (maybe we should create it if it doesn't)
                If FolderExists(EndsWith(reportRM.reportPath, "\") & reportRM.folderName, True) Then
                    ' fileName is relative. The same value is appended to reportPath for the disk
                    ' path and to "report_files/" for the link, e.g. folder abc gives
                    ' "report_files/abc/report.csv".
                    data("fileName") = reportRM.folderName & "/report.csv"
                    data("fileQS") = "report_files/" & data("fileName")
                    data("useCommonFilePath") = reportRM.useCommonFilePath
                    Dim csvData As System.Text.StringBuilder = CSVRunReport(dt.DefaultView, reportRM.culture)
                    Dim sw As System.IO.StreamWriter = System.IO.File.CreateText(EndsWith(reportRM.reportPath, "\") & data("fileName"))
                    sw.Write(csvData.ToString)
                    sw.Close()
                End If
            Else
                If exportType = 4 Then
                    ' Copies the manager's font settings into the class fields before createRptDef
                    ' runs.
                    reportFont = reportRM.reportFont
                    reportTitleFontSize = reportRM.reportTitleFontSize
                    reportConditionsFontSize = reportRM.reportConditionsFontSize
                    reportTopLabelsFontSize = reportRM.reportTopLabelsFontSize
                    reportGroupFontSize = reportRM.reportGroupFontSize
                    reportDetailFontSize = reportRM.reportDetailFontSize
                    reportSubTotalFontSize = reportRM.reportSubTotalFontSize
                    reportGrandTotalFontSize = reportRM.reportGrandTotalFontSize
                    reportPageFooterFontSize = reportRM.reportPageFooterFontSize

                    createRptDef()
                    ' Only this branch attaches the page header and footer handlers and runs with
                    ' the Threads export mode.
                    addPageHeaderFooterEventHandlers(rpt)

                    If errorsExist = False Then

                        Try
                            ' A run failure is recorded with its message and stack trace,
                            ' HTML-encoded, and the errorsExist check below then skips the export.
                            reportRM.run(rpt, GALTEVIO.Framework.Reports.ReportRunManager.exportType.Threads, False)
                        Catch e As Exception
                            appendError(HttpUtility.HtmlEncode("Error running report " & e.Message & " " & e.StackTrace), "row", "", "")
                        End Try

                        If errorsExist = False Then
                            ' Switches the thread to the report's culture for the export, so the
                            ' output is formatted in that culture. The Finally block resets it to
                            ' culture 1033 even if exportReport throws.
                            exportCulture = New CultureInfo(reportRM.culture)
                            Thread.CurrentThread.CurrentCulture = exportCulture
                            Thread.CurrentThread.CurrentUICulture = exportCulture
                            Try
                            ' Uses the fixed base name "report", and the link is a plain
                            ' "report_files/" path.
                            data("fileName") = reportRM.exportReport(rpt, "report", exportType)
                            data("fileQS") = "report_files/" & data("fileName")
                            data("useCommonFilePath") = reportRM.useCommonFilePath
                            Finally
                            exportCulture = New CultureInfo(1033)
                            Thread.CurrentThread.CurrentCulture = exportCulture
                            Thread.CurrentThread.CurrentUICulture = exportCulture
                            End Try
                        End If
                    End If
                Else
                    'multi-threaded

                    reportFont = reportRM.reportFont
                    ' Every export type other than 8, 9 and 4 comes here and copies the same font
                    ' settings before building the definition.
                    reportTitleFontSize = reportRM.reportTitleFontSize
                    reportConditionsFontSize = reportRM.reportConditionsFontSize
                    reportTopLabelsFontSize = reportRM.reportTopLabelsFontSize
                    reportGroupFontSize = reportRM.reportGroupFontSize
                    reportDetailFontSize = reportRM.reportDetailFontSize
                    reportSubTotalFontSize = reportRM.reportSubTotalFontSize
                    reportGrandTotalFontSize = reportRM.reportGrandTotalFontSize
                    reportPageFooterFontSize = reportRM.reportPageFooterFontSize

                    ' Unlike type 4, no header or footer handlers are attached, and run uses its
                    ' default mode.
                    createRptDef()

                    If errorsExist = False Then

                        Try
                            reportRM.run(rpt)
                        Catch e As Exception
                            appendError(HttpUtility.HtmlEncode("Error running report " & e.Message & " " & e.StackTrace), "row", "", "")
                        End Try

                        If errorsExist = False Then
                            ' The file is named from UniqueName(reportKey) rather than a fixed
                            ' name.
                            data("fileName") = reportRM.exportReport(rpt, UniqueName(reportKey), exportType)
                            ' The link goes through report_exec.aspx, with backslashes in fileName
                            ' turned into forward slashes. For example, "a\b.pdf" gives
                            ' ReportFileName=../report_files/a/b.pdf.
                            data("fileQS") = BuildLink("reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(data("fileName"), "\", "/"), False)
                            data("useCommonFilePath") = reportRM.useCommonFilePath
                        End If
                    End If
                End If
            End If
        End If

    End Sub

End Class

End Namespace
