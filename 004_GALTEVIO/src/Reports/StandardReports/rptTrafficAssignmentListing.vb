' Draws a timeline bar for each detail row of a traffic assignment listing and indents the first
' column by level. ReportStart passes the report's dates, scales and hardLeft to core and builds
' the controls and headers. Detail1_Format then looks up each row's timeline data by TaskUserKeyPK
' and passes it to core.createDetailLine.
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework
Namespace Reports.StandardReports
Partial Public Class rptTrafficAssignmentListing
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase


    Private Sub rptProjectListing_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        core.createControls(Me.Detail1, 1)
        core.expandPrintWidth = False
        core.startDate = startDate
        core.endDate = endDate
        core.majorScale = majorScale
        core.minorScale = minorScale
        core.hardLeft = hardLeft
        core.createHeaders(Me.PageHeader1, Me.Detail1)
        Me.setLayout(Me, title, titleAlignment, title2, titleAlignment2, Nothing, "")
        core.setHeaderStyles(Me.PageHeader1)
    End Sub

    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format

        Dim key As String = m.OverrideNull(Me.Fields("TaskUserKeyPK").Value)
        If key.Length > 0 Then
            ' Single quotes are doubled for the DataView filter syntax, so a key O'Neil becomes
            ' 'O''Neil'. The filter is replaced on every row, so after this line timelineData
            ' holds only the rows for the current key.
            timelineData.RowFilter = "TaskUserKeyPK = '" & key.Replace("'", "''") & "'"
            If timelineData.Count > 0 Then
                ' Only the first matching timeline row is drawn, and a row with no match gets no
                ' bar.
                Dim drv As DataRowView = timelineData(0)
                Dim obj As New com.TheSilentGroup.Fluorine.ASObject()
                obj("display") = m.OverrideNull(drv("display"), True)
                obj("start") = drv("start")
                obj("end") = drv("end")
                obj("percComp") = m.OverrideNull(drv("percComp"), 0)
                obj("duration") = m.OverrideNull(drv("duration"), 0)
                obj("color") = m.OverrideNull(drv("color"), 0)
                obj("showSummaryTails") = m.OverrideNull(drv("showSummaryTails"), False)
                obj("showPercentCompleteBar") = m.OverrideNull(drv("showPercentCompleteBar"), True)
                obj("barHeight") = m.OverrideNull(drv("barHeight"), 0.13, 2)
                obj("displayName") = m.OverrideNull(drv("displayName"))
                core.createDetailLine(Me.Detail1, obj)
            End If
        End If

        If levelField.Length > 0 And firstColumnDataField.Length > 0 Then
            For Each c As Object In Me.Detail1.Controls
                If TypeOf (c) Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                    If c.Name = "txt" & firstColumnDataField Then
                        ' Each level moves the column 0.1 to the right: level 3 gives left 0.3, so
                        ' a box at Left 0 with Width 2 becomes Left 0.3, Width 1.7.
                        Dim left As Single = m.OverrideNull(Me.Fields(levelField).Value, 0.0, 2) * 0.1
                        ' The width changes by the same amount as the left edge, so the right edge
                        ' stays where it was.
                        c.Width = c.Left + c.Width - left
                        ' Left must change after Width, because the width formula reads the old
                        ' Left.
                        c.Left = left
                    End If
                End If
            Next
        End If
    End Sub

End Class
End Namespace
