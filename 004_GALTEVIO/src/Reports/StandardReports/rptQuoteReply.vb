' Prints vendor quote replies as an ActiveReports section report. Rows are grouped by QuoteKey,
' then by QuoteReplyKey. Each reply gets a header with the company and vendor details, quote
' number and dates, then item rows and a footer with a total and linked spec sheets. Format
' handlers fill in what binding alone cannot. POHeader_Format builds address text and sets the
' project line's visibility. POHeader_Format and Detail_Format attach custom-field subreports
' loaded through GetCF, and POFooter_Format attaches the spec sheet list.
Option Explicit On
Imports WJFramework

Namespace Reports.StandardReports
    Public Class rptQuoteReply
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase
        ''' <summary>
        ''' Starts at 2 and changes only through UnitCostDecimalPlaces.
        ''' </summary>
        Private miUnitCostDecimalPlaces As Integer = 2

        ''' <summary>
        ''' The property has no type, so its value is an Object that is implicitly converted to
        ''' Integer on assignment. A non-numeric value fails at that conversion.
        ''' </summary>
        Public WriteOnly Property UnitCostDecimalPlaces()
            Set(value)
                miUnitCostDecimalPlaces = value


            End Set
        End Property
        ''' <summary>
        ''' Sits in POFooter. POFooter_Format replaces or clears its Report for each quote reply.
        ''' </summary>
        Private WithEvents srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport

        ''' <summary>
        ''' Set once by the constructor. POHeader_Format reads it to look up the project-number
        ''' preference.
        ''' </summary>
        Dim mCompanyKey As Long

        Public Sub New(CompanyKey As Long)

            MyBase.New()


            InitializeComponent()

            ' Stored before rendering starts, so the key is in place before any POHeader_Format
            ' event reads it.
            mCompanyKey = CompanyKey

            ' The language map is keyed by control name, so it has to run after
            ' InitializeComponent has created those controls.
            loadLanguage("{'txtComments':{},'txtPOAddress':{},'Field19':{},'Field18':{},'txtAddress':{},'Field3':{},'Field17':{},'Field16':{},'S_37331':{'text':'Project:','DE':'Projekt:','stringKey':37331,'ES':'Proyecto:','FR':'Projet:'},'txtSpecialInstructions':{},'Field2':{},'Field29':{},'lblTopLabel':{'FR':'Citation du fournisseur','stringKey':34688,'text':'Vendor Quote','ES':'Cotización del proveedor','DE':'Kreditorenangebot'},'Field4':{},'Field28':{},'Field5':{},'Field27':{},'Field30':{},'txtCompanyName':{}}")

        End Sub

