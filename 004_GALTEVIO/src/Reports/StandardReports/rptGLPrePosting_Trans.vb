' Lays out an ActiveReports section report that lists transactions under the title Preposting
' Transaction List. Rows are grouped by Entity and then by EntityKey. Each EntityKey group opens
' with a shaded header of date, entity, reference, company name and voucher number, lists one
' detail line per row, and closes with Debit and Credit subtotals. The constructor builds every
' control in InitializeComponent before loading translations keyed by control name. ReportStart
' then sets the title and applies AutoNbrVisible, and Detail_Format builds the account text for
' each row.
Option Strict Off
Option Explicit On
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class rptGLPrePosting_Trans
    Inherits ActiveReportBase

    ''' <summary>
    ''' Read only at ReportStart, so it must be set before the report runs. Left False, both the
    ''' voucher-number heading and the voucher value are hidden.
    ''' </summary>
    Public AutoNbrVisible As Boolean
    ''' <summary>
    ''' Zero height, so it prints nothing, like PageFooter.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    ''' <summary>
    ''' Holds two rows of headings. The row at top 0.0625 (Date, Type, Reference, Company, Unique
    ''' Auto Number) sits over the GroupHeader1 fields, and the row at 0.25 sits over the Detail
    ''' columns at matching Left offsets.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Groups on Entity. It has zero height, so it prints nothing.
    ''' </summary>
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Groups on EntityKey, giving one shaded header per entry, kept on the page with its first
    ''' line. It is also the scope of the Debit and Credit subtotals. Rows must arrive ordered by
    ''' Entity, then EntityKey, or one entry splits into several groups.
    ''' </summary>
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Prints one 7pt line per data row, 0.16 inch high.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    ''' <summary>
    ''' Prints the Debit and Credit subtotals after each entry's lines, ruled with a solid top
    ''' border and a double bottom border.
    ''' </summary>
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' Zero height, closing the Entity group without printing anything.
    ''' </summary>
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    ''' <summary>
    ''' Holds the Type heading over Field39, which prints Entity.
    ''' </summary>
    Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Holds the Reference heading over Field40.
    ''' </summary>
    Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Holds the Memo heading over txtPlanStart.
    ''' </summary>
    Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Holds the Company heading over txtComments.
    ''' </summary>
    Private Field31 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field35 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Holds the Date heading over Field17.
    ''' </summary>
    Private Field37 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Holds the Account heading over txtAccountName.
    ''' </summary>
    Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Holds the Class heading over TextBox3.
    ''' </summary>
    Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Prints TransactionDate in the group header, using a format string read from the resources.
    ''' </summary>
    Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to Entity, the same field GroupHeader2 groups on.
    ''' </summary>
    Private Field39 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field40 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to CompanyName, whatever the name suggests.
    ''' </summary>
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to Debit, whatever the name suggests.
    ''' </summary>
    Private txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to Memo, whatever the name suggests.
    ''' </summary>
    Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Has no DataField, so it stays empty unless Detail_Format sets its Text for the row.
    ''' </summary>
    Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to Credit, whatever the name suggests.
    ''' </summary>
    Private txtBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to ClassID.
    ''' </summary>
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Subtotal of Debit over the current GroupHeader1 group.
    ''' </summary>
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' TextBox5, TextBox6, TextBox9, TextBox11 and TextBox12 are headings, and each sits over a
    ''' Detail value: TextBox7 (ClientID), TextBox8 (ProjectNumber), TextBox10 (OfficeID), TextBox14
    ''' (DepartmentName) and TextBox13 (GLCompanyID).
    ''' </summary>
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' This heading and nbrUniqueAutoNbr share Left 5.17 and Width 1.58, so hiding both leaves that
    ''' column blank in the header row and in every group header.
    ''' </summary>
    Private WithEvents txtUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to VoucherID and printed once per entry in GroupHeader1.
    ''' </summary>
    Private WithEvents nbrUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Subtotal of Credit over the current GroupHeader1 group.
    ''' </summary>
    Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The keys are control names, so this runs after InitializeComponent has created those
        ' controls. Entries given as {} carry no translations. The S_35933 entry has the same
        ' string key, 35933, as the title passed to localize in ReportStart.
        loadLanguage("{'Field37':{'FR':'Crédit','stringKey':34182,'text':'Credit','ES':'Crédito','DE':'Kredit'},'Field36':{'FR':'Date','stringKey':34183,'text':'Date','ES':'Fecha','DE':'Datum'},'Field31':{'FR':'Société','stringKey':34184,'text':'Company','ES':'Empresa','DE':'Unternehmen'},'Field40':{},'txtAccountName':{},'TextBox8':{},'S_35933':{'text':'Preposting Transaction List','DE':'Buchungsliste für die Vorbuchung','stringKey':35933,'ES':'Lista de transacciones de preposting','FR':'Liste des transactions pré-postpostantes'},'TextBox1':{},'nbrUniqueAutoNbr':{},'TextBox3':{},'txtPlanStart':{},'txtUniqueAutoNbr':{'FR':'Numéro auto unique','stringKey':34185,'text':'Unique Auto Number','ES':'Número automático único','DE':'Eindeutige Autonummer'},'TextBox6':{'FR':'Numéro de projet','stringKey':34186,'text':'Project Number','ES':'Número de proyecto','DE':'Projektnummer'},'TextBox7':{},'TextBox14':{},'TextBox10':{},'TextBox11':{'FR':'Département','stringKey':34187,'text':'Dept','ES':'Departamento','DE':'Abteilung'},'TextBox12':{'FR':'Société GL','stringKey':34188,'text':'GL Company','ES':'GL Company','DE':'GL Company'},'TextBox13':{},'lblTask':{'FR':'Type','stringKey':34189,'text':'Type','ES':'Tipo','DE':'Typ'},'TextBox4':{'FR':'Classe','stringKey':34190,'text':'Class','ES':'Clase','DE':'Klasse'},'txtAmount':{},'TextBox5':{'FR':'Client ID','stringKey':34191,'text':'Client ID','ES':'ID de cliente','DE':'Client-ID'},'txtBalance':{},'Field29':{'FR':'Mémo','stringKey':34192,'text':'Memo','ES':'memorándum','DE':'Memo'},'Field28':{'FR':'Référence','stringKey':34193,'text':'Reference','ES':'Referencia','DE':'Verweis'},'Field17':{},'txtComments':{},'TextBox9':{'FR':'Bureau','stringKey':34194,'text':'Office','ES':'Oficina','DE':'Büro'},'Field39':{},'Field38':{'FR':'Compte','stringKey':34195,'text':'Account','ES':'Cuenta','DE':'Konto'},'TextBox2':{},'Field35':{'FR':'Débit','stringKey':34196,'text':'Debit','ES':'Débito','DE':'Debit'}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLPrePosting_Trans))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.nbrUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBalance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nbrUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAmount, Me.txtPlanStart, Me.txtAccountName, Me.txtBalance, Me.TextBox3, Me.TextBox7, Me.TextBox8, Me.TextBox10, Me.TextBox13, Me.TextBox14})
        Me.Detail.Height = 0.16!
        Me.Detail.Name = "Detail"
        '
        'txtAmount
        '
        Me.txtAmount.DataField = "Debit"
        Me.txtAmount.Height = 0.125!
        Me.txtAmount.Left = 6.06!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtAmount.Tag = "detail"
        Me.txtAmount.Text = Nothing
        Me.txtAmount.Top = 0.01041667!
        Me.txtAmount.Width = 0.7!
        '
        'txtPlanStart
        '
        Me.txtPlanStart.DataField = "Memo"
        Me.txtPlanStart.Height = 0.125!
        Me.txtPlanStart.Left = 2.41!
        Me.txtPlanStart.Name = "txtPlanStart"
        Me.txtPlanStart.OutputFormat = resources.GetString("txtPlanStart.OutputFormat")
        Me.txtPlanStart.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPlanStart.Tag = "detail"
        Me.txtPlanStart.Text = Nothing
        Me.txtPlanStart.Top = 0.01!
        Me.txtPlanStart.Width = 2.0!
        '
        'txtAccountName
        '
        Me.txtAccountName.Height = 0.125!
        Me.txtAccountName.Left = 0!
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtAccountName.Tag = "detail"
        Me.txtAccountName.Text = Nothing
        Me.txtAccountName.Top = 0.01041667!
        Me.txtAccountName.Width = 1.8!
        '
        'txtBalance
        '
        Me.txtBalance.DataField = "Credit"
        Me.txtBalance.Height = 0.125!
        Me.txtBalance.Left = 6.76!
        Me.txtBalance.Name = "txtBalance"
        Me.txtBalance.OutputFormat = resources.GetString("txtBalance.OutputFormat")
        Me.txtBalance.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtBalance.Tag = "detail"
        Me.txtBalance.Text = Nothing
        Me.txtBalance.Top = 0.01041667!
        Me.txtBalance.Width = 0.7!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "ClassID"
        Me.TextBox3.Height = 0.125!
        Me.TextBox3.Left = 1.8!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.TextBox3.Tag = "detail"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.01041667!
        Me.TextBox3.Width = 0.6!
        '
        'TextBox7
        '
        Me.TextBox7.DataField = "ClientID"
        Me.TextBox7.Height = 0.13!
        Me.TextBox7.Left = 4.41!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "font-size: 7pt; font-weight: normal; text-align: center; ddo-char-set: 1"
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0.01!
        Me.TextBox7.Width = 0.65!
        '
        'TextBox8
        '
        Me.TextBox8.DataField = "ProjectNumber"
        Me.TextBox8.Height = 0.13!
        Me.TextBox8.Left = 5.06!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Style = "font-size: 7pt; font-weight: normal; text-align: left; ddo-char-set: 1"
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 0.01!
        Me.TextBox8.Width = 1.0!
        '
        'TextBox10
        '
        Me.TextBox10.DataField = "OfficeID"
        Me.TextBox10.Height = 0.125!
        Me.TextBox10.Left = 8.27!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.TextBox10.Tag = "detail"
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 0.015!
        Me.TextBox10.Width = 0.6000001!
        '
        'TextBox13
        '
        Me.TextBox13.DataField = "GLCompanyID"
        Me.TextBox13.Height = 0.125!
        Me.TextBox13.Left = 7.460001!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.TextBox13.Tag = "detail"
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 0.01!
        Me.TextBox13.Width = 0.82!
        '
        'TextBox14
        '
        Me.TextBox14.DataField = "DepartmentName"
        Me.TextBox14.Height = 0.125!
        Me.TextBox14.Left = 8.88!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.TextBox14.Tag = "detail"
        Me.TextBox14.Text = Nothing
        Me.TextBox14.Top = 0.015!
        Me.TextBox14.Width = 0.7669999!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.25!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.Field28, Me.Field29, Me.Field31, Me.Field35, Me.Field36, Me.Field37, Me.Field38, Me.TextBox4, Me.TextBox5, Me.TextBox6, Me.TextBox9, Me.TextBox11, Me.TextBox12, Me.txtUniqueAutoNbr})
        Me.PageHeader.Height = 0.4375!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblTask
        '
        Me.lblTask.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTask.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Height = 0.15625!
        Me.lblTask.Left = 0.8125!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.lblTask.Tag = "heading"
        Me.lblTask.Text = "Type"
        Me.lblTask.Top = 0.0625!
        Me.lblTask.Width = 0.71875!
        '
        'Field28
        '
        Me.Field28.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Height = 0.15625!
        Me.Field28.Left = 1.53!
        Me.Field28.Name = "Field28"
        Me.Field28.Style = "color: Black; font-size: 7pt; text-align: left; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Field28.Tag = "heading"
        Me.Field28.Text = "Reference"
        Me.Field28.Top = 0.0625!
        Me.Field28.Width = 1.34375!
        '
        'Field29
        '
        Me.Field29.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Height = 0.15625!
        Me.Field29.Left = 2.4!
        Me.Field29.Name = "Field29"
        Me.Field29.Style = "color: Black; font-size: 7pt; text-align: left; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Field29.Tag = "heading"
        Me.Field29.Text = "Memo"
        Me.Field29.Top = 0.25!
        Me.Field29.Width = 2.0!
        '
        'Field31
        '
        Me.Field31.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field31.Height = 0.15625!
        Me.Field31.Left = 2.87!
        Me.Field31.Name = "Field31"
        Me.Field31.Style = "color: Black; font-size: 7pt; text-align: left; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Field31.Tag = "heading"
        Me.Field31.Text = "Company"
        Me.Field31.Top = 0.0625!
        Me.Field31.Width = 2.3!
        '
        'Field35
        '
        Me.Field35.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field35.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field35.Height = 0.15625!
        Me.Field35.Left = 6.05!
        Me.Field35.Name = "Field35"
        Me.Field35.Style = "color: Black; font-size: 7pt; text-align: right; vertical-align: middle; ddo-cha" &
    "r-set: 1"
        Me.Field35.Tag = "heading"
        Me.Field35.Text = "Debit"
        Me.Field35.Top = 0.25!
        Me.Field35.Width = 0.7!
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
        Me.Field36.Left = 0.0625!
        Me.Field36.Name = "Field36"
        Me.Field36.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.Field36.Tag = "heading"
        Me.Field36.Text = "Date"
        Me.Field36.Top = 0.0625!
        Me.Field36.Width = 0.75!
        '
        'Field37
        '
        Me.Field37.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field37.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field37.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field37.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field37.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field37.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field37.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field37.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field37.Height = 0.15625!
        Me.Field37.Left = 6.75!
        Me.Field37.Name = "Field37"
        Me.Field37.Style = "color: Black; font-size: 7pt; text-align: right; vertical-align: middle; ddo-cha" &
    "r-set: 1"
        Me.Field37.Tag = "heading"
        Me.Field37.Text = "Credit"
        Me.Field37.Top = 0.25!
        Me.Field37.Width = 0.7!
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
        Me.Field38.Left = 0!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; font-size: 7pt; text-align: left; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Field38.Tag = "heading"
        Me.Field38.Text = "Account"
        Me.Field38.Top = 0.25!
        Me.Field38.Width = 1.8!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Height = 0.15625!
        Me.TextBox4.Left = 1.8!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.TextBox4.Tag = "heading"
        Me.TextBox4.Text = "Class"
        Me.TextBox4.Top = 0.25!
        Me.TextBox4.Width = 0.6!
        '
        'TextBox5
        '
        Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Height = 0.16!
        Me.TextBox5.Left = 4.4!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.TextBox5.Tag = "heading"
        Me.TextBox5.Text = "Client ID"
        Me.TextBox5.Top = 0.25!
        Me.TextBox5.Width = 0.65!
        '
        'TextBox6
        '
        Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Height = 0.16!
        Me.TextBox6.Left = 5.05!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "color: Black; font-size: 7pt; text-align: left; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.TextBox6.Tag = "heading"
        Me.TextBox6.Text = "Project Number"
        Me.TextBox6.Top = 0.25!
        Me.TextBox6.Width = 1.0!
        '
        'TextBox9
        '
        Me.TextBox9.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Height = 0.15625!
        Me.TextBox9.Left = 8.27!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.TextBox9.Tag = "heading"
        Me.TextBox9.Text = "Office"
        Me.TextBox9.Top = 0.254!
        Me.TextBox9.Width = 0.6000001!
        '
        'TextBox11
        '
        Me.TextBox11.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Height = 0.15625!
        Me.TextBox11.Left = 8.88!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.TextBox11.Tag = "heading"
        Me.TextBox11.Text = "Dept"
        Me.TextBox11.Top = 0.25!
        Me.TextBox11.Width = 0.7669999!
        '
        'TextBox12
        '
        Me.TextBox12.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Height = 0.15625!
        Me.TextBox12.Left = 7.45!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "color: Black; font-size: 7pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
        Me.TextBox12.Tag = "heading"
        Me.TextBox12.Text = "GL Company"
        Me.TextBox12.Top = 0.25!
        Me.TextBox12.Width = 0.8200004!
        '
        'txtUniqueAutoNbr
        '
        Me.txtUniqueAutoNbr.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Height = 0.15625!
        Me.txtUniqueAutoNbr.Left = 5.17!
        Me.txtUniqueAutoNbr.Name = "txtUniqueAutoNbr"
        Me.txtUniqueAutoNbr.Style = "color: Black; font-size: 7pt; text-align: left; vertical-align: middle; ddo-cha" &
    "r-set: 1"
        Me.txtUniqueAutoNbr.Tag = "heading"
        Me.txtUniqueAutoNbr.Text = "Unique Auto Number"
        Me.txtUniqueAutoNbr.Top = 0.062!
        Me.txtUniqueAutoNbr.Width = 1.58!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.DataField = "Entity"
        Me.GroupHeader2.Height = 0.0!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0.0!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field17, Me.Field39, Me.Field40, Me.txtComments, Me.nbrUniqueAutoNbr})
        Me.GroupHeader1.DataField = "EntityKey"
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader1.Height = 0.231!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'Field17
        '
        Me.Field17.DataField = "TransactionDate"
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 0.06!
        Me.Field17.Name = "Field17"
        Me.Field17.OutputFormat = resources.GetString("Field17.OutputFormat")
        Me.Field17.Style = "font-size: 7pt; font-weight: bold; text-align: center; ddo-char-set: 1"
        Me.Field17.Text = Nothing
        Me.Field17.Top = 0.03125!
        Me.Field17.Width = 0.75!
        '
        'Field39
        '
        Me.Field39.DataField = "Entity"
        Me.Field39.Height = 0.15625!
        Me.Field39.Left = 0.81!
        Me.Field39.Name = "Field39"
        Me.Field39.Style = "font-size: 7pt; font-weight: bold; text-align: center; ddo-char-set: 1"
        Me.Field39.Text = Nothing
        Me.Field39.Top = 0.03125!
        Me.Field39.Width = 0.71875!
        '
        'Field40
        '
        Me.Field40.DataField = "Reference"
        Me.Field40.Height = 0.15625!
        Me.Field40.Left = 1.53!
        Me.Field40.Name = "Field40"
        Me.Field40.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.Field40.Text = Nothing
        Me.Field40.Top = 0.03125!
        Me.Field40.Width = 1.34375!
        '
        'txtComments
        '
        Me.txtComments.DataField = "CompanyName"
        Me.txtComments.Height = 0.15625!
        Me.txtComments.Left = 2.87!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.03125!
        Me.txtComments.Width = 2.3!
        '
        'nbrUniqueAutoNbr
        '
        Me.nbrUniqueAutoNbr.DataField = "VoucherID"
        Me.nbrUniqueAutoNbr.Height = 0.15625!
        Me.nbrUniqueAutoNbr.Left = 5.17!
        Me.nbrUniqueAutoNbr.Name = "nbrUniqueAutoNbr"
        Me.nbrUniqueAutoNbr.OutputFormat = resources.GetString("nbrUniqueAutoNbr.OutputFormat")
        Me.nbrUniqueAutoNbr.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.nbrUniqueAutoNbr.Text = Nothing
        Me.nbrUniqueAutoNbr.Top = 0.031!
        Me.nbrUniqueAutoNbr.Width = 1.58!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.TextBox2})
        Me.GroupFooter1.Height = 0.1979167!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.DataField = "Debit"
        Me.TextBox1.Height = 0.125!
        Me.TextBox1.Left = 6.06!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        Me.TextBox1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox1.SummaryGroup = "GroupHeader1"
        Me.TextBox1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.03125!
        Me.TextBox1.Width = 0.7!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.DataField = "Credit"
        Me.TextBox2.Height = 0.125!
        Me.TextBox2.Left = 6.76!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox2.SummaryGroup = "GroupHeader1"
        Me.TextBox2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.03125!
        Me.TextBox2.Width = 0.7!
        '
        'rptGLPrePosting_Trans
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.666666!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
            "font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBalance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nbrUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Fills the account column, which has no data field of its own. Both parts are trimmed and
    ''' joined with " - ", so "1000 " and " Cash " print as "1000 - Cash". The separator is written
    ''' even when either part is blank.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim sAcctName As String
        Dim sAcctNbr As String

        ' Each value passes through m.OverrideNull before Trim is called on it.
        sAcctNbr = m.OverrideNull(Fields("AccountNumber").Value).Trim
        sAcctName = m.OverrideNull(Fields("AccountName").Value).Trim
        txtAccountName.Text = sAcctNbr & " - " & sAcctName
    End Sub

    ''' <summary>
    ''' ActiveReports raises ReportStart once, before any section is formatted, so visibility set
    ''' here holds for every page and group.
    ''' </summary>
    Private Sub rptGLPrePosting_Trans_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        setLayout(Me, localize("|35933|Preposting Transaction List|"), 1, "", 1, Nothing, "")
        ' The heading and the value are set from the same flag so that they always show or hide
        ' together.
        txtUniqueAutoNbr.Visible = AutoNbrVisible
        nbrUniqueAutoNbr.Visible = AutoNbrVisible
    End Sub
End Class
End Namespace
