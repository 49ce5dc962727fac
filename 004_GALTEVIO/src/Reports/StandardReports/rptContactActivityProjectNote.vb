' Lays out a contact activity report using GrapeCity ActiveReports sections. The header shows bold
' captions beside values bound to ContactCompanyName, ContactName, AssignedToName, ActivityDate
' and ContactActivityNote. The detail prints project rows, and the page footer shows page
' numbering and a print-date box. The constructor builds the controls, then passes loadLanguage a
' string keyed by their names. At ReportStart the captions are restacked below the logo and
' setLogo is called. The value boxes are then aligned to their captions and the header height is
' recomputed from the notes box.
Namespace Reports.StandardReports
''' <summary>
''' The report header holds the single contact activity; the detail section repeats once per linked
''' project row, with ProjectName in bold above ProjectNote.
''' </summary>
Public Class rptContactActivityProjectNote
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase


#Region " Windows Form Designer generated code "
    'NOTE: The following procedure is required by ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    ''' <summary>
    ''' PageHeader and ReportFooter are given zero height, so they take no space on the page.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public imgLogo As GrapeCity.ActiveReports.SectionReportModel.Picture
    Public txtFormName As GrapeCity.ActiveReports.SectionReportModel.Label
    Private CompanyContactName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblClient As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblContact As GrapeCity.ActiveReports.SectionReportModel.Label
    Private ContactName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblEnteredBy As GrapeCity.ActiveReports.SectionReportModel.Label
    Private AssignedToName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private ctlDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblDate As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Comments As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' This box is bound to ProjectNote, and ContactActivityNote2 to ProjectName; both can shrink,
    ''' as can Detail, so empty values close up the row.
    ''' </summary>
    Private ContactActivityNote1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private ContactActivityNote2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Label18 and Label19 hold the captions Page: and Of, so the footer reads Page: n Of m.
    ''' </summary>
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' The running page count across the whole report gives the current page number, while
    ''' txtPageCount, without a running total, gives the total pages.
    ''' </summary>
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Its text is left empty here and no code in this class fills it.
    ''' </summary>
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptContactActivityProjectNote))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.ContactActivityNote1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ContactActivityNote2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.imgLogo = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.txtFormName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.CompanyContactName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblClient = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblContact = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ContactName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblEnteredBy = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.AssignedToName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ctlDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblDate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Comments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.ContactActivityNote1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContactActivityNote2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFormName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompanyContactName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblContact, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContactName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEnteredBy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssignedToName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ctlDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Comments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.ContactActivityNote1, Me.ContactActivityNote2})
        Me.Detail.Height = 0.3847222!
        Me.Detail.Name = "Detail"
        '
        'ContactActivityNote1
        '
        Me.ContactActivityNote1.Border.BottomColor = System.Drawing.Color.Black
        Me.ContactActivityNote1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactActivityNote1.Border.LeftColor = System.Drawing.Color.Black
        Me.ContactActivityNote1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactActivityNote1.Border.RightColor = System.Drawing.Color.Black
        Me.ContactActivityNote1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactActivityNote1.Border.TopColor = System.Drawing.Color.Black
        Me.ContactActivityNote1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactActivityNote1.CanShrink = True
        Me.ContactActivityNote1.DataField = "ProjectNote"
        Me.ContactActivityNote1.Height = 0.1354167!
        Me.ContactActivityNote1.Left = 0!
        Me.ContactActivityNote1.Name = "ContactActivityNote1"
        Me.ContactActivityNote1.OutputFormat = resources.GetString("ContactActivityNote1.OutputFormat")
        Me.ContactActivityNote1.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.ContactActivityNote1.Text = Nothing
        Me.ContactActivityNote1.Top = 0.2083333!
        Me.ContactActivityNote1.Width = 7.5!
        '
        'ContactActivityNote2
        '
        Me.ContactActivityNote2.Border.BottomColor = System.Drawing.Color.Black
        Me.ContactActivityNote2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactActivityNote2.Border.LeftColor = System.Drawing.Color.Black
        Me.ContactActivityNote2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactActivityNote2.Border.RightColor = System.Drawing.Color.Black
        Me.ContactActivityNote2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactActivityNote2.Border.TopColor = System.Drawing.Color.Black
        Me.ContactActivityNote2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactActivityNote2.CanShrink = True
        Me.ContactActivityNote2.DataField = "ProjectName"
        Me.ContactActivityNote2.Height = 0.1875!
        Me.ContactActivityNote2.Left = 0!
        Me.ContactActivityNote2.Name = "ContactActivityNote2"
        Me.ContactActivityNote2.OutputFormat = resources.GetString("ContactActivityNote2.OutputFormat")
        Me.ContactActivityNote2.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.ContactActivityNote2.Text = Nothing
        Me.ContactActivityNote2.Top = 0!
        Me.ContactActivityNote2.Width = 7.5!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.imgLogo, Me.txtFormName, Me.CompanyContactName, Me.lblClient, Me.lblContact, Me.ContactName, Me.lblEnteredBy, Me.AssignedToName, Me.ctlDate, Me.lblDate, Me.Comments})
        Me.ReportHeader.Height = 2.21875!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'imgLogo
        '
        Me.imgLogo.Border.BottomColor = System.Drawing.Color.Black
        Me.imgLogo.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.imgLogo.Border.LeftColor = System.Drawing.Color.Black
        Me.imgLogo.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.imgLogo.Border.RightColor = System.Drawing.Color.Black
        Me.imgLogo.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.imgLogo.Border.TopColor = System.Drawing.Color.Black
        Me.imgLogo.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.imgLogo.Height = 0.9375!
        Me.imgLogo.Image = Nothing
        Me.imgLogo.ImageData = Nothing
        Me.imgLogo.Left = 0!
        Me.imgLogo.LineColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.imgLogo.LineWeight = 0!
        Me.imgLogo.Name = "imgLogo"
        Me.imgLogo.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.Center
        Me.imgLogo.Top = 0!
        Me.imgLogo.Width = 7.5!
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
        Me.txtFormName.Height = 0.25!
        Me.txtFormName.HyperLink = Nothing
        Me.txtFormName.Left = 0!
        Me.txtFormName.Name = "txtFormName"
        Me.txtFormName.Style = "font-weight: bold; font-size: 14.25pt; "
        Me.txtFormName.Text = "Contact Activity Report"
        Me.txtFormName.Top = 0.9375!
        Me.txtFormName.Width = 7.5!
        '
        'CompanyContactName
        '
        Me.CompanyContactName.Border.BottomColor = System.Drawing.Color.Black
        Me.CompanyContactName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CompanyContactName.Border.LeftColor = System.Drawing.Color.Black
        Me.CompanyContactName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CompanyContactName.Border.RightColor = System.Drawing.Color.Black
        Me.CompanyContactName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CompanyContactName.Border.TopColor = System.Drawing.Color.Black
        Me.CompanyContactName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CompanyContactName.DataField = "ContactCompanyName"
        Me.CompanyContactName.Height = 0.1895833!
        Me.CompanyContactName.Left = 1.15625!
        Me.CompanyContactName.Name = "CompanyContactName"
        Me.CompanyContactName.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.CompanyContactName.Text = Nothing
        Me.CompanyContactName.Top = 1.2125!
        Me.CompanyContactName.Width = 6.125!
        '
        'lblClient
        '
        Me.lblClient.Border.BottomColor = System.Drawing.Color.Black
        Me.lblClient.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblClient.Border.LeftColor = System.Drawing.Color.Black
        Me.lblClient.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblClient.Border.RightColor = System.Drawing.Color.Black
        Me.lblClient.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblClient.Border.TopColor = System.Drawing.Color.Black
        Me.lblClient.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblClient.Height = 0.1895833!
        Me.lblClient.HyperLink = Nothing
        Me.lblClient.Left = 0!
        Me.lblClient.Name = "lblClient"
        Me.lblClient.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.lblClient.Text = "Client:"
        Me.lblClient.Top = 1.2125!
        Me.lblClient.Width = 1.125!
        '
        'lblContact
        '
        Me.lblContact.Border.BottomColor = System.Drawing.Color.Black
        Me.lblContact.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblContact.Border.LeftColor = System.Drawing.Color.Black
        Me.lblContact.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblContact.Border.RightColor = System.Drawing.Color.Black
        Me.lblContact.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblContact.Border.TopColor = System.Drawing.Color.Black
        Me.lblContact.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblContact.Height = 0.1895833!
        Me.lblContact.HyperLink = Nothing
        Me.lblContact.Left = 0!
        Me.lblContact.Name = "lblContact"
        Me.lblContact.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.lblContact.Text = "Contact:"
        Me.lblContact.Top = 1.402083!
        Me.lblContact.Width = 1.125!
        '
        'ContactName
        '
        Me.ContactName.Border.BottomColor = System.Drawing.Color.Black
        Me.ContactName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactName.Border.LeftColor = System.Drawing.Color.Black
        Me.ContactName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactName.Border.RightColor = System.Drawing.Color.Black
        Me.ContactName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactName.Border.TopColor = System.Drawing.Color.Black
        Me.ContactName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ContactName.DataField = "ContactName"
        Me.ContactName.Height = 0.1895833!
        Me.ContactName.Left = 1.15625!
        Me.ContactName.Name = "ContactName"
        Me.ContactName.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.ContactName.Text = Nothing
        Me.ContactName.Top = 1.402083!
        Me.ContactName.Width = 6.125!
        '
        'lblEnteredBy
        '
        Me.lblEnteredBy.Border.BottomColor = System.Drawing.Color.Black
        Me.lblEnteredBy.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblEnteredBy.Border.LeftColor = System.Drawing.Color.Black
        Me.lblEnteredBy.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblEnteredBy.Border.RightColor = System.Drawing.Color.Black
        Me.lblEnteredBy.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblEnteredBy.Border.TopColor = System.Drawing.Color.Black
        Me.lblEnteredBy.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblEnteredBy.Height = 0.1895833!
        Me.lblEnteredBy.HyperLink = Nothing
        Me.lblEnteredBy.Left = 0!
        Me.lblEnteredBy.Name = "lblEnteredBy"
        Me.lblEnteredBy.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.lblEnteredBy.Text = "Entered By:"
        Me.lblEnteredBy.Top = 1.591667!
        Me.lblEnteredBy.Width = 1.125!
        '
        'AssignedToName
        '
        Me.AssignedToName.Border.BottomColor = System.Drawing.Color.Black
        Me.AssignedToName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.AssignedToName.Border.LeftColor = System.Drawing.Color.Black
        Me.AssignedToName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.AssignedToName.Border.RightColor = System.Drawing.Color.Black
        Me.AssignedToName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.AssignedToName.Border.TopColor = System.Drawing.Color.Black
        Me.AssignedToName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.AssignedToName.DataField = "AssignedToName"
        Me.AssignedToName.Height = 0.1895833!
        Me.AssignedToName.Left = 1.15625!
        Me.AssignedToName.Name = "AssignedToName"
        Me.AssignedToName.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.AssignedToName.Text = Nothing
        Me.AssignedToName.Top = 1.591667!
        Me.AssignedToName.Width = 6.125!
        '
        'ctlDate
        '
        Me.ctlDate.Border.BottomColor = System.Drawing.Color.Black
        Me.ctlDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ctlDate.Border.LeftColor = System.Drawing.Color.Black
        Me.ctlDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ctlDate.Border.RightColor = System.Drawing.Color.Black
        Me.ctlDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ctlDate.Border.TopColor = System.Drawing.Color.Black
        Me.ctlDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.ctlDate.DataField = "ActivityDate"
        Me.ctlDate.Height = 0.1895833!
        Me.ctlDate.Left = 1.15625!
        Me.ctlDate.Name = "ctlDate"
        Me.ctlDate.OutputFormat = resources.GetString("ctlDate.OutputFormat")
        Me.ctlDate.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.ctlDate.Text = Nothing
        Me.ctlDate.Top = 1.78125!
        Me.ctlDate.Width = 6.125!
        '
        'lblDate
        '
        Me.lblDate.Border.BottomColor = System.Drawing.Color.Black
        Me.lblDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblDate.Border.LeftColor = System.Drawing.Color.Black
        Me.lblDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblDate.Border.RightColor = System.Drawing.Color.Black
        Me.lblDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblDate.Border.TopColor = System.Drawing.Color.Black
        Me.lblDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblDate.Height = 0.1895833!
        Me.lblDate.HyperLink = Nothing
        Me.lblDate.Left = 0!
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.lblDate.Text = "Date:"
        Me.lblDate.Top = 1.78125!
        Me.lblDate.Width = 1.125!
        '
        'Comments
        '
        Me.Comments.Border.BottomColor = System.Drawing.Color.Black
        Me.Comments.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Comments.Border.LeftColor = System.Drawing.Color.Black
        Me.Comments.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Comments.Border.RightColor = System.Drawing.Color.Black
        Me.Comments.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Comments.Border.TopColor = System.Drawing.Color.Black
        Me.Comments.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Comments.CanShrink = True
        Me.Comments.DataField = "ContactActivityNote"
        Me.Comments.Height = 0.1770833!
        Me.Comments.Left = 0.01041669!
        Me.Comments.Name = "Comments"
        Me.Comments.OutputFormat = resources.GetString("Comments.OutputFormat")
        Me.Comments.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.Comments.Text = Nothing
        Me.Comments.Top = 2.010417!
        Me.Comments.Width = 7.46875!
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label18, Me.txtPageNumber, Me.Label19, Me.txtPageCount, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.3333333!
        Me.PageFooter.Name = "PageFooter"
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
        Me.Label18.Height = 0.1875!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.604167!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.0625!
        Me.Label18.Width = 0.375!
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
        Me.txtPageNumber.Height = 0.1875!
        Me.txtPageNumber.Left = 3.010417!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.0625!
        Me.txtPageNumber.Width = 0.40625!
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
        Me.Label19.Height = 0.1875!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.479167!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.0625!
        Me.Label19.Width = 0.1875!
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
        Me.txtPageCount.Height = 0.1875!
        Me.txtPageCount.Left = 3.729167!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.0625!
        Me.txtPageCount.Width = 0.9375!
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
        Me.txtDatePrinted.Height = 0.1875!
        Me.txtDatePrinted.Left = 4.739583!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.0625!
        Me.txtDatePrinted.Width = 2.760417!
        '
        'rptContactActivityProjectNote
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: " &
            "bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        CType(Me.ContactActivityNote1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContactActivityNote2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFormName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompanyContactName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblContact, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContactName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEnteredBy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssignedToName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ctlDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Comments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
#End Region

    ''' <summary>
    ''' InitializeComponent must run before loadLanguage, because it creates the controls whose
    ''' names key the language string.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the ActiveReports Designer.

        InitializeComponent()
        ' Keys in this string match the control names declared above.
        loadLanguage("{'txtPageCount':{'FR':'M','stringKey':34010,'text':'m','ES':'M','DE':'M'},'AssignedToName':{},'txtDatePrinted':{},'ContactName':{},'Comments':{},'ContactActivityNote2':{},'CompanyContactName':{},'txtPageNumber':{'FR':'#','stringKey':34011,'text':'#','ES':'#','DE':'#'},'ContactActivityNote1':{},'ctlDate':{}}")
    End Sub


    Private Sub rptContactActivityProjectNote_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

        ' Rows stack from the logo's bottom: with the designed 0.9375 logo, the title lands at
        ' 1.1875, Client at 1.4375, and each later row 0.1895833 lower.
        txtFormName.Top = imgLogo.Top + imgLogo.Height + 0.25

        lblClient.Top = txtFormName.Top + txtFormName.Height
        lblContact.Top = lblClient.Top + lblClient.Height
        lblEnteredBy.Top = lblContact.Top + lblContact.Height
        lblDate.Top = lblEnteredBy.Top + lblEnteredBy.Height

        ' The rows above use imgLogo.Height as it stands before this call.
        setLogo(imgLogo, "")

        ' Each value box takes its caption's Top, keeping label and value on one row whatever the
        ' logo height.
        CompanyContactName.Top = lblClient.Top
        ContactName.Top = lblContact.Top
        AssignedToName.Top = lblEnteredBy.Top
        ctlDate.Top = lblDate.Top

        ' With the designed sizes, lblDate.Top is 1.4375 + 3 × 0.1895833 = 2.00625, so the notes
        ' start 0.1 below that row's bottom, which is at 2.19583.
        Comments.Top = lblDate.Top + lblDate.Height + 0.1

        ' The header is resized to end 0.01 below the notes. With the designed sizes, Comments.Top
        ' is 2.2958 and the header 2.4829, not the designed 2.21875.
        ReportHeader.Height = Comments.Top + Comments.Height + 0.01

    End Sub
End Class
End Namespace
