' Lays out a creative brief as a section report with one data row per printed page. The detail
' section holds up to twelve subject and description pairs. A page header shows client, job name,
' job number and start date, and a page footer reads "Page: # Of m" beside a printed-date box. The
' constructor builds the controls in InitializeComponent, attaching an OleDB source whose
' connection string and SQL are left empty, and then loads texts for them. As each record is
' formatted, Detail_Format recolours the subject bars from that record's values.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing

Namespace Reports.StandardReports
Partial Public Class rptCreativeBriefSELREVAN
Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	Public ds As Data.OleDBDataSource = Nothing
    ''' <summary>
    ''' Subject boxes are white bold 8pt text on a black bar 7.375in wide, and Detail_Format
    ''' replaces that black for each record.
    ''' </summary>
    Private txtSubject1 As TextBox = Nothing
    ''' <summary>
    ''' Description boxes start 0.125in further right and are 0.125in narrower, so both kinds end at
    ''' 7.43775in (0.06275 + 7.375 = 0.18775 + 7.25).
    ''' </summary>
    Private txtDescription1 As TextBox = Nothing
    ''' <summary>
    ''' Each pair sits about 0.3777in below the one before it, for example Subject1 at 0.03125in and
    ''' Subject2 at 0.4089671in, with each description about 0.1889in under its subject.
    ''' </summary>
    Private txtSubject2 As TextBox = Nothing
    Private txtDescription2 As TextBox = Nothing
    Private txtSubject3 As TextBox = Nothing
    Private txtDescription3 As TextBox = Nothing
    Private txtSubject4 As TextBox = Nothing
    Private txtDescription4 As TextBox = Nothing
    Private txtSubject5 As TextBox = Nothing
    Private txtDescription5 As TextBox = Nothing
    Private txtSubject6 As TextBox = Nothing
    Private txtDescription6 As TextBox = Nothing
    Private txtSubject7 As TextBox = Nothing
    Private txtDescription7 As TextBox = Nothing
    Private txtSubject8 As TextBox = Nothing
    Private txtDescription8 As TextBox = Nothing
    ''' <summary>
    ''' Declared from 12 down to 9, but the layout keeps numeric order, from Subject9 at 3.05299in
    ''' to Subject12 at 4.186141in, and Description12 ends at 4.53125in inside the 5.375in section.
    ''' </summary>
    Private txtSubject12 As TextBox = Nothing
    Private txtSubject11 As TextBox = Nothing
    Private txtSubject10 As TextBox = Nothing
    Private txtSubject9 As TextBox = Nothing
    Private txtDescription12 As TextBox = Nothing
    Private txtDescription11 As TextBox = Nothing
    Private txtDescription10 As TextBox = Nothing
    Private txtDescription9 As TextBox = Nothing
    ''' <summary>
    ''' Both page boxes use SummaryType.PageCount. This one runs over All, so it shows the current
    ''' page, while txtPageCount has no running summary and shows the total.
    ''' </summary>
    Private txtPageNumber As TextBox = Nothing
    Private txtPageCount As TextBox = Nothing
    ''' <summary>
    ''' These labels frame the page boxes from left to right: "Page:" at 2.21875in, the number at
    ''' 2.625in, "Of" at 3.09375in and the total at 3.34375in.
    ''' </summary>
    Private Label18 As Label = Nothing
    Private Label19 As Label = Nothing

    Public Sub New()
        ' Base setup runs first, then the controls are built, and only then are texts loaded
        ' against their names.
        MyBase.New()
        InitializeComponent()
        ' The keys are control names. Only the two page-number boxes carry a string key and
        ' translated text.
        loadLanguage("{'txtSubject9':{},'txtPageCount':{'FR':'M','stringKey':34074,'text':'m','ES':'M','DE':'M'},'Field3':{},'Field2':{},'txtSubject6':{},'txtSubject7':{},'txtSubject4':{},'txtSubject5':{},'txtSubject2':{},'txtSubject3':{},'TextBox1':{},'txtSubject1':{},'txtSubject12':{},'txtSubject8':{},'txtProjectShortName':{},'txtDatePrinted':{},'txtPageNumber':{'FR':'#','stringKey':34075,'text':'#','ES':'#','DE':'#'},'txtDescription12':{},'txtSubject11':{},'txtDescription8':{},'txtDescription9':{},'txtDescription6':{},'txtDescription7':{},'txtDescription4':{},'txtDescription5':{},'txtDescription2':{},'txtDescription3':{},'txtDescription1':{},'txtDescription10':{},'txtDescription11':{},'txtSubject10':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptCreativeBriefSELREVAN))
        Dim OleDBDataSource1 As Data.OleDBDataSource = New Data.OleDBDataSource
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtSubject1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSubject9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDescription9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Line6 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.txtProjectShortName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Picture1 = New GrapeCity.ActiveReports.SectionReportModel.Picture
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
        CType(Me.txtSubject12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubject9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectShortName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSubject1, Me.txtDescription1, Me.txtSubject2, Me.txtDescription2, Me.txtSubject3, Me.txtDescription3, Me.txtSubject4, Me.txtDescription4, Me.txtSubject5, Me.txtDescription5, Me.txtSubject6, Me.txtDescription6, Me.txtSubject7, Me.txtDescription7, Me.txtSubject8, Me.txtDescription8, Me.txtSubject12, Me.txtSubject11, Me.txtSubject10, Me.txtSubject9, Me.txtDescription12, Me.txtDescription11, Me.txtDescription10, Me.txtDescription9})
        Me.Detail.Height = 5.375!
        Me.Detail.Name = "Detail"
        Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'txtSubject1
        '
        Me.txtSubject1.CanShrink = True
        Me.txtSubject1.DataField = "Subject1"
        Me.txtSubject1.Height = 0.15625!
        Me.txtSubject1.Left = 0.06275!
        Me.txtSubject1.Name = "txtSubject1"
        Me.txtSubject1.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject1.Text = Nothing
        Me.txtSubject1.Top = 0.03125!
        Me.txtSubject1.Width = 7.375!
        '
        'txtDescription1
        '
        Me.txtDescription1.CanShrink = True
        Me.txtDescription1.DataField = "Description1"
        Me.txtDescription1.Height = 0.15625!
        Me.txtDescription1.Left = 0.18775!
        Me.txtDescription1.Name = "txtDescription1"
        Me.txtDescription1.Style = "font-size: 8pt"
        Me.txtDescription1.Text = Nothing
        Me.txtDescription1.Top = 0.220109!
        Me.txtDescription1.Width = 7.25!
        '
        'txtSubject2
        '
        Me.txtSubject2.CanShrink = True
        Me.txtSubject2.DataField = "Subject2"
        Me.txtSubject2.Height = 0.15625!
        Me.txtSubject2.Left = 0.06275!
        Me.txtSubject2.Name = "txtSubject2"
        Me.txtSubject2.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject2.Text = Nothing
        Me.txtSubject2.Top = 0.4089671!
        Me.txtSubject2.Width = 7.375!
        '
        'txtDescription2
        '
        Me.txtDescription2.CanShrink = True
        Me.txtDescription2.DataField = "Description2"
        Me.txtDescription2.Height = 0.15625!
        Me.txtDescription2.Left = 0.18775!
        Me.txtDescription2.Name = "txtDescription2"
        Me.txtDescription2.Style = "font-size: 8pt"
        Me.txtDescription2.Text = Nothing
        Me.txtDescription2.Top = 0.5978261!
        Me.txtDescription2.Width = 7.25!
        '
        'txtSubject3
        '
        Me.txtSubject3.CanShrink = True
        Me.txtSubject3.DataField = "Subject3"
        Me.txtSubject3.Height = 0.15625!
        Me.txtSubject3.Left = 0.06275!
        Me.txtSubject3.Name = "txtSubject3"
        Me.txtSubject3.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject3.Text = Nothing
        Me.txtSubject3.Top = 0.786685!
        Me.txtSubject3.Width = 7.375!
        '
        'txtDescription3
        '
        Me.txtDescription3.CanShrink = True
        Me.txtDescription3.DataField = "Description3"
        Me.txtDescription3.Height = 0.15625!
        Me.txtDescription3.Left = 0.18775!
        Me.txtDescription3.Name = "txtDescription3"
        Me.txtDescription3.Style = "font-size: 8pt"
        Me.txtDescription3.Text = Nothing
        Me.txtDescription3.Top = 0.975544!
        Me.txtDescription3.Width = 7.25!
        '
        'txtSubject4
        '
        Me.txtSubject4.CanShrink = True
        Me.txtSubject4.DataField = "Subject4"
        Me.txtSubject4.Height = 0.15625!
        Me.txtSubject4.Left = 0.06275!
        Me.txtSubject4.Name = "txtSubject4"
        Me.txtSubject4.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject4.Text = Nothing
        Me.txtSubject4.Top = 1.164402!
        Me.txtSubject4.Width = 7.375!
        '
        'txtDescription4
        '
        Me.txtDescription4.CanShrink = True
        Me.txtDescription4.DataField = "Description4"
        Me.txtDescription4.Height = 0.15625!
        Me.txtDescription4.Left = 0.18775!
        Me.txtDescription4.Name = "txtDescription4"
        Me.txtDescription4.Style = "font-size: 8pt"
        Me.txtDescription4.Text = Nothing
        Me.txtDescription4.Top = 1.353261!
        Me.txtDescription4.Width = 7.25!
        '
        'txtSubject5
        '
        Me.txtSubject5.CanShrink = True
        Me.txtSubject5.DataField = "Subject5"
        Me.txtSubject5.Height = 0.15625!
        Me.txtSubject5.Left = 0.06275!
        Me.txtSubject5.Name = "txtSubject5"
        Me.txtSubject5.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject5.Text = Nothing
        Me.txtSubject5.Top = 1.54212!
        Me.txtSubject5.Width = 7.375!
        '
        'txtDescription5
        '
        Me.txtDescription5.CanShrink = True
        Me.txtDescription5.DataField = "Description5"
        Me.txtDescription5.Height = 0.15625!
        Me.txtDescription5.Left = 0.18775!
        Me.txtDescription5.Name = "txtDescription5"
        Me.txtDescription5.Style = "font-size: 8pt"
        Me.txtDescription5.Text = Nothing
        Me.txtDescription5.Top = 1.730979!
        Me.txtDescription5.Width = 7.25!
        '
        'txtSubject6
        '
        Me.txtSubject6.CanShrink = True
        Me.txtSubject6.DataField = "Subject6"
        Me.txtSubject6.Height = 0.15625!
        Me.txtSubject6.Left = 0.06275!
        Me.txtSubject6.Name = "txtSubject6"
        Me.txtSubject6.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject6.Text = Nothing
        Me.txtSubject6.Top = 1.919837!
        Me.txtSubject6.Width = 7.375!
        '
        'txtDescription6
        '
        Me.txtDescription6.CanShrink = True
        Me.txtDescription6.DataField = "Description6"
        Me.txtDescription6.Height = 0.15625!
        Me.txtDescription6.Left = 0.18775!
        Me.txtDescription6.Name = "txtDescription6"
        Me.txtDescription6.Style = "font-size: 8pt"
        Me.txtDescription6.Text = Nothing
        Me.txtDescription6.Top = 2.108696!
        Me.txtDescription6.Width = 7.25!
        '
        'txtSubject7
        '
        Me.txtSubject7.CanShrink = True
        Me.txtSubject7.DataField = "Subject7"
        Me.txtSubject7.Height = 0.15625!
        Me.txtSubject7.Left = 0.06275!
        Me.txtSubject7.Name = "txtSubject7"
        Me.txtSubject7.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject7.Text = Nothing
        Me.txtSubject7.Top = 2.297555!
        Me.txtSubject7.Width = 7.375!
        '
        'txtDescription7
        '
        Me.txtDescription7.CanShrink = True
        Me.txtDescription7.DataField = "Description7"
        Me.txtDescription7.Height = 0.15625!
        Me.txtDescription7.Left = 0.18775!
        Me.txtDescription7.Name = "txtDescription7"
        Me.txtDescription7.Style = "font-size: 8pt"
        Me.txtDescription7.Text = Nothing
        Me.txtDescription7.Top = 2.486414!
        Me.txtDescription7.Width = 7.25!
        '
        'txtSubject8
        '
        Me.txtSubject8.CanShrink = True
        Me.txtSubject8.DataField = "Subject8"
        Me.txtSubject8.Height = 0.15625!
        Me.txtSubject8.Left = 0.06275!
        Me.txtSubject8.Name = "txtSubject8"
        Me.txtSubject8.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject8.Text = Nothing
        Me.txtSubject8.Top = 2.675272!
        Me.txtSubject8.Width = 7.375!
        '
        'txtDescription8
        '
        Me.txtDescription8.CanShrink = True
        Me.txtDescription8.DataField = "Description8"
        Me.txtDescription8.Height = 0.15625!
        Me.txtDescription8.Left = 0.18775!
        Me.txtDescription8.Name = "txtDescription8"
        Me.txtDescription8.Style = "font-size: 8pt"
        Me.txtDescription8.Text = Nothing
        Me.txtDescription8.Top = 2.864131!
        Me.txtDescription8.Width = 7.25!
        '
        'txtSubject12
        '
        Me.txtSubject12.CanShrink = True
        Me.txtSubject12.DataField = "Subject12"
        Me.txtSubject12.Height = 0.15625!
        Me.txtSubject12.Left = 0.06275!
        Me.txtSubject12.Name = "txtSubject12"
        Me.txtSubject12.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject12.Text = Nothing
        Me.txtSubject12.Top = 4.186141!
        Me.txtSubject12.Width = 7.375!
        '
        'txtSubject11
        '
        Me.txtSubject11.CanShrink = True
        Me.txtSubject11.DataField = "Subject11"
        Me.txtSubject11.Height = 0.15625!
        Me.txtSubject11.Left = 0.06275!
        Me.txtSubject11.Name = "txtSubject11"
        Me.txtSubject11.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject11.Text = Nothing
        Me.txtSubject11.Top = 3.808424!
        Me.txtSubject11.Width = 7.375!
        '
        'txtSubject10
        '
        Me.txtSubject10.CanShrink = True
        Me.txtSubject10.DataField = "Subject10"
        Me.txtSubject10.Height = 0.15625!
        Me.txtSubject10.Left = 0.06275!
        Me.txtSubject10.Name = "txtSubject10"
        Me.txtSubject10.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject10.Text = Nothing
        Me.txtSubject10.Top = 3.430707!
        Me.txtSubject10.Width = 7.375!
        '
        'txtSubject9
        '
        Me.txtSubject9.CanShrink = True
        Me.txtSubject9.DataField = "Subject9"
        Me.txtSubject9.Height = 0.15625!
        Me.txtSubject9.Left = 0.06275!
        Me.txtSubject9.Name = "txtSubject9"
        Me.txtSubject9.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold"
        Me.txtSubject9.Text = Nothing
        Me.txtSubject9.Top = 3.05299!
        Me.txtSubject9.Width = 7.375!
        '
        'txtDescription12
        '
        Me.txtDescription12.CanShrink = True
        Me.txtDescription12.DataField = "Description12"
        Me.txtDescription12.Height = 0.15625!
        Me.txtDescription12.Left = 0.18775!
        Me.txtDescription12.Name = "txtDescription12"
        Me.txtDescription12.Style = "font-size: 8pt"
        Me.txtDescription12.Text = Nothing
        Me.txtDescription12.Top = 4.375!
        Me.txtDescription12.Width = 7.25!
        '
        'txtDescription11
        '
        Me.txtDescription11.CanShrink = True
        Me.txtDescription11.DataField = "Description11"
        Me.txtDescription11.Height = 0.15625!
        Me.txtDescription11.Left = 0.18775!
        Me.txtDescription11.Name = "txtDescription11"
        Me.txtDescription11.Style = "font-size: 8pt"
        Me.txtDescription11.Text = Nothing
        Me.txtDescription11.Top = 3.997283!
        Me.txtDescription11.Width = 7.25!
        '
        'txtDescription10
        '
        Me.txtDescription10.CanShrink = True
        Me.txtDescription10.DataField = "Description10"
        Me.txtDescription10.Height = 0.15625!
        Me.txtDescription10.Left = 0.18775!
        Me.txtDescription10.Name = "txtDescription10"
        Me.txtDescription10.Style = "font-size: 8pt"
        Me.txtDescription10.Text = Nothing
        Me.txtDescription10.Top = 3.619565!
        Me.txtDescription10.Width = 7.25!
        '
        'txtDescription9
        '
        Me.txtDescription9.CanShrink = True
        Me.txtDescription9.DataField = "Description9"
        Me.txtDescription9.Height = 0.15625!
        Me.txtDescription9.Left = 0.18775!
        Me.txtDescription9.Name = "txtDescription9"
        Me.txtDescription9.Style = "font-size: 8pt"
        Me.txtDescription9.Text = Nothing
        Me.txtDescription9.Top = 3.241848!
        Me.txtDescription9.Width = 7.25!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Picture1, Me.Line2, Me.Line3, Me.Line5, Me.Label1, Me.Label6, Me.Label7, Me.Label8, Me.Line6, Me.txtProjectShortName, Me.Field2, Me.TextBox1, Me.Field3})
        Me.PageHeader.Height = 1.209833!
        Me.PageHeader.Name = "PageHeader"
        '
        'Line2
        '
        Me.Line2.Height = 0.004000008!
        Me.Line2.Left = 3.633!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.271!
        Me.Line2.Width = 3.804!
        Me.Line2.X1 = 3.633!
        Me.Line2.X2 = 7.437!
        Me.Line2.Y1 = 0.271!
        Me.Line2.Y2 = 0.275!
        '
        'Line3
        '
        Me.Line3.Height = 0.001999974!
        Me.Line3.Left = 3.633!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.527!
        Me.Line3.Width = 3.804!
        Me.Line3.X1 = 3.633!
        Me.Line3.X2 = 7.437!
        Me.Line3.Y1 = 0.527!
        Me.Line3.Y2 = 0.529!
        '
        'Line5
        '
        Me.Line5.Height = 1.048!
        Me.Line5.Left = 4.583!
        Me.Line5.LineWeight = 1.0!
        Me.Line5.Name = "Line5"
        Me.Line5.Top = 0.05000001!
        Me.Line5.Width = 0.00399971!
        Me.Line5.X1 = 4.583!
        Me.Line5.X2 = 4.587!
        Me.Line5.Y1 = 0.05000001!
        Me.Line5.Y2 = 1.098!
        '
        'Label1
        '
        Me.Label1.Height = 0.116!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 4.122!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 8pt; font-weight: normal; text-align: right; vertical-align: middle"
        Me.Label1.Text = "Client"
        Me.Label1.Top = 0.1!
        Me.Label1.Width = 0.3840004!
        '
        'Label6
        '
        Me.Label6.Height = 0.116!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 3.9!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-size: 8pt; font-weight: normal; text-align: right; vertical-align: middle"
        Me.Label6.Text = "Job Name"
        Me.Label6.Top = 0.343!
        Me.Label6.Width = 0.6059999!
        '
        'Label7
        '
        Me.Label7.Height = 0.116!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 3.983!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "font-size: 8pt; font-weight: normal; text-align: right; vertical-align: middle"
        Me.Label7.Text = "Job #"
        Me.Label7.Top = 0.587!
        Me.Label7.Width = 0.523!
        '
        'Label8
        '
        Me.Label8.Height = 0.116!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 3.983!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "font-size: 8pt; font-weight: normal; text-align: right; vertical-align: middle"
        Me.Label8.Text = "Date"
        Me.Label8.Top = 0.85!
        Me.Label8.Width = 0.523!
        '
        'Line6
        '
        Me.Line6.Height = 0.001999915!
        Me.Line6.Left = 3.633!
        Me.Line6.LineWeight = 1.0!
        Me.Line6.Name = "Line6"
        Me.Line6.Top = 0.775!
        Me.Line6.Width = 3.804!
        Me.Line6.X1 = 3.633!
        Me.Line6.X2 = 7.437!
        Me.Line6.Y1 = 0.775!
        Me.Line6.Y2 = 0.7769999!
        '
        'txtProjectShortName
        '
        Me.txtProjectShortName.DataField = "ClientName"
        Me.txtProjectShortName.Height = 0.116!
        Me.txtProjectShortName.Left = 4.734!
        Me.txtProjectShortName.Name = "txtProjectShortName"
        Me.txtProjectShortName.Style = "font-size: 8pt; vertical-align: middle"
        Me.txtProjectShortName.Text = Nothing
        Me.txtProjectShortName.Top = 0.1!
        Me.txtProjectShortName.Width = 2.704!
        '
        'Field2
        '
        Me.Field2.DataField = "ProjectName"
        Me.Field2.Height = 0.116!
        Me.Field2.Left = 4.733!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "font-size: 8pt; vertical-align: middle"
        Me.Field2.Text = Nothing
        Me.Field2.Top = 0.343!
        Me.Field2.Width = 2.704!
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "ProjectNumber"
        Me.TextBox1.Height = 0.116!
        Me.TextBox1.Left = 4.733!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 8pt; vertical-align: middle"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.587!
        Me.TextBox1.Width = 2.704!
        '
        'Field3
        '
        Me.Field3.DataField = "StartDate"
        Me.Field3.Height = 0.116!
        Me.Field3.Left = 4.733!
        Me.Field3.Name = "Field3"
        Me.Field3.OutputFormat = resources.GetString("Field3.OutputFormat")
        Me.Field3.Style = "font-size: 8pt; vertical-align: middle"
        Me.Field3.Text = Nothing
        Me.Field3.Top = 0.85!
        Me.Field3.Width = 1.125!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.2388889!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 2.625!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.0625!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 3.34375!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.0625!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.21875!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.0625!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.09375!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.0625!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 5.25!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.0625!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'Picture1
        '
        Me.Picture1.Height = 1.098!
        Me.Picture1.Left = 0.0!
        Me.Picture1.Name = "Picture1"
        Me.Picture1.Top = 0.0!
        Me.Picture1.Width = 3.506!
        '
        'rptCreativeBriefSELREVAN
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
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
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
        CType(Me.txtSubject12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubject9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectShortName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

	Private Sub rptCreativeBriefSELREVAN_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

    End Sub

    ''' <summary>
    ''' The 1.21in header has a picture at the top left, then label and value rows split by
    ''' horizontal lines, with a vertical rule near 4.585in.
    ''' </summary>
    Private WithEvents PageHeader As PageHeader = Nothing
    ''' <summary>
    ''' This must stay WithEvents, because the Handles Detail.Format clause below can only bind to a
    ''' WithEvents field.
    ''' </summary>
    Private WithEvents Detail As Detail = Nothing
    Private WithEvents PageFooter As PageFooter = Nothing
    Private WithEvents Line2 As Line
    Private WithEvents Line3 As Line
    Private WithEvents Line5 As Line
    Private WithEvents Label1 As Label
    Private WithEvents Label6 As Label
    Private WithEvents Label7 As Label
    Private WithEvents Label8 As Label
    Private WithEvents Line6 As Line
    ''' <summary>
    ''' Bound to ClientName, so it fills the Client row.
    ''' </summary>
    Private WithEvents txtProjectShortName As TextBox
    Private WithEvents Field2 As TextBox
    Private WithEvents TextBox1 As TextBox
    ''' <summary>
    ''' Shows StartDate in an output format read from resources, and it is narrower than the other
    ''' header values.
    ''' </summary>
    Private WithEvents Field3 As TextBox
    ''' <summary>
    ''' No image is assigned to this picture in this class.
    ''' </summary>
    Private WithEvents Picture1 As Picture
    ''' <summary>
    ''' This box has no DataField, so it shows only text that other code assigns to it.
    ''' </summary>
    Public txtDatePrinted As TextBox = Nothing

    ''' <summary>
    ''' Runs once per detail record, and the Detail section starts a new page after each record, so
    ''' every brief gets its own page. A subject box takes the brand colour when its text contains
    ''' "crystallizer" in any letter case; for example, "Crystallizer Goals" matches.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' A DBNull field converts to an empty string here, so it never matches.
        If Fields("Subject1").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject1.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject1.BackColor = Color.Black
        ' The Else resets the bar to black because the same control renders every record, and a
        ' colour set for one brief would otherwise carry onto the next. RGB 189, 84, 39 is the
        ' colour used for a match.
        If Fields("Subject2").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject2.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject2.BackColor = Color.Black
        If Fields("Subject3").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject3.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject3.BackColor = Color.Black
        If Fields("Subject4").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject4.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject4.BackColor = Color.Black
        If Fields("Subject5").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject5.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject5.BackColor = Color.Black
        If Fields("Subject6").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject6.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject6.BackColor = Color.Black
        If Fields("Subject7").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject7.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject7.BackColor = Color.Black
        If Fields("Subject8").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject8.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject8.BackColor = Color.Black
        If Fields("Subject9").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject9.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject9.BackColor = Color.Black
        If Fields("Subject10").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject10.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject10.BackColor = Color.Black
        If Fields("Subject11").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject11.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject11.BackColor = Color.Black
        ' Only the subject bars change here, while the description boxes keep their designer
        ' style.
        If Fields("Subject12").Value.ToString.ToLower.Contains("crystallizer") Then txtSubject12.BackColor = Color.FromArgb(189, 84, 39) Else txtSubject12.BackColor = Color.Black
    End Sub
End Class
End Namespace
