Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports System.ComponentModel

Namespace Reports.StandardReports
''' <summary>
''' Summary description for rptBillingWorksheetDetail.
''' </summary>
Partial Class rptBillingWorksheetDetail

#Region "ActiveReports Designer generated code"
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private lblDate As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblDescription As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblQty As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblNet As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblGross As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblTranType As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblItem As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblTask As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblEdited As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblComments As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQty As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNet As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTranType As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtItem As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEdited As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalNet As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillingWorksheetDetail))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQty = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTranType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtItem = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEdited = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.lblDate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblDescription = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblQty = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblNet = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblGross = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTranType = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblItem = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEdited = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblComments = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtTotalNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTranType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEdited, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTranType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEdited, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDate, Me.txtDescription, Me.txtQty, Me.txtNet, Me.txtGross, Me.txtTranType, Me.txtItem, Me.txtTask, Me.txtEdited, Me.txtComments, Me.TextBox2})
        Me.Detail.Height = 0.4791667!
        Me.Detail.Name = "Detail"
        '
        'txtDate
        '
        Me.txtDate.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.Border.RightColor = System.Drawing.Color.Black
        Me.txtDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.Border.TopColor = System.Drawing.Color.Black
        Me.txtDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.DataField = "TransactionDate"
        Me.txtDate.Height = 0.2!
        Me.txtDate.Left = 0.0!
        Me.txtDate.Name = "txtDate"
        Me.txtDate.OutputFormat = resources.GetString("txtDate.OutputFormat")
        Me.txtDate.Style = "font-size: 7pt; "
        Me.txtDate.Text = Nothing
        Me.txtDate.Top = 0.0!
        Me.txtDate.Width = 0.75!
        '
        'txtDescription
        '
        Me.txtDescription.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDescription.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDescription.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.RightColor = System.Drawing.Color.Black
        Me.txtDescription.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.Border.TopColor = System.Drawing.Color.Black
        Me.txtDescription.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDescription.DataField = "Description"
        Me.txtDescription.Height = 0.2!
        Me.txtDescription.Left = 0.75!
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.OutputFormat = resources.GetString("txtDescription.OutputFormat")
        Me.txtDescription.Style = "font-size: 7pt; "
        Me.txtDescription.Text = Nothing
        Me.txtDescription.Top = 0.0!
        Me.txtDescription.Width = 2.09375!
        '
        'txtQty
        '
        Me.txtQty.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQty.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQty.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQty.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQty.Border.RightColor = System.Drawing.Color.Black
        Me.txtQty.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQty.Border.TopColor = System.Drawing.Color.Black
        Me.txtQty.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQty.DataField = "Quantity"
        Me.txtQty.Height = 0.2!
        Me.txtQty.Left = 2.84375!
        Me.txtQty.Name = "txtQty"
        Me.txtQty.OutputFormat = resources.GetString("txtQty.OutputFormat")
        Me.txtQty.Style = "text-align: right; font-size: 7pt; "
        Me.txtQty.Text = Nothing
        Me.txtQty.Top = 0.0!
        Me.txtQty.Width = 0.6458334!
        '
        'txtNet
        '
        Me.txtNet.Border.BottomColor = System.Drawing.Color.Black
        Me.txtNet.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNet.Border.LeftColor = System.Drawing.Color.Black
        Me.txtNet.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNet.Border.RightColor = System.Drawing.Color.Black
        Me.txtNet.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNet.Border.TopColor = System.Drawing.Color.Black
        Me.txtNet.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtNet.DataField = "TotalCost"
        Me.txtNet.Height = 0.2!
        Me.txtNet.Left = 3.489583!
        Me.txtNet.Name = "txtNet"
        Me.txtNet.OutputFormat = resources.GetString("txtNet.OutputFormat")
        Me.txtNet.Style = "text-align: right; font-size: 7pt; "
        Me.txtNet.Text = Nothing
        Me.txtNet.Top = 0.0!
        Me.txtNet.Width = 0.6979167!
        '
        'txtGross
        '
        Me.txtGross.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGross.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGross.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGross.Border.RightColor = System.Drawing.Color.Black
        Me.txtGross.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGross.Border.TopColor = System.Drawing.Color.Black
        Me.txtGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGross.DataField = "BillableCost"
        Me.txtGross.Height = 0.2!
        Me.txtGross.Left = 4.1875!
        Me.txtGross.Name = "txtGross"
        Me.txtGross.OutputFormat = resources.GetString("txtGross.OutputFormat")
        Me.txtGross.Style = "text-align: right; font-size: 7pt; "
        Me.txtGross.Text = Nothing
        Me.txtGross.Top = 0.0!
        Me.txtGross.Width = 0.7708333!
        '
        'txtTranType
        '
        Me.txtTranType.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTranType.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTranType.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTranType.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTranType.Border.RightColor = System.Drawing.Color.Black
        Me.txtTranType.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTranType.Border.TopColor = System.Drawing.Color.Black
        Me.txtTranType.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTranType.DataField = "TypeName"
        Me.txtTranType.Height = 0.2!
        Me.txtTranType.Left = 4.958334!
        Me.txtTranType.Name = "txtTranType"
        Me.txtTranType.OutputFormat = resources.GetString("txtTranType.OutputFormat")
        Me.txtTranType.Style = "text-align: center; font-size: 7pt; "
        Me.txtTranType.Text = Nothing
        Me.txtTranType.Top = 0.0!
        Me.txtTranType.Width = 0.7083333!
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
        Me.txtItem.Left = 5.666667!
        Me.txtItem.Name = "txtItem"
        Me.txtItem.OutputFormat = resources.GetString("txtItem.OutputFormat")
        Me.txtItem.Style = "text-align: left; font-size: 7pt; "
        Me.txtItem.Text = Nothing
        Me.txtItem.Top = 0.0!
        Me.txtItem.Width = 0.9479167!
        '
        'txtTask
        '
        Me.txtTask.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTask.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTask.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTask.Border.RightColor = System.Drawing.Color.Black
        Me.txtTask.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTask.Border.TopColor = System.Drawing.Color.Black
        Me.txtTask.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTask.DataField = "TaskFullName"
        Me.txtTask.Height = 0.2!
        Me.txtTask.Left = 6.614584!
        Me.txtTask.Name = "txtTask"
        Me.txtTask.OutputFormat = resources.GetString("txtTask.OutputFormat")
        Me.txtTask.Style = "font-size: 7pt; "
        Me.txtTask.Text = Nothing
        Me.txtTask.Top = 0.0!
        Me.txtTask.Width = 1.416667!
        '
        'txtEdited
        '
        Me.txtEdited.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEdited.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEdited.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEdited.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEdited.Border.RightColor = System.Drawing.Color.Black
        Me.txtEdited.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEdited.Border.TopColor = System.Drawing.Color.Black
        Me.txtEdited.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEdited.DataField = "FirstName"
        Me.txtEdited.Height = 0.2!
        Me.txtEdited.Left = 8.03125!
        Me.txtEdited.Name = "txtEdited"
        Me.txtEdited.OutputFormat = resources.GetString("txtEdited.OutputFormat")
        Me.txtEdited.Style = "text-align: center; font-size: 7pt; "
        Me.txtEdited.Text = Nothing
        Me.txtEdited.Top = 0.0!
        Me.txtEdited.Width = 0.375!
        '
        'txtComments
        '
        Me.txtComments.Border.BottomColor = System.Drawing.Color.Black
        Me.txtComments.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.LeftColor = System.Drawing.Color.Black
        Me.txtComments.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.RightColor = System.Drawing.Color.Black
        Me.txtComments.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.Border.TopColor = System.Drawing.Color.Black
        Me.txtComments.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtComments.DataField = "EditComments"
        Me.txtComments.Height = 0.2!
        Me.txtComments.Left = 8.40625!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.OutputFormat = resources.GetString("txtComments.OutputFormat")
        Me.txtComments.Style = "font-size: 7pt; "
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.0!
        Me.txtComments.Width = 1.4375!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblDate, Me.lblDescription, Me.lblQty, Me.lblNet, Me.lblGross, Me.lblTranType, Me.lblItem, Me.lblTask, Me.lblEdited, Me.lblComments})
        Me.ReportHeader.Height = 0.1666667!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'lblDate
        '
        Me.lblDate.Border.BottomColor = System.Drawing.Color.Black
        Me.lblDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDate.Border.LeftColor = System.Drawing.Color.Black
        Me.lblDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDate.Border.RightColor = System.Drawing.Color.Black
        Me.lblDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDate.Border.TopColor = System.Drawing.Color.Black
        Me.lblDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDate.Height = 0.165!
        Me.lblDate.HyperLink = Nothing
        Me.lblDate.Left = 0.0!
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Style = "font-weight: bold; font-size: 7pt; "
        Me.lblDate.Text = "Date"
        Me.lblDate.Top = 0.0!
        Me.lblDate.Width = 0.75!
        '
        'lblDescription
        '
        Me.lblDescription.Border.BottomColor = System.Drawing.Color.Black
        Me.lblDescription.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDescription.Border.LeftColor = System.Drawing.Color.Black
        Me.lblDescription.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDescription.Border.RightColor = System.Drawing.Color.Black
        Me.lblDescription.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDescription.Border.TopColor = System.Drawing.Color.Black
        Me.lblDescription.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDescription.Height = 0.165!
        Me.lblDescription.HyperLink = Nothing
        Me.lblDescription.Left = 0.75!
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Style = "text-align: center; font-weight: bold; font-size: 7pt; "
        Me.lblDescription.Text = "Description"
        Me.lblDescription.Top = 0.0!
        Me.lblDescription.Width = 2.09375!
        '
        'lblQty
        '
        Me.lblQty.Border.BottomColor = System.Drawing.Color.Black
        Me.lblQty.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQty.Border.LeftColor = System.Drawing.Color.Black
        Me.lblQty.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQty.Border.RightColor = System.Drawing.Color.Black
        Me.lblQty.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQty.Border.TopColor = System.Drawing.Color.Black
        Me.lblQty.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQty.Height = 0.165!
        Me.lblQty.HyperLink = Nothing
        Me.lblQty.Left = 2.84375!
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Style = "text-align: center; font-weight: bold; font-size: 7pt; "
        Me.lblQty.Text = "Qty"
        Me.lblQty.Top = 0.0!
        Me.lblQty.Width = 0.6458334!
        '
        'lblNet
        '
        Me.lblNet.Border.BottomColor = System.Drawing.Color.Black
        Me.lblNet.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNet.Border.LeftColor = System.Drawing.Color.Black
        Me.lblNet.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNet.Border.RightColor = System.Drawing.Color.Black
        Me.lblNet.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNet.Border.TopColor = System.Drawing.Color.Black
        Me.lblNet.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNet.Height = 0.165!
        Me.lblNet.HyperLink = Nothing
        Me.lblNet.Left = 3.489583!
        Me.lblNet.Name = "lblNet"
        Me.lblNet.Style = "text-align: center; font-weight: bold; font-size: 7pt; "
        Me.lblNet.Text = "Net"
        Me.lblNet.Top = 0.0!
        Me.lblNet.Width = 0.6979167!
        '
        'lblGross
        '
        Me.lblGross.Border.BottomColor = System.Drawing.Color.Black
        Me.lblGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGross.Border.LeftColor = System.Drawing.Color.Black
        Me.lblGross.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGross.Border.RightColor = System.Drawing.Color.Black
        Me.lblGross.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGross.Border.TopColor = System.Drawing.Color.Black
        Me.lblGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGross.Height = 0.165!
        Me.lblGross.HyperLink = Nothing
        Me.lblGross.Left = 4.1875!
        Me.lblGross.Name = "lblGross"
        Me.lblGross.Style = "text-align: center; font-weight: bold; font-size: 7pt; "
        Me.lblGross.Text = "Gross"
        Me.lblGross.Top = 0.0!
        Me.lblGross.Width = 0.7708333!
        '
        'lblTranType
        '
        Me.lblTranType.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTranType.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTranType.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTranType.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTranType.Border.RightColor = System.Drawing.Color.Black
        Me.lblTranType.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTranType.Border.TopColor = System.Drawing.Color.Black
        Me.lblTranType.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTranType.Height = 0.165!
        Me.lblTranType.HyperLink = Nothing
        Me.lblTranType.Left = 4.958334!
        Me.lblTranType.Name = "lblTranType"
        Me.lblTranType.Style = "text-align: center; font-weight: bold; font-size: 7pt; "
        Me.lblTranType.Text = "Tran Type"
        Me.lblTranType.Top = 0.0!
        Me.lblTranType.Width = 0.7083333!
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
        Me.lblItem.Left = 5.666667!
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Style = "text-align: center; font-weight: bold; font-size: 7pt; "
        Me.lblItem.Text = "Item"
        Me.lblItem.Top = 0.0!
        Me.lblItem.Width = 0.9479167!
        '
        'lblTask
        '
        Me.lblTask.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTask.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.RightColor = System.Drawing.Color.Black
        Me.lblTask.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Border.TopColor = System.Drawing.Color.Black
        Me.lblTask.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Height = 0.165!
        Me.lblTask.HyperLink = Nothing
        Me.lblTask.Left = 6.614584!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "text-align: center; font-weight: bold; font-size: 7pt; "
        Me.lblTask.Text = "Task"
        Me.lblTask.Top = 0.0!
        Me.lblTask.Width = 1.416667!
        '
        'lblEdited
        '
        Me.lblEdited.Border.BottomColor = System.Drawing.Color.Black
        Me.lblEdited.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEdited.Border.LeftColor = System.Drawing.Color.Black
        Me.lblEdited.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEdited.Border.RightColor = System.Drawing.Color.Black
        Me.lblEdited.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEdited.Border.TopColor = System.Drawing.Color.Black
        Me.lblEdited.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEdited.Height = 0.165!
        Me.lblEdited.HyperLink = Nothing
        Me.lblEdited.Left = 8.03125!
        Me.lblEdited.Name = "lblEdited"
        Me.lblEdited.Style = "text-align: center; font-weight: bold; font-size: 7pt; "
        Me.lblEdited.Text = "Edited"
        Me.lblEdited.Top = 0.0!
        Me.lblEdited.Width = 0.375!
        '
        'lblComments
        '
        Me.lblComments.Border.BottomColor = System.Drawing.Color.Black
        Me.lblComments.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblComments.Border.LeftColor = System.Drawing.Color.Black
        Me.lblComments.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblComments.Border.RightColor = System.Drawing.Color.Black
        Me.lblComments.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblComments.Border.TopColor = System.Drawing.Color.Black
        Me.lblComments.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblComments.Height = 0.165!
        Me.lblComments.HyperLink = Nothing
        Me.lblComments.Left = 8.40625!
        Me.lblComments.Name = "lblComments"
        Me.lblComments.Style = "text-align: center; font-weight: bold; font-size: 7pt; "
        Me.lblComments.Text = "Comments"
        Me.lblComments.Top = 0.0!
        Me.lblComments.Width = 1.4375!
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.03125!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1})
        Me.GroupHeader1.DataField = "BillingAction"
        Me.GroupHeader1.Height = 0.1979167!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.DataField = "BillingActionDesc"
        Me.TextBox1.Height = 0.2!
        Me.TextBox1.Left = 0.0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-weight: bold; font-size: 7pt; "
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 1.9375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTotalNet, Me.txtTotalGross})
        Me.GroupFooter1.Height = 0.2076389!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtTotalNet
        '
        Me.txtTotalNet.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalNet.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalNet.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalNet.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalNet.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalNet.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalNet.Border.TopColor = System.Drawing.Color.Black
        Me.txtTotalNet.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalNet.DataField = "TotalCost"
        Me.txtTotalNet.Height = 0.2!
        Me.txtTotalNet.Left = 3.489583!
        Me.txtTotalNet.Name = "txtTotalNet"
        Me.txtTotalNet.OutputFormat = resources.GetString("txtTotalNet.OutputFormat")
        Me.txtTotalNet.Style = "text-align: right; font-size: 7pt; "
        Me.txtTotalNet.SummaryGroup = "GroupHeader1"
        Me.txtTotalNet.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotalNet.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalNet.Text = Nothing
        Me.txtTotalNet.Top = 0.0!
        Me.txtTotalNet.Width = 0.6979167!
        '
        'txtTotalGross
        '
        Me.txtTotalGross.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalGross.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalGross.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGross.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalGross.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGross.Border.TopColor = System.Drawing.Color.Black
        Me.txtTotalGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGross.DataField = "BillableCost"
        Me.txtTotalGross.Height = 0.2!
        Me.txtTotalGross.Left = 4.1875!
        Me.txtTotalGross.Name = "txtTotalGross"
        Me.txtTotalGross.OutputFormat = resources.GetString("txtTotalGross.OutputFormat")
        Me.txtTotalGross.Style = "text-align: right; font-size: 7pt; "
        Me.txtTotalGross.SummaryGroup = "GroupHeader1"
        Me.txtTotalGross.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotalGross.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalGross.Text = Nothing
        Me.txtTotalGross.Top = 0.0!
        Me.txtTotalGross.Width = 0.7708333!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox2.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox2.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox2.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox2.CanShrink = True
        Me.TextBox2.DataField = "Comments"
        Me.TextBox2.Height = 0.1875!
        Me.TextBox2.Left = 0.5625!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-size: 7pt; "
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.25!
        Me.TextBox2.Width = 9.3125!
        '
        'rptBillingWorksheetDetail
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.96875!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTranType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEdited, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTranType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEdited, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
#End Region
End Class
End Namespace
