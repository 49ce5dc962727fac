' Produces the traffic assignment listing report with a task timeline: the report definition gets
' a table of task rows and Gantt scale settings, and only then does the base class build its own
' definition.
Imports GALTEVIO.Reports.Framework
Imports Microsoft.VisualBasic
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports

    Public Class TrafficAssignmentListing
        Inherits GALTEVIO.Reports.Framework.Services

        Private rightOfTextControls As Single

        Public Sub New()

            MyBase.New()

        End Sub

        Protected Overrides Sub createRpt()

            rpt = New rptTrafficAssignmentListing

        End Sub

        Protected Overrides Sub createRptDef()

            Dim options As ASObject = parms("options")

            ' The timeline table gets the standard Gantt columns plus a task key and status, then
            ' rows from options("data") for the pipe-separated field list.
            Dim dtTimeline As New DataTable
            GANTTCore.createDataTable(dtTimeline)
            dtTimeline.Columns.Add("TaskUserKeyPK", GetType(System.String))
            dtTimeline.Columns.Add("TaskStatus", GetType(System.Int32))
            GANTTCore.fillDataTable(dtTimeline, options("data"), "TaskUserKeyPK|TaskStatus|DisplayName")

            GANTTCore.setRptProperties(dt, rpt, CDate(options("startDate")), CDate(options("endDate")), options("majorScale"), options("minorScale"), OverrideBlank(options("indentWidth"), 0.1, "", 2), "WEEK", 1)

            rpt.timelineData = dtTimeline.DefaultView()

            MyBase.createRptDef()

        End Sub

        Protected Overrides Function setupRptDetailSection() As Decimal

            ' The left offset computed by the base is kept on the report as well as returned.
            rpt.hardLeft = MyBase.setupRptDetailSection()

            Return rpt.hardLeft

        End Function

    End Class

End Namespace
