' A GrapeCity ActiveReports section report that prints a payment notice for a card charge on US
' Letter paper. InitializeComponent builds every section and bound control and adds them to the
' report in this order: report header, page header, detail, page footer, report footer. Each bound
' text box fills from the data field named in its DataField. The ReportStart handler then sets the
' shared layout and writes the card sentence into the header's rich text box. It reads Fields
' once, before any section prints.
Imports System.Drawing.Printing
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework


''' <summary>
''' The report header prints the charge date, vendor, card line and total once. Detail prints one
''' row per invoice from InvoiceNumber, InvoiceDate and Amount, under column labels the page header
''' repeats on every page. The report footer holding the approver's name is pushed to the bottom of
''' the last page.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class rptPaymentNotification : Inherits ActiveReportBase

    ''' <summary>
    ''' The title passed to setLayout in ReportStart. As a field initializer it is set after
    ''' MyBase.New() and before InitializeComponent runs.
    ''' </summary>
    Public printName As String = localize("|36023|Payment Notification|")

    Public Sub New()
        ' InitializeComponent creates every section and control. It must run before ReportStart,
        ' which uses ReportHeader and txtCCInfo.
        MyBase.New()
        InitializeComponent()
    End Sub

#Region ".NET generated code"
    ''' <summary>
    ''' The disposing branch is empty, so only the base class releases anything here.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    ''' <summary>
    ''' With zero height and no controls, the page footer takes no space on the page.
    ''' </summary>
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptPaymentNotification))
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtVendorInvNum = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.txtVendorName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVAddress1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVAddress2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVAddress3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVAddress4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVFax = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblVFax = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtChargeDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCCInfo = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox()
        Me.txtContactName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtApprover = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblApprover = New GrapeCity.ActiveReports.SectionReportModel.Label()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorInvNum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoiceDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVAddress1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVAddress2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVAddress3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVAddress4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVFax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblVFax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtChargeDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContactName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApprover, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblApprover, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label2, Me.Label3, Me.Label4})
        Me.PageHeader.Height = 0.3!
        Me.PageHeader.Name = "PageHeader"
        '
        'Label2
        '
        Me.Label2.Height = 0.2!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 0.5!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-weight: bold"
        Me.Label2.Text = "Vendor Invoice #"
        Me.Label2.Top = 0!
        Me.Label2.Width = 2.5!
        '
        'Label3
        '
        Me.Label3.Height = 0.2!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 3.0!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-weight: bold"
        Me.Label3.Text = "Date"
        Me.Label3.Top = 0!
        Me.Label3.Width = 1.5!
        '
        'Label4
        '
        Me.Label4.Height = 0.2!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 4.5!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-weight: bold"
        Me.Label4.Text = "Amount"
        Me.Label4.Top = 0!
        Me.Label4.Width = 1.5!
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtVendorInvNum, Me.txtInvoiceDate, Me.txtAmount})
        Me.Detail.Height = 0.28!
        Me.Detail.Name = "Detail"
        '
        'txtVendorInvNum
        '
        Me.txtVendorInvNum.DataField = "InvoiceNumber"
        Me.txtVendorInvNum.Height = 0.2!
        Me.txtVendorInvNum.Left = 0.5!
        Me.txtVendorInvNum.Name = "txtVendorInvNum"
        Me.txtVendorInvNum.Text = "VendorInvoice"
        Me.txtVendorInvNum.Top = 0!
        Me.txtVendorInvNum.Width = 2.5!
        '
        'txtInvoiceDate
        '
        Me.txtInvoiceDate.DataField = "InvoiceDate"
        Me.txtInvoiceDate.Height = 0.2!
        Me.txtInvoiceDate.Left = 3.0!
        Me.txtInvoiceDate.Name = "txtInvoiceDate"
        Me.txtInvoiceDate.OutputFormat = resources.GetString("txtInvoiceDate.OutputFormat")
        Me.txtInvoiceDate.Text = "InvoiceDate"
        Me.txtInvoiceDate.Top = 0!
        Me.txtInvoiceDate.Width = 1.5!
        '
        'txtAmount
        '
        Me.txtAmount.DataField = "Amount"
        Me.txtAmount.Height = 0.2!
        Me.txtAmount.Left = 4.5!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Text = "Amount"
        Me.txtAmount.Top = 0!
        Me.txtAmount.Width = 1.5!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtVendorName, Me.txtVAddress1, Me.txtVAddress2, Me.txtVAddress3, Me.txtVAddress4, Me.txtVFax, Me.lblVFax, Me.txtTotalAmount, Me.lblTotalAmount, Me.Label1, Me.Label5, Me.txtChargeDate, Me.txtCCInfo, Me.txtContactName, Me.txtDescription})
        Me.ReportHeader.Height = 2.681251!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'txtVendorName
        '
        Me.txtVendorName.DataField = "VendorName"
        Me.txtVendorName.Height = 0.22!
        Me.txtVendorName.Left = 0.1!
        Me.txtVendorName.Name = "txtVendorName"
        Me.txtVendorName.Style = "font-size: 12pt; font-weight: bold"
        Me.txtVendorName.Tag = "aboveheadingline"
        Me.txtVendorName.Text = "VendorName"
        Me.txtVendorName.Top = 0.61!
        Me.txtVendorName.Width = 4.4!
        '
        'txtVAddress1
        '
        Me.txtVAddress1.CanShrink = True
        Me.txtVAddress1.DataField = "VAddress1"
        Me.txtVAddress1.Height = 0.01!
        Me.txtVAddress1.Left = 0.1!
        Me.txtVAddress1.Name = "txtVAddress1"
        Me.txtVAddress1.Tag = "aboveheadingline"
        Me.txtVAddress1.Text = "VAddress1"
        Me.txtVAddress1.Top = 0.83!
        Me.txtVAddress1.Width = 4.4!
        '
        'txtVAddress2
        '
        Me.txtVAddress2.CanShrink = True
        Me.txtVAddress2.DataField = "VAddress2"
        Me.txtVAddress2.Height = 0.01!
        Me.txtVAddress2.Left = 0.1!
        Me.txtVAddress2.Name = "txtVAddress2"
        Me.txtVAddress2.Tag = "aboveheadingline"
        Me.txtVAddress2.Text = "VAddress2"
        Me.txtVAddress2.Top = 0.84!
        Me.txtVAddress2.Width = 4.4!
        '
        'txtVAddress3
        '
        Me.txtVAddress3.CanShrink = True
        Me.txtVAddress3.DataField = "VAddress3"
        Me.txtVAddress3.Height = 0.01!
        Me.txtVAddress3.Left = 0.1!
        Me.txtVAddress3.Name = "txtVAddress3"
        Me.txtVAddress3.Tag = "aboveheadingline"
        Me.txtVAddress3.Text = "VAddress3"
        Me.txtVAddress3.Top = 0.85!
        Me.txtVAddress3.Width = 4.4!
        '
        'txtVAddress4
        '
        Me.txtVAddress4.CanShrink = True
        Me.txtVAddress4.DataField = "VAddress4"
        Me.txtVAddress4.Height = 0.01!
        Me.txtVAddress4.Left = 0.1!
        Me.txtVAddress4.Name = "txtVAddress4"
        Me.txtVAddress4.Tag = "aboveheadingline"
        Me.txtVAddress4.Text = "VAddress4"
        Me.txtVAddress4.Top = 0.86!
        Me.txtVAddress4.Width = 4.4!
        '
        'txtVFax
        '
        Me.txtVFax.DataField = "VFax"
        Me.txtVFax.Height = 0.2!
        Me.txtVFax.Left = 0.401!
        Me.txtVFax.Name = "txtVFax"
        Me.txtVFax.Tag = "aboveheadingline"
        Me.txtVFax.Text = "txtVFax"
        Me.txtVFax.Top = 0.9030001!
        Me.txtVFax.Width = 4.099!
        '
        'lblVFax
        '
        Me.lblVFax.Height = 0.2!
        Me.lblVFax.HyperLink = Nothing
        Me.lblVFax.Left = 0.1!
        Me.lblVFax.Name = "lblVFax"
        Me.lblVFax.Style = ""
        Me.lblVFax.Tag = "aboveheadingline"
        Me.lblVFax.Text = "Fax:"
        Me.lblVFax.Top = 0.9030001!
        Me.lblVFax.Width = 0.3009999!
        '
        'txtTotalAmount
        '
        Me.txtTotalAmount.DataField = "TotalAmount"
        Me.txtTotalAmount.Height = 0.22!
        Me.txtTotalAmount.Left = 2.8!
        Me.txtTotalAmount.Name = "txtTotalAmount"
        Me.txtTotalAmount.OutputFormat = resources.GetString("txtTotalAmount.OutputFormat")
        Me.txtTotalAmount.Style = "font-size: 12pt; font-weight: bold"
        Me.txtTotalAmount.Tag = "aboveheadingline"
        Me.txtTotalAmount.Text = "TotalAmount"
        Me.txtTotalAmount.Top = 1.67!
        Me.txtTotalAmount.Width = 1.5!
        '
        'lblTotalAmount
        '
        Me.lblTotalAmount.Height = 0.22!
        Me.lblTotalAmount.HyperLink = Nothing
        Me.lblTotalAmount.Left = 0.1!
        Me.lblTotalAmount.Name = "lblTotalAmount"
        Me.lblTotalAmount.Style = "font-size: 12pt"
        Me.lblTotalAmount.Tag = "aboveheadingline"
        Me.lblTotalAmount.Text = "Total amount authorized to charge:"
        Me.lblTotalAmount.Top = 1.67!
        Me.lblTotalAmount.Width = 2.7!
        '
        'Label1
        '
        Me.Label1.Height = 0.2!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.1!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = ""
        Me.Label1.Tag = "aboveheadingline"
        Me.Label1.Text = "In payment for:"
        Me.Label1.Top = 2.470001!
        Me.Label1.Width = 1.0!
        '
        'Label5
        '
        Me.Label5.Height = 0.22!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0.1!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-size: 12pt; font-weight: bold; ddo-char-set: 1"
        Me.Label5.Tag = "aboveheadingline"
        Me.Label5.Text = "Attention:"
        Me.Label5.Top = 0.4!
        Me.Label5.Width = 0.9!
        '
        'txtChargeDate
        '
        Me.txtChargeDate.DataField = "ChargeDate"
        Me.txtChargeDate.Height = 0.296!
        Me.txtChargeDate.Left = 0.1!
        Me.txtChargeDate.Name = "txtChargeDate"
        Me.txtChargeDate.OutputFormat = resources.GetString("txtChargeDate.OutputFormat")
        Me.txtChargeDate.Style = "font-size: 14pt; font-weight: bold; ddo-char-set: 1"
        Me.txtChargeDate.Tag = "aboveheadingline"
        Me.txtChargeDate.Text = "ChargeDate"
        Me.txtChargeDate.Top = 0.1!
        Me.txtChargeDate.Width = 1.896!
        '
        'txtCCInfo
        '
        Me.txtCCInfo.AutoReplaceFields = True
        Me.txtCCInfo.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.txtCCInfo.Height = 0.2!
        Me.txtCCInfo.Left = 0.1!
        Me.txtCCInfo.Name = "txtCCInfo"
        Me.txtCCInfo.RTF = resources.GetString("txtCCInfo.RTF")
        Me.txtCCInfo.Tag = "aboveheadingline"
        Me.txtCCInfo.Top = 1.27!
        Me.txtCCInfo.Width = 6.3!
        '
        'txtContactName
        '
        Me.txtContactName.DataField = "ContactName"
        Me.txtContactName.Height = 0.22!
        Me.txtContactName.Left = 1.0!
        Me.txtContactName.Name = "txtContactName"
        Me.txtContactName.Style = "font-size: 12pt; font-weight: bold"
        Me.txtContactName.Tag = "aboveheadingline"
        Me.txtContactName.Text = "ContactName"
        Me.txtContactName.Top = 0.4!
        Me.txtContactName.Width = 3.5!
        '
        'txtDescription
        '
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.262!
        Me.txtDescription.Left = 0.1!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Style = "font-size: 14pt; font-weight: bold"
        Me.txtDescription.Tag = "aboveheadingline"
        Me.txtDescription.Text = "Description"
        Me.txtDescription.Top = 2.07!
        Me.txtDescription.Width = 6.3!
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtApprover, Me.lblApprover})
        Me.ReportFooter.Height = 0.5729166!
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.PrintAtBottom = True
        '
        'txtApprover
        '
        Me.txtApprover.DataField = "ApproverName"
        Me.txtApprover.Height = 0.2!
        Me.txtApprover.Left = 0.1!
        Me.txtApprover.Name = "txtApprover"
        Me.txtApprover.Style = "font-weight: bold"
        Me.txtApprover.Text = "Approver"
        Me.txtApprover.Top = 0.26!
        Me.txtApprover.Width = 3.5!
        '
        'lblApprover
        '
        Me.lblApprover.Height = 0.2!
        Me.lblApprover.HyperLink = Nothing
        Me.lblApprover.Left = 0.1!
        Me.lblApprover.Name = "lblApprover"
        Me.lblApprover.Style = "font-weight: bold"
        Me.lblApprover.Text = "Thank you,"
        Me.lblApprover.Top = 0.0!
        Me.lblApprover.Width = 1.896!
        '
        'rptPaymentNotification
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: nor" &
                    "mal; font-size: 10pt; color: Black; ddo-char-set: 204", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
                    "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVendorInvNum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoiceDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVAddress1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVAddress2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVAddress3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVAddress4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVFax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblVFax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtChargeDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContactName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApprover, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblApprover, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents txtVendorName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The four address boxes are 0.01 inch tall and stacked 0.01 apart, from 0.83 to 0.86. They
    ''' grow to fit their text, and CanShrink lets an empty one collapse, so blank address lines
    ''' leave no gap above the fax line at 0.903.
    ''' </summary>
    Private WithEvents txtVAddress1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtVAddress2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtVAddress3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtVAddress4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtVFax As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The label spans 0.1 + 0.301 = 0.401, which is exactly where txtVFax starts, so the number
    ''' follows "Fax:" directly.
    ''' </summary>
    Private WithEvents lblVFax As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtApprover As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblApprover As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' The detail columns reuse the Left and Width of Label2, Label3 and Label4 (0.5/2.5, 3.0/1.5,
    ''' 4.5/1.5). Change a column and its heading together, or they drift apart.
    ''' </summary>
    Private WithEvents txtVendorInvNum As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInvoiceDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The label ends at 0.1 + 2.7 = 2.8, where txtTotalAmount begins on the same 1.67 line.
    ''' </summary>
    Private WithEvents lblTotalAmount As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtChargeDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The designer RTF is only a placeholder here, because ReportStart overwrites the content
    ''' before printing.
    ''' </summary>
    Private WithEvents txtCCInfo As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
    Private WithEvents txtContactName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
#End Region

    Private Sub rptPaymentNotification_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportStart

        ' CStr throws on a DBNull value, so a row without a CreditCardNumber value prints an empty number.
        Dim sCreditCardNumber As String = If(IsDBNull(Fields("CreditCardNumber").Value), "", m.Decrypt(CStr(Fields("CreditCardNumber").Value), True, False))

        ' ReportStart fires once before any section renders. Whatever setLayout and the Html
        ' assignment set therefore appears in the single printed report header.
        setLayout(Me, printName, 2, "", 1, ReportHeader, "")
        ' Setting Html replaces the RTF the designer loaded into txtCCInfo, and the font style
        ' wrapper carries reportFont into the rich text.
        txtCCInfo.Html = "<font style=""font-family:" & reportFont & """>Please use our <b>" & m.OverrideBlank(Fields("CCType").Value, "####-####-####-####") & "</b>, # <b>" & sCreditCardNumber & "</b>, Expiration <b>" & m.OverrideBlank(Fields("CCExpDate").Value, "XX/XXXX") & "</b>, to pay only the invoices listed below.</font>"

    End Sub
End Class
