' Renders lead snapshot reports from sptUserLeadGetBasic. run produces one rptLeadSnapshot for the
' UserLeadKey in parms. multiPrint renders one snapshot per entry of the Leads array, concatenates
' their pages into a single SectionReport and then exports it. Both copy the user key,
' activity-right and activity-folder parms onto each snapshot report.
Option Strict Off

Imports System.Collections.Generic
Imports System.Web
Imports Microsoft.VisualBasic
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Framework.Core.Reporting.Common
Imports GALTEVIO.Framework.Managers
Imports GALTEVIO.Framework.Core
Imports GALTEVIO.Framework.Core.Security

Namespace Reports.StandardReports

Public Class LeadSnapshot
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d

    Public Overrides Function run(ByVal request As ASObject) As ASObject

        If Not initReport(request, False) Then
            Return response
        Else

            reportName = "LeadSnapshot"

            rpt = New rptLeadSnapshot

            ' A blank UserLeadKey is sent as 0.
            db.AddParameter("@UserLeadKey", OverrideBlank(parms("UserLeadKey"), 0, ""), 0, 0)
            dv = db.ExecuteDataView("sptUserLeadGetBasic")

            If db.Populated Then
                rpt.DataSource = dv
                ' Flags that are blank in parms default to 0 and folder keys default to an empty
                ' string.
                rpt.UserLeadKey = OverrideBlank(parms("UserLeadKey"), 0, "")
                rpt.UserKey = userKey
                rpt.ViewOtherActivitiesRight = OverrideBlank(parms("ViewOtherActivitiesRight"), 0, "")
                rpt.UseActivityFolders = OverrideBlank(parms("UseActivityFolders"), 0, "")
                rpt.FolderKeys = OverrideBlank(parms("ActivityFolderKeys"), "")
            Else
                appendError("No Data Found", "row", "", "")
            End If

            If Not errorsExist Then
                runReport()
            End If

            setEndTime()

            Return response

        End If

    End Function

    ''' <summary>
    ''' parms("Leads") must be an array whose entries each carry a UserLeadKey. DirectCast throws if
    ''' the value is not an array.
    ''' </summary>
    Public Function multiPrint(ByVal request As ASObject) As ASObject

        If Not initReport(request, False) Then
            Return response
        Else

            reportName = "LeadSnapshot"

            ' rpt is a plain SectionReport used only as a container for the pages of each lead's
            ' snapshot.
            rpt = New SectionReport

            Dim rptLead As rptLeadSnapshot = New rptLeadSnapshot
            Dim RptAry = DirectCast(parms("Leads"), Array)
            Dim LeadObject As ASObject

            For i As Integer = 0 To RptAry.Length - 1
                rptLead = New rptLeadSnapshot
                LeadObject = RptAry(i)

                ' db is reused for every lead, so its parameters are cleared before each query to
                ' avoid repeated @UserLeadKey entries.
                db.RemoveParameters(False)
                db.AddParameter("@UserLeadKey", OverrideBlank(LeadObject("UserLeadKey"), 0, ""), 0, 0)
                dv = db.ExecuteDataView("sptUserLeadGetBasic")

                ' A lead with no rows is skipped silently. No error is appended, so the other
                ' leads still print.
                If db.Populated Then
                    rptLead.DataSource = dv
                    rptLead.UserLeadKey = OverrideBlank(LeadObject("UserLeadKey"), 0, "")
                    rptLead.UserKey = userKey
                    ' The right, folder and scope settings are shared by every lead and come from
                    ' the outer parms, not from the lead entry.
                    rptLead.ViewOtherActivitiesRight = OverrideBlank(parms("ViewOtherActivitiesRight"), 0, "")
                    rptLead.UseActivityFolders = OverrideBlank(parms("UseActivityFolders"), 0, "")
                    rptLead.FolderKeys = OverrideBlank(parms("ActivityFolderKeys"), "")
                    ' Scope is set only in this multi-lead path, not in run.
                    rptLead.Scope = OverrideBlank(parms("Scope"), 0, "")
                    ' runOnly renders the snapshot so that its pages exist before they are copied
                    ' into the combined document.
                    runOnly(rptLead)
                    rpt.Document.Pages.AddRange(rptLead.Document.Pages)

                End If
            Next

            If Not errorsExist Then
                ' The combined pages are exported with exportOnly instead of runReport.
                exportOnly()
            End If

            setEndTime()

            Return response

        End If

    End Function
End Class

End Namespace
