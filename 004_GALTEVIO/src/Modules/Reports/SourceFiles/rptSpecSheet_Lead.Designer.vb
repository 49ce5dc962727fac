Namespace Modules.Reports.SourceFiles
Partial Public Class rptSpecSheet_Lead

#Region "ActiveReport Designer generated code"
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Public WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
    Public txtFormName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Protected CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSpecSheet_Lead))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.txtFormName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFormName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.CFSubReport, Me.TextBox1})
        Me.Detail.Height = 0.5625!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'Field1
        '
        Me.Field1.Border.BottomColor = System.Drawing.Color.Black
        Me.Field1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field1.Border.LeftColor = System.Drawing.Color.Black
        Me.Field1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field1.Border.RightColor = System.Drawing.Color.Black
        Me.Field1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field1.Border.TopColor = System.Drawing.Color.Black
        Me.Field1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field1.DataField = "Description"
        Me.Field1.Height = 0.1354167!
        Me.Field1.Left = 0!
        Me.Field1.Name = "Field1"
        Me.Field1.Style = "font-weight: normal; font-style: normal; font-size: 8.25pt; "
        Me.Field1.Text = Nothing
        Me.Field1.Top = 0.203125!
        Me.Field1.Width = 7.3125!
        '
        'CFSubReport
        '
        Me.CFSubReport.Border.BottomColor = System.Drawing.Color.Black
        Me.CFSubReport.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFSubReport.Border.LeftColor = System.Drawing.Color.Black
        Me.CFSubReport.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFSubReport.Border.RightColor = System.Drawing.Color.Black
        Me.CFSubReport.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFSubReport.Border.TopColor = System.Drawing.Color.Black
        Me.CFSubReport.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFSubReport.CloseBorder = False
        Me.CFSubReport.Height = 0.1145833!
        Me.CFSubReport.Left = 0!
        Me.CFSubReport.Name = "CFSubReport"
        Me.CFSubReport.Report = Nothing
        Me.CFSubReport.Top = 0.4166667!
        Me.CFSubReport.Width = 7.4375!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.DataField = "Subject"
        Me.TextBox1.Height = 0.1354167!
        Me.TextBox1.Left = 0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-weight: bold; font-style: italic; font-size: 8.25pt; "
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.015625!
        Me.TextBox1.Width = 7.3125!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Image1, Me.txtFormName})
        Me.PageHeader.Height = 1.3125!
        Me.PageHeader.Name = "PageHeader"
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Border.BottomColor = System.Drawing.Color.Black
        Me.Image1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Border.LeftColor = System.Drawing.Color.Black
        Me.Image1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Border.RightColor = System.Drawing.Color.Black
        Me.Image1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Border.TopColor = System.Drawing.Color.Black
        Me.Image1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Height = 1.0!
        Me.Image1.HyperLink = Nothing
        Me.Image1.Image = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.Top = 0!
        Me.Image1.Width = 7.375!
        '
        'txtFormName
        '
        Me.txtFormName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtFormName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFormName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtFormName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFormName.Border.RightColor = System.Drawing.Color.Black
        Me.txtFormName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFormName.Border.TopColor = System.Drawing.Color.Black
        Me.txtFormName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFormName.Height = 0.2604166!
        Me.txtFormName.Left = 0!
        Me.txtFormName.Name = "txtFormName"
        Me.txtFormName.Style = "color: Black; font-weight: bold; font-style: italic; background-color: White; fon" &
    "t-size: 16pt; vertical-align: middle; "
        Me.txtFormName.Text = "Lead Specification Sheet"
        Me.txtFormName.Top = 1.020833!
        Me.txtFormName.Width = 7.46875!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.2597222!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 2.71875!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.0625!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.RightColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.TopColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 3.4375!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.0625!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Border.BottomColor = System.Drawing.Color.Black
        Me.Label18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.LeftColor = System.Drawing.Color.Black
        Me.Label18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.RightColor = System.Drawing.Color.Black
        Me.Label18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.TopColor = System.Drawing.Color.Black
        Me.Label18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.3125!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.0625!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Border.BottomColor = System.Drawing.Color.Black
        Me.Label19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.LeftColor = System.Drawing.Color.Black
        Me.Label19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.RightColor = System.Drawing.Color.Black
        Me.Label19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.TopColor = System.Drawing.Color.Black
        Me.Label19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.1875!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.0625!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.RightColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.TopColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 5.25!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.0625!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSubject, Me.txtCompanyName})
        Me.GroupHeader2.DataField = "LeadKey"
        Me.GroupHeader2.Height = 0.4784722!
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtSubject
        '
        Me.txtSubject.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject.Height = 0.1875!
        Me.txtSubject.Left = 0!
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Style = "font-weight: bold; font-size: 9.75pt; "
        Me.txtSubject.Text = Nothing
        Me.txtSubject.Top = 0.265625!
        Me.txtSubject.Width = 7.328125!
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.RightColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.TopColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Height = 0.21875!
        Me.txtCompanyName.Left = 0!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-weight: bold; font-size: 12pt; "
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.015625!
        Me.txtCompanyName.Width = 7.328125!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'rptSpecSheet_Lead
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.5!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: b" &
            "old; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weigh" &
            "t: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: b" &
            "old; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFormName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
#End Region

 
End Class
End Namespace
