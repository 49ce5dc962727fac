Imports System.ComponentModel
Imports System.Data.SqlClient
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Framework.Windows
Imports GALTEVIO.Reports.Framework
Imports System.Drawing.Printing
Imports GrapeCity.ActiveReports.Aggregates
Imports System.Data
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports.Export.Html
Namespace Reports.StandardReports
Partial Public Class rptMediaPrintBuyBlock
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region " Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponentPart2()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptMediaPrintBuyBlock))
        Me.txtCost3.Height = 0.2!
        Me.txtCost3.Left = 4.051!
        Me.txtCost3.Name = "txtCost3"
        Me.txtCost3.OutputFormat = resources.GetString("txtCost3.OutputFormat")
        Me.txtCost3.Style = "text-align: right; white-space: nowrap"
        Me.txtCost3.Text = Nothing
        Me.txtCost3.Top = 1.039!
        Me.txtCost3.Visible = False
        Me.txtCost3.Width = 1.15!
        '
        'txtOrderClose3
        '
        Me.txtOrderClose3.CanGrow = False
        Me.txtOrderClose3.DataField = "UserDate1_3"
        Me.txtOrderClose3.Height = 0.2!
        Me.txtOrderClose3.Left = 4.051!
        Me.txtOrderClose3.Name = "txtOrderClose3"
        Me.txtOrderClose3.OutputFormat = resources.GetString("txtOrderClose3.OutputFormat")
        Me.txtOrderClose3.Text = Nothing
        Me.txtOrderClose3.Top = 1.251!
        Me.txtOrderClose3.Visible = False
        Me.txtOrderClose3.Width = 1.15!
        '
        'txtMaterialClose3
        '
        Me.txtMaterialClose3.CanGrow = False
        Me.txtMaterialClose3.DataField = "UserDate2_3"
        Me.txtMaterialClose3.Height = 0.2!
        Me.txtMaterialClose3.Left = 4.051!
        Me.txtMaterialClose3.Name = "txtMaterialClose3"
        Me.txtMaterialClose3.OutputFormat = resources.GetString("txtMaterialClose3.OutputFormat")
        Me.txtMaterialClose3.Text = Nothing
        Me.txtMaterialClose3.Top = 1.461!
        Me.txtMaterialClose3.Visible = False
        Me.txtMaterialClose3.Width = 1.15!
        '
        'txtClientInvoices3
        '
        Me.txtClientInvoices3.DataField = "ClientInvoices3"
        Me.txtClientInvoices3.Height = 0.01!
        Me.txtClientInvoices3.Left = 4.051!
        Me.txtClientInvoices3.Name = "txtClientInvoices3"
        Me.txtClientInvoices3.Text = Nothing
        Me.txtClientInvoices3.Top = 1.663!
        Me.txtClientInvoices3.Visible = False
        Me.txtClientInvoices3.Width = 1.15!
        '
        'txtVendorInvoices3
        '
        Me.txtVendorInvoices3.DataField = "VendorInvoices3"
        Me.txtVendorInvoices3.Height = 0.01!
        Me.txtVendorInvoices3.Left = 4.051!
        Me.txtVendorInvoices3.Name = "txtVendorInvoices3"
        Me.txtVendorInvoices3.Text = Nothing
        Me.txtVendorInvoices3.Top = 1.7!
        Me.txtVendorInvoices3.Visible = False
        Me.txtVendorInvoices3.Width = 1.15!
        '
        'txtSpace4
        '
        Me.txtSpace4.CanGrow = False
        Me.txtSpace4.DataField = "Space4"
        Me.txtSpace4.Height = 0.2!
        Me.txtSpace4.Left = 5.3!
        Me.txtSpace4.Name = "txtSpace4"
        Me.txtSpace4.Style = "white-space: nowrap"
        Me.txtSpace4.Tag = ""
        Me.txtSpace4.Text = Nothing
        Me.txtSpace4.Top = 0.22!
        Me.txtSpace4.Visible = False
        Me.txtSpace4.Width = 1.15!
        '
        'txtPosition4
        '
        Me.txtPosition4.CanGrow = False
        Me.txtPosition4.DataField = "Position4"
        Me.txtPosition4.Height = 0.2!
        Me.txtPosition4.Left = 5.3!
        Me.txtPosition4.Name = "txtPosition4"
        Me.txtPosition4.Style = "white-space: nowrap"
        Me.txtPosition4.Tag = ""
        Me.txtPosition4.Text = Nothing
        Me.txtPosition4.Top = 0.4220001!
        Me.txtPosition4.Visible = False
        Me.txtPosition4.Width = 1.15!
        '
        'txtPremiums4
        '
        Me.txtPremiums4.DataField = "Premiums4"
        Me.txtPremiums4.Height = 0.2!
        Me.txtPremiums4.Left = 5.3!
        Me.txtPremiums4.Name = "txtPremiums4"
        Me.txtPremiums4.Tag = ""
        Me.txtPremiums4.Text = Nothing
        Me.txtPremiums4.Top = 0.6249999!
        Me.txtPremiums4.Visible = False
        Me.txtPremiums4.Width = 1.15!
        '
        'txtAd4
        '
        Me.txtAd4.CanGrow = False
        Me.txtAd4.DataField = "AdCaption4"
        Me.txtAd4.Height = 0.2!
        Me.txtAd4.Left = 5.3!
        Me.txtAd4.Name = "txtAd4"
        Me.txtAd4.Style = "white-space: nowrap"
        Me.txtAd4.Tag = ""
        Me.txtAd4.Text = Nothing
        Me.txtAd4.Top = 0.837!
        Me.txtAd4.Visible = False
        Me.txtAd4.Width = 1.15!
        '
        'txtCost4
        '
        Me.txtCost4.CanGrow = False
        Me.txtCost4.DataField = "Cost4"
        Me.txtCost4.Height = 0.2!
        Me.txtCost4.Left = 5.3!
        Me.txtCost4.Name = "txtCost4"
        Me.txtCost4.OutputFormat = resources.GetString("txtCost4.OutputFormat")
        Me.txtCost4.Style = "text-align: right; white-space: nowrap"
        Me.txtCost4.Tag = ""
        Me.txtCost4.Text = Nothing
        Me.txtCost4.Top = 1.039!
        Me.txtCost4.Visible = False
        Me.txtCost4.Width = 1.15!
        '
        'txtOrderClose4
        '
        Me.txtOrderClose4.CanGrow = False
        Me.txtOrderClose4.DataField = "UserDate1_4"
        Me.txtOrderClose4.Height = 0.2!
        Me.txtOrderClose4.Left = 5.3!
        Me.txtOrderClose4.Name = "txtOrderClose4"
        Me.txtOrderClose4.OutputFormat = resources.GetString("txtOrderClose4.OutputFormat")
        Me.txtOrderClose4.Tag = ""
        Me.txtOrderClose4.Text = Nothing
        Me.txtOrderClose4.Top = 1.251!
        Me.txtOrderClose4.Visible = False
        Me.txtOrderClose4.Width = 1.15!
        '
        'txtMaterialClose4
        '
        Me.txtMaterialClose4.CanGrow = False
        Me.txtMaterialClose4.DataField = "UserDate2_4"
        Me.txtMaterialClose4.Height = 0.2!
        Me.txtMaterialClose4.Left = 5.3!
        Me.txtMaterialClose4.Name = "txtMaterialClose4"
        Me.txtMaterialClose4.OutputFormat = resources.GetString("txtMaterialClose4.OutputFormat")
        Me.txtMaterialClose4.Tag = ""
        Me.txtMaterialClose4.Text = Nothing
        Me.txtMaterialClose4.Top = 1.461!
        Me.txtMaterialClose4.Visible = False
        Me.txtMaterialClose4.Width = 1.15!
        '
        'txtClientInvoices4
        '
        Me.txtClientInvoices4.DataField = "ClientInvoices4"
        Me.txtClientInvoices4.Height = 0.01!
        Me.txtClientInvoices4.Left = 5.3!
        Me.txtClientInvoices4.Name = "txtClientInvoices4"
        Me.txtClientInvoices4.Tag = ""
        Me.txtClientInvoices4.Text = Nothing
        Me.txtClientInvoices4.Top = 1.663!
        Me.txtClientInvoices4.Visible = False
        Me.txtClientInvoices4.Width = 1.15!
        '
        'txtVendorInvoices4
        '
        Me.txtVendorInvoices4.DataField = "VendorInvoices4"
        Me.txtVendorInvoices4.Height = 0.01!
        Me.txtVendorInvoices4.Left = 5.3!
        Me.txtVendorInvoices4.Name = "txtVendorInvoices4"
        Me.txtVendorInvoices4.Tag = ""
        Me.txtVendorInvoices4.Text = Nothing
        Me.txtVendorInvoices4.Top = 1.7!
        Me.txtVendorInvoices4.Visible = False
        Me.txtVendorInvoices4.Width = 1.15!
        '
        'txtSpace5
        '
        Me.txtSpace5.CanGrow = False
        Me.txtSpace5.DataField = "Space5"
        Me.txtSpace5.Height = 0.2!
        Me.txtSpace5.Left = 6.55!
        Me.txtSpace5.Name = "txtSpace5"
        Me.txtSpace5.Style = "white-space: nowrap"
        Me.txtSpace5.Text = Nothing
        Me.txtSpace5.Top = 0.22!
        Me.txtSpace5.Visible = False
        Me.txtSpace5.Width = 1.15!
        '
        'txtPosition5
        '
        Me.txtPosition5.CanGrow = False
        Me.txtPosition5.DataField = "Position5"
        Me.txtPosition5.Height = 0.2!
        Me.txtPosition5.Left = 6.55!
        Me.txtPosition5.Name = "txtPosition5"
        Me.txtPosition5.Style = "white-space: nowrap"
        Me.txtPosition5.Text = Nothing
        Me.txtPosition5.Top = 0.4220001!
        Me.txtPosition5.Visible = False
        Me.txtPosition5.Width = 1.15!
        '
        'txtPremiums5
        '
        Me.txtPremiums5.DataField = "Premiums5"
        Me.txtPremiums5.Height = 0.2!
        Me.txtPremiums5.Left = 6.55!
        Me.txtPremiums5.Name = "txtPremiums5"
        Me.txtPremiums5.Text = Nothing
        Me.txtPremiums5.Top = 0.6249999!
        Me.txtPremiums5.Visible = False
        Me.txtPremiums5.Width = 1.15!
        '
        'txtAd5
        '
        Me.txtAd5.CanGrow = False
        Me.txtAd5.DataField = "AdCaption5"
        Me.txtAd5.Height = 0.2!
        Me.txtAd5.Left = 6.55!
        Me.txtAd5.Name = "txtAd5"
        Me.txtAd5.Style = "white-space: nowrap"
        Me.txtAd5.Text = Nothing
        Me.txtAd5.Top = 0.837!
        Me.txtAd5.Visible = False
        Me.txtAd5.Width = 1.15!
        '
        'txtCost5
        '
        Me.txtCost5.CanGrow = False
        Me.txtCost5.DataField = "Cost5"
        Me.txtCost5.Height = 0.2!
        Me.txtCost5.Left = 6.55!
        Me.txtCost5.Name = "txtCost5"
        Me.txtCost5.OutputFormat = resources.GetString("txtCost5.OutputFormat")
        Me.txtCost5.Style = "text-align: right; white-space: nowrap"
        Me.txtCost5.Text = Nothing
        Me.txtCost5.Top = 1.039!
        Me.txtCost5.Visible = False
        Me.txtCost5.Width = 1.15!
        '
        'txtOrderClose5
        '
        Me.txtOrderClose5.CanGrow = False
        Me.txtOrderClose5.DataField = "UserDate1_5"
        Me.txtOrderClose5.Height = 0.2!
        Me.txtOrderClose5.Left = 6.55!
        Me.txtOrderClose5.Name = "txtOrderClose5"
        Me.txtOrderClose5.OutputFormat = resources.GetString("txtOrderClose5.OutputFormat")
        Me.txtOrderClose5.Text = Nothing
        Me.txtOrderClose5.Top = 1.251!
        Me.txtOrderClose5.Visible = False
        Me.txtOrderClose5.Width = 1.15!
        '
        'txtMaterialClose5
        '
        Me.txtMaterialClose5.CanGrow = False
        Me.txtMaterialClose5.DataField = "UserDate2_5"
        Me.txtMaterialClose5.Height = 0.2!
        Me.txtMaterialClose5.Left = 6.55!
        Me.txtMaterialClose5.Name = "txtMaterialClose5"
        Me.txtMaterialClose5.OutputFormat = resources.GetString("txtMaterialClose5.OutputFormat")
        Me.txtMaterialClose5.Text = Nothing
        Me.txtMaterialClose5.Top = 1.461!
        Me.txtMaterialClose5.Visible = False
        Me.txtMaterialClose5.Width = 1.15!
        '
        'txtClientInvoices5
        '
        Me.txtClientInvoices5.DataField = "ClientInvoices5"
        Me.txtClientInvoices5.Height = 0.01!
        Me.txtClientInvoices5.Left = 6.55!
        Me.txtClientInvoices5.Name = "txtClientInvoices5"
        Me.txtClientInvoices5.Text = Nothing
        Me.txtClientInvoices5.Top = 1.663!
        Me.txtClientInvoices5.Visible = False
        Me.txtClientInvoices5.Width = 1.15!
        '
        'txtVendorInvoices5
        '
        Me.txtVendorInvoices5.DataField = "VendorInvoices5"
        Me.txtVendorInvoices5.Height = 0.01!
        Me.txtVendorInvoices5.Left = 6.55!
        Me.txtVendorInvoices5.Name = "txtVendorInvoices5"
        Me.txtVendorInvoices5.Text = Nothing
        Me.txtVendorInvoices5.Top = 1.7!
        Me.txtVendorInvoices5.Visible = False
        Me.txtVendorInvoices5.Width = 1.15!
        '
        'txtSpace6
        '
        Me.txtSpace6.CanGrow = False
        Me.txtSpace6.DataField = "Space6"
        Me.txtSpace6.Height = 0.2!
        Me.txtSpace6.Left = 7.8!
        Me.txtSpace6.Name = "txtSpace6"
        Me.txtSpace6.Style = "white-space: nowrap"
        Me.txtSpace6.Text = Nothing
        Me.txtSpace6.Top = 0.22!
        Me.txtSpace6.Visible = False
        Me.txtSpace6.Width = 1.15!
        '
        'txtPosition
        '
        Me.txtPosition.CanGrow = False
        Me.txtPosition.DataField = "Position6"
        Me.txtPosition.Height = 0.2!
        Me.txtPosition.Left = 7.8!
        Me.txtPosition.Name = "txtPosition"
        Me.txtPosition.Style = "white-space: nowrap"
        Me.txtPosition.Text = Nothing
        Me.txtPosition.Top = 0.4220001!
        Me.txtPosition.Visible = False
        Me.txtPosition.Width = 1.15!
        '
        'txtPremiums6
        '
        Me.txtPremiums6.DataField = "Premiums6"
        Me.txtPremiums6.Height = 0.2!
        Me.txtPremiums6.Left = 7.8!
        Me.txtPremiums6.Name = "txtPremiums6"
        Me.txtPremiums6.Text = Nothing
        Me.txtPremiums6.Top = 0.6249999!
        Me.txtPremiums6.Visible = False
        Me.txtPremiums6.Width = 1.15!
        '
        'txtAd6
        '
        Me.txtAd6.CanGrow = False
        Me.txtAd6.DataField = "AdCaption6"
        Me.txtAd6.Height = 0.2!
        Me.txtAd6.Left = 7.8!
        Me.txtAd6.Name = "txtAd6"
        Me.txtAd6.Style = "white-space: nowrap"
        Me.txtAd6.Text = Nothing
        Me.txtAd6.Top = 0.837!
        Me.txtAd6.Visible = False
        Me.txtAd6.Width = 1.15!
        '
        'txtCost6
        '
        Me.txtCost6.CanGrow = False
        Me.txtCost6.DataField = "Cost6"
        Me.txtCost6.Height = 0.2!
        Me.txtCost6.Left = 7.8!
        Me.txtCost6.Name = "txtCost6"
        Me.txtCost6.OutputFormat = resources.GetString("txtCost6.OutputFormat")
        Me.txtCost6.Style = "text-align: right; white-space: nowrap"
        Me.txtCost6.Text = Nothing
        Me.txtCost6.Top = 1.039!
        Me.txtCost6.Visible = False
        Me.txtCost6.Width = 1.15!
        '
        'txtOrderClose6
        '
        Me.txtOrderClose6.CanGrow = False
        Me.txtOrderClose6.DataField = "UserDate1_6"
        Me.txtOrderClose6.Height = 0.2!
        Me.txtOrderClose6.Left = 7.8!
        Me.txtOrderClose6.Name = "txtOrderClose6"
        Me.txtOrderClose6.OutputFormat = resources.GetString("txtOrderClose6.OutputFormat")
        Me.txtOrderClose6.Text = Nothing
        Me.txtOrderClose6.Top = 1.251!
        Me.txtOrderClose6.Visible = False
        Me.txtOrderClose6.Width = 1.15!
        '
        'txtMaterialClose6
        '
        Me.txtMaterialClose6.CanGrow = False
        Me.txtMaterialClose6.DataField = "UserDate2_6"
        Me.txtMaterialClose6.Height = 0.2!
        Me.txtMaterialClose6.Left = 7.8!
        Me.txtMaterialClose6.Name = "txtMaterialClose6"
        Me.txtMaterialClose6.OutputFormat = resources.GetString("txtMaterialClose6.OutputFormat")
        Me.txtMaterialClose6.Text = Nothing
        Me.txtMaterialClose6.Top = 1.461!
        Me.txtMaterialClose6.Visible = False
        Me.txtMaterialClose6.Width = 1.15!
        '
        'txtClientInvoices6
        '
        Me.txtClientInvoices6.DataField = "ClientInvoices6"
        Me.txtClientInvoices6.Height = 0.01!
        Me.txtClientInvoices6.Left = 7.8!
        Me.txtClientInvoices6.Name = "txtClientInvoices6"
        Me.txtClientInvoices6.OutputFormat = resources.GetString("txtClientInvoices6.OutputFormat")
        Me.txtClientInvoices6.Text = Nothing
        Me.txtClientInvoices6.Top = 1.663!
        Me.txtClientInvoices6.Visible = False
        Me.txtClientInvoices6.Width = 1.15!
        '
        'txtVendorInvoices6
        '
        Me.txtVendorInvoices6.DataField = "VendorInvoices6"
        Me.txtVendorInvoices6.Height = 0.01!
        Me.txtVendorInvoices6.Left = 7.8!
        Me.txtVendorInvoices6.Name = "txtVendorInvoices6"
        Me.txtVendorInvoices6.OutputFormat = resources.GetString("txtVendorInvoices6.OutputFormat")
        Me.txtVendorInvoices6.Text = Nothing
        Me.txtVendorInvoices6.Top = 1.7!
        Me.txtVendorInvoices6.Visible = False
        Me.txtVendorInvoices6.Width = 1.15!
        '
        'txtCostTotal
        '
        Me.txtCostTotal.CanGrow = False
        Me.txtCostTotal.DataField = "CostTotal"
        Me.txtCostTotal.Height = 0.2!
        Me.txtCostTotal.Left = 9.35!
        Me.txtCostTotal.Name = "txtCostTotal"
        Me.txtCostTotal.OutputFormat = resources.GetString("txtCostTotal.OutputFormat")
        Me.txtCostTotal.Style = "text-align: right; white-space: nowrap"
        Me.txtCostTotal.Text = Nothing
        Me.txtCostTotal.Top = 1.039!
        Me.txtCostTotal.Width = 1.100001!
        '
        'txtIns
        '
        Me.txtIns.CanGrow = False
        Me.txtIns.DataField = "InsTotal"
        Me.txtIns.Height = 0.2!
        Me.txtIns.Left = 9.038!
        Me.txtIns.Name = "txtIns"
        Me.txtIns.Style = "text-align: right; white-space: nowrap"
        Me.txtIns.Text = Nothing
        Me.txtIns.Top = 1.037!
        Me.txtIns.Width = 0.2119995!
        '
        'lineSep1
        '
        Me.lineSep1.Height = 0.15!
        Me.lineSep1.Left = 2.75!
        Me.lineSep1.LineWeight = 1.0!
        Me.lineSep1.Name = "lineSep1"
        Me.lineSep1.Top = 0!
        Me.lineSep1.Width = 0!
        Me.lineSep1.X1 = 2.75!
        Me.lineSep1.X2 = 2.75!
        Me.lineSep1.Y1 = 0!
        Me.lineSep1.Y2 = 0.15!
        '
        'lineSep2
        '
        Me.lineSep2.Height = 0.15!
        Me.lineSep2.Left = 4.0!
        Me.lineSep2.LineWeight = 1.0!
        Me.lineSep2.Name = "lineSep2"
        Me.lineSep2.Top = 0!
        Me.lineSep2.Visible = False
        Me.lineSep2.Width = 0!
        Me.lineSep2.X1 = 4.0!
        Me.lineSep2.X2 = 4.0!
        Me.lineSep2.Y1 = 0!
        Me.lineSep2.Y2 = 0.15!
        '
        'lineSep3
        '
        Me.lineSep3.Height = 0.15!
        Me.lineSep3.Left = 5.25!
        Me.lineSep3.LineWeight = 1.0!
        Me.lineSep3.Name = "lineSep3"
        Me.lineSep3.Top = 0!
        Me.lineSep3.Visible = False
        Me.lineSep3.Width = 0!
        Me.lineSep3.X1 = 5.25!
        Me.lineSep3.X2 = 5.25!
        Me.lineSep3.Y1 = 0!
        Me.lineSep3.Y2 = 0.15!
        '
        'lineSep4
        '
        Me.lineSep4.Height = 0.15!
        Me.lineSep4.Left = 6.5!
        Me.lineSep4.LineWeight = 1.0!
        Me.lineSep4.Name = "lineSep4"
        Me.lineSep4.Top = 0!
        Me.lineSep4.Visible = False
        Me.lineSep4.Width = 0!
        Me.lineSep4.X1 = 6.5!
        Me.lineSep4.X2 = 6.5!
        Me.lineSep4.Y1 = 0!
        Me.lineSep4.Y2 = 0.15!
        '
        'lineSep5
        '
        Me.lineSep5.Height = 0.15!
        Me.lineSep5.Left = 7.75!
        Me.lineSep5.LineWeight = 1.0!
        Me.lineSep5.Name = "lineSep5"
        Me.lineSep5.Top = 0!
        Me.lineSep5.Visible = False
        Me.lineSep5.Width = 0!
        Me.lineSep5.X1 = 7.75!
        Me.lineSep5.X2 = 7.75!
        Me.lineSep5.Y1 = 0!
        Me.lineSep5.Y2 = 0.15!
        '
        'lineSep6
        '
        Me.lineSep6.Height = 0.15!
        Me.lineSep6.Left = 9.0!
        Me.lineSep6.LineWeight = 1.0!
        Me.lineSep6.Name = "lineSep6"
        Me.lineSep6.Top = 0!
        Me.lineSep6.Width = 0!
        Me.lineSep6.X1 = 9.0!
        Me.lineSep6.X2 = 9.0!
        Me.lineSep6.Y1 = 0!
        Me.lineSep6.Y2 = 0.15!
        '
        'lineSep7
        '
        Me.lineSep7.Height = 0.15!
        Me.lineSep7.Left = 9.3!
        Me.lineSep7.LineWeight = 1.0!
        Me.lineSep7.Name = "lineSep7"
        Me.lineSep7.Top = 0!
        Me.lineSep7.Width = 0!
        Me.lineSep7.X1 = 9.3!
        Me.lineSep7.X2 = 9.3!
        Me.lineSep7.Y1 = 0!
        Me.lineSep7.Y2 = 0.15!
        '
        'lineSep0
        '
        Me.lineSep0.Height = 0.15!
        Me.lineSep0.Left = 1.495!
        Me.lineSep0.LineWeight = 1.0!
        Me.lineSep0.Name = "lineSep0"
        Me.lineSep0.Top = 0!
        Me.lineSep0.Width = 0.004999995!
        Me.lineSep0.X1 = 1.495!
        Me.lineSep0.X2 = 1.5!
        Me.lineSep0.Y1 = 0!
        Me.lineSep0.Y2 = 0.15!
        '
        'lblIssueDate
        '
        Me.lblIssueDate.Height = 0.2!
        Me.lblIssueDate.HyperLink = Nothing
        Me.lblIssueDate.Left = 0.05500012!
        Me.lblIssueDate.Name = "lblIssueDate"
        Me.lblIssueDate.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblIssueDate.Text = "Issue Date:"
        Me.lblIssueDate.Top = 0.01000001!
        Me.lblIssueDate.Width = 1.4!
        '
        'txtIssueDate1
        '
        Me.txtIssueDate1.CanGrow = False
        Me.txtIssueDate1.DataField = "IssueDate1"
        Me.txtIssueDate1.Height = 0.2!
        Me.txtIssueDate1.Left = 1.55!
        Me.txtIssueDate1.Name = "txtIssueDate1"
        Me.txtIssueDate1.OutputFormat = resources.GetString("txtIssueDate1.OutputFormat")
        Me.txtIssueDate1.Style = "white-space: nowrap"
        Me.txtIssueDate1.Text = Nothing
        Me.txtIssueDate1.Top = 0.01!
        Me.txtIssueDate1.Visible = False
        Me.txtIssueDate1.Width = 1.15!
        '
        'txtIssueDate2
        '
        Me.txtIssueDate2.CanGrow = False
        Me.txtIssueDate2.DataField = "IssueDate2"
        Me.txtIssueDate2.Height = 0.2!
        Me.txtIssueDate2.Left = 2.8!
        Me.txtIssueDate2.Name = "txtIssueDate2"
        Me.txtIssueDate2.OutputFormat = resources.GetString("txtIssueDate2.OutputFormat")
        Me.txtIssueDate2.Style = "white-space: nowrap"
        Me.txtIssueDate2.Text = Nothing
        Me.txtIssueDate2.Top = 0.01!
        Me.txtIssueDate2.Width = 1.15!
        '
        'txtIssueDate3
        '
        Me.txtIssueDate3.CanGrow = False
        Me.txtIssueDate3.DataField = "IssueDate3"
        Me.txtIssueDate3.Height = 0.2!
        Me.txtIssueDate3.Left = 4.051!
        Me.txtIssueDate3.Name = "txtIssueDate3"
        Me.txtIssueDate3.OutputFormat = resources.GetString("txtIssueDate3.OutputFormat")
        Me.txtIssueDate3.Style = "white-space: nowrap"
        Me.txtIssueDate3.Text = Nothing
        Me.txtIssueDate3.Top = 0.01!
        Me.txtIssueDate3.Width = 1.15!
        '
        'txtIssueDate4
        '
        Me.txtIssueDate4.CanGrow = False
        Me.txtIssueDate4.DataField = "IssueDate4"
        Me.txtIssueDate4.Height = 0.2!
        Me.txtIssueDate4.Left = 5.3!
        Me.txtIssueDate4.Name = "txtIssueDate4"
        Me.txtIssueDate4.OutputFormat = resources.GetString("txtIssueDate4.OutputFormat")
        Me.txtIssueDate4.Style = "white-space: nowrap"
        Me.txtIssueDate4.Text = Nothing
        Me.txtIssueDate4.Top = 0.01!
        Me.txtIssueDate4.Width = 1.15!
        '
        'txtIssueDate5
        '
        Me.txtIssueDate5.CanGrow = False
        Me.txtIssueDate5.DataField = "IssueDate5"
        Me.txtIssueDate5.Height = 0.2!
        Me.txtIssueDate5.Left = 6.55!
        Me.txtIssueDate5.Name = "txtIssueDate5"
        Me.txtIssueDate5.OutputFormat = resources.GetString("txtIssueDate5.OutputFormat")
        Me.txtIssueDate5.Style = "white-space: nowrap"
        Me.txtIssueDate5.Text = Nothing
        Me.txtIssueDate5.Top = 0.01!
        Me.txtIssueDate5.Width = 1.15!
        '
        'txtIssueDate6
        '
        Me.txtIssueDate6.CanGrow = False
        Me.txtIssueDate6.DataField = "IssueDate6"
        Me.txtIssueDate6.Height = 0.2!
        Me.txtIssueDate6.Left = 7.8!
        Me.txtIssueDate6.Name = "txtIssueDate6"
        Me.txtIssueDate6.OutputFormat = resources.GetString("txtIssueDate6.OutputFormat")
        Me.txtIssueDate6.Style = "white-space: nowrap"
        Me.txtIssueDate6.Text = Nothing
        Me.txtIssueDate6.Top = 0.01!
        Me.txtIssueDate6.Width = 1.15!
        '
        'Line6
        '
        Me.Line6.Height = 0!
        Me.Line6.Left = 0!
        Me.Line6.LineWeight = 1.0!
        Me.Line6.Name = "Line6"
        Me.Line6.Top = 0!
        Me.Line6.Width = 10.5!
        Me.Line6.X1 = 0!
        Me.Line6.X2 = 10.5!
        Me.Line6.Y1 = 0!
        Me.Line6.Y2 = 0!
        '
        'lineBorder1
        '
        Me.lineBorder1.Height = 0.15!
        Me.lineBorder1.Left = 0!
        Me.lineBorder1.LineWeight = 1.0!
        Me.lineBorder1.Name = "lineBorder1"
        Me.lineBorder1.Top = 0!
        Me.lineBorder1.Width = 0!
        Me.lineBorder1.X1 = 0!
        Me.lineBorder1.X2 = 0!
        Me.lineBorder1.Y1 = 0!
        Me.lineBorder1.Y2 = 0.15!
        '
        'lineBorder2
        '
        Me.lineBorder2.Height = 0.15!
        Me.lineBorder2.Left = 10.5!
        Me.lineBorder2.LineWeight = 1.0!
        Me.lineBorder2.Name = "lineBorder2"
        Me.lineBorder2.Top = 0!
        Me.lineBorder2.Width = 0!
        Me.lineBorder2.X1 = 10.5!
        Me.lineBorder2.X2 = 10.5!
        Me.lineBorder2.Y1 = 0!
        Me.lineBorder2.Y2 = 0.15!
        '
        'lblClientInvoices
        '
        Me.lblClientInvoices.CanShrink = True
        Me.lblClientInvoices.Height = 0.01!
        Me.lblClientInvoices.Left = 0.055!
        Me.lblClientInvoices.Name = "lblClientInvoices"
        Me.lblClientInvoices.OutputFormat = resources.GetString("lblClientInvoices.OutputFormat")
        Me.lblClientInvoices.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblClientInvoices.Text = Nothing
        Me.lblClientInvoices.Top = 1.67!
        Me.lblClientInvoices.Width = 1.4!
        '
        'lblVendorInvoices
        '
        Me.lblVendorInvoices.CanShrink = True
        Me.lblVendorInvoices.Height = 0.01!
        Me.lblVendorInvoices.Left = 0.055!
        Me.lblVendorInvoices.Name = "lblVendorInvoices"
        Me.lblVendorInvoices.OutputFormat = resources.GetString("lblVendorInvoices.OutputFormat")
        Me.lblVendorInvoices.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblVendorInvoices.Text = Nothing
        Me.lblVendorInvoices.Top = 1.7!
        Me.lblVendorInvoices.Width = 1.4!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New ARControl() {Me.ReportInfo1})
        Me.PageFooter.Height = 0.25!
        Me.PageFooter.Name = "PageFooter"
        '
        'ReportInfo1
        '
        Me.ReportInfo1.FormatString = "Page {PageNumber} of {PageCount} on {RunDateTime}"
        Me.ReportInfo1.Height = 0.2!
        Me.ReportInfo1.Left = 0!
        Me.ReportInfo1.Name = "ReportInfo1"
        Me.ReportInfo1.Style = "text-align: center"
        Me.ReportInfo1.Top = 0!
        Me.ReportInfo1.Width = 10.5!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New ARControl() {Me.Image1, Me.lblTitle, Me.lblClient, Me.lblProduct, Me.lblCampaign, Me.lblProject, Me.lblWorksheet, Me.txtClient, Me.txtProduct, Me.txtCampaign, Me.txtProject, Me.txtWorksheet, Me.lblRev, Me.txtRevNum, Me.lblProjectDates, Me.lblReportDates, Me.txtProjectDates, Me.txtReportDates, Me.lblWorksheetDates, Me.txtWorksheetDates, Me.lblRptType, Me.txtRptType, Me.Line5})
        Me.ReportHeader.Height = 2.3!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'Image1
        '
        Me.Image1.Height = 1.0!
        Me.Image1.HyperLink = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0!
        Me.Image1.Name = "Image1"
        Me.Image1.Top = 0!
        Me.Image1.Width = 4.5!
        '
        'lblTitle
        '
        Me.lblTitle.Height = 0.356!
        Me.lblTitle.HyperLink = Nothing
        Me.lblTitle.Left = 4.5!
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Style = "font-size: 18pt; font-weight: bold; text-align: left"
        Me.lblTitle.Text = "Print Buy Block"
        Me.lblTitle.Top = 0.169!
        Me.lblTitle.Width = 6.0!
        '
        'lblClient
        '
        Me.lblClient.Height = 0.2!
        Me.lblClient.HyperLink = Nothing
        Me.lblClient.Left = 4.5!
        Me.lblClient.Name = "lblClient"
        Me.lblClient.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non" &
    "e"
        Me.lblClient.Text = "Client:"
        Me.lblClient.Top = 0.5249999!
        Me.lblClient.Width = 1.235!
        '
        'lblProduct
        '
        Me.lblProduct.Height = 0.2!
        Me.lblProduct.HyperLink = Nothing
        Me.lblProduct.Left = 4.5!
        Me.lblProduct.Name = "lblProduct"
        Me.lblProduct.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non" &
    "e"
        Me.lblProduct.Text = "Product:"
        Me.lblProduct.Top = 0.715!
        Me.lblProduct.Width = 1.235!
        '
        'lblCampaign
        '
        Me.lblCampaign.Height = 0.2!
        Me.lblCampaign.HyperLink = Nothing
        Me.lblCampaign.Left = 4.5!
        Me.lblCampaign.Name = "lblCampaign"
        Me.lblCampaign.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non" &
    "e"
        Me.lblCampaign.Text = "Campaign:"
        Me.lblCampaign.Top = 0.915!
        Me.lblCampaign.Width = 1.235!
        '
        'lblProject
        '
        Me.lblProject.Height = 0.2!
        Me.lblProject.HyperLink = Nothing
        Me.lblProject.Left = 4.5!
        Me.lblProject.Name = "lblProject"
        Me.lblProject.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non" &
    "e"
        Me.lblProject.Text = "Project:"
        Me.lblProject.Top = 1.115!
        Me.lblProject.Width = 1.235!
        '
        'lblWorksheet
        '
        Me.lblWorksheet.Height = 0.2!
        Me.lblWorksheet.HyperLink = Nothing
        Me.lblWorksheet.Left = 4.5!
        Me.lblWorksheet.Name = "lblWorksheet"
        Me.lblWorksheet.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non" &
    "e"
        Me.lblWorksheet.Text = "Worksheet:"
        Me.lblWorksheet.Top = 1.315!
        Me.lblWorksheet.Width = 1.235!
        '
        'txtClient
        '
        Me.txtClient.DataField = "ClientName"
        Me.txtClient.Height = 0.2000002!
        Me.txtClient.Left = 5.735!
        Me.txtClient.Name = "txtClient"
        Me.txtClient.Text = Nothing
        Me.txtClient.Top = 0.5249999!
        Me.txtClient.Width = 2.588!
        '
        'txtProduct
        '
        Me.txtProduct.DataField = "ProductName"
        Me.txtProduct.Height = 0.2!
        Me.txtProduct.Left = 5.738!
        Me.txtProduct.Name = "txtProduct"
        Me.txtProduct.Text = Nothing
        Me.txtProduct.Top = 0.715!
        Me.txtProduct.Width = 2.588!
        '
        'txtCampaign
        '
        Me.txtCampaign.DataField = "Campaign"
        Me.txtCampaign.Height = 0.2!
        Me.txtCampaign.Left = 5.738!
        Me.txtCampaign.Name = "txtCampaign"
        Me.txtCampaign.Text = Nothing
        Me.txtCampaign.Top = 0.915!
        Me.txtCampaign.Width = 2.585!
        '
        'txtProject
        '
        Me.txtProject.DataField = "Project"
        Me.txtProject.Height = 0.1999999!
        Me.txtProject.Left = 5.735!
        Me.txtProject.Name = "txtProject"
        Me.txtProject.Text = Nothing
        Me.txtProject.Top = 1.115!
        Me.txtProject.Width = 2.588!
        '
        'txtWorksheet
        '
        Me.txtWorksheet.DataField = "Worksheet"
        Me.txtWorksheet.Height = 0.2000002!
        Me.txtWorksheet.Left = 5.738!
        Me.txtWorksheet.Name = "txtWorksheet"
        Me.txtWorksheet.Text = Nothing
        Me.txtWorksheet.Top = 1.315!
        Me.txtWorksheet.Width = 2.588!
        '
        'lblRev
        '
        Me.lblRev.Height = 0.2!
        Me.lblRev.HyperLink = Nothing
        Me.lblRev.Left = 8.323!
        Me.lblRev.Name = "lblRev"
        Me.lblRev.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non" &
    "e"
        Me.lblRev.Text = "Rev #:"
        Me.lblRev.Top = 0.715!
        Me.lblRev.Width = 0.7149993!
        '
        'txtRevNum
        '
        Me.txtRevNum.DataField = "Revision"
        Me.txtRevNum.Height = 0.2!
        Me.txtRevNum.Left = 9.038!
        Me.txtRevNum.Name = "txtRevNum"
        Me.txtRevNum.Text = Nothing
        Me.txtRevNum.Top = 0.715!
        Me.txtRevNum.Width = 1.462!
        '
        'lblProjectDates
        '
        Me.lblProjectDates.Height = 0.2!
        Me.lblProjectDates.HyperLink = Nothing
        Me.lblProjectDates.Left = 4.485!
        Me.lblProjectDates.Name = "lblProjectDates"
        Me.lblProjectDates.Style = "font-weight: bold; text-align: right"
        Me.lblProjectDates.Text = "Project Dates:"
        Me.lblProjectDates.Top = 1.613!
        Me.lblProjectDates.Width = 1.25!
        '
        'lblReportDates
        '
        Me.lblReportDates.Height = 0.2!
        Me.lblReportDates.HyperLink = Nothing
        Me.lblReportDates.Left = 4.485!
        Me.lblReportDates.Name = "lblReportDates"
        Me.lblReportDates.Style = "font-weight: bold; text-align: right"
        Me.lblReportDates.Text = "Report Dates:"
        Me.lblReportDates.Top = 2.013!
        Me.lblReportDates.Width = 1.25!
        '
        'txtProjectDates
        '
        Me.txtProjectDates.Height = 0.2!
        Me.txtProjectDates.Left = 5.735!
        Me.txtProjectDates.Name = "txtProjectDates"
        Me.txtProjectDates.Text = Nothing
        Me.txtProjectDates.Top = 1.613!
        Me.txtProjectDates.Width = 3.075!
        '
        'txtReportDates
        '
        Me.txtReportDates.Height = 0.2!
        Me.txtReportDates.Left = 5.735!
        Me.txtReportDates.Name = "txtReportDates"
        Me.txtReportDates.Text = Nothing
        Me.txtReportDates.Top = 2.013!
        Me.txtReportDates.Width = 3.075!
        '
        'lblWorksheetDates
        '
        Me.lblWorksheetDates.Height = 0.2!
        Me.lblWorksheetDates.HyperLink = Nothing
        Me.lblWorksheetDates.Left = 4.485!
        Me.lblWorksheetDates.Name = "lblWorksheetDates"
        Me.lblWorksheetDates.Style = "font-weight: bold; text-align: right"
        Me.lblWorksheetDates.Text = "Worksheet Dates:"
        Me.lblWorksheetDates.Top = 1.813!
        Me.lblWorksheetDates.Width = 1.25!
        '
        'txtWorksheetDates
        '
        Me.txtWorksheetDates.Height = 0.2!
        Me.txtWorksheetDates.Left = 5.735!
        Me.txtWorksheetDates.Name = "txtWorksheetDates"
        Me.txtWorksheetDates.Text = Nothing
        Me.txtWorksheetDates.Top = 1.813!
        Me.txtWorksheetDates.Width = 3.075!
        '
        'lblRptType
        '
        Me.lblRptType.Height = 0.2!
        Me.lblRptType.HyperLink = Nothing
        Me.lblRptType.Left = 8.323!
        Me.lblRptType.Name = "lblRptType"
        Me.lblRptType.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non" &
    "e"
    End Sub

#End Region

End Class
End Namespace
