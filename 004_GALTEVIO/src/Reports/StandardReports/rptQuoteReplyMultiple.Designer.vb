Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section
Imports System.ComponentModel
Imports System.Drawing

Namespace Reports.StandardReports
Partial Public Class rptQuoteReplyMultiple
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase
	
	Private WithEvents txtLongDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label

#Region "ActiveReports Designer generated code"


    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents PONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
	Private Shape1 As GrapeCity.ActiveReports.SectionReportModel.Shape = Nothing
	Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private CFHeaderReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Public lblQuote2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuote1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuote2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private CFDetailReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private txtQuote3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuote4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuote5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuote6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtQuoteT1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuoteT2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuoteT3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuoteT4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuoteT5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuoteT6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim ds As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptQuoteReplyMultiple))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuote1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuote2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFDetailReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.txtQuote3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuote4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuote5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuote6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLongDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.PONumberHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.PONumberFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.POHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Shape1 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPOAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.CFHeaderReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.lblQuote2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.POFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtQuoteT1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuoteT2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuoteT3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuoteT4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuoteT5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuoteT6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLineNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLongDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLineNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtComments, Me.txtDescription, Me.txtQuote1, Me.txtQuote2, Me.txtLineNumber, Me.CFDetailReport, Me.txtQuote3, Me.txtQuote4, Me.txtQuote5, Me.txtQuote6, Me.txtLongDescription})
        Me.Detail.Height = 1.089583!
        Me.Detail.Name = "Detail"
        '
        'txtComments
        '
        Me.txtComments.CanShrink = True
        Me.txtComments.DataField = "Comments"
        Me.txtComments.Height = 0.15625!
        Me.txtComments.Left = 0.594!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.479!
        Me.txtComments.Width = 6.90625!
        '
        'txtDescription
        '
        Me.txtDescription.DataField = "ShortDescription"
        Me.txtDescription.Height = 0.15625!
        Me.txtDescription.Left = 0.59375!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.OutputFormat = resources.GetString("txtDescription.OutputFormat")
        Me.txtDescription.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.txtDescription.Text = Nothing
        Me.txtDescription.Top = 0.0625!
        Me.txtDescription.Width = 2.40625!
        '
        'txtQuote1
        '
        Me.txtQuote1.DataField = "TotalCost"
        Me.txtQuote1.Height = 0.15625!
        Me.txtQuote1.Left = 3.0!
        Me.txtQuote1.Name = "txtQuote1"
        Me.txtQuote1.OutputFormat = resources.GetString("txtQuote1.OutputFormat")
        Me.txtQuote1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuote1.Text = Nothing
        Me.txtQuote1.Top = 0.062!
        Me.txtQuote1.Width = 0.75!
        '
        'txtQuote2
        '
        Me.txtQuote2.DataField = "TotalCost2"
        Me.txtQuote2.Height = 0.15625!
        Me.txtQuote2.Left = 3.75!
        Me.txtQuote2.Name = "txtQuote2"
        Me.txtQuote2.OutputFormat = resources.GetString("txtQuote2.OutputFormat")
        Me.txtQuote2.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtQuote2.Text = Nothing
        Me.txtQuote2.Top = 0.062!
        Me.txtQuote2.Width = 0.75!
        '
        'txtLineNumber
        '
        Me.txtLineNumber.DataField = "LineNumber"
        Me.txtLineNumber.Height = 0.15625!
        Me.txtLineNumber.Left = 0.0!
        Me.txtLineNumber.Name = "txtLineNumber"
        Me.txtLineNumber.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtLineNumber.Text = Nothing
        Me.txtLineNumber.Top = 0.0625!
        Me.txtLineNumber.Width = 0.583!
        '
        'CFDetailReport
        '
        Me.CFDetailReport.CloseBorder = False
        Me.CFDetailReport.Height = 0.1875!
        Me.CFDetailReport.Left = 0.594!
        Me.CFDetailReport.Name = "CFDetailReport"
        Me.CFDetailReport.Report = Nothing
        Me.CFDetailReport.Top = 0.6350001!
        Me.CFDetailReport.Width = 6.90625!
        '
        'txtQuote3
        '
        Me.txtQuote3.DataField = "TotalCost3"
        Me.txtQuote3.Height = 0.15625!
        Me.txtQuote3.Left = 4.5!
        Me.txtQuote3.Name = "txtQuote3"
        Me.txtQuote3.OutputFormat = resources.GetString("txtQuote3.OutputFormat")
        Me.txtQuote3.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuote3.Text = Nothing
        Me.txtQuote3.Top = 0.062!
        Me.txtQuote3.Width = 0.7500005!
        '
        'txtQuote4
        '
        Me.txtQuote4.DataField = "TotalCost4"
        Me.txtQuote4.Height = 0.15625!
        Me.txtQuote4.Left = 5.25!
        Me.txtQuote4.Name = "txtQuote4"
        Me.txtQuote4.OutputFormat = resources.GetString("txtQuote4.OutputFormat")
        Me.txtQuote4.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuote4.Text = Nothing
        Me.txtQuote4.Top = 0.062!
        Me.txtQuote4.Width = 0.75!
        '
        'txtQuote5
        '
        Me.txtQuote5.DataField = "TotalCost5"
        Me.txtQuote5.Height = 0.15625!
        Me.txtQuote5.Left = 6.01!
        Me.txtQuote5.Name = "txtQuote5"
        Me.txtQuote5.OutputFormat = resources.GetString("txtQuote5.OutputFormat")
        Me.txtQuote5.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuote5.Text = Nothing
        Me.txtQuote5.Top = 0.062!
        Me.txtQuote5.Width = 0.7400002!
        '
        'txtQuote6
        '
        Me.txtQuote6.DataField = "TotalCost6"
        Me.txtQuote6.Height = 0.15625!
        Me.txtQuote6.Left = 6.75!
        Me.txtQuote6.Name = "txtQuote6"
        Me.txtQuote6.OutputFormat = resources.GetString("txtQuote6.OutputFormat")
        Me.txtQuote6.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuote6.Text = Nothing
        Me.txtQuote6.Top = 0.062!
        Me.txtQuote6.Width = 0.75!
        '
        'txtLongDescription
        '
        Me.txtLongDescription.CanShrink = True
        Me.txtLongDescription.DataField = "LongDescription"
        Me.txtLongDescription.Height = 0.15625!
        Me.txtLongDescription.Left = 0.594!
        Me.txtLongDescription.Name = "txtLongDescription"
        Me.txtLongDescription.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtLongDescription.Text = Nothing
        Me.txtLongDescription.Top = 0.323!
        Me.txtLongDescription.Width = 6.90625!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'PONumberHeader
        '
        Me.PONumberHeader.DataField = "QuoteReplyKey"
        Me.PONumberHeader.Height = 0.0!
        Me.PONumberHeader.Name = "PONumberHeader"
        '
        'PONumberFooter
        '
        Me.PONumberFooter.Height = 0.0!
        Me.PONumberFooter.Name = "PONumberFooter"
        Me.PONumberFooter.PrintAtBottom = True
        '
        'POHeader
        '
        Me.POHeader.CanShrink = True
        Me.POHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Shape1, Me.txtCompanyName, Me.txtAddress, Me.txtPOAddress, Me.Field16, Me.Field2, Me.Field3, Me.Field4, Me.Field5, Me.Label2, Me.Label8, Me.Label9, Me.Image1, Me.lblTopLabel, Me.txtSpecialInstructions, Me.Label26, Me.CFHeaderReport, Me.lblQuote2, Me.lblQuote1, Me.lblQuote3, Me.lblQuote4, Me.lblQuote5, Me.lblQuote6, Me.lblQuote, Me.lblLineNumber, Me.Label1})
        Me.POHeader.DataField = "QuoteReplyKey"
        Me.POHeader.Height = 2.948583!
        Me.POHeader.KeepTogether = True
        Me.POHeader.Name = "POHeader"
        Me.POHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'Shape1
        '
        Me.Shape1.Height = 0.7809999!
        Me.Shape1.Left = 4.906!
        Me.Shape1.Name = "Shape1"
        Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!, Nothing, Nothing, Nothing, Nothing)
        Me.Shape1.Top = 1.281!
        Me.Shape1.Width = 2.594!
        '
        'txtCompanyName
        '
        Me.txtCompanyName.DataField = "CompanyName"
        Me.txtCompanyName.Height = 0.1875!
        Me.txtCompanyName.Left = 4.9375!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.34375!
        Me.txtCompanyName.Width = 2.5!
        '
        'txtAddress
        '
        Me.txtAddress.CanShrink = True
        Me.txtAddress.Height = 0.71675!
        Me.txtAddress.Left = 4.9375!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 0.53125!
        Me.txtAddress.Width = 2.5!
        '
        'txtPOAddress
        '
        Me.txtPOAddress.CanShrink = True
        Me.txtPOAddress.Height = 0.5625!
        Me.txtPOAddress.Left = 0.0625!
        Me.txtPOAddress.Name = "txtPOAddress"
        Me.txtPOAddress.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtPOAddress.Text = Nothing
        Me.txtPOAddress.Top = 1.65625!
        Me.txtPOAddress.Width = 3.6875!
        '
        'Field16
        '
        Me.Field16.CanShrink = True
        Me.Field16.DataField = "vCompanyName"
        Me.Field16.Height = 0.1875!
        Me.Field16.Left = 0.0625!
        Me.Field16.Name = "Field16"
        Me.Field16.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field16.Text = Nothing
        Me.Field16.Top = 1.46875!
        Me.Field16.Width = 3.6875!
        '
        'Field2
        '
        Me.Field2.DataField = "ProjectNameNumber"
        Me.Field2.DistinctField = ""
        Me.Field2.Height = 0.188!
        Me.Field2.Left = 0.511!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "font-size: 9pt; ddo-char-set: 1"
        Me.Field2.SummaryGroup = ""
        Me.Field2.Text = Nothing
        Me.Field2.Top = 2.458!
        Me.Field2.Width = 6.925!
        '
        'Field3
        '
        Me.Field3.DataField = "QuoteNumber"
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 5.979001!
        Me.Field3.Name = "Field3"
        Me.Field3.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field3.Text = Nothing
        Me.Field3.Top = 1.32!
        Me.Field3.Width = 1.458!
        '
        'Field4
        '
        Me.Field4.DataField = "DueDate"
        Me.Field4.Height = 0.1875!
        Me.Field4.Left = 6.01!
        Me.Field4.Name = "Field4"
        Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
        Me.Field4.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field4.Text = Nothing
        Me.Field4.Top = 1.508!
        Me.Field4.Width = 1.427!
        '
        'Field5
        '
        Me.Field5.DataField = "QuoteDate"
        Me.Field5.Height = 0.1875!
        Me.Field5.Left = 6.0!
        Me.Field5.Name = "Field5"
        Me.Field5.OutputFormat = resources.GetString("Field5.OutputFormat")
        Me.Field5.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field5.Text = Nothing
        Me.Field5.Top = 1.695!
        Me.Field5.Width = 1.437!
        '
        'Label2
        '
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 4.937!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Label2.Text = "Request Number"
        Me.Label2.Top = 1.32!
        Me.Label2.Width = 1.032!
        '
        'Label8
        '
        Me.Label8.Height = 0.1875!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 4.937!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Label8.Text = "Due Date"
        Me.Label8.Top = 1.508!
        Me.Label8.Width = 1.032!
        '
        'Label9
        '
        Me.Label9.Height = 0.1875!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 4.937!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Label9.Text = "Quote Date"
        Me.Label9.Top = 1.695!
        Me.Label9.Width = 1.032!
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Height = 0.875!
        Me.Image1.HyperLink = Nothing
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
        Me.lblTopLabel.Height = 0.3125!
        Me.lblTopLabel.Left = 5.65625!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "background-color: rgb(255,255,255); font-size: 18pt; font-weight: bold; text-alig" &
    "n: right; ddo-char-set: 1"
        Me.lblTopLabel.Text = "Vendor Quote"
        Me.lblTopLabel.Top = 0.0!
        Me.lblTopLabel.Width = 1.78125!
        '
        'txtSpecialInstructions
        '
        Me.txtSpecialInstructions.CanShrink = True
        Me.txtSpecialInstructions.DataField = "Description"
        Me.txtSpecialInstructions.Height = 0.0625!
        Me.txtSpecialInstructions.Left = 0.0625!
        Me.txtSpecialInstructions.Name = "txtSpecialInstructions"
        Me.txtSpecialInstructions.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtSpecialInstructions.Text = Nothing
        Me.txtSpecialInstructions.Top = 2.25!
        Me.txtSpecialInstructions.Width = 7.40625!
        '
        'Label26
        '
        Me.Label26.Height = 0.1875!
        Me.Label26.HyperLink = Nothing
        Me.Label26.Left = 0.0625!
        Me.Label26.Name = "Label26"
        Me.Label26.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.Label26.Text = "Vendor:"
        Me.Label26.Top = 1.28125!
        Me.Label26.Width = 0.5315!
        '
        'CFHeaderReport
        '
        Me.CFHeaderReport.CloseBorder = False
        Me.CFHeaderReport.Height = 0.0625!
        Me.CFHeaderReport.Left = 0.0625!
        Me.CFHeaderReport.Name = "CFHeaderReport"
        Me.CFHeaderReport.Report = Nothing
        Me.CFHeaderReport.Top = 2.34375!
        Me.CFHeaderReport.Width = 7.0625!
        '
        'lblQuote2
        '
        Me.lblQuote2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote2.Height = 0.188!
        Me.lblQuote2.Left = 3.75!
        Me.lblQuote2.Name = "lblQuote2"
        Me.lblQuote2.OutputFormat = resources.GetString("lblQuote2.OutputFormat")
        Me.lblQuote2.Style = "text-align: center"
        Me.lblQuote2.Text = "Quote2"
        Me.lblQuote2.Top = 2.759083!
        Me.lblQuote2.Width = 0.75!
        '
        'lblQuote1
        '
        Me.lblQuote1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote1.Height = 0.188!
        Me.lblQuote1.Left = 3.0!
        Me.lblQuote1.Name = "lblQuote1"
        Me.lblQuote1.OutputFormat = resources.GetString("lblQuote1.OutputFormat")
        Me.lblQuote1.Style = "text-align: center"
        Me.lblQuote1.Text = "Quote"
        Me.lblQuote1.Top = 2.760083!
        Me.lblQuote1.Width = 0.75!
        '
        'lblQuote3
        '
        Me.lblQuote3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote3.Height = 0.188!
        Me.lblQuote3.Left = 4.5!
        Me.lblQuote3.Name = "lblQuote3"
        Me.lblQuote3.OutputFormat = resources.GetString("lblQuote3.OutputFormat")
        Me.lblQuote3.Style = "text-align: center"
        Me.lblQuote3.Text = "Quote3"
        Me.lblQuote3.Top = 2.759083!
        Me.lblQuote3.Width = 0.75!
        '
        'lblQuote4
        '
        Me.lblQuote4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote4.Height = 0.188!
        Me.lblQuote4.Left = 5.25!
        Me.lblQuote4.Name = "lblQuote4"
        Me.lblQuote4.OutputFormat = resources.GetString("lblQuote4.OutputFormat")
        Me.lblQuote4.Style = "text-align: center"
        Me.lblQuote4.Text = "Quote4"
        Me.lblQuote4.Top = 2.759083!
        Me.lblQuote4.Width = 0.75!
        '
        'lblQuote5
        '
        Me.lblQuote5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote5.Height = 0.188!
        Me.lblQuote5.Left = 6.0!
        Me.lblQuote5.Name = "lblQuote5"
        Me.lblQuote5.OutputFormat = resources.GetString("lblQuote5.OutputFormat")
        Me.lblQuote5.Style = "text-align: center"
        Me.lblQuote5.Text = "Quote5"
        Me.lblQuote5.Top = 2.759083!
        Me.lblQuote5.Width = 0.75!
        '
        'lblQuote6
        '
        Me.lblQuote6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote6.Height = 0.188!
        Me.lblQuote6.Left = 6.75!
        Me.lblQuote6.Name = "lblQuote6"
        Me.lblQuote6.OutputFormat = resources.GetString("lblQuote6.OutputFormat")
        Me.lblQuote6.Style = "text-align: center"
        Me.lblQuote6.Text = "Quote6"
        Me.lblQuote6.Top = 2.759083!
        Me.lblQuote6.Width = 0.75!
        '
        'lblQuote
        '
        Me.lblQuote.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuote.Height = 0.188!
        Me.lblQuote.Left = 0.5937501!
        Me.lblQuote.Name = "lblQuote"
        Me.lblQuote.OutputFormat = resources.GetString("lblQuote.OutputFormat")
        Me.lblQuote.Style = "text-align: center"
        Me.lblQuote.Text = "Description"
        Me.lblQuote.Top = 2.76!
        Me.lblQuote.Width = 2.40625!
        '
        'lblLineNumber
        '
        Me.lblLineNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblLineNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblLineNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblLineNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblLineNumber.Height = 0.188!
        Me.lblLineNumber.Left = 0.0!
        Me.lblLineNumber.Name = "lblLineNumber"
        Me.lblLineNumber.OutputFormat = resources.GetString("lblLineNumber.OutputFormat")
        Me.lblLineNumber.Style = "text-align: center"
        Me.lblLineNumber.Text = "Line"
        Me.lblLineNumber.Top = 2.76!
        Me.lblLineNumber.Width = 0.594!
        '
        'Label1
        '
        Me.Label1.DataField = ""
        Me.Label1.Height = 0.188!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.0!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
        Me.Label1.Text = "Project:"
        Me.Label1.Top = 2.458!
        Me.Label1.Width = 0.511!
        '
        'POFooter
        '
        Me.POFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTotal, Me.txtQuoteT1, Me.txtQuoteT2, Me.txtQuoteT3, Me.txtQuoteT4, Me.txtQuoteT5, Me.txtQuoteT6})
        Me.POFooter.Height = 0.4375!
        Me.POFooter.KeepTogether = True
        Me.POFooter.Name = "POFooter"
        Me.POFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'lblTotal
        '
        Me.lblTotal.Height = 0.1875!
        Me.lblTotal.HyperLink = Nothing
        Me.lblTotal.Left = 1.364583!
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblTotal.Text = "Total :"
        Me.lblTotal.Top = 0.1041667!
        Me.lblTotal.Width = 1.03125!
        '
        'txtQuoteT1
        '
        Me.txtQuoteT1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT1.DataField = "TotalCost"
        Me.txtQuoteT1.Height = 0.188!
        Me.txtQuoteT1.Left = 3.0!
        Me.txtQuoteT1.Name = "txtQuoteT1"
        Me.txtQuoteT1.OutputFormat = resources.GetString("txtQuoteT1.OutputFormat")
        Me.txtQuoteT1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuoteT1.SummaryGroup = "POHeader"
        Me.txtQuoteT1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT1.Text = Nothing
        Me.txtQuoteT1.Top = 0.104!
        Me.txtQuoteT1.Width = 0.7500001!
        '
        'txtQuoteT2
        '
        Me.txtQuoteT2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT2.DataField = "TotalCost2"
        Me.txtQuoteT2.Height = 0.188!
        Me.txtQuoteT2.Left = 3.75!
        Me.txtQuoteT2.Name = "txtQuoteT2"
        Me.txtQuoteT2.OutputFormat = resources.GetString("txtQuoteT2.OutputFormat")
        Me.txtQuoteT2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuoteT2.SummaryGroup = "POHeader"
        Me.txtQuoteT2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT2.Text = Nothing
        Me.txtQuoteT2.Top = 0.104!
        Me.txtQuoteT2.Width = 0.75!
        '
        'txtQuoteT3
        '
        Me.txtQuoteT3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT3.DataField = "TotalCost3"
        Me.txtQuoteT3.Height = 0.188!
        Me.txtQuoteT3.Left = 4.5!
        Me.txtQuoteT3.Name = "txtQuoteT3"
        Me.txtQuoteT3.OutputFormat = resources.GetString("txtQuoteT3.OutputFormat")
        Me.txtQuoteT3.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuoteT3.SummaryGroup = "POHeader"
        Me.txtQuoteT3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT3.Text = Nothing
        Me.txtQuoteT3.Top = 0.104!
        Me.txtQuoteT3.Width = 0.7500004!
        '
        'txtQuoteT4
        '
        Me.txtQuoteT4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT4.DataField = "TotalCost4"
        Me.txtQuoteT4.Height = 0.188!
        Me.txtQuoteT4.Left = 5.25!
        Me.txtQuoteT4.Name = "txtQuoteT4"
        Me.txtQuoteT4.OutputFormat = resources.GetString("txtQuoteT4.OutputFormat")
        Me.txtQuoteT4.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuoteT4.SummaryGroup = "POHeader"
        Me.txtQuoteT4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT4.Text = Nothing
        Me.txtQuoteT4.Top = 0.104!
        Me.txtQuoteT4.Width = 0.7500002!
        '
        'txtQuoteT5
        '
        Me.txtQuoteT5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT5.DataField = "TotalCost5"
        Me.txtQuoteT5.Height = 0.188!
        Me.txtQuoteT5.Left = 6.0!
        Me.txtQuoteT5.Name = "txtQuoteT5"
        Me.txtQuoteT5.OutputFormat = resources.GetString("txtQuoteT5.OutputFormat")
        Me.txtQuoteT5.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuoteT5.SummaryGroup = "POHeader"
        Me.txtQuoteT5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT5.Text = Nothing
        Me.txtQuoteT5.Top = 0.104!
        Me.txtQuoteT5.Width = 0.7500002!
        '
        'txtQuoteT6
        '
        Me.txtQuoteT6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT6.DataField = "TotalCost6"
        Me.txtQuoteT6.Height = 0.188!
        Me.txtQuoteT6.Left = 6.75!
        Me.txtQuoteT6.Name = "txtQuoteT6"
        Me.txtQuoteT6.OutputFormat = resources.GetString("txtQuoteT6.OutputFormat")
        Me.txtQuoteT6.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtQuoteT6.SummaryGroup = "POHeader"
        Me.txtQuoteT6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT6.Text = Nothing
        Me.txtQuoteT6.Top = 0.104!
        Me.txtQuoteT6.Width = 0.7500002!
        '
        'rptQuoteReplyMultiple
        '
        Me.MasterReport = False
        ds.ConnectionString = ""
        ds.SQL = ""
        Me.DataSource = ds
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.65!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold" &
            "; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight:" &
            " bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold" &
            "; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLineNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLongDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLineNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

End Class
End Namespace
