' Prints meetings and to-do items between startDate and endDate, which the caller sets together
' with includeLegend and calendarColors before the report runs. ReportStart fills the header
' conditions and title and, when includeLegend is set, copies calendarColors into a two-column
' table that feeds a legend subreport in the footer. Each detail row draws a colour swatch and
' builds its subject line. Rows are grouped under an all-day or a timed heading.
Imports System.Drawing

Public Class rptCalendarToDo
    Inherits Reports.Framework.ActiveReportBase

    Public includeLegend As Boolean = False
    ''' <summary>
    ''' Each element must be indexable by "color" and "label"; it is read only when includeLegend is
    ''' True.
    ''' </summary>
    Public calendarColors As Array
    Public startDate As Date
    Public endDate As Date

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub rptCalendarToDo_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

        showLogo = False
        conditions = "From " & startDate.ToString("d", m.ci(culture)) & " - " & endDate.ToString("d", m.ci(culture))

        setLayout(Nothing, localize("|0|Meetings & To Do Items|"), 1, "", 1, Nothing, "")
        If includeLegend Then
            ReportFooter1.Visible = True
            Dim objDT As New DataTable
            Dim objDR As DataRow
            objDT.Columns.Add(New DataColumn("color"))
            objDT.Columns.Add(New DataColumn("label"))

            ' An empty array runs the loop zero times (0 To -1), leaving the legend table empty.
            For i As Integer = 0 To calendarColors.Length - 1
                objDR = objDT.NewRow
                objDR.Item("color") = calendarColors(i)("color")
                objDR.Item("label") = calendarColors(i)("label")
                objDT.Rows.Add(objDR)
            Next

            Dim rptL As New GALTEVIO.rptCalendarLegend
            rptL.DataSource = objDT
            rptL.title = "Calendar Colors"
            srCalendars.Report = rptL
        Else
            ReportFooter1.Visible = False
        End If

    End Sub

    Private Sub Detail1_Format(sender As Object, e As EventArgs) Handles Detail1.Format
        ' A blank colour hides the swatch; otherwise FromHtml parses a value such as "#FF0000".
        Dim col As String = m.OverrideBlank(Fields("color").Value)
        If col.Length > 0 Then
            box.Visible = True
            box.BackColor = System.Drawing.ColorTranslator.FromHtml(col)
        Else
            box.Visible = False
        End If

        Dim strSubject As String

        ' All-day rows show the start and end dates in the culture's short format. Timed rows use
        ' the preformatted start and end strings.
        If m.OverrideBlank(Fields("allDay").Value, False, "") Then
            Dim sdate As Date = Fields("start").Value
            Dim edate As Date = Fields("end").Value
            strSubject = sdate.ToString("d", m.ci(culture)) & " - " & edate.ToString("d", m.ci(culture)) & " " & m.OverrideBlank(Fields("name").Value)
        Else
            strSubject = m.OverrideBlank(Fields("formattedStart").Value) & " - " & m.OverrideBlank(Fields("formattedEnd").Value) & " " & m.OverrideBlank(Fields("name").Value)
        End If
        txtSubject.Text = strSubject

        rtToolTip.Html = "<font style='font-family: Arial; font-size: 6.75pt'>" & m.OverrideBlank(Fields("tooltip").Value) & "</font>"

    End Sub

    Private Sub GroupHeader2_Format(sender As Object, e As EventArgs) Handles GroupHeader2.Format
        ' This is the same allDay test as in Detail1_Format, so each heading matches how its rows
        ' are formatted.
        If m.OverrideBlank(Fields("allDay").Value, False, "") Then
            txtType.Text = localize("|0|All Day Meetings|")
        Else
            txtType.Text = localize("|0|Meetings|")
        End If
    End Sub
End Class
