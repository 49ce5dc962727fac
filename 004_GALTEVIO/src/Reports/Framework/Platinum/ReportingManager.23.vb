' Deletes saved report views and exports a prepared report table as CSV text, a CSV file, a
' background Excel file or another rendered format. Both methods work on request state held in
' fields of the partial class: parms, dt, rptView, rptGroups, columnInfo, response and data.
' Before any format is chosen, export cleans HTML columns of the data table, removing hidden
' markup first and then the remaining tags. Scheduled runs (calendarReportKey above zero) return a
' download link in response, while direct runs put the file details in data.
Imports GALTEVIO.Framework
Imports System.DirectoryServices
Imports System.Text
Imports System.Web
Imports System.Linq
Imports System.Collections.Generic
Imports System.Globalization
Imports GALTEVIO.Reports.Framework.Platinum.ReportingManager.FieldProperties
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing.Printing
Imports System.Security.Cryptography
Imports System.Data
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Namespace Reports.Framework.Platinum
    Partial Public Class ReportingManager
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Report Listings"
        Function deleteView(ByVal request As ASObject) As ASObject
            ' When initRequest fails, the response it prepared is returned unchanged and nothing
            ' is deleted or logged.
            If Not MyBase.initRequest(request, True, False) Then
                Return response
            End If
            Dim report As ASObject = parms("report")
            ' A blank or missing ReportKey becomes 0, which routes to the standard-view branch
            ' below.
            reportKey = u.OverrideBlank(report("ReportKey"), 0, "")
            If reportKey <= 0 Then
                'one of the global views may not be saved in the database. delete these by saving a new view without any definition
                d.RemoveParameters(False)
                ' The inserted row has null definitions and Deleted set to 1. It carries the
                ' request's ViewKey and ReportID, so it records the removal of a view that has no
                ' row of its own.
                d.AddParameter("@Name", "Deleted Standard View", 0, 0)
                d.AddParameter("@ReportType", u.OverrideBlank(report("ReportType"), 0, ""), 0, 0)
                d.AddParameter("@FieldDefinition", DBNull.Value, 0, 0)
                d.AddParameter("@Private", 0, 0, 0)
                d.AddParameter("@UserKey", MyBase.userKey, 0, 0)
                d.AddParameter("@CompanyKey", MyBase.companyKey, 0, 0)
                d.AddParameter("@ViewKey", report("ViewKey"), 0, 0)
                d.AddParameter("@ReportHeading1", DBNull.Value, 0, 0)
                d.AddParameter("@ReportHeading1Align", 0, 0, 0)
                d.AddParameter("@ReportHeading2", DBNull.Value, 0, 0)
                d.AddParameter("@ReportHeading2Align", 0, 0, 0)
                d.AddParameter("@Orientation", 0, 0, 0)
                d.AddParameter("@ReportID", u.DBValue(report("ReportID")), 0, 0)
                d.AddParameter("@GroupByDefinition", DBNull.Value, 0, 0)
                d.AddParameter("@ConditionDefinition", DBNull.Value, 0, 0)
                d.AddParameter("@LockedColumns", 0, 0, 0)
                d.AddParameter("@DefaultReportKey", u.OverrideBlank(report("DefaultReportKey"), 0, ""), 0, 0)
                d.AddParameter("@AutoExpandGroups", 0, 0, 0)
                d.AddParameter("@Deleted", 1, 0, 0)
                d.AddParameter("@ReportFilter", DBNull.Value, 0, 0)
                d.AddParameter("@GroupBy", 0, 0, 0)
                d.AddParameter("@ShowConditions", 0, 0, 0)
                d.AddParameter("@ReportGroupKey", 0, 0, 0)
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptReportListingInsert")
            Else
                ' A stored view is removed by its key, and its favorite entry is then removed as
                ' well.
                d.RemoveParameters(False)
                d.AddParameter("@ReportKey", reportKey, 0, 0)
                d.ExecNonQuery("sptReportDelete")
                Dim appFav As New AppFavorite
                ' ReportType 1 maps to the "global.views" favorites list and 0 to "reports.dash".
                ' Any other type leaves favorites untouched.
                If u.OverrideBlank(report("ReportType"), 0, "") = 1 Then
                    appFav.remove(MyBase.userKey, "global.views", CStr(reportKey))
                ElseIf u.OverrideBlank(report("ReportType"), 0, "") = 0 Then
                    appFav.remove(MyBase.userKey, "reports.dash", CStr(reportKey))
                End If
            End If

            ' This flag is set on both branches, once the database calls have returned.
            data("viewDeleted") = True

            ' An AdminSite setting that is blank or 0 enables logging. For a standard view the
            ' logged key is the 0 or negative value read above.
            If u.OverrideBlank(u.GetAppSetting("AdminSite"), 0, "") = 0 Then

                f.LogEvent(MyBase.companyKey, MyBase.userKey, "Reports / Views", reportKey, "Delete", 0, "Report / View " & report("Name") & " was deleted", report("Name"), "", 0)

            End If


            MyBase.setEndTime()
            Return response
        End Function
