Option Strict Off
Option Explicit On

Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptCBChargebacks
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Debit As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Credit As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private DebitTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private CreditTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'txtPageCount':{'FR':'M','stringKey':33940,'text':'m','ES':'M','DE':'M'},'Credit':{},'Field30':{'FR':'Crédit','stringKey':33941,'text':'Credit','ES':'Crédito','DE':'Kredit'},'DebitTotal':{},'CreditTotal':{},'TextBox10':{'FR':'Projet - Tâche','stringKey':33945,'text':'Project - Task','ES':'Proyecto - Tarea','DE':'Projekt - Aufgabe'},'Field29':{'FR':'Débit','stringKey':33942,'text':'Debit','ES':'Débito','DE':'Debit'},'txtDatePrinted':{},'txtPageNumber':{'FR':'#','stringKey':33943,'text':'#','ES':'#','DE':'#'},'Debit':{},'TextBox3':{'FR':'X','stringKey':33944,'text':'X','ES':'X','DE':'X'},'txtConditions':{}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptCBChargebacks))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Debit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Credit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.DebitTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CreditTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Debit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Credit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DebitTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CreditTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = true
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox3, Me.Debit, Me.Credit})
        Me.Detail.Height = 0.15625!
        Me.Detail.Name = "Detail"
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.DataField = "AccountNumber"
        Me.TextBox3.Height = 0.1458333!
        Me.TextBox3.Left = 0.1979167!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        Me.TextBox3.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; vertical-align: bottom; " &
    ""
        Me.TextBox3.Text = "X"
        Me.TextBox3.Top = 0!
        Me.TextBox3.Width = 5.21875!
        '
        'Debit
        '
        Me.Debit.Border.BottomColor = System.Drawing.Color.Black
        Me.Debit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Debit.Border.LeftColor = System.Drawing.Color.Black
        Me.Debit.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Debit.Border.RightColor = System.Drawing.Color.Black
        Me.Debit.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Debit.Border.TopColor = System.Drawing.Color.Black
        Me.Debit.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Debit.DataField = "Debit"
        Me.Debit.Height = 0.1458333!
        Me.Debit.Left = 5.46875!
        Me.Debit.Name = "Debit"
        Me.Debit.OutputFormat = resources.GetString("Debit.OutputFormat")
        Me.Debit.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: bottom; "
        Me.Debit.Text = Nothing
        Me.Debit.Top = 0!
        Me.Debit.Width = 0.9791667!
        '
        'Credit
        '
        Me.Credit.Border.BottomColor = System.Drawing.Color.Black
        Me.Credit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Credit.Border.LeftColor = System.Drawing.Color.Black
        Me.Credit.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Credit.Border.RightColor = System.Drawing.Color.Black
        Me.Credit.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Credit.Border.TopColor = System.Drawing.Color.Black
        Me.Credit.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Credit.DataField = "Credit"
        Me.Credit.Height = 0.1458333!
        Me.Credit.Left = 6.5!
        Me.Credit.Name = "Credit"
        Me.Credit.OutputFormat = resources.GetString("Credit.OutputFormat")
        Me.Credit.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: bottom; "
        Me.Credit.Text = Nothing
        Me.Credit.Top = 0!
        Me.Credit.Width = 0.96875!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.DebitTotal, Me.CreditTotal, Me.Label20})
        Me.ReportFooter.Height = 0.25!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'DebitTotal
        '
        Me.DebitTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.DebitTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.DebitTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.DebitTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.DebitTotal.Border.RightColor = System.Drawing.Color.Black
        Me.DebitTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.DebitTotal.Border.TopColor = System.Drawing.Color.Black
        Me.DebitTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.DebitTotal.DataField = "Debit"
        Me.DebitTotal.Height = 0.1458333!
        Me.DebitTotal.Left = 5.46875!
        Me.DebitTotal.Name = "DebitTotal"
        Me.DebitTotal.OutputFormat = resources.GetString("DebitTotal.OutputFormat")
        Me.DebitTotal.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: bottom; "
        Me.DebitTotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.DebitTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.DebitTotal.Text = Nothing
        Me.DebitTotal.Top = 0!
        Me.DebitTotal.Width = 0.9791667!
        '
        'CreditTotal
        '
        Me.CreditTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.CreditTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CreditTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.CreditTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CreditTotal.Border.RightColor = System.Drawing.Color.Black
        Me.CreditTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CreditTotal.Border.TopColor = System.Drawing.Color.Black
        Me.CreditTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.CreditTotal.DataField = "Credit"
        Me.CreditTotal.Height = 0.1458333!
        Me.CreditTotal.Left = 6.5!
        Me.CreditTotal.Name = "CreditTotal"
        Me.CreditTotal.OutputFormat = resources.GetString("CreditTotal.OutputFormat")
        Me.CreditTotal.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: bottom; "
        Me.CreditTotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.CreditTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.CreditTotal.Text = Nothing
        Me.CreditTotal.Top = 0!
        Me.CreditTotal.Width = 0.96875!
        '
        'Label20
        '
        Me.Label20.Border.BottomColor = System.Drawing.Color.Black
        Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.LeftColor = System.Drawing.Color.Black
        Me.Label20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.RightColor = System.Drawing.Color.Black
        Me.Label20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.TopColor = System.Drawing.Color.Black
        Me.Label20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Height = 0.1791667!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 3.885417!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "font-size: 8.25pt; "
        Me.Label20.Text = "Totals"
        Me.Label20.Top = 0!
        Me.Label20.Width = 1.270833!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label6, Me.txtConditions, Me.Field29, Me.Field30, Me.TextBox10})
        Me.PageHeader.Height = 0.4895833!
        Me.PageHeader.Name = "PageHeader"
        '
        'Label6
        '
        Me.Label6.Border.BottomColor = System.Drawing.Color.Black
        Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.LeftColor = System.Drawing.Color.Black
        Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.RightColor = System.Drawing.Color.Black
        Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.TopColor = System.Drawing.Color.Black
        Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Height = 0.25!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-weight: bold; font-size: 12pt; "
        Me.Label6.Text = "Chargeback Summary"
        Me.Label6.Top = 0.02083335!
        Me.Label6.Width = 2.833333!
        '
        'txtConditions
        '
        Me.txtConditions.Border.BottomColor = System.Drawing.Color.Black
        Me.txtConditions.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.LeftColor = System.Drawing.Color.Black
        Me.txtConditions.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.RightColor = System.Drawing.Color.Black
        Me.txtConditions.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.TopColor = System.Drawing.Color.Black
        Me.txtConditions.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.125!
        Me.txtConditions.Left = 3.510417!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.02083335!
        Me.txtConditions.Width = 3.979167!
        '
        'Field29
        '
        Me.Field29.Border.BottomColor = System.Drawing.Color.Black
        Me.Field29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.LeftColor = System.Drawing.Color.Black
        Me.Field29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.Border.RightColor = System.Drawing.Color.Black
        Me.Field29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.Border.TopColor = System.Drawing.Color.Black
        Me.Field29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field29.Height = 0.15625!
        Me.Field29.Left = 5.479167!
        Me.Field29.Name = "Field29"
        Me.Field29.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.Field29.Text = "Debit"
        Me.Field29.Top = 0.28125!
        Me.Field29.Width = 0.9479167!
        '
        'Field30
        '
        Me.Field30.Border.BottomColor = System.Drawing.Color.Black
        Me.Field30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Border.LeftColor = System.Drawing.Color.Black
        Me.Field30.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.Border.RightColor = System.Drawing.Color.Black
        Me.Field30.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.Border.TopColor = System.Drawing.Color.Black
        Me.Field30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field30.Height = 0.15625!
        Me.Field30.Left = 6.53125!
        Me.Field30.Name = "Field30"
        Me.Field30.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" &
    "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.Field30.Text = "Credit"
        Me.Field30.Top = 0.2708333!
        Me.Field30.Width = 0.948!
        '
        'TextBox10
        '
        Me.TextBox10.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox10.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox10.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox10.Height = 0.15625!
        Me.TextBox10.Left = 0.21875!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "ddo-char-set: 1; text-align: left; background-color: rgb(255,255,255); font-size:" &
    " 7pt; font-family: Arial; vertical-align: middle; "
        Me.TextBox10.Text = "Project - Task"
        Me.TextBox10.Top = 0.2916667!
        Me.TextBox10.Width = 5.1875!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.28125!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 2.708333!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.07291666!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.RightColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.TopColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 3.427083!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.07291666!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Border.BottomColor = System.Drawing.Color.Black
        Me.Label18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.LeftColor = System.Drawing.Color.Black
        Me.Label18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.RightColor = System.Drawing.Color.Black
        Me.Label18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.TopColor = System.Drawing.Color.Black
        Me.Label18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.302083!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.07291666!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Border.BottomColor = System.Drawing.Color.Black
        Me.Label19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.LeftColor = System.Drawing.Color.Black
        Me.Label19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.RightColor = System.Drawing.Color.Black
        Me.Label19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.TopColor = System.Drawing.Color.Black
        Me.Label19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.177083!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.07291666!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.RightColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.TopColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 4.541667!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.07291666!
        Me.txtDatePrinted.Width = 2.90625!
        '
        'rptCBChargebacks
        '
        Me.MasterReport = false
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.520833!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
                    "size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
                    "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
                    "size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Debit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Credit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DebitTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CreditTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
