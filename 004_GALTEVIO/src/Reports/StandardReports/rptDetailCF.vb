' Lays out one custom-field detail row of a section report: the constructor builds the controls
' and then loads their translated captions, and each Detail format pass picks grey full-width
' caption styling when DisplayType is 8, or a narrow caption with a formatted value otherwise.
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptDetailCF

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'txtCaption':{'FR':'Légende','stringKey':34085,'text':'Caption','ES':'Título','DE':'Beschriftung'},'S_34084':{'text':'FieldValue','DE':'Fieldvalue','stringKey':34084,'ES':'FieldValue','FR':'Fieldvalue'},'S_34085':{'stringKey':34085,'text':'Caption'},'txtFieldValue':{'stringKey':34084,'FR':'Fieldvalue','DE':'Fieldvalue','ES':'FieldValue','text':'FieldValue'}}")
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Reset on every row so the rich-text control never shows, whatever a previous row set.
        rtfFieldValue.Visible = False
        txtFieldValue.Visible = True
        If Fields.Item("DisplayType").Value = 8 Then
            Detail.BackColor = System.Drawing.Color.LightGray
            txtCaption.Width = 7
        Else
            Detail.BackColor = System.Drawing.Color.Transparent
            txtCaption.Width = 1.5
            If OverrideNull(Fields.Item("FieldValue").Value).Length > 0 Then
                txtFieldValue.Text = formatCF(Fields.Item("DisplayType").Value, Fields.Item("FieldValue").Value,
                                              Fields.Item("DecimalPlaces").Value)
            Else
                ' Clearing here keeps the previous row's value from carrying over into this row.
                txtFieldValue.Text = ""
            End If
        End If
    End Sub
End Class
End Namespace
