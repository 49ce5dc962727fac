Imports System.Drawing
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
    Partial Public Class rptPurchaseOrder
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        Private WithEvents CompanyMediaUserHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents PONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents CompanyMediaUserFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        Private boxPOHeader As GrapeCity.ActiveReports.SectionReportModel.Shape = Nothing
        Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
        Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtRevision As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDelivery1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDelivery2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDelivery3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDelivery4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDeliveryInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblDelivery As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private CFHeaderReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        Private txtHeaderText As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblHeadBlank As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label21 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label22 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label23 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label24 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label27 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label28 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtQty As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnitCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private CFDetailReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        Private lblPOSubtotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtPOSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtSalesTaxDescription1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtSalesTaxAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblSalesTaxSubtotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtSalesTaxSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtSalesTaxDescription2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtSalesTaxAmount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblPOTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtPOTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtFooterText As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtAcceptedBy As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtApprovedBy As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        Private lblPage2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblPage4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblPage1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblPage3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptPurchaseOrder))
            Dim oleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
            Me.txtSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtQty = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtUnitCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.CFDetailReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport
            Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
            Me.lblPage2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblPage4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblPage1 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblPage3 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.CompanyMediaUserHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.CompanyMediaUserFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.PONumberHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.boxPOHeader = New GrapeCity.ActiveReports.SectionReportModel.Shape
            Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.txtPOAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture
            Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtRevision = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblDescription = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.txtEmailOrderedBy = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblEmail = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblRevision = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.PONumberFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.POHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.txtSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtDelivery1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtDelivery2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtDelivery3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtDelivery4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtDeliveryInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblDelivery = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.CFHeaderReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport
            Me.txtHeaderText = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.POFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.lblPOSubtotal = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.txtPOSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtSalesTaxDescription1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtSalesTaxAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblSalesTaxSubtotal = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.txtSalesTaxSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtSalesTaxDescription2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtSalesTaxAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.lblPOTotal = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.txtPOTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtFooterText = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtAcceptedBy = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtApprovedBy = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.srSpec = New GrapeCity.ActiveReports.SectionReportModel.SubReport
            Me.txtFooterTextBelow = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.srVoucherApplied = New GrapeCity.ActiveReports.SectionReportModel.SubReport
            Me.txtVendorContactName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtApprovedByName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.linAcceptedDate = New GrapeCity.ActiveReports.SectionReportModel.Line
            Me.linApprovedDate = New GrapeCity.ActiveReports.SectionReportModel.Line
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.lblHeadBlank = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label21 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label24 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.lblProject = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.txtProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.Label28 = New GrapeCity.ActiveReports.SectionReportModel.Label
            Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtQty, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtUnitCost, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field27, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtRevision, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblDescription, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtEmailOrderedBy, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblEmail, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblRevision, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDelivery1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDelivery2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDelivery3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDelivery4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDeliveryInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblDelivery, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblSpecialInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtHeaderText, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPOSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPOSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtSalesTaxDescription1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtSalesTaxAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtSalesTaxDescription2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtSalesTaxAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPOTotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPOTotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtFooterText, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAcceptedBy, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtApprovedBy, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtFooterTextBelow, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtVendorContactName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtApprovedByName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label21, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label22, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label24, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label27, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblProject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtProject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label28, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSubject, Me.Field10, Me.txtComments, Me.Field17, Me.txtQty, Me.Field19, Me.txtUnitCost, Me.Field27, Me.CFDetailReport, Me.txtTask})
            Me.Detail.Height = 0.6756945!
            Me.Detail.Name = "Detail"
            '
            'txtSubject
            '
            Me.txtSubject.DataField = "ProjectNumber"
            Me.txtSubject.Height = 0.15625!
            Me.txtSubject.Left = 3.3125!
            Me.txtSubject.Name = "txtSubject"
            Me.txtSubject.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtSubject.Text = Nothing
            Me.txtSubject.Top = 0.03125!
            Me.txtSubject.Width = 0.90625!
            '
            'Field10
            '
            Me.Field10.DataField = "TotalCost"
            Me.Field10.Height = 0.15625!
            Me.Field10.Left = 6.46875!
            Me.Field10.Name = "Field10"
            Me.Field10.OutputFormat = resources.GetString("Field10.OutputFormat")
            Me.Field10.Style = "font-size: 9pt; text-align: right; ddo-char-set: 1"
            Me.Field10.Text = Nothing
            Me.Field10.Top = 0.03125!
            Me.Field10.Width = 0.96875!
            '
            'txtComments
            '
            Me.txtComments.CanShrink = True
            Me.txtComments.DataField = "LongDescription"
            Me.txtComments.Height = 0.15625!
            Me.txtComments.Left = 0.594!
            Me.txtComments.Name = "txtComments"
            Me.txtComments.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtComments.Text = Nothing
            Me.txtComments.Top = 0.21875!
            Me.txtComments.Width = 6.843501!
            '
            'Field17
            '
            Me.Field17.DataField = "ShortDescription"
            Me.Field17.Height = 0.15625!
            Me.Field17.Left = 0.59375!
            Me.Field17.Name = "Field17"
            Me.Field17.OutputFormat = resources.GetString("Field17.OutputFormat")
            Me.Field17.Style = "font-size: 9pt; text-align: left; ddo-char-set: 1"
            Me.Field17.Text = Nothing
            Me.Field17.Top = 0.03125!
            Me.Field17.Width = 2.6875!
            '
            'txtQty
            '
            Me.txtQty.DataField = "Quantity"
            Me.txtQty.Height = 0.15625!
            Me.txtQty.Left = 4.25!
            Me.txtQty.Name = "txtQty"
            Me.txtQty.Style = "font-size: 9pt; text-align: right; ddo-char-set: 1"
            Me.txtQty.Text = Nothing
            Me.txtQty.Top = 0.03125!
            Me.txtQty.Width = 0.625!
            '
            'Field19
            '
            Me.Field19.DataField = "UnitDescription"
            Me.Field19.Height = 0.15625!
            Me.Field19.Left = 5.71875!
            Me.Field19.Name = "Field19"
            Me.Field19.Style = "font-size: 9pt; text-align: center; ddo-char-set: 1"
            Me.Field19.Text = Nothing
            Me.Field19.Top = 0.03125!
            Me.Field19.Width = 0.71875!
            '
            'txtUnitCost
            '
            Me.txtUnitCost.DataField = "UnitCost"
            Me.txtUnitCost.Height = 0.15625!
            Me.txtUnitCost.Left = 4.90625!
            Me.txtUnitCost.Name = "txtUnitCost"
            Me.txtUnitCost.OutputFormat = resources.GetString("txtUnitCost.OutputFormat")
            Me.txtUnitCost.Style = "font-size: 9pt; text-align: right; ddo-char-set: 1"
            Me.txtUnitCost.Text = Nothing
            Me.txtUnitCost.Top = 0.03125!
            Me.txtUnitCost.Width = 0.78125!
            '
            'Field27
            '
            Me.Field27.DataField = "LineNumber"
            Me.Field27.Height = 0.15625!
            Me.Field27.Left = 0.0!
            Me.Field27.Name = "Field27"
            Me.Field27.Style = "font-size: 9pt; text-align: center; ddo-char-set: 1"
            Me.Field27.Text = Nothing
            Me.Field27.Top = 0.03125!
            Me.Field27.Width = 0.5625!
            '
            'CFDetailReport
            '
            Me.CFDetailReport.CloseBorder = False
            Me.CFDetailReport.Height = 0.1875!
            Me.CFDetailReport.Left = 0.594!
            Me.CFDetailReport.Name = "CFDetailReport"
            Me.CFDetailReport.Report = Nothing
            Me.CFDetailReport.Top = 0.375!
            Me.CFDetailReport.Width = 6.844!
            '
            'txtTask
            '
            Me.txtTask.CanShrink = True
            Me.txtTask.Height = 0.0!
            Me.txtTask.Left = 0.5930001!
            Me.txtTask.Name = "txtTask"
            Me.txtTask.Style = "font-size: 9pt"
            Me.txtTask.Text = Nothing
            Me.txtTask.Top = 0.2!
            Me.txtTask.Width = 6.844!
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
            Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblPage2, Me.lblPage4, Me.lblPage1, Me.lblPage3})
            Me.PageFooter.Height = 0.2388889!
            Me.PageFooter.Name = "PageFooter"
            '
            'lblPage2
            '
            Me.lblPage2.Height = 0.15!
            Me.lblPage2.Left = 5.5!
            Me.lblPage2.Name = "lblPage2"
            Me.lblPage2.Style = "font-size: 9pt; text-align: right; vertical-align: middle"
            Me.lblPage2.SummaryGroup = "PONumberHeader"
            Me.lblPage2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.lblPage2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.lblPage2.Text = "#"
            Me.lblPage2.Top = 0.063!
            Me.lblPage2.Width = 0.6875!
            '
            'lblPage4
            '
            Me.lblPage4.Height = 0.15!
            Me.lblPage4.Left = 6.5!
            Me.lblPage4.Name = "lblPage4"
            Me.lblPage4.Style = "font-size: 9pt; vertical-align: middle"
            Me.lblPage4.SummaryGroup = "PONumberHeader"
            Me.lblPage4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.lblPage4.Text = "m"
            Me.lblPage4.Top = 0.063!
            Me.lblPage4.Width = 0.9375!
            '
            'lblPage1
            '
            Me.lblPage1.Height = 0.17!
            Me.lblPage1.HyperLink = Nothing
            Me.lblPage1.Left = 5.125!
            Me.lblPage1.Name = "lblPage1"
            Me.lblPage1.Style = "font-size: 9pt; text-align: right; vertical-align: middle"
            Me.lblPage1.Text = "Page:"
            Me.lblPage1.Top = 0.078!
            Me.lblPage1.Width = 0.375!
            '
            'lblPage3
            '
            Me.lblPage3.Height = 0.15!
            Me.lblPage3.HyperLink = Nothing
            Me.lblPage3.Left = 6.25!
            Me.lblPage3.Name = "lblPage3"
            Me.lblPage3.Style = "font-size: 9pt; vertical-align: middle"
            Me.lblPage3.Text = "Of"
            Me.lblPage3.Top = 0.078!
            Me.lblPage3.Width = 0.1875!
            '
            'CompanyMediaUserHeader
            '
            Me.CompanyMediaUserHeader.DataField = "PurchaseOrderNumber"
            Me.CompanyMediaUserHeader.Height = 0.0!
            Me.CompanyMediaUserHeader.Name = "CompanyMediaUserHeader"
            '
            'CompanyMediaUserFooter
            '
            Me.CompanyMediaUserFooter.Height = 0.0!
            Me.CompanyMediaUserFooter.Name = "CompanyMediaUserFooter"
            '
            'PONumberHeader
            '
            Me.PONumberHeader.CanShrink = True
            Me.PONumberHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.boxPOHeader, Me.txtCompanyName, Me.txtAddress, Me.Label20, Me.txtPOAddress, Me.Field16, Me.Field2, Me.Field3, Me.Field4, Me.Field5, Me.Label1, Me.Label2, Me.Label8, Me.Label9, Me.Image1, Me.lblTopLabel, Me.txtRevision, Me.Label26, Me.txtDescription, Me.lblDescription, Me.txtEmailOrderedBy, Me.lblEmail, Me.lblRevision})
            Me.PONumberHeader.DataField = "UserKey"
            Me.PONumberHeader.Height = 2.770833!
            Me.PONumberHeader.Name = "PONumberHeader"
            '
            'boxPOHeader
            '
            Me.boxPOHeader.Height = 1.25!
            Me.boxPOHeader.Left = 4.099!
            Me.boxPOHeader.Name = "boxPOHeader"
            Me.boxPOHeader.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(CType(9.999999!, System.Nullable(Of Single)), Nothing, Nothing, Nothing, Nothing)
            Me.boxPOHeader.Top = 1.282!
            Me.boxPOHeader.Width = 3.328001!
            '
            'txtCompanyName
            '
            Me.txtCompanyName.DataField = "CompanyName"
            Me.txtCompanyName.Height = 0.1875!
            Me.txtCompanyName.Left = 4.875!
            Me.txtCompanyName.Name = "txtCompanyName"
            Me.txtCompanyName.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtCompanyName.Text = Nothing
            Me.txtCompanyName.Top = 0.34375!
            Me.txtCompanyName.Width = 2.5625!
            '
            'txtAddress
            '
            Me.txtAddress.CanShrink = True
            Me.txtAddress.Height = 0.59375!
            Me.txtAddress.Left = 4.875!
            Me.txtAddress.Name = "txtAddress"
            Me.txtAddress.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtAddress.Text = Nothing
            Me.txtAddress.Top = 0.56225!
            Me.txtAddress.Width = 2.5625!
            '
            'Label20
            '
            Me.Label20.Height = 0.1875!
            Me.Label20.HyperLink = Nothing
            Me.Label20.Left = 4.255!
            Me.Label20.Name = "Label20"
            Me.Label20.Style = "font-size: 9pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.Label20.Text = "From:"
            Me.Label20.Top = 0.344!
            Me.Label20.Width = 0.5310002!
            '
            'txtPOAddress
            '
            Me.txtPOAddress.CanShrink = True
            Me.txtPOAddress.Height = 0.5625!
            Me.txtPOAddress.Left = 0.0625!
            Me.txtPOAddress.Name = "txtPOAddress"
            Me.txtPOAddress.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtPOAddress.Text = Nothing
            Me.txtPOAddress.Top = 1.53125!
            Me.txtPOAddress.Width = 3.3125!
            '
            'Field16
            '
            Me.Field16.CanShrink = True
            Me.Field16.DataField = "VendorName"
            Me.Field16.Height = 0.1875!
            Me.Field16.Left = 0.0625!
            Me.Field16.Name = "Field16"
            Me.Field16.Style = "font-size: 9pt; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
            Me.Field16.Text = Nothing
            Me.Field16.Top = 1.34375!
            Me.Field16.Width = 3.3125!
            '
            'Field2
            '
            Me.Field2.DataField = "PurchaseOrderNumber"
            Me.Field2.Height = 0.1875!
            Me.Field2.Left = 5.193!
            Me.Field2.Name = "Field2"
            Me.Field2.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
            Me.Field2.Text = Nothing
            Me.Field2.Top = 1.344!
            Me.Field2.Width = 1.931!
            '
            'Field3
            '
            Me.Field3.DataField = "PODate"
            Me.Field3.Height = 0.1875!
            Me.Field3.Left = 5.193!
            Me.Field3.Name = "Field3"
            Me.Field3.OutputFormat = resources.GetString("Field3.OutputFormat")
            Me.Field3.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.Field3.Text = Nothing
            Me.Field3.Top = 1.531!
            Me.Field3.Width = 1.931!
            '
            'Field4
            '
            Me.Field4.DataField = "DueDate"
            Me.Field4.Height = 0.1875!
            Me.Field4.Left = 5.193!
            Me.Field4.Name = "Field4"
            Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
            Me.Field4.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.Field4.Text = Nothing
            Me.Field4.Top = 1.71875!
            Me.Field4.Width = 1.931!
            '
            'Field5
            '
            Me.Field5.DataField = "OrderedBy"
            Me.Field5.Height = 0.1875!
            Me.Field5.Left = 5.193!
            Me.Field5.Name = "Field5"
            Me.Field5.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.Field5.Text = Nothing
            Me.Field5.Top = 1.90625!
            Me.Field5.Width = 2.182001!
            '
            'Label1
            '
            Me.Label1.Height = 0.1875!
            Me.Label1.HyperLink = Nothing
            Me.Label1.Left = 4.255!
            Me.Label1.Name = "Label1"
            Me.Label1.Style = "font-size: 9pt; font-weight: bold; text-align: left; ddo-char-set: 1"
            Me.Label1.Text = "PO Number"
            Me.Label1.Top = 1.344!
            Me.Label1.Width = 0.9380002!
            '
            'Label2
            '
            Me.Label2.Height = 0.1875!
            Me.Label2.HyperLink = Nothing
            Me.Label2.Left = 4.255!
            Me.Label2.Name = "Label2"
            Me.Label2.Style = "font-size: 9pt; text-align: left; ddo-char-set: 1"
            Me.Label2.Text = "Date Ordered"
            Me.Label2.Top = 1.53125!
            Me.Label2.Width = 0.9380002!
            '
            'Label8
            '
            Me.Label8.Height = 0.1875!
            Me.Label8.HyperLink = Nothing
            Me.Label8.Left = 4.255!
            Me.Label8.Name = "Label8"
            Me.Label8.Style = "font-size: 9pt; text-align: left; ddo-char-set: 1"
            Me.Label8.Text = "Due Date"
            Me.Label8.Top = 1.71875!
            Me.Label8.Width = 0.9375!
            '
            'Label9
            '
            Me.Label9.Height = 0.1875!
            Me.Label9.HyperLink = Nothing
            Me.Label9.Left = 4.255!
            Me.Label9.Name = "Label9"
            Me.Label9.Style = "font-size: 9pt; text-align: left; ddo-char-set: 1"
            Me.Label9.Text = "Ordered By"
            Me.Label9.Top = 1.90625!
            Me.Label9.Width = 0.9375!
            '
            'Image1
            '
            Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.Image1.Height = 1.0!
            Me.Image1.HyperLink = Nothing
            Me.Image1.ImageData = Nothing
            Me.Image1.Left = 0.0!
            Me.Image1.LineColor = System.Drawing.Color.Black
            Me.Image1.LineWeight = 1.0!
            Me.Image1.Name = "Image1"
            Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
            Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
            Me.Image1.Top = 0.0!
            Me.Image1.Width = 4.0!
            '
            'lblTopLabel
            '
            Me.lblTopLabel.Height = 0.3125!
            Me.lblTopLabel.Left = 5.21875!
            Me.lblTopLabel.Name = "lblTopLabel"
            Me.lblTopLabel.Style = "background-color: rgb(255,255,255); font-size: 18pt; font-weight: bold; text-align" & _
                ": right; ddo-char-set: 1"
            Me.lblTopLabel.Text = "Purchase Order"
            Me.lblTopLabel.Top = 0.0!
            Me.lblTopLabel.Width = 2.21875!
            '
            'txtRevision
            '
            Me.txtRevision.DataField = "Revision"
            Me.txtRevision.DistinctField = ""
            Me.txtRevision.Height = 0.1875!
            Me.txtRevision.Left = 5.193!
            Me.txtRevision.Name = "txtRevision"
            Me.txtRevision.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtRevision.SummaryGroup = ""
            Me.txtRevision.Text = Nothing
            Me.txtRevision.Top = 2.281!
            Me.txtRevision.Width = 1.46875!
            '
            'Label26
            '
            Me.Label26.Height = 0.1875!
            Me.Label26.HyperLink = Nothing
            Me.Label26.Left = 0.0625!
            Me.Label26.Name = "Label26"
            Me.Label26.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
            Me.Label26.Text = "To:"
            Me.Label26.Top = 1.15625!
            Me.Label26.Width = 0.375!
            '
            'txtDescription
            '
            Me.txtDescription.CanShrink = True
            Me.txtDescription.DataField = "Description"
            Me.txtDescription.Height = 0.167!
            Me.txtDescription.Left = 0.853!
            Me.txtDescription.Name = "txtDescription"
            Me.txtDescription.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtDescription.Text = Nothing
            Me.txtDescription.Top = 2.532!
            Me.txtDescription.Width = 6.52225!
            '
            'lblDescription
            '
            Me.lblDescription.Height = 0.167!
            Me.lblDescription.HyperLink = Nothing
            Me.lblDescription.Left = 0.0625!
            Me.lblDescription.Name = "lblDescription"
            Me.lblDescription.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
            Me.lblDescription.Text = "Description:"
            Me.lblDescription.Top = 2.532!
            Me.lblDescription.Width = 0.775!
            '
            'txtEmailOrderedBy
            '
            Me.txtEmailOrderedBy.DataField = "EmailOrderedBy"
            Me.txtEmailOrderedBy.Height = 0.1875!
            Me.txtEmailOrderedBy.Left = 5.193!
            Me.txtEmailOrderedBy.Name = "txtEmailOrderedBy"
            Me.txtEmailOrderedBy.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtEmailOrderedBy.Text = Nothing
            Me.txtEmailOrderedBy.Top = 2.094!
            Me.txtEmailOrderedBy.Width = 2.182001!
            '
            'lblEmail
            '
            Me.lblEmail.Height = 0.1875!
            Me.lblEmail.HyperLink = Nothing
            Me.lblEmail.Left = 4.255!
            Me.lblEmail.Name = "lblEmail"
            Me.lblEmail.Style = "font-size: 9pt; text-align: left; ddo-char-set: 1"
            Me.lblEmail.Text = "Email"
            Me.lblEmail.Top = 2.093!
            Me.lblEmail.Width = 0.9375!
            '
            'lblRevision
            '
            Me.lblRevision.DataField = ""
            Me.lblRevision.Height = 0.1875!
            Me.lblRevision.HyperLink = Nothing
            Me.lblRevision.Left = 4.255!
            Me.lblRevision.Name = "lblRevision"
            Me.lblRevision.Style = "font-size: 9pt; text-align: left; ddo-char-set: 1"
            Me.lblRevision.Text = "Revision"
            Me.lblRevision.Top = 2.281!
            Me.lblRevision.Width = 0.9375!
            '
            'PONumberFooter
            '
            Me.PONumberFooter.CanShrink = True
            Me.PONumberFooter.Height = 0.0!
            Me.PONumberFooter.Name = "PONumberFooter"
            Me.PONumberFooter.PrintAtBottom = True
            '
            'POHeader
            '
            Me.POHeader.CanShrink = True
            Me.POHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSpecialInstructions, Me.txtDelivery1, Me.txtDelivery2, Me.txtDelivery3, Me.txtDelivery4, Me.txtDeliveryInstructions, Me.lblDelivery, Me.lblSpecialInstructions, Me.CFHeaderReport, Me.txtHeaderText})
            Me.POHeader.DataField = "PurchaseOrderKey"
            Me.POHeader.Height = 1.46875!
            Me.POHeader.KeepTogether = True
            Me.POHeader.Name = "POHeader"
            '
            'txtSpecialInstructions
            '
            Me.txtSpecialInstructions.CanShrink = True
            Me.txtSpecialInstructions.DataField = "SpecialInstructions"
            Me.txtSpecialInstructions.Height = 0.0625!
            Me.txtSpecialInstructions.Left = 0.062!
            Me.txtSpecialInstructions.Name = "txtSpecialInstructions"
            Me.txtSpecialInstructions.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtSpecialInstructions.Text = Nothing
            Me.txtSpecialInstructions.Top = 1.219!
            Me.txtSpecialInstructions.Width = 7.40625!
            '
            'txtDelivery1
            '
            Me.txtDelivery1.CanShrink = True
            Me.txtDelivery1.DataField = "DeliverTo1"
            Me.txtDelivery1.Height = 0.1875!
            Me.txtDelivery1.Left = 0.062!
            Me.txtDelivery1.Name = "txtDelivery1"
            Me.txtDelivery1.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtDelivery1.Text = Nothing
            Me.txtDelivery1.Top = 0.1877501!
            Me.txtDelivery1.Width = 3.28125!
            '
            'txtDelivery2
            '
            Me.txtDelivery2.CanShrink = True
            Me.txtDelivery2.DataField = "DeliverTo2"
            Me.txtDelivery2.Height = 0.1875!
            Me.txtDelivery2.Left = 0.062!
            Me.txtDelivery2.Name = "txtDelivery2"
            Me.txtDelivery2.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtDelivery2.Text = Nothing
            Me.txtDelivery2.Top = 0.3752501!
            Me.txtDelivery2.Width = 3.28125!
            '
            'txtDelivery3
            '
            Me.txtDelivery3.CanShrink = True
            Me.txtDelivery3.DataField = "DeliverTo3"
            Me.txtDelivery3.Height = 0.1875!
            Me.txtDelivery3.Left = 0.062!
            Me.txtDelivery3.Name = "txtDelivery3"
            Me.txtDelivery3.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtDelivery3.Text = Nothing
            Me.txtDelivery3.Top = 0.5627501!
            Me.txtDelivery3.Width = 3.28125!
            '
            'txtDelivery4
            '
            Me.txtDelivery4.CanShrink = True
            Me.txtDelivery4.DataField = "DeliverTo4"
            Me.txtDelivery4.Height = 0.1875!
            Me.txtDelivery4.Left = 0.062!
            Me.txtDelivery4.Name = "txtDelivery4"
            Me.txtDelivery4.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtDelivery4.Text = Nothing
            Me.txtDelivery4.Top = 0.7502501!
            Me.txtDelivery4.Width = 3.28125!
            '
            'txtDeliveryInstructions
            '
            Me.txtDeliveryInstructions.CanShrink = True
            Me.txtDeliveryInstructions.DataField = "DeliveryInstructions"
            Me.txtDeliveryInstructions.Height = 0.0625!
            Me.txtDeliveryInstructions.Left = 0.062!
            Me.txtDeliveryInstructions.Name = "txtDeliveryInstructions"
            Me.txtDeliveryInstructions.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtDeliveryInstructions.Text = Nothing
            Me.txtDeliveryInstructions.Top = 0.9690001!
            Me.txtDeliveryInstructions.Width = 7.375!
            '
            'lblDelivery
            '
            Me.lblDelivery.Height = 0.1875!
            Me.lblDelivery.HyperLink = Nothing
            Me.lblDelivery.Left = 0.0625!
            Me.lblDelivery.Name = "lblDelivery"
            Me.lblDelivery.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
            Me.lblDelivery.Text = "Delivery:"
            Me.lblDelivery.Top = 0.0002500713!
            Me.lblDelivery.Width = 0.90625!
            '
            'lblSpecialInstructions
            '
            Me.lblSpecialInstructions.Height = 0.1875!
            Me.lblSpecialInstructions.HyperLink = Nothing
            Me.lblSpecialInstructions.Left = 0.0625!
            Me.lblSpecialInstructions.Name = "lblSpecialInstructions"
            Me.lblSpecialInstructions.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
            Me.lblSpecialInstructions.Text = "Special Instructions:"
            Me.lblSpecialInstructions.Top = 1.0315!
            Me.lblSpecialInstructions.Width = 1.28125!
            '
            'CFHeaderReport
            '
            Me.CFHeaderReport.CloseBorder = False
            Me.CFHeaderReport.Height = 0.0625!
            Me.CFHeaderReport.Left = 0.062!
            Me.CFHeaderReport.Name = "CFHeaderReport"
            Me.CFHeaderReport.Report = Nothing
            Me.CFHeaderReport.Top = 1.31275!
            Me.CFHeaderReport.Width = 7.0625!
            '
            'txtHeaderText
            '
            Me.txtHeaderText.CanShrink = True
            Me.txtHeaderText.DataField = "HeaderText"
            Me.txtHeaderText.Height = 0.0625!
            Me.txtHeaderText.Left = 0.062!
            Me.txtHeaderText.Name = "txtHeaderText"
            Me.txtHeaderText.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtHeaderText.Text = Nothing
            Me.txtHeaderText.Top = 1.37525!
            Me.txtHeaderText.Width = 7.40625!
            '
            'POFooter
            '
            Me.POFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblPOSubtotal, Me.txtPOSubtotal, Me.txtSalesTaxDescription1, Me.txtSalesTaxAmount1, Me.lblSalesTaxSubtotal, Me.txtSalesTaxSubtotal, Me.txtSalesTaxDescription2, Me.txtSalesTaxAmount2, Me.lblPOTotal, Me.txtPOTotal, Me.txtFooterText, Me.txtAcceptedBy, Me.txtApprovedBy, Me.srSpec, Me.txtFooterTextBelow, Me.srVoucherApplied, Me.txtVendorContactName, Me.txtApprovedByName, Me.linAcceptedDate, Me.linApprovedDate})
            Me.POFooter.Height = 3.194917!
            Me.POFooter.Name = "POFooter"
            '
            'lblPOSubtotal
            '
            Me.lblPOSubtotal.Height = 0.1875!
            Me.lblPOSubtotal.HyperLink = Nothing
            Me.lblPOSubtotal.Left = 3.052083!
            Me.lblPOSubtotal.Name = "lblPOSubtotal"
            Me.lblPOSubtotal.Style = "font-size: 9pt; text-align: right; ddo-char-set: 1"
            Me.lblPOSubtotal.Text = "Purchase Order Subtotal"
            Me.lblPOSubtotal.Top = 0.15625!
            Me.lblPOSubtotal.Width = 3.041667!
            '
            'txtPOSubtotal
            '
            Me.txtPOSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtPOSubtotal.DataField = "TotalNonTaxAmount"
            Me.txtPOSubtotal.Height = 0.1875!
            Me.txtPOSubtotal.Left = 6.239583!
            Me.txtPOSubtotal.Name = "txtPOSubtotal"
            Me.txtPOSubtotal.OutputFormat = resources.GetString("txtPOSubtotal.OutputFormat")
            Me.txtPOSubtotal.Style = "font-size: 9pt; text-align: right; ddo-char-set: 1"
            Me.txtPOSubtotal.SummaryGroup = "POHeader"
            Me.txtPOSubtotal.Text = Nothing
            Me.txtPOSubtotal.Top = 0.1770833!
            Me.txtPOSubtotal.Width = 1.208333!
            '
            'txtSalesTaxDescription1
            '
            Me.txtSalesTaxDescription1.DataField = "SalesTaxDescription"
            Me.txtSalesTaxDescription1.Height = 0.1875!
            Me.txtSalesTaxDescription1.Left = 2.963542!
            Me.txtSalesTaxDescription1.Name = "txtSalesTaxDescription1"
            Me.txtSalesTaxDescription1.Style = "font-size: 9pt; text-align: right"
            Me.txtSalesTaxDescription1.Text = "Sales Tax"
            Me.txtSalesTaxDescription1.Top = 0.4166666!
            Me.txtSalesTaxDescription1.Width = 3.203125!
            '
            'txtSalesTaxAmount1
            '
            Me.txtSalesTaxAmount1.DataField = "SalesTax1Amount"
            Me.txtSalesTaxAmount1.Height = 0.1875!
            Me.txtSalesTaxAmount1.Left = 6.25!
            Me.txtSalesTaxAmount1.Name = "txtSalesTaxAmount1"
            Me.txtSalesTaxAmount1.OutputFormat = resources.GetString("txtSalesTaxAmount1.OutputFormat")
            Me.txtSalesTaxAmount1.Style = "font-size: 9pt; text-align: right"
            Me.txtSalesTaxAmount1.Text = Nothing
            Me.txtSalesTaxAmount1.Top = 0.4583334!
            Me.txtSalesTaxAmount1.Width = 1.177083!
            '
            'lblSalesTaxSubtotal
            '
            Me.lblSalesTaxSubtotal.Height = 0.1875!
            Me.lblSalesTaxSubtotal.HyperLink = Nothing
            Me.lblSalesTaxSubtotal.Left = 2.963542!
            Me.lblSalesTaxSubtotal.Name = "lblSalesTaxSubtotal"
            Me.lblSalesTaxSubtotal.Style = "font-size: 9pt; text-align: right"
            Me.lblSalesTaxSubtotal.Text = "Purchase Order Subtotal"
            Me.lblSalesTaxSubtotal.Top = 0.6041666!
            Me.lblSalesTaxSubtotal.Width = 3.203125!
            '
            'txtSalesTaxSubtotal
            '
            Me.txtSalesTaxSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtSalesTaxSubtotal.DataField = "TotalNonTaxAmount"
            Me.txtSalesTaxSubtotal.Height = 0.1875!
            Me.txtSalesTaxSubtotal.Left = 6.260417!
            Me.txtSalesTaxSubtotal.Name = "txtSalesTaxSubtotal"
            Me.txtSalesTaxSubtotal.OutputFormat = resources.GetString("txtSalesTaxSubtotal.OutputFormat")
            Me.txtSalesTaxSubtotal.Style = "font-size: 9pt; text-align: right"
            Me.txtSalesTaxSubtotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.None
            Me.txtSalesTaxSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.None
            Me.txtSalesTaxSubtotal.Text = Nothing
            Me.txtSalesTaxSubtotal.Top = 0.6354167!
            Me.txtSalesTaxSubtotal.Width = 1.166667!
            '
            'txtSalesTaxDescription2
            '
            Me.txtSalesTaxDescription2.DataField = "SalesTax2Description"
            Me.txtSalesTaxDescription2.Height = 0.1875!
            Me.txtSalesTaxDescription2.Left = 2.963542!
            Me.txtSalesTaxDescription2.Name = "txtSalesTaxDescription2"
            Me.txtSalesTaxDescription2.Style = "font-size: 9pt; text-align: right"
            Me.txtSalesTaxDescription2.Text = "SalesTaxDescription"
            Me.txtSalesTaxDescription2.Top = 0.7916667!
            Me.txtSalesTaxDescription2.Width = 3.203125!
            '
            'txtSalesTaxAmount2
            '
            Me.txtSalesTaxAmount2.DataField = "SalesTax2Amount"
            Me.txtSalesTaxAmount2.Height = 0.1875!
            Me.txtSalesTaxAmount2.Left = 6.25!
            Me.txtSalesTaxAmount2.Name = "txtSalesTaxAmount2"
            Me.txtSalesTaxAmount2.OutputFormat = resources.GetString("txtSalesTaxAmount2.OutputFormat")
            Me.txtSalesTaxAmount2.Style = "font-size: 9pt; text-align: right"
            Me.txtSalesTaxAmount2.Text = Nothing
            Me.txtSalesTaxAmount2.Top = 0.8333333!
            Me.txtSalesTaxAmount2.Width = 1.177083!
            '
            'lblPOTotal
            '
            Me.lblPOTotal.Height = 0.1875!
            Me.lblPOTotal.HyperLink = Nothing
            Me.lblPOTotal.Left = 2.963542!
            Me.lblPOTotal.Name = "lblPOTotal"
            Me.lblPOTotal.Style = "font-size: 9pt; text-align: right"
            Me.lblPOTotal.Text = "Purchase Order Total"
            Me.lblPOTotal.Top = 1.270833!
            Me.lblPOTotal.Width = 3.203125!
            '
            'txtPOTotal
            '
            Me.txtPOTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtPOTotal.CanShrink = True
            Me.txtPOTotal.DataField = "PurchaseOrderTotal"
            Me.txtPOTotal.Height = 0.1875!
            Me.txtPOTotal.Left = 6.25!
            Me.txtPOTotal.Name = "txtPOTotal"
            Me.txtPOTotal.OutputFormat = resources.GetString("txtPOTotal.OutputFormat")
            Me.txtPOTotal.Style = "font-size: 9pt; text-align: right"
            Me.txtPOTotal.Text = Nothing
            Me.txtPOTotal.Top = 1.302083!
            Me.txtPOTotal.Width = 1.177083!
            '
            'txtFooterText
            '
            Me.txtFooterText.CanShrink = True
            Me.txtFooterText.DataField = "FooterText"
            Me.txtFooterText.Height = 0.0625!
            Me.txtFooterText.Left = 0.115!
            Me.txtFooterText.Name = "txtFooterText"
            Me.txtFooterText.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtFooterText.Text = Nothing
            Me.txtFooterText.Top = 1.866!
            Me.txtFooterText.Width = 7.333417!
            '
            'txtAcceptedBy
            '
            Me.txtAcceptedBy.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtAcceptedBy.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAcceptedBy.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtAcceptedBy.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAcceptedBy.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtAcceptedBy.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAcceptedBy.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtAcceptedBy.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAcceptedBy.Height = 0.15625!
            Me.txtAcceptedBy.Left = 0.1045834!
            Me.txtAcceptedBy.Name = "txtAcceptedBy"
            Me.txtAcceptedBy.Style = "font-size: 9pt; text-align: center"
            Me.txtAcceptedBy.Text = "Accepted By"
            Me.txtAcceptedBy.Top = 2.0!
            Me.txtAcceptedBy.Width = 3.53125!
            '
            'txtApprovedBy
            '
            Me.txtApprovedBy.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtApprovedBy.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtApprovedBy.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtApprovedBy.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtApprovedBy.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtApprovedBy.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtApprovedBy.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtApprovedBy.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtApprovedBy.Height = 0.15625!
            Me.txtApprovedBy.Left = 3.760834!
            Me.txtApprovedBy.Name = "txtApprovedBy"
            Me.txtApprovedBy.Style = "font-size: 9pt; text-align: center"
            Me.txtApprovedBy.Text = "Approved By"
            Me.txtApprovedBy.Top = 2.0!
            Me.txtApprovedBy.Width = 3.53125!
            '
            'srSpec
            '
            Me.srSpec.CloseBorder = False
            Me.srSpec.Height = 0.08333334!
            Me.srSpec.Left = 0.062!
            Me.srSpec.Name = "srSpec"
            Me.srSpec.Report = Nothing
            Me.srSpec.Top = 2.891!
            Me.srSpec.Width = 7.391001!
            '
            'txtFooterTextBelow
            '
            Me.txtFooterTextBelow.CanShrink = True
            Me.txtFooterTextBelow.DataField = "FooterText"
            Me.txtFooterTextBelow.Height = 0.0625!
            Me.txtFooterTextBelow.Left = 0.078!
            Me.txtFooterTextBelow.Name = "txtFooterTextBelow"
            Me.txtFooterTextBelow.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtFooterTextBelow.Text = Nothing
            Me.txtFooterTextBelow.Top = 2.768!
            Me.txtFooterTextBelow.Visible = False
            Me.txtFooterTextBelow.Width = 7.375!
            '
            'srVoucherApplied
            '
            Me.srVoucherApplied.CloseBorder = False
            Me.srVoucherApplied.Height = 0.1875!
            Me.srVoucherApplied.Left = 0.437!
            Me.srVoucherApplied.Name = "srVoucherApplied"
            Me.srVoucherApplied.Report = Nothing
            Me.srVoucherApplied.Top = 1.611!
            Me.srVoucherApplied.Width = 6.999999!
            '
            'txtVendorContactName
            '
            Me.txtVendorContactName.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtVendorContactName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtVendorContactName.DataField = ""
            Me.txtVendorContactName.DistinctField = ""
            Me.txtVendorContactName.Height = 0.15625!
            Me.txtVendorContactName.Left = 0.12125!
            Me.txtVendorContactName.Name = "txtVendorContactName"
            Me.txtVendorContactName.Style = "font-size: 9pt"
            Me.txtVendorContactName.SummaryGroup = ""
            Me.txtVendorContactName.Text = "Vendor Contact Name"
            Me.txtVendorContactName.Top = 2.516!
            Me.txtVendorContactName.Width = 2.458333!
            '
            'txtApprovedByName
            '
            Me.txtApprovedByName.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtApprovedByName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtApprovedByName.DataField = ""
            Me.txtApprovedByName.DistinctField = ""
            Me.txtApprovedByName.Height = 0.15625!
            Me.txtApprovedByName.Left = 3.762917!
            Me.txtApprovedByName.Name = "txtApprovedByName"
            Me.txtApprovedByName.Style = "font-size: 9pt"
            Me.txtApprovedByName.SummaryGroup = ""
            Me.txtApprovedByName.Text = "Approved By Name"
            Me.txtApprovedByName.Top = 2.532667!
            Me.txtApprovedByName.Width = 2.458333!
            '
            'linAcceptedDate
            '
            Me.linAcceptedDate.Height = 0.0!
            Me.linAcceptedDate.Left = 2.665!
            Me.linAcceptedDate.LineWeight = 1.0!
            Me.linAcceptedDate.Name = "linAcceptedDate"
            Me.linAcceptedDate.Tag = ""
            Me.linAcceptedDate.Top = 2.516!
            Me.linAcceptedDate.Width = 0.938!
            Me.linAcceptedDate.X1 = 2.665!
            Me.linAcceptedDate.X2 = 3.603!
            Me.linAcceptedDate.Y1 = 2.516!
            Me.linAcceptedDate.Y2 = 2.516!
            '
            'linApprovedDate
            '
            Me.linApprovedDate.Height = 0.0!
            Me.linApprovedDate.Left = 6.307!
            Me.linApprovedDate.LineWeight = 1.0!
            Me.linApprovedDate.Name = "linApprovedDate"
            Me.linApprovedDate.Top = 2.533!
            Me.linApprovedDate.Width = 0.9379997!
            Me.linApprovedDate.X1 = 6.307!
            Me.linApprovedDate.X2 = 7.245!
            Me.linApprovedDate.Y1 = 2.533!
            Me.linApprovedDate.Y2 = 2.533!
            '
            'GroupHeader1
            '
            Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHeadBlank, Me.Label7, Me.Label21, Me.Label22, Me.Label23, Me.Label24, Me.Label27, Me.lblProject, Me.txtProject})
            Me.GroupHeader1.DataField = "PurchaseOrderKey"
            Me.GroupHeader1.Height = 0.4479167!
            Me.GroupHeader1.Name = "GroupHeader1"
            Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
            '
            'lblHeadBlank
            '
            Me.lblHeadBlank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHeadBlank.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHeadBlank.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHeadBlank.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHeadBlank.Height = 0.1875!
            Me.lblHeadBlank.HyperLink = Nothing
            Me.lblHeadBlank.Left = 0.594!
            Me.lblHeadBlank.Name = "lblHeadBlank"
            Me.lblHeadBlank.Style = "background-color: White; color: Black; font-size: 9pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.lblHeadBlank.Text = " Description"
            Me.lblHeadBlank.Top = 0.224!
            Me.lblHeadBlank.Width = 2.71875!
            '
            'Label7
            '
            Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label7.Height = 0.1875!
            Me.Label7.HyperLink = Nothing
            Me.Label7.Left = 6.469!
            Me.Label7.Name = "Label7"
            Me.Label7.Style = "background-color: White; color: Black; font-size: 9pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.Label7.Text = " Amount"
            Me.Label7.Top = 0.224!
            Me.Label7.Width = 0.96875!
            '
            'Label21
            '
            Me.Label21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label21.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label21.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label21.Height = 0.1875!
            Me.Label21.HyperLink = Nothing
            Me.Label21.Left = 3.31275!
            Me.Label21.Name = "Label21"
            Me.Label21.Style = "background-color: White; color: Black; font-size: 9pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.Label21.Text = "Project"
            Me.Label21.Top = 0.224!
            Me.Label21.Width = 0.9375!
            '
            'Label22
            '
            Me.Label22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label22.Height = 0.1875!
            Me.Label22.HyperLink = Nothing
            Me.Label22.Left = 4.25025!
            Me.Label22.Name = "Label22"
            Me.Label22.Style = "background-color: White; color: Black; font-size: 9pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.Label22.Text = "Quantity"
            Me.Label22.Top = 0.224!
            Me.Label22.Width = 0.65625!
            '
            'Label23
            '
            Me.Label23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label23.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label23.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label23.Height = 0.1875!
            Me.Label23.HyperLink = Nothing
            Me.Label23.Left = 5.719!
            Me.Label23.Name = "Label23"
            Me.Label23.Style = "background-color: White; color: Black; font-size: 9pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.Label23.Text = Nothing
            Me.Label23.Top = 0.224!
            Me.Label23.Width = 0.75!
            '
            'Label24
            '
            Me.Label24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label24.Height = 0.1875!
            Me.Label24.HyperLink = Nothing
            Me.Label24.Left = 4.9065!
            Me.Label24.Name = "Label24"
            Me.Label24.Style = "background-color: White; color: Black; font-size: 9pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.Label24.Text = "Unit Cost"
            Me.Label24.Top = 0.224!
            Me.Label24.Width = 0.8125!
            '
            'Label27
            '
            Me.Label27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Height = 0.1875!
            Me.Label27.HyperLink = Nothing
            Me.Label27.Left = 0.0002500415!
            Me.Label27.Name = "Label27"
            Me.Label27.Style = "background-color: White; color: Black; font-size: 9pt; text-align: center; vertic" & _
                "al-align: middle; ddo-char-set: 1"
            Me.Label27.Text = "Line"
            Me.Label27.Top = 0.224!
            Me.Label27.Width = 0.59375!
            '
            'lblProject
            '
            Me.lblProject.Height = 0.19!
            Me.lblProject.HyperLink = Nothing
            Me.lblProject.Left = 0.0625!
            Me.lblProject.Name = "lblProject"
            Me.lblProject.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
            Me.lblProject.Text = "Project:"
            Me.lblProject.Top = 0.0!
            Me.lblProject.Width = 0.5840001!
            '
            'txtProject
            '
            Me.txtProject.CanShrink = True
            Me.txtProject.DataField = "HeaderProject"
            Me.txtProject.Height = 0.19!
            Me.txtProject.Left = 0.6440001!
            Me.txtProject.Name = "txtProject"
            Me.txtProject.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.txtProject.Text = "txtProject"
            Me.txtProject.Top = 0.0!
            Me.txtProject.Width = 6.823!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Height = 0.0003333092!
            Me.GroupFooter1.Name = "GroupFooter1"
            '
            'GroupHeader2
            '
            Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label28})
            Me.GroupHeader2.Height = 1.239583!
            Me.GroupHeader2.Name = "GroupHeader2"
            Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
            Me.GroupHeader2.UnderlayNext = True
            '
            'Label28
            '
            Me.Label28.Height = 1.229167!
            Me.Label28.HyperLink = Nothing
            Me.Label28.Left = 0.125!
            Me.Label28.Name = "Label28"
            Me.Label28.Style = "color: Silver; font-size: 72pt; font-weight: bold; text-align: center"
            Me.Label28.Text = "DRAFT"
            Me.Label28.Top = 0.0!
            Me.Label28.Width = 6.895833!
            '
            'GroupFooter2
            '
            Me.GroupFooter2.Height = 0.0!
            Me.GroupFooter2.Name = "GroupFooter2"
            '
            'rptPurchaseOrder
            '
            Me.MasterReport = False
            oleDBDataSource1.ConnectionString = ""
            oleDBDataSource1.SQL = ""
            Me.DataSource = oleDBDataSource1
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 7.5!
            Me.Sections.Add(Me.ReportHeader)
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.CompanyMediaUserHeader)
            Me.Sections.Add(Me.PONumberHeader)
            Me.Sections.Add(Me.POHeader)
            Me.Sections.Add(Me.GroupHeader1)
            Me.Sections.Add(Me.GroupHeader2)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.GroupFooter2)
            Me.Sections.Add(Me.GroupFooter1)
            Me.Sections.Add(Me.POFooter)
            Me.Sections.Add(Me.PONumberFooter)
            Me.Sections.Add(Me.CompanyMediaUserFooter)
            Me.Sections.Add(Me.PageFooter)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" & _
                        "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: " & _
                        "bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" & _
                        "d; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            CType(Me.txtSubject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtQty, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtUnitCost, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field27, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtRevision, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblDescription, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtEmailOrderedBy, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblEmail, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblRevision, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDelivery1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDelivery2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDelivery3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDelivery4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDeliveryInstructions, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblDelivery, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblSpecialInstructions, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHeaderText, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPOSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPOSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtSalesTaxDescription1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtSalesTaxAmount1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtSalesTaxDescription2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtSalesTaxAmount2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPOTotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPOTotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtFooterText, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAcceptedBy, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtApprovedBy, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtFooterTextBelow, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtVendorContactName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtApprovedByName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label21, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label22, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label24, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label27, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblProject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtProject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label28, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

    End Class
End Namespace
