' Lays out a printable list of general-ledger accounts, with one detail row per record showing
' account name, type and active status, and the description on a second line underneath. The page
' header holds the company name, title, conditions text and column headings, and the footer holds
' "Page # Of m" and the print date. At ReportStart the account box's design-time position is saved
' into Left and Width. Detail_Format then indents each row by its DisplayLevel and sets the
' account to bold for roll-up rows.
Option Explicit On
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class rptGLAccounts
    Inherits ActiveReportBase

    ''' <summary>
    ''' Design-time left edge of txtAccount, filled in ReportStart and read on every Detail_Format
    ''' call.
    ''' </summary>
    Private Left As Double
    ''' <summary>
    ''' Design-time width of txtAccount, the base from which each row's indent is subtracted.
    ''' </summary>
    Private Width As Double
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    ''' <summary>
    ''' Public and without a DataField, so its text comes only from outside this class;
    ''' txtConditions and txtDatePrinted are the same.
    ''' </summary>
    Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Field38 and Field39 use the same Left and Width as txtType and txtActive, so each heading
    ''' sits over its column.
    ''' </summary>
    Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field39 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtType As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAccount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtActive As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' With SummaryRunning.All, the PageCount summary shows the running page number; txtPageCount
    ''' omits it and so shows the total.
    ''' </summary>
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' InitializeComponent must run before loadLanguage, because the controls named in its table
    ''' exist only after that.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Entries are keyed by control name, each with a stringKey and FR/ES/DE texts; data-bound
        ' and externally set boxes have empty entries.
        loadLanguage("{'txtPageCount':{'FR':'M','stringKey':34138,'text':'m','ES':'M','DE':'M'},'txtPageNumber':{'FR':'#','stringKey':34139,'text':'#','ES':'#','DE':'#'},'txtType':{},'Field38':{'FR':'Type','stringKey':34142,'text':'Type','ES':'Tipo','DE':'Typ'},'txtDatePrinted':{},'Field39':{'FR':'Active','stringKey':34141,'text':'Active','ES':'Activo','DE':'aktiv'},'lblTopLabel':{'FR':'Rapprochement des comptes GL','stringKey':34140,'text':'GL Account Reconciliation','ES':'Conciliación de cuentas GL','DE':'GL-Kontoabstimmung'},'txtAccount':{},'txtActive':{},'txtDescription':{},'Field36':{'FR':'Compte GL','stringKey':34143,'text':'GL Account','ES':'Cuenta GL','DE':'GL-Konto'},'txtConditions':{},'txtCompanyName':{}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLAccounts))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtType = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAccount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtActive = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.txtType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtType, Me.txtAccount, Me.txtActive, Me.txtDescription})
        Me.Detail.Height = 0.40625!
        Me.Detail.Name = "Detail"
        '
        'txtType
        '
        Me.txtType.Border.BottomColor = System.Drawing.Color.Black
        Me.txtType.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtType.Border.LeftColor = System.Drawing.Color.Black
        Me.txtType.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtType.Border.RightColor = System.Drawing.Color.Black
        Me.txtType.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtType.Border.TopColor = System.Drawing.Color.Black
        Me.txtType.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtType.DataField = "AccountTypeName"
        Me.txtType.Height = 0.15625!
        Me.txtType.Left = 4.78125!
        Me.txtType.Name = "txtType"
        Me.txtType.OutputFormat = resources.GetString("txtType.OutputFormat")
        Me.txtType.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.txtType.Text = Nothing
        Me.txtType.Top = 0.01041665!
        Me.txtType.Width = 1.6875!
        '
        'txtAccount
        '
        Me.txtAccount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAccount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAccount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccount.Border.RightColor = System.Drawing.Color.Black
        Me.txtAccount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccount.Border.TopColor = System.Drawing.Color.Black
        Me.txtAccount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccount.DataField = "AccountFullName"
        Me.txtAccount.Height = 0.15625!
        Me.txtAccount.Left = 0.0!
        Me.txtAccount.Name = "txtAccount"
        Me.txtAccount.OutputFormat = resources.GetString("txtAccount.OutputFormat")
        Me.txtAccount.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.txtAccount.Text = Nothing
        Me.txtAccount.Top = 0.01041665!
        Me.txtAccount.Width = 4.770833!
        '
        'txtActive
        '
        Me.txtActive.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActive.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActive.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActive.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActive.Border.RightColor = System.Drawing.Color.Black
        Me.txtActive.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActive.Border.TopColor = System.Drawing.Color.Black
        Me.txtActive.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActive.DataField = "ActiveStatus"
        Me.txtActive.Height = 0.15625!
        Me.txtActive.Left = 6.46875!
        Me.txtActive.Name = "txtActive"
        Me.txtActive.OutputFormat = resources.GetString("txtActive.OutputFormat")
        Me.txtActive.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.txtActive.Text = Nothing
        Me.txtActive.Top = 0.01041665!
        Me.txtActive.Width = 0.9062507!
        '
        'txtDescription
        '
        Me.txtDescription.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.CanShrink = True
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.15625!
        Me.txtDescription.Left = 0.0!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.OutputFormat = resources.GetString("txtDescription.OutputFormat")
        Me.txtDescription.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.txtDescription.Text = Nothing
        Me.txtDescription.Top = 0.1979166!
        Me.txtDescription.Width = 4.78125!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCompanyName, Me.lblTopLabel, Me.txtConditions, Me.Field36, Me.Field38, Me.Field39})
        Me.PageHeader.Height = 0.78125!
        Me.PageHeader.Name = "PageHeader"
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
        Me.txtCompanyName.Height = 0.2!
        Me.txtCompanyName.Left = 0.0!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "ddo-char-set: 1; font-weight: bold; font-size: 12pt; "
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.02083336!
        Me.txtCompanyName.Width = 7.427083!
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
        Me.lblTopLabel.Height = 0.21875!
        Me.lblTopLabel.Left = 0.0!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "font-weight: bold; font-size: 12pt; "
        Me.lblTopLabel.Text = "GL Account Reconciliation"
        Me.lblTopLabel.Top = 0.25!
        Me.lblTopLabel.Width = 2.40625!
        '
        'txtConditions
        '
        Me.txtConditions.Border.BottomColor = System.Drawing.Color.Black
        Me.txtConditions.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.LeftColor = System.Drawing.Color.Black
        Me.txtConditions.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.RightColor = System.Drawing.Color.Black
        Me.txtConditions.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.TopColor = System.Drawing.Color.Black
        Me.txtConditions.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.125!
        Me.txtConditions.Left = 4.229167!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.25!
        Me.txtConditions.Width = 3.1875!
        '
        'Field36
        '
        Me.Field36.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Height = 0.15625!
        Me.Field36.Left = 0.01041635!
        Me.Field36.Name = "Field36"
        Me.Field36.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.Field36.Text = "GL Account"
        Me.Field36.Top = 0.5729166!
        Me.Field36.Width = 4.770833!
        '
        'Field38
        '
        Me.Field38.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Height = 0.15625!
        Me.Field38.Left = 4.78125!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.Field38.Text = "Type"
        Me.Field38.Top = 0.5729166!
        Me.Field38.Width = 1.6875!
        '
        'Field39
        '
        Me.Field39.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Height = 0.15625!
        Me.Field39.Left = 6.46875!
        Me.Field39.Name = "Field39"
        Me.Field39.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size:" & _
            " 7pt; vertical-align: middle; "
        Me.Field39.Text = "Active"
        Me.Field39.Top = 0.5729166!
        Me.Field39.Width = 0.9062507!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.21875!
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
        Me.txtPageNumber.Left = 3.229167!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.03125012!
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
        Me.txtPageCount.Left = 3.947917!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.03125012!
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
        Me.Label18.Left = 2.822917!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.03125012!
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
        Me.Label19.Left = 3.697917!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.03125012!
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
        Me.txtDatePrinted.Left = 5.203125!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.04166674!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'rptGLAccounts
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.479167!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight:" & _
                    " bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-w" & _
                    "eight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight:" & _
                    " bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        CType(Me.txtType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Reads DisplayLevel and Rollup from the current record and needs ReportStart to have filled
    ''' Left and Width first.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Each DisplayLevel step indents 0.25 inch, and the width shrinks by the same amount, so
        ' the right edge stays against the Type column. For example, level 2 gives Left 0.5 and
        ' Width 4.770833 - 0.5 = 4.270833.
        txtAccount.Left = CSng(Left + (0.25 * Fields.Item("DisplayLevel").Value))
        txtAccount.Width = CSng(Width - (0.25 * Fields.Item("DisplayLevel").Value))
        ' The description takes the account's indent so both lines align.
        txtDescription.Left = txtAccount.Left
        txtDescription.Width = txtAccount.Width
        ' Only a Rollup value of 1 gives bold; every other value takes the Else branch.
        If Fields.Item("Rollup").Value = 1 Then
            txtAccount.Font = New System.Drawing.Font(txtAccount.Font, System.Drawing.FontStyle.Bold)
        Else
            ' The Else is needed because the same control formats every row, so bold from a
            ' roll-up row would otherwise carry into later rows.
            txtAccount.Font = New System.Drawing.Font(txtAccount.Font, System.Drawing.FontStyle.Regular)
        End If

    End Sub

    Private Sub rptGLAccounts_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' This captures the design-time position once, before any row is formatted. Detail_Format
        ' always works from these saved values, not from the control's current Left, so indents do
        ' not build up from row to row.
        Left = txtAccount.Left
        Width = txtAccount.Width
    End Sub

End Class
End Namespace
