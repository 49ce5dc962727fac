' Produces a one-page lead snapshot report: ReportStart turns Scope into a row-filter string once,
' and then the Format event of Detail1 fills each lead row. For each row it formats a contact
' address and a company address, loads the lead's activity history through the DAL when
' ViewOtherActivitiesRight is set, and attaches up to three custom-field subreports. The filter is
' narrowed by ActivityFilter, FolderKeys and UserKey. The public fields are read during the run,
' so the caller sets them first. ActivityFilter is shared between the start event and every row,
' while the DAL object and dv are reused from row to row.
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
''' <summary>
''' One-page lead summary. The caller sets the public fields before running, and the data source
''' supplies one row per lead with the contact, company and opportunity columns bound below.
''' </summary>
Public Class rptLeadSnapshot
    Inherits ActiveReportBase

    Public UserLeadKey As Int64
    ''' <summary>
    ''' Gates the whole history block in Detail1_Format; when it is False neither the stored
    ''' procedure nor the activity subreport is touched.
    ''' </summary>
    Public ViewOtherActivitiesRight As Boolean = False
    Public UseActivityFolders As Boolean = False
    ''' <summary>
    ''' A comma-separated list placed as-is inside an SQL-style IN (...) clause of the RowFilter,
    ''' with folder 0 appended after it.
    ''' </summary>
    Public FolderKeys As String
    ''' <summary>
    ''' Compared with AssignedUserKey so that private activities show only for this user.
    ''' </summary>
    Public UserKey As Int64
    ''' <summary>
    ''' 1 means completed in the last month, 2 the last year, 3 not completed, 0 no period filter.
    ''' Any other value leaves ActivityFilter empty.
    ''' </summary>
    Public Scope As Byte

    ''' <summary>
    ''' One DAL instance serves every detail row; RemoveParameters runs before each call so the
    ''' parameters from the previous row do not pile up.
    ''' </summary>
    Private d As New GALTEVIO.Framework.DAL
    ''' <summary>
    ''' Replaced on each row that queries history; each activity subreport receives the view that
    ''' was current when it was built.
    ''' </summary>
    Private dv As DataView
    ''' <summary>
    ''' The three custom-field placeholders are reset to Nothing at the start of each row and get a
    ''' new rptFormDetailCF only when their lookup returns rows.
    ''' </summary>
    Private WithEvents SubContactCustomFields As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents SubCompanyCustomFields As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents SubOpportunityCustomFields As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' Its visibility is recomputed on every row from whether any of the three custom-field lookups
    ''' found values.
    ''' </summary>
    Private WithEvents lblCustomFields As GrapeCity.ActiveReports.SectionReportModel.Label

    ''' <summary>
    ''' Set once in ReportStart and read by every Format call; an empty string means no period term
    ''' is added to the activity filter.
    ''' </summary>
    Private ActivityFilter As String = ""

    ''' <summary>
    ''' Builds the designer controls and then registers the translation table that the localize call
    ''' in ReportStart and the control captions rely on.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Keys are control names plus S_35971, which the localize call in ReportStart reads. Each
        ' entry pairs a stringKey with per-language text.
        loadLanguage("{'txtOppDescription':{'FR':'OppDescription','stringKey':34308,'text':'OppDescription','ES':'OppDescription','DE':'OppDescription'},'txtProjectTypeName':{'FR':'ProjectTypeName','stringKey':34312,'text':'ProjectTypeName','ES':'ProjectTypeName','DE':'ProjectTypeName'},'txtPersonalWork':{'FR':'Travail personnel','stringKey':34309,'text':'PersonalWork','ES':'PersonalWork','DE':'PersonalWork'},'txtFullName':{'FR':'Fullname','stringKey':34310,'text':'FullName','ES':'Fullname','DE':'Fullname'},'txtSourceName':{'FR':'Sourcename','stringKey':34311,'text':'SourceName','ES':'SourceName','DE':'Sourcename'},'txtOppAmount':{'FR':'OppAmount (OppAmount)','stringKey':34324,'text':'OppAmount','ES':'OppAmount','DE':'OppAmount'},'S_35971':{'text':'Lead Snapshot','DE':'Lead-Snapshot','stringKey':35971,'ES':'Instantánea de cliente potencial','FR':'Instantané principal'},'txtTitle':{'FR':'Titre','stringKey':34313,'text':'Title','ES':'Título','DE':'Titel'},'txtCell':{'FR':'Cellule','stringKey':34314,'text':'Cell','ES':'celda','DE':'Zelle'},'txtDepartment':{'FR':'Département','stringKey':34315,'text':'Department','ES':'Departamento','DE':'Abteilung'},'TextBox3':{'FR':'Companyname','stringKey':34316,'text':'CompanyName','ES':'Companyname','DE':'Companyname'},'txtHobbies':{'FR':'Loisirs','stringKey':34317,'text':'Hobbies','ES':'Pasatiempos','DE':'Hobbys'},'txtAssistantEmail':{'FR':'AssistantEmail','stringKey':34318,'text':'AssistantEmail','ES':'AssistantEmail','DE':'AssistantEmail'},'txtCompanyPhone':{'FR':'SociétéPhone','stringKey':34319,'text':'CompanyPhone','ES':'CompanyPhone','DE':'CompanyPhone'},'txtUserRole':{'FR':'UserRole (userRole)','stringKey':34320,'text':'UserRole','ES':'UserRole','DE':'Userrole'},'txtCompanyName':{'text':'CompanyName','stringKey':34316},'txtCompanyWebsite':{'FR':'SociétéWebsite','stringKey':34321,'text':'CompanyWebsite','ES':'Sitio web de la empresa','DE':'UnternehmenWebsite'},'txtSpouseName':{'FR':'Nom du conjoint','stringKey':34322,'text':'SpouseName','ES':'SpouseName','DE':'SpouseName'},'txtBusinessAddress':{'FR':'BusinessAddress (businessAddress)','stringKey':34323,'text':'BusinessAddress','ES':'BusinessAddress','DE':'BusinessAddress'},'txtAssistantPhone':{'FR':'AssistantPhone','stringKey':34325,'text':'AssistantPhone','ES':'AssistantPhone','DE':'AssistantPhone'},'txtAnniversary':{'FR':'Anniversaire','stringKey':34326,'text':'Anniversary','ES':'Aniversario','DE':'Jahrestag'},'txtAssistant':{'FR':'Assistant','stringKey':34327,'text':'Assistant','ES':'Asistente','DE':'Assistent'},'txtCompanyTypeName':{'FR':'SociétéTypeName','stringKey':34328,'text':'CompanyTypeName','ES':'CompanyTypeName','DE':'CompanyTypeName'},'txtBirthday':{'FR':'Anniversaire','stringKey':34329,'text':'Birthday','ES':'Cumpleaños','DE':'Geburtstag'},'txtOppSubject':{'FR':'OppSubject (OppSubject)','stringKey':34330,'text':'OppSubject','ES':'OppSubject','DE':'OppSubject'},'txtLeadOwnerName':{'FR':'LeadOwnerName (en)','stringKey':34331,'text':'LeadOwnerName','ES':'LeadOwnerName','DE':'LeadOwnerName'},'txtEmail':{'FR':'email','stringKey':34332,'text':'Email','ES':'Correo electrónico','DE':'E-Mail'},'txtChildren':{'FR':'Enfants','stringKey':34333,'text':'Children','ES':'Niños','DE':'Kinder'}}")
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' PageHeader1 and PageFooter1 are both zero-height, so all visible content sits in Detail1.
    ''' </summary>
    Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Friend WithEvents Label25 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtSourceName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtCompanyTypeName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label11 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label26 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtOppAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label27 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtProjectTypeName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label28 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtOppDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label29 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtOppSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtFullName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtCell As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtPersonalWork As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtEmail As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents txtLeadOwnerName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtDepartment As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtUserRole As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label12 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtAssistant As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label13 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtAssistantPhone As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label14 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtAssistantEmail As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label15 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtBirthday As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label16 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtAnniversary As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label17 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtSpouseName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtChildren As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtHobbies As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label20 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label21 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtCompanyPhone As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label22 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Bound to the Fax column and placed beside the "Company Fax" label; its design-time Text is
    ''' only shown when no bound value replaces it.
    ''' </summary>
    Friend WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label23 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtBusinessAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label24 As GrapeCity.ActiveReports.SectionReportModel.Label
    Friend WithEvents txtCompanyWebsite As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Starts with no report; Detail1_Format assigns a rptLeadSnapshotActivity only when filtered
    ''' history rows exist.
    ''' </summary>
    Friend WithEvents subActivities As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptLeadSnapshot))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtFullName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCell = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPersonalWork = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEmail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLeadOwnerName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDepartment = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtUserRole = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAssistant = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAssistantPhone = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label14 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAssistantEmail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label15 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBirthday = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label16 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAnniversary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label17 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtSpouseName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtChildren = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtHobbies = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label21 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtCompanyPhone = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBusinessAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label24 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtCompanyWebsite = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label25 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtSourceName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.subActivities = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtCompanyTypeName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtOppAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtProjectTypeName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label28 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtOppDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label29 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtOppSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SubContactCustomFields = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.SubCompanyCustomFields = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.SubOpportunityCustomFields = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.lblCustomFields = New GrapeCity.ActiveReports.SectionReportModel.Label()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFullName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCell, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPersonalWork, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLeadOwnerName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDepartment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserRole, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssistant, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssistantPhone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssistantEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBirthday, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAnniversary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpouseName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtChildren, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHobbies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyPhone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBusinessAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyWebsite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSourceName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyTypeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOppAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectTypeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOppDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOppSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustomFields, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0.0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.Label6, Me.Label8, Me.txtFullName, Me.txtTitle, Me.txtCell, Me.txtPersonalWork, Me.txtEmail, Me.txtLeadOwnerName, Me.Label9, Me.txtDepartment, Me.Label10, Me.txtUserRole, Me.Label12, Me.txtAssistant, Me.Label13, Me.txtAssistantPhone, Me.Label14, Me.txtAssistantEmail, Me.Label15, Me.txtBirthday, Me.Label16, Me.txtAnniversary, Me.Label17, Me.txtSpouseName, Me.Label18, Me.txtChildren, Me.Label19, Me.txtHobbies, Me.Label20, Me.txtCompanyName, Me.Label21, Me.txtCompanyPhone, Me.Label22, Me.TextBox3, Me.Label23, Me.txtBusinessAddress, Me.Label24, Me.txtCompanyWebsite, Me.Label25, Me.txtSourceName, Me.subActivities, Me.Label7, Me.txtCompanyTypeName, Me.Label11, Me.Label26, Me.txtOppAmount, Me.Label27, Me.txtProjectTypeName, Me.Label28, Me.txtOppDescription, Me.Label29, Me.txtOppSubject, Me.SubContactCustomFields, Me.SubCompanyCustomFields, Me.SubOpportunityCustomFields, Me.lblCustomFields})
        Me.Detail1.Height = 3.93625!
        Me.Detail1.Name = "Detail1"
        '
        'Label1
        '
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.0!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "background-color: Black; color: White; font-weight: bold"
        Me.Label1.Text = "Lead Details"
        Me.Label1.Top = 1.4375!
        Me.Label1.Width = 10.0!
        '
        'Label2
        '
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 0.125!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 8pt; text-align: right"
        Me.Label2.Tag = "detail"
        Me.Label2.Text = "Contact"
        Me.Label2.Top = 0.0625!
        Me.Label2.Width = 1.4375!
        '
        'Label3
        '
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0.125!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-size: 8pt; text-align: right"
        Me.Label3.Tag = "detail"
        Me.Label3.Text = "Title"
        Me.Label3.Top = 0.25!
        Me.Label3.Width = 1.4375!
        '
        'Label4
        '
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 0.125!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-size: 8pt; text-align: right"
        Me.Label4.Tag = "detail"
        Me.Label4.Text = "Cell Phone"
        Me.Label4.Top = 0.4375!
        Me.Label4.Width = 1.4375!
        '
        'Label5
        '
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0.125!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-size: 8pt; text-align: right"
        Me.Label5.Tag = "detail"
        Me.Label5.Text = "Email"
        Me.Label5.Top = 0.625!
        Me.Label5.Width = 1.4375!
        '
        'Label6
        '
        Me.Label6.Height = 0.1875!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0.125!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-size: 8pt; text-align: right"
        Me.Label6.Tag = "detail"
        Me.Label6.Text = "Personal Work"
        Me.Label6.Top = 0.8125!
        Me.Label6.Width = 1.4375!
        '
        'Label8
        '
        Me.Label8.Height = 0.1875!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 0.125!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "font-size: 8pt; text-align: right"
        Me.Label8.Tag = "detail"
        Me.Label8.Text = "Contact Owner"
        Me.Label8.Top = 1.0!
        Me.Label8.Width = 1.4375!
        '
        'txtFullName
        '
        Me.txtFullName.DataField = "FullName"
        Me.txtFullName.Height = 0.1875!
        Me.txtFullName.Left = 1.625!
        Me.txtFullName.Name = "txtFullName"
        Me.txtFullName.Style = "font-size: 8pt"
        Me.txtFullName.Tag = "detail"
        Me.txtFullName.Text = "FullName"
        Me.txtFullName.Top = 0.0625!
        Me.txtFullName.Width = 1.8125!
        '
        'txtTitle
        '
        Me.txtTitle.DataField = "Title"
        Me.txtTitle.Height = 0.1875!
        Me.txtTitle.Left = 1.625!
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Style = "font-size: 8pt"
        Me.txtTitle.Tag = "detail"
        Me.txtTitle.Text = "Title"
        Me.txtTitle.Top = 0.25!
        Me.txtTitle.Width = 1.8125!
        '
        'txtCell
        '
        Me.txtCell.DataField = "Cell"
        Me.txtCell.Height = 0.1875!
        Me.txtCell.Left = 1.625!
        Me.txtCell.Name = "txtCell"
        Me.txtCell.Style = "font-size: 8pt"
        Me.txtCell.Tag = "detail"
        Me.txtCell.Text = "Cell"
        Me.txtCell.Top = 0.4375!
        Me.txtCell.Width = 1.8125!
        '
        'txtPersonalWork
        '
        Me.txtPersonalWork.Height = 0.1875!
        Me.txtPersonalWork.Left = 1.625!
        Me.txtPersonalWork.Name = "txtPersonalWork"
        Me.txtPersonalWork.Style = "font-size: 8pt"
        Me.txtPersonalWork.Tag = "detail"
        Me.txtPersonalWork.Text = "PersonalWork"
        Me.txtPersonalWork.Top = 0.8125!
        Me.txtPersonalWork.Width = 1.8125!
        '
        'txtEmail
        '
        Me.txtEmail.DataField = "Email"
        Me.txtEmail.Height = 0.1875!
        Me.txtEmail.Left = 1.625!
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Style = "font-size: 8pt"
        Me.txtEmail.Tag = "detail"
        Me.txtEmail.Text = "Email"
        Me.txtEmail.Top = 0.625!
        Me.txtEmail.Width = 1.8125!
        '
        'txtLeadOwnerName
        '
        Me.txtLeadOwnerName.DataField = "LeadOwnerName"
        Me.txtLeadOwnerName.Height = 0.1875!
        Me.txtLeadOwnerName.Left = 1.625!
        Me.txtLeadOwnerName.Name = "txtLeadOwnerName"
        Me.txtLeadOwnerName.Style = "font-size: 8pt"
        Me.txtLeadOwnerName.Tag = "detail"
        Me.txtLeadOwnerName.Text = "LeadOwnerName"
        Me.txtLeadOwnerName.Top = 1.0!
        Me.txtLeadOwnerName.Width = 1.8125!
        '
        'Label9
        '
        Me.Label9.Height = 0.1875!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 0.125!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "font-size: 8pt; text-align: right"
        Me.Label9.Tag = "detail"
        Me.Label9.Text = "Department"
        Me.Label9.Top = 1.6875!
        Me.Label9.Width = 1.4375!
        '
        'txtDepartment
        '
        Me.txtDepartment.DataField = "Department"
        Me.txtDepartment.Height = 0.1875!
        Me.txtDepartment.Left = 1.625!
        Me.txtDepartment.Name = "txtDepartment"
        Me.txtDepartment.Style = "font-size: 8pt"
        Me.txtDepartment.Tag = "detail"
        Me.txtDepartment.Text = "Department"
        Me.txtDepartment.Top = 1.6875!
        Me.txtDepartment.Width = 1.8125!
        '
        'Label10
        '
        Me.Label10.Height = 0.1875!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 0.125!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "font-size: 8pt; text-align: right"
        Me.Label10.Tag = "detail"
        Me.Label10.Text = "Role"
        Me.Label10.Top = 1.875!
        Me.Label10.Width = 1.4375!
        '
        'txtUserRole
        '
        Me.txtUserRole.DataField = "UserRole"
        Me.txtUserRole.Height = 0.1875!
        Me.txtUserRole.Left = 1.625!
        Me.txtUserRole.Name = "txtUserRole"
        Me.txtUserRole.Style = "font-size: 8pt"
        Me.txtUserRole.Tag = "detail"
        Me.txtUserRole.Text = "UserRole"
        Me.txtUserRole.Top = 1.875!
        Me.txtUserRole.Width = 1.8125!
        '
        'Label12
        '
        Me.Label12.Height = 0.1875!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 0.125!
        Me.Label12.Name = "Label12"
        Me.Label12.Style = "font-size: 8pt; text-align: right"
        Me.Label12.Tag = "detail"
        Me.Label12.Text = "Assistant"
        Me.Label12.Top = 2.0625!
        Me.Label12.Width = 1.4375!
        '
        'txtAssistant
        '
        Me.txtAssistant.DataField = "Assistant"
        Me.txtAssistant.Height = 0.1875!
        Me.txtAssistant.Left = 1.625!
        Me.txtAssistant.Name = "txtAssistant"
        Me.txtAssistant.Style = "font-size: 8pt"
        Me.txtAssistant.Tag = "detail"
        Me.txtAssistant.Text = "Assistant"
        Me.txtAssistant.Top = 2.0625!
        Me.txtAssistant.Width = 1.8125!
        '
        'Label13
        '
        Me.Label13.Height = 0.1875!
        Me.Label13.HyperLink = Nothing
        Me.Label13.Left = 0.125!
        Me.Label13.Name = "Label13"
        Me.Label13.Style = "font-size: 8pt; text-align: right"
        Me.Label13.Tag = "detail"
        Me.Label13.Text = "Assistant's Phone"
        Me.Label13.Top = 2.25!
        Me.Label13.Width = 1.4375!
        '
        'txtAssistantPhone
        '
        Me.txtAssistantPhone.DataField = "AssistantPhone"
        Me.txtAssistantPhone.Height = 0.1875!
        Me.txtAssistantPhone.Left = 1.625!
        Me.txtAssistantPhone.Name = "txtAssistantPhone"
        Me.txtAssistantPhone.Style = "font-size: 8pt"
        Me.txtAssistantPhone.Tag = "detail"
        Me.txtAssistantPhone.Text = "AssistantPhone"
        Me.txtAssistantPhone.Top = 2.25!
        Me.txtAssistantPhone.Width = 1.8125!
        '
        'Label14
        '
        Me.Label14.Height = 0.1875!
        Me.Label14.HyperLink = Nothing
        Me.Label14.Left = 0.125!
        Me.Label14.Name = "Label14"
        Me.Label14.Style = "font-size: 8pt; text-align: right"
        Me.Label14.Tag = "detail"
        Me.Label14.Text = "Assistant's Emal"
        Me.Label14.Top = 2.4375!
        Me.Label14.Width = 1.4375!
        '
        'txtAssistantEmail
        '
        Me.txtAssistantEmail.DataField = "AssistantEmail"
        Me.txtAssistantEmail.Height = 0.1875!
        Me.txtAssistantEmail.Left = 1.625!
        Me.txtAssistantEmail.Name = "txtAssistantEmail"
        Me.txtAssistantEmail.Style = "font-size: 8pt"
        Me.txtAssistantEmail.Tag = "detail"
        Me.txtAssistantEmail.Text = "AssistantEmail"
        Me.txtAssistantEmail.Top = 2.4375!
        Me.txtAssistantEmail.Width = 1.8125!
        '
        'Label15
        '
        Me.Label15.Height = 0.1875!
        Me.Label15.HyperLink = Nothing
        Me.Label15.Left = 3.5625!
        Me.Label15.Name = "Label15"
        Me.Label15.Style = "font-size: 8pt; text-align: right"
        Me.Label15.Tag = "detail"
        Me.Label15.Text = "Birthday"
        Me.Label15.Top = 1.6875!
        Me.Label15.Width = 1.4375!
        '
        'txtBirthday
        '
        Me.txtBirthday.DataField = "Birthday"
        Me.txtBirthday.Height = 0.1875!
        Me.txtBirthday.Left = 5.0625!
        Me.txtBirthday.Name = "txtBirthday"
        Me.txtBirthday.OutputFormat = resources.GetString("txtBirthday.OutputFormat")
        Me.txtBirthday.Style = "font-size: 8pt"
        Me.txtBirthday.Tag = "detail"
        Me.txtBirthday.Text = "Birthday"
        Me.txtBirthday.Top = 1.6875!
        Me.txtBirthday.Width = 1.8125!
        '
        'Label16
        '
        Me.Label16.Height = 0.1875!
        Me.Label16.HyperLink = Nothing
        Me.Label16.Left = 3.5625!
        Me.Label16.Name = "Label16"
        Me.Label16.Style = "font-size: 8pt; text-align: right"
        Me.Label16.Tag = "detail"
        Me.Label16.Text = "Anniversary"
        Me.Label16.Top = 1.875!
        Me.Label16.Width = 1.4375!
        '
        'txtAnniversary
        '
        Me.txtAnniversary.DataField = "Anniversary"
        Me.txtAnniversary.Height = 0.1875!
        Me.txtAnniversary.Left = 5.0625!
        Me.txtAnniversary.Name = "txtAnniversary"
        Me.txtAnniversary.OutputFormat = resources.GetString("txtAnniversary.OutputFormat")
        Me.txtAnniversary.Style = "font-size: 8pt"
        Me.txtAnniversary.Tag = "detail"
        Me.txtAnniversary.Text = "Anniversary"
        Me.txtAnniversary.Top = 1.875!
        Me.txtAnniversary.Width = 1.8125!
        '
        'Label17
        '
        Me.Label17.Height = 0.1875!
        Me.Label17.HyperLink = Nothing
        Me.Label17.Left = 3.5625!
        Me.Label17.Name = "Label17"
        Me.Label17.Style = "font-size: 8pt; text-align: right"
        Me.Label17.Tag = "detail"
        Me.Label17.Text = "Spouce/Partner"
        Me.Label17.Top = 2.0625!
        Me.Label17.Width = 1.4375!
        '
        'txtSpouseName
        '
        Me.txtSpouseName.DataField = "SpouseName"
        Me.txtSpouseName.Height = 0.1875!
        Me.txtSpouseName.Left = 5.0625!
        Me.txtSpouseName.Name = "txtSpouseName"
        Me.txtSpouseName.Style = "font-size: 8pt"
        Me.txtSpouseName.Tag = "detail"
        Me.txtSpouseName.Text = "SpouseName"
        Me.txtSpouseName.Top = 2.0625!
        Me.txtSpouseName.Width = 1.8125!
        '
        'Label18
        '
        Me.Label18.Height = 0.1875!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 3.5625!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 8pt; text-align: right"
        Me.Label18.Tag = "detail"
        Me.Label18.Text = "Children"
        Me.Label18.Top = 2.25!
        Me.Label18.Width = 1.4375!
        '
        'txtChildren
        '
        Me.txtChildren.DataField = "Children"
        Me.txtChildren.Height = 0.1875!
        Me.txtChildren.Left = 5.0625!
        Me.txtChildren.Name = "txtChildren"
        Me.txtChildren.Style = "font-size: 8pt"
        Me.txtChildren.Tag = "detail"
        Me.txtChildren.Text = "Children"
        Me.txtChildren.Top = 2.25!
        Me.txtChildren.Width = 1.8125!
        '
        'Label19
        '
        Me.Label19.Height = 0.1875!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.5625!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 8pt; text-align: right"
        Me.Label19.Tag = "detail"
        Me.Label19.Text = "Hobbies"
        Me.Label19.Top = 2.4375!
        Me.Label19.Width = 1.4375!
        '
        'txtHobbies
        '
        Me.txtHobbies.DataField = "Hobbies"
        Me.txtHobbies.Height = 0.1875!
        Me.txtHobbies.Left = 5.0625!
        Me.txtHobbies.Name = "txtHobbies"
        Me.txtHobbies.Style = "font-size: 8pt"
        Me.txtHobbies.Tag = "detail"
        Me.txtHobbies.Text = "Hobbies"
        Me.txtHobbies.Top = 2.4375!
        Me.txtHobbies.Width = 1.8125!
        '
        'Label20
        '
        Me.Label20.Height = 0.1875!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 3.5625!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "font-size: 8pt; text-align: right"
        Me.Label20.Tag = "detail"
        Me.Label20.Text = "Company"
        Me.Label20.Top = 0.0625!
        Me.Label20.Width = 1.4375!
        '
        'txtCompanyName
        '
        Me.txtCompanyName.DataField = "CompanyName"
        Me.txtCompanyName.Height = 0.1875!
        Me.txtCompanyName.Left = 5.0625!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 8pt"
        Me.txtCompanyName.Tag = "detail"
        Me.txtCompanyName.Text = "CompanyName"
        Me.txtCompanyName.Top = 0.0625!
        Me.txtCompanyName.Width = 1.8125!
        '
        'Label21
        '
        Me.Label21.Height = 0.1875!
        Me.Label21.HyperLink = Nothing
        Me.Label21.Left = 3.5625!
        Me.Label21.Name = "Label21"
        Me.Label21.Style = "font-size: 8pt; text-align: right"
        Me.Label21.Tag = "detail"
        Me.Label21.Text = "Main Phone"
        Me.Label21.Top = 0.25!
        Me.Label21.Width = 1.4375!
        '
        'txtCompanyPhone
        '
        Me.txtCompanyPhone.DataField = "CompanyPhone"
        Me.txtCompanyPhone.Height = 0.1875!
        Me.txtCompanyPhone.Left = 5.0625!
        Me.txtCompanyPhone.Name = "txtCompanyPhone"
        Me.txtCompanyPhone.Style = "font-size: 8pt"
        Me.txtCompanyPhone.Tag = "detail"
        Me.txtCompanyPhone.Text = "CompanyPhone"
        Me.txtCompanyPhone.Top = 0.25!
        Me.txtCompanyPhone.Width = 1.8125!
        '
        'Label22
        '
        Me.Label22.Height = 0.1875!
        Me.Label22.HyperLink = Nothing
        Me.Label22.Left = 3.5625!
        Me.Label22.Name = "Label22"
        Me.Label22.Style = "font-size: 8pt; text-align: right"
        Me.Label22.Tag = "detail"
        Me.Label22.Text = "Company Fax"
        Me.Label22.Top = 0.4375!
        Me.Label22.Width = 1.4375!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "Fax"
        Me.TextBox3.Height = 0.1875!
        Me.TextBox3.Left = 5.0625!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 8pt"
        Me.TextBox3.Tag = "detail"
        Me.TextBox3.Text = "CompanyName"
        Me.TextBox3.Top = 0.4375!
        Me.TextBox3.Width = 1.8125!
        '
        'Label23
        '
        Me.Label23.Height = 0.1875!
        Me.Label23.HyperLink = Nothing
        Me.Label23.Left = 3.5625!
        Me.Label23.Name = "Label23"
        Me.Label23.Style = "font-size: 8pt; text-align: right"
        Me.Label23.Tag = "detail"
        Me.Label23.Text = "BusinessAddress"
        Me.Label23.Top = 0.8125!
        Me.Label23.Width = 1.4375!
        '
        'txtBusinessAddress
        '
        Me.txtBusinessAddress.DataField = "BusinessAddress"
        Me.txtBusinessAddress.Height = 0.1875!
        Me.txtBusinessAddress.Left = 5.0625!
        Me.txtBusinessAddress.Name = "txtBusinessAddress"
        Me.txtBusinessAddress.Style = "font-size: 8pt"
        Me.txtBusinessAddress.Tag = "detail"
        Me.txtBusinessAddress.Text = "BusinessAddress"
        Me.txtBusinessAddress.Top = 0.8125!
        Me.txtBusinessAddress.Width = 1.8125!
        '
        'Label24
        '
        Me.Label24.Height = 0.1875!
        Me.Label24.HyperLink = Nothing
        Me.Label24.Left = 3.5625!
        Me.Label24.Name = "Label24"
        Me.Label24.Style = "font-size: 8pt; text-align: right"
        Me.Label24.Tag = "detail"
        Me.Label24.Text = "Website"
        Me.Label24.Top = 0.625!
        Me.Label24.Width = 1.4375!
        '
        'txtCompanyWebsite
        '
        Me.txtCompanyWebsite.DataField = "CompanyWebsite"
        Me.txtCompanyWebsite.Height = 0.1875!
        Me.txtCompanyWebsite.Left = 5.0625!
        Me.txtCompanyWebsite.Name = "txtCompanyWebsite"
        Me.txtCompanyWebsite.Style = "font-size: 8pt"
        Me.txtCompanyWebsite.Tag = "detail"
        Me.txtCompanyWebsite.Text = "CompanyWebsite"
        Me.txtCompanyWebsite.Top = 0.625!
        Me.txtCompanyWebsite.Width = 1.8125!
        '
        'Label25
        '
        Me.Label25.Height = 0.1875!
        Me.Label25.HyperLink = Nothing
        Me.Label25.Left = 3.5625!
        Me.Label25.Name = "Label25"
        Me.Label25.Style = "font-size: 8pt; text-align: right"
        Me.Label25.Tag = "detail"
        Me.Label25.Text = "Source"
        Me.Label25.Top = 1.0!
        Me.Label25.Width = 1.4375!
        '
        'txtSourceName
        '
        Me.txtSourceName.DataField = "SourceName"
        Me.txtSourceName.Height = 0.1875!
        Me.txtSourceName.Left = 5.0625!
        Me.txtSourceName.Name = "txtSourceName"
        Me.txtSourceName.Style = "font-size: 8pt"
        Me.txtSourceName.Tag = "detail"
        Me.txtSourceName.Text = "SourceName"
        Me.txtSourceName.Top = 1.0!
        Me.txtSourceName.Width = 1.8125!
        '
        'subActivities
        '
        Me.subActivities.CloseBorder = False
        Me.subActivities.Height = 0.01!
        Me.subActivities.Left = 0.0!
        Me.subActivities.Name = "subActivities"
        Me.subActivities.Report = Nothing
        Me.subActivities.ReportName = ""
        Me.subActivities.Top = 3.375!
        Me.subActivities.Width = 10.0!
        '
        'Label7
        '
        Me.Label7.Height = 0.1875!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 3.5625!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "font-size: 8pt; text-align: right"
        Me.Label7.Tag = "detail"
        Me.Label7.Text = "Company Type"
        Me.Label7.Top = 1.1875!
        Me.Label7.Width = 1.4375!
        '
        'txtCompanyTypeName
        '
        Me.txtCompanyTypeName.DataField = "CompanyTypeName"
        Me.txtCompanyTypeName.Height = 0.1875!
        Me.txtCompanyTypeName.Left = 5.0625!
        Me.txtCompanyTypeName.Name = "txtCompanyTypeName"
        Me.txtCompanyTypeName.Style = "font-size: 8pt"
        Me.txtCompanyTypeName.Tag = "detail"
        Me.txtCompanyTypeName.Text = "CompanyTypeName"
        Me.txtCompanyTypeName.Top = 1.1875!
        Me.txtCompanyTypeName.Width = 1.8125!
        '
        'Label11
        '
        Me.Label11.Height = 0.1875!
        Me.Label11.HyperLink = Nothing
        Me.Label11.Left = 0.0!
        Me.Label11.Name = "Label11"
        Me.Label11.Style = "background-color: Black; color: White; font-weight: bold"
        Me.Label11.Text = "Opportunity Information"
        Me.Label11.Top = 2.6875!
        Me.Label11.Width = 10.0!
        '
        'Label26
        '
        Me.Label26.Height = 0.1875!
        Me.Label26.HyperLink = Nothing
        Me.Label26.Left = 0.125!
        Me.Label26.Name = "Label26"
        Me.Label26.Style = "font-size: 8pt; text-align: right"
        Me.Label26.Tag = "detail"
        Me.Label26.Text = "Opportunity Amount"
        Me.Label26.Top = 3.125!
        Me.Label26.Width = 1.4375!
        '
        'txtOppAmount
        '
        Me.txtOppAmount.DataField = "OppAmount"
        Me.txtOppAmount.Height = 0.1875!
        Me.txtOppAmount.Left = 1.625!
        Me.txtOppAmount.Name = "txtOppAmount"
        Me.txtOppAmount.OutputFormat = resources.GetString("txtOppAmount.OutputFormat")
        Me.txtOppAmount.Style = "font-size: 8pt"
        Me.txtOppAmount.Tag = "detail"
        Me.txtOppAmount.Text = "OppAmount"
        Me.txtOppAmount.Top = 3.125!
        Me.txtOppAmount.Width = 1.8125!
        '
        'Label27
        '
        Me.Label27.Height = 0.1875!
        Me.Label27.HyperLink = Nothing
        Me.Label27.Left = 3.5625!
        Me.Label27.Name = "Label27"
        Me.Label27.Style = "font-size: 8pt; text-align: right"
        Me.Label27.Tag = "detail"
        Me.Label27.Text = "Project Type"
        Me.Label27.Top = 2.9375!
        Me.Label27.Width = 1.4375!
        '
        'txtProjectTypeName
        '
        Me.txtProjectTypeName.DataField = "ProjectTypeName"
        Me.txtProjectTypeName.Height = 0.1875!
        Me.txtProjectTypeName.Left = 5.0625!
        Me.txtProjectTypeName.Name = "txtProjectTypeName"
        Me.txtProjectTypeName.Style = "font-size: 8pt"
        Me.txtProjectTypeName.Tag = "detail"
        Me.txtProjectTypeName.Text = "ProjectTypeName"
        Me.txtProjectTypeName.Top = 2.9375!
        Me.txtProjectTypeName.Width = 1.8125!
        '
        'Label28
        '
        Me.Label28.Height = 0.1875!
        Me.Label28.HyperLink = Nothing
        Me.Label28.Left = 3.5625!
        Me.Label28.Name = "Label28"
        Me.Label28.Style = "font-size: 8pt; text-align: right"
        Me.Label28.Tag = "detail"
        Me.Label28.Text = "Description"
        Me.Label28.Top = 3.125!
        Me.Label28.Width = 1.4375!
        '
        'txtOppDescription
        '
        Me.txtOppDescription.DataField = "OppDescription"
        Me.txtOppDescription.Height = 0.1875!
        Me.txtOppDescription.Left = 5.0625!
        Me.txtOppDescription.Name = "txtOppDescription"
        Me.txtOppDescription.Style = "font-size: 8pt"
        Me.txtOppDescription.Tag = "detail"
        Me.txtOppDescription.Text = "OppDescription"
        Me.txtOppDescription.Top = 3.125!
        Me.txtOppDescription.Width = 4.8125!
        '
        'Label29
        '
        Me.Label29.Height = 0.1875!
        Me.Label29.HyperLink = Nothing
        Me.Label29.Left = 0.125!
        Me.Label29.Name = "Label29"
        Me.Label29.Style = "font-size: 8pt; text-align: right"
        Me.Label29.Tag = "detail"
        Me.Label29.Text = "Opportunity Subject"
        Me.Label29.Top = 2.9375!
        Me.Label29.Width = 1.4375!
        '
        'txtOppSubject
        '
        Me.txtOppSubject.DataField = "OppSubject"
        Me.txtOppSubject.Height = 0.1875!
        Me.txtOppSubject.Left = 1.625!
        Me.txtOppSubject.Name = "txtOppSubject"
        Me.txtOppSubject.Style = "font-size: 8pt"
        Me.txtOppSubject.Tag = "detail"
        Me.txtOppSubject.Text = "OppSubject"
        Me.txtOppSubject.Top = 2.9375!
        Me.txtOppSubject.Width = 1.8125!
        '
        'SubContactCustomFields
        '
        Me.SubContactCustomFields.CloseBorder = False
        Me.SubContactCustomFields.Height = 0.01!
        Me.SubContactCustomFields.Left = 0.0!
        Me.SubContactCustomFields.Name = "SubContactCustomFields"
        Me.SubContactCustomFields.Report = Nothing
        Me.SubContactCustomFields.ReportName = ""
        Me.SubContactCustomFields.Top = 3.698!
        Me.SubContactCustomFields.Width = 10.0!
        '
        'SubCompanyCustomFields
        '
        Me.SubCompanyCustomFields.CloseBorder = False
        Me.SubCompanyCustomFields.Height = 0.01!
        Me.SubCompanyCustomFields.Left = 0.0!
        Me.SubCompanyCustomFields.Name = "SubCompanyCustomFields"
        Me.SubCompanyCustomFields.Report = Nothing
        Me.SubCompanyCustomFields.ReportName = ""
        Me.SubCompanyCustomFields.Top = 3.78!
        Me.SubCompanyCustomFields.Width = 10.0!
        '
        'SubOpportunityCustomFields
        '
        Me.SubOpportunityCustomFields.CloseBorder = False
        Me.SubOpportunityCustomFields.Height = 0.01!
        Me.SubOpportunityCustomFields.Left = 0.0!
        Me.SubOpportunityCustomFields.Name = "SubOpportunityCustomFields"
        Me.SubOpportunityCustomFields.Report = Nothing
        Me.SubOpportunityCustomFields.ReportName = ""
        Me.SubOpportunityCustomFields.Top = 3.873!
        Me.SubOpportunityCustomFields.Width = 10.0!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'lblCustomFields
        '
        Me.lblCustomFields.Height = 0.1875!
        Me.lblCustomFields.HyperLink = Nothing
        Me.lblCustomFields.Left = 0.0!
        Me.lblCustomFields.Name = "lblCustomFields"
        Me.lblCustomFields.Style = "background-color: Black; color: White; font-weight: bold"
        Me.lblCustomFields.Text = "Custom Fields"
        Me.lblCustomFields.Top = 3.46!
        Me.lblCustomFields.Width = 10.0!
        '
        'rptLeadSnapshot
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.0!
        Me.ScriptLanguage = "VB.NET"
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" & _
                    "l; font-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" & _
                    "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFullName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCell, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPersonalWork, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEmail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLeadOwnerName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDepartment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserRole, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssistant, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssistantPhone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssistantEmail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBirthday, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAnniversary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpouseName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtChildren, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHobbies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyPhone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBusinessAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyWebsite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSourceName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyTypeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOppAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectTypeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOppDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOppSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustomFields, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Runs once before any detail row is formatted, so ActivityFilter, including its date cutoff,
    ''' is fixed for the whole run.
    ''' </summary>
    Private Sub rptLeadSnapshot_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' The title key 35971 must match the S_35971 entry loaded in the constructor.
        setLayout(Me, localize("|35971|Lead Snapshot|"), 1, "", 1, Nothing, "")

        ' A blank Scope counts as 0. There is no Case Else, so unknown values keep the initial
        ' empty filter.
        Select Case OverrideBlank(Scope, 0L, "")
            Case 1
                ' The cutoff is taken from Now when the report starts, not per row.
                ActivityFilter = "DateCompleted >= '" & DateAdd(DateInterval.Month, -1, Now()) & "'"
            Case 2
                ' Same form as case 1, but the cutoff is one year before the report starts instead
                ' of one month.
                ActivityFilter = "DateCompleted >= '" & DateAdd(DateInterval.Year, -1, Now()) & "'"
            Case 3
                ' Ignores dates entirely; only activities whose Completed column is 0 pass,
                ' however old they are.
                ActivityFilter = "Completed = 0"
            Case 0
                ' Resets to the same empty value the field starts with, so no period term is
                ' added.
                ActivityFilter = ""
        End Select
    End Sub

    ''' <summary>
    ''' Builds both addresses, attaches the activity history and fills up to three custom-field
    ''' subreports for the current lead row.
    ''' </summary>
    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format
        ' Every address part passes through OverrideBlank before formatAddress, and the same
        ' locals are reused for the company block below.
        Dim Address1 As String = OverrideBlank(Fields("Address1").Value)
        Dim Address2 As String = OverrideBlank(Fields("Address2").Value)
        Dim Address3 As String = OverrideBlank(Fields("Address3").Value)
        Dim City As String = ""
        City &= OverrideBlank(Fields("City").Value)
        Dim State As String = OverrideBlank(Fields("State").Value)
        Dim PostalCode As String = OverrideBlank(Fields("PostalCode").Value)
        Dim Country As String = OverrideBlank(Fields("Country").Value)
        ' txtPersonalWork has no DataField, so this assignment is its only source of text.
        txtPersonalWork.Value = formatAddress(Address1, Address2, Address3, City, State, PostalCode, Country)

        ' The contact address is already written to txtPersonalWork, so the locals can now be
        ' overwritten with the company columns.
        Address1 = OverrideBlank(Fields("CompanyAddress1").Value)
        Address2 = OverrideBlank(Fields("CompanyAddress2").Value)
        Address3 = OverrideBlank(Fields("CompanyAddress3").Value)
        ' City is built with &=, so this reset is needed; without it the company city would be
        ' appended to the contact city.
        City = ""
        City &= OverrideBlank(Fields("CompanyCity").Value)
        State = OverrideBlank(Fields("CompanyState").Value)
        PostalCode = OverrideBlank(Fields("CompanyPostalCode").Value)
        Country = OverrideBlank(Fields("CompanyCountry").Value)
        ' txtBusinessAddress also has a DataField, but this assignment replaces the bound value
        ' with the formatted company address.
        txtBusinessAddress.Value = formatAddress(Address1, Address2, Address3, City, State, PostalCode, Country)

        ' Without this right, the history is never queried and subActivities keeps no report,
        ' leaving only its 0.01-inch placeholder.
        If ViewOtherActivitiesRight Then
            ' prepare history tab
            d.RemoveParameters(False)
            ' Parameter sizes are passed as 0, 0 for this Int64 key.
            d.AddParameter("@UserLeadKey", UserLeadKey, 0, 0)
            dv = d.ExecuteDataView("sptActivityGetHistoryByUserLead")
            ' Cleared before the Populated check so that a row with no history does not keep the
            ' activity subreport built for an earlier row.
            subActivities.Report = Nothing

            If d.Populated Then
                ' FolderKeys must be set, not Nothing, before the report runs, because Length is
                ' read here.
                Dim Folders As String = FolderKeys
                ' The comma is added only for a non-empty list, so "" becomes "0" and "5,7"
                ' becomes "5,7,0".
                If Folders.Length > 0 Then
                    Folders &= ","
                End If
                ' Folder key 0 is always allowed, even when FolderKeys is empty.
                Folders &= "0"

                ' The period filter is joined to the folder and privacy terms. For example, Scope
                ' 3, FolderKeys "5" and UserKey 42 give "Completed = 0 AND CMFolderKey IN (5,0)
                ' AND (Private = 0 OR (Private = 1 AND AssignedUserKey = 42))".
                Dim PeriodFilter As String = ActivityFilter
                ' With Scope 0 the filter starts directly at CMFolderKey, since no leading " AND "
                ' is added to an empty string.
                If PeriodFilter.Length > 0 Then
                    PeriodFilter &= " AND "
                End If
                ' Private activities appear only when they are assigned to UserKey. Public ones
                ' appear for any folder in the list.
                dv.RowFilter = PeriodFilter & "CMFolderKey IN (" & Folders & ") AND (Private = 0 OR (Private = 1 AND AssignedUserKey = " & UserKey & "))"

                ' The subreport is attached only when rows survive the filter, so an empty history
                ' prints nothing.
                If dv.Count > 0 Then
                    ' A new subreport instance is created for each row, so each lead prints its
                    ' own filtered view.
                    Dim rpt As New rptLeadSnapshotActivity
                    rpt.DataSource = dv
                    ' Passing culture keeps the subreport's formatting in line with this report.
                    rpt.culture = culture
                    subActivities.Report = rpt
                End If
            End If

        End If

        ' A fresh CustomFields helper and a false flag are created per row; the flag turns true
        ' once any of the three lookups returns rows.
        Dim cf As New GALTEVIO.Framework.CustomFields
        Dim CustomFieldsExists As Boolean = False
        Dim cfView As DataView
        ' All three placeholders are reset before the lookups so that a lead without custom values
        ' does not show another lead's subreports.
        SubContactCustomFields.Report = Nothing
        SubCompanyCustomFields.Report = Nothing
        SubOpportunityCustomFields.Report = Nothing

        ' A missing or blank key becomes 0 before it is looked up.
        cfView = cf.getFieldValues(OverrideBlank(Fields("UserCustomFieldKey").Value, 0L, "")).DefaultView

        ' Each of the three sections gets its own rptFormDetailCF instance, so a layout change to
        ' one does not affect the others.
        If cfView.Count > 0 Then
            CustomFieldsExists = True
            ' Typed as SectionReport so its Detail section's controls can be reached by name and
            ' repositioned before it is attached.
            Dim rpt As GrapeCity.ActiveReports.SectionReport = New GALTEVIO.Modules.Reports.SourceFiles.rptFormDetailCF

            ' These positions line up the shared form layout with this report's columns. Captions
            ' sit at 0.125 with width 1.44, against the labels at 0.125 with width 1.4375. Values
            ' sit at 1.63, against the text boxes at 1.625.
            For Each c As GrapeCity.ActiveReports.SectionReportModel.ARControl In rpt.Sections("Detail").Controls
                ' Only controls named txtCaption and txtFieldValue are changed; any other control
                ' in the form layout keeps its designed position.
                Select Case (c.Name)
                    Case "txtCaption"
                        ' The assignment to a TextBox variable depends on these named controls
                        ' being TextBoxes; any other control type under this name would throw an
                        ' invalid-cast error.
                        Dim l As GrapeCity.ActiveReports.SectionReportModel.TextBox = c
                        l.Left = 0.125
                        l.Width = 1.44
                        l.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
                    Case "txtFieldValue"
                        Dim l As GrapeCity.ActiveReports.SectionReportModel.TextBox = c
                        ' Only Left and alignment change for the value; its designed width is
                        ' kept.
                        l.Left = 1.63
                        l.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                End Select
            Next

            ' The report is assigned first so that the DataSource set through it lands on this
            ' instance.
            SubContactCustomFields.Report = rpt
            SubContactCustomFields.Report.DataSource = cfView
        End If

        ' The company key follows the same lookup-and-layout steps, with its own rptFormDetailCF
        ' instance; a blank key becomes 0 here too.
        cfView = cf.getFieldValues(OverrideBlank(Fields("CompanyCustomFieldKey").Value, 0L, "")).DefaultView

        If cfView.Count > 0 Then
            CustomFieldsExists = True
            ' A separate instance is needed because the contact section may already hold its own
            ' rptFormDetailCF.
            Dim rpt As GrapeCity.ActiveReports.SectionReport = New GALTEVIO.Modules.Reports.SourceFiles.rptFormDetailCF

            For Each c As GrapeCity.ActiveReports.SectionReportModel.ARControl In rpt.Sections("Detail").Controls
                Select Case (c.Name)
                    Case "txtCaption"
                        Dim l As GrapeCity.ActiveReports.SectionReportModel.TextBox = c
                        l.Left = 0.125
                        l.Width = 1.44
                        l.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
                    Case "txtFieldValue"
                        Dim l As GrapeCity.ActiveReports.SectionReportModel.TextBox = c
                        l.Left = 1.63
                        l.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                End Select
            Next

            ' As in the contact block, the report is assigned before its DataSource is set through
            ' the placeholder.
            SubCompanyCustomFields.Report = rpt
            SubCompanyCustomFields.Report.DataSource = cfView
        End If

        ' The opportunity key is the third and last lookup; CustomFieldsExists is only ever set to
        ' True in these blocks, never back to False.
        cfView = cf.getFieldValues(OverrideBlank(Fields("OppCustomFieldKey").Value, 0L, "")).DefaultView
        If cfView.Count > 0 Then
            CustomFieldsExists = True
            Dim rpt As GrapeCity.ActiveReports.SectionReport = New GALTEVIO.Modules.Reports.SourceFiles.rptFormDetailCF

            For Each c As GrapeCity.ActiveReports.SectionReportModel.ARControl In rpt.Sections("Detail").Controls
                Select Case (c.Name)
                    Case "txtCaption"
                        Dim l As GrapeCity.ActiveReports.SectionReportModel.TextBox = c
                        l.Left = 0.125
                        l.Width = 1.44
                        l.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
                    Case "txtFieldValue"
                        Dim l As GrapeCity.ActiveReports.SectionReportModel.TextBox = c
                        l.Left = 1.63
                        l.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                End Select
            Next

            ' Attaching here completes the three sections, which print stacked in the order
            ' contact, company, opportunity, as set by their Top positions.
            SubOpportunityCustomFields.Report = rpt
            SubOpportunityCustomFields.Report.DataSource = cfView
        End If

        ' The Custom Fields heading shows only when at least one of the contact, company or
        ' opportunity lookups returned rows.
        lblCustomFields.Visible = CustomFieldsExists
    End Sub

End Class
End Namespace