#End Region

#Region "Export"
        Private Function removeHiddenHtml(ByVal value As String) As String
            If IsNothing(value) Then Return value
            ' Without the text "display" no hidden-style tag can match, so the regex is skipped
            ' for most values.
            If value.IndexOf("display", StringComparison.OrdinalIgnoreCase) < 0 Then Return value
            Dim fieldRegex As System.Text.RegularExpressions.Regex
            ' Group 1 captures the tag name, so the match ends at the first closing tag with that
            ' name. Group 2 captures an optional quote, which must close the style value. For
            ' example, "<span style='display:none'>x</span>y" becomes "y".
            Dim pattern As String = "<([a-zA-Z][a-zA-Z0-9]*)\b[^>]*\bstyle\s*=\s*(['""]?)[^'""<>]*display\s*:\s*none[^'""<>]*\2[^>]*>.*?</\1\s*>"
            ' Singleline lets the lazy ".*?" cross line breaks inside the hidden element.
            fieldRegex = New System.Text.RegularExpressions.Regex(pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
            Return fieldRegex.Replace(value, "")
        End Function

        Private Sub export()
            Dim rrm As New ReportRunManager
            Try
                ' The trailing arguments pass the scheduled-report key (0 when blank) and the
                ' DoNotUseURLEncoding flag (False when blank).
                rrm.initReport(MyBase.companyKey, MyBase.userKey, culture, timeZoneIndex, False, "", u.OverrideBlank(calendarReportKey, 0, ""), u.OverrideBlank(parms("DoNotUseURLEncoding"), False, ""), False)
                ' The company logo replaces the run manager's logo only when one is present.
                If glCompanyLogo.Length > 0 Then
                    rrm.reportLogo = glCompanyLogo
                End If
            Catch ex As Exception
                ' If initialization fails, the method appends an error and exports nothing, so no
                ' file or CSV keys are added.
                MyBase.appendError("The report could Not be initialized", "row", "", "")
                Return
            End Try

            'loop through all the columns to see if any are HTML
            If Not IsNothing(rptView) Then
                Dim child As ASObject
                For Each child In rptView("children")
                    ' Every row of an HTML column is rewritten. Hidden elements are removed before
                    ' StripHTML, because once the tags are gone their text could no longer be told
                    ' apart from visible text.
                    If child("columnType") = "html" Then
                        Dim col As String = child("nodeName")
                        If dt.Columns.Contains(col) Then
                            For Each row As DataRow In dt.Rows
                                row(col) = u.StripHTML(removeHiddenHtml(u.OverrideNull(row(col))), True, True)
                            Next
                        End If
                    End If
                Next
            End If

            'Also strip HTML from user defined columns
            For Each col As DataColumn In dt.Columns
                ' User-defined columns are recognized through columnInfo types rather than the
                ' view tree, and their empty cells are left as they are.
                If columnInfo.ContainsKey(col.ColumnName) Then
                    If u.OverrideBlank(columnInfo(col.ColumnName)("type")) = "html" Then
                        Dim columnName As String = col.ColumnName
                        For Each row As DataRow In dt.Rows
                            If u.OverrideNull(row(columnName), "").Length > 0 Then
                                row(columnName) = u.StripHTML(removeHiddenHtml(u.OverrideNull(row(columnName))), True, True)
                            End If
                        Next
                    End If
                End If
            Next


            'loop through all rptGroups to see if any were calculated
            If Not IsNothing(rptGroups) Then
                Dim child As ASObject
                For Each child In rptGroups("children")
                    ' Only groups flagged as calculated are cleaned. The column is looked up under
                    ' the name that safeAsName produces from the group name.
                    If u.OverrideBlank(child("calculated"), "0") = "1" Then
                        Dim col As String = safeAsName(u.OverrideBlank(child("name")))
                        If dt.Columns.Contains(col) Then
                            For Each row As DataRow In dt.Rows
                                If u.OverrideNull(row(col), "").Length > 0 Then
                                    row(col) = u.StripHTML(removeHiddenHtml(u.OverrideNull(row(col))), True, True)
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            If exportType = ReportRunManager.exportType.CSV Then
                ' Hidden field names and the group count are sent only on request. A false or
                ' blank flag skips them.
                If u.OverrideBlank(parms("includeHiddenFieldsInCSV"), False, "") Then
                    response("hiddenFields") = Join(rptHideFields, ",")
                    If Not IsNothing(rptGroups) Then
                        ' The children may arrive as an array or as a collection, so the count is
                        ' read through Length or Count to match.
                        If TypeOf rptGroups("children") Is Array Then
                            response("groupCount") = rptGroups("children").Length
                        Else
                            response("groupCount") = rptGroups("children").Count
                        End If
                    End If
                End If
                ' The CSV is built from dt.DefaultView, so any sort or filter on that view
                ' applies. The cleaned table is also returned whole as "rawData".
                response("dataCSV") = CSVRunReport(dt.DefaultView, rrm.culture).ToString()
                response("rptFields") = rptFields
                'also send the data as a table
                MyBase.addTable(dt, "rawData", "")
            ElseIf exportType = ReportRunManager.exportType.FILE_CSV Then
                ' The file is written only when the run folder exists. Otherwise this branch adds
                ' nothing to data or response.
                If u.FolderExists(u.EndsWith(rrm.reportPath, "\") & rrm.folderName, True) Then
                    'a previous run download has created the report_folder
                    data("fileName") = rrm.folderName & "/report.csv"
                    data("fileQS") = "report_files/" & data("fileName")
                    data("useCommonFilePath") = rrm.useCommonFilePath
                    Dim sb As System.Text.StringBuilder = CSVRunReport(dt.DefaultView, rrm.culture)

                    Dim objWriter As System.IO.StreamWriter
                    ' CreateText overwrites any report.csv left in the same folder.
                    objWriter = System.IO.File.CreateText(u.EndsWith(rrm.reportPath, "\") & data("fileName"))

                    objWriter.Write(sb.ToString())
                    objWriter.Close()

                    ' A scheduled run also returns the full path and a link to the schedule
                    ' download page.
                    If calendarReportKey > 0 Then
                        'report was "scheduled", so don't run in background
                        Dim fileQS As String = u.EndsWith(rrm.reportPath, "\") & data("fileName")

                        response("fileName") = fileQS
                        If u.GetAppSetting("FileRoot").Length > 0 Then
                            ' With FileRoot set, the path goes into the link as it stands. Without
                            ' it, the path is prefixed with the company key and
                            ' "scheduled_reports". Backslashes become slashes, and the unique
                            ' report name follows a "|" separator.
                            response("fileQS") = u.BuildLink("reports/scheduleReportDownload.aspx", Replace(fileQS, "\", "/") & "|" & u.UniqueName(CStr(reportKey)), False)
                        Else
                            response("fileQS") = u.BuildLink("reports/scheduleReportDownload.aspx", CStr(companyKey) & "/scheduled_reports/" & Replace(fileQS, "\", "/") & "|" & u.UniqueName(CStr(reportKey)), False)
                        End If

                        response("useCommonFilePath") = rrm.useCommonFilePath
                    End If

                End If
            ElseIf exportType = ReportRunManager.exportType.EXCEL_BG Then
                'run in the background
                reportFont = rrm.reportFont
                ' The font and size settings are copied from the initialized run manager into
                ' class fields before createRptDef builds the report definition.
                reportTitleFontSize = rrm.reportTitleFontSize
                reportConditionsFontSize = rrm.reportConditionsFontSize
                reportTopLabelsFontSize = rrm.reportTopLabelsFontSize
                reportGroupFontSize = rrm.reportGroupFontSize
                reportDetailFontSize = rrm.reportDetailFontSize
                reportSubTotalFontSize = rrm.reportSubTotalFontSize
                reportGrandTotalFontSize = rrm.reportGrandTotalFontSize
                reportPageFooterFontSize = rrm.reportPageFooterFontSize

                createRptDef()

                ' Page header and footer handlers are attached only on this Excel path. The final
                ' branch does not attach them.
                addPageHeaderFooterEventHandlers(rpt)

                If Not MyBase.errorsExist Then
                    Try
                        ' The report is rendered as Excel. A failure records an HTML-encoded
                        ' message with an encrypted stack trace, and that error stops the export
                        ' steps below.
                        rrm.run(rpt, ReportRunManager.exportType.EXCEL, False)
                    Catch ex As Exception
                        MyBase.appendError(HttpUtility.HtmlEncode("Error running report " & ex.Message & " " & u.Encrypt(ex.StackTrace, True, False, False)), "row", "", "")
                    End Try

                    If Not MyBase.errorsExist Then
                        Dim ci As CultureInfo = u.ci(rrm.culture)
                        ' Both thread cultures take the report's culture only while the file is
                        ' exported.
                        System.Threading.Thread.CurrentThread.CurrentCulture = ci
                        System.Threading.Thread.CurrentThread.CurrentUICulture = ci

                        Try
                        If calendarReportKey > 0 Then
                            Dim fileName As String
                            fileName = rrm.exportReport(rpt, scheduleReportName, exportType)
                            Dim fileQS As String = fileName
                            response("fileName") = fileName
                            If u.GetAppSetting("FileRoot").Length > 0 Then
                                ' Here the FileRoot value itself, with a trailing backslash, leads
                                ' the link path. The suffix is the fixed word "report" rather than
                                ' a unique name.
                                response("fileQS") = u.BuildLink("reports/scheduleReportDownload.aspx", u.EndsWith(u.GetAppSetting("FileRoot"), "\") & CStr(companyKey) & "/scheduled_reports/" & Replace(fileQS, "\", "/") & "|report", False)
                            Else
                                response("fileQS") = u.BuildLink("reports/scheduleReportDownload.aspx", CStr(companyKey) & "/scheduled_reports/" & Replace(fileQS, "\", "/") & "|report", False)
                            End If

                            response("useCommonFilePath") = rrm.useCommonFilePath
                        Else
                            'just run it and download it
                            data("fileName") = rrm.exportReport(rpt, u.OverrideBlank(rptDef("Name"), "report"), exportType)
                            data("fileQS") = "report_files/" & data("fileName")
                            data("useCommonFilePath") = rrm.useCommonFilePath
                        End If


                        Finally
                        ' Now, after the report is run switch back to US English for the rest of the system
                        Dim ci2 As New CultureInfo(1033)
                        ' Locale 1033 (US English) is restored in Finally, so a failed export does
                        ' not leave the thread in the report culture.
                        System.Threading.Thread.CurrentThread.CurrentCulture = ci2
                        System.Threading.Thread.CurrentThread.CurrentUICulture = ci2
                        End Try
                    End If
                End If

            Else

                ' Every other export type takes this path. It uses the same font copy and
                ' definition step as the Excel branch.
                reportFont = rrm.reportFont
                reportTitleFontSize = rrm.reportTitleFontSize
                reportConditionsFontSize = rrm.reportConditionsFontSize
                reportTopLabelsFontSize = rrm.reportTopLabelsFontSize
                reportGroupFontSize = rrm.reportGroupFontSize
                reportDetailFontSize = rrm.reportDetailFontSize
                reportSubTotalFontSize = rrm.reportSubTotalFontSize
                reportGrandTotalFontSize = rrm.reportGrandTotalFontSize
                reportPageFooterFontSize = rrm.reportPageFooterFontSize

                createRptDef()

                If Not MyBase.errorsExist Then
                    Try
                        ' The report is rendered through the PDF run, but the export calls below
                        ' receive the requested exportType.
                        rrm.run(rpt, ReportRunManager.exportType.PDF, False)
                    Catch ex As Exception
                        ' Unlike the Excel branch, this error message carries only the exception
                        ' text.
                        MyBase.appendError(HttpUtility.HtmlEncode("Error running report " & ex.Message), "row", "", "")
                    End Try

                    If Not MyBase.errorsExist Then
                        If calendarReportKey > 0 Then
                            'report was "scheduled", so don't run in background
                            Dim fileName As String
                            fileName = rrm.exportReport(rpt, scheduleReportName, exportType)
                            Dim fileQS As String = fileName

                            response("fileName") = fileName
                            If u.GetAppSetting("FileRoot").Length > 0 Then
                                ' Scheduled links end with the report's unique name. The FileRoot
                                ' prefix rule matches the Excel branch.
                                response("fileQS") = u.BuildLink("reports/scheduleReportDownload.aspx", u.EndsWith(u.GetAppSetting("FileRoot"), "\") & CStr(companyKey) & "/scheduled_reports/" & Replace(fileQS, "\", "/") & "|" & u.UniqueName(CStr(reportKey)), False)
                            Else
                                response("fileQS") = u.BuildLink("reports/scheduleReportDownload.aspx", CStr(companyKey) & "/scheduled_reports/" & Replace(fileQS, "\", "/") & "|" & u.UniqueName(CStr(reportKey)), False)
                            End If

                            response("useCommonFilePath") = rrm.useCommonFilePath
                        Else
                            'just run it and download it
                            data("fileName") = rrm.exportReport(rpt, u.UniqueName(CStr(reportKey)), exportType)
                            data("fileQS") = u.BuildLink("reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(data("fileName"), "\", "/"), False)
                            data("useCommonFilePath") = rrm.useCommonFilePath
                        End If
                    End If
                End If
            End If
        End Sub
#End Region

    End Class
End Namespace
