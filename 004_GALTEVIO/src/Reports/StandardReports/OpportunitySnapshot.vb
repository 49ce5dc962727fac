' Builds an opportunity snapshot report, either for one lead or for several leads printed
' together. Lead details come from the sptLeadInfoGet stored procedure, and the user and
' activity-folder settings from the request are passed to the report along with them. run renders
' a single LeadKey. multiPrint renders each entry of the Opportunities array into its own report
' and then moves that report's pages into one combined report, which is exported once at the end.
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Pdf
Imports System.Web
Imports GALTEVIO.Queries.Agency

Namespace Reports.StandardReports
Public Class OpportunitySnapshot
    Inherits StandardReportBase
    Public Overrides Function run(ByVal request As ASObject) As ASObject
        If Not initReport(request, False, False) Then Return response
        reportName = "OpportunitySnapshot"

        rpt = New rptOpportunitySnapshot

        d.AddParameter("@LeadKey", u.OverrideBlank(parms("LeadKey"), 0, ""), 0, 0)
        dv = d.ExecuteDataView("sptLeadInfoGet")
        ' When the procedure returns no rows, an error is recorded instead, and that error stops
        ' runReport below from running.
        If d.Populated() Then
            rpt.DataSource = dv
            rpt.LeadKey = u.OverrideBlank(parms("LeadKey"), 0, "")
            rpt.UserKey = userKey
            rpt.ViewOtherActivitiesRight = u.OverrideBlank(parms("ViewOtherActivitiesRight"), 0, "")
            rpt.UseActivityFolders = u.OverrideBlank(parms("UseActivityFolders"), 0, "")
            rpt.FolderKeys = u.OverrideBlank(parms("ActivityFolderKeys"), "")

        Else
            appendError("No Data Found", "row", "", "")
        End If
        If Not errorsExist Then runReport()

        Me.setEndTime()
        Return response
    End Function
    Public Function multiPrint(ByVal request As ASObject) As ASObject
        If Not initReport(request, False, False) Then Return response

        reportName = "OpportunitySnapshot"

        ' This empty SectionReport only collects the pages of each lead's report, so the export
        ' can produce one document.
        rpt = New GrapeCity.ActiveReports.SectionReport
        Dim rprt As New rptOpportunitySnapshot()
        Dim leads As Array = parms("Opportunities")
        Dim Lead As ASObject

        ' If Opportunities is empty, no pages are added and an empty combined report is exported.
        For i As Integer = 0 To leads.Length - 1
            ' Each lead gets a fresh report, so no data source or pages carry over from the
            ' previous lead.
            rprt = New rptOpportunitySnapshot

            Lead = leads(i)
            ' The parameters are cleared on each pass, so each pass adds @LeadKey once to an empty
            ' parameter list.
            d.RemoveParameters(False)
            d.AddParameter("@LeadKey", u.OverrideBlank(Lead("LeadKey"), 0, ""), 0, 0)
            dv = d.ExecuteDataView("sptLeadInfoGet")
            ' A lead with no rows is skipped without recording an error, unlike in run.
            If d.Populated() Then
                rprt.DataSource = dv
                rprt.LeadKey = u.OverrideBlank(Lead("LeadKey"), 0, "")
                rprt.UserKey = userKey
                rprt.ViewOtherActivitiesRight = u.OverrideBlank(parms("ViewOtherActivitiesRight"), 0, "")
                rprt.UseActivityFolders = u.OverrideBlank(parms("UseActivityFolders"), 0, "")
                rprt.FolderKeys = u.OverrideBlank(parms("ActivityFolderKeys"), "")
                rprt.Scope = u.OverrideBlank(parms("Scope"), 0, "")

                ' runOnly renders without exporting, and exportOnly exports the combined report
                ' once after the loop.
                runOnly(rprt)

                rpt.Document.Pages.AddRange(rprt.Document.Pages)
            End If
        Next

        If Not errorsExist Then exportOnly()
        setEndTime()
        Return response
    End Function


End Class
End Namespace
