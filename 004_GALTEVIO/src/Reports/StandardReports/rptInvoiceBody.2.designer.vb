Imports System.Drawing
Imports System.Windows.Forms
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptInvoiceBody
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public miShowTime As Integer
    Public miTimeSummaryLevel As Integer
    Public miShowComments As Integer
    Public miShowExpenses As Integer
    Public miShowProjectCustomFlds As Integer
    Public miShowProjectNumber As Integer
    Public miShowClientProjectNumber As Integer
    Protected miShowProjectDescription As Integer
    Public msClientProjectNumberLabel As String
    Public msLabelUserDefined1 As String
    Public msLabelUserDefined2 As String
    Public msLabelUserDefined3 As String
    Public msLabelUserDefined4 As String
    Public msLabelUserDefined5 As String
    Public msLabelUserDefined6 As String
    Public msLabelUserDefined7 As String
    Public msLabelUserDefined8 As String
    Public msLabelUserDefined9 As String
    Public msLabelUserDefined10 As String
    Public msFooterMessage As String
    Public mdLogoTop As Double
    Public mdLogoLeft As Double
    Public mdLogoHeight As Double
    Public mdLogoWidth As Double
    Public mdCompanyAddressTop As Double
    Public mdCompanyAddressLeft As Double
    Public mdCompanyAddressWidth As Double
    Public miAddPhoneFaxToAddress As Integer
    Public mdClientAddressTop As Double
    Public mdClientAddressLeft As Double
    Public mdClientAddressWidth As Double
    Public mlTemplateAddressKey As Long
    Public miCustomLogo As Integer
    Public mdNumberTop As Double
    Public mdNumberLeft As Double
    Public miShowInvoiceNum As Integer
    Public miShowInvoiceDate As Integer
    Public miShowTerms As Integer
    Public miShowDueDate As Integer
    Public mdLabelTop As Double
    Public mdLabelLeft As Double
    Public mdLabelWidth As Double
    Public msInvoiceLabel As String
    Public mlInvoiceLabelSize As Single
    Public msFontName As String
    Public mlHeaderFontSize As Single
    Public mlDetailFontSize As Single
    Public miShowAE As Integer
    Public miShowPM As Integer
    Public miShowCampaign As Integer
    Public miRepeatHeader As Integer
    Protected miHidePageNumbers As Integer
    Protected miHideZeroReceipts As Integer
    Public miShowLaborHrs As Integer
    Public miShowLaborRate As Integer
    Public miShowTitle As Integer
    Public miGroupLaborDetailBy As Integer
    Public miShowExpDate As Integer
    Public miShowExpDescription As Integer
    Public miShowExpComments As Integer
    Public miShowExpItemDesc As Integer
    Public miShowExpQty As Integer
    Public miShowExpRate As Integer
    Public miShowExpNet As Integer
    Public miShowExpMarkup As Integer
    Public miShowExpGross As Integer
    Public miSortExpBy As Integer
    Public miGroupExpByItem As Integer
    Public miShowZeroTaxes As Integer
    Public miShowLineQuantityRate As Integer
    Public miHideCompanyName As Short
    Public miHideClientName As Short
    Public miBCHideDetails As Integer
    Public miIOHideDetails As Integer
    Public miBCGroupByOrder As Integer
    Public miIOGroupByOrder As Integer

    Private WithEvents InvoiceHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents InvoiceFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter

    REM --------------------------------------------------
    REM Customize Invoice
    REM --------------------------------------------------
    Private Sub CustomizeInvoice()

        msLabelUserDefined1 = m.OverrideNull(moFlds("LabelUserDefined1"), "")

        msLabelUserDefined2 = m.OverrideNull(moFlds("LabelUserDefined2"), "")

        msLabelUserDefined3 = m.OverrideNull(moFlds("LabelUserDefined3"), "")

        msLabelUserDefined4 = m.OverrideNull(moFlds("LabelUserDefined4"), "")

        msLabelUserDefined5 = m.OverrideNull(moFlds("LabelUserDefined5"), "")

        msLabelUserDefined6 = m.OverrideNull(moFlds("LabelUserDefined6"), "")

        REM get value of Label7Prod
        msLabelUserDefined7 = m.OverrideNull(moFlds("LabelUserDefined7"), "")

        REM get value of Label8Prod
        msLabelUserDefined8 = m.OverrideNull(moFlds("LabelUserDefined8"), "")

        REM get value of Label9Prod
        msLabelUserDefined9 = m.OverrideNull(moFlds("LabelUserDefined9"), "")

        REM get value of Label10Prod
        msLabelUserDefined10 = m.OverrideNull(moFlds("LabelUserDefined10"), "")

        REM get value of FooterMessage
        msFooterMessage = m.OverrideNull(moFlds("FooterMessage"), "")

        REM get value of Logo
        mdLogoTop = m.OverrideNull(moFlds("LogoTop"), 0.0#, 2)
        mdLogoLeft = m.OverrideNull(moFlds("LogoLeft"), 0.0#, 2)
        mdLogoHeight = m.OverrideNull(moFlds("LogoHeight"), 1.0#, 2)
        mdLogoWidth = m.OverrideNull(moFlds("LogoWidth"), 4.438, 2)

        REM get value of CompanyAddress
        mdCompanyAddressTop = m.OverrideNull(moFlds("CompanyAddressTop"), 0.344, 2)
        mdCompanyAddressLeft = m.OverrideNull(moFlds("CompanyAddressLeft"), 4.938, 2)
        mdCompanyAddressWidth = m.OverrideNull(moFlds("CompanyAddressWidth"), 2.5, 2)
        miAddPhoneFaxToAddress = m.OverrideNull(moFlds("AddPhoneFaxToAddress"), 0L)

        REM get value of ClientAddress
        mdClientAddressTop = m.OverrideNull(moFlds("ClientAddressTop"), 1.281, 2)
        mdClientAddressLeft = m.OverrideNull(moFlds("ClientAddressLeft"), 0.0#, 2)
        mdClientAddressWidth = m.OverrideNull(moFlds("ClientAddressWidth"), 3.344, 2)
        mlTemplateAddressKey = m.OverrideNull(moFlds("TAddressKey"), 0L)

        REM get value of CustomLogo
        miCustomLogo = m.OverrideNull(moFlds("CustomLogo"), 0L)
        REM get value of InvoiceNumber
        mdNumberTop = m.OverrideNull(moFlds("NumberTop"), 1.313, 2)
        mdNumberLeft = m.OverrideNull(moFlds("NumberLeft"), 4.943, 2)
        miShowInvoiceNum = m.OverrideNull(moFlds("ShowInvoiceNum"), 1L)
        miShowInvoiceDate = m.OverrideNull(moFlds("ShowInvoiceDate"), 1L)
        miShowTerms = m.OverrideNull(moFlds("ShowTerms"), 1L)
        miShowDueDate = m.OverrideNull(moFlds("ShowDueDate"), 1L)
        miRepeatHeader = m.OverrideNull(moFlds("RepeatHeader"), 0L)

        REM get value of InvoiceLabel
        mdLabelTop = m.OverrideNull(moFlds("LabelTop"), 0.0#, 2)
        mdLabelLeft = m.OverrideNull(moFlds("LabelLeft"), 6.151, 2)
        mdLabelWidth = m.OverrideNull(moFlds("LabelWidth"), 1.297, 2)
        msInvoiceLabel = Trim(m.OverrideNull(moFlds("InvoiceLabel"), "Invoice"))
        mlInvoiceLabelSize = CType(m.OverrideNull(moFlds("InvoiceLabelSize"), 14.0#, 2), Single)
        miInvoiceLabelForAll = m.OverrideNull(moFlds("InvoiceLabelForAll"), 0L)

        REM set font for the entire page
        msFontName = m.OverrideNull(moFlds("FontName"), "Arial")
        mlHeaderFontSize = CType(m.OverrideNull(moFlds("HeaderFontSize"), 8.0#, 2), Single)
        mlDetailFontSize = CType(m.OverrideNull(moFlds("DetailFontSize"), 8.0#, 2), Single)


        REM Fields above LineItems
        miShowAE = m.OverrideNull(moFlds("ShowAE"), 0L)
        miShowPM = m.OverrideNull(moFlds("ShowPM"), 0L)
        miShowCampaign = m.OverrideNull(moFlds("ShowCampaign"), 0L)
        miShowProjectCustomFlds = m.OverrideNull(moFlds("ShowProjectCustFields"), 0L)
        miShowProjectNumber = m.OverrideNull(moFlds("ShowProjectNumber"), 0L)
        miShowClientProjectNumber = m.OverrideNull(moFlds("ShowClientProjectNumber"), 0L)
        msClientProjectNumberLabel = m.OverrideNull(moFlds("ClientProjectNumberLabel"), "")

        miShowProjectDescription = m.OverrideNull(moFlds("ShowProjectDescription"), 0L)

        miHideCompanyName = m.OverrideNull(moFlds("HideCompanyName"), 0L)


        miHideClientName = m.OverrideNull(moFlds("HideClientName"), 0L)
        miShowAmountsAtSummary = m.OverrideNull(moFlds("ShowAmountsAtSummary"), 0L)
        miShowDetailLines = m.OverrideNull(moFlds("ShowDetailLines"), 2L)


        REM Show Comments
        miShowComments = m.OverrideNull(moFlds("ShowComments"), 0L)

        REM Show Expenses
        miShowExpenses = m.OverrideNull(moFlds("ShowExpenses"), 0L)

        REM timesheet information
        miShowTime = m.OverrideNull(moFlds("ShowTime"), 0L)
        miTimeSummaryLevel = m.OverrideNull(moFlds("TimeSummaryLevel"), 0L)
        miQtyDescription = m.OverrideNull(moFlds("QtyDescription"), 0L)


        REM :Header and Footer:
        miHidePageNumbers = m.OverrideNull(moFlds("HidePageNumbers"), 0L)
        miHideZeroReceipts = m.OverrideNull(moFlds("HideZeroReceipts"), 0L)

        If miRepeatHeader = 1 Then
            Me.InvoiceHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
            Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
        Else
            Me.InvoiceHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.None
            Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.None

        End If

        miShowLaborHrs = m.OverrideNull(moFlds("ShowLaborHrs"), 0L)
        miShowLaborRate = m.OverrideNull(moFlds("ShowLaborRate"), 0L)
        miShowTitle = m.OverrideNull(moFlds("ShowTitle"), 0L)
        miGroupLaborDetailBy = m.OverrideNull(moFlds("GroupLaborDetailBy"), 0L)

        miShowExpDate = m.OverrideNull(moFlds("ShowExpDate"), 0L)
        miShowExpDescription = m.OverrideNull(moFlds("ShowExpDescription"), 0L)
        miShowExpComments = m.OverrideNull(moFlds("ShowExpComments"), 0L)
        miShowExpItemDesc = m.OverrideNull(moFlds("ShowExpItemDesc"), 0L)
        miShowExpQty = m.OverrideNull(moFlds("ShowExpQty"), 0L)
        miShowExpRate = m.OverrideNull(moFlds("ShowExpRate"), 0L)
        miShowExpNet = m.OverrideNull(moFlds("ShowExpNet"), 0L)
        miShowExpMarkup = m.OverrideNull(moFlds("ShowExpMarkup"), 0L)
        miShowExpGross = m.OverrideNull(moFlds("ShowExpGross"), 0L)
        miSortExpBy = m.OverrideNull(moFlds("SortExpBy"), 0L)
        miGroupExpByItem = m.OverrideNull(moFlds("GroupExpByItem"), 0L)
        miShowZeroTaxes = m.OverrideNull(moFlds("ShowZeroTaxes"), 1L)

        miShowLineQuantityRate = m.OverrideNull(moFlds("ShowLineQuantityRate"), 0L)

        miBCHideDetails = m.OverrideNull(moFlds("BCHideDetails"), 0L)
        miIOHideDetails = m.OverrideNull(moFlds("IOHideDetails"), 0L)
        miBCGroupByOrder = m.OverrideNull(moFlds("BCGroupByOrder"), 0L)
        miIOGroupByOrder = m.OverrideNull(moFlds("IOGroupByOrder"), 0L)

        Call LayoutHeader()

        REM If we want to keep the footer together, then set the group footer kept together to true
        miKeepFooterTogether = m.OverrideNull(moFlds("KeepFooterTogether"), 0L)
        If miKeepFooterTogether = 1 Then
            Me.InvoiceFooter.KeepTogether = True
        Else
            Me.InvoiceFooter.KeepTogether = False
        End If

        miShowBillingSummary = m.OverrideNull(moFlds("ShowBillingSummary"), 0L)


    End Sub

End Class
End Namespace
