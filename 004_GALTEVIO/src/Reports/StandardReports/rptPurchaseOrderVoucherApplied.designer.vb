Imports System.Text.RegularExpressions
Namespace Reports.StandardReports
Partial Class rptPurchaseOrderVoucherApplied
		Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public mlTaskLevel As Short = 0
    Public miHeaderBorderStyle As Short = 3
Private WithEvents txtNetOpenAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
Private WithEvents lblAppliendVendorInvoiceTotal As GrapeCity.ActiveReports.SectionReportModel.Label
Private WithEvents lblNetOpen As GrapeCity.ActiveReports.SectionReportModel.Label
    Public mbRemoveCurrencyFormats As Boolean
    Public mlPurchaseOrderTotal As Decimal

    ''' <summary>
    ''' Font size applied to all report controls
    ''' </summary>
    Public Property ConfigurableFontSize As String = "9pt"

    ''' <summary>
    ''' Apply font size from the ConfigurableFontSize property to all controls
    ''' Called from ReportStart event to ensure all dynamically added controls are included
    ''' </summary>
    Private Sub ApplyConfiguredFontSize()
        ApplyConfiguredFontSize(Me.txtAppliedAmount)
        ApplyConfiguredFontSize(Me.txtInvoiceTotal)
        ApplyConfiguredFontSize(Me.txtInvoiceDate)
        ApplyConfiguredFontSize(Me.lblInvoiceDate)
        ApplyConfiguredFontSize(Me.lblInvoiceTotal)
        ApplyConfiguredFontSize(Me.lblAppliedAmount)

        ApplyConfiguredFontSize(Me.lblInvoiceNumber)
        ApplyConfiguredFontSize(Me.txtAppliedVITotal)
        ApplyConfiguredFontSize(Me.lblAppliendVendorInvoiceTotal)
        ApplyConfiguredFontSize(Me.txtNetOpenAmount)
        ApplyConfiguredFontSize(Me.lblNetOpen)
    End Sub

    ''' <summary>
    ''' Apply font size from the ConfigurableFontSize property to the Style of the supplied control
    ''' </summary>
    Private Sub ApplyConfiguredFontSize(ByVal ctrl As GrapeCity.ActiveReports.SectionReportModel.ARControl)
        Dim indexOf As Reflection.PropertyInfo = ctrl.GetType().GetProperty("Style")
        If (indexOf IsNot Nothing AndAlso indexOf.CanRead AndAlso indexOf.CanWrite) Then
            Dim value As String = CStr(indexOf.GetValue(ctrl, Nothing))
            Dim updateStyle As String = Regex.Replace(value, "font-size:\s*[^;]+", "font-size: " & Me.ConfigurableFontSize)
            indexOf.SetValue(ctrl, updateStyle, Nothing)
        End If
    End Sub

	Public WriteOnly Property netOpenText() As String
      Set(ByVal value As String)
			lblNetOpen.Text = value
      End Set
    End Property
	   

'NOTE: The following procedure is required by the ActiveReports Designer
'It can be modified using the ActiveReports Designer.
'Do not modify it using the code editor.
Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
	Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Public lblInvoiceDate As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public lblInvoiceTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public lblAppliedAmount As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public lblInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAppliedAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtInvoiceTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public WithEvents txtInvoiceDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
