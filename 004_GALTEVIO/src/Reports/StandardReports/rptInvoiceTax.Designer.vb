Namespace Reports.StandardReports
    Partial Class rptInvoiceTax
        Inherits GrapeCity.ActiveReports.SectionReport

        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Private SalesTaxName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private SalesTaxAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox

        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptInvoiceTax))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.SalesTaxName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.SalesTaxAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            CType(Me.SalesTaxName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.SalesTaxAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.ColumnSpacing = 0.0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.SalesTaxName, Me.SalesTaxAmount})
            Me.Detail.Height = 0.2!
            Me.Detail.Name = "Detail"
            '
            'SalesTaxName
            '
            Me.SalesTaxName.Border.BottomColor = System.Drawing.Color.Black
            Me.SalesTaxName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.SalesTaxName.Border.LeftColor = System.Drawing.Color.Black
            Me.SalesTaxName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.SalesTaxName.Border.RightColor = System.Drawing.Color.Black
            Me.SalesTaxName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.SalesTaxName.Border.TopColor = System.Drawing.Color.Black
            Me.SalesTaxName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.SalesTaxName.CanShrink = True
            Me.SalesTaxName.ClassName = "DetailLine"
            Me.SalesTaxName.DataField = "SalesTaxDescription"
            Me.SalesTaxName.Height = 0.1875!
            Me.SalesTaxName.Left = 2.984375!
            Me.SalesTaxName.Name = "SalesTaxName"
            Me.SalesTaxName.Style = "text-align: right; "
            Me.SalesTaxName.Text = "Sales Tax"
            Me.SalesTaxName.Top = 0.0!
            Me.SalesTaxName.Width = 3.203125!
            '
            'SalesTaxAmount
            '
            Me.SalesTaxAmount.Border.BottomColor = System.Drawing.Color.Black
            Me.SalesTaxAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.SalesTaxAmount.Border.LeftColor = System.Drawing.Color.Black
            Me.SalesTaxAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.SalesTaxAmount.Border.RightColor = System.Drawing.Color.Black
            Me.SalesTaxAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.SalesTaxAmount.Border.TopColor = System.Drawing.Color.Black
            Me.SalesTaxAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.SalesTaxAmount.CanShrink = True
            Me.SalesTaxAmount.ClassName = "DetailLine"
            Me.SalesTaxAmount.DataField = "SalesTaxAmount"
            Me.SalesTaxAmount.Height = 0.1875!
            Me.SalesTaxAmount.Left = 6.25!
            Me.SalesTaxAmount.Name = "SalesTaxAmount"
            Me.SalesTaxAmount.OutputFormat = resources.GetString("SalesTaxAmount.OutputFormat")
            Me.SalesTaxAmount.Style = "text-align: right; "
            Me.SalesTaxAmount.Text = Nothing
            Me.SalesTaxAmount.Top = 0.0!
            Me.SalesTaxAmount.Width = 1.0!
            '
            'PageHeader
            '
            Me.PageHeader.CanShrink = True
            Me.PageHeader.Height = 0.0!
            Me.PageHeader.Name = "PageHeader"
            '
            'PageFooter
            '
            Me.PageFooter.Height = 0.0!
            Me.PageFooter.Name = "PageFooter"
            '
            'rptInvoiceTax
            '
            Me.MasterReport = False
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 7.489583!
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.PageFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
                        "lic; ", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryLine", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDesc", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailLine", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailDesc", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailsHeader", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Details", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: bottom; font-size: 14pt; font-weight: bold; ", "Label", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Footer", "Normal"))
            CType(Me.SalesTaxName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.SalesTaxAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

    End Class
End Namespace
