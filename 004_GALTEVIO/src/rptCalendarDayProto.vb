' Lays out one calendar day for an ActiveReports section report: a colored title header, a detail
' band that draws one bar per bound all-day row, and, outside month mode, a footer timeline of
' timed events. ReportStart sizes the header, detail and footer from the public fields and builds
' every footer control from the events array. Detail1_Format then reuses dayWidth, padding,
' rowHeight and markerPadding for each row, so all fields must be set before the report runs.
Imports System.Drawing
Imports GrapeCity.ActiveReports.SectionReportModel

Public Class rptCalendarDayProto
    Public includeColors As Boolean = True
    Public title As String = ""
    Public dayWidth As Single
    Public color As String
    Public bgColor As String
    Public textColor As String
    Public padding As Single = 0.03
    Public rowHeight As Single
    Public markerPadding As Single = 0.03
    Public allDayHeight As Single
    ''' <summary>
    ''' Each element is read by key: "x" picks a slot, "y" and "height" are fractions of a whole
    ''' day, and "title", "detail", "color", "color2" and "textColor" supply text and HTML colors.
    ''' </summary>
    Public events As Array
    Public mode As String
    ''' <summary>
    ''' The usable day width, less padding on both sides, is split evenly into this many
    ''' side-by-side slots for timed events.
    ''' </summary>
    Public slotCount As Single
    Public headerHeight As Single = 0.2
    Public hourHeight As Single = 0.4
    Public startHour As Single = 8
    Public endHour As Single = 18

    Private Sub rptCalendarDayProto_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        Detail1.Height = rowHeight
        ReportHeader1.Height = headerHeight

        With HeaderLabel
            .Width = dayWidth
            .Height = headerHeight
            .Text = title
            .BackColor = If(includeColors, ColorTranslator.FromHtml(color), System.Drawing.Color.Transparent)
            .ForeColor = If(includeColors, ColorTranslator.FromHtml(textColor), System.Drawing.Color.Black)
        End With

        ' Month mode has no timeline, so the footer is collapsed and hidden and the events array
        ' is not read.
        If mode = "month" Then
            Me.ReportFooter1.Height = 0
            Me.ReportFooter1.Visible = False
        Else
            Dim visibleHourCount As Single = Me.endHour - Me.startHour
            Dim footerHeight As Single = visibleHourCount * Me.hourHeight
            ' Example with the defaults: 18 - 8 gives 10 visible hours and a 4-inch footer,
            ' timeStart is 1/3 of a day, and timeScale is 2.4.
            Dim timeStart As Single = Me.startHour / 24
            Dim timeScale As Single = 24 / visibleHourCount
            Dim labelHeight As Single = 0.2

            Me.ReportFooter1.Height = footerHeight
            Me.ReportFooter1.Visible = True
            Me.AllDayLine.Width = dayWidth

            Dim bodyFont As New Font("Arial", 7)

            For i As Long = 0 To events.Length - 1
                Dim tEvent As Object = events(i)
                ' Converts a day fraction to inches on the visible window. With the defaults, y =
                ' 0.5 (noon) gives (0.5 - 1/3) * 4 * 2.4 = 1.6, which is four hours at 0.4 each,
                ' and a one-hour height of 1/24 gives 0.4.
                Dim eventTop As Single = ((tEvent("y") - timeStart) * footerHeight) * timeScale
                Dim eventHeight As Single = (tEvent("height") * footerHeight) * timeScale
                Dim slotWidth As Single = (dayWidth - (padding * 2)) / slotCount
                Dim eventLeft As Single = padding + (slotWidth * tEvent("x"))

                ' The title takes at most one row height, and whatever remains goes to the detail
                ' text. An event shorter than a row gets a label only.
                labelHeight = Math.Min(eventHeight, rowHeight)

                Dim eventDetailHeight As Single = eventHeight - labelHeight

                Dim bgShape As New Shape

                With bgShape
                    .Visible = True
                    .Width = slotWidth
                    .Height = eventHeight
                    .Top = eventTop
                    .Left = eventLeft

                    .BackColor = If(includeColors, ColorTranslator.FromHtml(tEvent("color")), System.Drawing.Color.Transparent)
                    .Style = ShapeType.RoundRect
                    .LineWeight = 0.5
                    .LineColor = System.Drawing.Color.DarkGray
                    ' The radius grows as the shape gets shorter: 25 at 0.2 inches tall, 50 at
                    ' 0.1, then capped at 100 so small events stay rounded.
                    .RoundingRadius = Math.Max(0, Math.Min(100, 25 * (0.2 / .Height)))
                End With

                Me.ReportFooter1.Controls.Add(bgShape)

                Dim label As New Label

                With label
                    .Visible = True
                    .Font = bodyFont
                    .Text = tEvent("title")
                    .Width = slotWidth
                    .Height = labelHeight
                    .Top = eventTop
                    .Left = eventLeft
                    .ForeColor = ColorTranslator.FromHtml(tEvent("textColor"))
                End With

                Me.ReportFooter1.Controls.Add(label)

                Dim eventMarker As New Shape

                ' A color2 of "#000000" means no marker. Otherwise a square, inset by
                ' markerPadding, sits in the top-right corner of the title label.
                If includeColors AndAlso tEvent("color2") <> "#000000" Then
                    With eventMarker
                        .Visible = True
                        .Height = label.Height - (Me.markerPadding * 2)
                        .Width = .Height
                        .Top = label.Top + Me.markerPadding
                        .Left = ((eventLeft + slotWidth) - (.Width + Me.markerPadding))
                        .BackColor = ColorTranslator.FromHtml(tEvent("color2"))
                        .Style = ShapeType.Rectangle
                        .LineWeight = 1
                        .LineColor = System.Drawing.Color.DarkGray
                        .LineStyle = LineStyle.Solid
                    End With

                    Me.ReportFooter1.Controls.Add(eventMarker)
                End If

                ' CanGrow and CanShrink are off so the rich text stays inside the event's
                ' background shape.
                If eventDetailHeight > 0 Then
                    Dim bottomText As New RichTextBox
                    With bottomText
                        .Visible = True
                        .Html = "<font style='font-family:Arial; font-size:7pt;'>" + tEvent("detail") + "</font>"
                        .Left = eventLeft
                        .Top = eventTop + labelHeight
                        .Height = eventDetailHeight
                        .Width = slotWidth
                        .ForeColor = ColorTranslator.FromHtml(tEvent("textColor"))
                        .CanGrow = False
                        .CanShrink = False
                    End With
                    Me.ReportFooter1.Controls.Add(bottomText)
                End If

            Next
        End If

    End Sub

    Private Sub Detail1_Format(sender As Object, e As EventArgs) Handles Detail1.Format
        Dim isEmpty As Boolean

        ' Empty rows keep their height but hide the label, the background and the marker.
        isEmpty = If(Fields("empty").Value = True, True, False)

        If isEmpty Then
            Me.EventLabel.Visible = False
            Me.EventBg.Visible = False
            Me.Marker.Visible = False
        Else
            ' width is the number of days the bar spans. For example, dayWidth 1.5 and width 2
            ' give a bar of 3 - 0.06 = 2.94 inches.
            Dim width As Integer = Fields("width").Value
            Dim color2 As String = Fields("color2").Value

            With Me.EventLabel
                .Visible = True
                .Width = dayWidth * width - (padding * 2)
                .Height = rowHeight
                .Left = padding
                .ForeColor = ColorTranslator.FromHtml(Fields("textColor").Value)
            End With

            With Me.EventBg
                .Visible = True
                .Width = dayWidth * width - (padding * 2)
                .Height = rowHeight
                .Left = padding
                .BackColor = ColorTranslator.FromHtml(Fields("color").Value)
            End With

            With Me.Marker
                ' The marker sits at the right end of the whole span, inside the padding, and is
                ' hidden when color2 is "#000000".
                .Visible = If(color2 <> "#000000", True, False)
                .Height = rowHeight - (Me.markerPadding * 2)
                .Width = .Height
                .Top = Me.markerPadding
                .Left = ((dayWidth * width) - (.Width + Me.markerPadding + Me.padding))
                .BackColor = ColorTranslator.FromHtml(color2)
            End With

            ' This runs after the colors are assigned so that it overrides them. The label's text
            ' color still comes from the textColor field.
            If Me.includeColors = False Then
                Me.Marker.Visible = False
                Me.EventBg.BackColor = System.Drawing.Color.Transparent
            End If
        End If

    End Sub
End Class
