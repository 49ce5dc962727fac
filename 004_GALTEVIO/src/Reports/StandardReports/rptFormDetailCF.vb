' Formats each detail row of a custom-field report, switching between a heading layout and a
' caption/value layout based on the row's DisplayType field. Only the Detail.Format handler
' applies per-row settings; PageStart re-shows the value box.
Namespace Reports.StandardReports
Partial Public Class rptFormDetailCF
    Inherits Framework.ActiveReportBase

    Public printFormat As Boolean = False
    Public specPageBreak As Boolean = True

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        Me.loadLanguage("{'txtCaption':{'FR':'Légende','stringKey':34132,'text':'Caption','ES':'Título','DE':'Beschriftung'}}")
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
        ' Visibility is reset on every row, so the rich-text box stays hidden and the plain text
        ' box always shows the value.
        rtfFieldValue.Visible = False
        txtFieldValue.Visible = True

        ' Heading rows get a gray band and a 7-wide caption with taller padding, and their value
        ' text is left as is.
        If Fields.Item("DisplayType").Value = CustomFormats.eFormatTypes.menuHeading Then
            Detail.BackColor = Color.LightGray
            txtCaption.Width = 7
            txtCaption.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 4, 0, 4)
        Else
            Detail.BackColor = Color.White
            txtCaption.Width = 1.5
            txtCaption.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 2, 0, 2)
            ' The value goes through formatCF only when OverrideNull's result has characters;
            ' otherwise the box is explicitly blanked.
            If m.OverrideNull(Fields.Item("FieldValue").Value).Length > 0 Then
                txtFieldValue.Text = formatCF(Fields.Item("DisplayType").Value, Fields.Item("FieldValue").Value, Fields.Item("DecimalPlaces").Value)
            Else
                txtFieldValue.Text = ""
            End If

        End If

    End Sub

    ''' <summary>
    ''' Restores the value box at each new page.
    ''' </summary>
    Private Sub rptFormDetailCF_PageStart(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PageStart
        txtFieldValue.Visible = True
    End Sub


    Private Sub rptFormDetailCF_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReportStart

    End Sub
End Class
End Namespace
