' Builds a task hot sheet from data rows. At report start the public settings below set the
' conditions caption and layout. Each detail row then gets a colored project box, a subject and an
' HTML tooltip, and both group headers show a project, segment or date picked by the grouping
' keys. Set these fields before the report runs, since every handler reads them.
Imports GALTEVIO.Reports.Framework

Public Class rptTrafficHotSheet
    Inherits ActiveReportBase

    Public showSummaryTasks As Long = 0
    Public groupByKey1 As Long = 0
    Public groupByKey2 As Long = 0
    Public showOnKey As Long = 0
    Public calendarName As String = ""
    Private Sub rptTrafficHotSheet_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        showLogo = False
        conditions = calendarName
        ' Keys 0, 1 and 2 append project, segment or date, and any other value appends nothing.
        Select Case groupByKey1
            Case 0 : conditions &= ", by Project"
            Case 1 : conditions &= ", by Segment"
            Case 2 : conditions &= ", by Date"
        End Select
        Select Case groupByKey2
            Case 0 : conditions &= ", by Project"
            Case 1 : conditions &= ", by Segment"
            Case 2 : conditions &= ", by Date"
        End Select
        setLayout(Me, localize("|0|HotSheet|"), 1, "", 1, Nothing, "")
        ReportFooter1.Visible = False
    End Sub

    Private Sub Detail1_Format(sender As Object, e As EventArgs) Handles Detail1.Format
        Dim strHTML As String = ""

        box.Visible = False
        ' A bare six-digit hex value gets a leading "#", so "FF8800" becomes "#FF8800". Anything
        ' else, such as a named color, goes to FromHtml unchanged.
        Dim projectColor As String = OverrideBlank(Fields("ProjectColor").Value)
        If projectColor.Length > 0 Then
            Try
                If projectColor.Substring(0, 1) <> "#" Then
                    If projectColor.Length = 6 Then
                        Dim isHexNumber As Boolean = True
                        Dim i As Integer = 0
                        ' Checks each of the six characters and stops at the first one that is not
                        ' hex.
                        While isHexNumber AndAlso i <= 5
                            isHexNumber = Uri.IsHexDigit(CChar(projectColor.Substring(i, 1)))
                            i = i + 1
                        End While
                        If isHexNumber Then
                            projectColor = "#" & projectColor
                        End If

                    End If
                End If
                box.Visible = True
                box.BackColor = System.Drawing.ColorTranslator.FromHtml(projectColor)
            Catch ex As Exception
                box.Visible = False
            End Try
        Else
            box.Visible = False
        End If

        txtSubject.Text = OverrideBlank(Fields("Project").Value)

        strHTML = "<font style='font-family: Arial; font-size: 6.75pt'>"
        ' The summary task line is added only when showSummaryTasks is positive.
        If showSummaryTasks > 0 Then
            strHTML &= OverrideBlank(Fields("SummaryTaskName").Value) & "<br/>"
        End If
        strHTML &= OverrideBlank(Fields("TaskID").Value) & " - " & OverrideBlank(Fields("TaskName").Value) & "<br/>"
        strHTML &= OverrideBlank(Fields("AssignedNames").Value) & "<br/>"
        strHTML &= "</font>"
        rtToolTip.Html = strHTML
    End Sub

    Private Sub GroupHeader1_Format(sender As Object, e As EventArgs) Handles GroupHeader1.Format
        Select Case groupByKey1
            Case 0 : txtHeader1.Text = OverrideBlank(Fields("Project").Value)
            Case 1 : txtHeader1.Text = OverrideBlank(Fields("DisplaySegmentName").Value)
            Case 2
                Dim tmpDate As DateTime
                If showSummaryTasks > 0 Then
                    ' With summary tasks shown, the date comes from the GroupHeader1 field instead
                    ' of the plan dates.
                    tmpDate = CDate(Fields("GroupHeader1").Value)
                Else
                    ' showOnKey 1 uses PlanComplete, and any other value uses PlanStart.
                    If showOnKey = 1 Then tmpDate = CDate(Fields("PlanComplete").Value) Else tmpDate = CDate(Fields("PlanStart").Value)
                End If
                txtHeader1.Text = FormatDate(tmpDate, DateFormatEnum.EEEEMMMMdyyyy, 1)
        End Select
    End Sub

    Private Sub GroupHeader2_Format(sender As Object, e As EventArgs) Handles GroupHeader2.Format
        Select Case groupByKey2
            Case 0 : txtHeader2.Text = OverrideBlank(Fields("Project").Value)
            Case 1 : txtHeader2.Text = OverrideBlank(Fields("DisplaySegmentName").Value)
            Case 2
                Dim tmpDate As DateTime
                ' Unlike the first header, this ignores showSummaryTasks and always uses a plan
                ' date.
                If showOnKey = 1 Then tmpDate = CDate(Fields("PlanComplete").Value) Else tmpDate = CDate(Fields("PlanStart").Value)
                txtHeader2.Text = FormatDate(tmpDate, DateFormatEnum.EEEEMMMMdyyyy, 1)
        End Select
    End Sub
End Class
