' Lays out a project listing with a timeline for each project row. At report start the public
' fields are copied into a GANTTCore instance, which builds the detail controls and page headers.
' As each detail record is formatted, the shared timelineData view is filtered to that record's
' ProjectKey and its rows are packed into ASObject items for core.createDetailLine. The
' first-column text box is then indented by the record's level value. Callers must set the public
' fields before the report starts.
Imports GALTEVIO.Reports.Framework.ActiveReportBase

Namespace Reports.StandardReports
Public Class rptProjectListing
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase    '  GrapeCity.ActiveReports.SectionReport

    Public title As String = ""
    Public title2 As String = ""
    Public titleAlignment As Short = 0
    Public titleAlignment2 As Short = 0

    Public levelField As String = ""
    Public firstColumnDataField As String = ""

    Public maxItems As Integer = 1
    Public startDate As Date
    Public endDate As Date
    Public indentWidth As Single = 0.1
    Public majorScale As Array
    Public minorScale As Array
    Public timelineData As DataView
    Public hardLeft As Single
    Public zoomLevel As String
    Public showWeekend As Integer


    Private u As New GALTEVIO.Framework.Utilities
    ''' <summary>
    ''' Built with this report as its argument; control creation, headers and detail lines are all
    ''' passed to it.
    ''' </summary>
    Private core As New GANTTCore(CType(Me, GALTEVIO.Reports.Framework.ActiveReportBase))


    ''' <summary>
    ''' The fields are copied into core only here, so changes made after the report starts never
    ''' reach it. They are assigned before createHeaders is called.
    ''' </summary>
    Private Sub rptProjectListing_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Call core.createControls(Detail1, maxItems)
        core.expandPrintWidth = False
        core.startDate = startDate
        core.endDate = endDate
        core.majorScale = majorScale
        core.minorScale = minorScale

        core.zoomLevel = zoomLevel
        core.showWeekend = showWeekend
        core.hardLeft = hardLeft

        core.createHeaders(PageHeader1, Detail1)
        setLayout(Me, title, titleAlignment, title2, titleAlignment2, Nothing, "")
        core.setHeaderStyles(PageHeader1)

    End Sub

    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format
        Dim projectKey As Long
        projectKey = u.OverrideNull(Me.Fields("ProjectKey").Value, 0)

        If projectKey > 0 Then
            ' The same DataView is refiltered for every record, so only this project's rows are
            ' enumerated. Records with a key of zero or less get no timeline items.
            timelineData.RowFilter = "ProjectKey = " & projectKey
            Dim items As New ArrayList
            For Each drv As DataRowView In timelineData
                Dim asObj As New com.TheSilentGroup.Fluorine.ASObject
                asObj("display") = u.OverrideNull(drv("display"), True)
                asObj("start") = drv("start")
                asObj("end") = drv("end")
                asObj("percComp") = u.OverrideNull(drv("percComp"), 0)
                ' In day zoom with weekends hidden (showWeekend 0), duration becomes the weekday
                ' count between start and end instead of the stored value.
                If (zoomLevel = "DAY") And (showWeekend = False) Then
                    asObj("duration") = getWeekDayCount(u.ParseStringToDate(drv("start"), -1), u.ParseStringToDate(drv("end"), -1))
                Else
                    asObj("duration") = u.OverrideNull(drv("duration"), 0)
                End If
                asObj("color") = u.OverrideNull(drv("color"), 0)
                asObj("showSummaryTails") = u.OverrideNull(drv("showSummaryTails"), False)
                asObj("showPercentCompleteBar") = u.OverrideNull(drv("showPercentCompleteBar"), True)
                asObj("barHeight") = u.OverrideNull(drv("barHeight"), 0.13, 2)
                asObj("displayName") = u.OverrideNull(drv("displayName"))
                items.Add(asObj)
            Next

            core.createDetailLine(Detail1, items.ToArray)

        End If

        If levelField.Length > 0 And firstColumnDataField.Length > 0 Then
            Dim ctl As Object
            For Each ctl In Detail1.Controls
                If TypeOf ctl Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                    If ctl.Name = "txt" & firstColumnDataField Then
                        Dim indentation As Single
                        ' The right edge stays fixed while the left edge moves. For example, left
                        ' 0, width 2 and level 3 give indentation 0.3, width 1.7 and left 0.3.
                        indentation = u.OverrideNull(Me.Fields(levelField).Value, 0, 2) * 0.1
                        ctl.Width = ctl.Left + ctl.Width - indentation
                        ctl.Left = indentation
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts weekdays from startDate, inclusive, up to endDate, exclusive. Equal dates give 0 and
    ''' a reversed range gives -1. Friday to the following Monday gives 1.
    ''' </summary>
    Private Function getWeekDayCount(ByVal startDate As Date, ByVal endDate As Date) As Integer
        Dim totalWeekDays As Integer
        If startDate > endDate Then Return -1
        Do While startDate < endDate
            If startDate.DayOfWeek = DayOfWeek.Monday Or startDate.DayOfWeek = DayOfWeek.Tuesday Or startDate.DayOfWeek = DayOfWeek.Wednesday Or startDate.DayOfWeek = DayOfWeek.Thursday Or startDate.DayOfWeek = DayOfWeek.Friday Then
                totalWeekDays += 1
            End If
            startDate = startDate.AddDays(1)
        Loop
        Return totalWeekDays
    End Function

End Class
End Namespace
