' An ActiveReports section report that prints one row per record: a bordered strip of column
' labels in the report header, then detail rows with the subject, contact name, two date columns,
' assignee, and a rich-text notes box beneath them. The constructor builds the controls first and
' then loads translated label text. At ReportStart the layout helper runs. Detail_Format then
' turns each row's Notes value into HTML for the notes box. The page header, page footer and
' report footer all have zero height.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document


Namespace Reports.StandardReports
	''' <summary>
	''' Header labels and detail fields share Left and Width so the columns line up. For example,
	''' the subject column ends at 0.03125 + 2.09375 = 2.125, which is where the contact column
	''' starts.
	''' </summary>
	Public Class rptContactActivity_SR
		Inherits GALTEVIO.Reports.Framework.ActiveReportBase
        ''' <summary>
        ''' The sections are declared WithEvents so that Detail_Format can attach to Detail.Format
        ''' through its Handles clause.
        ''' </summary>
        Dim WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Dim WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        Dim WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Dim WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Dim WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
		Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing


        ''' <summary>
        ''' The language entries are keyed by control name, so they load only after
        ''' InitializeComponent has created those controls. The data-bound fields carry empty
        ''' entries.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.
            loadLanguage("{'Field30':{'FR':'Contactez On','stringKey':34012,'text':'Contact On','ES':'Contacto activado','DE':'Kontakt Auf'},'Field29':{'FR':'Contact','stringKey':34013,'text':'Contact','ES':'Contacto','DE':'Kontakt'},'Field39':{},'lblTask':{'FR':'Objet','stringKey':34014,'text':'Subject','ES':'Asunto','DE':'Betreff'},'Field25':{},'Field38':{'FR':'Dernière mise à jour','stringKey':34015,'text':'Last Update','ES':'Ultima actualización','DE':'Letztes Update'},'Field27':{},'Field41':{},'Field40':{'FR':'Affectéà','stringKey':34016,'text':'AssignedTo','ES':'Asignadoa','DE':'Zugewiesenan'},'Field17':{}}")

        End Sub
#Region " ActiveReports Designer generated code "
        ''' <summary>
        ''' The notes box's Top of 0.21875 equals 0.0625 + 0.15625, the bottom of the field row, so
        ''' notes start right under the fields.
        ''' </summary>
        Friend WithEvents txtDetailedNotes As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
        Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field30 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field40 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field25 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' A grey rule above each row runs from X 0.03125 to 0.03125 + 7.625 = 7.65625, which
        ''' matches PrintWidth.
        ''' </summary>
        Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        ''' <summary>
        ''' Field39 sits under the Last Update label at Left 4.53125 and is bound to ActivityDate,
        ''' like Field25, with its own OutputFormat resource.
        ''' </summary>
        Private Field39 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field41 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Sub InitializeComponent()
			Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptContactActivity_SR))
			Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
			Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
			Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			Me.Field25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			Me.Field27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line
			Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			Me.Field41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
			Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			Me.Field30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			Me.Field40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
			Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
			Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
			Me.txtDetailedNotes = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox
			CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.Field25, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.Field27, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.Field41, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.Field30, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.Field40, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
			'
			'Detail
			'
			Me.Detail.CanShrink = True
			Me.Detail.ColumnSpacing = 0!
			Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field17, Me.Field25, Me.Field27, Me.Line1, Me.Field39, Me.Field41, Me.txtDetailedNotes})
			Me.Detail.Height = 0.3854167!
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
			Me.Field17.Left = 0.03125!
			Me.Field17.Name = "Field17"
			Me.Field17.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
			Me.Field17.Text = Nothing
			Me.Field17.Top = 0.0625!
			Me.Field17.Width = 2.09375!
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
			Me.Field25.Left = 3.6875!
			Me.Field25.Name = "Field25"
			Me.Field25.OutputFormat = resources.GetString("Field25.OutputFormat")
			Me.Field25.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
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
			Me.Field27.Left = 2.125!
			Me.Field27.Name = "Field27"
			Me.Field27.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
			Me.Field27.Text = Nothing
			Me.Field27.Top = 0.0625!
			Me.Field27.Width = 1.5625!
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
			Me.Line1.Left = 0.03125!
			Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
			Me.Line1.LineWeight = 1!
			Me.Line1.Name = "Line1"
			Me.Line1.Top = 0.03125!
			Me.Line1.Width = 7.625!
			Me.Line1.X1 = 0.03125!
			Me.Line1.X2 = 7.65625!
			Me.Line1.Y1 = 0.03125!
			Me.Line1.Y2 = 0.03125!
			'
			'Field39
			'
			Me.Field39.Border.BottomColor = System.Drawing.Color.Black
			Me.Field39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.Field39.Border.LeftColor = System.Drawing.Color.Black
			Me.Field39.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.Field39.Border.RightColor = System.Drawing.Color.Black
			Me.Field39.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.Field39.Border.TopColor = System.Drawing.Color.Black
			Me.Field39.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.Field39.DataField = "ActivityDate"
			Me.Field39.Height = 0.15625!
			Me.Field39.Left = 4.53125!
			Me.Field39.Name = "Field39"
			Me.Field39.OutputFormat = resources.GetString("Field39.OutputFormat")
			Me.Field39.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
			Me.Field39.Text = Nothing
			Me.Field39.Top = 0.0625!
			Me.Field39.Width = 0.84375!
			'
			'Field41
			'
			Me.Field41.Border.BottomColor = System.Drawing.Color.Black
			Me.Field41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.Field41.Border.LeftColor = System.Drawing.Color.Black
			Me.Field41.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.Field41.Border.RightColor = System.Drawing.Color.Black
			Me.Field41.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.Field41.Border.TopColor = System.Drawing.Color.Black
			Me.Field41.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.Field41.DataField = "AssignedTo"
			Me.Field41.Height = 0.15625!
			Me.Field41.Left = 5.375!
			Me.Field41.Name = "Field41"
			Me.Field41.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
			Me.Field41.Text = Nothing
			Me.Field41.Top = 0.0625!
			Me.Field41.Width = 2.25!
			'
			'ReportHeader
			'
			Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.Field29, Me.Field30, Me.Field38, Me.Field40})
			Me.ReportHeader.Height = 0.2076389!
			Me.ReportHeader.Name = "ReportHeader"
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
			Me.lblTask.Left = 0.03125!
			Me.lblTask.Name = "lblTask"
			Me.lblTask.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
			Me.lblTask.Tag = "detail"
			Me.lblTask.Text = "Subject"
			Me.lblTask.Top = 0.03125!
			Me.lblTask.Width = 2.09375!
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
			Me.Field29.Left = 2.125!
			Me.Field29.Name = "Field29"
			Me.Field29.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
			Me.Field29.Tag = "detail"
			Me.Field29.Text = "Contact"
			Me.Field29.Top = 0.03125!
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
			Me.Field30.Left = 3.6875!
			Me.Field30.Name = "Field30"
			Me.Field30.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
			Me.Field30.Tag = "detail"
			Me.Field30.Text = "Contact On"
			Me.Field30.Top = 0.03125!
			Me.Field30.Width = 0.84375!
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
			Me.Field38.Left = 4.53125!
			Me.Field38.Name = "Field38"
			Me.Field38.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
			Me.Field38.Tag = "detail"
			Me.Field38.Text = "Last Update"
			Me.Field38.Top = 0.03125!
			Me.Field38.Width = 0.84375!
			'
			'Field40
			'
			Me.Field40.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
			Me.Field40.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
			Me.Field40.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
			Me.Field40.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
			Me.Field40.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
			Me.Field40.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
			Me.Field40.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
			Me.Field40.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
			Me.Field40.Height = 0.15625!
			Me.Field40.Left = 5.375!
			Me.Field40.Name = "Field40"
			Me.Field40.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
    "ze: 7pt; vertical-align: middle; "
			Me.Field40.Tag = "detail"
			Me.Field40.Text = "AssignedTo"
			Me.Field40.Top = 0.03125!
			Me.Field40.Width = 2.25!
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
			Me.PageFooter.Height = 0!
			Me.PageFooter.Name = "PageFooter"
			'
			'txtDetailedNotes
			'
			Me.txtDetailedNotes.AutoReplaceFields = True
			Me.txtDetailedNotes.BackColor = System.Drawing.Color.Transparent
			Me.txtDetailedNotes.Border.BottomColor = System.Drawing.Color.Black
			Me.txtDetailedNotes.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.txtDetailedNotes.Border.LeftColor = System.Drawing.Color.Black
			Me.txtDetailedNotes.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.txtDetailedNotes.Border.RightColor = System.Drawing.Color.Black
			Me.txtDetailedNotes.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.txtDetailedNotes.Border.TopColor = System.Drawing.Color.Black
			Me.txtDetailedNotes.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
			Me.txtDetailedNotes.Font = New System.Drawing.Font("Arial", 10.0!)
			Me.txtDetailedNotes.ForeColor = System.Drawing.Color.Black
			Me.txtDetailedNotes.Height = 0.15625!
			Me.txtDetailedNotes.Left = 0.09375!
			Me.txtDetailedNotes.Name = "txtDetailedNotes"
			Me.txtDetailedNotes.RTF = resources.GetString("txtDetailedNotes.RTF")
			Me.txtDetailedNotes.Top = 0.21875!
			Me.txtDetailedNotes.Width = 7.5!
			'
			'rptContactActivity_SR
			'
			Me.MasterReport = False
			OleDBDataSource1.ConnectionString = ""
			OleDBDataSource1.SQL = ""
			Me.DataSource = OleDBDataSource1
			Me.PageSettings.Margins.Bottom = 0.5!
			Me.PageSettings.Margins.Left = 0.5!
			Me.PageSettings.Margins.Right = 0.5!
			Me.PageSettings.Margins.Top = 0.5!
			Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
			Me.PageSettings.PaperHeight = 11.0!
			Me.PageSettings.PaperWidth = 8.5!
			Me.PrintWidth = 7.65625!
			Me.Sections.Add(Me.ReportHeader)
			Me.Sections.Add(Me.PageHeader)
			Me.Sections.Add(Me.Detail)
			Me.Sections.Add(Me.PageFooter)
			Me.Sections.Add(Me.ReportFooter)
			Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-s" &
            "ize: 10pt; color: Black; ", "Normal"))
			Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
			Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
			Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
			Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
			CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.Field25, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.Field27, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.Field41, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.Field30, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.Field40, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

		End Sub

#End Region
        ''' <summary>
        ''' Runs once at ReportStart, before any section is formatted.
        ''' </summary>
        Private Sub rptContactActivity_SR_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
            setLayout(Me, "", 1, "", 1, Nothing, "")
        End Sub
        ''' <summary>
        ''' Runs once for each detail row.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
            Dim strNotes As String = ""
            ' The Fields("Notes") lookup needs the data source to supply a column named Notes.
            If IsDBNull(Me.Fields("Notes").Value) = False Then
                ' For example, notes "a" LF "b" with reportFont Arial and detailFontSize 7 end up
                ' as <FONT face='Arial' style="font-size:7pt">a<br>b</FONT>.
                strNotes = "<FONT face='" & reportFont & "' style=""font-size:" & detailFontSize & "pt"">" & Me.Fields("Notes").Value & "</FONT>"
                ' HTML treats a bare line feed as whitespace, so each one becomes a break tag to
                ' keep the notes' lines apart.
                strNotes = strNotes.Replace(vbLf, "<br>")
                txtDetailedNotes.Html = strNotes
            Else
                ' The notes box has no DataField, so it must be cleared here or the previous row's
                ' notes would print again.
                txtDetailedNotes.Html = ""
            End If
        End Sub
    End Class
End Namespace