Private txtAppliedVITotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

	Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptPurchaseOrderVoucherApplied))
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
		Me.txtInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAppliedAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInvoiceTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
		Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
		Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
		Me.lblInvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblInvoiceTotal = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblAppliedAmount = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
		Me.txtAppliedVITotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblAppliendVendorInvoiceTotal = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtNetOpenAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.lblNetOpen = New GrapeCity.ActiveReports.SectionReportModel.Label
		CType(Me.txtInvoiceNumber,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtAppliedAmount,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtInvoiceTotal,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtInvoiceDate,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblInvoiceDate,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblInvoiceTotal,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblAppliedAmount,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblInvoiceNumber,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtAppliedVITotal,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblAppliendVendorInvoiceTotal,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtNetOpenAmount,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblNetOpen,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
		'
		'Detail
		'
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl(){Me.txtInvoiceNumber, Me.txtAppliedAmount, Me.txtInvoiceTotal, Me.txtInvoiceDate})
        Me.Detail.Height = 0.28125!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtInvoiceNumber
        '
        Me.txtInvoiceNumber.DataField = "InvoiceNumber"
        Me.txtInvoiceNumber.Height = 0.1875!
        Me.txtInvoiceNumber.Left = 0.1830004!
        Me.txtInvoiceNumber.Name = "txtInvoiceNumber"
        Me.txtInvoiceNumber.Text = Nothing
        Me.txtInvoiceNumber.Top = 0.0003749989!
        Me.txtInvoiceNumber.Width = 3.743!
        '
        'txtAppliedAmount
        '
        Me.txtAppliedAmount.DataField = "AppliedAmount"
        Me.txtAppliedAmount.Height = 0.1875!
        Me.txtAppliedAmount.Left = 6.016001!
        Me.txtAppliedAmount.Name = "txtAppliedAmount"
        Me.txtAppliedAmount.OutputFormat = resources.GetString("txtAppliedAmount.OutputFormat")
        Me.txtAppliedAmount.Style = "font-size: 9pt; text-align: right"
        Me.txtAppliedAmount.Text = Nothing
        Me.txtAppliedAmount.Top = 0.0003749989!
        Me.txtAppliedAmount.Width = 0.984375!
        '
        'txtInvoiceTotal
        '
        Me.txtInvoiceTotal.DataField = "VoucherTotal"
        Me.txtInvoiceTotal.Height = 0.1875!
        Me.txtInvoiceTotal.Left = 5.047001!
        Me.txtInvoiceTotal.Name = "txtInvoiceTotal"
        Me.txtInvoiceTotal.OutputFormat = resources.GetString("txtInvoiceTotal.OutputFormat")
        Me.txtInvoiceTotal.Style = "font-size: 9pt; text-align: right"
        Me.txtInvoiceTotal.Text = Nothing
        Me.txtInvoiceTotal.Top = 0.0003749989!
        Me.txtInvoiceTotal.Width = 0.9073747!
        '
        'txtInvoiceDate
        '
        Me.txtInvoiceDate.DataField = "InvoiceDate"
        Me.txtInvoiceDate.Height = 0.1875!
        Me.txtInvoiceDate.Left = 3.926001!
        Me.txtInvoiceDate.Name = "txtInvoiceDate"
        Me.txtInvoiceDate.OutputFormat = resources.GetString("txtInvoiceDate.OutputFormat")
        Me.txtInvoiceDate.Style = "font-size: 9pt; text-align: center"
        Me.txtInvoiceDate.Text = Nothing
        Me.txtInvoiceDate.Top = 0.0003749989!
        Me.txtInvoiceDate.Width = 1.105!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0!
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.PrintAtBottom = True
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl(){Me.lblInvoiceDate, Me.lblInvoiceTotal, Me.lblAppliedAmount, Me.lblInvoiceNumber})
        Me.GroupHeader1.Height = 0.2493056!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'lblInvoiceDate
        '
        Me.lblInvoiceDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceDate.Height = 0.1875!
        Me.lblInvoiceDate.HyperLink = Nothing
        Me.lblInvoiceDate.Left = 3.926001!
        Me.lblInvoiceDate.Name = "lblInvoiceDate"
        Me.lblInvoiceDate.Style = "font-size: 9pt; text-align: center"
        Me.lblInvoiceDate.Text = "Invoice Date"
        Me.lblInvoiceDate.Top = 0.0003749989!
        Me.lblInvoiceDate.Width = 1.105!
        '
        'lblInvoiceTotal
        '
        Me.lblInvoiceTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceTotal.Height = 0.1875!
        Me.lblInvoiceTotal.HyperLink = Nothing
        Me.lblInvoiceTotal.Left = 5.031001!
        Me.lblInvoiceTotal.Name = "lblInvoiceTotal"
        Me.lblInvoiceTotal.Style = "font-size: 9pt; text-align: center"
        Me.lblInvoiceTotal.Text = "Invoice Total"
        Me.lblInvoiceTotal.Top = 0.0003749989!
        Me.lblInvoiceTotal.Width = 0.9850001!
        '
        'lblAppliedAmount
        '
        Me.lblAppliedAmount.Height = 0.1875!
        Me.lblAppliedAmount.HyperLink = Nothing
        Me.lblAppliedAmount.Left = 6.016!
        Me.lblAppliedAmount.Name = "lblAppliedAmount"
        Me.lblAppliedAmount.Style = "font-size: 9pt; text-align: center"
        Me.lblAppliedAmount.Text = "Applied Amount"
        Me.lblAppliedAmount.Top = 0.0003749989!
        Me.lblAppliedAmount.Width = 0.984375!
        '
        'lblInvoiceNumber
        '
        Me.lblInvoiceNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceNumber.Height = 0.1875!
        Me.lblInvoiceNumber.HyperLink = Nothing
        Me.lblInvoiceNumber.Left = 0.1830004!
        Me.lblInvoiceNumber.Name = "lblInvoiceNumber"
        Me.lblInvoiceNumber.Style = "font-size: 9pt; text-align: left"
        Me.lblInvoiceNumber.Text = "Invoice Number"
        Me.lblInvoiceNumber.Top = 0.0003749989!
        Me.lblInvoiceNumber.Width = 3.743!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl(){Me.txtAppliedVITotal, Me.lblAppliendVendorInvoiceTotal, Me.txtNetOpenAmount, Me.lblNetOpen})
        Me.GroupFooter1.Height = 0.6354167!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtAppliedVITotal
        '
        Me.txtAppliedVITotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAppliedVITotal.DataField = "AppliedAmount"
        Me.txtAppliedVITotal.Height = 0.203125!
        Me.txtAppliedVITotal.Left = 6.016!
        Me.txtAppliedVITotal.Name = "txtAppliedVITotal"
        Me.txtAppliedVITotal.OutputFormat = resources.GetString("txtAppliedVITotal.OutputFormat")
        Me.txtAppliedVITotal.Style = "font-size: 9pt; text-align: right"
        Me.txtAppliedVITotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtAppliedVITotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtAppliedVITotal.Text = Nothing
        Me.txtAppliedVITotal.Top = 0.016!
        Me.txtAppliedVITotal.Width = 0.984375!
        '
        'lblAppliendVendorInvoiceTotal
        '
        Me.lblAppliendVendorInvoiceTotal.Height = 0.1875!
        Me.lblAppliendVendorInvoiceTotal.HyperLink = Nothing
        Me.lblAppliendVendorInvoiceTotal.Left = 3.744001!
        Me.lblAppliendVendorInvoiceTotal.Name = "lblAppliendVendorInvoiceTotal"
        Me.lblAppliendVendorInvoiceTotal.Style = "font-size: 9pt; text-align: left; ddo-char-set: 1"
        Me.lblAppliendVendorInvoiceTotal.Text = "Applied Vendor Invoice Total"
        Me.lblAppliendVendorInvoiceTotal.Top = 0.031375!
        Me.lblAppliendVendorInvoiceTotal.Width = 2.014!
        '
        'txtNetOpenAmount
        '
        Me.txtNetOpenAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNetOpenAmount.DataField = "ApprovedBillableCost"
        Me.txtNetOpenAmount.Height = 0.203125!
        Me.txtNetOpenAmount.Left = 6.016!
        Me.txtNetOpenAmount.Name = "txtNetOpenAmount"
        Me.txtNetOpenAmount.OutputFormat = resources.GetString("txtNetOpenAmount.OutputFormat")
        Me.txtNetOpenAmount.Style = "font-size: 9pt; text-align: right"
        Me.txtNetOpenAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtNetOpenAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtNetOpenAmount.Text = Nothing
        Me.txtNetOpenAmount.Top = 0.380375!
        Me.txtNetOpenAmount.Width = 0.984375!
        '
        'lblNetOpen
        '
        Me.lblNetOpen.Height = 0.1875!
        Me.lblNetOpen.HyperLink = Nothing
        Me.lblNetOpen.Left = 3.744001!
        Me.lblNetOpen.Name = "lblNetOpen"
        Me.lblNetOpen.Style = "font-size: 9pt; text-align: left; ddo-char-set: 1"
        Me.lblNetOpen.Text = "Net Open Amount Purchase Order"
        Me.lblNetOpen.Top = 0.396375!
        Me.lblNetOpen.Width = 2.014!
        '
        'rptPurchaseOrderVoucherApplied
        '
        Me.MasterReport = false
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.000376!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " &
            "font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
		CType(Me.txtInvoiceNumber,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtAppliedAmount,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInvoiceTotal,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInvoiceDate,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblInvoiceDate,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblInvoiceTotal,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblAppliedAmount,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblInvoiceNumber,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtAppliedVITotal,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblAppliendVendorInvoiceTotal,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtNetOpenAmount,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblNetOpen,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me,System.ComponentModel.ISupportInitialize).EndInit

End Sub
End Class
End Namespace
