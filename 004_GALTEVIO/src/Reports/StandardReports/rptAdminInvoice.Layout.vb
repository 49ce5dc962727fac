Namespace Reports.StandardReports

    Partial Public Class rptAdminInvoice

        ''' <summary>
        ''' Builds the sections and controls the constructor and the event handlers use: the
        ''' heading, address and payment notes at the top, the line texts in the detail band, the
        ''' totals and prepayment notes in the group footer.
        ''' </summary>
        Private Sub InitializeComponent()
            ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader With {.Name = "ReportHeader"}
            PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader With {.Name = "PageHeader"}
            GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader With {.Name = "GroupHeader1"}
            Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail With {.Name = "Detail"}
            GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter With {.Name = "GroupFooter1"}
            PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter With {.Name = "PageFooter"}
            ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter With {.Name = "ReportFooter"}
            Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label : Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label : Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label : Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label : Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label : Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label : Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Label14 = New GrapeCity.ActiveReports.SectionReportModel.Label
            lblAddress = New GrapeCity.ActiveReports.SectionReportModel.Label : lblPaid = New GrapeCity.ActiveReports.SectionReportModel.Label
            lblPaid2 = New GrapeCity.ActiveReports.SectionReportModel.Label : lblPaidReference = New GrapeCity.ActiveReports.SectionReportModel.Label
            lblPrepay1 = New GrapeCity.ActiveReports.SectionReportModel.Label : lblPrepay2 = New GrapeCity.ActiveReports.SectionReportModel.Label
            txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox With {.DataField = "CompanyName"}
            txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            txtHeaderComment = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            txtPaidReference = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox : TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox : TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox : TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox : TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Picture1 = New GrapeCity.ActiveReports.SectionReportModel.Picture : Picture2 = New GrapeCity.ActiveReports.SectionReportModel.Picture
            Picture3 = New GrapeCity.ActiveReports.SectionReportModel.Picture
            Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line
            ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Picture1, Label2, Label3, txtCompanyName, lblAddress, txtAddress, txtHeaderComment, lblPaid, lblPaid2, lblPaidReference, txtPaidReference})
            PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Label4, Label5, Label6, Label7})
            Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {TextBox1, TextBox2, TextBox4, TextBox5, TextBox6})
            GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Line1, Label8, Label9, Label10, Label11, Label12, Label13, Label14, TextBox10, TextBox11, TextBox12, lblPrepay1, lblPrepay2})
            PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Picture2, Picture3})
            Sections.Add(ReportHeader)
            Sections.Add(PageHeader)
            Sections.Add(GroupHeader1)
            Sections.Add(Detail)
            Sections.Add(GroupFooter1)
            Sections.Add(PageFooter)
            Sections.Add(ReportFooter)
        End Sub

    End Class

End Namespace
