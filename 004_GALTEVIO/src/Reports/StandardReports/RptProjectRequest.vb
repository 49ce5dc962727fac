' Lays out a one-record report for a project request, with a logo and title header, a detail band
' of label and value text boxes bound to data fields, two subreports, and a page-number footer.
' The constructor builds the layout and then loads label translations. At ReportStart the logo is
' set and the detail rows are compacted: each empty or switched-off field hides its label/value
' pair and pulls the next pair up into its place, while two running bottoms, one for the left
' column and one for the date column, are tracked. The lower of those bottoms places the
' custom-field and spec-sheet subreports. On each detail Format, both subreports are filled
' through DAL stored-procedure calls, and whether custom fields show decides whether the spec
' sheet page-breaks.
Imports GALTEVIO.Framework
Namespace Reports.StandardReports
Public Class rptProjectRequest
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Text for the Attachments value box (TextBox20), which has no DataField. Set it before the
    ''' report runs: ReportStart reads it, and Nothing or an empty string hides the Attachments row
    ''' in both layouts.
    ''' </summary>
    Public listAttachments As String
    ''' <summary>
    ''' The sections are declared WithEvents so Detail_Format can handle Detail.Format.
    ''' InitializeComponent adds them to Sections in header, detail, footer order.
    ''' </summary>
    Dim WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Dim WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Dim WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    ''' <summary>
    ''' ReportStart passes Image1 to setLogo and moves lblTitle to the top of the header when the
    ''' picture's height comes back as zero.
    ''' </summary>
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
    Public lblTitle As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' The text boxes work as label/value pairs on one row. In the left column: 6/7 client, 8/14
    ''' request ID, 9/15 requested by, 3/13 project name (Subject), 21/22 campaign, 1/5 client
    ''' project number, 19/20 attachments, 4/18 description. In the right date column: 10/16 added,
    ''' 11/17 completed, 2/12 due.
    ''' </summary>
    Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The Report of each subreport is assigned per record in Detail_Format. Each Top is recomputed
    ''' in ReportStart below the lower of the two detail columns.
    ''' </summary>
    Private srCF As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private srSpecs As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    ''' <summary>
    ''' Field5 is a PageCount summary running over all pages. Field6 is a PageCount without running.
    ''' Together with Label23 "Page:" and Label24 "Of" they make up the footer page line.
    ''' </summary>
    Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label23 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label24 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Public, and left empty by the layout. No code in this class writes to it.
    ''' </summary>
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The JSON keys are control names, each mapping to a string key and per-language texts,
        ' and an empty object gives a control no translation. This call follows
        ' InitializeComponent, so every named control already exists when loadLanguage runs.
        loadLanguage("{'TextBox7':{},'TextBox18':{},'TextBox4':{'FR':'Description','stringKey':34588,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'TextBox3':{'FR':'Nom du projet','stringKey':34589,'text':'Project Name','ES':'Nombre del proyecto','DE':'Projektname'},'TextBox14':{},'TextBox15':{},'TextBox16':{},'TextBox17':{},'TextBox10':{'FR':'Date ajoutée','stringKey':34590,'text':'Date Added','ES':'Fecha añadida','DE':'Datum hinzugefügt'},'txtDatePrinted':{},'TextBox12':{},'TextBox13':{},'TextBox11':{'FR':'Date de rendez-vous terminée','stringKey':34591,'text':'Date Completed','ES':'Fecha de finalización','DE':'Datum abgeschlossen'},'TextBox6':{'FR':'Client','stringKey':34592,'text':'Client','ES':'Cliente','DE':'Kunde'},'TextBox1':{'FR':'Numéro de projet du client','stringKey':34597,'text':'Client\'s Project Number','ES':'Número de proyecto del cliente','DE':'Projektnummer des Kunden'},'TextBox8':{'FR':'Demande d’identification','stringKey':34598,'text':'Request ID','ES':'ID de solicitud','DE':'Anforderungs-ID'},'Field5':{'FR':'#','stringKey':34594,'text':'#','ES':'#','DE':'#'},'Field6':{'FR':'M','stringKey':34595,'text':'m','ES':'M','DE':'M'},'TextBox2':{'FR':'Date d’échéance du projet','stringKey':34596,'text':'Project Due Date','ES':'Fecha de vencimiento del proyecto','DE':'Fälligkeitsdatum des Projekts'},'TextBox9':{'FR':'Demandé par','stringKey':34593,'text':'Requested By','ES':'Solicitado por','DE':'Requested By'},'TextBox5':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectRequest))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srCF = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.srSpecs = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblTitle = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label24 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox14, Me.TextBox15, Me.TextBox16, Me.TextBox17, Me.srCF, Me.srSpecs, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.TextBox12, Me.TextBox13, Me.TextBox18, Me.TextBox1, Me.TextBox5, Me.TextBox19, Me.TextBox20, Me.TextBox21, Me.TextBox22})
        Me.Detail.Height = 2.203471!
        Me.Detail.Name = "Detail"
        '
        'TextBox6
        '
        Me.TextBox6.CanShrink = True
        Me.TextBox6.Height = 0.1875!
        Me.TextBox6.Left = 0!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "color: Black; font-size: 11pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 0"
        Me.TextBox6.Text = "Client"
        Me.TextBox6.Top = 0.07!
        Me.TextBox6.Width = 1.823!
        '
        'TextBox7
        '
        Me.TextBox7.DataField = "CompanyName"
        Me.TextBox7.Height = 0.18!
        Me.TextBox7.Left = 1.846!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "font-size: 11pt; ddo-char-set: 1"
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0.0695001!
        Me.TextBox7.Width = 3.134!
        '
        'TextBox8
        '
        Me.TextBox8.CanShrink = True
        Me.TextBox8.Height = 0.1875!
        Me.TextBox8.Left = 0!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Style = "color: Black; font-size: 11pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 0"
        Me.TextBox8.Text = "Request ID"
        Me.TextBox8.Top = 0.2853333!
        Me.TextBox8.Width = 1.823!
        '
        'TextBox9
        '
        Me.TextBox9.CanShrink = True
        Me.TextBox9.Height = 0.1875!
        Me.TextBox9.Left = 0!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "color: Black; font-size: 11pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 0"
        Me.TextBox9.Text = "Requested By"
        Me.TextBox9.Top = 0.5006667!
        Me.TextBox9.Width = 1.823!
        '
        'TextBox10
        '
        Me.TextBox10.CanShrink = True
        Me.TextBox10.Height = 0.176!
        Me.TextBox10.Left = 5.032001!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "color: Black; font-size: 11pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.TextBox10.Text = "Date Added"
        Me.TextBox10.Top = 0.06233336!
        Me.TextBox10.Width = 1.283001!
        '
        'TextBox11
        '
        Me.TextBox11.CanShrink = True
        Me.TextBox11.Height = 0.1875!
        Me.TextBox11.Left = 5.032001!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "color: Black; font-size: 11pt; font-weight: normal; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.TextBox11.Text = "Date Completed"
        Me.TextBox11.Top = 0.2776667!
        Me.TextBox11.Width = 1.283001!
        '
        'TextBox14
        '
        Me.TextBox14.DataField = "RequestID"
        Me.TextBox14.Height = 0.1875!
        Me.TextBox14.Left = 1.846!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "font-size: 11pt; ddo-char-set: 1"
        Me.TextBox14.Text = Nothing
        Me.TextBox14.Top = 0.2773334!
        Me.TextBox14.Width = 3.134!
        '
        'TextBox15
        '
        Me.TextBox15.DataField = "RequestedBy"
        Me.TextBox15.Height = 0.1875!
        Me.TextBox15.Left = 1.846!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Style = "font-size: 11pt; ddo-char-set: 1"
        Me.TextBox15.Text = Nothing
        Me.TextBox15.Top = 0.4926668!
        Me.TextBox15.Width = 3.134!
        '
        'TextBox16
        '
        Me.TextBox16.CanShrink = True
        Me.TextBox16.DataField = "DateAdded"
        Me.TextBox16.Height = 0.176!
        Me.TextBox16.Left = 6.357!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.OutputFormat = resources.GetString("TextBox16.OutputFormat")
        Me.TextBox16.Style = "font-size: 11pt; ddo-char-set: 1"
        Me.TextBox16.Text = Nothing
        Me.TextBox16.Top = 0.06233336!
        Me.TextBox16.Width = 0.8960004!
        '
        'TextBox17
        '
        Me.TextBox17.CanShrink = True
        Me.TextBox17.DataField = "DateCompleted"
        Me.TextBox17.Height = 0.1875!
        Me.TextBox17.Left = 6.357!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.OutputFormat = resources.GetString("TextBox17.OutputFormat")
        Me.TextBox17.Style = "font-size: 11pt; ddo-char-set: 1"
        Me.TextBox17.Text = Nothing
        Me.TextBox17.Top = 0.2776667!
        Me.TextBox17.Width = 0.8960004!
        '
        'srCF
        '
        Me.srCF.CloseBorder = False
        Me.srCF.Height = 0.109!
        Me.srCF.Left = 0!
        Me.srCF.Name = "srCF"
        Me.srCF.Report = Nothing
        Me.srCF.Top = 1.641!
        Me.srCF.Width = 7.5!
        '
        'srSpecs
        '
        Me.srSpecs.CloseBorder = False
        Me.srSpecs.Height = 0.109!
        Me.srSpecs.Left = 0!
        Me.srSpecs.Name = "srSpecs"
        Me.srSpecs.Report = Nothing
        Me.srSpecs.Top = 1.792!
        Me.srSpecs.Width = 7.5!
        '
        'TextBox2
        '
        Me.TextBox2.CanShrink = True
        Me.TextBox2.Height = 0.1875!
        Me.TextBox2.Left = 5.032001!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 11pt; font-weight: bold; ddo-char-set: 1"
        Me.TextBox2.Text = "Project Due Date"
        Me.TextBox2.Top = 0.493!
        Me.TextBox2.Width = 1.283001!
        '
        'TextBox3
        '
        Me.TextBox3.CanShrink = True
        Me.TextBox3.Height = 0.1875!
        Me.TextBox3.Left = 0!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 11pt"
        Me.TextBox3.Text = "Project Name"
        Me.TextBox3.Top = 0.716!
        Me.TextBox3.Width = 1.823!
        '
        'TextBox4
        '
        Me.TextBox4.CanShrink = True
        Me.TextBox4.Height = 0.18!
        Me.TextBox4.Left = 0!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "font-size: 11pt"
        Me.TextBox4.Text = "Description"
        Me.TextBox4.Top = 1.362!
        Me.TextBox4.Width = 1.823!
        '
        'TextBox12
        '
        Me.TextBox12.CanShrink = True
        Me.TextBox12.DataField = "DueDate"
        Me.TextBox12.Height = 0.1875!
        Me.TextBox12.Left = 6.357!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.OutputFormat = resources.GetString("TextBox12.OutputFormat")
        Me.TextBox12.Style = "font-size: 11pt; font-weight: bold; ddo-char-set: 1"
        Me.TextBox12.Text = Nothing
        Me.TextBox12.Top = 0.493!
        Me.TextBox12.Width = 0.8960004!
        '
        'TextBox13
        '
        Me.TextBox13.DataField = "Subject"
        Me.TextBox13.Height = 0.1875!
        Me.TextBox13.Left = 1.846!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "font-size: 11pt; ddo-char-set: 1"
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 0.7080001!
        Me.TextBox13.Width = 3.134!
        '
        'TextBox18
        '
        Me.TextBox18.DataField = "ProjectDescription"
        Me.TextBox18.Height = 0.18!
        Me.TextBox18.Left = 1.846!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "font-size: 11pt"
        Me.TextBox18.Text = Nothing
        Me.TextBox18.Top = 1.354!
        Me.TextBox18.Width = 4.596001!
        '
        'TextBox1
        '
        Me.TextBox1.CanShrink = True
        Me.TextBox1.Height = 0.1875!
        Me.TextBox1.Left = 0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 11pt"
        Me.TextBox1.Text = "Client's Project Number"
        Me.TextBox1.Top = 0.9313334!
        Me.TextBox1.Width = 1.823!
        '
        'TextBox5
        '
        Me.TextBox5.DataField = "ClientProjectNumber"
        Me.TextBox5.Height = 0.1875!
        Me.TextBox5.Left = 1.846!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "font-size: 11pt; ddo-char-set: 1"
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0.9233335!
        Me.TextBox5.Width = 3.134!
        '
        'TextBox19
        '
        Me.TextBox19.CanShrink = True
        Me.TextBox19.Height = 0.1875!
        Me.TextBox19.Left = 0!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Style = "font-size: 11pt"
        Me.TextBox19.Text = "Attachments"
        Me.TextBox19.Top = 1.146667!
        Me.TextBox19.Width = 1.823!
        '
        'TextBox20
        '
        Me.TextBox20.CanShrink = True
        Me.TextBox20.Height = 0.1875!
        Me.TextBox20.Left = 1.846!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Style = "font-size: 11pt; ddo-char-set: 1"
        Me.TextBox20.Text = Nothing
        Me.TextBox20.Top = 1.138667!
        Me.TextBox20.Width = 3.134!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Image1, Me.lblTitle})
        Me.PageHeader.Height = 1.290972!
        Me.PageHeader.Name = "PageHeader"
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Height = 0.875!
        Me.Image1.HyperLink = Nothing
        Me.Image1.Left = 0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0!
        Me.Image1.Width = 5.546875!
        '
        'lblTitle
        '
        Me.lblTitle.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ExtraThickSolid
        Me.lblTitle.Height = 0.3125!
        Me.lblTitle.HyperLink = Nothing
        Me.lblTitle.Left = 0!
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Style = "font-size: 14pt; font-weight: bold; text-align: left; vertical-align: top"
        Me.lblTitle.Text = "Project Request"
        Me.lblTitle.Top = 0.96875!
        Me.lblTitle.Width = 7.5!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field5, Me.Field6, Me.Label23, Me.Label24, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.2708335!
        Me.PageFooter.Name = "PageFooter"
        '
        'Field5
        '
        Me.Field5.Height = 0.1875!
        Me.Field5.Left = 0.6!
        Me.Field5.Name = "Field5"
        Me.Field5.Style = "font-size: 7pt; text-align: right"
        Me.Field5.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.Field5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.Field5.Text = "#"
        Me.Field5.Top = 0.031!
        Me.Field5.Width = 0.6875!
        '
        'Field6
        '
        Me.Field6.Height = 0.1875!
        Me.Field6.Left = 1.912!
        Me.Field6.Name = "Field6"
        Me.Field6.Style = "font-size: 7pt"
        Me.Field6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.Field6.Text = "m"
        Me.Field6.Top = 0.031!
        Me.Field6.Width = 0.9375!
        '
        'Label23
        '
        Me.Label23.Height = 0.1875!
        Me.Label23.HyperLink = Nothing
        Me.Label23.Left = 0.0625!
        Me.Label23.Name = "Label23"
        Me.Label23.Style = "font-size: 7pt"
        Me.Label23.Text = "Page:"
        Me.Label23.Top = 0.03125!
        Me.Label23.Width = 0.375!
        '
        'Label24
        '
        Me.Label24.Height = 0.1875!
        Me.Label24.HyperLink = Nothing
        Me.Label24.Left = 1.408!
        Me.Label24.Name = "Label24"
        Me.Label24.Style = "font-size: 7pt"
        Me.Label24.Text = "Of"
        Me.Label24.Top = 0.031!
        Me.Label24.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.188!
        Me.txtDatePrinted.Left = 4.875!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.031!
        Me.txtDatePrinted.Width = 2.625!
        '
        'TextBox21
        '
        Me.TextBox21.CanShrink = True
        Me.TextBox21.Height = 0.1875!
        Me.TextBox21.Left = 0!
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.Style = "font-size: 11pt"
        Me.TextBox21.Text = "Campaign Name"
        Me.TextBox21.Top = 1.542!
        Me.TextBox21.Width = 1.823!
        '
        'TextBox22
        '
        Me.TextBox22.DataField = "CampaignName"
        Me.TextBox22.Height = 0.1875!
        Me.TextBox22.Left = 1.846!
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.Style = "font-size: 11pt; ddo-char-set: 1"
        Me.TextBox22.Text = Nothing
        Me.TextBox22.Top = 1.542!
        Me.TextBox22.Width = 3.134!
        '
        'rptProjectRequest
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.5!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Runs for each detail record and builds two fresh subreport instances. The custom-field query
    ''' runs only for a positive key. The spec-sheet query always runs. Its page-break and
    ''' group-header settings come from the first query's outcome and from the record's
    ''' PrintSpecOnSeparatePages flag.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format

        ' Holds a Long key despite the string-style prefix. The value is taken with CLng from the
        ' CustomFieldKey field.
        Dim strCustomKey As Long
        Dim srep As New rptProjectRequestCF
        ' A single DAL object serves both stored-procedure calls. Its parameters are cleared
        ' before each call so the first call's parameters do not carry into the second.
        Dim objCF As New DAL
        ' Takes the value 0 when the custom-field subreport is shown and 1 otherwise, following
        ' the branch comments. It is copied into the spec subreport's Detail.NewPage.
        Dim intPageBreak As Integer

        'Display Custom Fields
        strCustomKey = CLng(Fields("CustomFieldKey").Value)

        'Did the report set return a Custom field set key?
        If strCustomKey > 0 Then
            ' Clears the parameters, passes the key and a print mode of 1, and loads the rows of
            ' spCF_GetFieldData as a DataView for the subreport.
            objCF.RemoveParameters(False)
            objCF.AddParameter("@ObjectFieldSetKey", strCustomKey)
            objCF.AddParameter("@PrintMode", 1)
            srep.DataSource = objCF.ExecuteDataView("spCF_GetFieldData")


            ' A query that returns no rows hides the custom-field subreport, the same as having no
            ' key.
            If srep.DataSource.Count > 0 Then

                srCF.Report = srep
                srCF.Visible = True
                ' the spec sheet will not need to page break
                intPageBreak = 0
            Else
                srCF.Visible = False
                ' The spec sheet will need to page break
                intPageBreak = 1

            End If
        Else
            ' A key of zero or less skips the query entirely. The subreport is hidden and the spec
            ' sheet gets a page break of 1.
            srCF.Visible = False
            intPageBreak = 1
        End If

        'Spec Sheet sub report--
        Dim rpt As New rptProjectRequestSpec

        ' Reusing objCF makes this clear necessary; without it, @ObjectFieldSetKey and @PrintMode
        ' would also be sent to sptSpecSheetGetList.
        objCF.RemoveParameters(False)
        objCF.AddParameter("@Entity", "ProjectRequest")
        ' The record's RequestKey value is passed through unconverted, together with the fixed
        ' entity name "ProjectRequest".
        objCF.AddParameter("@EntityKey", Fields("RequestKey").Value)
        rpt.DataSource = objCF.ExecuteDataView("sptSpecSheetGetList")

        ' Example: a record with CustomFieldKey 0 leaves intPageBreak at 1, so the spec sheet's
        ' detail gets NewPage = 1. A record whose custom fields return rows sets it to 0.
        rpt.Detail.NewPage = intPageBreak

        ' OverrideNull turns a null into 0, so the spec group header is shown only when the flag
        ' is exactly 1.
        If OverrideNull(Fields("PrintSpecOnSeparatePages").Value, 0) = 1 Then
            rpt.GroupHeader1.Visible = True

        Else
            rpt.GroupHeader1.Visible = False

        End If

        ' Visibility here depends on objCF.Populated after the spec query. The custom-field branch
        ' above counts DataView rows instead.
        If objCF.Populated Then
            srSpecs.Report = rpt
            srSpecs.Visible = True
        Else
            srSpecs.Visible = False
        End If


        ' Drops the local references. srCF and srSpecs keep holding the reports that were assigned
        ' to them.
        objCF = Nothing
        srep = Nothing
        rpt = Nothing
    End Sub

    ''' <summary>
    ''' Compacts the detail band before any records print, hides rows for empty values, and tracks
    ''' two bottoms. Each Visible and Top change made here holds for the whole run. When
    ''' DisplayProjectFields is 0 or null, project name, campaign, client project number and
    ''' description are hidden whatever their values. Otherwise each row is checked on its own.
    ''' </summary>
    Private Sub rptProjectRequest_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        ' ctltop is the bottom of the lowest visible left-column row, and ctltopDate is the bottom
        ' of the lowest visible date row. Both start at the top of their column, so a column with
        ' nothing shown adds no height.
        Dim ctltop As Double
        Dim ctltopDate As Double

        ' An empty string goes to setLogo. Only lblTitle.Top moves when there is no logo; the
        ' header's CanShrink is set in the layout.
        setLogo(Image1, "")
        If Image1.Height = 0 Then
            lblTitle.Top = 0
        End If

        If OverrideNull(Fields("DisplayProjectFields").Value, 0) = 0 Then
            'get the top position of TextBox6
            ctltop = TextBox6.Top
            ' This begins the pattern used for every row. An empty value hides the pair and gives
            ' the next pair this pair's Top. Otherwise the next pair goes directly below it.
            ' Example: an empty CompanyName puts TextBox14 at 0.0695, while a filled one puts it
            ' at 0.0695 + 0.18 = 0.2495.
            If OverrideNull(Fields("CompanyName").Value, "").Length = 0 Then
                TextBox6.Visible = False
                TextBox7.Visible = False

                'move the next row up into the position of the hidden one
                '(This process is applied to all elements in the list, since if the element does not exists, it is not displayed, and empty spaces are generated when grouped
                TextBox8.Top = TextBox6.Top
                TextBox14.Top = TextBox7.Top
            Else
                'Only if they exist in data, (are Visible =True)    
                TextBox8.Top = TextBox7.Top + TextBox7.Height
                TextBox14.Top = TextBox7.Top + TextBox7.Height
                'bottom of the rows shown so far
                ctltop = TextBox6.Top + TextBox6.Height
            End If
            'If "RequestId" field is empty, does not display it 
            If OverrideNull(Fields("RequestID").Value, "").Length = 0 Then
                TextBox8.Visible = False
                TextBox14.Visible = False
                ' The moves chain. If CompanyName and RequestID are both empty, TextBox8 has
                ' already been moved to 0.07, so TextBox9 lands there too.
                TextBox9.Top = TextBox8.Top
                TextBox15.Top = TextBox14.Top
            Else
                TextBox9.Top = TextBox14.Top + TextBox14.Height
                TextBox15.Top = TextBox14.Top + TextBox14.Height
                'bottom of the rows shown so far
                ctltop = TextBox8.Top + TextBox8.Height
            End If
            'If "RequestedBy" field is empty, does not display it
            If OverrideNull(Fields("RequestedBy").Value, "").Length = 0 Then
                TextBox9.Visible = False
                TextBox15.Visible = False

                ' In this layout, RequestedBy is followed by the Attachments row, because the
                ' project rows below it are hidden.
                TextBox19.Top = TextBox9.Top
                TextBox20.Top = TextBox15.Top
            Else
                TextBox19.Top = TextBox15.Top + TextBox15.Height
                TextBox20.Top = TextBox15.Top + TextBox15.Height
                'bottom of the rows shown so far
                ctltop = TextBox9.Top + TextBox9.Height
            End If

            ' When the attachments are empty, TextBox3/13 take the Requested By row's position.
            ' They are hidden a few lines further down, so this only feeds the chain of moves that
            ' follows.
            If OverrideNull(listAttachments, "").Length = 0 Then
                TextBox19.Visible = False
                TextBox20.Visible = False
                TextBox3.Top = TextBox9.Top
                TextBox13.Top = TextBox15.Top
            Else
                ' Attachments is the only value box filled from code, not from a data field.
                TextBox20.Value = listAttachments
                ctltop = TextBox20.Top + TextBox20.Height
            End If

            'Project name, campaign, client's project number and description are not shown
            TextBox3.Visible = False
            TextBox13.Visible = False
            ' Each hidden row hands its Top to the next row, keeping the chain consistent down to
            ' the description.
            TextBox21.Top = TextBox3.Top
            TextBox22.Top = TextBox13.Top

            TextBox21.Visible = False
            TextBox22.Visible = False
            TextBox1.Top = TextBox21.Top
            TextBox5.Top = TextBox22.Top
            TextBox4.Visible = False
            TextBox18.Visible = False

            '  Hide and allocate the space to textbox4 and 18 (DESCRIPTION)

            TextBox4.Height = 0
            ' Setting the heights to zero lets the description rows take up no space in the band,
            ' which can shrink.
            TextBox18.Height = 0

            TextBox1.Visible = False
            TextBox5.Visible = False
            TextBox4.Top = TextBox1.Top
            TextBox18.Top = TextBox5.Top

            'change the position of labels and fields of the two dates    
            ctltopDate = TextBox10.Top
            ' The date column repeats the pattern from TextBox10.Top (0.0623). Example: DateAdded
            ' empty and DateCompleted filled moves 11/17 up to 0.0623 and sets ctltopDate to
            ' 0.0623 + 0.1875 = 0.2498.
            If OverrideNull(Fields("DateAdded").Value, "").Length = 0 Then

                TextBox10.Visible = False
                TextBox16.Visible = False

                TextBox11.Top = TextBox10.Top

                'Position the TextBox17 control (Actual Value) with respect to the textBox11 (label)
                TextBox17.Top = TextBox16.Top
            Else
                'Its position
                ctltopDate = TextBox10.Top + TextBox10.Height


            End If
            'change the position of labels and fields of the two dates    
            If OverrideNull(Fields("DateCompleted").Value, "").Length = 0 Then
                TextBox11.Visible = False
                TextBox17.Visible = False


                'Position the TextBox2 control (label) with respect to the previous control
                TextBox2.Top = TextBox11.Top

                'Position the TextBox12 control (Actual Value) with respect to the TextBox2 (label)
                TextBox12.Top = TextBox17.Top
            Else

                'Its position
                ctltopDate = TextBox11.Top + TextBox11.Height

            End If
            'Project Due Date
            If OverrideNull(Fields("DueDate").Value, "").Length = 0 Then
                ' Due date is the last date row, so nothing moves up after it. Its height is
                ' zeroed instead.
                TextBox2.Visible = False
                TextBox12.Visible = False

                TextBox2.Height = 0
                TextBox12.Height = 0

            Else
                ctltopDate = TextBox2.Top + TextBox2.Height
            End If
        Else
            'get the top position of TextBox6
            ctltop = TextBox6.Top
            ' This is the same client, request ID and requested-by sequence as above, but here
            ' RequestedBy is followed by the project name row.
            If OverrideNull(Fields("CompanyName").Value, "").Length = 0 Then
                TextBox6.Visible = False
                TextBox7.Visible = False

                'move the next row up into the position of the hidden one
                '(This process is applied to all elements in the list, since if the element does not exists, it is not displayed, and empty spaces are generated when grouped
                TextBox8.Top = TextBox6.Top
                TextBox14.Top = TextBox7.Top
            Else
                'Only if they exist in data, (are Visible =True)    
                TextBox8.Top = TextBox7.Top + TextBox7.Height
                TextBox14.Top = TextBox7.Top + TextBox7.Height
                'bottom of the rows shown so far
                ctltop = TextBox6.Top + TextBox6.Height
            End If
            'If "RequestId" field is empty, does not display it 
            If OverrideNull(Fields("RequestID").Value, "").Length = 0 Then
                TextBox8.Visible = False
                TextBox14.Visible = False
                TextBox9.Top = TextBox8.Top
                TextBox15.Top = TextBox14.Top
            Else
                TextBox9.Top = TextBox14.Top + TextBox14.Height
                TextBox15.Top = TextBox14.Top + TextBox14.Height
                'bottom of the rows shown so far
                ctltop = TextBox8.Top + TextBox8.Height
            End If
            'If "RequestedBy" field is empty, does not display it
            If OverrideNull(Fields("RequestedBy").Value, "").Length = 0 Then
                TextBox9.Visible = False
                TextBox15.Visible = False

                TextBox3.Top = TextBox9.Top
                TextBox13.Top = TextBox15.Top
            Else
                TextBox3.Top = TextBox15.Top + TextBox15.Height
                TextBox13.Top = TextBox15.Top + TextBox15.Height
                'bottom of the rows shown so far
                ctltop = TextBox9.Top + TextBox9.Height
            End If

            ' The project name row (3/13) is shown from the Subject field.
            If OverrideNull(Fields("Subject").Value, "").Length = 0 Then
                TextBox3.Visible = False
                TextBox13.Visible = False
                TextBox21.Top = TextBox3.Top
                TextBox22.Top = TextBox13.Top
            Else
                TextBox21.Top = TextBox13.Top + TextBox13.Height
                TextBox22.Top = TextBox13.Top + TextBox13.Height
                'bottom of the rows shown so far
                ctltop = TextBox3.Top + TextBox3.Height
            End If
            'If "campaign" field is empty, does not display it
            If OverrideNull(Fields("CampaignName").Value, "").Length = 0 Then
                TextBox21.Visible = False
                TextBox22.Visible = False

                TextBox1.Top = TextBox21.Top
                TextBox5.Top = TextBox22.Top
            Else
                TextBox1.Top = TextBox22.Top + TextBox22.Height
                TextBox5.Top = TextBox22.Top + TextBox22.Height
                'bottom of the rows shown so far
                ctltop = TextBox21.Top + TextBox21.Height
            End If

            ' A DisplayClientProjNbr of 0 or null hides this row whatever ClientProjectNumber
            ' holds. Both hidden paths hand the row's Top to the Attachments pair.
            If OverrideNull(Fields("DisplayClientProjNbr").Value, 0) = 0 Then
                TextBox1.Visible = False
                TextBox5.Visible = False
                TextBox19.Top = TextBox1.Top
                TextBox20.Top = TextBox5.Top
            Else
                If OverrideNull(Fields("ClientProjectNumber").Value, "").Length = 0 Then
                    TextBox1.Visible = False
                    TextBox5.Visible = False
                    TextBox19.Top = TextBox1.Top
                    TextBox20.Top = TextBox5.Top
                Else
                    TextBox19.Top = TextBox5.Top + TextBox5.Height
                    TextBox20.Top = TextBox5.Top + TextBox5.Height
                    'bottom of the rows shown so far
                    ctltop = TextBox1.Top + TextBox1.Height
                End If
            End If

            ' When attachments are shown, description is placed directly below them. Otherwise
            ' description takes the Attachments row's position.
            If OverrideNull(listAttachments, "").Length = 0 Then
                TextBox19.Visible = False
                TextBox20.Visible = False
                TextBox4.Top = TextBox19.Top
                TextBox18.Top = TextBox20.Top
            Else
                TextBox20.Value = listAttachments
                TextBox4.Top = TextBox20.Top + TextBox20.Height
                TextBox18.Top = TextBox20.Top + TextBox20.Height
                'bottom of the rows shown so far
                ctltop = TextBox19.Top + TextBox19.Height
            End If

            'Project Description field
            If OverrideNull(Fields("ProjectDescription").Value, "").Length = 0 Then
                TextBox4.Visible = False
                TextBox18.Visible = False
                '  Hide and allocate the space to TextBox4 and 18 (DESCRIPTION)
                TextBox4.Height = 0
                TextBox18.Height = 0
            Else
                ' A visible description makes its label's bottom the final left-column bottom.
                ctltop = TextBox4.Top + TextBox4.Height
            End If

            'change the position of labels and fields of the two dates    
            ctltopDate = TextBox10.Top
            ' The date column is handled exactly as in the compact layout.
            If OverrideNull(Fields("DateAdded").Value, "").Length = 0 Then

                TextBox10.Visible = False
                TextBox16.Visible = False

                TextBox11.Top = TextBox10.Top

                'Position the TextBox17 control (Actual Value) with respect to the textBox11 (label)
                TextBox17.Top = TextBox16.Top
            Else
                'Its position
                ctltopDate = TextBox10.Top + TextBox10.Height
            End If
            'change the position of labels and fields of the two dates    
            If OverrideNull(Fields("DateCompleted").Value, "").Length = 0 Then
                TextBox11.Visible = False
                TextBox17.Visible = False


                'Position the TextBox2 control (label) with respect to the previous control
                TextBox2.Top = TextBox11.Top

                'Position the TextBox12 control (Actual Value) with respect to the TextBox2 (label)
                TextBox12.Top = TextBox17.Top
            Else
                'Its position
                ctltopDate = TextBox11.Top + TextBox11.Height
            End If
            'Project Due Date
            If OverrideNull(Fields("DueDate").Value, "").Length = 0 Then
                TextBox2.Visible = False
                TextBox12.Visible = False

                TextBox2.Height = 0
                TextBox12.Height = 0

            Else
                ctltopDate = TextBox2.Top + TextBox2.Height
            End If
        End If

        ' The subreports start 0.1 below the lower column, and the spec sheet starts 0.15 below
        ' the custom fields. Example: ctltop 1.2 and ctltopDate 0.68 give srCF.Top 1.3 and
        ' srSpecs.Top 1.45. When the two bottoms are equal, the Else branch gives the same result.
        If ctltopDate > ctltop Then
            srCF.Top = (ctltopDate + 0.1)
            srSpecs.Top = srCF.Top + (0.15)
        Else
            srCF.Top = ctltop + (0.1)
            srSpecs.Top = srCF.Top + (0.15)
        End If

    End Sub

End Class
End Namespace
