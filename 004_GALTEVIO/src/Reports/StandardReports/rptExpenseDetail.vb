' Builds an expense-detail section report whose columns depend on public flags set before the run.
' ReportStart reads those flags once. It hides columns, packs the numeric ones from the right
' edge, sizes the description to fill the gap, places the subtotal caption, copies fonts from the
' parent report and can swap currency formats. During the run, FetchData computes each record's
' rate and markup into two fields, and Detail_Format copies them into their text boxes and builds
' the description text. Records are grouped on InvoiceLineKey, and a footer holds per-group
' subtotals of billed and net amounts.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Data
Imports GrapeCity.ActiveReports.Document
Imports GALTEVIO.Framework

Namespace Reports.StandardReports

    ''' <summary>
    ''' Invoice subreport that lists expense lines. Before it runs, the caller sets the miShow
    ''' flags, miGroupExpByItem and mbRemoveCurrencyFormats. ReportStart reads them once to lay out
    ''' the columns.
    ''' </summary>
    Public Class rptExpenseDetail
        Inherits GrapeCity.ActiveReports.SectionReport

        Private u As New GALTEVIO.Framework.Utilities
        ''' <summary>
        ''' Rate for the current record, written by FetchData and read by the next Detail_Format. It
        ''' keeps its value between records until FetchData overwrites it.
        ''' </summary>
        Private dUnitAmount As Double
        ''' <summary>
        ''' Markup percentage for the current record. It passes from FetchData to Detail_Format the
        ''' same way as dUnitAmount.
        ''' </summary>
        Private dMarkup As Double

        Public miDetailsHeaderBorder As Int32
        ''' <summary>
        ''' Each flag is tested against 1 to show its column. Any other nonzero value hides the
        ''' column, yet it still counts toward the not-blank sum in ReportStart.
        ''' </summary>
        Public miShowExpDate As Int32
        Public miShowExpDescription As Int32
        ''' <summary>
        ''' Not part of the not-blank sum in ReportStart. It is only tested against 0 in
        ''' Detail_Format, where 0 hides the comments box.
        ''' </summary>
        Public miShowExpComments As Int32
        ''' <summary>
        ''' Shares the description column with miShowExpDescription: the column shows when their sum
        ''' is at least 1. Detail_Format tests each against 1 to decide the text.
        ''' </summary>
        Public miShowExpItemDesc As Int32
        Public miShowExpQty As Int32
        Public miShowExpRate As Int32
        Public miShowExpNet As Int32
        Public miShowExpMarkup As Int32
        Public miShowExpGross As Int32
        Public miSortExpBy As Int32
        ''' <summary>
        ''' Compared with 1 in ReportStart, where it overrides the date, description and comment
        ''' flags, and again in GroupFooter2_Format.
        ''' </summary>
        Public miGroupExpByItem As Int32

        ''' <summary>
        ''' Set by ReportStart from the flag sum. The value is replaced on every run, so setting it
        ''' beforehand has no effect.
        ''' </summary>
        Public mbLineIsBlank As Boolean
        ''' <summary>
        ''' Running right-to-left cursor used while placing numeric columns. After ReportStart it
        ''' holds the left edge of the leftmost shown numeric column minus one 0.035 gap.
        ''' </summary>
        Public mdLeftNumber As Double
        ''' <summary>
        ''' Left edge for the description column. It is 0 or 0.735, depending on whether the date is
        ''' shown.
        ''' </summary>
        Public mdLeftDescription As Double

        'Standardization Fields
        Public mbRemoveCurrencyFormats As Boolean

        Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblGroupHeader As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblUnitAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblGrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblQuantity As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblMarkup As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtQuantity As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtMarkup As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Has no DataField. Detail_Format assigns its value from dUnitAmount on every record.
        ''' </summary>
        Private txtUnitAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Together with the net subtotal, sums its DataField per group, because SummaryGroup names
        ''' GroupHeader2, which breaks on InvoiceLineKey.
        ''' </summary>
        Private txtGrossAmountSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtNetAmountSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Static caption "Expense Subtotal:". ReportStart moves it beside whichever subtotal is
        ''' shown.
        ''' </summary>
        Private txtSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

