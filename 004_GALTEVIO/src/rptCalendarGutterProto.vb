Imports System.Drawing
Imports GrapeCity.ActiveReports.SectionReportModel

Public Class rptCalendarGutterProto
    Public includeColors As Boolean = True
    Public dayWidth As Single ' the width of each "day" cell
    Public padding As Single = 0.03 ' padding of ui elements within the table
    Public allDayHeight As Single 'height of the all day section (if apppropriate)
    Public gutterWidth As Single 'width of the gutter (where hours are listed)
    Public detailWidth As Single 'the overall width of the table
    Public headerHeight As Single = 0.2
    Public hourHeight As Single = 0.4

    ''' <summary>
    ''' Size fields must be set before the run starts; the header also reserves the all-day area,
    ''' e.g. 0.2 + 0.3 = 0.5.
    ''' </summary>
    Private Sub rptCalendarDayProto_ReportStart(sender As Object, e As System.EventArgs) Handles MyBase.ReportStart

        Detail1.Height = hourHeight
        ReportHeader1.Height = headerHeight + allDayHeight

    End Sub

    Private Sub Detail1_Format(sender As Object, e As EventArgs) Handles Detail1.Format
        Dim numGridColumns As Integer = 1

        With HourLabel
            .Visible = True
            .Width = gutterWidth
            .height = hourHeight
            .left = padding
        End With


        With HourBg
            .Visible = True
            ' With one column, a dayWidth of 1.5 and padding of 0.03 give 1.5 - 0.06 = 1.44.
            .Width = (dayWidth * numGridColumns) - (padding * 2) ' ms bug - width in excess of 1.43 causes boder artifacts
            .Height = hourHeight
            .Left = padding
        End With

        With HourLine
            ' Stretch the divider across the whole table.
            .X2 = detailWidth
        End With

        If Not includeColors Then
            HourBg.BackColor = System.Drawing.Color.Transparent
        End If

    End Sub
End Class
