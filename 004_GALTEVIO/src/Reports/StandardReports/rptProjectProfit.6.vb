Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.StandardReports
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Export.Excel
Imports GrapeCity.ActiveReports.Export.Word.Section
Imports System.Web
Imports System.Data.OleDb
Imports System.Data

Namespace Reports.StandardReports

    Partial Public Class rptProjectProfit
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        Private Sub InitializeComponentPart5()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectProfit))
            Me.g3VALLELOR1.Text = Nothing
            CType(Me.g3VALLELOR1, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.02083335!
            CType(Me.g3VALLELOR1, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.72!
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "AmountActualBilled"
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 7.7575!
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "g3VALLELOR2"
            Me.g3VALLELOR2.OutputFormat = resources.GetString("g3VALLELOR2.OutputFormat")
            Me.g3VALLELOR2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.g3VALLELOR2.SummaryGroup = "GroupHeader3"
            Me.g3VALLELOR2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.g3VALLELOR2.Text = Nothing
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.02083335!
            CType(Me.g3VALLELOR2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.72!
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 4.867499!
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "g3VALLELOR1Perc"
            Me.g3VALLELOR1Perc.OutputFormat = resources.GetString("g3VALLELOR1Perc.OutputFormat")
            Me.g3VALLELOR1Perc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.g3VALLELOR1Perc.Text = Nothing
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.02083335!
            CType(Me.g3VALLELOR1Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.365!
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopColor = System.Drawing.Color.Black
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 8.4775!
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "g3VALLELOR2Perc"
            Me.g3VALLELOR2Perc.OutputFormat = resources.GetString("g3VALLELOR2Perc.OutputFormat")
            Me.g3VALLELOR2Perc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.g3VALLELOR2Perc.Text = Nothing
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.02083335!
            CType(Me.g3VALLELOR2Perc, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.365!
            Me.Line2.Border.BottomColor = System.Drawing.Color.Black
            Me.Line2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line2.Border.LeftColor = System.Drawing.Color.Black
            Me.Line2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line2.Border.RightColor = System.Drawing.Color.Black
            Me.Line2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line2.Border.TopColor = System.Drawing.Color.Black
            Me.Line2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.Line2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.0!
            CType(Me.Line2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 1.979167!
            Me.Line2.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
            Me.Line2.LineWeight = 1.0!
            CType(Me.Line2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "Line2"
            CType(Me.Line2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.2041667!
            CType(Me.Line2, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 7.9375!
            Me.Line2.X1 = 1.979167!
            Me.Line2.X2 = 9.916667!
            Me.Line2.Y1 = 0.2041667!
            Me.Line2.Y2 = 0.2041667!
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomColor = System.Drawing.Color.Black
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftColor = System.Drawing.Color.Black
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightColor = System.Drawing.Color.Black
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopColor = System.Drawing.Color.Black
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "AmountBilledToDate"
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 9.9175!
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "g3BilledToDate"
            Me.g3BilledToDate.OutputFormat = resources.GetString("g3BilledToDate.OutputFormat")
            Me.g3BilledToDate.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.g3BilledToDate.SummaryGroup = "GroupHeader3"
            Me.g3BilledToDate.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.g3BilledToDate.Text = Nothing
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.02083335!
            CType(Me.g3BilledToDate, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.7!
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomColor = System.Drawing.Color.Black
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftColor = System.Drawing.Color.Black
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightColor = System.Drawing.Color.Black
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopColor = System.Drawing.Color.Black
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "TotalNet"
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.15625!
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 10.6175!
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "g3BilledDiff"
            Me.g3BilledDiff.OutputFormat = resources.GetString("g3BilledDiff.OutputFormat")
            Me.g3BilledDiff.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.g3BilledDiff.SummaryGroup = "GroupHeader3"
            Me.g3BilledDiff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.g3BilledDiff.Text = Nothing
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.02083335!
            CType(Me.g3BilledDiff, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.55!
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomColor = System.Drawing.Color.Black
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftColor = System.Drawing.Color.Black
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightColor = System.Drawing.Color.Black
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopColor = System.Drawing.Color.Black
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).DataField = "VINetPrebill"
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Height = 0.125!
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Left = 4.8125!
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Name = "g3DirectExpPrebill"
            Me.g3DirectExpPrebill.Style = ""
            Me.g3DirectExpPrebill.SummaryGroup = "GroupHeader3"
            Me.g3DirectExpPrebill.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.g3DirectExpPrebill.Text = Nothing
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Top = 0.0625!
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Visible = False
            CType(Me.g3DirectExpPrebill, GrapeCity.ActiveReports.SectionReportModel.ARControl).Width = 0.5625!
            Me.MasterReport = False
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 11.25!
            Me.Sections.Add(Me.ReportHeader)
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.GroupHeader1)
            Me.Sections.Add(Me.GroupHeader2)
            Me.Sections.Add(Me.GroupHeader3)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.GroupFooter3)
            Me.Sections.Add(Me.GroupFooter2)
            Me.Sections.Add(Me.GroupFooter1)
            Me.Sections.Add(Me.PageFooter)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & "ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" & "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
            CType(Me.dPrebilled, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dLabor, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBudget, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dProfit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBilled, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dDirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dExpense, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBProfit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dVALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dVALLELOR2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dVALLELOR1Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dVALLELOR2Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBilledToDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBilledDiff, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dDirectExpPrebill, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtPrebilled, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtLabor, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtBudget, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtProfit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtBilled, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtDirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtExpense, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtBProfit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtBPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtVALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtVALLELOR2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtVALLELOR1Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtVALLELOR2Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtBilledToDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtBilledDiff, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.gtDirectExpPrebill, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field14, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field24, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblBilledToDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblBilledDiff, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1Prebilled, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1Labor, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1Budget, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1Profit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1Billed, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1DirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1Expense, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1BProfit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1BPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1VALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1VALLELOR2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1VALLELOR1Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1VALLELOR2Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1BilledToDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1BilledDiff, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g1DirectExpPrebill, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2Prebilled, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2Labor, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2Budget, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2Profit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2Billed, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2DirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2Expense, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2BProfit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2BPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2VALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2VALLELOR2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2VALLELOR1Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2VALLELOR2Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2BilledToDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2BilledDiff, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g2DirectExpPrebill, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3Prebilled, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3Labor, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3Budget, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3Profit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3Billed, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3DirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3Expense, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3BProfit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3BPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3VALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3VALLELOR2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3VALLELOR1Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3VALLELOR2Perc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3BilledToDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3BilledDiff, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.g3DirectExpPrebill, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

    End Class

End Namespace
