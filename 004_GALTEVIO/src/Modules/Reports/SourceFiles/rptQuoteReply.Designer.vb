Namespace Modules.Reports.SourceFiles
Partial Public Class rptQuoteReply
    Inherits GrapeCity.ActiveReports.SectionReport

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents PONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private Shape1 As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private lblHeadBlank As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label22 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label23 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label24 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label27 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private CFHeaderReport As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private CFDetailReport As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label30 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Field30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Public Sub New()
        MyBase.New
        Me.ReportHeader = Nothing
        Me.PageHeader = Nothing
        Me.PONumberHeader = Nothing
        Me.POHeader = Nothing
        Me.Detail = Nothing
        Me.POFooter = Nothing
        Me.PONumberFooter = Nothing
        Me.PageFooter = Nothing
        Me.ReportFooter = Nothing
        Me.ds = Nothing
        Me.Shape1 = Nothing
        Me.lblHeadBlank = Nothing
        Me.Label7 = Nothing
        Me.Label22 = Nothing
        Me.Label23 = Nothing
        Me.Label24 = Nothing
        Me.txtCompanyName = Nothing
        Me.txtAddress = Nothing
        Me.txtPOAddress = Nothing
        Me.Field16 = Nothing
        Me.Field2 = Nothing
        Me.Field3 = Nothing
        Me.Field4 = Nothing
        Me.Field5 = Nothing
        Me.Label1 = Nothing
        Me.Label2 = Nothing
        Me.Label8 = Nothing
        Me.Label9 = Nothing
        Me.Image1 = Nothing
        Me.lblTopLabel = Nothing
        Me.txtSpecialInstructions = Nothing
        Me.Label26 = Nothing
        Me.Label27 = Nothing
        Me.CFHeaderReport = Nothing
        Me.txtComments = Nothing
        Me.Field17 = Nothing
        Me.Field18 = Nothing
        Me.Field19 = Nothing
        Me.Field27 = Nothing
        Me.CFDetailReport = Nothing
        Me.Field28 = Nothing
        Me.Field29 = Nothing
        Me.Label30 = Nothing
        Me.Field30 = Nothing
        Me.Line1 = Nothing
        Me.InitializeComponent
    End Sub
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptQuoteReply))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFDetailReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.PONumberHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.PONumberFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.POHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Shape1 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.lblHeadBlank = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label24 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPOAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.CFHeaderReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.POFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Label30 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtComments, Me.Field17, Me.Field18, Me.Field19, Me.Field27, Me.CFDetailReport, Me.Field28, Me.Field29})
        Me.Detail.Height = 0.65625!
        Me.Detail.Name = "Detail"
        '
        'txtComments
        '
        Me.txtComments.Border.BottomColor = System.Drawing.Color.Black
        Me.txtComments.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.LeftColor = System.Drawing.Color.Black
        Me.txtComments.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.RightColor = System.Drawing.Color.Black
        Me.txtComments.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.TopColor = System.Drawing.Color.Black
        Me.txtComments.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.CanShrink = True
        Me.txtComments.DataField = "Comments"
        Me.txtComments.Height = 0.15625!
        Me.txtComments.Left = 0.59375!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.3125!
        Me.txtComments.Width = 6.78125!
        '
        'Field17
        '
        Me.Field17.Border.BottomColor = System.Drawing.Color.Black
        Me.Field17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.Border.LeftColor = System.Drawing.Color.Black
        Me.Field17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.Border.RightColor = System.Drawing.Color.Black
        Me.Field17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.Border.TopColor = System.Drawing.Color.Black
        Me.Field17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field17.DataField = "ShortDescription"
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 0.59375!
        Me.Field17.Name = "Field17"
        Me.Field17.OutputFormat = resources.GetString("Field17.OutputFormat")
        Me.Field17.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.Field17.Text = Nothing
        Me.Field17.Top = 0.0625!
        Me.Field17.Width = 3.03125!
        '
        'Field18
        '
        Me.Field18.Border.BottomColor = System.Drawing.Color.Black
        Me.Field18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.Border.LeftColor = System.Drawing.Color.Black
        Me.Field18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.Border.RightColor = System.Drawing.Color.Black
        Me.Field18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.Border.TopColor = System.Drawing.Color.Black
        Me.Field18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field18.DataField = "Quantity"
        Me.Field18.Height = 0.15625!
        Me.Field18.Left = 3.65625!
        Me.Field18.Name = "Field18"
        Me.Field18.OutputFormat = resources.GetString("Field18.OutputFormat")
        Me.Field18.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field18.Text = Nothing
        Me.Field18.Top = 0.0625!
        Me.Field18.Width = 0.625!
        '
        'Field19
        '
        Me.Field19.Border.BottomColor = System.Drawing.Color.Black
        Me.Field19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.Border.LeftColor = System.Drawing.Color.Black
        Me.Field19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.Border.RightColor = System.Drawing.Color.Black
        Me.Field19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.Border.TopColor = System.Drawing.Color.Black
        Me.Field19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.DataField = "UnitDescription"
        Me.Field19.Height = 0.15625!
        Me.Field19.Left = 4.3125!
        Me.Field19.Name = "Field19"
        Me.Field19.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0.0625!
        Me.Field19.Width = 0.71875!
        '
        'Field27
        '
        Me.Field27.Border.BottomColor = System.Drawing.Color.Black
        Me.Field27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field27.Border.LeftColor = System.Drawing.Color.Black
        Me.Field27.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field27.Border.RightColor = System.Drawing.Color.Black
        Me.Field27.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field27.Border.TopColor = System.Drawing.Color.Black
        Me.Field27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field27.DataField = "LineNumber"
        Me.Field27.Height = 0.15625!
        Me.Field27.Left = 0.0!
        Me.Field27.Name = "Field27"
        Me.Field27.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.Field27.Text = Nothing
        Me.Field27.Top = 0.0625!
        Me.Field27.Width = 0.5625!
        '
        'CFDetailReport
        '
        Me.CFDetailReport.Border.BottomColor = System.Drawing.Color.Black
        Me.CFDetailReport.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFDetailReport.Border.LeftColor = System.Drawing.Color.Black
        Me.CFDetailReport.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFDetailReport.Border.RightColor = System.Drawing.Color.Black
        Me.CFDetailReport.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFDetailReport.Border.TopColor = System.Drawing.Color.Black
        Me.CFDetailReport.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFDetailReport.CloseBorder = False
        Me.CFDetailReport.Height = 0.1875!
        Me.CFDetailReport.Left = 0.59375!
        Me.CFDetailReport.Name = "CFDetailReport"
        Me.CFDetailReport.Report = Nothing
        Me.CFDetailReport.Top = 0.46875!
        Me.CFDetailReport.Width = 6.8125!
        '
        'Field28
        '
        Me.Field28.Border.BottomColor = System.Drawing.Color.Black
        Me.Field28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field28.Border.LeftColor = System.Drawing.Color.Black
        Me.Field28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field28.Border.RightColor = System.Drawing.Color.Black
        Me.Field28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field28.Border.TopColor = System.Drawing.Color.Black
        Me.Field28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field28.DataField = "UnitCost"
        Me.Field28.Height = 0.15625!
        Me.Field28.Left = 5.0625!
        Me.Field28.Name = "Field28"
        Me.Field28.OutputFormat = resources.GetString("Field28.OutputFormat")
        Me.Field28.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field28.Text = Nothing
        Me.Field28.Top = 0.0625!
        Me.Field28.Width = 1.03125!
        '
        'Field29
        '
        Me.Field29.Border.BottomColor = System.Drawing.Color.Black
        Me.Field29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.Border.LeftColor = System.Drawing.Color.Black
        Me.Field29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.Border.RightColor = System.Drawing.Color.Black
        Me.Field29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.Border.TopColor = System.Drawing.Color.Black
        Me.Field29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.DataField = "TotalCost"
        Me.Field29.Height = 0.15625!
        Me.Field29.Left = 6.125!
        Me.Field29.Name = "Field29"
        Me.Field29.OutputFormat = resources.GetString("Field29.OutputFormat")
        Me.Field29.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field29.Text = Nothing
        Me.Field29.Top = 0.0625!
        Me.Field29.Width = 1.34375!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'PONumberHeader
        '
        Me.PONumberHeader.DataField = "QuoteKey"
        Me.PONumberHeader.Height = 0!
        Me.PONumberHeader.Name = "PONumberHeader"
        '
        'PONumberFooter
        '
        Me.PONumberFooter.Height = 0!
        Me.PONumberFooter.Name = "PONumberFooter"
        Me.PONumberFooter.PrintAtBottom = True
        '
        'POHeader
        '
        Me.POHeader.CanShrink = True
        Me.POHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Shape1, Me.lblHeadBlank, Me.Label7, Me.Label22, Me.Label23, Me.Label24, Me.txtCompanyName, Me.txtAddress, Me.txtPOAddress, Me.Field16, Me.Field2, Me.Field3, Me.Field4, Me.Field5, Me.Label1, Me.Label2, Me.Label8, Me.Label9, Me.Image1, Me.lblTopLabel, Me.txtSpecialInstructions, Me.Label26, Me.Label27, Me.CFHeaderReport})
        Me.POHeader.DataField = "QuoteReplyKey"
        Me.POHeader.Height = 2.635417!
        Me.POHeader.KeepTogether = True
        Me.POHeader.Name = "POHeader"
        Me.POHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'Shape1
        '
        Me.Shape1.Border.BottomColor = System.Drawing.Color.Black
        Me.Shape1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Shape1.Border.LeftColor = System.Drawing.Color.Black
        Me.Shape1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Shape1.Border.RightColor = System.Drawing.Color.Black
        Me.Shape1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Shape1.Border.TopColor = System.Drawing.Color.Black
        Me.Shape1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Shape1.Height = 0.84375!
        Me.Shape1.Left = 4.875!
        Me.Shape1.Name = "Shape1"
        Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(New Nullable(Of Single)(9.999999!))
        Me.Shape1.Top = 1.375!
        Me.Shape1.Width = 2.5625!
        '
        'lblHeadBlank
        '
        Me.lblHeadBlank.Border.BottomColor = System.Drawing.Color.Black
        Me.lblHeadBlank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.LeftColor = System.Drawing.Color.Black
        Me.lblHeadBlank.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.RightColor = System.Drawing.Color.Black
        Me.lblHeadBlank.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.TopColor = System.Drawing.Color.Black
        Me.lblHeadBlank.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Height = 0.15625!
        Me.lblHeadBlank.HyperLink = Nothing
        Me.lblHeadBlank.Left = 0.625!
        Me.lblHeadBlank.Name = "lblHeadBlank"
        Me.lblHeadBlank.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" & _
    "size: 8pt; "
        Me.lblHeadBlank.Text = " Description"
        Me.lblHeadBlank.Top = 2.4375!
        Me.lblHeadBlank.Width = 3.0625!
        '
        'Label7
        '
        Me.Label7.Border.BottomColor = System.Drawing.Color.Black
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.LeftColor = System.Drawing.Color.Black
        Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.RightColor = System.Drawing.Color.Black
        Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.TopColor = System.Drawing.Color.Black
        Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Height = 0.15625!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 6.125!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" & _
    "size: 8pt; "
        Me.Label7.Text = " Amount"
        Me.Label7.Top = 2.4375!
        Me.Label7.Width = 1.34375!
        '
        'Label22
        '
        Me.Label22.Border.BottomColor = System.Drawing.Color.Black
        Me.Label22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.LeftColor = System.Drawing.Color.Black
        Me.Label22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.RightColor = System.Drawing.Color.Black
        Me.Label22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.TopColor = System.Drawing.Color.Black
        Me.Label22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Height = 0.15625!
        Me.Label22.HyperLink = Nothing
        Me.Label22.Left = 3.65625!
        Me.Label22.Name = "Label22"
        Me.Label22.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" & _
    "size: 8pt; "
        Me.Label22.Text = "Quantity"
        Me.Label22.Top = 2.4375!
        Me.Label22.Width = 0.65625!
        '
        'Label23
        '
        Me.Label23.Border.BottomColor = System.Drawing.Color.Black
        Me.Label23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Border.LeftColor = System.Drawing.Color.Black
        Me.Label23.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Border.RightColor = System.Drawing.Color.Black
        Me.Label23.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Border.TopColor = System.Drawing.Color.Black
        Me.Label23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Height = 0.15625!
        Me.Label23.HyperLink = Nothing
        Me.Label23.Left = 4.3125!
        Me.Label23.Name = "Label23"
        Me.Label23.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" & _
    "size: 8pt; "
        Me.Label23.Text = Nothing
        Me.Label23.Top = 2.4375!
        Me.Label23.Width = 0.75!
        '
        'Label24
        '
        Me.Label24.Border.BottomColor = System.Drawing.Color.Black
        Me.Label24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Border.LeftColor = System.Drawing.Color.Black
        Me.Label24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Border.RightColor = System.Drawing.Color.Black
        Me.Label24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Border.TopColor = System.Drawing.Color.Black
        Me.Label24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Height = 0.15625!
        Me.Label24.HyperLink = Nothing
        Me.Label24.Left = 5.0625!
        Me.Label24.Name = "Label24"
        Me.Label24.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" & _
    "size: 8pt; "
        Me.Label24.Text = "Unit Cost"
        Me.Label24.Top = 2.4375!
        Me.Label24.Width = 1.0625!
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
        Me.txtCompanyName.DataField = "CompanyName"
        Me.txtCompanyName.Height = 0.1875!
        Me.txtCompanyName.Left = 4.9375!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.34375!
        Me.txtCompanyName.Width = 2.5!
        '
        'txtAddress
        '
        Me.txtAddress.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAddress.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAddress.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAddress.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAddress.Border.RightColor = System.Drawing.Color.Black
        Me.txtAddress.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAddress.Border.TopColor = System.Drawing.Color.Black
        Me.txtAddress.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAddress.CanShrink = True
        Me.txtAddress.Height = 0.75!
        Me.txtAddress.Left = 4.9375!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 0.53125!
        Me.txtAddress.Width = 2.5!
        '
        'txtPOAddress
        '
        Me.txtPOAddress.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPOAddress.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOAddress.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPOAddress.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOAddress.Border.RightColor = System.Drawing.Color.Black
        Me.txtPOAddress.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOAddress.Border.TopColor = System.Drawing.Color.Black
        Me.txtPOAddress.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOAddress.CanShrink = True
        Me.txtPOAddress.Height = 0.5625!
        Me.txtPOAddress.Left = 0.0625!
        Me.txtPOAddress.Name = "txtPOAddress"
        Me.txtPOAddress.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtPOAddress.Text = Nothing
        Me.txtPOAddress.Top = 1.65625!
        Me.txtPOAddress.Width = 3.3125!
        '
        'Field16
        '
        Me.Field16.Border.BottomColor = System.Drawing.Color.Black
        Me.Field16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field16.Border.LeftColor = System.Drawing.Color.Black
        Me.Field16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field16.Border.RightColor = System.Drawing.Color.Black
        Me.Field16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field16.Border.TopColor = System.Drawing.Color.Black
        Me.Field16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field16.CanShrink = True
        Me.Field16.DataField = "vCompanyName"
        Me.Field16.Height = 0.1875!
        Me.Field16.Left = 0.0625!
        Me.Field16.Name = "Field16"
        Me.Field16.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field16.Text = Nothing
        Me.Field16.Top = 1.46875!
        Me.Field16.Width = 3.3125!
        '
        'Field2
        '
        Me.Field2.Border.BottomColor = System.Drawing.Color.Black
        Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.Border.LeftColor = System.Drawing.Color.Black
        Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.Border.RightColor = System.Drawing.Color.Black
        Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.Border.TopColor = System.Drawing.Color.Black
        Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.DataField = "ProjectNumber"
        Me.Field2.Height = 0.1875!
        Me.Field2.Left = 6.03125!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.Field2.Text = Nothing
        Me.Field2.Top = 1.4375!
        Me.Field2.Width = 1.34375!
        '
        'Field3
        '
        Me.Field3.Border.BottomColor = System.Drawing.Color.Black
        Me.Field3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.Border.LeftColor = System.Drawing.Color.Black
        Me.Field3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.Border.RightColor = System.Drawing.Color.Black
        Me.Field3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.Border.TopColor = System.Drawing.Color.Black
        Me.Field3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.DataField = "QuoteNumber"
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 6.03125!
        Me.Field3.Name = "Field3"
        Me.Field3.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field3.Text = Nothing
        Me.Field3.Top = 1.625!
        Me.Field3.Width = 1.34375!
        '
        'Field4
        '
        Me.Field4.Border.BottomColor = System.Drawing.Color.Black
        Me.Field4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field4.Border.LeftColor = System.Drawing.Color.Black
        Me.Field4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field4.Border.RightColor = System.Drawing.Color.Black
        Me.Field4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field4.Border.TopColor = System.Drawing.Color.Black
        Me.Field4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field4.DataField = "DueDate"
        Me.Field4.Height = 0.1875!
        Me.Field4.Left = 6.03125!
        Me.Field4.Name = "Field4"
        Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
        Me.Field4.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field4.Text = Nothing
        Me.Field4.Top = 1.8125!
        Me.Field4.Width = 1.34375!
        '
        'Field5
        '
        Me.Field5.Border.BottomColor = System.Drawing.Color.Black
        Me.Field5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.Border.LeftColor = System.Drawing.Color.Black
        Me.Field5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.Border.RightColor = System.Drawing.Color.Black
        Me.Field5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.Border.TopColor = System.Drawing.Color.Black
        Me.Field5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.DataField = "QuoteDate"
        Me.Field5.Height = 0.1875!
        Me.Field5.Left = 6.03125!
        Me.Field5.Name = "Field5"
        Me.Field5.OutputFormat = resources.GetString("Field5.OutputFormat")
        Me.Field5.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field5.Text = Nothing
        Me.Field5.Top = 2.0!
        Me.Field5.Width = 1.34375!
        '
        'Label1
        '
        Me.Label1.Border.BottomColor = System.Drawing.Color.Black
        Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.LeftColor = System.Drawing.Color.Black
        Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.RightColor = System.Drawing.Color.Black
        Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.TopColor = System.Drawing.Color.Black
        Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 4.9375!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.Label1.Text = "Project Number"
        Me.Label1.Top = 1.4375!
        Me.Label1.Width = 1.0625!
        '
        'Label2
        '
        Me.Label2.Border.BottomColor = System.Drawing.Color.Black
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.LeftColor = System.Drawing.Color.Black
        Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.RightColor = System.Drawing.Color.Black
        Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.TopColor = System.Drawing.Color.Black
        Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 4.9375!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.Label2.Text = "Request Number"
        Me.Label2.Top = 1.625!
        Me.Label2.Width = 1.0625!
        '
        'Label8
        '
        Me.Label8.Border.BottomColor = System.Drawing.Color.Black
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.LeftColor = System.Drawing.Color.Black
        Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.RightColor = System.Drawing.Color.Black
        Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.TopColor = System.Drawing.Color.Black
        Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Height = 0.1875!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 4.9375!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label8.Text = "Due Date"
        Me.Label8.Top = 1.8125!
        Me.Label8.Width = 1.0625!
        '
        'Label9
        '
        Me.Label9.Border.BottomColor = System.Drawing.Color.Black
        Me.Label9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.LeftColor = System.Drawing.Color.Black
        Me.Label9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.RightColor = System.Drawing.Color.Black
        Me.Label9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.TopColor = System.Drawing.Color.Black
        Me.Label9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Height = 0.1875!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 4.9375!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label9.Text = "Quote Date"
        Me.Label9.Top = 2.0!
        Me.Label9.Width = 1.0625!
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
        Me.Image1.Height = 0.875!
        Me.Image1.HyperLink = Nothing
        Me.Image1.Image = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0.0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0.0!
        Me.Image1.Width = 4.4375!
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.RightColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.TopColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Height = 0.3125!
        Me.lblTopLabel.Left = 5.65625!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; background-color: rgb(255," & _
    "255,255); font-size: 18pt; "
        Me.lblTopLabel.Text = "Vendor Quote"
        Me.lblTopLabel.Top = 0.0!
        Me.lblTopLabel.Width = 1.78125!
        '
        'txtSpecialInstructions
        '
        Me.txtSpecialInstructions.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSpecialInstructions.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSpecialInstructions.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSpecialInstructions.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSpecialInstructions.Border.RightColor = System.Drawing.Color.Black
        Me.txtSpecialInstructions.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSpecialInstructions.Border.TopColor = System.Drawing.Color.Black
        Me.txtSpecialInstructions.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSpecialInstructions.CanShrink = True
        Me.txtSpecialInstructions.DataField = "Description"
        Me.txtSpecialInstructions.Height = 0.0625!
        Me.txtSpecialInstructions.Left = 0.0625!
        Me.txtSpecialInstructions.Name = "txtSpecialInstructions"
        Me.txtSpecialInstructions.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtSpecialInstructions.Text = Nothing
        Me.txtSpecialInstructions.Top = 2.25!
        Me.txtSpecialInstructions.Width = 7.40625!
        '
        'Label26
        '
        Me.Label26.Border.BottomColor = System.Drawing.Color.Black
        Me.Label26.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label26.Border.LeftColor = System.Drawing.Color.Black
        Me.Label26.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label26.Border.RightColor = System.Drawing.Color.Black
        Me.Label26.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label26.Border.TopColor = System.Drawing.Color.Black
        Me.Label26.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label26.Height = 0.1875!
        Me.Label26.HyperLink = Nothing
        Me.Label26.Left = 0.0625!
        Me.Label26.Name = "Label26"
        Me.Label26.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.Label26.Text = "Vendor:"
        Me.Label26.Top = 1.28125!
        Me.Label26.Width = 1.03125!
        '
        'Label27
        '
        Me.Label27.Border.BottomColor = System.Drawing.Color.Black
        Me.Label27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Border.LeftColor = System.Drawing.Color.Black
        Me.Label27.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Border.RightColor = System.Drawing.Color.Black
        Me.Label27.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Border.TopColor = System.Drawing.Color.Black
        Me.Label27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Height = 0.15625!
        Me.Label27.HyperLink = Nothing
        Me.Label27.Left = 0.0!
        Me.Label27.Name = "Label27"
        Me.Label27.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" & _
    "size: 8pt; "
        Me.Label27.Text = "Line"
        Me.Label27.Top = 2.4375!
        Me.Label27.Width = 0.625!
        '
        'CFHeaderReport
        '
        Me.CFHeaderReport.Border.BottomColor = System.Drawing.Color.Black
        Me.CFHeaderReport.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFHeaderReport.Border.LeftColor = System.Drawing.Color.Black
        Me.CFHeaderReport.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFHeaderReport.Border.RightColor = System.Drawing.Color.Black
        Me.CFHeaderReport.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFHeaderReport.Border.TopColor = System.Drawing.Color.Black
        Me.CFHeaderReport.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CFHeaderReport.CloseBorder = False
        Me.CFHeaderReport.Height = 0.0625!
        Me.CFHeaderReport.Left = 0.0625!
        Me.CFHeaderReport.Name = "CFHeaderReport"
        Me.CFHeaderReport.Report = Nothing
        Me.CFHeaderReport.Top = 2.34375!
        Me.CFHeaderReport.Width = 7.0625!
        '
        'POFooter
        '
        Me.POFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label30, Me.Field30, Me.Line1})
        Me.POFooter.Height = 0.4375!
        Me.POFooter.KeepTogether = True
        Me.POFooter.Name = "POFooter"
        Me.POFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'Label30
        '
        Me.Label30.Border.BottomColor = System.Drawing.Color.Black
        Me.Label30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Border.LeftColor = System.Drawing.Color.Black
        Me.Label30.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Border.RightColor = System.Drawing.Color.Black
        Me.Label30.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Border.TopColor = System.Drawing.Color.Black
        Me.Label30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Height = 0.1875!
        Me.Label30.HyperLink = Nothing
        Me.Label30.Left = 4.8125!
        Me.Label30.Name = "Label30"
        Me.Label30.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.Label30.Text = "Total :"
        Me.Label30.Top = 0.15625!
        Me.Label30.Width = 1.03125!
        '
        'Field30
        '
        Me.Field30.Border.BottomColor = System.Drawing.Color.Black
        Me.Field30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.Border.LeftColor = System.Drawing.Color.Black
        Me.Field30.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.Border.RightColor = System.Drawing.Color.Black
        Me.Field30.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.Border.TopColor = System.Drawing.Color.Black
        Me.Field30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.DataField = "TotalCost"
        Me.Field30.Height = 0.15625!
        Me.Field30.Left = 5.875!
        Me.Field30.Name = "Field30"
        Me.Field30.OutputFormat = resources.GetString("Field30.OutputFormat")
        Me.Field30.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field30.SummaryGroup = "POHeader"
        Me.Field30.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field30.Text = Nothing
        Me.Field30.Top = 0.15625!
        Me.Field30.Width = 1.59375!
        '
        'Line1
        '
        Me.Line1.Border.BottomColor = System.Drawing.Color.Black
        Me.Line1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.LeftColor = System.Drawing.Color.Black
        Me.Line1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.RightColor = System.Drawing.Color.Black
        Me.Line1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.TopColor = System.Drawing.Color.Black
        Me.Line1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 5.875!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.09375!
        Me.Line1.Width = 1.5625!
        Me.Line1.X1 = 5.875!
        Me.Line1.X2 = 7.4375!
        Me.Line1.Y1 = 0.09375!
        Me.Line1.Y2 = 0.09375!
        '
        'rptQuoteReply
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
        Me.PrintWidth = 7.46875!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.PONumberHeader)
        Me.Sections.Add(Me.POHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.POFooter)
        Me.Sections.Add(Me.PONumberFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
                    "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
                    "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
                    "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