#Region " Windows Form Designer generated code "

        ''' <summary>
        ''' Builds the sections and controls through InitializeComponent. Flags must be set after
        ''' construction and before the run, because ReportStart reads them when the run begins.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptExpenseDetail))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
            Me.txtDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtQuantity = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtMarkup = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtUnitAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
            Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
            Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.lblGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblUnitAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblQuantity = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblMarkup = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.txtGrossAmountSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtNetAmountSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            CType(Me.txtDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMarkup, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtUnitAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblGroupHeader, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblDescription, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblUnitAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblMarkup, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrossAmountSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtNetAmountSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.ColumnSpacing = 0.0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDate, Me.txtDescription, Me.txtGrossAmount, Me.txtNetAmount, Me.txtComments, Me.txtQuantity, Me.txtMarkup, Me.txtUnitAmount})
            Me.Detail.Height = 0.25!
            Me.Detail.KeepTogether = True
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
            Me.txtDate.ClassName = "Details"
            Me.txtDate.DataField = "ExpenseDate"
            Me.txtDate.Height = 0.15625!
            Me.txtDate.Left = 0.0!
            Me.txtDate.Name = "txtDate"
            Me.txtDate.OutputFormat = resources.GetString("txtDate.OutputFormat")
            Me.txtDate.Style = "text-align: center; "
            Me.txtDate.Text = Nothing
            Me.txtDate.Top = 0.0!
            Me.txtDate.Width = 0.7!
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
            Me.txtDescription.ClassName = "Details"
            Me.txtDescription.DataField = "ExpenseDescription"
            Me.txtDescription.Height = 0.15625!
            Me.txtDescription.Left = 0.71!
            Me.txtDescription.Name = "txtDescription"
            Me.txtDescription.Style = ""
            Me.txtDescription.Text = Nothing
            Me.txtDescription.Top = 0.0!
            Me.txtDescription.Width = 2.88!
            '
            'txtGrossAmount
            '
            Me.txtGrossAmount.Border.BottomColor = System.Drawing.Color.Black
            Me.txtGrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtGrossAmount.Border.LeftColor = System.Drawing.Color.Black
            Me.txtGrossAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtGrossAmount.Border.RightColor = System.Drawing.Color.Black
            Me.txtGrossAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtGrossAmount.Border.TopColor = System.Drawing.Color.Black
            Me.txtGrossAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtGrossAmount.ClassName = "Details"
            Me.txtGrossAmount.DataField = "AmountBilled"
            Me.txtGrossAmount.Height = 0.15625!
            Me.txtGrossAmount.Left = 6.125!
            Me.txtGrossAmount.Name = "txtGrossAmount"
            Me.txtGrossAmount.OutputFormat = resources.GetString("txtGrossAmount.OutputFormat")
            Me.txtGrossAmount.Style = "text-align: right; "
            Me.txtGrossAmount.Text = Nothing
            Me.txtGrossAmount.Top = 0.0!
            Me.txtGrossAmount.Width = 0.9!
            '
            'txtNetAmount
            '
            Me.txtNetAmount.Border.BottomColor = System.Drawing.Color.Black
            Me.txtNetAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtNetAmount.Border.LeftColor = System.Drawing.Color.Black
            Me.txtNetAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtNetAmount.Border.RightColor = System.Drawing.Color.Black
            Me.txtNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtNetAmount.Border.TopColor = System.Drawing.Color.Black
            Me.txtNetAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtNetAmount.ClassName = "Details"
            Me.txtNetAmount.DataField = "Net"
            Me.txtNetAmount.Height = 0.15625!
            Me.txtNetAmount.Left = 4.875!
            Me.txtNetAmount.Name = "txtNetAmount"
            Me.txtNetAmount.OutputFormat = resources.GetString("txtNetAmount.OutputFormat")
            Me.txtNetAmount.Style = "text-align: right; "
            Me.txtNetAmount.Text = Nothing
            Me.txtNetAmount.Top = 0.0!
            Me.txtNetAmount.Width = 0.8!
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
            Me.txtComments.CanShrink = True
            Me.txtComments.ClassName = "Details"
            Me.txtComments.DataField = "ExpenseComments"
            Me.txtComments.Height = 0.0625!
            Me.txtComments.Left = 0.625!
            Me.txtComments.Name = "txtComments"
            Me.txtComments.Style = ""
            Me.txtComments.Text = Nothing
            Me.txtComments.Top = 0.1875!
            Me.txtComments.Width = 6.3125!
            '
            'txtQuantity
            '
            Me.txtQuantity.Border.BottomColor = System.Drawing.Color.Black
            Me.txtQuantity.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtQuantity.Border.LeftColor = System.Drawing.Color.Black
            Me.txtQuantity.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtQuantity.Border.RightColor = System.Drawing.Color.Black
            Me.txtQuantity.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtQuantity.Border.TopColor = System.Drawing.Color.Black
            Me.txtQuantity.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtQuantity.ClassName = "Details"
            Me.txtQuantity.DataField = "Quantity"
            Me.txtQuantity.Height = 0.15625!
            Me.txtQuantity.Left = 3.5625!
            Me.txtQuantity.Name = "txtQuantity"
            Me.txtQuantity.OutputFormat = resources.GetString("txtQuantity.OutputFormat")
            Me.txtQuantity.Style = "text-align: right; "
            Me.txtQuantity.Text = Nothing
            Me.txtQuantity.Top = 0.0!
            Me.txtQuantity.Width = 0.625!
            '
            'txtMarkup
            '
            Me.txtMarkup.Border.BottomColor = System.Drawing.Color.Black
            Me.txtMarkup.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMarkup.Border.LeftColor = System.Drawing.Color.Black
            Me.txtMarkup.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMarkup.Border.RightColor = System.Drawing.Color.Black
            Me.txtMarkup.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMarkup.Border.TopColor = System.Drawing.Color.Black
            Me.txtMarkup.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtMarkup.ClassName = "Details"
            Me.txtMarkup.DataField = "Quantity"
            Me.txtMarkup.Height = 0.15625!
            Me.txtMarkup.Left = 5.75!
            Me.txtMarkup.Name = "txtMarkup"
            Me.txtMarkup.OutputFormat = resources.GetString("txtMarkup.OutputFormat")
            Me.txtMarkup.Style = "text-align: right; "
            Me.txtMarkup.Text = Nothing
            Me.txtMarkup.Top = 0.0!
            Me.txtMarkup.Width = 0.3125!
            '
            'txtUnitAmount
            '
            Me.txtUnitAmount.Border.BottomColor = System.Drawing.Color.Black
            Me.txtUnitAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtUnitAmount.Border.LeftColor = System.Drawing.Color.Black
            Me.txtUnitAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtUnitAmount.Border.RightColor = System.Drawing.Color.Black
            Me.txtUnitAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtUnitAmount.Border.TopColor = System.Drawing.Color.Black
            Me.txtUnitAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtUnitAmount.ClassName = "Details"
            Me.txtUnitAmount.Height = 0.15625!
            Me.txtUnitAmount.Left = 4.166667!
            Me.txtUnitAmount.Name = "txtUnitAmount"
            Me.txtUnitAmount.OutputFormat = resources.GetString("txtUnitAmount.OutputFormat")
            Me.txtUnitAmount.Style = "text-align: right; "
            Me.txtUnitAmount.Text = Nothing
            Me.txtUnitAmount.Top = 0.0!
            Me.txtUnitAmount.Width = 0.7!
            '
            'ReportHeader
            '
            Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label7})
            Me.ReportHeader.Height = 0.26!
            Me.ReportHeader.Name = "ReportHeader"
            '
            'Label7
            '
            Me.Label7.Border.BottomColor = System.Drawing.Color.Black
            Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label7.Border.LeftColor = System.Drawing.Color.Black
            Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label7.Border.RightColor = System.Drawing.Color.Black
            Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label7.Border.TopColor = System.Drawing.Color.Black
            Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label7.ClassName = "DetailsHeader"
            Me.Label7.Height = 0.21!
            Me.Label7.HyperLink = Nothing
            Me.Label7.Left = 0.0!
            Me.Label7.Name = "Label7"
            Me.Label7.Style = ""
            Me.Label7.Text = "Expense Detail"
            Me.Label7.Top = 0.0!
            Me.Label7.Width = 7.03125!
            '
            'ReportFooter
            '
            Me.ReportFooter.Height = 0.0!
            Me.ReportFooter.Name = "ReportFooter"
            '
            'GroupHeader2
            '
            Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblGroupHeader, Me.lblDate, Me.lblDescription, Me.lblUnitAmount, Me.lblGrossAmount, Me.lblNetAmount, Me.lblQuantity, Me.lblMarkup})
            Me.GroupHeader2.DataField = "InvoiceLineKey"
            Me.GroupHeader2.Height = 0.3222222!
            Me.GroupHeader2.KeepTogether = True
            Me.GroupHeader2.Name = "GroupHeader2"
            '
            'lblGroupHeader
            '
            Me.lblGroupHeader.Border.BottomColor = System.Drawing.Color.Black
            Me.lblGroupHeader.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblGroupHeader.Border.LeftColor = System.Drawing.Color.Black
            Me.lblGroupHeader.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblGroupHeader.Border.RightColor = System.Drawing.Color.Black
            Me.lblGroupHeader.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblGroupHeader.Border.TopColor = System.Drawing.Color.Black
            Me.lblGroupHeader.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblGroupHeader.ClassName = "DetailsHeader"
            Me.lblGroupHeader.Height = 0.15625!
            Me.lblGroupHeader.HyperLink = Nothing
            Me.lblGroupHeader.Left = 0.0!
            Me.lblGroupHeader.Name = "lblGroupHeader"
            Me.lblGroupHeader.Style = ""
            Me.lblGroupHeader.Text = ""
            Me.lblGroupHeader.Top = 0.0!
            Me.lblGroupHeader.Width = 7.03125!
            '
            'lblDate
            '
            Me.lblDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblDate.Border.LeftColor = System.Drawing.Color.Black
            Me.lblDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblDate.Border.RightColor = System.Drawing.Color.Black
            Me.lblDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblDate.Border.TopColor = System.Drawing.Color.Black
            Me.lblDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblDate.ClassName = "DetailsHeader"
            Me.lblDate.Height = 0.15625!
            Me.lblDate.Left = 0.0!
            Me.lblDate.Name = "lblDate"
            Me.lblDate.Style = "text-align: center; "
            Me.lblDate.Text = "Date"
            Me.lblDate.Top = 0.15625!
            Me.lblDate.Width = 0.7!
            '
            'lblDescription
            '
            Me.lblDescription.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblDescription.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblDescription.Border.LeftColor = System.Drawing.Color.Black
            Me.lblDescription.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblDescription.Border.RightColor = System.Drawing.Color.Black
            Me.lblDescription.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblDescription.Border.TopColor = System.Drawing.Color.Black
            Me.lblDescription.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblDescription.ClassName = "DetailsHeader"
            Me.lblDescription.Height = 0.15625!
            Me.lblDescription.Left = 0.71!
            Me.lblDescription.Name = "lblDescription"
            Me.lblDescription.Style = ""
            Me.lblDescription.Text = "Description"
            Me.lblDescription.Top = 0.156!
            Me.lblDescription.Width = 2.510417!
            '
            'lblUnitAmount
            '
            Me.lblUnitAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblUnitAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblUnitAmount.Border.LeftColor = System.Drawing.Color.Black
            Me.lblUnitAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblUnitAmount.Border.RightColor = System.Drawing.Color.Black
            Me.lblUnitAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblUnitAmount.Border.TopColor = System.Drawing.Color.Black
            Me.lblUnitAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblUnitAmount.ClassName = "DetailsHeader"
            Me.lblUnitAmount.Height = 0.15625!
            Me.lblUnitAmount.Left = 4.0625!
            Me.lblUnitAmount.Name = "lblUnitAmount"
            Me.lblUnitAmount.Style = "text-align: center; "
            Me.lblUnitAmount.Text = "Rate"
            Me.lblUnitAmount.Top = 0.156!
            Me.lblUnitAmount.Width = 0.6895832!
            '
            'lblGrossAmount
            '
            Me.lblGrossAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblGrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblGrossAmount.Border.LeftColor = System.Drawing.Color.Black
            Me.lblGrossAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblGrossAmount.Border.RightColor = System.Drawing.Color.Black
            Me.lblGrossAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblGrossAmount.Border.TopColor = System.Drawing.Color.Black
            Me.lblGrossAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblGrossAmount.ClassName = "DetailsHeader"
            Me.lblGrossAmount.Height = 0.15625!
            Me.lblGrossAmount.Left = 6.135417!
            Me.lblGrossAmount.Name = "lblGrossAmount"
            Me.lblGrossAmount.Style = "text-align: center; "
            Me.lblGrossAmount.Text = "Amount"
            Me.lblGrossAmount.Top = 0.15625!
            Me.lblGrossAmount.Width = 0.9!
            '
            'lblNetAmount
            '
            Me.lblNetAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblNetAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblNetAmount.Border.LeftColor = System.Drawing.Color.Black
            Me.lblNetAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblNetAmount.Border.RightColor = System.Drawing.Color.Black
            Me.lblNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblNetAmount.Border.TopColor = System.Drawing.Color.Black
            Me.lblNetAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblNetAmount.ClassName = "DetailsHeader"
            Me.lblNetAmount.Height = 0.15625!
            Me.lblNetAmount.Left = 4.822917!
            Me.lblNetAmount.Name = "lblNetAmount"
            Me.lblNetAmount.Style = "text-align: center; "
            Me.lblNetAmount.Text = "Net Amount"
            Me.lblNetAmount.Top = 0.156!
            Me.lblNetAmount.Width = 0.8!
            '
            'lblQuantity
            '
            Me.lblQuantity.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblQuantity.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuantity.Border.LeftColor = System.Drawing.Color.Black
            Me.lblQuantity.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblQuantity.Border.RightColor = System.Drawing.Color.Black
            Me.lblQuantity.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblQuantity.Border.TopColor = System.Drawing.Color.Black
            Me.lblQuantity.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblQuantity.ClassName = "DetailsHeader"
            Me.lblQuantity.Height = 0.15625!
            Me.lblQuantity.Left = 3.322917!
            Me.lblQuantity.Name = "lblQuantity"
            Me.lblQuantity.Style = "text-align: center; "
            Me.lblQuantity.Text = "Quantity"
            Me.lblQuantity.Top = 0.156!
            Me.lblQuantity.Width = 0.65625!
            '
            'lblMarkup
            '
            Me.lblMarkup.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblMarkup.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblMarkup.Border.LeftColor = System.Drawing.Color.Black
            Me.lblMarkup.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMarkup.Border.RightColor = System.Drawing.Color.Black
            Me.lblMarkup.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMarkup.Border.TopColor = System.Drawing.Color.Black
            Me.lblMarkup.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblMarkup.ClassName = "DetailsHeader"
            Me.lblMarkup.Height = 0.15625!
            Me.lblMarkup.Left = 5.6875!
            Me.lblMarkup.Name = "lblMarkup"
            Me.lblMarkup.Style = "text-align: center; "
            Me.lblMarkup.Text = "Markup"
            Me.lblMarkup.Top = 0.156!
            Me.lblMarkup.Width = 0.46875!
            '
            'GroupFooter2
            '
            Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGrossAmountSubtotal, Me.txtNetAmountSubtotal, Me.txtSubtotal})
            Me.GroupFooter2.Height = 0.28125!
            Me.GroupFooter2.KeepTogether = True
            Me.GroupFooter2.Name = "GroupFooter2"
            Me.GroupFooter2.Visible = False
            '
            'txtGrossAmountSubtotal
            '
            Me.txtGrossAmountSubtotal.Border.BottomColor = System.Drawing.Color.Black
            Me.txtGrossAmountSubtotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtGrossAmountSubtotal.Border.LeftColor = System.Drawing.Color.Black
            Me.txtGrossAmountSubtotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtGrossAmountSubtotal.Border.RightColor = System.Drawing.Color.Black
            Me.txtGrossAmountSubtotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtGrossAmountSubtotal.Border.TopColor = System.Drawing.Color.Black
            Me.txtGrossAmountSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGrossAmountSubtotal.ClassName = "Details"
            Me.txtGrossAmountSubtotal.DataField = "AmountBilled"
            Me.txtGrossAmountSubtotal.Height = 0.1875!
            Me.txtGrossAmountSubtotal.Left = 5.90625!
            Me.txtGrossAmountSubtotal.Name = "txtGrossAmountSubtotal"
            Me.txtGrossAmountSubtotal.OutputFormat = resources.GetString("txtGrossAmountSubtotal.OutputFormat")
            Me.txtGrossAmountSubtotal.Style = "text-align: right; "
            Me.txtGrossAmountSubtotal.SummaryGroup = "GroupHeader2"
            Me.txtGrossAmountSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGrossAmountSubtotal.Text = Nothing
            Me.txtGrossAmountSubtotal.Top = 0.0625!
            Me.txtGrossAmountSubtotal.Width = 1.09375!
            '
            'txtNetAmountSubtotal
            '
            Me.txtNetAmountSubtotal.Border.BottomColor = System.Drawing.Color.Black
            Me.txtNetAmountSubtotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtNetAmountSubtotal.Border.LeftColor = System.Drawing.Color.Black
            Me.txtNetAmountSubtotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtNetAmountSubtotal.Border.RightColor = System.Drawing.Color.Black
            Me.txtNetAmountSubtotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtNetAmountSubtotal.Border.TopColor = System.Drawing.Color.Black
            Me.txtNetAmountSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtNetAmountSubtotal.ClassName = "Details"
            Me.txtNetAmountSubtotal.DataField = "Net"
            Me.txtNetAmountSubtotal.Height = 0.1875!
            Me.txtNetAmountSubtotal.Left = 4.708333!
            Me.txtNetAmountSubtotal.Name = "txtNetAmountSubtotal"
            Me.txtNetAmountSubtotal.OutputFormat = resources.GetString("txtNetAmountSubtotal.OutputFormat")
            Me.txtNetAmountSubtotal.Style = "text-align: right; "
            Me.txtNetAmountSubtotal.SummaryGroup = "GroupHeader2"
            Me.txtNetAmountSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtNetAmountSubtotal.Text = Nothing
            Me.txtNetAmountSubtotal.Top = 0.063!
            Me.txtNetAmountSubtotal.Width = 1.09375!
            '
            'txtSubtotal
            '
            Me.txtSubtotal.Border.BottomColor = System.Drawing.Color.Black
            Me.txtSubtotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtSubtotal.Border.LeftColor = System.Drawing.Color.Black
            Me.txtSubtotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtSubtotal.Border.RightColor = System.Drawing.Color.Black
            Me.txtSubtotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtSubtotal.Border.TopColor = System.Drawing.Color.Black
            Me.txtSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtSubtotal.ClassName = "Details"
            Me.txtSubtotal.Height = 0.1875!
            Me.txtSubtotal.Left = 2.802083!
            Me.txtSubtotal.Name = "txtSubtotal"
            Me.txtSubtotal.Style = "text-align: right; font-size: 8pt; vertical-align: bottom; "
            Me.txtSubtotal.Text = "Expense Subtotal:"
            Me.txtSubtotal.Top = 0.05208333!
            Me.txtSubtotal.Width = 1.6875!
            '
            'rptExpenseDetail
            '
            Me.MasterReport = False
            OleDBDataSource1.ConnectionString = ""
            OleDBDataSource1.SQL = ""
            Me.DataSource = OleDBDataSource1
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 7.03125!
            Me.Sections.Add(Me.ReportHeader)
            Me.Sections.Add(Me.GroupHeader2)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.GroupFooter2)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ital" & _
                        "ic; ", "Heading2", "Normal"))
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
            CType(Me.txtDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtQuantity, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMarkup, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtUnitAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblGroupHeader, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblDescription, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblUnitAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblQuantity, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblMarkup, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrossAmountSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtNetAmountSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

#End Region

        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
        ''' <summary>
        ''' The designer hides this footer, and ReportStart only ever sets it hidden again. Public,
        ''' so code holding the report can reach it.
        ''' </summary>
        Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter

        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter

        Public ds As OleDBDataSource = Nothing


        ''' <summary>
        ''' Steps run in this order: grouping overrides, header collapse, blank test, numeric
        ''' columns right to left, date and description, subtotal caption, parent fonts, currency
        ''' formats. The description must follow the numeric columns because its width depends on
        ''' the final cursor.
        ''' </summary>
        Private Sub rptExpenseDetail_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

            ' Grouping by item replaces the per-line text with the item description. Date, expense
            ' description and comments are forced off.
            If Me.miGroupExpByItem = 1 Then
                Me.miShowExpDate = 0
                Me.miShowExpDescription = 0
                Me.miShowExpComments = 0
                Me.miShowExpItemDesc = 1
                ' Also hidden here because the comment flag was just forced to 0. Detail_Format
                ' hides it again on every record.
                Me.txtComments.Visible = False
            End If

            ' Hidden on every run, whether or not grouping by item is on.
            Me.lblGroupHeader.Visible = False

            ' With the group label hidden, the column labels move up to its row. The header
            ' shrinks to one row: 0 + 0.15625.
            Me.lblDate.Top = Me.lblGroupHeader.Top
            Me.lblDescription.Top = Me.lblGroupHeader.Top
            Me.lblQuantity.Top = Me.lblGroupHeader.Top
            Me.lblUnitAmount.Top = Me.lblGroupHeader.Top
            Me.lblNetAmount.Top = Me.lblGroupHeader.Top
            Me.lblMarkup.Top = Me.lblGroupHeader.Top
            Me.lblGrossAmount.Top = Me.lblGroupHeader.Top

            Me.GroupHeader2.Height = Me.lblDate.Top + Me.lblDate.Height

            ' If no column is chosen, every label and text box is hidden and the footer is
            ' suppressed.
            If Me.miShowExpDate + Me.miShowExpDescription + Me.miShowExpItemDesc + Me.miShowExpQty + Me.miShowExpRate + Me.miShowExpNet + Me.miShowExpMarkup + Me.miShowExpGross = 0 Then
                ' Comments are not counted, so a run with only miShowExpComments set still counts
                ' as blank and also loses its comments. Flags that cancel, such as 2 and -2, also
                ' sum to 0.
                mbLineIsBlank = True
            Else
                mbLineIsBlank = False
            End If

            If mbLineIsBlank Then
                Me.lblDate.Visible = False
                Me.lblDescription.Visible = False
                Me.lblQuantity.Visible = False
                Me.lblUnitAmount.Visible = False
                Me.lblNetAmount.Visible = False
                Me.lblMarkup.Visible = False
                Me.lblGrossAmount.Visible = False

                Me.txtDate.Visible = False
                Me.txtDescription.Visible = False
                Me.txtQuantity.Visible = False
                Me.txtUnitAmount.Visible = False
                Me.txtNetAmount.Visible = False
                Me.txtMarkup.Visible = False
                Me.txtGrossAmount.Visible = False

                Me.txtComments.Visible = False
                Me.GroupFooter2.Visible = False
            Else

                ' Text boxes take their label widths first, so values and subtotals line up under
                ' their headings.
                Me.txtGrossAmount.Width = Me.lblGrossAmount.Width
                ' The subtotal takes the label width too. Its designer width of 1.09375 would
                ' otherwise spill past the column.
                Me.txtGrossAmountSubtotal.Width = Me.lblGrossAmount.Width
                Me.txtMarkup.Width = Me.lblMarkup.Width
                Me.txtNetAmount.Width = Me.lblNetAmount.Width
                Me.txtNetAmountSubtotal.Width = Me.lblNetAmount.Width
                Me.txtUnitAmount.Width = Me.lblUnitAmount.Width
                Me.txtQuantity.Width = Me.lblQuantity.Width

                ' Numeric columns are packed from the right edge in the order gross, markup, net,
                ' rate, quantity, with a 0.035 gap after each. For example, with gross and markup
                ' shown: 7.03125 - 0.9 = 6.13125 for gross, then 6.09625 - 0.46875 = 5.6275 for
                ' markup.
                Me.mdLeftNumber = Me.PrintWidth
                ' Gross is placed first, so it always takes the rightmost slot when shown. Each
                ' later column's position depends on every shown column to its right.
                If Me.miShowExpGross = 1 Then
                    Me.mdLeftNumber = Me.mdLeftNumber - Me.txtGrossAmount.Width
                    Me.lblGrossAmount.Visible = True
                    Me.txtGrossAmount.Visible = True
                    Me.txtGrossAmountSubtotal.Visible = True
                    Me.lblGrossAmount.Left = Me.mdLeftNumber
                    Me.txtGrossAmount.Left = Me.mdLeftNumber
                    Me.txtGrossAmountSubtotal.Left = Me.mdLeftNumber
                    Me.mdLeftNumber = Me.mdLeftNumber - 0.035
                Else
                    Me.lblGrossAmount.Visible = False
                    Me.txtGrossAmount.Visible = False
                    Me.txtGrossAmountSubtotal.Visible = False
                End If

                ' Markup has no subtotal box, unlike gross and net, so only the label and value
                ' move.
                If Me.miShowExpMarkup = 1 Then
                    Me.mdLeftNumber = Me.mdLeftNumber - Me.txtMarkup.Width
                    Me.lblMarkup.Visible = True
                    Me.txtMarkup.Visible = True
                    Me.lblMarkup.Left = Me.mdLeftNumber
                    Me.txtMarkup.Left = Me.mdLeftNumber
                    Me.mdLeftNumber = Me.mdLeftNumber - 0.035
                Else
                    Me.lblMarkup.Visible = False
                    Me.txtMarkup.Visible = False
                End If

                ' Continuing the example: 5.6275 - 0.035 = 5.5925, minus the net width of 0.8
                ' gives 4.7925 for net.
                If Me.miShowExpNet = 1 Then
                    Me.mdLeftNumber = Me.mdLeftNumber - Me.txtNetAmount.Width
                    Me.lblNetAmount.Visible = True
                    Me.txtNetAmount.Visible = True
                    Me.txtNetAmountSubtotal.Visible = True
                    Me.lblNetAmount.Left = Me.mdLeftNumber
                    Me.txtNetAmount.Left = Me.mdLeftNumber
                    Me.txtNetAmountSubtotal.Left = Me.mdLeftNumber
                    Me.mdLeftNumber = Me.mdLeftNumber - 0.035
                Else
                    Me.lblNetAmount.Visible = False
                    Me.txtNetAmount.Visible = False
                    Me.txtNetAmountSubtotal.Visible = False
                End If

                ' Width comes from the label, 0.6895832, not the text box's designer width of 0.7.
                If Me.miShowExpRate = 1 Then
                    Me.mdLeftNumber = Me.mdLeftNumber - Me.txtUnitAmount.Width
                    Me.lblUnitAmount.Visible = True
                    Me.txtUnitAmount.Visible = True
                    Me.lblUnitAmount.Left = Me.mdLeftNumber
                    Me.txtUnitAmount.Left = Me.mdLeftNumber
                    Me.mdLeftNumber = Me.mdLeftNumber - 0.035
                Else
                    Me.lblUnitAmount.Visible = False
                    Me.txtUnitAmount.Visible = False
                End If

                ' Quantity is placed last, so it lands immediately right of the description when
                ' shown.
                If Me.miShowExpQty = 1 Then
                    Me.mdLeftNumber = Me.mdLeftNumber - Me.txtQuantity.Width
                    Me.lblQuantity.Visible = True
                    Me.txtQuantity.Visible = True
                    Me.lblQuantity.Left = Me.mdLeftNumber
                    Me.txtQuantity.Left = Me.mdLeftNumber
                    Me.mdLeftNumber = Me.mdLeftNumber - 0.035
                Else
                    Me.lblQuantity.Visible = False
                    Me.txtQuantity.Visible = False
                End If

                ' The description starts after the date, if the date is shown (0.7 + 0.035 =
                ' 0.735). Otherwise it starts at 0.
                Me.mdLeftDescription = 0.0

                ' The date's Left is never changed here; it stays at the designer position of 0.
                If Me.miShowExpDate = 1 Then
                    Me.lblDate.Visible = True
                    Me.txtDate.Visible = True
                    Me.mdLeftDescription = Me.mdLeftDescription + Me.txtDate.Width + 0.035
                Else
                    Me.lblDate.Visible = False
                    Me.txtDate.Visible = False
                End If

                ' With item grouping on, miShowExpItemDesc was forced to 1 above, which makes this
                ' sum at least 1 whenever the other flag is not negative.
                If Me.miShowExpDescription + Me.miShowExpItemDesc >= 1 Then
                    Me.lblDescription.Visible = True
                    Me.txtDescription.Visible = True
                    Me.lblDescription.Left = Me.mdLeftDescription
                    ' The description fills whatever is left between its left edge and the
                    ' leftmost numeric column. It must therefore be computed after all numeric
                    ' columns are placed.
                    Me.lblDescription.Width = Me.mdLeftNumber - Me.mdLeftDescription
                    ' For example, with date, gross, markup and net shown, the cursor ends at
                    ' 4.7925 - 0.035 = 4.7575, so the description width is 4.7575 - 0.735 =
                    ' 4.0225.
                    Me.txtDescription.Left = Me.lblDescription.Left
                    Me.txtDescription.Width = Me.lblDescription.Width
                Else
                    Me.lblDescription.Visible = False
                    Me.txtDescription.Visible = False
                End If
            End If

            ' The subtotal caption sits 0.5 left of the net subtotal, or else 0.135 left of the
            ' gross subtotal. With neither shown, the footer has nothing to total and is hidden.
            ' This method never makes the footer visible.
            If Me.miShowExpNet = 1 Then
                ' For example, net subtotal at 4.7925 with caption width 1.6875 puts the caption
                ' at 4.7925 - 1.6875 - 0.5 = 2.605. In the blank case the subtotal Left keeps its
                ' designer value.
                Me.txtSubtotal.Left = Me.txtNetAmountSubtotal.Left - Me.txtSubtotal.Width - 0.5
            Else
                If Me.miShowExpGross = 1 Then
                    ' For example, gross alone at 6.13125 gives 6.13125 - 1.6875 - 0.135 =
                    ' 4.30875.
                    Me.txtSubtotal.Left = Me.txtGrossAmountSubtotal.Left - Me.txtSubtotal.Width - 0.135
                Else
                    Me.GroupFooter2.Visible = False
                End If
            End If

            'Copy the parent report's fonts so the output looks alike in every format
            Dim iStyle As Int16
            ' Every style name in this sheet must also exist in the parent's sheet. This runs only
            ' as a subreport, because ParentReport is read.
            For iStyle = 0 To Me.StyleSheet.Count - 1
                ' Each style is looked up by name in both sheets. A name missing from the parent's
                ' sheet makes the lookup there fail.
                Call SetStyle(Me.StyleSheet(iStyle).Name)
            Next

            'Standardization Field processing
            If mbRemoveCurrencyFormats Then Call removeCurrencyFormats(Me)

        End Sub

        ''' <summary>
        ''' Called once per local style name from ReportStart. It changes the local style in place,
        ''' so every control using that class name picks up the parent's font.
        ''' </summary>
        Private Sub SetStyle(ByVal StyleName As String)
            Dim luStyle As GrapeCity.ActiveReports.SectionReportModel.Style
            Dim luOldStyle As GrapeCity.ActiveReports.SectionReportModel.Style

            luStyle = Me.StyleSheet(StyleName)
            ' ParentReport is only set when the report runs as a subreport. Run standalone, this
            ' line has no parent to read from.
            luOldStyle = Me.ParentReport.StyleSheet(StyleName)

            ' Only font name, size, bold and italic are taken from the parent. Colors and
            ' alignment stay local.
            luStyle.FontName = luOldStyle.FontName
            luStyle.FontSize = luOldStyle.FontSize
            luStyle.FontBold = luOldStyle.FontBold
            luStyle.FontItalic = luOldStyle.FontItalic
        End Sub

        'Standardization Field procedure
        Private Sub removeCurrencyFormats(ByVal rpt As SectionReport)
            ' Only text boxes whose format is exactly "c" change to "n". Formats such as "c2" are
            ' left as they are. This runs after layout, so it covers every section, including the
            ' subtotals.
            If rpt Is Nothing Then rpt = Me

            Dim sec As SectionReportModel.Section
            ' Typed as Object, so OutputFormat is resolved by late binding at run time. The TypeOf
            ' check limits that access to text boxes.
            Dim rptControl As Object

            ' Walks every section of the report passed in, including the header, group sections
            ' and footer.
            For Each sec In rpt.Sections
                For Each rptControl In sec.Controls
                    If TypeOf rptControl Is SectionReportModel.TextBox Then
                        If rptControl.OutputFormat = "c" Then
                            rptControl.OutputFormat = "n"
                        End If
                    End If
                Next
            Next
        End Sub


        ''' <summary>
        ''' Runs once per detail record, after FetchData for that record. It writes the computed
        ''' rate and markup and rebuilds the description text from the current Fields.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
            ' These two values come from the fields filled by FetchData, not from data binding.
            Me.txtUnitAmount.Value = dUnitAmount
            Me.txtMarkup.Value = dMarkup

            ' Four cases: both flags 1 joins expense and item text; only one flag gives that text
            ' alone; neither gives an empty string. Under item grouping only the item text is
            ' used, because the expense description flag was forced to 0.
            If Me.miShowExpDescription = 1 Then
                If Me.miShowExpItemDesc = 1 Then
                    ' When both flags are set, the two parts are joined as "expense - item".
                    ' Missing parts become empty strings, so the result can begin or end with " -
                    ' ".
                    Me.txtDescription.Text = u.OverrideNull(Me.Fields("ExpenseDescription").Value, "") & " - " & u.OverrideNull(Me.Fields("ItemDescription").Value, "")
                Else
                    Me.txtDescription.Text = u.OverrideNull(Me.Fields("ExpenseDescription").Value, "")
                End If
            Else
                If Me.miShowExpItemDesc = 1 Then
                    Me.txtDescription.Text = u.OverrideNull(Me.Fields("ItemDescription").Value, "")
                Else
                    Me.txtDescription.Text = ""
                End If
            End If

            ' Once hidden, comments stay hidden for the rest of the run. This code never sets them
            ' visible again.
            If Me.miShowExpComments = 0 Then
                Me.txtComments.Visible = False
            End If

        End Sub

        ''' <summary>
        ''' Runs once per record before Detail_Format. The results are kept in fields because the
        ''' text boxes are only written during Format.
        ''' </summary>
        Private Sub rptExpenseDetail_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData

            ' A quantity of 0 would divide by zero, so the billed amount is used as the rate.
            ' Otherwise the rate is billed divided by quantity, e.g. 150 / 3 = 50. The rate comes
            ' from AmountBilled, not from Net.
            If u.OverrideNull(Me.Fields("Quantity").Value, 0, 2) = 0 Then
                dUnitAmount = u.OverrideNull(Me.Fields("AmountBilled").Value, 0, 2)
            Else
                ' The quantity is read again for the division. A negative quantity gives a
                ' negative rate, e.g. 150 / -3 = -50.
                dUnitAmount = u.OverrideNull(Me.Fields("AmountBilled").Value, 0, 2) / u.OverrideNull(Me.Fields("Quantity").Value, 0, 2)
            End If

            Dim dTransMarkup As Double = 0.0
            ' Starts True so that any path that fails to read a nonzero stored markup falls
            ' through to the computed ratio.
            Dim bMarkupNull As Boolean = True
            ' Any exception here, such as a field the query doesn't return, leaves bMarkupNull
            ' True. The markup then falls back to the billed/net ratio.
            Try
                dTransMarkup = u.OverrideNull(Me.Fields("MarkupOnTransaction").Value, 0, 2)
                ' A stored markup of exactly 0 is treated like a missing one, so the ratio is used
                ' instead.
                If dTransMarkup <> 0.0 Then
                    bMarkupNull = False
                End If
            Catch ex As Exception
                'ignore
            End Try
            If bMarkupNull Then
                dMarkup = u.SafeDiv(u.OverrideNull(Me.Fields("AmountBilled").Value, 0, 2), u.OverrideNull(Me.Fields("Net").Value, 0, 2), 0D)
                ' The ratio becomes a percentage, e.g. billed 115 over net 100 gives 1.15, which
                ' gives 15. A ratio of 0 stays 0 rather than becoming -100.
                If dMarkup <> 0.0 Then
                    dMarkup = 100.0 * (dMarkup - 1.0)
                End If
            Else
                ' A nonzero stored markup is used unchanged: no ratio or percentage conversion is
                ' applied to it.
                dMarkup = dTransMarkup
            End If
        End Sub

        ''' <summary>
        ''' Under item grouping, sets the group label's text from the ItemDescription field current
        ''' when this footer formats. Otherwise the label text is left as it is.
        ''' </summary>
        Private Sub GroupFooter2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter2.Format
            If Me.miGroupExpByItem = 1 Then
                Me.lblGroupHeader.Text = u.OverrideNull(Me.Fields("ItemDescription").Value, "")
            End If
        End Sub


    End Class
End Namespace
