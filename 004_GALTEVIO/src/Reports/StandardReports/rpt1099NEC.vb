' Prints one fixed-size form block for each data row on an 8.5 by 11 inch page with zero margins,
' placing text boxes at fixed inch offsets. ReportStart fills the payer block once from rCompany
' and reportingYear. FetchData then reads one row's recipient fields into module-level fields and
' text boxes. Detail_Format follows for the same row: it shows or hides the FATCA mark and moves
' the amount box according to the row's box code. The amount position fields keep their values
' from one row to the next.
Option Strict Off
Option Explicit On

Namespace Reports.StandardReports
Partial Public Class rpt1099NEC
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Dim f As New GALTEVIO.Framework.Functions
    Public rCompany As DataRow
    Public i As Long = 0
    Dim iRepeatCount As Short = 5
    Dim msPayerAddress As String
    Dim msPayerPhone As String
    Dim msPayerEIN As String
    Dim msPayerStateEIN As String
    Dim msRecipientEIN As String
    Dim msRecipientName As String
    Dim msRecipientStreet As String
    Dim msRecipientCityState As String
    Dim msBox As String
    Dim mdAmount As Double
    ''' <summary>
    ''' These keep their values between rows. When the box code matches neither case in
    ''' Detail_Format, the previous row's position is reused. Before any case has matched, both are
    ''' 0, the detail section's top-left corner.
    ''' </summary>
    Dim mdAmount1Top As Double
    Dim mdAmount1Left As Double
    Dim mdAmount2Top As Double
    Dim mdAmount2Left As Double
    Dim mbFATCA As Boolean

    Public reportingYear As String

    ''' <summary>
    ''' The header and footer are hidden with zero height, and margins are zero, so detail positions
    ''' are measured from the paper's edge to line up with the preprinted form.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' The detail is 3.665 inches tall and cannot grow, so three forms fit on each 11 inch page (3
    ''' × 3.665 = 10.995).
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private txtPayer1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPayerEIN1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRecipEIN1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRecipName1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStreet1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCityState1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStateEINNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WithEvents lblFATCA As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblTaxYear As GrapeCity.ActiveReports.SectionReportModel.Label

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'txtStateEINNumber':{},'txtPayerEIN1':{},'txtStreet1':{},'txtAmount1':{},'txtCityState1':{},'txtRecipName1':{},'txtPayer1':{},'txtRecipEIN1':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rpt1099NEC))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPayer1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPayerEIN1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRecipEIN1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRecipName1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStreet1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCityState1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStateEINNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
        CType(Me.txtStateEINNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblFATCA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTaxYear, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanGrow = False
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPayer1, Me.txtPayerEIN1, Me.txtRecipEIN1, Me.txtRecipName1, Me.txtStreet1, Me.txtCityState1, Me.txtAmount1, Me.txtStateEINNumber, Me.lblFATCA, Me.lblTaxYear})
        Me.Detail.Height = 3.665F
        Me.Detail.Name = "Detail"
        '
        'txtPayer1
        '
        Me.txtPayer1.CanGrow = False
        Me.txtPayer1.Height = 0.9130001F
        Me.txtPayer1.Left = 0.7F
        Me.txtPayer1.Name = "txtPayer1"
        Me.txtPayer1.Style = "font-size: 8pt; vertical-align: bottom; ddo-char-set: 1"
        Me.txtPayer1.Text = Nothing
        Me.txtPayer1.Top = 0.605F
        Me.txtPayer1.Width = 3.17F
        '
        'txtPayerEIN1
        '
        Me.txtPayerEIN1.CanGrow = False
        Me.txtPayerEIN1.Height = 0.1999998F
        Me.txtPayerEIN1.Left = 0.7000002F
        Me.txtPayerEIN1.Name = "txtPayerEIN1"
        Me.txtPayerEIN1.Style = "font-size: 10pt; vertical-align: bottom; white-space: nowrap; ddo-char-set: 0; ddo-wrap-mode: nowrap"
        Me.txtPayerEIN1.Text = Nothing
        Me.txtPayerEIN1.Top = 1.648F
        Me.txtPayerEIN1.Width = 1.5F
        '
        'txtRecipEIN1
        '
        Me.txtRecipEIN1.CanGrow = False
        Me.txtRecipEIN1.Height = 0.1999998F
        Me.txtRecipEIN1.Left = 2.37F
        Me.txtRecipEIN1.Name = "txtRecipEIN1"
        Me.txtRecipEIN1.Style = "font-size: 10pt; vertical-align: bottom; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtRecipEIN1.Text = Nothing
        Me.txtRecipEIN1.Top = 1.648F
        Me.txtRecipEIN1.Width = 1.5F
        '
        'txtRecipName1
        '
        Me.txtRecipName1.CanGrow = False
        Me.txtRecipName1.Height = 0.3960004F
        Me.txtRecipName1.Left = 0.7F
        Me.txtRecipName1.Name = "txtRecipName1"
        Me.txtRecipName1.Style = "font-size: 10pt; vertical-align: bottom; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtRecipName1.Text = Nothing
        Me.txtRecipName1.Top = 1.951F
        Me.txtRecipName1.Width = 3.17F
        '
        'txtStreet1
        '
        Me.txtStreet1.CanGrow = False
        Me.txtStreet1.Height = 0.2F
        Me.txtStreet1.Left = 0.7F
        Me.txtStreet1.Name = "txtStreet1"
        Me.txtStreet1.Style = "font-size: 8pt; vertical-align: bottom; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtStreet1.Text = Nothing
        Me.txtStreet1.Top = 2.487F
        Me.txtStreet1.Width = 3.17F
        '
        'txtCityState1
        '
        Me.txtCityState1.CanGrow = False
        Me.txtCityState1.Height = 0.2000001F
        Me.txtCityState1.Left = 0.7F
        Me.txtCityState1.Name = "txtCityState1"
        Me.txtCityState1.Style = "font-size: 8pt; vertical-align: bottom; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtCityState1.Text = Nothing
        Me.txtCityState1.Top = 2.801F
        Me.txtCityState1.Width = 3.17F
        '
        'txtAmount1
        '
        Me.txtAmount1.CanGrow = False
        Me.txtAmount1.Height = 0.2F
        Me.txtAmount1.Left = 4.2F
        Me.txtAmount1.Name = "txtAmount1"
        Me.txtAmount1.OutputFormat = "0.00"
        Me.txtAmount1.Style = "font-size: 8pt; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtAmount1.Text = Nothing
        Me.txtAmount1.Top = 1.951F
        Me.txtAmount1.Width = 1.15F
        '
        'txtStateEINNumber
        '
        Me.txtStateEINNumber.CanGrow = False
        Me.txtStateEINNumber.Height = 0.2F
        Me.txtStateEINNumber.Left = 5.19F
        Me.txtStateEINNumber.Name = "txtStateEINNumber"
        Me.txtStateEINNumber.OutputFormat = ""
        Me.txtStateEINNumber.Style = "font-size: 8pt; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtStateEINNumber.Text = Nothing
        Me.txtStateEINNumber.Top = 2.991F
        Me.txtStateEINNumber.Width = 1.239583F
        '
        'lblFATCA
        '
        Me.lblFATCA.Height = 0.2F
        Me.lblFATCA.HyperLink = Nothing
        Me.lblFATCA.Left = 4.587F
        Me.lblFATCA.Name = "lblFATCA"
        Me.lblFATCA.Style = ""
        Me.lblFATCA.Text = "X"
        Me.lblFATCA.Top = 2.691F
        Me.lblFATCA.Visible = False
        Me.lblFATCA.Width = 0.1459999F
        '
        'lblTaxYear
        '
        Me.lblTaxYear.Height = 0.2F
        Me.lblTaxYear.HyperLink = Nothing
        Me.lblTaxYear.Left = 5.561F
        Me.lblTaxYear.Name = "lblTaxYear"
        Me.lblTaxYear.Style = ""
        Me.lblTaxYear.Text = "2022"
        Me.lblTaxYear.Top = 1.29F
        Me.lblTaxYear.Width = 0.4089994F
        '
        'PageHeader
        '
        Me.PageHeader.CanGrow = False
        Me.PageHeader.Height = 0F
        Me.PageHeader.Name = "PageHeader"
        Me.PageHeader.Visible = False
        '
        'PageFooter
        '
        Me.PageFooter.CanGrow = False
        Me.PageFooter.Height = 0F
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.Visible = False
        '
        'rpt1099NEC
        '
        Me.PageSettings.Margins.Bottom = 0F
        Me.PageSettings.Margins.Left = 0F
        Me.PageSettings.Margins.Right = 0F
        Me.PageSettings.Margins.Top = 0F
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0F
        Me.PageSettings.PaperWidth = 8.5F
        Me.PrintWidth = 7.989583F
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtPayer1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPayerEIN1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRecipEIN1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRecipName1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStreet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCityState1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStateEINNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblFATCA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTaxYear, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    ''' <summary>
    ''' Runs once per report, so the payer block, whose values are the same on every form, is filled
    ''' here rather than per record. rCompany must be assigned before the report runs.
    ''' </summary>
    Private Sub rpt1099Misc_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' The phone is joined to the postal code argument with a line break, so it prints inside
        ' the payer block, under the address.
        msPayerAddress = m.OverrideNull(rCompany.Item("CompanyName")) & vbCrLf & Modules.Reports.SourceFiles.Common.FormatAddress(rCompany.Item("DAddress1"), rCompany.Item("DAddress2"), rCompany.Item("DAddress3"), rCompany.Item("DCity"), rCompany.Item("DState"), rCompany.Item("DPostalCode") & vbCrLf & rCompany.Item("Phone"), "")
        msPayerEIN = m.OverrideNull(rCompany.Item("EINNumber"))
        msPayerStateEIN = m.OverrideNull(rCompany.Item("StateEINNumber"))

        ' These three boxes keep the values set here on every form, because FetchData never
        ' changes them.
        txtPayer1.Text = msPayerAddress
        txtPayerEIN1.Text = msPayerEIN
        txtStateEINNumber.Text = msPayerStateEIN
        ' Replaces the design-time year on the label, so reportingYear must be set before the
        ' report runs.
        lblTaxYear.Text = reportingYear
    End Sub

    ''' <summary>
    ''' Runs once per vendor row; each row fills one form.
    ''' </summary>
    Private Sub rpt1099Misc_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles MyBase.FetchData

        msRecipientEIN = m.OverrideNull(Me.Fields("EINNumber").Value)
        msRecipientName = m.OverrideNull(Me.Fields("CompanyName").Value)
        ' The DBA goes on a second line under the name; the name box is about two 10pt lines tall
        ' and cannot grow.
        If m.OverrideNull(Me.Fields("DBA").Value).Length > 0 Then
            msRecipientName &= vbCrLf & m.OverrideNull(Me.Fields("DBA").Value)
        End If
        msRecipientStreet = m.OverrideNull(Me.Fields("Address1").Value)
        ' Non-empty extra address lines are added to the same line after a comma. For example, "12
        ' Main St" and "Suite 4" give "12 Main St, Suite 4". Empty ones add nothing.
        If m.OverrideNull(Me.Fields("Address2").Value).Length > 0 Then
            msRecipientStreet &= ", " & m.OverrideNull(Me.Fields("Address2").Value)
        End If
        If m.OverrideNull(Me.Fields("Address3").Value).Length > 0 Then
            msRecipientStreet &= ", " & m.OverrideNull(Me.Fields("Address3").Value)
        End If
        msRecipientCityState = m.OverrideNull(Me.Fields("City").Value & ", " & Me.Fields("State").Value & " " & Me.Fields("PostalCode").Value)

        mdAmount = m.OverrideNull(Me.Fields("PaymentAmount").Value, 0.0, 2)
        msBox = m.OverrideNull(Me.Fields("Box1099").Value)
        ' The flag is only stored here. Detail_Format reads it for the same row to show or hide
        ' the X.
        mbFATCA = m.OverrideBlank(Me.Fields("FATCAFilingRequirement").Value, False, "")

        txtRecipName1.Text = msRecipientName
        txtRecipEIN1.Text = msRecipientEIN
        txtStreet1.Text = msRecipientStreet
        txtCityState1.Text = msRecipientCityState
        ' Assigned to Value rather than Text so that the "0.00" output format applies.
        txtAmount1.Value = mdAmount
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' This is set on every row because all forms reuse the one label, so an X shown for one
        ' vendor would otherwise carry over to later rows.
        lblFATCA.Visible = mbFATCA

        txtAmount1.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left

        ' Moves the amount into the box for the vendor's 1099 box code, in inches; box "01" sits
        ' on the EIN row.
        Select Case m.OverrideBlank(msBox, "01")
            Case "01"
                mdAmount1Left = 4.2
                ' 1.648 is the Top of both EIN boxes, so the amount prints level with them.
                mdAmount1Top = 1.648
            Case "03"
                mdAmount1Left = 4.2
                ' 2.2 is 0.552 inch below the box 01 position, in the same 4.2 inch column.
                mdAmount1Top = 2.2
        End Select
        ' Positions are inches from the top of the detail section. With zero page margins, each
        ' form's amount lands at the same offset from that form's top edge.
        txtAmount1.Top = mdAmount1Top
        txtAmount1.Left = mdAmount1Left
    End Sub

End Class
End Namespace
