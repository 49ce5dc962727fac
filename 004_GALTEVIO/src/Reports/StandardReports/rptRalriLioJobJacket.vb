' Lays out a printed project sheet on the ActiveReports section model and fills it while the
' report runs. Designer-bound text boxes show the row's setup fields. Detail_Format builds the
' project title and address and attaches three subreports, each from its own query through the
' shared d: custom fields by CustomFieldKey, specs by miProjectKey, and scheduled tasks by the
' row's ProjectKey. ReportHeader1_Format picks a logo from the first row's client, and ReportStart
' stamps the print date. The caller must set s and miProjectKey before the report runs, because
' Detail_Format relies on both.
Imports GALTEVIO.Framework
Namespace Reports.StandardReports
''' <summary>
''' A single-project job jacket. The header holds the logo, the detail holds the setup fields,
''' custom fields and specs, the group footer holds tasks, and the page footer holds page numbers
''' and the print date.
''' </summary>
Public Class rptRalriLioJobJacket
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' One DAL instance serves the custom-field, spec and task queries. Each caller reads Populated
    ''' straight after its own query, before the next command is built.
    ''' </summary>
    Private d As New DAL
    ''' <summary>
    ''' Used only by ReportHeader1_Format, to fetch the company row that holds the client's
    ''' CustomLogo name.
    ''' </summary>
    Private f As New Functions
    ''' <summary>
    ''' Public so the caller can supply the session whose rights decide whether the task subreport
    ''' is shown.
    ''' </summary>
    Public s As DBSession

    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    ''' <summary>
    ''' No Report is ever assigned to this in this class, and ReportFooter1_Format hides it every
    ''' time the footer formats.
    ''' </summary>
    Private WithEvents srImages As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Friend WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Friend WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    ''' <summary>
    ''' Receives a new task subreport on each detail pass that passes the rights and row checks in
    ''' Detail_Format.
    ''' </summary>
    Private WithEvents srTasks As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' TextBox3 labels the CampaignName value shown by TextBox4, and both can shrink.
    ''' </summary>
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' 1 passes only summary rows to the task subreport, and 1 is the default. Any other value
    ''' passes every scheduled task.
    ''' </summary>
    Public miShowSummaryTasksOnly As Int32 = 1
    ''' <summary>
    ''' Filled by GetSpecs on each detail pass. For a key of 0 or below, it is left as it was.
    ''' </summary>
    Private WithEvents SpecSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' Starts with no image. ReportHeader1_Format either loads a logo into it or collapses it to
    ''' zero height.
    ''' </summary>
    Private WithEvents Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture

    ''' <summary>
    ''' This must be set before running, because it is the only key used to load the specification
    ''' sheets.
    ''' </summary>
    Public miProjectKey As Long
    ''' <summary>
    ''' Set from the first row in ReportHeader1_Format and read only there, where it decides between
    ''' the client's logo and the report logo.
    ''' </summary>
    Private ClientKey As Long


    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Several names differ from what they show: Percentage is bound to StartDate, Total to
    ''' AccountManagerName and Field52 to OfficeName. Go by DataField when moving or editing these
    ''' fields.
    ''' </summary>
    Private Percentage As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field52 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox30 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox31 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtClient As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to BillingContactName, while Q34, Q35 and Q11 show Phone, Fax and Email.
    ''' </summary>
    Private Q33 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Q34 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Q35 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox32 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox33 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox34 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox35 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox36 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox40 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Designed at under a tenth of an inch with CanShrink, so the section stays short when a
    ''' project has no description.
    ''' </summary>
    Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox44 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Q11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Has no DataField, so the address Detail_Format writes into it on each row is its only
    ''' content.
    ''' </summary>
    Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Detail_Format overwrites this with the project number and name on each row, replacing the
    ''' designer text and any text set by loadLanguage.
    ''' </summary>
    Private lblProject As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' GetCF hides or binds this on every detail pass, so each row decides its own visibility.
    ''' </summary>
    Private CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private TextBox45 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox46 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox47 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' TextBox1 is the Cell label, and TextBox2 shows the Cell column beside it.
    ''' </summary>
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' PageCount with SummaryRunning All makes this a running count, so it prints the current page
    ''' number. txtPageCount uses PageCount with no running setting, so it prints the total page
    ''' count.
    ''' </summary>
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Filled once in rptJobJacket_ReportStart from datePrinted.
    ''' </summary>
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' InitializeComponent runs first because it creates the controls and assigns the Name values
    ''' that the language keys refer to.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The JSON keys are control Name values. When a control is renamed, its key here must
        ' change with it.
        loadLanguage("{'Field52':{},'txtPageCount':{'FR':'M','stringKey':34366,'text':'m','ES':'M','DE':'M'},'txtAddress':{},'TextBox1':{'FR':'Cellule','stringKey':34368,'text':'Cell','ES':'celda','DE':'Zelle'},'TextBox2':{},'TextBox3':{'FR':'Nom de la campagne','stringKey':34369,'text':'Campaign Name','ES':'Nombre de la campaña','DE':'Kampagnenname'},'TextBox34':{'FR':'Téléphone','stringKey':34370,'text':'Phone','ES':'Teléfono','DE':'Telefon'},'lblProject':{'FR':'Configuration du projet','stringKey':34371,'text':'Project Setup','ES':'Configuración del proyecto','DE':'Projekt-Setup'},'txtDatePrinted':{},'txtCompanyName':{},'TextBox35':{'FR':'Fax','stringKey':34372,'text':'Fax','ES':'Fax','DE':'Fax'},'TextBox29':{'FR':'Adresse','stringKey':34373,'text':'Address','ES':'Dirección','DE':'Adresse'},'txtPageNumber':{'FR':'#','stringKey':34374,'text':'#','ES':'#','DE':'#'},'Q35':{},'TextBox26':{'FR':'Numéro de projet du client','stringKey':34375,'text':'Client\'s Project Number','ES':'Número de proyecto del cliente','DE':'Projektnummer des Kunden'},'TextBox27':{'FR':'Date de début','stringKey':34376,'text':'Start Date','ES':'Fecha de inicio','DE':'Startdatum'},'TextBox36':{'FR':'email','stringKey':34377,'text':'Email','ES':'Correo electrónico','DE':'E-Mail'},'TextBox30':{'FR':'Bureau','stringKey':34378,'text':'Office','ES':'Oficina','DE':'Büro'},'TextBox31':{'FR':'Gestionnaire de compte','stringKey':34379,'text':'Account Manager','ES':'Gerente de cuenta','DE':'Account Manager'},'TextBox32':{'FR':'Client','stringKey':34380,'text':'Client','ES':'Cliente','DE':'Kunde'},'TextBox33':{'FR':'Contact','stringKey':34381,'text':'Contact','ES':'Contacto','DE':'Kontakt'},'TextBox4':{},'TextBox28':{'FR':'Date d’échéance','stringKey':34382,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'Q11':{},'Total':{},'Q33':{},'Percentage':{},'Field19':{},'Q34':{},'txtDescription':{},'TextBox44':{'FR':'Description du projet','stringKey':34383,'text':'Project Description','ES':'Descripción del proyecto','DE':'Projektbeschreibung'},'TextBox45':{'FR':'Spécifications','stringKey':34367,'text':'Specifications','ES':'Especificaciones','DE':'Spezifikationen'},'TextBox46':{},'TextBox47':{'FR':'Type de projet','stringKey':34384,'text':'Project Type','ES':'Tipo de proyecto','DE':'Projekttyp'},'TextBox40':{},'txtClient':{}}")
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptRalriLioJobJacket))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Percentage = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Q33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Q34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Q35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Q11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.TextBox45 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox46 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox47 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SpecSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.srImages = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.srTasks = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Percentage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Q33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Q34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Q35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Q11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox46, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox47, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field19, Me.Percentage, Me.Total, Me.Field52, Me.TextBox26, Me.TextBox27, Me.TextBox28, Me.TextBox29, Me.TextBox30, Me.TextBox31, Me.txtClient, Me.Q33, Me.Q34, Me.Q35, Me.TextBox32, Me.TextBox33, Me.TextBox34, Me.TextBox35, Me.TextBox36, Me.TextBox40, Me.txtDescription, Me.TextBox44, Me.Q11, Me.txtAddress, Me.lblProject, Me.CFSubReport, Me.TextBox45, Me.TextBox46, Me.TextBox47, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.SpecSubReport})
        Me.Detail.Height = 2.021167!
        Me.Detail.Name = "Detail"
        '
        'Field19
        '
        Me.Field19.DataField = "ClientProjectNumber"
        Me.Field19.Height = 0.18!
        Me.Field19.Left = 1.3125!
        Me.Field19.Name = "Field19"
        Me.Field19.OutputFormat = resources.GetString("Field19.OutputFormat")
        Me.Field19.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0.2916664!
        Me.Field19.Width = 2.1245!
        '
        'Percentage
        '
        Me.Percentage.DataField = "StartDate"
        Me.Percentage.Height = 0.18!
        Me.Percentage.Left = 1.312!
        Me.Percentage.Name = "Percentage"
        Me.Percentage.OutputFormat = resources.GetString("Percentage.OutputFormat")
        Me.Percentage.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Percentage.Text = Nothing
        Me.Percentage.Top = 0.839!
        Me.Percentage.Width = 0.875!
        '
        'Total
        '
        Me.Total.DataField = "AccountManagerName"
        Me.Total.Height = 0.18!
        Me.Total.Left = 1.312!
        Me.Total.Name = "Total"
        Me.Total.OutputFormat = resources.GetString("Total.OutputFormat")
        Me.Total.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Total.Text = Nothing
        Me.Total.Top = 0.659!
        Me.Total.Width = 2.125!
        '
        'Field52
        '
        Me.Field52.DataField = "OfficeName"
        Me.Field52.Height = 0.18!
        Me.Field52.Left = 1.312!
        Me.Field52.Name = "Field52"
        Me.Field52.OutputFormat = resources.GetString("Field52.OutputFormat")
        Me.Field52.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field52.Text = Nothing
        Me.Field52.Top = 0.479!
        Me.Field52.Width = 2.125!
        '
        'TextBox26
        '
        Me.TextBox26.Height = 0.1875!
        Me.TextBox26.Left = 0.04166665!
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox26.Text = "Client's Project Number"
        Me.TextBox26.Top = 0.2916664!
        Me.TextBox26.Width = 1.208333!
        '
        'TextBox27
        '
        Me.TextBox27.Height = 0.18!
        Me.TextBox27.Left = 0.042!
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox27.Text = "Start Date"
        Me.TextBox27.Top = 0.839!
        Me.TextBox27.Width = 1.208333!
        '
        'TextBox28
        '
        Me.TextBox28.Height = 0.18!
        Me.TextBox28.Left = 0.042!
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox28.Text = "Due Date"
        Me.TextBox28.Top = 1.019!
        Me.TextBox28.Width = 1.208333!
        '
        'TextBox29
        '
        Me.TextBox29.Height = 0.18!
        Me.TextBox29.Left = 3.573!
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox29.Text = "Address"
        Me.TextBox29.Top = 1.372!
        Me.TextBox29.Width = 0.6875!
        '
        'TextBox30
        '
        Me.TextBox30.Height = 0.18!
        Me.TextBox30.Left = 0.04166665!
        Me.TextBox30.Name = "TextBox30"
        Me.TextBox30.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox30.Text = "Office"
        Me.TextBox30.Top = 0.4791664!
        Me.TextBox30.Width = 1.208333!
        '
        'TextBox31
        '
        Me.TextBox31.Height = 0.18!
        Me.TextBox31.Left = 0.042!
        Me.TextBox31.Name = "TextBox31"
        Me.TextBox31.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox31.Text = "Account Manager"
        Me.TextBox31.Top = 0.659!
        Me.TextBox31.Width = 1.208333!
        '
        'txtClient
        '
        Me.txtClient.DataField = "ClientFullName"
        Me.txtClient.Height = 0.18!
        Me.txtClient.Left = 4.302083!
        Me.txtClient.Name = "txtClient"
        Me.txtClient.OutputFormat = resources.GetString("txtClient.OutputFormat")
        Me.txtClient.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtClient.Text = Nothing
        Me.txtClient.Top = 0.2916665!
        Me.txtClient.Width = 3.083333!
        '
        'Q33
        '
        Me.Q33.DataField = "BillingContactName"
        Me.Q33.Height = 0.18!
        Me.Q33.Left = 4.302!
        Me.Q33.Name = "Q33"
        Me.Q33.OutputFormat = resources.GetString("Q33.OutputFormat")
        Me.Q33.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Q33.Text = Nothing
        Me.Q33.Top = 0.472!
        Me.Q33.Width = 3.083333!
        '
        'Q34
        '
        Me.Q34.DataField = "Phone"
        Me.Q34.Height = 0.18!
        Me.Q34.Left = 4.302!
        Me.Q34.Name = "Q34"
        Me.Q34.OutputFormat = resources.GetString("Q34.OutputFormat")
        Me.Q34.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Q34.Text = Nothing
        Me.Q34.Top = 0.652!
        Me.Q34.Width = 3.083333!
        '
        'Q35
        '
        Me.Q35.DataField = "Fax"
        Me.Q35.Height = 0.18!
        Me.Q35.Left = 4.302!
        Me.Q35.Name = "Q35"
        Me.Q35.OutputFormat = resources.GetString("Q35.OutputFormat")
        Me.Q35.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Q35.Text = Nothing
        Me.Q35.Top = 1.012!
        Me.Q35.Width = 3.083333!
        '
        'TextBox32
        '
        Me.TextBox32.Height = 0.18!
        Me.TextBox32.Left = 3.572917!
        Me.TextBox32.Name = "TextBox32"
        Me.TextBox32.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox32.Text = "Client"
        Me.TextBox32.Top = 0.2916665!
        Me.TextBox32.Width = 0.6875!
        '
        'TextBox33
        '
        Me.TextBox33.Height = 0.18!
        Me.TextBox33.Left = 3.573!
        Me.TextBox33.Name = "TextBox33"
        Me.TextBox33.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox33.Text = "Contact"
        Me.TextBox33.Top = 0.472!
        Me.TextBox33.Width = 0.6875!
        '
        'TextBox34
        '
        Me.TextBox34.Height = 0.18!
        Me.TextBox34.Left = 3.573!
        Me.TextBox34.Name = "TextBox34"
        Me.TextBox34.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox34.Text = "Phone"
        Me.TextBox34.Top = 0.652!
        Me.TextBox34.Width = 0.6875!
        '
        'TextBox35
        '
        Me.TextBox35.Height = 0.18!
        Me.TextBox35.Left = 3.573!
        Me.TextBox35.Name = "TextBox35"
        Me.TextBox35.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox35.Text = "Fax"
        Me.TextBox35.Top = 1.019!
        Me.TextBox35.Width = 0.6875!
        '
        'TextBox36
        '
        Me.TextBox36.Height = 0.18!
        Me.TextBox36.Left = 3.573!
        Me.TextBox36.Name = "TextBox36"
        Me.TextBox36.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox36.Text = "Email"
        Me.TextBox36.Top = 1.199!
        Me.TextBox36.Width = 0.6875!
        '
        'TextBox40
        '
        Me.TextBox40.DataField = "CompleteDate"
        Me.TextBox40.Height = 0.18!
        Me.TextBox40.Left = 1.312!
        Me.TextBox40.Name = "TextBox40"
        Me.TextBox40.OutputFormat = resources.GetString("TextBox40.OutputFormat")
        Me.TextBox40.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox40.Text = Nothing
        Me.TextBox40.Top = 1.019!
        Me.TextBox40.Width = 0.875!
        '
        'txtDescription
        '
        Me.txtDescription.CanShrink = True
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.09375!
        Me.txtDescription.Left = 0.031!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.OutputFormat = resources.GetString("txtDescription.OutputFormat")
        Me.txtDescription.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtDescription.Text = Nothing
        Me.txtDescription.Top = 1.917!
        Me.txtDescription.Width = 3.406!
        '
        'TextBox44
        '
        Me.TextBox44.Height = 0.1875!
        Me.TextBox44.Left = 0.03125!
        Me.TextBox44.Name = "TextBox44"
        Me.TextBox44.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold; text-" &
    "align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox44.Text = "Project Description"
        Me.TextBox44.Top = 1.6875!
        Me.TextBox44.Width = 3.41075!
        '
        'Q11
        '
        Me.Q11.DataField = "Email"
        Me.Q11.Height = 0.18!
        Me.Q11.Left = 4.302!
        Me.Q11.Name = "Q11"
        Me.Q11.OutputFormat = resources.GetString("Q11.OutputFormat")
        Me.Q11.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Q11.Text = Nothing
        Me.Q11.Top = 1.192!
        Me.Q11.Width = 3.083333!
        '
        'txtAddress
        '
        Me.txtAddress.Height = 0.18!
        Me.txtAddress.Left = 4.302!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.OutputFormat = resources.GetString("txtAddress.OutputFormat")
        Me.txtAddress.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 1.372!
        Me.txtAddress.Width = 3.083333!
        '
        'lblProject
        '
        Me.lblProject.Height = 0.21875!
        Me.lblProject.Left = 0.03125!
        Me.lblProject.Name = "lblProject"
        Me.lblProject.Style = "background-color: Black; color: White; font-size: 12pt; font-weight: bold"
        Me.lblProject.Text = "Project Setup"
        Me.lblProject.Top = 0.02083331!
        Me.lblProject.Width = 7.411458!
        '
        'CFSubReport
        '
        Me.CFSubReport.CloseBorder = False
        Me.CFSubReport.Height = 0.05208331!
        Me.CFSubReport.Left = 0.031!
        Me.CFSubReport.Name = "CFSubReport"
        Me.CFSubReport.Report = Nothing
        Me.CFSubReport.Top = 1.578!
        Me.CFSubReport.Width = 3.406!
        '
        'TextBox45
        '
        Me.TextBox45.Height = 0.1875!
        Me.TextBox45.Left = 3.573!
        Me.TextBox45.Name = "TextBox45"
        Me.TextBox45.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold; text-" &
    "align: left; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox45.Text = "Specifications"
        Me.TextBox45.Top = 1.687!
        Me.TextBox45.Width = 3.8115!
        '
        'TextBox46
        '
        Me.TextBox46.DataField = "ProjectTypeName"
        Me.TextBox46.Height = 0.18!
        Me.TextBox46.Left = 1.312!
        Me.TextBox46.Name = "TextBox46"
        Me.TextBox46.OutputFormat = resources.GetString("TextBox46.OutputFormat")
        Me.TextBox46.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox46.Text = Nothing
        Me.TextBox46.Top = 1.199!
        Me.TextBox46.Width = 2.125!
        '
        'TextBox47
        '
        Me.TextBox47.Height = 0.18!
        Me.TextBox47.Left = 0.041!
        Me.TextBox47.Name = "TextBox47"
        Me.TextBox47.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox47.Text = "Project Type"
        Me.TextBox47.Top = 1.199!
        Me.TextBox47.Width = 1.208!
        '
        'TextBox1
        '
        Me.TextBox1.Height = 0.18!
        Me.TextBox1.Left = 3.573!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox1.Text = "Cell"
        Me.TextBox1.Top = 0.832!
        Me.TextBox1.Width = 0.6875!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "Cell"
        Me.TextBox2.Height = 0.18!
        Me.TextBox2.Left = 4.302!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "color: Black; font-size: 7pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.839!
        Me.TextBox2.Width = 3.083333!
        '
        'TextBox3
        '
        Me.TextBox3.CanShrink = True
        Me.TextBox3.Height = 0.18!
        Me.TextBox3.Left = 0.042!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 7pt; font-weight: bold; vertical-align: middle"
        Me.TextBox3.Text = "Campaign Name"
        Me.TextBox3.Top = 1.379!
        Me.TextBox3.Width = 1.21!
        '
        'TextBox4
        '
        Me.TextBox4.CanShrink = True
        Me.TextBox4.DataField = "CampaignName"
        Me.TextBox4.Height = 0.18!
        Me.TextBox4.Left = 1.312!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "font-size: 7pt; vertical-align: middle; ddo-font-vertical: none"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 1.379!
        Me.TextBox4.Width = 2.13!
        '
        'SpecSubReport
        '
        Me.SpecSubReport.CloseBorder = False
        Me.SpecSubReport.Height = 0.09400016!
        Me.SpecSubReport.Left = 3.573!
        Me.SpecSubReport.Name = "SpecSubReport"
        Me.SpecSubReport.Report = Nothing
        Me.SpecSubReport.Top = 1.875!
        Me.SpecSubReport.Width = 3.812!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.01041664!
        Me.PageHeader.Name = "PageHeader"
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Height = 0.2520833!
        Me.txtCompanyName.Left = 0!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 12pt; font-weight: bold; ddo-char-set: 1"
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.246!
        Me.txtCompanyName.Width = 3.042!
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
        Me.txtPageNumber.Left = 3.270833!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.04166681!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 3.989583!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.04166681!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.864583!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.04166681!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.739583!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.04166681!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 5.244792!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.05208343!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Image1, Me.txtCompanyName})
        Me.ReportHeader1.Height = 0.5208332!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Height = 0.498!
        Me.Image1.HyperLink = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 3.042!
        Me.Image1.LineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0.0!
        Me.Image1.Width = 4.4375!
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srImages})
        Me.ReportFooter1.Height = 0.1666667!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'srImages
        '
        Me.srImages.CloseBorder = False
        Me.srImages.Height = 0.1041667!
        Me.srImages.Left = 0.0!
        Me.srImages.Name = "srImages"
        Me.srImages.Report = Nothing
        Me.srImages.Top = 0.0!
        Me.srImages.Width = 7.416667!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Height = 0.0!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srTasks})
        Me.GroupFooter1.Height = 0.1458333!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'srTasks
        '
        Me.srTasks.CloseBorder = False
        Me.srTasks.Height = 0.1041667!
        Me.srTasks.Left = 0.0!
        Me.srTasks.Name = "srTasks"
        Me.srTasks.Report = Nothing
        Me.srTasks.Top = 0.0!
        Me.srTasks.Width = 7.427083!
        '
        'rptRalriLioJobJacket
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.4795!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Percentage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Q33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Q34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Q35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Q11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox46, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox47, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Runs for each detail row. It writes the title and address and refreshes the custom-field and
    ''' spec subreports. It then reads this project's scheduled tasks and runs the rollup over the
    ''' TaskKey, SummaryTaskKey and EstHours columns, optionally filters the view to summary rows,
    ''' and attaches a task subreport only when the rights allow it and rows remain.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
        lblProject.Text = Me.Fields("ProjectNumber").Value & " - " & Me.Fields("ProjectName").Value
        ' FormatAddress receives the seven address columns in a fixed order, from Address1 to
        ' Country.
        txtAddress.Text = GALTEVIO.Reports.Framework.Common.FormatAddress(Me.Fields("Address1").Value, Me.Fields("Address2").Value, Me.Fields("Address3").Value, Me.Fields("City").Value, Me.Fields("State").Value, Me.Fields("PostalCode").Value, Me.Fields("Country").Value)


        ' A null CustomFieldKey becomes 0, which hides the custom fields subreport.
        GetCF(m.OverrideNull(Me.Fields("CustomFieldKey").Value, 0))

        ' Specs are loaded with miProjectKey as set by the caller, not with the row's ProjectKey
        ' field that the task query uses.
        GetSpecs(miProjectKey)

        ' d is shared by GetCF, GetSpecs and this query. Parameters are cleared before each
        ' command so earlier ones are not sent again.
        d.RemoveParameters()
        ' Only rows flagged ScheduleTask = 1 for this row's ProjectKey are read, in ProjectOrder.
        ' A null key becomes 0.
        Dim dv As DataView = d.ExecuteDataView(CommandType.Text, "Select * from vTaskSummary (nolock) Where ScheduleTask = 1 and ProjectKey = " & m.OverrideNull(Me.Fields("ProjectKey").Value, 0) & " order by ProjectOrder")
        ' The rollup runs before RowFilter is set, so it works over every scheduled task,
        ' including rows the filter hides afterwards.
        m.RollupValues(dv, "TaskKey", "SummaryTaskKey", "EstHours", "EstHours", "MoneyTask = 1")
        ' Only rows whose TaskType is 1 or whose SummaryTaskKey is 0 are kept. Any other flag
        ' value lists every row.
        If miShowSummaryTasksOnly = 1 Then dv.RowFilter = "TaskType = 1 Or SummaryTaskKey = 0 "


        ' The task subreport is hidden on every pass. It is shown only when the session has the
        ' rights below and rows remain after the filter.
        Me.srTasks.Visible = False
        ' Or evaluates both sides, so s must be assigned before the report runs, whatever rights
        ' the session has.
        If s.Right("prjviewtasks") Or (s.ClientVendorLogin And s.Right("client_schedule")) Then
            ' Populated is read after the task query. The rollup call in between works on the
            ' view, not on d.
            If d.Populated Then
                ' dv.Count counts only the rows that pass the RowFilter set above.
                If dv.Count > 0 Then
                    Me.srTasks.Visible = True
                    ' A new subreport is built on every qualifying pass, replacing the one
                    ' attached for an earlier row.
                    Dim rptTasks As New rptRalriLioJobJacketTasks
                    ' The task subreport gets the same summary flag and session as this report.
                    rptTasks.miShowSummaryTasksOnly = miShowSummaryTasksOnly
                    rptTasks.s = s
                    rptTasks.mlProjectKey = Me.Fields("ProjectKey").Value
                    ' The view handed over already has the rollup applied and the RowFilter set,
                    ' so the subreport sees only the rows that pass the filter.
                    rptTasks.DataSource = dv
                    Me.srTasks.Report = rptTasks
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Binds the custom fields subreport for one field set by calling spCF_GetFieldData with the
    ''' key and PrintMode 1, and shows it only when the result is populated. Every branch sets
    ''' Visible, so a row without custom fields never shows the previous row's.
    ''' </summary>
    Private Sub GetCF(ByVal lCustomFieldKey As Long)
        ' Keys of 0 or below hide the custom fields subreport without querying.
        If lCustomFieldKey > 0 Then

            d.RemoveParameters()
            d.AddParameter("@ObjectFieldSetKey", lCustomFieldKey)
            d.AddParameter("@PrintMode", 1)
            Dim dv As DataView = d.ExecuteDataView("spCF_GetFieldData")
            If d.Populated Then
                Dim rpt As New rptRalriLioJobJacketCF
                rpt.DataSource = dv
                Me.CFSubReport.Report = rpt
                Me.CFSubReport.Visible = True
            Else
                Me.CFSubReport.Visible = False
            End If

        Else
            Me.CFSubReport.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Binds the spec subreport from sptSpecSheetGetList for the Project entity with this key.
    ''' Unlike GetCF, a key of 0 or below changes nothing, so the subreport keeps its earlier Report
    ''' and visibility. Detail_Format passes the same miProjectKey on every row, so each detail pass
    ''' repeats the same query.
    ''' </summary>
    Private Sub GetSpecs(ByVal lProjectKey As Long)
        Dim rpt As New rptRalriLioJobJacketDetailSpec
        Dim dv As DataView
        'sub for specs ******************************
        If lProjectKey > 0 Then

            d.RemoveParameters()
            d.AddParameter("@Entity", "Project")
            d.AddParameter("@EntityKey", lProjectKey)
            dv = d.ExecuteDataView("sptSpecSheetGetList")
            If d.Populated Then
                rpt.DataSource = dv
                Me.SpecSubReport.Report = rpt
                Me.SpecSubReport.Visible = True
            Else
                Me.SpecSubReport.Visible = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Handles BeforePrint without doing anything, and all per-row work happens in Detail_Format.
    ''' </summary>
    Private Sub Detail_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.BeforePrint
    End Sub
    ''' <summary>
    ''' Wired through Handles Me.ReportStart, so it fires for this report whatever the method name
    ''' says.
    ''' </summary>
    Private Sub rptJobJacket_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' The print date is set once at report start, so every page shows the same value.
        txtDatePrinted.Text = datePrinted
    End Sub

    ''' <summary>
    ''' Hides srImages each time the footer formats, so the footer shows none of its content.
    ''' </summary>
    Private Sub ReportFooter1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportFooter1.Format
        srImages.Visible = False
    End Sub

    ''' <summary>
    ''' Chooses and sizes the logo. When ClientKey is above 0, it reads the client's CustomLogo and
    ''' tries logoPath with that name appended. Otherwise, or if that file is missing, it tries the
    ''' path LogoPath returns for reportLogo, and it hides the picture when neither file exists.
    ''' </summary>
    Private Sub ReportHeader1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportHeader1.Format
        Dim oImage As GrapeCity.ActiveReports.SectionReportModel.Picture
        ' The header formats once, so the first row's ClientKey decides the logo. A null key
        ' becomes 0, and a key of 0 skips the company lookup.
        ClientKey = m.OverrideNull(Me.Fields("ClientKey").Value, 0)
        Dim customLogo As String = ""
        Dim logoPath As String


        If ClientKey > 0 Then
            Dim rData As DataRow = f.GetCompanyRow(ClientKey)
            customLogo = m.OverrideNull(rData.Item("CustomLogo"))
        End If

        ' The custom name is appended to this path for the first check, and the fallback below
        ' replaces logoPath entirely.
        logoPath = m.LogoPath(rootPath)
        ' The client's custom logo is tried first. If that file is not found, the report logo is
        ' tried. If neither exists, the picture is hidden.
        If m.FileExists(logoPath & customLogo) Then
            oImage = Me.Image1
            Dim bytes() As Byte = System.IO.File.ReadAllBytes(logoPath & customLogo)
            ' Reading all bytes first closes the file straight away. Image.FromStream needs its
            ' stream to stay open for the image's lifetime, so this stream is not disposed.
            Dim ms As IO.MemoryStream = New IO.MemoryStream(bytes)
            oImage.Image = System.Drawing.Image.FromStream(ms)
            oImage.Visible = True
            oImage.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
            ' Alignment changes from the designer's TopLeft to Center. Top and Left move the
            ' picture from its designed 3.042-inch left offset to the section's corner.
            oImage.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.Center
            oImage.Top = 0
            oImage.Left = 0
            ' Pixel height divided by vertical DPI gives the height in inches, which is the
            ' report's unit. For example, 300 px at 150 dpi gives a 2 inch tall picture.
            oImage.Height = oImage.Image.Height / oImage.Image.VerticalResolution
            ' The picture spans the full print width of 7.4795 inches. Zoom with Center alignment
            ' keeps the aspect ratio and centres the logo horizontally.
            oImage.Width = Me.PrintWidth
            ' Clearing the local variable only drops this reference, and Image1 keeps the loaded
            ' image.
            oImage = Nothing
        Else
            ' Reached when the first path does not exist, so reportLogo supplies the second
            ' candidate.
            logoPath = m.LogoPath(rootPath, reportLogo)
            If m.FileExists(logoPath) Then
                ' Repeats the custom branch's loading and sizing steps line for line, so a change
                ' to one branch does not reach the other.
                oImage = Me.Image1
                Dim bytes() As Byte = System.IO.File.ReadAllBytes(logoPath)
                Dim ms As IO.MemoryStream = New IO.MemoryStream(bytes)
                oImage.Image = System.Drawing.Image.FromStream(ms)
                oImage.Visible = True
                oImage.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
                oImage.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.Center
                oImage.Top = 0
                oImage.Left = 0
                oImage.Height = oImage.Image.Height / oImage.Image.VerticalResolution
                oImage.Width = Me.PrintWidth
                oImage = Nothing
            Else
                Me.Image1.Visible = False
                ' Zero height stops the header from keeping the designer's 0.498 inch of blank
                ' space when there is no logo.
                Me.Image1.Height = 0
            End If
        End If


    End Sub

End Class
End Namespace
