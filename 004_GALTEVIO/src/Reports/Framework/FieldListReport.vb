Namespace Reports.Framework

    ''' <summary>
    ''' A plain layout that prints one column per field of its data source under a heading row of
    ''' the field names. The layouts that callers name and the code does not hold build on it.
    ''' </summary>
    Public Class FieldListReport
        Inherits ActiveReportBase

        Public WithEvents GroupHeader1 As New SectionReportModel.GroupHeader
        Public WithEvents Detail As New SectionReportModel.Detail
        Public WithEvents GroupFooter1 As New SectionReportModel.GroupFooter

        Public Sub New()
            MyBase.New()
            GroupHeader1.Name = "GroupHeader1"
            Detail.Name = "Detail"
            GroupFooter1.Name = "GroupFooter1"
            Sections.Add(GroupHeader1)
            Sections.Add(Detail)
            Sections.Add(GroupFooter1)
        End Sub

        Private Sub FieldListReport_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
            Dim columnWidth As Single = PrintWidth / Math.Max(1, Fields.Count)
            For i As Integer = 0 To Fields.Count - 1
                Dim heading As New SectionReportModel.Label
                heading.Name = "lbl" & Fields(i).Name
                heading.Text = Fields(i).Name
                heading.Left = i * columnWidth
                heading.Width = columnWidth
                GroupHeader1.Controls.Add(heading)
                Dim box As New SectionReportModel.TextBox
                box.Name = "txt" & Fields(i).Name
                box.DataField = Fields(i).Name
                box.Left = i * columnWidth
                box.Width = columnWidth
                Detail.Controls.Add(box)
            Next
        End Sub

    End Class

End Namespace
