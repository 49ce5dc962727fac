' Builds a landscape contact activity list where each detail row shows an activity's subject,
' company, contact, date, status, phone, cell and pager, with free-text notes below. The
' constructor lays out the sections and controls, then loads the translated captions. ReportStart
' applies the shared layout with a localized title. Detail_Format runs for each record: it renders
' the notes as HTML, and when bShowHistory is set it queries the company's completed activities
' and attaches a new subreport instance for that row.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section
Imports System.Drawing
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Extensibility.Rendering
Imports System.Drawing.Printing
Imports GrapeCity.ActiveReports.Data
Imports GALTEVIO.Framework
Imports System.Data


Namespace Reports.StandardReports
''' <summary>
''' Landscape activity list grouped by AssignedToName, then by Priority. The data must arrive sorted
''' by those two fields for the groups to break correctly.
''' </summary>
Public Class rptContactActivity
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    ''' <summary>
    ''' Read on every detail row, so it must be set before the report runs. When false, no history
    ''' query is made.
    ''' </summary>
    Public bShowHistory As Boolean = False

    Public Sub New()
        ' InitializeComponent has to run before loadLanguage, because the language table's keys
        ' name controls that InitializeComponent creates.
        MyBase.New()
        InitializeComponent()
        ' Keys are the control names below, so renaming a control means renaming its key here too.
        loadLanguage("{'Field32':{'FR':'Cellule','stringKey':34001,'text':'Cell','ES':'celda','DE':'Zelle'},'txtEstHrs':{},'Field18':{},'Field20':{},'Field17':{},'Field31':{'FR':'Téléphone','stringKey':34007,'text':'Phone','ES':'Teléfono','DE':'Telefon'},'txtPercComp':{},'S_35856':{'text':'Contact Activity List','DE':'Kontaktaktivitätsliste','stringKey':35856,'ES':'Lista de actividades de contacto','FR':'Liste d’activités de contact'},'Field28':{'FR':'Société','stringKey':34005,'text':'Company','ES':'Empresa','DE':'Unternehmen'},'txtPriority':{'FR':'Non affecté','stringKey':34002,'text':'Not Assigned','ES':'No asignado','DE':'Nicht zugewiesen'},'Field27':{},'Field29':{'FR':'Contact','stringKey':34003,'text':'Contact','ES':'Contacto','DE':'Kontakt'},'lblTask':{'FR':'Objet','stringKey':34004,'text':'Subject','ES':'Asunto','DE':'Betreff'},'Field25':{},'Field37':{'text':'Not Assigned','stringKey':34002},'Field36':{},'Field33':{'FR':'Pager','stringKey':34009,'text':'Pager','ES':'Buscapersonas','DE':'Pager'},'Field30':{'FR':'Contactez On','stringKey':34008,'text':'Contact On','ES':'Contacto activado','DE':'Kontakt Auf'},'Field35':{'FR':'Statut','stringKey':34006,'text':'Status','ES':'Estado','DE':'Status'}}")
    End Sub

