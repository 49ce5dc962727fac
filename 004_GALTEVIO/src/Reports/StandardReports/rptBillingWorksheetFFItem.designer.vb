Namespace Reports.StandardReports
Partial Class rptBillingWorksheetFFItem
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
	Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private lblItem As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblPercentage As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblAmount As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblEstExp As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblActExp As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblBilled As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblRemaining As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtItem As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPercentage As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtEstExp As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtActExp As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRemaining As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillingWorksheetFFItem))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtItem = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPercentage = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstExp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActExp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRemaining = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.lblItem = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPercentage = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblAmount = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstExp = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActExp = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblBilled = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRemaining = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(Me.txtItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPercentage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemaining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPercentage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRemaining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtItem, Me.txtPercentage, Me.txtAmount, Me.txtEstExp, Me.txtActExp, Me.txtBilled, Me.txtRemaining})
        Me.Detail.Height = 0.1979167!
        Me.Detail.Name = "Detail"
        '
        'txtItem
        '
        Me.txtItem.Border.BottomColor = System.Drawing.Color.Black
        Me.txtItem.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtItem.Border.LeftColor = System.Drawing.Color.Black
        Me.txtItem.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtItem.Border.RightColor = System.Drawing.Color.Black
        Me.txtItem.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtItem.Border.TopColor = System.Drawing.Color.Black
        Me.txtItem.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtItem.DataField = "ItemName"
        Me.txtItem.Height = 0.2!
        Me.txtItem.Left = 0.0!
        Me.txtItem.Name = "txtItem"
        Me.txtItem.Style = "font-size: 7pt; "
        Me.txtItem.Text = Nothing
        Me.txtItem.Top = 0.0!
        Me.txtItem.Width = 2.90625!
        '
        'txtPercentage
        '
        Me.txtPercentage.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPercentage.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercentage.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPercentage.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercentage.Border.RightColor = System.Drawing.Color.Black
        Me.txtPercentage.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercentage.Border.TopColor = System.Drawing.Color.Black
        Me.txtPercentage.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPercentage.DataField = "InvoiceLinePercent"
        Me.txtPercentage.Height = 0.2!
        Me.txtPercentage.Left = 2.90625!
        Me.txtPercentage.Name = "txtPercentage"
        Me.txtPercentage.OutputFormat = resources.GetString("txtPercentage.OutputFormat")
        Me.txtPercentage.Style = "text-align: right; font-size: 7pt; "
        Me.txtPercentage.Text = Nothing
        Me.txtPercentage.Top = 0.0!
        Me.txtPercentage.Width = 0.5729167!
        '
        'txtAmount
        '
        Me.txtAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.DataField = "InvoiceLineAmount"
        Me.txtAmount.Height = 0.2!
        Me.txtAmount.Left = 3.479167!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Style = "text-align: right; font-size: 7pt; "
        Me.txtAmount.Text = Nothing
        Me.txtAmount.Top = 0.0!
        Me.txtAmount.Width = 0.8125!
        '
        'txtEstExp
        '
        Me.txtEstExp.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstExp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExp.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstExp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExp.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstExp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExp.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstExp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExp.DataField = "BudgetAmt"
        Me.txtEstExp.Height = 0.2!
        Me.txtEstExp.Left = 4.291667!
        Me.txtEstExp.Name = "txtEstExp"
        Me.txtEstExp.OutputFormat = resources.GetString("txtEstExp.OutputFormat")
        Me.txtEstExp.Style = "text-align: right; font-size: 7pt; "
        Me.txtEstExp.Text = Nothing
        Me.txtEstExp.Top = 0.0!
        Me.txtEstExp.Width = 0.78125!
        '
        'txtActExp
        '
        Me.txtActExp.Border.BottomColor = System.Drawing.Color.Black
        Me.txtActExp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActExp.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActExp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActExp.Border.RightColor = System.Drawing.Color.Black
        Me.txtActExp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActExp.Border.TopColor = System.Drawing.Color.Black
        Me.txtActExp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActExp.DataField = "ActAmt"
        Me.txtActExp.Height = 0.2!
        Me.txtActExp.Left = 5.072917!
        Me.txtActExp.Name = "txtActExp"
        Me.txtActExp.OutputFormat = resources.GetString("txtActExp.OutputFormat")
        Me.txtActExp.Style = "text-align: right; font-size: 7pt; "
        Me.txtActExp.Text = Nothing
        Me.txtActExp.Top = 0.0!
        Me.txtActExp.Width = 0.9479167!
        '
        'txtBilled
        '
        Me.txtBilled.Border.BottomColor = System.Drawing.Color.Black
        Me.txtBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilled.Border.LeftColor = System.Drawing.Color.Black
        Me.txtBilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilled.Border.RightColor = System.Drawing.Color.Black
        Me.txtBilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilled.Border.TopColor = System.Drawing.Color.Black
        Me.txtBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilled.DataField = "AmountBilled"
        Me.txtBilled.Height = 0.2!
        Me.txtBilled.Left = 6.020833!
        Me.txtBilled.Name = "txtBilled"
        Me.txtBilled.OutputFormat = resources.GetString("txtBilled.OutputFormat")
        Me.txtBilled.Style = "text-align: right; font-size: 7pt; "
        Me.txtBilled.Text = Nothing
        Me.txtBilled.Top = 0.0!
        Me.txtBilled.Width = 0.9270833!
        '
        'txtRemaining
        '
        Me.txtRemaining.Border.BottomColor = System.Drawing.Color.Black
        Me.txtRemaining.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRemaining.Border.LeftColor = System.Drawing.Color.Black
        Me.txtRemaining.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRemaining.Border.RightColor = System.Drawing.Color.Black
        Me.txtRemaining.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRemaining.Border.TopColor = System.Drawing.Color.Black
        Me.txtRemaining.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRemaining.DataField = "RemainingInv"
        Me.txtRemaining.Height = 0.2!
        Me.txtRemaining.Left = 6.947917!
        Me.txtRemaining.Name = "txtRemaining"
        Me.txtRemaining.OutputFormat = resources.GetString("txtRemaining.OutputFormat")
        Me.txtRemaining.Style = "text-align: right; font-size: 7pt; "
        Me.txtRemaining.Text = Nothing
        Me.txtRemaining.Top = 0.0!
        Me.txtRemaining.Width = 0.9270833!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblItem, Me.lblPercentage, Me.lblAmount, Me.lblEstExp, Me.lblActExp, Me.lblBilled, Me.lblRemaining})
        Me.ReportHeader.Height = 0.1875!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'lblItem
        '
        Me.lblItem.Border.BottomColor = System.Drawing.Color.Black
        Me.lblItem.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblItem.Border.LeftColor = System.Drawing.Color.Black
        Me.lblItem.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblItem.Border.RightColor = System.Drawing.Color.Black
        Me.lblItem.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblItem.Border.TopColor = System.Drawing.Color.Black
        Me.lblItem.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblItem.Height = 0.165!
        Me.lblItem.HyperLink = Nothing
        Me.lblItem.Left = 0.0!
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblItem.Text = "Expense Item"
        Me.lblItem.Top = 0.0!
        Me.lblItem.Width = 2.90625!
        '
        'lblPercentage
        '
        Me.lblPercentage.Border.BottomColor = System.Drawing.Color.Black
        Me.lblPercentage.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercentage.Border.LeftColor = System.Drawing.Color.Black
        Me.lblPercentage.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercentage.Border.RightColor = System.Drawing.Color.Black
        Me.lblPercentage.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercentage.Border.TopColor = System.Drawing.Color.Black
        Me.lblPercentage.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPercentage.Height = 0.165!
        Me.lblPercentage.HyperLink = Nothing
        Me.lblPercentage.Left = 2.90625!
        Me.lblPercentage.Name = "lblPercentage"
        Me.lblPercentage.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblPercentage.Text = "% of Est"
        Me.lblPercentage.Top = 0.0!
        Me.lblPercentage.Width = 0.5729167!
        '
        'lblAmount
        '
        Me.lblAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.lblAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.lblAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAmount.Border.RightColor = System.Drawing.Color.Black
        Me.lblAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAmount.Border.TopColor = System.Drawing.Color.Black
        Me.lblAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAmount.Height = 0.165!
        Me.lblAmount.HyperLink = Nothing
        Me.lblAmount.Left = 3.479167!
        Me.lblAmount.Name = "lblAmount"
        Me.lblAmount.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblAmount.Text = "Bill Amt"
        Me.lblAmount.Top = 0.0!
        Me.lblAmount.Width = 0.8125!
        '
        'lblEstExp
        '
        Me.lblEstExp.Border.BottomColor = System.Drawing.Color.Black
        Me.lblEstExp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExp.Border.LeftColor = System.Drawing.Color.Black
        Me.lblEstExp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExp.Border.RightColor = System.Drawing.Color.Black
        Me.lblEstExp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExp.Border.TopColor = System.Drawing.Color.Black
        Me.lblEstExp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExp.Height = 0.165!
        Me.lblEstExp.HyperLink = Nothing
        Me.lblEstExp.Left = 4.291667!
        Me.lblEstExp.Name = "lblEstExp"
        Me.lblEstExp.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblEstExp.Text = "Est Exp"
        Me.lblEstExp.Top = 0.0!
        Me.lblEstExp.Width = 0.78125!
        '
        'lblActExp
        '
        Me.lblActExp.Border.BottomColor = System.Drawing.Color.Black
        Me.lblActExp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExp.Border.LeftColor = System.Drawing.Color.Black
        Me.lblActExp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExp.Border.RightColor = System.Drawing.Color.Black
        Me.lblActExp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExp.Border.TopColor = System.Drawing.Color.Black
        Me.lblActExp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActExp.Height = 0.165!
        Me.lblActExp.HyperLink = Nothing
        Me.lblActExp.Left = 5.072917!
        Me.lblActExp.Name = "lblActExp"
        Me.lblActExp.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblActExp.Text = "Act Exp"
        Me.lblActExp.Top = 0.0!
        Me.lblActExp.Width = 0.9479167!
        '
        'lblBilled
        '
        Me.lblBilled.Border.BottomColor = System.Drawing.Color.Black
        Me.lblBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.LeftColor = System.Drawing.Color.Black
        Me.lblBilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.RightColor = System.Drawing.Color.Black
        Me.lblBilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.TopColor = System.Drawing.Color.Black
        Me.lblBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Height = 0.165!
        Me.lblBilled.HyperLink = Nothing
        Me.lblBilled.Left = 6.020833!
        Me.lblBilled.Name = "lblBilled"
        Me.lblBilled.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblBilled.Text = "Billed"
        Me.lblBilled.Top = 0.0!
        Me.lblBilled.Width = 0.9270833!
        '
        'lblRemaining
        '
        Me.lblRemaining.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRemaining.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRemaining.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRemaining.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRemaining.Border.RightColor = System.Drawing.Color.Black
        Me.lblRemaining.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRemaining.Border.TopColor = System.Drawing.Color.Black
        Me.lblRemaining.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRemaining.Height = 0.165!
        Me.lblRemaining.HyperLink = Nothing
        Me.lblRemaining.Left = 6.947917!
        Me.lblRemaining.Name = "lblRemaining"
        Me.lblRemaining.Style = "text-align: center; font-weight: bold; background-color: Gainsboro; font-size: 7pt; "
        Me.lblRemaining.Text = "Remaining"
        Me.lblRemaining.Top = 0.0!
        Me.lblRemaining.Width = 0.9270833!
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'rptBillingWorksheetFFItem
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.979167!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPercentage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemaining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPercentage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRemaining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
