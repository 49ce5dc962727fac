' Prints one accounts receivable statement per client with ActiveReports: company and billing
' addresses, one line per open invoice, subtotals per inner group, and an aging footer.
' ReportStart sets up the layout once. It either uses a stored invoice template, where
' GetTemplateSettings fills the member fields and row and then CustomizeInvoice and SetStyles
' apply them, or it uses the company fields in the data. For each client, InvoiceHeader_Format
' rebuilds the billing block and Detail_Format adds each row's Period0 to Period3 into the shared
' Days fields. InvoiceFooter_Format then prints and clears those fields, so the footer must format
' after that client's detail rows.
Imports GrapeCity.ActiveReports
Imports System.Drawing
Imports System.Collections.Generic
Imports System.ComponentModel
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
    ''' <summary>
    ''' Customer statement report. InvoiceHeader groups on ClientKey and InvoiceFooter forces a new
    ''' page after each client, so every client gets its own page set. GroupHeader1 groups inside
    ''' it, on ClientKey or ProjectKey.
    ''' </summary>
    Public Class rptARStatement
        Inherits ActiveReportBase

        ''' <summary>
        ''' Zero means no template. Any value above zero makes ReportStart load the template and
        ''' reposition the header, so set it before the report runs.
        ''' </summary>
        Dim mlInvoiceTemplateKey As Long = 0
        ''' <summary>
        ''' Filled only by GetTemplateSettings. InvoiceFooter_Format copies it into txtFooterComment
        ''' and replaces the designer text "Field8", so without a template that box gets no text
        ''' from here.
        ''' </summary>
        Dim msFooterMessage As String
        ''' <summary>
        ''' Logo position and size in inches from the template. They are applied to Image1 only when
        ''' a custom logo file is found.
        ''' </summary>
        Dim mdLogoTop As Double
        Dim mdLogoLeft As Double
        Dim mdLogoHeight As Double
        Dim mdLogoWidth As Double
        Dim mbHideCompanyName As Boolean
        ''' <summary>
        ''' Company block geometry in inches, applied to txtAddress by CustomizeInvoice.
        ''' </summary>
        Dim mdCompanyAddressTop As Double
        Dim mdCompanyAddressLeft As Double
        Dim mdCompanyAddressWidth As Double
        ''' <summary>
        ''' Billing block geometry in inches, applied to txtBillingAddress by CustomizeInvoice. The
        ''' block's height stays at its designer value.
        ''' </summary>
        Dim mdClientAddressTop As Double
        Dim mdClientAddressLeft As Double
        Dim mdClientAddressWidth As Double
        ''' <summary>
        ''' When a template row is found, GetTemplateSettings overwrites this flag and the phone and
        ''' fax values, so values set by the caller only last when no template applies.
        ''' </summary>
        Public miAddPhoneFaxToAddress As Integer
        ''' <summary>
        ''' Read only by CustomizeInvoice, so without a template these values never reach the
        ''' printed address.
        ''' </summary>
        Public msPhone As String = ""
        Public msFax As String = ""
        ''' <summary>
        ''' Company address text from the template's T-prefixed columns. CustomizeInvoice prints it
        ''' in place of the Address1 to Country fields that the untemplated path uses.
        ''' </summary>
        Dim msAddress As String = ""
        ''' <summary>
        ''' Only 1 makes CustomizeInvoice look for the logo file. Any other value hides Image1.
        ''' </summary>
        Dim miCustomLogo As Integer
        ''' <summary>
        ''' Heading position in inches. It is applied to lblInvoiceHeading only when msInvoiceLabel
        ''' is non-empty.
        ''' </summary>
        Dim mdLabelTop As Double
        Dim mdLabelLeft As Double
        Dim mdLabelWidth As Double
        Dim msInvoiceLabel As String
        ''' <summary>
        ''' Heading text color, set on lblInvoiceHeading together with the label text.
        ''' </summary>
        Dim msInvoiceNameFontColor As Color
        ''' <summary>
        ''' Holds a font size despite the l prefix, as do mlHeaderFontSize and mlDetailFontSize.
        ''' </summary>
        Dim mlInvoiceLabelSize As Single
        Dim msFontName As String
        Dim mlHeaderFontSize As Single
        Dim mlDetailFontSize As Single
        ''' <summary>
        ''' Only 1 makes CustomizeInvoice hide the four page-number controls. Without a template
        ''' they keep their designer visibility.
        ''' </summary>
        Dim miHidePageNumbers As Short
        ''' <summary>
        ''' Template row fetched by GetTemplateSettings. SetStyles reads it and is reached only
        ''' after a populated fetch, because an empty fetch sets the key to 0 and CustomizeInvoice
        ''' is skipped.
        ''' </summary>
        Dim row As DataRow
        ''' <summary>
        ''' Running aging totals for the current client. Detail_Format adds to them and
        ''' InvoiceFooter_Format prints and zeroes them. Days1 holds the data field Period0, Days2
        ''' holds Period1, and so on, one index lower.
        ''' </summary>
        Dim Days1 As Double
        Dim Days2 As Double
        Dim Days3 As Double
        Dim Days4 As Double
        Public DetailType As Short = 1
        ''' <summary>
        ''' Only 1 switches the inner group to ProjectKey. Any other value keeps it on ClientKey.
        ''' </summary>
        Public miGroupByProject As Integer = 0
        ''' <summary>
        ''' Copied into the footer date box each time a client header formats, so every client shows
        ''' the same as-of date.
        ''' </summary>
        Public msAsOfDate As String = ""
        ''' <summary>
        ''' Day limits used only for the bucket captions. The amounts come from the data fields
        ''' Period0..Period3. With 30, 60 and 90 the captions read "&lt; 30 Days", "30 to 60 Days",
        ''' "60 to 90 Days" and "Over 90 Days".
        ''' </summary>
        Public Period1 As Integer
        Public Period2 As Integer
        Public Period3 As Integer
        Public msForeignCurrencyID As String = ""
        ''' <summary>
        ''' When True, ReportStart calls removeCurrencyFormats on the whole report after the project
        ''' fields are chosen.
        ''' </summary>
        Public mbRemoveCurrencyFormats As Boolean
        ''' <summary>
        ''' Chooses ProjCampFullName over ProjCamp for both project boxes, whichever grouping is in
        ''' use.
        ''' </summary>
        Public mbShowProjectName As Boolean
        Dim d As New GALTEVIO.Framework.DAL
        Dim f As New GALTEVIO.Framework.Functions
        ''' <summary>
        ''' Logo picture in InvoiceHeader. In this class only CustomizeInvoice loads an image into
        ''' it.
        ''' </summary>
        Public WithEvents Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
        Private WithEvents lblInvoiceHeading As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtProjNbrNm As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        Private WithEvents InvoiceHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        ''' <summary>
        ''' Inner group. Its RepeatStyle of OnPage reprints the column captions on each page the
        ''' group spans, and the GroupFooter1 subtotals sum over this group.
        ''' </summary>
        Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents InvoiceFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtBillingAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtProject As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtFooterComment As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Aging bucket captions, filled from Period1 to Period3 in InvoiceFooter_Format. The
        ''' txtAging boxes sit under them column by column and show the Days totals.
        ''' </summary>
        Private TxtFirstPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TxtSecondPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtThirdPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtFourthPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtAging1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtAging2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtAging3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtAging4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' As-of caption and value in InvoiceFooter. txtAsOfDate is refilled from msAsOfDate each
        ''' time InvoiceHeader formats.
        ''' </summary>
        Private lblAsOfDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtAsOfDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The page number is a running page count over the InvoiceHeader group, and lblPage4 is
        ''' that group's page count, so "Page: # of m" restarts for each client.
        ''' </summary>
        Private lblPage2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblPage4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblPage1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblPage3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing

        Public Sub New()
            ' The base constructor runs first, then InitializeComponent creates the controls, so
            ' they exist before loadLanguage applies captions by control name.
            MyBase.New()
            InitializeComponent()
            ' Keys in this table are control names and must match the fields declared above.
            ' Renaming a control without renaming its key loses its caption.
            loadLanguage("{'txtAging4':{},'TextBox8':{'FR':'Montant facturé','stringKey':33714,'text':'Amount Billed','ES':'Importe facturado','DE':'Betrag in Rechnung gestellt'},'txtProject':{'stringKey':33715,'text':' '},'lblAsOfDate':{'FR':'À partir de','stringKey':33716,'text':'As of','ES':'A partir de','DE':'Ab'},'txtProjNbrNm':{'stringKey':33715,'text':' '},'txtBillingAddress':{},'txtAsOfDate':{},'txtThirdPeriod':{},'txtFourthPeriod':{},'lblPage4':{'FR':'M','stringKey':33717,'text':'m','ES':'M','DE':'M'},'TxtFirstPeriod':{},'TextBox18':{'stringKey':33715,'text':' '},'TextBox7':{'FR':'Numéro de facture','stringKey':33718,'text':'Invoice Number','ES':'Número de factura','DE':'Rechnungsnummer'},'TextBox14':{'stringKey':33715,'text':' '},'TxtSecondPeriod':{},'TextBox16':{'stringKey':33715,'text':' '},'TextBox17':{'stringKey':33715,'text':' '},'TextBox10':{'FR':'Date d’échéance','stringKey':33719,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'TextBox11':{'stringKey':33715,'text':' '},'TextBox20':{'FR':'Contact','stringKey':33720,'text':'Contact','ES':'Contacto','DE':'Kontakt'},'TextBox13':{'stringKey':33715,'text':' '},'TextBox22':{'stringKey':33715,'text':' '},'lblInvoiceHeading':{'FR':'Déclaration','stringKey':33726,'text':'Statement','ES':'Declaración','DE':'Anweisung'},'TextBox5':{'FR':'Date de la facture','stringKey':33721,'text':'Invoice Date','ES':'Fecha de la factura','DE':'Rechnungsdatum'},'TextBox6':{'FR':'Jours vieux','stringKey':33722,'text':'Days Old','ES':'Días De Edad','DE':'Days Old'},'TextBox12':{'stringKey':33715,'text':' '},'lblPage2':{'FR':'#','stringKey':33723,'text':'#','ES':'#','DE':'#'},'txtFooterComment':{'FR':'Champ8','stringKey':33724,'text':'Field8','ES':'Field8','DE':'Feld8'},'TextBox15':{'stringKey':33715,'text':' '},'txtAddress':{},'TextBox9':{'FR':'Montant ouvert','stringKey':33725,'text':'Open Amount','ES':'Importe abierto','DE':'Offener Betrag'},'txtAging3':{},'txtAging2':{},'txtAging1':{}}")
        End Sub

        Private Sub InitializeComponent()
            Dim ds As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptARStatement))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
            Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtProjNbrNm = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
            Me.lblPage2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblPage4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblPage1 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblPage3 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.InvoiceHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtBillingAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture
            Me.lblInvoiceHeading = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.InvoiceFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.txtFooterComment = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TxtFirstPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TxtSecondPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtThirdPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtFourthPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtAging1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtAging2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtAging3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtAging4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblAsOfDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtAsOfDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtProjNbrNm, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtBillingAddress, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblInvoiceHeading, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtFooterComment, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TxtFirstPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TxtSecondPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtThirdPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtFourthPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAging1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAging2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAging3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAging4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblAsOfDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAsOfDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtProject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox11, Me.TextBox12, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox16, Me.TextBox22, Me.txtProjNbrNm})
            Me.Detail.Height = 0.3659722!
            Me.Detail.Name = "Detail"
            '
            'TextBox11
            '
            Me.TextBox11.ClassName = "DetailLine"
            Me.TextBox11.DataField = "InvoiceDate"
            Me.TextBox11.Height = 0.1875!
            Me.TextBox11.Left = 0.0!
            Me.TextBox11.Name = "TextBox11"
            Me.TextBox11.OutputFormat = "d"
            Me.TextBox11.Style = "text-align: center; vertical-align: middle"
            Me.TextBox11.Text = " "
            Me.TextBox11.Top = 0.0!
            Me.TextBox11.Width = 0.8!
            '
            'TextBox12
            '
            Me.TextBox12.ClassName = "DetailLine"
            Me.TextBox12.DataField = "Days"
            Me.TextBox12.Height = 0.1875!
            Me.TextBox12.Left = 1.61!
            Me.TextBox12.Name = "TextBox12"
            Me.TextBox12.OutputFormat = "g"
            Me.TextBox12.Style = "text-align: center; vertical-align: middle"
            Me.TextBox12.Text = " "
            Me.TextBox12.Top = 0.0!
            Me.TextBox12.Width = 0.6000001!
            '
            'TextBox13
            '
            Me.TextBox13.ClassName = "DetailLine"
            Me.TextBox13.DataField = "InvoiceNumber"
            Me.TextBox13.Height = 0.1875!
            Me.TextBox13.Left = 2.21!
            Me.TextBox13.Name = "TextBox13"
            Me.TextBox13.Style = "text-align: center; vertical-align: middle"
            Me.TextBox13.Text = " "
            Me.TextBox13.Top = 0.0!
            Me.TextBox13.Width = 1.019!
            '
            'TextBox14
            '
            Me.TextBox14.ClassName = "DetailLine"
            Me.TextBox14.DataField = "BilledAmount"
            Me.TextBox14.Height = 0.1875!
            Me.TextBox14.Left = 5.5!
            Me.TextBox14.Name = "TextBox14"
            Me.TextBox14.OutputFormat = "c"
            Me.TextBox14.Style = "text-align: right; vertical-align: middle"
            Me.TextBox14.Text = " "
            Me.TextBox14.Top = 0.0!
            Me.TextBox14.Width = 1.0!
            '
            'TextBox15
            '
            Me.TextBox15.ClassName = "DetailLine"
            Me.TextBox15.DataField = "OpenAmount"
            Me.TextBox15.Height = 0.1875!
            Me.TextBox15.Left = 6.5!
            Me.TextBox15.Name = "TextBox15"
            Me.TextBox15.OutputFormat = "c"
            Me.TextBox15.Style = "text-align: right; vertical-align: middle"
            Me.TextBox15.Text = " "
            Me.TextBox15.Top = 0.0!
            Me.TextBox15.Width = 1.0!
            '
            'TextBox16
            '
            Me.TextBox16.ClassName = "DetailLine"
            Me.TextBox16.DataField = "DueDate"
            Me.TextBox16.Height = 0.1875!
            Me.TextBox16.Left = 0.8100001!
            Me.TextBox16.Name = "TextBox16"
            Me.TextBox16.OutputFormat = "d"
            Me.TextBox16.Style = "text-align: center; vertical-align: middle"
            Me.TextBox16.Text = " "
            Me.TextBox16.Top = 0.0!
            Me.TextBox16.Width = 0.8!
            '
            'TextBox22
            '
            Me.TextBox22.ClassName = "DetailLine"
            Me.TextBox22.DataField = "ContactName"
            Me.TextBox22.Height = 0.1875!
            Me.TextBox22.Left = 3.229!
            Me.TextBox22.Name = "TextBox22"
            Me.TextBox22.Style = "text-align: left; vertical-align: middle"
            Me.TextBox22.Text = " "
            Me.TextBox22.Top = 0.0!
            Me.TextBox22.Width = 2.271!
            '
            'txtProjNbrNm
            '
            Me.txtProjNbrNm.ClassName = "DetailLine"
            Me.txtProjNbrNm.DataField = "ProjCamp"
            Me.txtProjNbrNm.Height = 0.1875!
            Me.txtProjNbrNm.Left = 0.0!
            Me.txtProjNbrNm.Name = "txtProjNbrNm"
            Me.txtProjNbrNm.Style = "text-align: left; vertical-align: middle"
            Me.txtProjNbrNm.Text = " "
            Me.txtProjNbrNm.Top = 0.187!
            Me.txtProjNbrNm.Width = 7.2!
            '
            'ReportHeader
            '
            Me.ReportHeader.Height = 0.0!
            Me.ReportHeader.Name = "ReportHeader"
            '
            'ReportFooter
            '
            Me.ReportFooter.Height = 0.0!
            Me.ReportFooter.Name = "ReportFooter"
            '
            'PageHeader
            '
            Me.PageHeader.Height = 0.0!
            Me.PageHeader.Name = "PageHeader"
            '
            'PageFooter
            '
            Me.PageFooter.CanShrink = True
            Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblPage2, Me.lblPage4, Me.lblPage1, Me.lblPage3})
            Me.PageFooter.Height = 0.2291667!
            Me.PageFooter.Name = "PageFooter"
            '
            'lblPage2
            '
            Me.lblPage2.Height = 0.15625!
            Me.lblPage2.Left = 0.32!
            Me.lblPage2.Name = "lblPage2"
            Me.lblPage2.Style = "font-size: 8pt; text-align: left; vertical-align: bottom"
            Me.lblPage2.SummaryGroup = "InvoiceHeader"
            Me.lblPage2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.lblPage2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.lblPage2.Text = "#"
            Me.lblPage2.Top = 0.031!
            Me.lblPage2.Width = 0.241!
            '
            'lblPage4
            '
            Me.lblPage4.Height = 0.15625!
            Me.lblPage4.Left = 0.693!
            Me.lblPage4.Name = "lblPage4"
            Me.lblPage4.Style = "font-size: 8pt; vertical-align: bottom"
            Me.lblPage4.SummaryFunc = GrapeCity.ActiveReports.SectionReportModel.SummaryFunc.Count
            Me.lblPage4.SummaryGroup = "InvoiceHeader"
            Me.lblPage4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.lblPage4.Text = "m"
            Me.lblPage4.Top = 0.031!
            Me.lblPage4.Width = 0.2410001!
            '
            'lblPage1
            '
            Me.lblPage1.Height = 0.15625!
            Me.lblPage1.HyperLink = Nothing
            Me.lblPage1.Left = 0.0!
            Me.lblPage1.Name = "lblPage1"
            Me.lblPage1.Style = "font-size: 8pt"
            Me.lblPage1.Text = "Page:"
            Me.lblPage1.Top = 0.03125!
            Me.lblPage1.Width = 0.3195!
            '
            'lblPage3
            '
            Me.lblPage3.Height = 0.15625!
            Me.lblPage3.HyperLink = Nothing
            Me.lblPage3.Left = 0.561!
            Me.lblPage3.Name = "lblPage3"
            Me.lblPage3.Style = "font-size: 8pt; text-align: left; vertical-align: bottom"
            Me.lblPage3.Text = "of"
            Me.lblPage3.Top = 0.031!
            Me.lblPage3.Width = 0.132!
            '
            'InvoiceHeader
            '
            Me.InvoiceHeader.CanShrink = True
            Me.InvoiceHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAddress, Me.txtBillingAddress, Me.Image1, Me.lblInvoiceHeading})
            Me.InvoiceHeader.DataField = "ClientKey"
            Me.InvoiceHeader.Height = 2.28125!
            Me.InvoiceHeader.Name = "InvoiceHeader"
            '
            'txtAddress
            '
            Me.txtAddress.CanShrink = True
            Me.txtAddress.ClassName = "Address"
            Me.txtAddress.Height = 0.875!
            Me.txtAddress.Left = 4.938!
            Me.txtAddress.Name = "txtAddress"
            Me.txtAddress.Text = Nothing
            Me.txtAddress.Top = 0.8750001!
            Me.txtAddress.Width = 2.5625!
            '
            'txtBillingAddress
            '
            Me.txtBillingAddress.CanShrink = True
            Me.txtBillingAddress.ClassName = "Address"
            Me.txtBillingAddress.Height = 0.96875!
            Me.txtBillingAddress.Left = 0.0!
            Me.txtBillingAddress.Name = "txtBillingAddress"
            Me.txtBillingAddress.Text = Nothing
            Me.txtBillingAddress.Top = 1.28125!
            Me.txtBillingAddress.Width = 3.34375!
            '
            'Image1
            '
            Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.Image1.Height = 0.875!
            Me.Image1.HyperLink = Nothing
            Me.Image1.ImageBytes = Nothing
            Me.Image1.Left = 0.0!
            Me.Image1.LineColor = System.Drawing.Color.Black
            Me.Image1.LineWeight = 1.0!
            Me.Image1.Name = "Image1"
            Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
            Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
            Me.Image1.Top = 0.0!
            Me.Image1.Width = 4.4375!
            '
            'lblInvoiceHeading
            '
            Me.lblInvoiceHeading.Height = 0.3125!
            Me.lblInvoiceHeading.Left = 4.9375!
            Me.lblInvoiceHeading.Name = "lblInvoiceHeading"
            Me.lblInvoiceHeading.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 0, 5)
            Me.lblInvoiceHeading.Style = "font-size: 14pt; font-weight: bold; text-align: left"
            Me.lblInvoiceHeading.Text = "Statement"
            Me.lblInvoiceHeading.Top = 0.015625!
            Me.lblInvoiceHeading.Width = 2.5625!
            '
            'InvoiceFooter
            '
            Me.InvoiceFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFooterComment, Me.TxtFirstPeriod, Me.TxtSecondPeriod, Me.txtThirdPeriod, Me.txtFourthPeriod, Me.txtAging1, Me.txtAging2, Me.txtAging3, Me.txtAging4, Me.lblAsOfDate, Me.txtAsOfDate})
            Me.InvoiceFooter.Height = 1.239583!
            Me.InvoiceFooter.KeepTogether = True
            Me.InvoiceFooter.Name = "InvoiceFooter"
            Me.InvoiceFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            Me.InvoiceFooter.PrintAtBottom = True
            '
            'txtFooterComment
            '
            Me.txtFooterComment.CanShrink = True
            Me.txtFooterComment.ClassName = "Footer"
            Me.txtFooterComment.Height = 0.1875!
            Me.txtFooterComment.Left = 0.0!
            Me.txtFooterComment.Name = "txtFooterComment"
            Me.txtFooterComment.Text = "Field8"
            Me.txtFooterComment.Top = 1.0!
            Me.txtFooterComment.Width = 7.4375!
            '
            'TxtFirstPeriod
            '
            Me.TxtFirstPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TxtFirstPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TxtFirstPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TxtFirstPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TxtFirstPeriod.ClassName = "Footer"
            Me.TxtFirstPeriod.Height = 0.25!
            Me.TxtFirstPeriod.Left = 0.5!
            Me.TxtFirstPeriod.Name = "TxtFirstPeriod"
            Me.TxtFirstPeriod.Style = "text-align: center; vertical-align: middle"
            Me.TxtFirstPeriod.Text = Nothing
            Me.TxtFirstPeriod.Top = 0.40625!
            Me.TxtFirstPeriod.Width = 1.59375!
            '
            'TxtSecondPeriod
            '
            Me.TxtSecondPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TxtSecondPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TxtSecondPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TxtSecondPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TxtSecondPeriod.ClassName = "Footer"
            Me.TxtSecondPeriod.Height = 0.25!
            Me.TxtSecondPeriod.Left = 2.09375!
            Me.TxtSecondPeriod.Name = "TxtSecondPeriod"
            Me.TxtSecondPeriod.Style = "text-align: center; vertical-align: middle"
            Me.TxtSecondPeriod.Text = Nothing
            Me.TxtSecondPeriod.Top = 0.40625!
            Me.TxtSecondPeriod.Width = 1.59375!
            '
            'txtThirdPeriod
            '
            Me.txtThirdPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtThirdPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtThirdPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtThirdPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtThirdPeriod.ClassName = "Footer"
            Me.txtThirdPeriod.Height = 0.25!
            Me.txtThirdPeriod.Left = 3.6875!
            Me.txtThirdPeriod.Name = "txtThirdPeriod"
            Me.txtThirdPeriod.Style = "text-align: center; vertical-align: middle"
            Me.txtThirdPeriod.Text = Nothing
            Me.txtThirdPeriod.Top = 0.40625!
            Me.txtThirdPeriod.Width = 1.59375!
            '
            'txtFourthPeriod
            '
            Me.txtFourthPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtFourthPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtFourthPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtFourthPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtFourthPeriod.ClassName = "Footer"
            Me.txtFourthPeriod.Height = 0.25!
            Me.txtFourthPeriod.Left = 5.28125!
            Me.txtFourthPeriod.Name = "txtFourthPeriod"
            Me.txtFourthPeriod.Style = "text-align: center; vertical-align: middle"
            Me.txtFourthPeriod.Text = Nothing
            Me.txtFourthPeriod.Top = 0.40625!
            Me.txtFourthPeriod.Width = 1.59375!
            '
            'txtAging1
            '
            Me.txtAging1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging1.ClassName = "Footer"
            Me.txtAging1.Height = 0.25!
            Me.txtAging1.Left = 0.5!
            Me.txtAging1.Name = "txtAging1"
            Me.txtAging1.OutputFormat = "c"
            Me.txtAging1.Style = "text-align: center; vertical-align: middle"
            Me.txtAging1.Text = Nothing
            Me.txtAging1.Top = 0.65625!
            Me.txtAging1.Width = 1.59375!
            '
            'txtAging2
            '
            Me.txtAging2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging2.ClassName = "Footer"
            Me.txtAging2.Height = 0.25!
            Me.txtAging2.Left = 2.09375!
            Me.txtAging2.Name = "txtAging2"
            Me.txtAging2.OutputFormat = "c"
            Me.txtAging2.Style = "text-align: center; vertical-align: middle"
            Me.txtAging2.Text = Nothing
            Me.txtAging2.Top = 0.65625!
            Me.txtAging2.Width = 1.59375!
            '
            'txtAging3
            '
            Me.txtAging3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging3.ClassName = "Footer"
            Me.txtAging3.Height = 0.25!
            Me.txtAging3.Left = 3.6875!
            Me.txtAging3.Name = "txtAging3"
            Me.txtAging3.OutputFormat = "c"
            Me.txtAging3.Style = "text-align: center; vertical-align: middle"
            Me.txtAging3.Text = Nothing
            Me.txtAging3.Top = 0.65625!
            Me.txtAging3.Width = 1.59375!
            '
            'txtAging4
            '
            Me.txtAging4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAging4.ClassName = "Footer"
            Me.txtAging4.Height = 0.25!
            Me.txtAging4.Left = 5.28125!
            Me.txtAging4.Name = "txtAging4"
            Me.txtAging4.OutputFormat = "c"
            Me.txtAging4.Style = "text-align: center; vertical-align: middle"
            Me.txtAging4.Text = Nothing
            Me.txtAging4.Top = 0.65625!
            Me.txtAging4.Width = 1.59375!
            '
            'lblAsOfDate
            '
            Me.lblAsOfDate.ClassName = "Footer"
            Me.lblAsOfDate.Height = 0.1875!
            Me.lblAsOfDate.Left = 0.5!
            Me.lblAsOfDate.Name = "lblAsOfDate"
            Me.lblAsOfDate.Style = "font-size: 8pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
            Me.lblAsOfDate.Text = "As of"
            Me.lblAsOfDate.Top = 0.125!
            Me.lblAsOfDate.Width = 0.3100001!
            '
            'txtAsOfDate
            '
            Me.txtAsOfDate.ClassName = "Footer"
            Me.txtAsOfDate.Height = 0.1875!
            Me.txtAsOfDate.Left = 0.8100001!
            Me.txtAsOfDate.Name = "txtAsOfDate"
            Me.txtAsOfDate.OutputFormat = "d"
            Me.txtAsOfDate.Style = "font-size: 8pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
            Me.txtAsOfDate.Text = Nothing
            Me.txtAsOfDate.Top = 0.125!
            Me.txtAsOfDate.Width = 0.6770002!
            '
            'GroupHeader1
            '
            Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox5, Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.txtProject, Me.TextBox20})
            Me.GroupHeader1.DataField = "ClientKey"
            Me.GroupHeader1.Height = 0.3958333!
            Me.GroupHeader1.Name = "GroupHeader1"
            Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
            '
            'TextBox5
            '
            Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox5.ClassName = "DetailsHeader"
            Me.TextBox5.Height = 0.1875!
            Me.TextBox5.Left = 0.0!
            Me.TextBox5.Name = "TextBox5"
            Me.TextBox5.Style = "text-align: center; vertical-align: middle"
            Me.TextBox5.Text = "Invoice Date"
            Me.TextBox5.Top = 0.1875!
            Me.TextBox5.Width = 0.8!
            '
            'TextBox6
            '
            Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox6.ClassName = "DetailsHeader"
            Me.TextBox6.Height = 0.1875!
            Me.TextBox6.Left = 1.61!
            Me.TextBox6.Name = "TextBox6"
            Me.TextBox6.Style = "text-align: center; vertical-align: middle"
            Me.TextBox6.Text = "Days Old"
            Me.TextBox6.Top = 0.1875!
            Me.TextBox6.Width = 0.6000001!
            '
            'TextBox7
            '
            Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox7.ClassName = "DetailsHeader"
            Me.TextBox7.Height = 0.1875!
            Me.TextBox7.Left = 2.21!
            Me.TextBox7.Name = "TextBox7"
            Me.TextBox7.Style = "text-align: center; vertical-align: middle"
            Me.TextBox7.Text = "Invoice Number"
            Me.TextBox7.Top = 0.1875!
            Me.TextBox7.Width = 1.019!
            '
            'TextBox8
            '
            Me.TextBox8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox8.ClassName = "DetailsHeader"
            Me.TextBox8.Height = 0.1875!
            Me.TextBox8.Left = 5.5!
            Me.TextBox8.Name = "TextBox8"
            Me.TextBox8.Style = "text-align: center; vertical-align: middle"
            Me.TextBox8.Text = "Amount Billed"
            Me.TextBox8.Top = 0.187!
            Me.TextBox8.Width = 1.0!
            '
            'TextBox9
            '
            Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox9.ClassName = "DetailsHeader"
            Me.TextBox9.Height = 0.1875!
            Me.TextBox9.Left = 6.5!
            Me.TextBox9.Name = "TextBox9"
            Me.TextBox9.Style = "text-align: center; vertical-align: middle"
            Me.TextBox9.Text = "Open Amount"
            Me.TextBox9.Top = 0.1875!
            Me.TextBox9.Width = 1.0!
            '
            'TextBox10
            '
            Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox10.ClassName = "DetailsHeader"
            Me.TextBox10.Height = 0.1875!
            Me.TextBox10.Left = 0.8!
            Me.TextBox10.Name = "TextBox10"
            Me.TextBox10.Style = "text-align: center; vertical-align: middle"
            Me.TextBox10.Text = "Due Date"
            Me.TextBox10.Top = 0.1875!
            Me.TextBox10.Width = 0.8100001!
            '
            'txtProject
            '
            Me.txtProject.ClassName = "DetailsHeader"
            Me.txtProject.DataField = "ProjectFullName"
            Me.txtProject.Height = 0.1875!
            Me.txtProject.Left = 0.0!
            Me.txtProject.Name = "txtProject"
            Me.txtProject.Style = "text-align: left; vertical-align: middle"
            Me.txtProject.Text = " "
            Me.txtProject.Top = 0.0!
            Me.txtProject.Width = 7.5!
            '
            'TextBox20
            '
            Me.TextBox20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox20.ClassName = "DetailsHeader"
            Me.TextBox20.Height = 0.1875!
            Me.TextBox20.Left = 3.229!
            Me.TextBox20.Name = "TextBox20"
            Me.TextBox20.Style = "text-align: center; vertical-align: middle"
            Me.TextBox20.Text = "Contact"
            Me.TextBox20.Top = 0.1875!
            Me.TextBox20.Width = 2.271!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox17, Me.TextBox18})
            Me.GroupFooter1.Height = 0.3847222!
            Me.GroupFooter1.Name = "GroupFooter1"
            '
            'TextBox17
            '
            Me.TextBox17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox17.ClassName = "DetailLine"
            Me.TextBox17.DataField = "BilledAmount"
            Me.TextBox17.Height = 0.1875!
            Me.TextBox17.Left = 5.5!
            Me.TextBox17.Name = "TextBox17"
            Me.TextBox17.OutputFormat = "c"
            Me.TextBox17.Style = "text-align: right; vertical-align: middle"
            Me.TextBox17.SummaryGroup = "GroupHeader1"
            Me.TextBox17.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.TextBox17.Text = " "
            Me.TextBox17.Top = 0.0625!
            Me.TextBox17.Width = 1.0!
            '
            'TextBox18
            '
            Me.TextBox18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox18.ClassName = "DetailLine"
            Me.TextBox18.DataField = "OpenAmount"
            Me.TextBox18.Height = 0.1875!
            Me.TextBox18.Left = 6.5!
            Me.TextBox18.Name = "TextBox18"
            Me.TextBox18.OutputFormat = "c"
            Me.TextBox18.Style = "text-align: right; vertical-align: middle"
            Me.TextBox18.SummaryGroup = "GroupHeader1"
            Me.TextBox18.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.TextBox18.Text = " "
            Me.TextBox18.Top = 0.0625!
            Me.TextBox18.Width = 1.0!
            '
            'OleDBDataSource1
            '
            ds.ConnectionString = ""
            ds.SQL = ""
            Me.DataSource = ds
            '
            'PageSettings.Bottom
            '
            Me.PageSettings.Margins.Bottom = 0.5!
            '
            'PageSettings.Left
            '
            Me.PageSettings.Margins.Left = 0.5!
            '
            'PageSettings.Right
            '
            Me.PageSettings.Margins.Right = 0.5!
            '
            'PageSettings.Top
            '
            Me.PageSettings.Margins.Top = 0.5!
            '
            'PageSettings.PaperHeight
            '
            Me.PageSettings.PaperHeight = 11.0!
            '
            'PageSettings.PaperWidth
            '
            Me.PageSettings.PaperWidth = 8.5!
            '
            'PrintWidth
            '
            Me.PrintWidth = 7.5!
            Me.Sections.Add(Me.ReportHeader)
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.InvoiceHeader)
            Me.Sections.Add(Me.GroupHeader1)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.GroupFooter1)
            Me.Sections.Add(Me.InvoiceFooter)
            Me.Sections.Add(Me.PageFooter)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" & _
                        "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" & _
                        "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" & _
                        "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: middle", "InvHeading", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: middle", "InvDetail", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet1"), "Footer", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet2"), "Label"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet3"), "Header"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet4"), "Address"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet5"), "DetailLine"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet6"), "DetailsHeader"))
            CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtProjNbrNm, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtBillingAddress, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblInvoiceHeading, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtFooterComment, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TxtFirstPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TxtSecondPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtThirdPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtFourthPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAging1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAging2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAging3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAging4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblAsOfDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAsOfDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtProject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        End Sub


        ''' <summary>
        ''' Read in ReportStart, so it must be set before the report runs.
        ''' </summary>
        Public Property InvoiceTemplateKey() As Long
            Get
                Return mlInvoiceTemplateKey
            End Get
            Set(ByVal Value As Long)
                ' GetTemplateSettings later replaces this value with the key stored in the fetched
                ' row, or with 0 when nothing is found, so reading the property after the report
                ' runs can give a different value from the one set.
                mlInvoiceTemplateKey = Value
            End Set
        End Property

        ''' <summary>
        ''' Runs once before any group prints. The company address is set here a single time and
        ''' then repeats unchanged for every client.
        ''' </summary>
        Private Sub rptInvoice_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReportStart
            addNumericControlEventHandlers(Nothing)
            ' Replaces the designer "d" format so the invoice and due dates follow the short date
            ' pattern.
            Me.TextBox11.OutputFormat = shortDatePattern
            Me.TextBox16.OutputFormat = shortDatePattern

            ' GetTemplateSettings can reset the key to 0, so the next test checks it again. For
            ' example, key 7 with no stored template becomes 0, skips CustomizeInvoice and takes
            ' the untemplated branch below.
            If mlInvoiceTemplateKey > 0 Then Me.GetTemplateSettings()
            If mlInvoiceTemplateKey > 0 Then
                ' Relies on row and on the member fields that GetTemplateSettings has just filled.
                Me.CustomizeInvoice()
            Else
                Dim sTempAddress As String
                ' Builds the company address from the data source's company fields, not from the
                ' template.
                sTempAddress = formatAddress(Fields("Address1").Value, Fields("Address2").Value, Fields("Address3").Value, Fields("City").Value, Fields("State").Value, Fields("PostalCode").Value, Fields("Country").Value)
                ' A whitespace-only address leaves a single space and also drops the company name.
                If sTempAddress.Trim.Length > 0 Then
                    ' Puts the company name on the first line, above the formatted address.
                    Me.txtAddress.Value = m.OverrideNull(Fields("CompanyName").Value, "") & vbCrLf & sTempAddress
                Else
                    Me.txtAddress.Value = " "
                End If
                ' The added font-size comes after the designer's 14pt entry in the style string,
                ' so the heading prints at 24pt on this path only.
                lblInvoiceHeading.Style = lblInvoiceHeading.Style & "; font-size:24pt"
            End If
            ' Both branches choose the same project fields. The only differences are the grouping
            ' key and whether the project header line shows.
            If miGroupByProject = 1 Then
                ' Moving the inner group to ProjectKey makes GroupFooter1 print a subtotal per
                ' project rather than one per client, because TextBox17 and TextBox18 sum over
                ' GroupHeader1.
                Me.GroupHeader1.DataField = "ProjectKey"
                ' The project line in the inner group header shows only when grouping by project.
                ' Otherwise the project appears only under each invoice row, through txtProjNbrNm.
                txtProject.Visible = True
                If mbShowProjectName = True Then
                    ' The header line and the detail line read the same column, so their text
                    ' matches.
                    txtProjNbrNm.DataField = "ProjCampFullName"
                    txtProject.DataField = "ProjCampFullName"
                Else
                    txtProjNbrNm.DataField = "ProjCamp"
                    txtProject.DataField = "ProjCamp"
                End If
            Else
                txtProject.Visible = False
                If mbShowProjectName = True Then
                    txtProjNbrNm.DataField = "ProjCampFullName"
                    txtProject.DataField = "ProjCampFullName"
                Else
                    txtProjNbrNm.DataField = "ProjCamp"
                    txtProject.DataField = "ProjCamp"
                End If
            End If

            If mbRemoveCurrencyFormats Then removeCurrencyFormats(Me)
            ' Indents the project line half an inch under its invoice row, overriding the designer
            ' position of 0.
            txtProjNbrNm.Left = 0.5
        End Sub

        ''' <summary>
        ''' Runs once per client and rebuilds the billing block from that client's B-prefixed
        ''' fields. The company name line is added only when it is non-empty.
        ''' </summary>
        Private Sub InvoiceHeader_Format(ByVal sender As Object, ByVal e As EventArgs) Handles InvoiceHeader.Format
            ' Starts empty, so a blank BCompanyName leaves the block starting at the first address
            ' line.
            Dim sBillingAddress As String = ""
            ' Any exception inside the Try is swallowed. The remaining steps are then skipped for
            ' that client, and the report carries on with whatever the boxes already held.
            Try
                If Len(m.OverrideNull(Fields("BCompanyName").Value)) > 0 Then
                    sBillingAddress = Fields("BCompanyName").Value & vbCrLf
                End If

                sBillingAddress = sBillingAddress & formatAddress(Fields("BAddress1").Value, Fields("BAddress2").Value, Fields("BAddress3").Value, Fields("BCity").Value, Fields("BState").Value, Fields("BPostalCode").Value, Fields("BCountry").Value)
                ' Trim removes leading and trailing spaces and line breaks. For example, a company
                ' name with an empty formatted address leaves just the name, without the trailing
                ' vbCrLf.
                Me.txtBillingAddress.Text = sBillingAddress.ToString.Trim
                ' Copies the caller's date string into the footer box before that client's footer
                ' prints.
                Me.txtAsOfDate.Value = msAsOfDate
                InvoiceHeader.CanGrow = True
                InvoiceHeader.CanShrink = True
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Hides an empty project line so the shrinkable detail section does not keep a blank
        ''' second row.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
            ' The same control formats every record, so visibility is reset to True first.
            ' Otherwise one empty row would hide the line for all later rows.
            txtProjNbrNm.Visible = True
            ' Text here already holds the bound ProjCamp or ProjCampFullName value for this
            ' record.
            If String.IsNullOrEmpty(Me.txtProjNbrNm.Text.ToString.Trim) Then
                txtProjNbrNm.Visible = False
            End If
            ' Each record adds all four period amounts. Days1 to Days4 carry over from record to
            ' record until InvoiceFooter_Format clears them.
            Days1 += Fields("Period0").Value
            Days2 += Fields("Period1").Value
            Days3 += Fields("Period2").Value
            Days4 += Fields("Period3").Value
        End Sub

        ''' <summary>
        ''' Prints at the bottom of the client's last page. Resetting after printing keeps one
        ''' client's aging from carrying into the next. For example, two rows with Period0 of 100
        ''' and 50 show 150 in txtAging1.
        ''' </summary>
        Private Sub InvoiceFooter_Format(ByVal sender As Object, ByVal e As EventArgs) Handles InvoiceFooter.Format
            ' Without a template msFooterMessage is never assigned, so the designer "Field8" is
            ' replaced with no text.
            txtFooterComment.Text = msFooterMessage
            txtFooterComment.Visible = True
            TxtFirstPeriod.Text = "< " & Period1 & " Days"
            TxtSecondPeriod.Text = Period1 & " to " & Period2 & " Days"
            txtThirdPeriod.Text = Period2 & " to " & Period3 & " Days"
            txtFourthPeriod.Text = "Over " & Period3 & " Days"
            ' The boxes show the running totals as they stand when the footer formats, which is
            ' after that client's last detail row.
            txtAging1.Value = Days1
            txtAging2.Value = Days2
            txtAging3.Value = Days3
            txtAging4.Value = Days4
            Days1 = 0
            Days2 = 0
            Days3 = 0
            Days4 = 0
        End Sub
        ''' <summary>
        ''' Keeps the fetched row in a member because SetStyles later reads more columns from it.
        ''' When no row is found, the template key drops to zero and every other setting keeps its
        ''' initial value.
        ''' </summary>
        Private Sub GetTemplateSettings()
            ' Local instance for this call, so the parameter added below is not shared with the
            ' class-level field of the same name.
            Dim d As New GALTEVIO.Framework.DAL

            ' The current key is the only parameter sent to sptInvoiceTemplateGet.
            d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0, 0)

            ' The returned row is kept in the field row for SetStyles. Populated is checked before
            ' any column is read.
            row = d.ExecuteDataRow("sptInvoiceTemplateGet")
            If d.Populated Then
                ' The key is replaced with the one stored in the row. A null there leaves 0, which
                ' sends ReportStart to the untemplated branch.
                mlInvoiceTemplateKey = m.OverrideNull(row("InvoiceTemplateKey"), 0L)
                msFooterMessage = m.OverrideNull(row("FooterMessage"), "")
                mdLogoTop = m.OverrideNull(row("LogoTop"), 0#, 2)
                mdLogoLeft = m.OverrideNull(row("LogoLeft"), 0#, 2)
                mdLogoHeight = m.OverrideNull(row("LogoHeight"), 0#, 2)
                mdLogoWidth = m.OverrideNull(row("LogoWidth"), 0#, 2)
                mbHideCompanyName = m.OverrideNull(row("HideCompanyName"), False)
                mdCompanyAddressTop = m.OverrideNull(row("CompanyAddressTop"), 0#, 2)
                mdCompanyAddressLeft = m.OverrideNull(row("CompanyAddressLeft"), 0#, 2)
                mdCompanyAddressWidth = m.OverrideNull(row("CompanyAddressWidth"), 0#, 2)
                mdClientAddressTop = m.OverrideNull(row("ClientAddressTop"), 0#, 2)
                mdClientAddressLeft = m.OverrideNull(row("ClientAddressLeft"), 0#, 2)
                mdClientAddressWidth = m.OverrideNull(row("ClientAddressWidth"), 0#, 2)
                ' Template address only when AddressKey is above zero. Otherwise msAddress stays
                ' "" and the company block is empty unless phone or fax is added.
                If m.OverrideNull(row("AddressKey"), 0L) > 0 Then
                    ' These columns are passed to formatAddress as raw column values.
                    msAddress = formatAddress(row("TAddress1"), row("TAddress2"), row("TAddress3"), row("TCity"), row("TState"), row("TPostalCode"), row("TCountry"))
                End If
                miCustomLogo = m.OverrideNull(row("CustomLogo"), 0L)
                mdLabelTop = m.OverrideNull(row("LabelTop"), 0#, 2)
                mdLabelLeft = m.OverrideNull(row("LabelLeft"), 0#, 2)
                mdLabelWidth = m.OverrideNull(row("LabelWidth"), 0#, 2)
                msInvoiceLabel = m.OverrideNull(row("InvoiceLabel"), "")
                ' Expects an HTML-style color string such as "#FF0000" or a named color.
                msInvoiceNameFontColor = ColorTranslator.FromHtml(m.OverrideBlank(row("InvoiceNameFontColor")))
                mlInvoiceLabelSize = m.OverrideNull(row("InvoiceLabelSize"), 8#, 2)
                msFontName = m.OverrideNull(row("FontName"), "Arial")
                mlHeaderFontSize = m.OverrideNull(row("HeaderFontSize"), 8#, 2)
                mlDetailFontSize = m.OverrideNull(row("DetailFontSize"), 8#, 2)
                miHidePageNumbers = m.OverrideNull(row("HidePageNumbers"), 0L)
                miAddPhoneFaxToAddress = m.OverrideNull(row("AddPhoneFaxToAddress"), 0L)
                msPhone = m.OverrideNull(row("Phone"), "")
                msFax = m.OverrideNull(row("Fax"), "")


            Else
                ' Zero makes the second test in ReportStart skip CustomizeInvoice, so the company
                ' fields from the data source fill txtAddress.
                mlInvoiceTemplateKey = 0
            End If
        End Sub

        ''' <summary>
        ''' Applies template positions, in inches, and sets the header height to the lowest bottom
        ''' edge among the address, billing block, logo and label. For example, an address at Top
        ''' 0.5 with Height 0.875 ends at 1.375, and billing at Top 1.2 with Height 0.96875 ends at
        ''' 2.16875, which becomes the header height.
        ''' </summary>
        Private Sub CustomizeInvoice()
            Dim sCompanyAddress As String
            Dim dBottom As Double = 0
            ' A stored size of zero falls back to 8 here, but SetStyles reads its sizes straight
            ' from the row, not from these members.
            If mlHeaderFontSize = 0 Then mlHeaderFontSize = 8
            If mlDetailFontSize = 0 Then mlDetailFontSize = 8
            If mlInvoiceLabelSize = 0 Then mlInvoiceLabelSize = 8

            ' Runs before any control is moved and reads row directly.
            SetStyles()

            Dim sPath As String
            With txtAddress
                .Top = mdCompanyAddressTop
                .Left = mdCompanyAddressLeft
                .Width = mdCompanyAddressWidth
                ' Cleared first, so a template with nothing to print leaves the company block
                ' blank.
                .Text = ""
                sCompanyAddress = msAddress
                ' Only 1 adds the phone and fax lines, and each is added only when non-empty.
                If miAddPhoneFaxToAddress = 1 Then
                    If Len(msPhone) > 0 Then sCompanyAddress = sCompanyAddress & vbCrLf & "Phone: " & msPhone
                    If Len(msFax) > 0 Then sCompanyAddress = sCompanyAddress & vbCrLf & "Fax: " & msFax
                End If

                ' For example, with no address key and miAddPhoneFaxToAddress of 0,
                ' sCompanyAddress is "", and neither the company name nor anything else prints in
                ' this box.
                If sCompanyAddress.Length > 0 Then
                    ' Hiding the company name drops only the first line. The address, phone and
                    ' fax lines still print.
                    If mbHideCompanyName Then
                        .Text = sCompanyAddress
                    Else
                        .Text = m.OverrideNull(Fields("CompanyName").Value, "") & vbCrLf & sCompanyAddress
                    End If

                End If
            End With

            ' Uses designer heights. The boxes can shrink, so the printed content may end above
            ' this value.
            dBottom = txtAddress.Top + txtAddress.Height

            With txtBillingAddress
                .Top = mdClientAddressTop
                ' Left, Top and Width move, but Height keeps the designer value of 0.96875 in, and
                ' that value feeds the bottom check.
                .Width = mdClientAddressWidth
                .Left = mdClientAddressLeft
            End With
            ' dBottom grows only when an edge is lower, so the header ends at the lowest of the
            ' four controls checked.
            If txtBillingAddress.Top + txtBillingAddress.Height > dBottom Then dBottom = txtBillingAddress.Top + txtBillingAddress.Height
            sPath = m.LogoPath(Me.rootPath, "", Nothing)

            ' The logo file is "invoice" plus the template key, with no extension, under the logo
            ' path. A missing file sets Height to 0 so it does not push the header down. A logo
            ' that is not custom keeps its designer size of 0.875 in for the height check below.
            If miCustomLogo = 1 And mlInvoiceTemplateKey > 0 Then
                ' The file has no extension, so its bytes must hold an image format that
                ' Image.FromStream can read.
                If m.FileExists(sPath & "invoice" & mlInvoiceTemplateKey) Then
                    With Me.Image1
                        Dim byteBuff() As Byte = System.IO.File.ReadAllBytes(sPath & "invoice" & mlInvoiceTemplateKey)
                        ' The stream stays open because Image.FromStream needs it for as long as
                        ' the image lives.
                        Dim imgStream As New System.IO.MemoryStream(byteBuff)
                        .Image = System.Drawing.Image.FromStream(imgStream)
                        .Visible = True
                        .SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
                        .PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
                        ' The template geometry replaces the designer box of 4.4375 by 0.875 in,
                        ' and with Zoom the picture scales to fit the new box.
                        .Top = mdLogoTop
                        .Left = mdLogoLeft
                        .Height = mdLogoHeight
                        .Width = mdLogoWidth
                    End With
                Else
                    Image1.Visible = False
                    Image1.Height = 0
                End If
            Else
                Image1.Visible = False
            End If

            If Image1.Top + Image1.Height > dBottom Then dBottom = Image1.Top + Image1.Height

            ' An empty label hides the heading, but its designer position still counts in the
            ' height check below.
            If msInvoiceLabel.Length > 0 Then
                With lblInvoiceHeading
                    .Top = mdLabelTop
                    .Left = mdLabelLeft
                    .Width = mdLabelWidth
                    ' Text and color change only here. An empty label keeps the designer text
                    ' "Statement" but hides it.
                    .Text = msInvoiceLabel
                    .ForeColor = msInvoiceNameFontColor
                End With
            Else
                lblInvoiceHeading.Visible = False
            End If
            ' The label box keeps its designer height of 0.3125 in. For example, a label at Top
            ' 2.0 makes the header end no higher than 2.3125.
            If lblInvoiceHeading.Top + lblInvoiceHeading.Height > dBottom Then dBottom = lblInvoiceHeading.Top + lblInvoiceHeading.Height

            InvoiceHeader.Height = dBottom

            ' Only 1 hides the page numbers. Any other value shows them.
            If miHidePageNumbers = 1 Then
                lblPage1.Visible = False
                lblPage2.Visible = False
                lblPage3.Visible = False
                lblPage4.Visible = False
            Else
                lblPage1.Visible = True
                lblPage2.Visible = True
                lblPage3.Visible = True
                lblPage4.Visible = True
            End If

        End Sub

        ''' <summary>
        ''' Requires GetTemplateSettings to have filled row. Each column named here must exist in
        ''' the template result set, or the DataRow indexer throws. Each style name must match a
        ''' rule added in InitializeComponent.
        ''' </summary>
        Private Sub SetStyles()
            Dim s As GrapeCity.ActiveReports.SectionReportModel.Style

            ' Every lookup below reads row directly, so a null font or size column falls back to
            ' Arial or 8, whatever the CustomizeInvoice members hold.
            s = StyleSheet("Label")
            s.FontSize = CSng(m.OverrideNull(row("InvoiceLabelSize"), 8L))
            s.FontName = m.OverrideNull(row("FontName"), "Arial")

            ' Address styles txtAddress and txtBillingAddress through their ClassName.
            s = StyleSheet("Address")
            s.FontName = m.OverrideNull(row("AddressFont"), "Arial")
            s.FontSize = CSng(m.OverrideNull(row("AddressSize"), 8L))
            s.FontBold = m.DBBool(row("AddressBold"))
            s.FontItalic = m.DBBool(row("AddressItalic"))

            s = StyleSheet("Header")
            s.FontName = m.OverrideNull(row("HeaderFont"), "Arial")
            s.FontSize = CSng(m.OverrideNull(row("HeaderSize"), 8L))
            s.FontBold = m.DBBool(row("HeaderBold"))
            s.FontItalic = m.DBBool(row("HeaderItalic"))

            ' DetailLine styles the detail boxes and also the TextBox17 and TextBox18 subtotals.
            s = StyleSheet("DetailLine")
            s.FontName = m.OverrideNull(row("DetailLineFont"), "Arial")
            s.FontSize = CSng(m.OverrideNull(row("DetailLineSize"), 8L))
            s.FontBold = m.DBBool(row("DetailLineBold"))
            s.FontItalic = m.DBBool(row("DetailLineItalic"))

            ' DetailsHeader styles the column captions and the txtProject line.
            s = StyleSheet("DetailsHeader")
            s.FontName = m.OverrideNull(row("DetailsHeaderFont"), "Arial")
            s.FontSize = CSng(m.OverrideNull(row("DetailsHeaderSize"), 8L))
            s.FontBold = m.DBBool(row("DetailsHeaderBold"))
            s.FontItalic = m.DBBool(row("DetailsHeaderItalic"))

            ' Footer styles the aging captions and amounts, the as-of date and the footer comment.
            s = Me.StyleSheet("Footer")
            s.FontName = m.OverrideNull(row("FooterFont"), "Arial")
            s.FontSize = CSng(m.OverrideNull(row("FooterSize"), 8L))
            s.FontBold = m.DBBool(row("FooterBold"))
            s.FontItalic = m.DBBool(row("FooterItalic"))

        End Sub
    End Class
End Namespace