#Region " ActiveReports Designer generated code "

    ''' <summary>
    ''' The sections are WithEvents so that Detail_Format can handle Detail.Format.
    ''' InitializeComponent adds them in nesting order: group 1 (AssignedToName) wraps group 2
    ''' (Priority), and group 2 wraps Detail, with the footers closing in reverse.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Public ds As OleDBDataSource = Nothing
    Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field30 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field31 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field32 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field35 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field37 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPriority As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to Phone1 and placed under the Phone heading. Its name is also a key in the language
    ''' table, so a rename has to change both.
    ''' </summary>
    Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to Pager and placed under the Pager heading. As with txtEstHrs, its name is a
    ''' language-table key.
    ''' </summary>
    Private txtPercComp As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field25 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The designer leaves Report as Nothing. Detail_Format assigns a report only for rows where
    ''' history is shown.
    ''' </summary>
    Private srHistory As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    ''' <summary>
    ''' Detail_Format fills it through Html on every row. The designer's RTF and Arial 10pt are
    ''' replaced by the font markup built there.
    ''' </summary>
    Friend WithEvents txtDetailedNotes As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
    Private lblHistory As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptContactActivity))
        Dim oleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercComp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srHistory = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.lblHistory = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Field37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtPriority = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtDetailedNotes = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercComp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field17, Me.Field18, Me.txtEstHrs, Me.Field20, Me.txtPercComp, Me.Field25, Me.Field27, Me.srHistory, Me.Field36, Me.Line1, Me.lblHistory, Me.txtDetailedNotes})
        Me.Detail.Height = 0.6354167!
        Me.Detail.Name = "Detail"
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
        Me.Field17.DataField = "Subject"
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 0.0!
        Me.Field17.Name = "Field17"
        Me.Field17.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Field17.Tag = "detail"
        Me.Field17.Text = Nothing
        Me.Field17.Top = 0.0625!
        Me.Field17.Width = 2.09375!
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
        Me.Field18.CanGrow = False
        Me.Field18.DataField = "ContactCompanyName"
        Me.Field18.Height = 0.15625!
        Me.Field18.Left = 2.09375!
        Me.Field18.Name = "Field18"
        Me.Field18.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Field18.Tag = "detail"
        Me.Field18.Text = Nothing
        Me.Field18.Top = 0.0625!
        Me.Field18.Width = 1.75!
        '
        'txtEstHrs
        '
        Me.txtEstHrs.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstHrs.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstHrs.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstHrs.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstHrs.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstHrs.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstHrs.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstHrs.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstHrs.DataField = "Phone1"
        Me.txtEstHrs.Height = 0.15625!
        Me.txtEstHrs.Left = 6.875!
        Me.txtEstHrs.Name = "txtEstHrs"
        Me.txtEstHrs.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
        Me.txtEstHrs.Tag = "detail"
        Me.txtEstHrs.Text = Nothing
        Me.txtEstHrs.Top = 0.0625!
        Me.txtEstHrs.Width = 1.0!
        '
        'Field20
        '
        Me.Field20.Border.BottomColor = System.Drawing.Color.Black
        Me.Field20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.Border.LeftColor = System.Drawing.Color.Black
        Me.Field20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.Border.RightColor = System.Drawing.Color.Black
        Me.Field20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.Border.TopColor = System.Drawing.Color.Black
        Me.Field20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.DataField = "Cell"
        Me.Field20.Height = 0.15625!
        Me.Field20.Left = 7.875!
        Me.Field20.Name = "Field20"
        Me.Field20.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
        Me.Field20.Tag = "detail"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0.0625!
        Me.Field20.Width = 1.0!
        '
        'txtPercComp
        '
        Me.txtPercComp.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPercComp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercComp.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPercComp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercComp.Border.RightColor = System.Drawing.Color.Black
        Me.txtPercComp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercComp.Border.TopColor = System.Drawing.Color.Black
        Me.txtPercComp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercComp.DataField = "Pager"
        Me.txtPercComp.Height = 0.15625!
        Me.txtPercComp.Left = 8.875!
        Me.txtPercComp.Name = "txtPercComp"
        Me.txtPercComp.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
        Me.txtPercComp.Tag = "detail"
        Me.txtPercComp.Text = Nothing
        Me.txtPercComp.Top = 0.0625!
        Me.txtPercComp.Width = 1.0!
        '
        'Field25
        '
        Me.Field25.Border.BottomColor = System.Drawing.Color.Black
        Me.Field25.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field25.Border.LeftColor = System.Drawing.Color.Black
        Me.Field25.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field25.Border.RightColor = System.Drawing.Color.Black
        Me.Field25.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field25.Border.TopColor = System.Drawing.Color.Black
        Me.Field25.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field25.DataField = "ActivityDate"
        Me.Field25.Height = 0.15625!
        Me.Field25.Left = 5.40625!
        Me.Field25.Name = "Field25"
        Me.Field25.OutputFormat = resources.GetString("Field25.OutputFormat")
        Me.Field25.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
        Me.Field25.Tag = "detail"
        Me.Field25.Text = Nothing
        Me.Field25.Top = 0.0625!
        Me.Field25.Width = 0.84375!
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
        Me.Field27.DataField = "ContactName"
        Me.Field27.Height = 0.15625!
        Me.Field27.Left = 3.84375!
        Me.Field27.Name = "Field27"
        Me.Field27.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Field27.Tag = "detail"
        Me.Field27.Text = Nothing
        Me.Field27.Top = 0.0625!
        Me.Field27.Width = 1.5625!
        '
        'srHistory
        '
        Me.srHistory.Border.BottomColor = System.Drawing.Color.Black
        Me.srHistory.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srHistory.Border.LeftColor = System.Drawing.Color.Black
        Me.srHistory.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srHistory.Border.RightColor = System.Drawing.Color.Black
        Me.srHistory.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srHistory.Border.TopColor = System.Drawing.Color.Black
        Me.srHistory.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.srHistory.CloseBorder = False
        Me.srHistory.Height = 0.125!
        Me.srHistory.Left = 2.09375!
        Me.srHistory.Name = "srHistory"
        Me.srHistory.Report = Nothing
        Me.srHistory.Top = 0.40625!
        Me.srHistory.Width = 7.75!
        '
        'Field36
        '
        Me.Field36.Border.BottomColor = System.Drawing.Color.Black
        Me.Field36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field36.Border.LeftColor = System.Drawing.Color.Black
        Me.Field36.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field36.Border.RightColor = System.Drawing.Color.Black
        Me.Field36.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field36.Border.TopColor = System.Drawing.Color.Black
        Me.Field36.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field36.DataField = "StatusName"
        Me.Field36.Height = 0.15625!
        Me.Field36.Left = 6.25!
        Me.Field36.Name = "Field36"
        Me.Field36.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
        Me.Field36.Tag = "detail"
        Me.Field36.Text = Nothing
        Me.Field36.Top = 0.0625!
        Me.Field36.Width = 0.625!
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
        Me.Line1.Left = 0.0!
        Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.03125!
        Me.Line1.Width = 9.96875!
        Me.Line1.X1 = 0.0!
        Me.Line1.X2 = 9.96875!
        Me.Line1.Y1 = 0.03125!
        Me.Line1.Y2 = 0.03125!
        '
        'lblHistory
        '
        Me.lblHistory.Border.BottomColor = System.Drawing.Color.Black
        Me.lblHistory.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHistory.Border.LeftColor = System.Drawing.Color.Black
        Me.lblHistory.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHistory.Border.RightColor = System.Drawing.Color.Black
        Me.lblHistory.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHistory.Border.TopColor = System.Drawing.Color.Black
        Me.lblHistory.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHistory.Height = 0.125!
        Me.lblHistory.HyperLink = Nothing
        Me.lblHistory.Left = 1.53125!
        Me.lblHistory.Name = "lblHistory"
        Me.lblHistory.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.lblHistory.Text = "History:"
        Me.lblHistory.Top = 0.4375!
        Me.lblHistory.Width = 0.53125!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.Field28, Me.Field29, Me.Field30, Me.Field31, Me.Field32, Me.Field33, Me.Field35})
        Me.PageHeader.Height = 0.2083333!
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
        Me.lblTask.Left = 0.0!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-s" &
    "ize: 7pt; vertical-align: middle; "
        Me.lblTask.Tag = "heading"
        Me.lblTask.Text = "Subject"
        Me.lblTask.Top = 0.05208333!
        Me.lblTask.Width = 2.09375!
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
        Me.Field28.Left = 2.09375!
        Me.Field28.Name = "Field28"
        Me.Field28.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-s" &
    "ize: 7pt; vertical-align: middle; "
        Me.Field28.Tag = "heading"
        Me.Field28.Text = "Company"
        Me.Field28.Top = 0.05208333!
        Me.Field28.Width = 1.75!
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
        Me.Field29.Left = 3.84375!
        Me.Field29.Name = "Field29"
        Me.Field29.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-s" &
    "ize: 7pt; vertical-align: middle; "
        Me.Field29.Tag = "heading"
        Me.Field29.Text = "Contact"
        Me.Field29.Top = 0.05208333!
        Me.Field29.Width = 1.5625!
        '
        'Field30
        '
        Me.Field30.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field30.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field30.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Height = 0.15625!
        Me.Field30.Left = 5.40625!
        Me.Field30.Name = "Field30"
        Me.Field30.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-s" &
    "ize: 7pt; vertical-align: middle; "
        Me.Field30.Tag = "heading"
        Me.Field30.Text = "Contact On"
        Me.Field30.Top = 0.05208333!
        Me.Field30.Width = 0.84375!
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
        Me.Field31.Left = 6.875!
        Me.Field31.Name = "Field31"
        Me.Field31.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-s" &
    "ize: 7pt; vertical-align: middle; "
        Me.Field31.Tag = "heading"
        Me.Field31.Text = "Phone"
        Me.Field31.Top = 0.05208333!
        Me.Field31.Width = 1.0!
        '
        'Field32
        '
        Me.Field32.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Height = 0.15625!
        Me.Field32.Left = 7.875!
        Me.Field32.Name = "Field32"
        Me.Field32.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-s" &
    "ize: 7pt; vertical-align: middle; "
        Me.Field32.Tag = "heading"
        Me.Field32.Text = "Cell"
        Me.Field32.Top = 0.05208333!
        Me.Field32.Width = 1.0!
        '
        'Field33
        '
        Me.Field33.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field33.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field33.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field33.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field33.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Height = 0.15625!
        Me.Field33.Left = 8.875!
        Me.Field33.Name = "Field33"
        Me.Field33.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-s" &
    "ize: 7pt; vertical-align: middle; "
        Me.Field33.Tag = "heading"
        Me.Field33.Text = "Pager"
        Me.Field33.Top = 0.05208333!
        Me.Field33.Width = 1.09375!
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
        Me.Field35.Left = 6.25!
        Me.Field35.Name = "Field35"
        Me.Field35.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-s" &
    "ize: 7pt; vertical-align: middle; "
        Me.Field35.Tag = "heading"
        Me.Field35.Text = "Status"
        Me.Field35.Top = 0.05208333!
        Me.Field35.Width = 0.625!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field37})
        Me.GroupHeader1.DataField = "AssignedToName"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'Field37
        '
        Me.Field37.Border.BottomColor = System.Drawing.Color.Black
        Me.Field37.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field37.Border.LeftColor = System.Drawing.Color.Black
        Me.Field37.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field37.Border.RightColor = System.Drawing.Color.Black
        Me.Field37.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field37.Border.TopColor = System.Drawing.Color.Black
        Me.Field37.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field37.DataField = "=""Assigned To: "" + AssignedToName"
        Me.Field37.Height = 0.1875!
        Me.Field37.Left = 0.0!
        Me.Field37.Name = "Field37"
        Me.Field37.Style = "color: rgb(255,255,255); ddo-char-set: 1; text-align: left; font-weight: bold; fo" &
    "nt-size: 7pt; vertical-align: middle; "
        Me.Field37.Text = "Not Assigned"
        Me.Field37.Top = 0.0!
        Me.Field37.Width = 8.9375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.25!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPriority})
        Me.GroupHeader2.DataField = "Priority"
        Me.GroupHeader2.Height = 0.1875!
        Me.GroupHeader2.KeepTogether = True
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtPriority
        '
        Me.txtPriority.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPriority.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPriority.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPriority.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPriority.Border.RightColor = System.Drawing.Color.Black
        Me.txtPriority.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPriority.Border.TopColor = System.Drawing.Color.Black
        Me.txtPriority.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPriority.DataField = "=""Priority: "" + Priority"
        Me.txtPriority.Height = 0.1875!
        Me.txtPriority.Left = 0.25!
        Me.txtPriority.Name = "txtPriority"
        Me.txtPriority.OutputFormat = resources.GetString("txtPriority.OutputFormat")
        Me.txtPriority.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-" &
    "align: middle; "
        Me.txtPriority.Text = "Not Assigned"
        Me.txtPriority.Top = 0.0!
        Me.txtPriority.Width = 8.75!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0.0!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtDetailedNotes
        '
        Me.txtDetailedNotes.BackColor = System.Drawing.Color.Transparent
        Me.txtDetailedNotes.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDetailedNotes.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetailedNotes.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDetailedNotes.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetailedNotes.Border.RightColor = System.Drawing.Color.Black
        Me.txtDetailedNotes.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetailedNotes.Border.TopColor = System.Drawing.Color.Black
        Me.txtDetailedNotes.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetailedNotes.CanShrink = True
        Me.txtDetailedNotes.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.txtDetailedNotes.ForeColor = System.Drawing.Color.Black
        Me.txtDetailedNotes.Height = 0.15625!
        Me.txtDetailedNotes.Left = 0.25!
        Me.txtDetailedNotes.Name = "txtDetailedNotes"
        Me.txtDetailedNotes.RTF = resources.GetString("txtDetailedNotes.RTF")
        Me.txtDetailedNotes.Top = 0.21875!
        Me.txtDetailedNotes.Width = 9.625!
        '
        'rptContactActivity
        '
        Me.MasterReport = False
        oleDBDataSource1.ConnectionString = ""
        oleDBDataSource1.SQL = ""
        Me.DataSource = oleDBDataSource1
        Me.PageSettings.DefaultPaperSize = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.96875!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; fo" &
            "nt-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" &
            "t-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" &
            "t-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercComp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHistory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPriority, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' The localize argument carries the string key and the English fallback, the same pair as the
    ''' S_35856 entry in the table.
    ''' </summary>
    Private Sub rptContactActivity_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' Key 35856 is the same string key used for the title in the language table above.
        Me.setLayout(Me, Me.localize("|35856|Contact Activity List|"), 1, "", 1, Nothing, "")
    End Sub

    ''' <summary>
    ''' Runs once per record. The same controls are reused for every row, so each branch sets
    ''' Visible both ways; otherwise a row would keep the previous row's notes or history
    ''' visibility.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim sSQL As String
        Dim dd As New GALTEVIO.Framework.DAL()
        Dim dv As DataView
        ' A fresh subreport instance per row, so each row binds its own history rows.
        Dim srContactCompanyHistory As New rptContactActivity_SR
        ' Starts empty, so the markup is built only when Notes is not null.
        Dim strNotes As String = ""

        ' Hidden notes, together with CanShrink on the box and section, let a row without notes
        ' collapse.
        If IsDBNull(Fields("Notes").Value) = False Then
            ' Uses the report's font and detail size so the notes match the rest of the report
            ' rather than the designer's Arial 10pt. For example, with reportFont Arial, size 7
            ' and Notes "Call", the result is <FONT face='Arial'
            ' style="font-size:7pt">Call</FONT>.
            strNotes = "<FONT face='" + Me.reportFont + "' style=""font-size:" & Me.detailFontSize & "pt"">" & Fields("Notes").Value & "</FONT>"
            ' HTML ignores line feeds, so "Call back" + LF + "Monday" becomes "Call
            ' back<br>Monday" to keep the break.
            strNotes = strNotes.Replace(Chr(10), "<br>")
            Me.txtDetailedNotes.Html = strNotes
            txtDetailedNotes.Visible = True
        Else
            ' The Html is cleared as well as hidden, so the previous row's notes cannot carry over
            ' into the layout.
            Me.txtDetailedNotes.Html = ""
            txtDetailedNotes.Visible = False
        End If

        If bShowHistory Then
            ' Only completed activities of the same company, newest first. The key is placed
            ' unquoted, so it is expected to be numeric.
            sSQL = "Select * from vContactActivity v (nolock) Where ContactCompanyKey = " & Fields("ContactCompanyKey").Value & " and Completed = 1"
            ' For a ContactCompanyKey of 42, the full text is: Select * from vContactActivity v
            ' (nolock) Where ContactCompanyKey = 42 and Completed = 1 Order By ActivityDate DESC.
            sSQL &= " Order By ActivityDate DESC"
            ' The nolock hint reads the view without shared locks, so rows from uncommitted work
            ' may be included.
            dv = dd.ExecuteDataView(CommandType.Text, sSQL)
            ' The history block and its label are shown only when Populated is true.
            If dd.Populated Then
                ' Fonts are taken from this report before the subreport is bound and attached.
                srContactCompanyHistory.setSubReportFonts(Me)
                srContactCompanyHistory.DataSource = dv
                ' The previous row's subreport is replaced, so each row shows only its own
                ' company's history.
                Me.srHistory.Report = srContactCompanyHistory
                Me.srHistory.Visible = True
                Me.lblHistory.Visible = True
            Else
                ' With nothing populated, the label is hidden with the subreport so no empty
                ' "History:" appears.
                Me.srHistory.Visible = False
                Me.lblHistory.Visible = False
            End If
        Else
            ' With history switched off, both controls stay hidden on every row. Combined with
            ' CanShrink on the Detail section, this lets the row shrink.
            Me.srHistory.Visible = False
            Me.lblHistory.Visible = False
        End If

    End Sub

End Class
End Namespace
