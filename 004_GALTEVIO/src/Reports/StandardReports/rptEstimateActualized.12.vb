' Loads the layout and display options of an estimate template into the report's fields before
' rendering. GetTemplateSettings looks the template up by mlEstimateTemplateKey. When a row comes
' back, it copies positions, address text, labels and show or hide flags from the row, then calls
' CustomizeEstimate. When there is no key or no row, it sets a fixed group of display defaults
' instead, and CustomizeEstimate is not called.
Namespace Reports.StandardReports
Partial Public Class rptEstimateActualized
  Inherits GALTEVIO.Reports.Framework.ActiveReportBase


  Private Sub GetTemplateSettings()

    ' A key of zero or less skips the lookup and goes straight to the defaults at the end.
    If mlEstimateTemplateKey > 0 Then
      d.RemoveParameters(False)
      ' The template key is the only parameter sent to sptEstimateTemplateGet.
      d.AddParameter("@EstimateTemplateKey", mlEstimateTemplateKey, 0, 0)
      row = d.ExecuteDataRow("sptEstimateTemplateGet")
      If d.Populated Then
        'Design Elements
        mlEstimateTemplateKey = m.OverrideNull(row("EstimateTemplateKey"), 0L)
        mdLogoTop = m.OverrideNull(row("LogoTop"), 0.0, 2)
        mdLogoLeft = m.OverrideNull(row("LogoLeft"), 0.0, 2)
        mdLogoHeight = m.OverrideNull(row("LogoHeight"), 0.0, 2)
        mdLogoWidth = m.OverrideNull(row("LogoWidth"), 0.0, 2)
        ' A size of zero or less becomes 1, so a null LogoWidth (0.0) gives a width of 1.
        If mdLogoWidth <= 0 Then mdLogoWidth = 1
        If mdLogoHeight <= 0 Then mdLogoHeight = 1

        mdCompanyAddressTop = m.OverrideNull(row("CompanyAddressTop"), 0.0, 2)
        mdCompanyAddressLeft = m.OverrideNull(row("CompanyAddressLeft"), 0.0, 2)
        mdCompanyAddressWidth = m.OverrideNull(row("CompanyAddressWidth"), 0.0, 2)
        ' Unlike the logo sizes, only an exact 0 is replaced here, so a negative width is kept as
        ' read.
        If mdCompanyAddressWidth = 0 Then mdCompanyAddressWidth = 1
        miAddPhoneFaxToAddress = m.OverrideNull(row("AddPhoneFaxToAddress"), 0L)

        mdClientAddressTop = m.OverrideNull(row("ClientAddressTop"), 0.0, 2)
        mdClientAddressLeft = m.OverrideNull(row("ClientAddressLeft"), 0.0, 2)
        mdClientAddressWidth = m.OverrideNull(row("ClientAddressWidth"), 0.0, 2)
        If mdClientAddressWidth = 0 Then mdClientAddressWidth = 1
        ' These T-prefixed columns are the template's own address, kept apart from the company and
        ' client address positions above.
        mlTemplateAddressKey = m.OverrideNull(row("AddressKey"), 0L)
        msAddress1 = m.OverrideNull(row("TAddress1"), "")
        msAddress2 = m.OverrideNull(row("TAddress2"), "")
        msAddress3 = m.OverrideNull(row("TAddress3"), "")
        msCity = m.OverrideNull(row("TCity"), "")
        msState = m.OverrideNull(row("TState"), "")
        msPostalCode = m.OverrideNull(row("TPostalCode"), "")
        msCountry = m.OverrideNull(row("TCountry"), "")

        miCustomLogo = m.OverrideNull(row("CustomLogo"), 0L)

        mdLabelTop = m.OverrideNull(row("LabelTop"), 0.0, 2)
        mdLabelLeft = m.OverrideNull(row("LabelLeft"), 0.0, 2)
        mdLabelWidth = m.OverrideNull(row("LabelWidth"), 0.0, 2)
        If mdLabelWidth = 0 Then mdLabelWidth = 1
        msInvoiceLabel = m.OverrideNull(row("LabelText"), "")

        'Set Options
        miEstDisplayMode = m.OverrideNull(row("EstDisplayMode"), 1L)
        miEstShowQuantity = m.OverrideNull(row("EstShowQuantity"), 0L)
        miEstShowRate = m.OverrideNull(row("EstShowRate"), 0L)
        miEstShowExpQuantity = m.OverrideNull(row("EstShowExpQuantity"), 0L)
        miEstShowExpRate = m.OverrideNull(row("EstShowExpRate"), 0L)
        miEstShowSubTasks = m.OverrideNull(row("EstShowSubTasks"), 0L)
        miEstShowZeroAmounts = m.OverrideNull(row("EstShowZeroAmounts"), 0L)
        ' A null value here means zero taxes are shown, since the default is 1.
        miEstShowZeroTaxes = m.OverrideNull(row("EstShowZeroTaxes"), 1L)
        miEstShowDetail = m.OverrideNull(row("EstShowDetail"), 0L)
        miEstShowQuantityText = m.OverrideNull(row("EstShowQuantityText"), 0L)
        miEstBreakoutExpenses = m.OverrideNull(row("EstBreakoutExpenses"), 0L)
        msFooterText = m.OverrideNull(row("FooterText"), "")
        msContingencyText = m.OverrideNull(row("ContingencyText"), "")
        mbShowProjectDescription = m.DBBool(row("ShowProjectDescription"))
        ' The GroupByBillingItem column fills the subtotal flag.
        miSubtotalByBillingItem = m.OverrideNull(row("GroupByBillingItem"), 0L)
        miShowAmountOnSummary = m.OverrideNull(row("ShowAmountOnSummary"), 0L)
        miRepeatHeader = m.OverrideNull(row("RepeatHeader"), 0L)
        miShowApproverName = m.OverrideNull(row("ShowApproverName"), 0L)
        ' The stored value is turned into a Boolean, so any nonzero value, such as 1, hides the
        ' approval line.
        miHideApprover = m.OverrideNull(row("HideEstimateApprovalLine"), 0L) <> 0
        msLabelUserDefined1 = m.OverrideNull(row("LabelUserDefined1"), "")
        msLabelUserDefined2 = m.OverrideNull(row("LabelUserDefined2"), "")
        msLabelUserDefined3 = m.OverrideNull(row("LabelUserDefined3"), "")
        msLabelUserDefined4 = m.OverrideNull(row("LabelUserDefined4"), "")
        msLabelUserDefined5 = m.OverrideNull(row("LabelUserDefined5"), "")
        msLabelUserDefined6 = m.OverrideNull(row("LabelUserDefined6"), "")
        msLabelUserDefined7 = m.OverrideNull(row("LabelUserDefined7"), "")
        msLabelUserDefined8 = m.OverrideNull(row("LabelUserDefined8"), "")
        msLabelUserDefined9 = m.OverrideNull(row("LabelUserDefined9"), "")
        msLabelUserDefined10 = m.OverrideNull(row("LabelUserDefined10"), "")

        ' A null value leaves the estimate number shown.
        miShowEstimateNumber = m.OverrideNull(row("ShowEstimateNumber"), 1L)
        miEstShowProduct = m.OverrideNull(row("EstShowProduct"), 0L)
        miEstShowDivision = m.OverrideNull(row("EstShowDivision"), 0L)

        miKeepFooterTogether = m.OverrideNull(row("KeepFooterTogether"), 0L)


        miShowLaborExpenseSubtotals = m.OverrideNull(row("ShowLaborExpenseSubtotals"), 0L)

        miHidePageNumbers = m.OverrideNull(row("HidePageNumbers"), 0L)
        miHideCompanyName = m.OverrideNull(row("HideCompanyName"), 0L)
        miHideClientName = m.OverrideNull(row("HideClientName"), 0L)
        miShowClientProjectNumber = m.OverrideNull(row("ShowClientProjectNumber"), 0L)

        ' This is called only after a template row has loaded, so it sees the values set above.
        CustomizeEstimate()


      Else
        ' These defaults apply when a key was given but no row came back; unlike the no-key
        ' branch, they also set miShowAmountOnSummary to 1.
        miEstShowSubTasks = 2
        miEstShowZeroAmounts = 1
        miEstShowZeroTaxes = 1
        miEstShowQuantity = 0
        miEstShowDetail = 0
        miEstShowQuantityText = 0
        miEstBreakoutExpenses = 0
        miShowAmountOnSummary = 1
        mbShowProjectDescription = True
        miShowEstimateNumber = 1
        miEstShowProduct = 0
        miEstShowDivision = 0
        miShowClientProjectNumber = 0
      End If

    Else
      ' These defaults apply when there is no template key; miShowAmountOnSummary keeps whatever
      ' value it already had.
      miEstShowSubTasks = 2
      miEstShowZeroAmounts = 1
      miEstShowZeroTaxes = 1
      miEstShowQuantity = 0
      miEstShowDetail = 0
      miEstShowQuantityText = 0
      miEstBreakoutExpenses = 0
      mbShowProjectDescription = True
      miShowEstimateNumber = 1
      miEstShowProduct = 0
      miEstShowDivision = 0
      miShowClientProjectNumber = 0
    End If

  End Sub


End Class
End Namespace