#Region "ActiveReports Designer generated code"
        ''' <summary>
        ''' InitializeComponent adds the sections in nesting order: report header, page header,
        ''' QuoteKey group, QuoteReplyKey group, and detail, then the footers in reverse. Reordering
        ''' them changes how the groups nest.
        ''' </summary>
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        ''' <summary>
        ''' Groups on QuoteKey with zero height, so it only marks the outer group break and prints
        ''' nothing.
        ''' </summary>
        Private WithEvents PONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        ''' <summary>
        ''' One header per QuoteReplyKey. It repeats on every page, and the Total field in POFooter
        ''' subtotals TotalCost over this group.
        ''' </summary>
        Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        ''' <summary>
        ''' Zero-height closing section of the QuoteKey group. It is pinned to the page bottom.
        ''' </summary>
        Private WithEvents PONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        Private Shape1 As GrapeCity.ActiveReports.SectionReportModel.Shape = Nothing
        Private lblHeadBlank As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label22 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label23 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label24 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Has no DataField. Its text is built in POHeader_Format from the Address1 through
        ''' PostalCode fields.
        ''' </summary>
        Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Also unbound. It is filled from the v-prefixed vendor address fields, beneath the vendor
        ''' name bound in Field16.
        ''' </summary>
        Private txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
        Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label27 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private CFHeaderReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Placed in Detail. Detail_Format gives it a fresh custom-field report or hides it on each
        ''' row.
        ''' </summary>
        Private CFDetailReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label30 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Field30 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Can shrink. Detail_Format stacks txtComments and CFDetailReport below its bottom edge.
        ''' </summary>
        Private WithEvents txtLongDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
        ''' <summary>
        ''' Bound to ProjectNameNumber. POHeader_Format measures its Text to decide whether the
        ''' project line shows.
        ''' </summary>
        Private WithEvents Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private Sub InitializeComponent()
            Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptQuoteReply))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
            Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.CFDetailReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport
            Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtLongDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
            Me.PONumberHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.PONumberFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.POHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Shape1 = New GrapeCity.ActiveReports.SectionReportModel.Shape
            Me.lblHeadBlank = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label24 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtPOAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture
            Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.CFHeaderReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport
            Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.POFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.Label30 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Field30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line
            Me.srSpec = New GrapeCity.ActiveReports.SectionReportModel.SubReport
            CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field18, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field27, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtLongDescription, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label22, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label24, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label27, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label30, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field30, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtComments, Me.Field17, Me.Field18, Me.Field19, Me.Field27, Me.CFDetailReport, Me.Field28, Me.Field29, Me.txtLongDescription})
            Me.Detail.Height = 0.8145833!
            Me.Detail.Name = "Detail"
            '
            'txtComments
            '
            Me.txtComments.CanShrink = True
            Me.txtComments.DataField = "Comments"
            Me.txtComments.Height = 0.15625!
            Me.txtComments.Left = 0.625!
            Me.txtComments.Name = "txtComments"
            Me.txtComments.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtComments.Text = Nothing
            Me.txtComments.Top = 0.471!
            Me.txtComments.Width = 6.844!
            '
            'Field17
            '
            Me.Field17.DataField = "ShortDescription"
            Me.Field17.Height = 0.15625!
            Me.Field17.Left = 0.625!
            Me.Field17.Name = "Field17"
            Me.Field17.OutputFormat = ""
            Me.Field17.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
            Me.Field17.Text = Nothing
            Me.Field17.Top = 0.0625!
            Me.Field17.Width = 3.031!
            '
            'Field18
            '
            Me.Field18.DataField = "Quantity"
            Me.Field18.Height = 0.156!
            Me.Field18.Left = 3.656!
            Me.Field18.Name = "Field18"
            Me.Field18.OutputFormat = "#,##0.000"
            Me.Field18.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Field18.Text = Nothing
            Me.Field18.Top = 0.063!
            Me.Field18.Width = 0.6567502!
            '
            'Field19
            '
            Me.Field19.DataField = "UnitDescription"
            Me.Field19.Height = 0.15625!
            Me.Field19.Left = 4.313!
            Me.Field19.Name = "Field19"
            Me.Field19.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.Field19.Text = Nothing
            Me.Field19.Top = 0.063!
            Me.Field19.Width = 0.7490001!
            '
            'Field27
            '
            Me.Field27.DataField = "LineNumber"
            Me.Field27.Height = 0.15625!
            Me.Field27.Left = 0!
            Me.Field27.Name = "Field27"
            Me.Field27.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.Field27.Text = Nothing
            Me.Field27.Top = 0.0625!
            Me.Field27.Width = 0.625!
            '
            'CFDetailReport
            '
            Me.CFDetailReport.CloseBorder = False
            Me.CFDetailReport.Height = 0.1875!
            Me.CFDetailReport.Left = 0.625!
            Me.CFDetailReport.Name = "CFDetailReport"
            Me.CFDetailReport.Report = Nothing
            Me.CFDetailReport.Top = 0.627!
            Me.CFDetailReport.Width = 6.844!
            '
            'Field28
            '
            Me.Field28.DataField = "UnitCost"
            Me.Field28.Height = 0.15625!
            Me.Field28.Left = 5.0625!
            Me.Field28.Name = "Field28"
            Me.Field28.OutputFormat = "#,##0.0000"
            Me.Field28.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Field28.Text = Nothing
            Me.Field28.Top = 0.0625!
            Me.Field28.Width = 1.0625!
            '
            'Field29
            '
            Me.Field29.DataField = "TotalCost"
            Me.Field29.Height = 0.15625!
            Me.Field29.Left = 6.125!
            Me.Field29.Name = "Field29"
            Me.Field29.OutputFormat = "n"
            Me.Field29.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Field29.Text = Nothing
            Me.Field29.Top = 0.0625!
            Me.Field29.Width = 1.34375!
            '
            'txtLongDescription
            '
            Me.txtLongDescription.CanShrink = True
            Me.txtLongDescription.DataField = "LongDescription"
            Me.txtLongDescription.Height = 0.15625!
            Me.txtLongDescription.Left = 0.625!
            Me.txtLongDescription.Name = "txtLongDescription"
            Me.txtLongDescription.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtLongDescription.Text = Nothing
            Me.txtLongDescription.Top = 0.315!
            Me.txtLongDescription.Width = 6.843999!
            '
            'ReportHeader
            '
            Me.ReportHeader.CanShrink = True
            Me.ReportHeader.Height = 0.0!
            Me.ReportHeader.Name = "ReportHeader"
            '
            'ReportFooter
            '
            Me.ReportFooter.Height = 0.0!
            Me.ReportFooter.KeepTogether = True
            Me.ReportFooter.Name = "ReportFooter"
            '
            'PageHeader
            '
            Me.PageHeader.Height = 0.0!
            Me.PageHeader.Name = "PageHeader"
            '
            'PageFooter
            '
            Me.PageFooter.Height = 0.0!
            Me.PageFooter.Name = "PageFooter"
            '
            'PONumberHeader
            '
            Me.PONumberHeader.DataField = "QuoteKey"
            Me.PONumberHeader.Height = 0.0!
            Me.PONumberHeader.Name = "PONumberHeader"
            '
            'PONumberFooter
            '
            Me.PONumberFooter.Height = 0.0!
            Me.PONumberFooter.Name = "PONumberFooter"
            Me.PONumberFooter.PrintAtBottom = True
            '
            'POHeader
            '
            Me.POHeader.CanShrink = True
            Me.POHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field5, Me.Shape1, Me.lblHeadBlank, Me.Label7, Me.Label22, Me.Label23, Me.Label24, Me.txtCompanyName, Me.txtAddress, Me.txtPOAddress, Me.Field16, Me.Field3, Me.Field4, Me.Label2, Me.Label8, Me.Label9, Me.Image1, Me.lblTopLabel, Me.txtSpecialInstructions, Me.Label26, Me.Label27, Me.CFHeaderReport, Me.Label1, Me.Field2})
            Me.POHeader.DataField = "QuoteReplyKey"
            Me.POHeader.Height = 2.85425!
            Me.POHeader.KeepTogether = True
            Me.POHeader.Name = "POHeader"
            Me.POHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
            '
            'Field5
            '
            Me.Field5.DataField = "QuoteDate"
            Me.Field5.Height = 0.1875!
            Me.Field5.Left = 6.031!
            Me.Field5.Name = "Field5"
            Me.Field5.OutputFormat = "d"
            Me.Field5.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field5.Text = Nothing
            Me.Field5.Top = 1.812!
            Me.Field5.Width = 1.34375!
            '
            'Shape1
            '
            Me.Shape1.Height = 0.687!
            Me.Shape1.Left = 4.875!
            Me.Shape1.Name = "Shape1"
            Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!, Nothing, Nothing, Nothing, Nothing)
            Me.Shape1.Top = 1.375!
            Me.Shape1.Width = 2.5625!
            '
            'lblHeadBlank
            '
            Me.lblHeadBlank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHeadBlank.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHeadBlank.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHeadBlank.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHeadBlank.Height = 0.15625!
            Me.lblHeadBlank.HyperLink = Nothing
            Me.lblHeadBlank.Left = 0.5!
            Me.lblHeadBlank.Name = "lblHeadBlank"
            Me.lblHeadBlank.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch" & _
                "ar-set: 1"
            Me.lblHeadBlank.Text = " Description"
            Me.lblHeadBlank.Top = 2.698!
            Me.lblHeadBlank.Width = 3.4375!
            '
            'Label7
            '
            Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label7.Height = 0.15625!
            Me.Label7.HyperLink = Nothing
            Me.Label7.Left = 6.125!
            Me.Label7.Name = "Label7"
            Me.Label7.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch" & _
                "ar-set: 1"
            Me.Label7.Text = " Amount"
            Me.Label7.Top = 2.698!
            Me.Label7.Width = 1.34375!
            '
            'Label22
            '
            Me.Label22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label22.Height = 0.15625!
            Me.Label22.HyperLink = Nothing
            Me.Label22.Left = 3.65625!
            Me.Label22.Name = "Label22"
            Me.Label22.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch" & _
                "ar-set: 1"
            Me.Label22.Text = "Quantity"
            Me.Label22.Top = 2.698!
            Me.Label22.Width = 0.65625!
            '
            'Label23
            '
            Me.Label23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label23.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label23.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label23.Height = 0.15625!
            Me.Label23.HyperLink = Nothing
            Me.Label23.Left = 4.3125!
            Me.Label23.Name = "Label23"
            Me.Label23.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch" & _
                "ar-set: 1"
            Me.Label23.Text = Nothing
            Me.Label23.Top = 2.698!
            Me.Label23.Width = 0.75!
            '
            'Label24
            '
            Me.Label24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label24.Height = 0.15625!
            Me.Label24.HyperLink = Nothing
            Me.Label24.Left = 5.0625!
            Me.Label24.Name = "Label24"
            Me.Label24.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch" & _
                "ar-set: 1"
            Me.Label24.Text = "Unit Cost"
            Me.Label24.Top = 2.698!
            Me.Label24.Width = 1.0625!
            '
            'txtCompanyName
            '
            Me.txtCompanyName.DataField = "CompanyName"
            Me.txtCompanyName.Height = 0.1875!
            Me.txtCompanyName.Left = 4.9375!
            Me.txtCompanyName.Name = "txtCompanyName"
            Me.txtCompanyName.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtCompanyName.Text = Nothing
            Me.txtCompanyName.Top = 0.34375!
            Me.txtCompanyName.Width = 2.5!
            '
            'txtAddress
            '
            Me.txtAddress.CanShrink = True
            Me.txtAddress.Height = 0.75!
            Me.txtAddress.Left = 4.9375!
            Me.txtAddress.Name = "txtAddress"
            Me.txtAddress.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtAddress.Text = Nothing
            Me.txtAddress.Top = 0.53125!
            Me.txtAddress.Width = 2.5!
            '
            'txtPOAddress
            '
            Me.txtPOAddress.CanShrink = True
            Me.txtPOAddress.Height = 0.5625!
            Me.txtPOAddress.Left = 0.0625!
            Me.txtPOAddress.Name = "txtPOAddress"
            Me.txtPOAddress.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtPOAddress.Text = Nothing
            Me.txtPOAddress.Top = 1.65625!
            Me.txtPOAddress.Width = 3.5935!
            '
            'Field16
            '
            Me.Field16.CanShrink = True
            Me.Field16.DataField = "vCompanyName"
            Me.Field16.Height = 0.1875!
            Me.Field16.Left = 0.0625!
            Me.Field16.Name = "Field16"
            Me.Field16.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field16.Text = Nothing
            Me.Field16.Top = 1.46875!
            Me.Field16.Width = 3.5935!
            '
            'Field3
            '
            Me.Field3.DataField = "QuoteNumber"
            Me.Field3.Height = 0.1875!
            Me.Field3.Left = 6.031!
            Me.Field3.Name = "Field3"
            Me.Field3.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field3.Text = Nothing
            Me.Field3.Top = 1.437!
            Me.Field3.Width = 1.34375!
            '
            'Field4
            '
            Me.Field4.DataField = "DueDate"
            Me.Field4.Height = 0.1875!
            Me.Field4.Left = 6.03125!
            Me.Field4.Name = "Field4"
            Me.Field4.OutputFormat = "d"
            Me.Field4.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field4.Text = Nothing
            Me.Field4.Top = 1.6245!
            Me.Field4.Width = 1.34375!
            '
            'Label2
            '
            Me.Label2.Height = 0.1875!
            Me.Label2.HyperLink = Nothing
            Me.Label2.Left = 4.93725!
            Me.Label2.Name = "Label2"
            Me.Label2.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.Label2.Text = "Request Number"
            Me.Label2.Top = 1.437!
            Me.Label2.Width = 1.0625!
            '
            'Label8
            '
            Me.Label8.Height = 0.1875!
            Me.Label8.HyperLink = Nothing
            Me.Label8.Left = 4.93725!
            Me.Label8.Name = "Label8"
            Me.Label8.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label8.Text = "Due Date"
            Me.Label8.Top = 1.6245!
            Me.Label8.Width = 1.0625!
            '
            'Label9
            '
            Me.Label9.Height = 0.1875!
            Me.Label9.HyperLink = Nothing
            Me.Label9.Left = 4.93725!
            Me.Label9.Name = "Label9"
            Me.Label9.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label9.Text = "Quote Date"
            Me.Label9.Top = 1.812!
            Me.Label9.Width = 1.0625!
            '
            'Image1
            '
            Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.Image1.Height = 0.875!
            Me.Image1.HyperLink = Nothing
            Me.Image1.ImageBytes = Nothing
            Me.Image1.Left = 0.0!
            Me.Image1.LineColor = System.Drawing.Color.Black
            Me.Image1.LineWeight = 1.0!
            Me.Image1.Name = "Image1"
            Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
            Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
            Me.Image1.Top = 0.0!
            Me.Image1.Width = 4.4375!
            '
            'lblTopLabel
            '
            Me.lblTopLabel.Height = 0.3125!
            Me.lblTopLabel.Left = 5.65625!
            Me.lblTopLabel.Name = "lblTopLabel"
            Me.lblTopLabel.Style = "background-color: rgb(255,255,255); font-size: 18pt; font-weight: bold; text-alig" & _
                "n: right; ddo-char-set: 1"
            Me.lblTopLabel.Text = "Vendor Quote"
            Me.lblTopLabel.Top = 0.0!
            Me.lblTopLabel.Width = 1.78125!
            '
            'txtSpecialInstructions
            '
            Me.txtSpecialInstructions.CanShrink = True
            Me.txtSpecialInstructions.DataField = "Description"
            Me.txtSpecialInstructions.Height = 0.0625!
            Me.txtSpecialInstructions.Left = 0.0625!
            Me.txtSpecialInstructions.Name = "txtSpecialInstructions"
            Me.txtSpecialInstructions.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtSpecialInstructions.Text = Nothing
            Me.txtSpecialInstructions.Top = 2.25!
            Me.txtSpecialInstructions.Width = 7.4065!
            '
            'Label26
            '
            Me.Label26.Height = 0.1875!
            Me.Label26.HyperLink = Nothing
            Me.Label26.Left = 0.0625!
            Me.Label26.Name = "Label26"
            Me.Label26.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
            Me.Label26.Text = "Vendor:"
            Me.Label26.Top = 1.28125!
            Me.Label26.Width = 0.5625!
            '
            'Label27
            '
            Me.Label27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Height = 0.15625!
            Me.Label27.HyperLink = Nothing
            Me.Label27.Left = 0.0!
            Me.Label27.Name = "Label27"
            Me.Label27.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch" & _
                "ar-set: 1"
            Me.Label27.Text = "Line"
            Me.Label27.Top = 2.698!
            Me.Label27.Width = 0.625!
            '
            'CFHeaderReport
            '
            Me.CFHeaderReport.CloseBorder = False
            Me.CFHeaderReport.Height = 0.0625!
            Me.CFHeaderReport.Left = 0.0625!
            Me.CFHeaderReport.Name = "CFHeaderReport"
            Me.CFHeaderReport.Report = Nothing
            Me.CFHeaderReport.Top = 2.34375!
            Me.CFHeaderReport.Width = 7.4065!
            '
            'Label1
            '
            Me.Label1.DataField = ""
            Me.Label1.Height = 0.188!
            Me.Label1.HyperLink = Nothing
            Me.Label1.Left = 0.062!
            Me.Label1.Name = "Label1"
            Me.Label1.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
            Me.Label1.Text = "Project:"
            Me.Label1.Top = 2.458!
            Me.Label1.Width = 0.511!
            '
            'Field2
            '
            Me.Field2.DataField = "ProjectNameNumber"
            Me.Field2.Height = 0.1875!
            Me.Field2.Left = 0.573!
            Me.Field2.Name = "Field2"
            Me.Field2.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.Field2.Text = Nothing
            Me.Field2.Top = 2.458!
            Me.Field2.Width = 6.802001!
            '
            'POFooter
            '
            Me.POFooter.CanShrink = True
            Me.POFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label30, Me.Field30, Me.Line1, Me.srSpec})
            Me.POFooter.Height = 0.6041667!
            Me.POFooter.Name = "POFooter"
            Me.POFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            '
            'Label30
            '
            Me.Label30.Height = 0.1875!
            Me.Label30.HyperLink = Nothing
            Me.Label30.Left = 4.8125!
            Me.Label30.Name = "Label30"
            Me.Label30.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.Label30.Text = "Total :"
            Me.Label30.Top = 0.15625!
            Me.Label30.Width = 1.03125!
            '
            'Field30
            '
            Me.Field30.DataField = "TotalCost"
            Me.Field30.Height = 0.18775!
            Me.Field30.Left = 5.875!
            Me.Field30.Name = "Field30"
            Me.Field30.OutputFormat = "n"
            Me.Field30.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Field30.SummaryGroup = "POHeader"
            Me.Field30.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.Field30.Text = Nothing
            Me.Field30.Top = 0.15625!
            Me.Field30.Width = 1.59375!
            '
            'Line1
            '
            Me.Line1.Height = 0.0!
            Me.Line1.Left = 5.875!
            Me.Line1.LineWeight = 1.0!
            Me.Line1.Name = "Line1"
            Me.Line1.Top = 0.09375!
            Me.Line1.Width = 1.5625!
            Me.Line1.X1 = 5.875!
            Me.Line1.X2 = 7.4375!
            Me.Line1.Y1 = 0.09375!
            Me.Line1.Y2 = 0.09375!
            '
            'srSpec
            '
            Me.srSpec.CloseBorder = False
            Me.srSpec.Height = 0.08333334!
            Me.srSpec.Left = 0.025!
            Me.srSpec.Name = "srSpec"
            Me.srSpec.Report = Nothing
            Me.srSpec.Top = 0.44!
            Me.srSpec.Width = 7.427083!
            '
            'OleDBDataSource1
            '
            OleDBDataSource1.ConnectionString = ""
            OleDBDataSource1.SQL = ""
            '
            'rptQuoteReply
            '
            Me.DataSource = OleDBDataSource1
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 7.477083!
            Me.Sections.Add(Me.ReportHeader)
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.PONumberHeader)
            Me.Sections.Add(Me.POHeader)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.POFooter)
            Me.Sections.Add(Me.PONumberFooter)
            Me.Sections.Add(Me.PageFooter)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
                        "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" & _
                        "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
                        "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field18, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field27, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtLongDescription, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label22, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label24, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label27, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label30, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field30, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub
#End Region


        ''' <summary>
        ''' Runs once per item row, before that row is laid out.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
            Dim rpt As New rptDetailCF

            ' A null key becomes 0, and any key of zero or below hides the subreport for this row.
            ' A new rptDetailCF is built per row, so rows never share a data source.
            If m.OverrideNull(Me.Fields("DetailCustomFieldKey").Value, 0L) > 0 Then
                ' GetCF receives the same null-converted key that was just tested.
                Dim dv As DataView = GetCF(m.OverrideNull(Me.Fields("DetailCustomFieldKey").Value, 0L))
                rpt.DataSource = dv
                CFDetailReport.Report = rpt
                CFDetailReport.Visible = True
            Else
                CFDetailReport.Visible = False
            End If
            ' Comments are restacked directly under the long description, and the custom field
            ' subreport under the comments, on every row, so the designer Top values don't fix
            ' their position.
            txtComments.Top = txtLongDescription.Top + txtLongDescription.Height
            ' With the designer sizes, txtComments moves to 0.315 + 0.15625 = 0.47125, and the
            ' subreport to 0.47125 + 0.15625 = 0.6275.
            CFDetailReport.Top = txtComments.Top + txtComments.Height
        End Sub

        ''' <summary>
        ''' Runs for each QuoteReplyKey group, and again wherever the header repeats on a new page.
        ''' </summary>
        Private Sub POHeader_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles POHeader.Format
            ' Created on every header format, even when the subreport ends up hidden.
            Dim rpt As New rptDetailCF
            Try


                ' Any failure while formatting either address is ignored, and the custom field and
                ' project steps below still run.
                txtAddress.Text = formatAddress(Me.Fields("Address1").Value, Me.Fields("Address2").Value, Me.Fields("Address3").Value, _
                                            Me.Fields("City").Value, Me.Fields("State").Value, Me.Fields("PostalCode").Value, "")

                ' The vendor block uses the v-prefixed fields. Both calls pass the same empty
                ' final argument.
                txtPOAddress.Text = formatAddress(Me.Fields("vAddress1").Value, Me.Fields("vAddress2").Value, Me.Fields("vAddress3").Value, _
                                              Me.Fields("vCity").Value, Me.Fields("vState").Value, Me.Fields("vPostalCode").Value, "")

            Catch
            End Try

            ' This follows the same rule as the detail rows: a null key or a key of zero or below
            ' hides the header custom-field subreport.
            If m.OverrideNull(Me.Fields("CustomFieldKey").Value, 0L) > 0 Then
                ' The check above guarantees the key is a positive value at this point.
                Dim dv As DataView = GetCF(Me.Fields("CustomFieldKey").Value)
                rpt.DataSource = dv
                CFHeaderReport.Report = rpt
                CFHeaderReport.Visible = True
            Else
                CFHeaderReport.Visible = False
            End If
            ' A new Functions instance is created per header, so the preference is read again for
            ' every quote reply.
            Dim f As New GALTEVIO.Framework.Functions

            ' The preference is looked up per company using the key passed to the constructor.
            Dim bShowProjectNumber As Boolean = f.GetPreference(mCompanyKey, "RFQShowProjectNumber")

            ' With the preference off, both controls are hidden whatever ProjectNameNumber holds.
            If Not bShowProjectNumber Then
                Me.Label1.Visible = False
                Me.Field2.Visible = False
            Else
                ' The project line shows only when the preference is on and the bound text is at
                ' least 4 characters long. Shorter text, including empty, hides both the label and
                ' the value.
                If Len(Field2.Text) < 4 Then
                    ' For example, "P12" has length 3 and is hidden, while "P-1001" has length 6
                    ' and is shown. Text that is Nothing has Len 0, so it is hidden too.
                    Me.Label1.Visible = False
                    Me.Field2.Visible = False
                Else
                    ' The same control instances serve every header, so visibility is set back to
                    ' True here. Otherwise a group hidden earlier would leave them hidden.
                    Me.Label1.Visible = True
                    Me.Field2.Visible = True
                    ' String key 37331 matches the S_37331 entry in the constructor's language
                    ' map.
                    Label1.Text = localize("|37331|Project:|")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the custom field data for one field set key, requested with print mode 1.
        ''' </summary>
        Private Function GetCF(ByVal lCustomFieldKey As Long) As DataView
            ' A new DAL per call keeps one field set's parameters out of another call.
            Dim dal As New GALTEVIO.Framework.DAL
            dal.AddParameter("@ObjectFieldSetKey", lCustomFieldKey)
            ' The print mode is sent as a Long, the same type as the key.
            dal.AddParameter("@PrintMode", 1L)
            Return dal.ExecuteDataView("spCF_GetFieldData")
        End Function

        ''' <summary>
        ''' Lists the spec sheets linked to this quote under entity "Est". The footer forces a new
        ''' page after each quote, and any error hides srSpec.
        ''' </summary>
        Private Sub POFooter_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles POFooter.Format
            ' A new spec subreport is created for each footer, so each quote reply gets its own
            ' data source.
            Dim f As New rptSpecSheetSub
            Dim dal As New GALTEVIO.Framework.DAL

            Try
                dal.RemoveParameters()
                ' A null QuoteKey is sent as 0.
                dal.AddParameter("@EntityKey", m.OverrideNull(Me.Fields("QuoteKey").Value, 0L))
                dal.AddParameter("@Entity", "Est")

                ' The query runs first. Its DataView is used only when the DAL reports Populated
                ' afterward.
                Dim dv As DataView = dal.ExecuteDataView("spRptSpecSheetLinkList")

                ' The spec subreport is shown only when the query populated the DAL. Otherwise it
                ' is hidden.
                If dal.Populated Then
                    ' The old subreport is cleared before the new one is attached, so no earlier
                    ' quote's sheets are reused.
                    srSpec.Report = Nothing
                    f.DataSource = dv
                    ' Both settings are applied before the report is attached to srSpec.
                    f.specPageBreak = False
                    f.printFormat = True
                    srSpec.Report = f
                    srSpec.Visible = True
                Else
                    srSpec.Visible = False
                End If
            Catch ex As Exception
                ' On any error the attached report is also released, so no sheet list from an
                ' earlier reply stays linked.
                srSpec.Report = Nothing
                srSpec.Visible = False
            End Try
        End Sub
    End Class
End Namespace
