' Prints a creative brief with ActiveReports: a page header holding a logo picture and a black
' title bar, a Detail section bound by DataField to one record's client, project, dates and twelve
' subject/description pairs, and a footer showing "Page # Of m" plus a date box. The constructor
' builds every control in InitializeComponent, then loadLanguage applies per-language text keyed
' by control name. When each run starts, ReportStart passes Image1 to setLogo. The caller must
' supply rows whose columns match the bound names, such as ClientName, StartDate and Subject1 to
' Subject12.
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.Document

Namespace Reports.StandardReports
''' <summary>
''' One brief per record: the Detail section starts a new page after each record, so every record
''' prints on its own page(s).
''' </summary>
Public Class rptCreativeBrief
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Private WithEvents PageHeader As SectionReportModel.PageHeader
    ''' <summary>
    ''' WithEvents lets Detail_Format use Handles Detail.Format; removing it breaks that handler.
    ''' </summary>
    Private WithEvents Detail As SectionReportModel.Detail
    Private WithEvents PageFooter As SectionReportModel.PageFooter
    ''' <summary>
    ''' InitializeComponent sets DataSource to its own local OleDBDataSource, not to this field.
    ''' </summary>
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
	''' <summary>
	''' SizeMode Zoom scales the logo from setLogo into the 7.375 by 0.875 in box, anchored
	''' top-left.
	''' </summary>
	Public Image1 As SectionReportModel.Picture
        ''' <summary>
        ''' Its design text " Creative Brief" is white bold on black; loadLanguage replaces it for
        ''' the active language.
        ''' </summary>
        Public txtFormName As SectionReportModel.TextBox
        ''' <summary>
        ''' Subject/description rows sit about 0.1889 in apart (Subject1 at 0.84375, Description1 at
        ''' 1.032609). Descriptions are indented 0.125 in more than subjects. CanShrink lets empty
        ''' slots collapse.
        ''' </summary>
        Private txtSubject1 As SectionReportModel.TextBox
        Private txtDescription1 As SectionReportModel.TextBox
        ''' <summary>
        ''' For example, Subject2 sits at 1.221467, which is Description1 at 1.032609 plus 0.188858.
        ''' </summary>
        Private txtSubject2 As SectionReportModel.TextBox
        Private txtDescription2 As SectionReportModel.TextBox
        Private txtSubject3 As SectionReportModel.TextBox
        Private txtDescription3 As SectionReportModel.TextBox
        Private txtSubject4 As SectionReportModel.TextBox
        Private txtDescription4 As SectionReportModel.TextBox
        Private txtSubject5 As SectionReportModel.TextBox
        Private txtDescription5 As SectionReportModel.TextBox
        Private txtSubject6 As SectionReportModel.TextBox
        Private txtDescription6 As SectionReportModel.TextBox
        Private txtSubject7 As SectionReportModel.TextBox
        Private txtDescription7 As SectionReportModel.TextBox
        Private txtSubject8 As SectionReportModel.TextBox
        Private txtDescription8 As SectionReportModel.TextBox
        ''' <summary>
        ''' Bound to ClientName beside Label2 "Client", whatever its name says.
        ''' </summary>
        Private txtProjectShortName As SectionReportModel.TextBox
        Private Label2 As SectionReportModel.Label
        ''' <summary>
        ''' The expression joins two columns with a space, so ProjectNumber "1042" and ProjectName
        ''' "Launch" print "1042 Launch".
        ''' </summary>
        Private Field2 As SectionReportModel.TextBox
        Private Label3 As SectionReportModel.Label
        Private Field3 As SectionReportModel.TextBox
        Private Label4 As SectionReportModel.Label
        ''' <summary>
        ''' Bound to CompleteDate but labelled "Due Date:" by Label5; both date boxes take
        ''' OutputFormat from the resource file.
        ''' </summary>
        Private Field4 As SectionReportModel.TextBox
        Private Label5 As SectionReportModel.Label
        ''' <summary>
        ''' Horizontal rule at 0.8125 in (Y1 equals Y2), just above txtSubject1 at 0.84375.
        ''' </summary>
        Private Line1 As SectionReportModel.Line
        ''' <summary>
        ''' These four lack the txt prefix, and the language JSON keys use the same names, so a
        ''' rename must be made in both places.
        ''' </summary>
        Private Subject12 As SectionReportModel.TextBox
        ''' <summary>
        ''' Pairs 9 to 12 use the same step, e.g. Subject9 3.86549 and Description9 4.054348.
        ''' Description12 ends at 5.1875 + 0.15625 = 5.34375, inside the 5.375 in Detail height.
        ''' </summary>
        Private Subject11 As SectionReportModel.TextBox
        Private Subject10 As SectionReportModel.TextBox
        Private Subject9 As SectionReportModel.TextBox
        Private txtDescription12 As SectionReportModel.TextBox
        Private txtDescription11 As SectionReportModel.TextBox
        Private txtDescription10 As SectionReportModel.TextBox
        Private txtDescription9 As SectionReportModel.TextBox
        ''' <summary>
        ''' Running PageCount over the whole report gives the current page number; txtPageCount,
        ''' which is not running, gives the total.
        ''' </summary>
        Private txtPageNumber As SectionReportModel.TextBox
        ''' <summary>
        ''' "#" and "m" are design-time text; the PageCount summaries fill both at run time.
        ''' </summary>
        Private txtPageCount As SectionReportModel.TextBox
        Private Label18 As SectionReportModel.Label
        Private Label19 As SectionReportModel.Label
	''' <summary>
	''' No DataField is set, and nothing in this class sets its text.
	''' </summary>
	Public txtDatePrinted As SectionReportModel.TextBox
    Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' This must run after InitializeComponent, because it sets text on controls that only
            ' exist once that has run.
            Me.loadLanguage("{'txtPageCount':{'FR':'M','stringKey':34071,'text':'m','ES':'M','DE':'M'},'Subject12':{},'Field3':{},'Subject11':{},'Field2':{},'Subject10':{},'txtSubject6':{},'txtSubject7':{},'txtSubject4':{},'txtSubject5':{},'txtSubject2':{},'txtSubject3':{},'txtSubject1':{},'txtFormName':{'FR':' Mémoire créative','stringKey':34072,'text':' Creative Brief','ES':' Resumen creativo','DE':' Creative Brief'},'Field4':{},'txtSubject8':{},'txtProjectShortName':{},'txtDatePrinted':{},'txtPageNumber':{'FR':'#','stringKey':34073,'text':'#','ES':'#','DE':'#'},'txtDescription12':{},'txtDescription8':{},'txtDescription9':{},'txtDescription6':{},'txtDescription7':{},'txtDescription4':{},'txtDescription5':{},'txtDescription2':{},'txtDescription3':{},'txtDescription1':{},'txtDescription10':{},'txtDescription11':{},'Subject9':{}}")
    End Sub
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptCreativeBrief))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtSubject1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubject8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectShortName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Subject12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Subject11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Subject10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Subject9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.txtFormName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtSubject1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectShortName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Subject12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Subject11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Subject10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Subject9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFormName, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSubject1, Me.txtDescription1, Me.txtSubject2, Me.txtDescription2, Me.txtSubject3, Me.txtDescription3, Me.txtSubject4, Me.txtDescription4, Me.txtSubject5, Me.txtDescription5, Me.txtSubject6, Me.txtDescription6, Me.txtSubject7, Me.txtDescription7, Me.txtSubject8, Me.txtDescription8, Me.txtProjectShortName, Me.Label2, Me.Field2, Me.Label3, Me.Field3, Me.Label4, Me.Field4, Me.Label5, Me.Line1, Me.Subject12, Me.Subject11, Me.Subject10, Me.Subject9, Me.txtDescription12, Me.txtDescription11, Me.txtDescription10, Me.txtDescription9})
        Me.Detail.Height = 5.375!
        Me.Detail.Name = "Detail"
        Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'txtSubject1
        '
        Me.txtSubject1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject1.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject1.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject1.CanShrink = True
        Me.txtSubject1.DataField = "Subject1"
        Me.txtSubject1.Height = 0.15625!
        Me.txtSubject1.Left = 0.0625!
        Me.txtSubject1.Name = "txtSubject1"
        Me.txtSubject1.Style = "font-weight: bold; font-size: 8pt; "
        Me.txtSubject1.Text = Nothing
        Me.txtSubject1.Top = 0.84375!
        Me.txtSubject1.Width = 7.375!
        '
        'txtDescription1
        '
        Me.txtDescription1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription1.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription1.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription1.CanShrink = True
        Me.txtDescription1.DataField = "Description1"
        Me.txtDescription1.Height = 0.15625!
        Me.txtDescription1.Left = 0.1875!
        Me.txtDescription1.Name = "txtDescription1"
        Me.txtDescription1.Style = "font-size: 8pt; "
        Me.txtDescription1.Text = Nothing
        Me.txtDescription1.Top = 1.032609!
        Me.txtDescription1.Width = 7.25!
        '
        'txtSubject2
        '
        Me.txtSubject2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject2.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject2.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject2.CanShrink = True
        Me.txtSubject2.DataField = "Subject2"
        Me.txtSubject2.Height = 0.15625!
        Me.txtSubject2.Left = 0.0625!
        Me.txtSubject2.Name = "txtSubject2"
        Me.txtSubject2.Style = "font-weight: bold; font-size: 8pt; "
        Me.txtSubject2.Text = Nothing
        Me.txtSubject2.Top = 1.221467!
        Me.txtSubject2.Width = 7.375!
        '
        'txtDescription2
        '
        Me.txtDescription2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription2.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription2.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription2.CanShrink = True
        Me.txtDescription2.DataField = "Description2"
        Me.txtDescription2.Height = 0.15625!
        Me.txtDescription2.Left = 0.1875!
        Me.txtDescription2.Name = "txtDescription2"
        Me.txtDescription2.Style = "font-size: 8pt; "
        Me.txtDescription2.Text = Nothing
        Me.txtDescription2.Top = 1.410326!
        Me.txtDescription2.Width = 7.25!
        '
        'txtSubject3
        '
        Me.txtSubject3.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject3.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject3.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject3.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject3.CanShrink = True
        Me.txtSubject3.DataField = "Subject3"
        Me.txtSubject3.Height = 0.15625!
        Me.txtSubject3.Left = 0.0625!
        Me.txtSubject3.Name = "txtSubject3"
        Me.txtSubject3.Style = "font-weight: bold; font-size: 8pt; "
        Me.txtSubject3.Text = Nothing
        Me.txtSubject3.Top = 1.599185!
        Me.txtSubject3.Width = 7.375!
        '
        'txtDescription3
        '
        Me.txtDescription3.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription3.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription3.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription3.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription3.CanShrink = True
        Me.txtDescription3.DataField = "Description3"
        Me.txtDescription3.Height = 0.15625!
        Me.txtDescription3.Left = 0.1875!
        Me.txtDescription3.Name = "txtDescription3"
        Me.txtDescription3.Style = "font-size: 8pt; "
        Me.txtDescription3.Text = Nothing
        Me.txtDescription3.Top = 1.788044!
        Me.txtDescription3.Width = 7.25!
        '
        'txtSubject4
        '
        Me.txtSubject4.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject4.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject4.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject4.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject4.CanShrink = True
        Me.txtSubject4.DataField = "Subject4"
        Me.txtSubject4.Height = 0.15625!
        Me.txtSubject4.Left = 0.0625!
        Me.txtSubject4.Name = "txtSubject4"
        Me.txtSubject4.Style = "font-weight: bold; font-size: 8pt; "
        Me.txtSubject4.Text = Nothing
        Me.txtSubject4.Top = 1.976902!
        Me.txtSubject4.Width = 7.375!
        '
        'txtDescription4
        '
        Me.txtDescription4.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription4.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription4.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription4.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription4.CanShrink = True
        Me.txtDescription4.DataField = "Description4"
        Me.txtDescription4.Height = 0.15625!
        Me.txtDescription4.Left = 0.1875!
        Me.txtDescription4.Name = "txtDescription4"
        Me.txtDescription4.Style = "font-size: 8pt; "
        Me.txtDescription4.Text = Nothing
        Me.txtDescription4.Top = 2.165761!
        Me.txtDescription4.Width = 7.25!
        '
        'txtSubject5
        '
        Me.txtSubject5.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject5.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject5.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject5.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject5.CanShrink = True
        Me.txtSubject5.DataField = "Subject5"
        Me.txtSubject5.Height = 0.15625!
        Me.txtSubject5.Left = 0.0625!
        Me.txtSubject5.Name = "txtSubject5"
        Me.txtSubject5.Style = "font-weight: bold; font-size: 8pt; "
        Me.txtSubject5.Text = Nothing
        Me.txtSubject5.Top = 2.35462!
        Me.txtSubject5.Width = 7.375!
        '
        'txtDescription5
        '
        Me.txtDescription5.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription5.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription5.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription5.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription5.CanShrink = True
        Me.txtDescription5.DataField = "Description5"
        Me.txtDescription5.Height = 0.15625!
        Me.txtDescription5.Left = 0.1875!
        Me.txtDescription5.Name = "txtDescription5"
        Me.txtDescription5.Style = "font-size: 8pt; "
        Me.txtDescription5.Text = Nothing
        Me.txtDescription5.Top = 2.543479!
        Me.txtDescription5.Width = 7.25!
        '
        'txtSubject6
        '
        Me.txtSubject6.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject6.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject6.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject6.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject6.CanShrink = True
        Me.txtSubject6.DataField = "Subject6"
        Me.txtSubject6.Height = 0.15625!
        Me.txtSubject6.Left = 0.0625!
        Me.txtSubject6.Name = "txtSubject6"
        Me.txtSubject6.Style = "font-weight: bold; font-size: 8pt; "
        Me.txtSubject6.Text = Nothing
        Me.txtSubject6.Top = 2.732337!
        Me.txtSubject6.Width = 7.375!
        '
        'txtDescription6
        '
        Me.txtDescription6.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription6.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription6.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription6.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription6.CanShrink = True
        Me.txtDescription6.DataField = "Description6"
        Me.txtDescription6.Height = 0.15625!
        Me.txtDescription6.Left = 0.1875!
        Me.txtDescription6.Name = "txtDescription6"
        Me.txtDescription6.Style = "font-size: 8pt; "
        Me.txtDescription6.Text = Nothing
        Me.txtDescription6.Top = 2.921196!
        Me.txtDescription6.Width = 7.25!
        '
        'txtSubject7
        '
        Me.txtSubject7.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject7.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject7.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject7.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject7.CanShrink = True
        Me.txtSubject7.DataField = "Subject7"
        Me.txtSubject7.Height = 0.15625!
        Me.txtSubject7.Left = 0.0625!
        Me.txtSubject7.Name = "txtSubject7"
        Me.txtSubject7.Style = "font-weight: bold; font-size: 8pt; "
        Me.txtSubject7.Text = Nothing
        Me.txtSubject7.Top = 3.110055!
        Me.txtSubject7.Width = 7.375!
        '
        'txtDescription7
        '
        Me.txtDescription7.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription7.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription7.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription7.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription7.CanShrink = True
        Me.txtDescription7.DataField = "Description7"
        Me.txtDescription7.Height = 0.15625!
        Me.txtDescription7.Left = 0.1875!
        Me.txtDescription7.Name = "txtDescription7"
        Me.txtDescription7.Style = "font-size: 8pt; "
        Me.txtDescription7.Text = Nothing
        Me.txtDescription7.Top = 3.298914!
        Me.txtDescription7.Width = 7.25!
        '
        'txtSubject8
        '
        Me.txtSubject8.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSubject8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject8.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSubject8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject8.Border.RightColor = System.Drawing.Color.Black
        Me.txtSubject8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject8.Border.TopColor = System.Drawing.Color.Black
        Me.txtSubject8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSubject8.CanShrink = True
        Me.txtSubject8.DataField = "Subject8"
        Me.txtSubject8.Height = 0.15625!
        Me.txtSubject8.Left = 0.0625!
        Me.txtSubject8.Name = "txtSubject8"
        Me.txtSubject8.Style = "font-weight: bold; font-size: 8pt; "
        Me.txtSubject8.Text = Nothing
        Me.txtSubject8.Top = 3.487772!
        Me.txtSubject8.Width = 7.375!
        '
        'txtDescription8
        '
        Me.txtDescription8.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription8.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription8.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription8.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription8.CanShrink = True
        Me.txtDescription8.DataField = "Description8"
        Me.txtDescription8.Height = 0.15625!
        Me.txtDescription8.Left = 0.1875!
        Me.txtDescription8.Name = "txtDescription8"
        Me.txtDescription8.Style = "font-size: 8pt; "
        Me.txtDescription8.Text = Nothing
        Me.txtDescription8.Top = 3.676631!
        Me.txtDescription8.Width = 7.25!
        '
        'txtProjectShortName
        '
        Me.txtProjectShortName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtProjectShortName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectShortName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtProjectShortName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectShortName.Border.RightColor = System.Drawing.Color.Black
        Me.txtProjectShortName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectShortName.Border.TopColor = System.Drawing.Color.Black
        Me.txtProjectShortName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectShortName.DataField = "ClientName"
        Me.txtProjectShortName.Height = 0.1875!
        Me.txtProjectShortName.Left = 0.875!
        Me.txtProjectShortName.Name = "txtProjectShortName"
        Me.txtProjectShortName.Style = "font-size: 8pt; "
        Me.txtProjectShortName.Text = Nothing
        Me.txtProjectShortName.Top = 0.03125!
        Me.txtProjectShortName.Width = 6.46875!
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
        Me.Label2.Left = 0.0625!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "text-align: left; font-weight: bold; font-size: 8pt; "
        Me.Label2.Text = "Client"
        Me.Label2.Top = 0.03125!
        Me.Label2.Width = 0.78125!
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
        Me.Field2.DataField = "=ProjectNumber + "" "" + ProjectName"
        Me.Field2.Height = 0.1875!
        Me.Field2.Left = 0.875!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "font-size: 8pt; "
        Me.Field2.Text = Nothing
        Me.Field2.Top = 0.21875!
        Me.Field2.Width = 6.46875!
        '
        'Label3
        '
        Me.Label3.Border.BottomColor = System.Drawing.Color.Black
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.LeftColor = System.Drawing.Color.Black
        Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.RightColor = System.Drawing.Color.Black
        Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.TopColor = System.Drawing.Color.Black
        Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0.0625!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "text-align: left; font-weight: bold; font-size: 8pt; "
        Me.Label3.Text = "Project:"
        Me.Label3.Top = 0.21875!
        Me.Label3.Width = 0.78125!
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
        Me.Field3.DataField = "StartDate"
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 0.875!
        Me.Field3.Name = "Field3"
        Me.Field3.OutputFormat = resources.GetString("Field3.OutputFormat")
        Me.Field3.Style = "font-size: 8pt; "
        Me.Field3.Text = Nothing
        Me.Field3.Top = 0.40625!
        Me.Field3.Width = 1.125!
        '
        'Label4
        '
        Me.Label4.Border.BottomColor = System.Drawing.Color.Black
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.LeftColor = System.Drawing.Color.Black
        Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.RightColor = System.Drawing.Color.Black
        Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.TopColor = System.Drawing.Color.Black
        Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 0.0625!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "text-align: left; font-weight: bold; font-size: 8pt; "
        Me.Label4.Text = "Start Date:"
        Me.Label4.Top = 0.40625!
        Me.Label4.Width = 0.78125!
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
        Me.Field4.DataField = "CompleteDate"
        Me.Field4.Height = 0.1875!
        Me.Field4.Left = 0.875!
        Me.Field4.Name = "Field4"
        Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
        Me.Field4.Style = "font-size: 8pt; "
        Me.Field4.Text = Nothing
        Me.Field4.Top = 0.59375!
        Me.Field4.Width = 1.125!
        '
        'Label5
        '
        Me.Label5.Border.BottomColor = System.Drawing.Color.Black
        Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.LeftColor = System.Drawing.Color.Black
        Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.RightColor = System.Drawing.Color.Black
        Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.TopColor = System.Drawing.Color.Black
        Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0.0625!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "text-align: left; font-weight: bold; font-size: 8pt; "
        Me.Label5.Text = "Due Date:"
        Me.Label5.Top = 0.59375!
        Me.Label5.Width = 0.78125!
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
        Me.Line1.Height = 0!
        Me.Line1.Left = 0.09375!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.8125!
        Me.Line1.Width = 7.28125!
        Me.Line1.X1 = 0.09375!
        Me.Line1.X2 = 7.375!
        Me.Line1.Y1 = 0.8125!
        Me.Line1.Y2 = 0.8125!
        '
        'Subject12
        '
        Me.Subject12.Border.BottomColor = System.Drawing.Color.Black
        Me.Subject12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject12.Border.LeftColor = System.Drawing.Color.Black
        Me.Subject12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject12.Border.RightColor = System.Drawing.Color.Black
        Me.Subject12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject12.Border.TopColor = System.Drawing.Color.Black
        Me.Subject12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject12.CanShrink = True
        Me.Subject12.DataField = "Subject12"
        Me.Subject12.Height = 0.15625!
        Me.Subject12.Left = 0.0625!
        Me.Subject12.Name = "Subject12"
        Me.Subject12.Style = "font-weight: bold; font-size: 8pt; "
        Me.Subject12.Text = Nothing
        Me.Subject12.Top = 4.998641!
        Me.Subject12.Width = 7.375!
        '
        'Subject11
        '
        Me.Subject11.Border.BottomColor = System.Drawing.Color.Black
        Me.Subject11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject11.Border.LeftColor = System.Drawing.Color.Black
        Me.Subject11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject11.Border.RightColor = System.Drawing.Color.Black
        Me.Subject11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject11.Border.TopColor = System.Drawing.Color.Black
        Me.Subject11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject11.CanShrink = True
        Me.Subject11.DataField = "Subject11"
        Me.Subject11.Height = 0.15625!
        Me.Subject11.Left = 0.0625!
        Me.Subject11.Name = "Subject11"
        Me.Subject11.Style = "font-weight: bold; font-size: 8pt; "
        Me.Subject11.Text = Nothing
        Me.Subject11.Top = 4.620924!
        Me.Subject11.Width = 7.375!
        '
        'Subject10
        '
        Me.Subject10.Border.BottomColor = System.Drawing.Color.Black
        Me.Subject10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject10.Border.LeftColor = System.Drawing.Color.Black
        Me.Subject10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject10.Border.RightColor = System.Drawing.Color.Black
        Me.Subject10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject10.Border.TopColor = System.Drawing.Color.Black
        Me.Subject10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject10.CanShrink = True
        Me.Subject10.DataField = "Subject10"
        Me.Subject10.Height = 0.15625!
        Me.Subject10.Left = 0.0625!
        Me.Subject10.Name = "Subject10"
        Me.Subject10.Style = "font-weight: bold; font-size: 8pt; "
        Me.Subject10.Text = Nothing
        Me.Subject10.Top = 4.243207!
        Me.Subject10.Width = 7.375!
        '
        'Subject9
        '
        Me.Subject9.Border.BottomColor = System.Drawing.Color.Black
        Me.Subject9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject9.Border.LeftColor = System.Drawing.Color.Black
        Me.Subject9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject9.Border.RightColor = System.Drawing.Color.Black
        Me.Subject9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject9.Border.TopColor = System.Drawing.Color.Black
        Me.Subject9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Subject9.CanShrink = True
        Me.Subject9.DataField = "Subject9"
        Me.Subject9.Height = 0.15625!
        Me.Subject9.Left = 0.0625!
        Me.Subject9.Name = "Subject9"
        Me.Subject9.Style = "font-weight: bold; font-size: 8pt; "
        Me.Subject9.Text = Nothing
        Me.Subject9.Top = 3.86549!
        Me.Subject9.Width = 7.375!
        '
        'txtDescription12
        '
        Me.txtDescription12.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription12.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription12.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription12.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription12.CanShrink = True
        Me.txtDescription12.DataField = "Description12"
        Me.txtDescription12.Height = 0.15625!
        Me.txtDescription12.Left = 0.1875!
        Me.txtDescription12.Name = "txtDescription12"
        Me.txtDescription12.Style = "font-size: 8pt; "
        Me.txtDescription12.Text = Nothing
        Me.txtDescription12.Top = 5.1875!
        Me.txtDescription12.Width = 7.25!
        '
        'txtDescription11
        '
        Me.txtDescription11.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription11.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription11.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription11.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription11.CanShrink = True
        Me.txtDescription11.DataField = "Description11"
        Me.txtDescription11.Height = 0.15625!
        Me.txtDescription11.Left = 0.1875!
        Me.txtDescription11.Name = "txtDescription11"
        Me.txtDescription11.Style = "font-size: 8pt; "
        Me.txtDescription11.Text = Nothing
        Me.txtDescription11.Top = 4.809783!
        Me.txtDescription11.Width = 7.25!
        '
        'txtDescription10
        '
        Me.txtDescription10.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription10.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription10.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription10.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription10.CanShrink = True
        Me.txtDescription10.DataField = "Description10"
        Me.txtDescription10.Height = 0.15625!
        Me.txtDescription10.Left = 0.1875!
        Me.txtDescription10.Name = "txtDescription10"
        Me.txtDescription10.Style = "font-size: 8pt; "
        Me.txtDescription10.Text = Nothing
        Me.txtDescription10.Top = 4.432065!
        Me.txtDescription10.Width = 7.25!
        '
        'txtDescription9
        '
        Me.txtDescription9.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription9.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription9.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription9.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription9.CanShrink = True
        Me.txtDescription9.DataField = "Description9"
        Me.txtDescription9.Height = 0.15625!
        Me.txtDescription9.Left = 0.1875!
        Me.txtDescription9.Name = "txtDescription9"
        Me.txtDescription9.Style = "font-size: 8pt; "
        Me.txtDescription9.Text = Nothing
        Me.txtDescription9.Top = 4.054348!
        Me.txtDescription9.Width = 7.25!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Image1, Me.txtFormName})
        Me.PageHeader.Height = 1.134722!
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
        Me.Image1.Height = 0.875!
        Me.Image1.HyperLink = Nothing
        Me.Image1.Image = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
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
        Me.txtFormName.Height = 0.21875!
        Me.txtFormName.Left = 0!
        Me.txtFormName.Name = "txtFormName"
        Me.txtFormName.Style = "color: White; font-weight: bold; background-color: Black; font-size: 12pt; verti" &
    "cal-align: middle; "
        Me.txtFormName.Text = " Creative Brief"
        Me.txtFormName.Top = 0.90625!
        Me.txtFormName.Width = 7.46875!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.2388889!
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
        Me.txtPageNumber.Left = 2.625!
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
        Me.txtPageCount.Left = 3.34375!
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
        Me.Label18.Left = 2.21875!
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
        Me.Label19.Left = 3.09375!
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
        'rptCreativeBrief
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
        Me.PrintWidth = 7.625!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.ShowParameterUI = False
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        CType(Me.txtSubject1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectShortName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Subject12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Subject11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Subject10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Subject9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFormName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub rptCreativeBrief_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' Image1 has no image at design time, so the header logo is supplied here when each run
        ' starts.
        Me.setLogo(Me.Image1, "")
    End Sub

    ''' <summary>
    ''' Fires for each record before Detail is laid out, so per-record changes to control properties
    ''' belong here.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

    End Sub
End Class
End Namespace
