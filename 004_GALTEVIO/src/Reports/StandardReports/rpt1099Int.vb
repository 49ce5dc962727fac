' Lays out one fixed-position form per data-source record on an 8.5 by 11 inch page with zero
' margins, each form a 5.5 inch detail band that cannot grow. At report start the payer name,
' address, phone and EIN come from rCompany, and the year from reportingYear, and are written once
' into the detail controls. For each record FetchData copies the recipient's name, DBA, address,
' EIN, amount, box code and FATCA flag into fields and controls. Detail_Format then moves the
' single amount text box by that box code and shows or hides the FATCA mark.
Option Strict Off
Option Explicit On
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Modules.Reports
Imports GALTEVIO.Modules.Reports.SourceFiles


Namespace Reports.StandardReports
Partial Public Class rpt1099Int
    Inherits ActiveReportBase
    Private f As New GALTEVIO.Framework.Functions
    ''' <summary>
    ''' Columns read: CompanyName, DAddress1 to DAddress3, DCity, DState, DPostalCode, Phone and
    ''' EINNumber.
    ''' </summary>
    Public rCompany As DataRow

	Public i As Long = 0
    ''' <summary>
    ''' Copied into lblTaxYear at report start, so it must be set before the report runs.
    ''' </summary>
    Public reportingYear As String
    Private iRepeatCount As Short = 5
    Private msPayerAddress As String
    Private msPayerEIN As String
    Private msRecipientEIN As String
    Private msRecipientName As String
    Private msRecipientStreet As String
    Private msRecipientCityState As String
    Private msBox As String
    Private mdAmount As Double
    Private mdAmount1Top As Double, mdAmount1Left As Double, mdAmount2Top As Double, mdAmount2Left As Double, mdAmount3Top As Double, mdAmount3Left As Double
    ''' <summary>
    ''' Copied into lblFATCA.Visible on every detail format.
    ''' </summary>
    Private mbFATCA As Boolean

    Private WithEvents lblTaxYear As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Stays 0.0 in this class, so each box top equals its base value; for example, code "05" puts
    ''' the amount at top 2.65, left 5.5.
    ''' </summary>
    Private dOffset1 As Double = 0.0
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    ''' <summary>
    ''' Hidden in the designer; when shown, it prints a bold "X" at a fixed spot that does not
    ''' depend on the box code.
    ''' </summary>
    Private WithEvents lblFATCA As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtPayer1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPayerEIN1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRecipEIN1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRecipName1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStreet1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCityState1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Each JSON key names a text box created in InitializeComponent, giving its default text,
        ' a string key and French, Spanish and German texts.
        loadLanguage("{'txtPayerEIN1':{'FR':'Payer EIN','stringKey':33606,'text':'Payer EIN','ES':'Pagador EIN','DE':'Zahler EIN'},'txtStreet1':{'FR':'ADRESSE DE RUE','stringKey':33607,'text':'STREET ADDRESS','ES':'DIRECCIÓN DE LA CALLE','DE':'STRAßENADRESSE'},'txtAmount1':{'FR':'Montant','stringKey':33612,'text':'AMOUNT','ES':'Cantidad','DE':'Menge'},'txtCityState1':{'FR':'VILLE / ÉTAT / ZIP','stringKey':33609,'text':'CITY / STATE / ZIP','ES':'CIUDAD / ESTADO / ZIP','DE':'STADT / STAAT / ZIP'},'txtRecipName1':{'FR':'Destinataire','stringKey':33610,'text':'RECIPIENT','ES':'Destinatario','DE':'Empfänger'},'txtPayer1':{'FR':'Payeur','stringKey':33608,'text':'PAYER','ES':'Pagador','DE':'Payer'},'txtRecipEIN1':{'FR':'Récipiendaire EIN','stringKey':33611,'text':'Recipient EIN','ES':'Destinatario EIN','DE':'Empfänger EIN'}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rpt1099Int))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPayer1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPayerEIN1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRecipEIN1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRecipName1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStreet1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCityState1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblFATCA = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTaxYear = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me.txtPayer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPayerEIN1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRecipEIN1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRecipName1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStreet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCityState1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblFATCA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTaxYear, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanGrow = false
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPayer1, Me.txtPayerEIN1, Me.txtRecipEIN1, Me.txtRecipName1, Me.txtStreet1, Me.txtCityState1, Me.txtAmount1, Me.lblFATCA, Me.lblTaxYear})
        Me.Detail.Height = 5.5!
        Me.Detail.Name = "Detail"
        '
        'txtPayer1
        '
        Me.txtPayer1.CanGrow = false
        Me.txtPayer1.Height = 1.084!
        Me.txtPayer1.Left = 0.7!
        Me.txtPayer1.Name = "txtPayer1"
        Me.txtPayer1.Text = "PAYER"
        Me.txtPayer1.Top = 0.716!
        Me.txtPayer1.Width = 3.170001!
        '
        'txtPayerEIN1
        '
        Me.txtPayerEIN1.CanGrow = false
        Me.txtPayerEIN1.Height = 0.2!
        Me.txtPayerEIN1.Left = 0.7!
        Me.txtPayerEIN1.Name = "txtPayerEIN1"
        Me.txtPayerEIN1.Style = "font-size: 10pt"
        Me.txtPayerEIN1.Text = "Payer EIN"
        Me.txtPayerEIN1.Top = 2.299!
        Me.txtPayerEIN1.Width = 1.42!
        '
        'txtRecipEIN1
        '
        Me.txtRecipEIN1.CanGrow = false
        Me.txtRecipEIN1.Height = 0.2!
        Me.txtRecipEIN1.Left = 2.62!
        Me.txtRecipEIN1.Name = "txtRecipEIN1"
        Me.txtRecipEIN1.Style = "font-size: 10pt"
        Me.txtRecipEIN1.Text = "Recipient EIN"
        Me.txtRecipEIN1.Top = 2.299!
        Me.txtRecipEIN1.Width = 1.25!
        '
        'txtRecipName1
        '
        Me.txtRecipName1.CanGrow = false
        Me.txtRecipName1.Height = 0.35!
        Me.txtRecipName1.Left = 0.7!
        Me.txtRecipName1.Name = "txtRecipName1"
        Me.txtRecipName1.Style = "font-size: 10pt; vertical-align: bottom; white-space: nowrap; ddo-wrap-mode: nowr"& _ 
    "ap"
        Me.txtRecipName1.Text = "RECIPIENT"
        Me.txtRecipName1.Top = 2.64!
        Me.txtRecipName1.Width = 3.17!
        '
        'txtStreet1
        '
        Me.txtStreet1.CanGrow = false
        Me.txtStreet1.Height = 0.35!
        Me.txtStreet1.Left = 0.7!
        Me.txtStreet1.Name = "txtStreet1"
        Me.txtStreet1.Style = "vertical-align: bottom"
        Me.txtStreet1.Text = "STREET ADDRESS"
        Me.txtStreet1.Top = 3.15!
        Me.txtStreet1.Width = 3.170001!
        '
        'txtCityState1
        '
        Me.txtCityState1.CanGrow = false
        Me.txtCityState1.Height = 0.35!
        Me.txtCityState1.Left = 0.7!
        Me.txtCityState1.Name = "txtCityState1"
        Me.txtCityState1.Style = "vertical-align: bottom"
        Me.txtCityState1.Text = "CITY / STATE / ZIP"
        Me.txtCityState1.Top = 3.65!
        Me.txtCityState1.Width = 3.170001!
        '
        'txtAmount1
        '
        Me.txtAmount1.CanGrow = false
        Me.txtAmount1.Height = 0.2!
        Me.txtAmount1.Left = 7.052083!
        Me.txtAmount1.Name = "txtAmount1"
        Me.txtAmount1.Text = "AMOUNT"
        Me.txtAmount1.Top = 0.0625!
        Me.txtAmount1.Width = 1.239583!
        '
        'lblFATCA
        '
        Me.lblFATCA.Height = 0.2!
        Me.lblFATCA.HyperLink = Nothing
        Me.lblFATCA.Left = 3.504!
        Me.lblFATCA.Name = "lblFATCA"
        Me.lblFATCA.Style = "font-weight: bold; ddo-char-set: 1"
        Me.lblFATCA.Text = "X"
        Me.lblFATCA.Top = 4.29!
        Me.lblFATCA.Visible = false
        Me.lblFATCA.Width = 0.1459999!
        '
        'lblTaxYear
        '
        Me.lblTaxYear.Height = 0.2!
        Me.lblTaxYear.HyperLink = Nothing
        Me.lblTaxYear.Left = 5.815!
        Me.lblTaxYear.Name = "lblTaxYear"
        Me.lblTaxYear.Style = ""
        Me.lblTaxYear.Text = "2022"
        Me.lblTaxYear.Top = 1.27!
        Me.lblTaxYear.Width = 0.375!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'rpt1099Int
        '
        Me.PageSettings.Margins.Bottom = 0.0!
        Me.PageSettings.Margins.Left = 0.0!
        Me.PageSettings.Margins.Right = 0.0!
        Me.PageSettings.Margins.Top = 0.0!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 8.46875!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
            "font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
            "font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtPayer1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPayerEIN1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRecipEIN1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRecipName1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStreet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCityState1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblFATCA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTaxYear, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' rCompany must be assigned before the report runs. This runs once, so every form shows the
    ''' same payer block and year.
    ''' </summary>
    Private Sub rpt1099Int_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        ' The phone number is appended after the postal code on its own line.
        msPayerAddress = m.OverrideNull(rCompany("CompanyName")) & vbNewLine & FormatAddress(rCompany("DAddress1"), rCompany("DAddress2"), rCompany("DAddress3"), rCompany("DCity"), rCompany("DState"), rCompany("DPostalCode") & vbNewLine & rCompany("Phone"), "")
        msPayerEIN = m.OverrideNull(rCompany("EINNumber"))

        ' Nothing resets these controls later, so every detail band repeats the payer block set
        ' here.
        txtPayer1.Text = msPayerAddress
        txtPayerEIN1.Text = msPayerEIN
        ' Replaces the year set in the designer.
        lblTaxYear.Text = reportingYear


    End Sub

    ''' <summary>
    ''' Runs once per recipient before Detail_Format, which reads msBox set here.
    ''' </summary>
    Private Sub rpt1099Int_FetchData(sender As Object, eArgs As FetchEventArgs) Handles MyBase.FetchData
        msRecipientEIN = m.OverrideNull(Me.Fields("EINNumber").Value)
        ' The recipient name comes from the record's own CompanyName column, not from rCompany.
        msRecipientName = m.OverrideNull(Me.Fields("CompanyName").Value)
        ' A blank or missing flag counts as no FATCA requirement.
        mbFATCA = m.OverrideBlank(Me.Fields("FATCAFilingRequirement").Value, False, "")
        ' The DBA name goes on a second line only when it is present.
        If m.OverrideNull(Me.Fields("DBA").Value).Length > 0 Then msRecipientName += vbNewLine & m.OverrideNull(Me.Fields("DBA").Value)
        msRecipientStreet = m.OverrideNull(Me.Fields("Address1").Value)
        ' Address2 and Address3 join the street on the same line with one space, and empty parts
        ' are skipped; "12 Main St", "" and "Apt 4" give "12 Main St Apt 4".
        If m.OverrideNull(Me.Fields("Address2").Value).Length > 0 Then msRecipientStreet += " " & m.OverrideNull(Me.Fields("Address2").Value)
        If m.OverrideNull(Me.Fields("Address3").Value).Length > 0 Then msRecipientStreet += " " & m.OverrideNull(Me.Fields("Address3").Value)
        ' The comma and space are always inserted, so an empty city gives ", TX 78701" rather than
        ' dropping the separator.
        msRecipientCityState = m.OverrideNull(Me.Fields("City").Value & ", " & Me.Fields("State").Value & " " & Me.Fields("PostalCode").Value)

        mdAmount = m.OverrideNull(Me.Fields("PaymentAmount").Value, 0, 2)
        ' Kept as a string because Detail_Format compares it to exact two-character codes.
        msBox = m.OverrideNull(Me.Fields("Box1099").Value)

        txtRecipName1.Text = msRecipientName
        txtRecipEIN1.Text = msRecipientEIN
        txtStreet1.Text = msRecipientStreet
        txtCityState1.Text = msRecipientCityState
        ' The numeric amount is assigned through Value rather than Text.
        txtAmount1.Value = mdAmount
    End Sub

    ''' <summary>
    ''' Places the amount in the box named by its code. Codes are two-digit strings ("01", "02",
    ''' "03", "05", "06"), so "1" does not match. Any other code leaves the position from the
    ''' previous record unchanged. On the first record it stays at 0,0.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        ' Trace: "03" sets left 4.2 and top 2.3; "04" or "5" matches no case and reuses the last
        ' placement.
        Select Case msBox
            Case "01"
                mdAmount1Left = 4.2
                ' Box positions are in inches from the top-left of the detail section. dOffset1 is
                ' added to every top so all boxes shift together.
                mdAmount1Top = 1.3 + dOffset1
            Case "02"
                mdAmount1Left = 4.2
                mdAmount1Top = 1.8 + dOffset1
            Case "03"
                mdAmount1Left = 4.2
                mdAmount1Top = 2.3 + dOffset1
            Case "05"
                ' Code "05" is the only one placed in the column at left 5.5; the other codes
                ' share left 4.2 and differ only in top.
                mdAmount1Left = 5.5
                mdAmount1Top = 2.65 + dOffset1
            Case "06"
                mdAmount1Left = 4.2
                mdAmount1Top = 3.0 + dOffset1
        End Select

        ' The one amount box is moved on every record, because each record's code can name a
        ' different box.
        txtAmount1.Top = mdAmount1Top
        txtAmount1.Left = mdAmount1Left

        ' Set on every record so one recipient's mark does not carry over to the next.
        lblFATCA.Visible = mbFATCA


    End Sub
End Class
End Namespace
