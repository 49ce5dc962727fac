Namespace Reports.StandardReports

    Partial Public Class rptAdminInvoice
        Inherits GrapeCity.ActiveReports.SectionReport
        Public InvoiceKey As Long
        Private WithEvents Label11 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents Label12 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents Label13 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents Label14 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents Picture1 As GrapeCity.ActiveReports.SectionReportModel.Picture
        Private WithEvents Picture2 As GrapeCity.ActiveReports.SectionReportModel.Picture
        Private WithEvents Picture3 As GrapeCity.ActiveReports.SectionReportModel.Picture
        Private WithEvents lblPrepay1 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents lblPrepay2 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private u As New GALTEVIO.Framework.Utilities
        Public Sub New()
            MyBase.New()
            Me.ReportHeader = Nothing
            Me.PageHeader = Nothing
            Me.GroupHeader1 = Nothing
            Me.Detail = Nothing
            Me.GroupFooter1 = Nothing
            Me.PageFooter = Nothing
            Me.ReportFooter = Nothing
            Me.Label2 = Nothing
            Me.Label3 = Nothing
            Me.Label4 = Nothing
            Me.Label5 = Nothing
            Me.Label6 = Nothing
            Me.Label7 = Nothing
            Me.Label8 = Nothing
            Me.Label9 = Nothing
            Me.Label10 = Nothing
            Me.lblAddress = Nothing
            Me.lblPaid = Nothing
            Me.lblPaid2 = Nothing
            Me.lblPaidReference = Nothing
            Me.TextBox1 = Nothing
            Me.TextBox2 = Nothing
            Me.txtHeaderComment = Nothing
            Me.TextBox4 = Nothing
            Me.TextBox5 = Nothing
            Me.TextBox6 = Nothing
            Me.txtCompanyName = Nothing
            Me.txtAddress = Nothing
            Me.TextBox11 = Nothing
            Me.txtPaidReference = Nothing
            Me.Line1 = Nothing
            'This call is required by the Windows Form Designer.
            Me.InitializeComponent()
        End Sub
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
        Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblAddress As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblPaid As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblPaid2 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private lblPaidReference As GrapeCity.ActiveReports.SectionReportModel.Label
        Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtHeaderComment As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtPaidReference As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    End Class
End Namespace
