' Decides, for each detail row of a print buy calendar, which of two per-month text boxes to show
' in every report column. Monthly publications show the count box only when it is non-zero and
' hide the dates box. Any other frequency hides the count box and shows the dates box instead.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Partial Public Class rptMediaPrintBuyCalendar
    Inherits ActiveReportBase

    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        ' The field text is lowered before comparing, so "Monthly" or "MONTHLY" also count as
        ' monthly.
        Dim monthlyFrequency As Boolean = (Me.Fields("PublicationFrequency").Value.ToString().ToLower() = "monthly")
        Dim txt As SectionReportModel.TextBox
        Dim controlName As String
        Dim col As Int16

        For Each column As DictionaryEntry In ReportColumns
            col = CShort(column.Key)

            'month counts
            controlName = "txtMonthCount"
            txt = GetMonthControl(col, controlName, Detail)

            If monthlyFrequency Then
                ' A zero count hides the box, so months without entries stay blank.
                If OverrideBlank(txt.Value, 0, "") = 0 Then
                    txt.Visible = False
                Else
                    txt.Visible = True
                End If
            Else
                txt.Visible = False
            End If


            controlName = "txtMonthPubDates"
            txt = GetMonthControl(col, controlName, Detail)

            If monthlyFrequency Then
                txt.Visible = False
            Else
                txt.Visible = True
            End If

        Next
    End Sub

End Class
End Namespace
