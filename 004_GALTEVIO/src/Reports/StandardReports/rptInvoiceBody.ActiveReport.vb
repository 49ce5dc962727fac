' Lays out and styles the header band of an invoice report using report-level settings and the
' current row in moFlds. LayoutHeader places the company address, billing address, logo, the
' number/date/due date/terms stack and the heading label. It records the lowest bottom edge of
' these in lHt and then sizes InvoiceHeader to that value. formatAddress builds the multi-line
' address text that LayoutHeader writes into txtAddress. SetStyles copies font names, sizes and
' bold/italic flags from moFlds into the named style sheets, with Arial and 8 passed as fallbacks.
' Both routines read moFlds, so it must hold the invoice row before either runs.
Imports GALTEVIO.Reports

Namespace Reports.StandardReports

	Partial Public Class rptInvoiceBody
		Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "Global Variables"
#End Region

		''' <summary>
		''' lHt starts at 0 and grows to the bottom of each placed element, so the header ends up
		''' just deep enough to hold the lowest one.
		''' </summary>
		Private Sub LayoutHeader()

			Dim sCoName As String
			Dim sLogo As String
			Dim lHt As Double


			' sCoName starts empty, and the optional name, the address and the phone/fax lines are
			' appended to it in that order.
			sCoName = ""

			''Default the font sizes if necessary
			If mlHeaderFontSize = 0 Then mlHeaderFontSize = 8
			If mlDetailFontSize = 0 Then mlDetailFontSize = 8
			If mlInvoiceLabelSize = 0 Then mlInvoiceLabelSize = 8

'''*Draw the Address*


			If mlInvoiceTemplateKey > 0 And mlTemplateAddressKey = 0 Then


				''''''''Make Company Address come from TempAddress instead of the Company's
				Me.txtAddress.Visible = False

			Else

				''''' Now, draw the company name, etc.
				With txtAddress
					' This branch runs when no template is set or the template has its own
					' address. When a template has no address key, txtAddress stays hidden and
					' adds nothing to lHt.
					.Top = mdCompanyAddressTop
					.Left = mdCompanyAddressLeft
					.Width = mdCompanyAddressWidth


					If miHideCompanyName = 0 Then
						' The GL company name is used only when GL companies are on and the row
						' has a GLCompanyKey above 0. Otherwise the plain company name is used.
						If UseGLCompanies And m.OverrideNull(moFlds("GLCompanyKey"), 0) > 0 Then
							sCoName = sCoName & moFlds("GLCCompanyName") & vbCrLf
						Else
							sCoName = sCoName & moFlds("CompanyName") & vbCrLf
						End If
					End If

					' Without a template, the address comes from the GL company when it has an
					' address key, or else from the company. The heading is then given 24pt.
					If mlInvoiceTemplateKey = 0 Then

						If (UseGLCompanies And m.OverrideNull(moFlds("GLCAddressKey"), 0) > 0) Then
							sCoName = sCoName & formatAddress(moFlds("GLCAddress1"), moFlds("GLCAddress2"), moFlds("GLCAddress3"), moFlds("GLCCity"), moFlds("GLCState"), moFlds("GLCPostalCode"), moFlds("GLCCountry"))
						Else
							sCoName = sCoName & formatAddress(moFlds("CAddress1"), moFlds("CAddress2"), moFlds("CAddress3"), moFlds("CCity"), moFlds("CState"), moFlds("CPostalCode"), moFlds("CCountry"))
						End If

						lblInvoiceHeading.Style = lblInvoiceHeading.Style & "; font-size:24pt"
					Else
						' With a template, the template address is used, and phone and fax lines
						' are added only when miAddPhoneFaxToAddress is 1.
						If mlTemplateAddressKey > 0 Then
							sCoName = sCoName & formatAddress(moFlds("TAddress1"), moFlds("TAddress2"), moFlds("TAddress3"), moFlds("TCity"), moFlds("TState"), moFlds("TPostalCode"), moFlds("TCountry"))

							If miAddPhoneFaxToAddress = 1 Then

								If UseGLCompanies And m.OverrideNull(moFlds("GLCAddressKey"), 0) > 0 Then
									msPhone = m.OverrideNull(moFlds("GLCPhone"), "")
									If Len(m.OverrideNull(moFlds("GLCFax"), "")) > 0 Then
										msFax = m.OverrideNull(moFlds("GLCFax"), "")
									End If
								Else
									msPhone = m.OverrideNull(moFlds("Phone"), "")
									If Len(m.OverrideNull(moFlds("Fax"), "")) > 0 Then
										msFax = m.OverrideNull(moFlds("Fax"), "")
									End If
								End If
								If Len(msPhone) > 0 Then
									sCoName = sCoName & vbCrLf & localize("|35950|Phone: |") & msPhone
								End If
								If Len(msFax) > 0 Then
									sCoName = sCoName & vbCrLf & localize("|35951|Fax: |") & msFax
								End If
							End If

						Else
							sCoName = ""
						End If
					End If

					If sCoName.Trim.Length > 0 Then 'Add in spaces so that we don't push up the bottom, causing the company info to extend past lHt
						.Value = sCoName
					Else
						.Value = " "
					End If
				End With

				' The address box bottom is the first lHt candidate, so Top 0.5 and Height 1.2
				' give 1.7.
				lHt = Me.txtAddress.Top + Me.txtAddress.Height
			End If

			''''''''''''''''''''''''''''''''''''''''''''
			'' Draw the "ship to / bill to address" ''
			''''''''''''''''''''''''''''''''''''''''''''

			With txtBillingAddress
				.Top = mdClientAddressTop
				.Width = mdClientAddressWidth
				.Left = mdClientAddressLeft
			End With
			' The billing box raises lHt only when its bottom lies lower than the current value.
			If (Me.txtBillingAddress.Top + Me.txtBillingAddress.Height) > lHt Then
				lHt = (Me.txtBillingAddress.Top + Me.txtBillingAddress.Height)
			End If

			''''''''''''''''''''''
			' Load the logo path '
			''''''''''''''''''''''
			sLogo = m.LogoPath(rootPath, "", Nothing)
			' A template logo is a file named "invoice" plus the template key under the logo path,
			' so key 12 reads sLogo & "invoice12", with no extension added.
			If mlInvoiceTemplateKey > 0 Then
				If miCustomLogo = 1 Then
					If m.FileExists(sLogo & "invoice" & mlInvoiceTemplateKey) Then
						With Image1
							' The bytes are read first and the image is built from a memory stream
							' rather than straight from the file.
							.Image = System.Drawing.Image.FromStream(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(sLogo & "invoice" & mlInvoiceTemplateKey)))

							''''''''Whether or not to show a image on Invoices
							.Visible = True
							' Zoom scales the picture to fit the box while keeping its aspect
							' ratio.
							.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
							.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft

							.Top = mdLogoTop
							.Left = mdLogoLeft
							.Height = mdLogoHeight
							.Width = mdLogoWidth
						End With
					Else
						Me.Image1.Visible = False
						' The height is set to zero so that a missing file adds nothing to lHt at
						' the check below.
						Image1.Height = 0
					End If
				Else
					Me.Image1.Visible = False
				End If
			Else
				' Without a template, setLogo fills Image1 from msGLCompanyLogo.
				setLogo(Me.Image1, msGLCompanyLogo)
			End If
			' Image1's bounds are counted whether it is visible or not, so only a zeroed height
			' keeps a hidden logo from deepening the header.
			If (Me.Image1.Top + Me.Image1.Height) > lHt Then lHt = (Me.Image1.Top + Me.Image1.Height)

			Dim lCrtY As Double

			' lCrtY is a vertical cursor for the number/date/due/terms stack. Each shown pair
			' moves it to its own bottom, and hidden pairs take no space, so a number label at 2.0
			' with height 0.2 puts the date at 2.2.
			lCrtY = Me.mdNumberTop

			''''''''''''''''''''''''''''
			'' Show the Invoice Number
			'

			If miShowInvoiceNum = 1 Then
				With lblInvoiceNumber
					.Top = mdNumberTop
					.Left = Me.mdNumberLeft
				End With

				With InvoiceNumber
					.Top = lblInvoiceNumber.Top
					' Each value sits 0.05 to the right of its label's right edge.
					.Left = lblInvoiceNumber.Left + lblInvoiceNumber.Width + 0.05
				End With

				lCrtY = lblInvoiceNumber.Top + lblInvoiceNumber.Height
				lblInvoiceNumber.Visible = True
				InvoiceNumber.Visible = True
			Else
				lblInvoiceNumber.Visible = False
				InvoiceNumber.Visible = False

			End If

			''''''''''''''''''  Show the Invoice Date
			If miShowInvoiceDate = 1 Then
				With lblInvoiceDate
					.Top = lCrtY
					.Left = mdNumberLeft
				End With
				With InvoiceDate
					.Top = lblInvoiceDate.Top
					.Left = lblInvoiceDate.Left + lblInvoiceDate.Width + 0.05
				End With
				lCrtY = lblInvoiceDate.Top + lblInvoiceDate.Height
				lblInvoiceDate.Visible = True
				InvoiceDate.Visible = True
			Else
				lblInvoiceDate.Visible = False
				InvoiceDate.Visible = False
			End If

			''''''''''''''''''''
			''' Show the Due Date
			'''
			If miShowDueDate = 1 Then

				With lblDueDate
					.Top = lCrtY
					.Left = mdNumberLeft
				End With

				With DueDate
					.Top = lblDueDate.Top
					.Left = lblDueDate.Left + lblDueDate.Width + 0.05
				End With
				' Only the due date row adds an extra 0.005 gap below itself.
				lCrtY = lblDueDate.Top + lblDueDate.Height + 0.005
				lblDueDate.Visible = True
				DueDate.Visible = True

			Else

				lblDueDate.Visible = False
				DueDate.Visible = False

			End If


			'''' '''Display Terms
			If miShowTerms = 1 Then
				With lblTerms
					.Top = lCrtY
					.Left = Me.mdNumberLeft
				End With

				With TermsDescription
					.Top = lblTerms.Top
					.Left = lblTerms.Left + lblTerms.Width + 0.05
				End With
				lCrtY = lblTerms.Top + lblTerms.Height
				lblTerms.Visible = True
				TermsDescription.Visible = True

			Else

				lblTerms.Visible = False
				TermsDescription.Visible = False

			End If

			' The bottom of the stack becomes lHt when it is lower than the address, billing box
			' or logo.
			If lHt < lCrtY Then lHt = lCrtY

			If msInvoiceLabel.Length > 0 Then

				With Me.lblInvoiceHeading
					.Top = mdLabelTop
					.Left = mdLabelLeft
					.Width = mdLabelWidth
					.Value = msInvoiceLabel
				End With
				' When miInvoiceLabelForAll is 1, the date, total, subtotal and number labels take
				' msInvoiceLabel as a prefix, for example msInvoiceLabel & " #".
				If miInvoiceLabelForAll = 1 Then
					lblInvoiceDate.Value = msInvoiceLabel & localize("|35952| Date|")
					lblInvoiceTotal.Value = msInvoiceLabel & localize("|35953| Total|")
					lblInvoiceSubtotal.Value = msInvoiceLabel & localize("|35954| Subtotal|")
					lblInvoiceNumber.Value = msInvoiceLabel & " #"
				End If

			Else  'no label
				lblInvoiceHeading.Visible = False
			End If

			' The heading's bounds count even when it is hidden, because setting Visible does not
			' change Top or Height.
			If (lblInvoiceHeading.Top + lblInvoiceHeading.Height) > lHt Then lHt = lblInvoiceHeading.Top + lblInvoiceHeading.Height


			' The header section is sized to the lowest element found above.
			Me.InvoiceHeader.Height = lHt


			If miHidePageNumbers = 1 Then

				Me.lblPage1.Visible = False
				Me.lblPage2.Visible = False
				Me.lblPage3.Visible = False
				Me.lblPage4.Visible = False

			Else

				Me.lblPage1.Visible = True
				Me.lblPage2.Visible = True
				Me.lblPage3.Visible = True
				Me.lblPage4.Visible = True

			End If

			' The column labels are switched on only when the setting is 1. Otherwise their
			' visibility is left unchanged.
			If miShowLineQuantityRate = 1 Then


				Me.lblDescription.Visible = True
				Me.lblQuantity.Visible = True
				Me.lblUnitAmount.Visible = True
				Me.lblTotalAmount.Visible = True
			Else

			End If

		End Sub

		Public Function formatAddress(ByVal sAddr1 As Object, ByVal sAddr2 As Object, ByVal sAddr3 As Object, ByVal sCity As Object, ByVal sState As Object, ByVal SZip As Object, Optional ByVal sCountry As Object = "") As String

			Dim sVal As String
			sVal = ""


			If Len(sAddr1.ToString.Trim()) > 0 Then
				sVal = sAddr1.ToString.Trim() & vbCrLf
			End If
			If Len(sAddr2.ToString.Trim()) > 0 Then
				sVal = sVal & sAddr2.ToString.Trim() & vbCrLf
			End If
			If Len(sAddr3.ToString.Trim()) > 0 Then
				sVal = sVal & sAddr3.ToString.Trim() & vbCrLf
			End If


			sVal = sVal & sCity.ToString.Trim()


			' The comma is written only when there is a city and at least one of state or zip, so
			' "1 Main St","","","Springfield","IL","62701" gives "1 Main St", a line break, then
			' "Springfield, IL 62701".
			If ((Len(sCity.ToString.Trim()) > 0) And (Len(sState.ToString.Trim() & SZip.ToString.Trim()) > 0)) Then
				sVal = sVal & ", "
			End If


			' State and zip are always joined by a space, so an empty zip leaves a trailing space.
			sVal = sVal & sState.ToString.Trim() & " " & SZip.ToString.Trim()


			' The country is not trimmed, so a whitespace-only country still adds a line.
			If (sCountry.ToString.Length > 0) Then
				sVal = sVal & vbCrLf & sCountry
			End If


			formatAddress = sVal

		End Function

		''' <summary>
		''' Each named style takes its font, size, bold and italic values from moFlds fields that
		''' share the style's prefix. Sizes are converted to Single for FontSize.
		''' </summary>
		Private Sub SetStyles()
			With Me.StyleSheet("Label")
				' The label size comes from the InvoiceLabelSize field, not from
				' mlInvoiceLabelSize, which LayoutHeader defaults to 8.
				.FontSize = CSng(m.OverrideNull(moFlds("InvoiceLabelSize"), 8))
				.FontName = m.OverrideNull(moFlds("FontName"), "Arial")
			End With


			With Me.StyleSheet("Address")
				.FontName = m.OverrideNull(moFlds("AddressFont"), "Arial")
				.FontSize = CSng(m.OverrideNull(moFlds("AddressSize"), 8))
				.FontBold = m.DBBool(moFlds("AddressBold"))
				.FontItalic = m.DBBool(moFlds("AddressItalic"))
			End With

			With Me.StyleSheet("Header")
				.FontName = m.OverrideNull(moFlds("HeaderFont"), "Arial")
				.FontSize = CSng(m.OverrideNull(moFlds("HeaderSize"), 8))
				.FontBold = m.DBBool(moFlds("HeaderBold"))
				.FontItalic = m.DBBool(moFlds("HeaderItalic"))
			End With


			With Me.StyleSheet("SummaryLine")
				.FontName = m.OverrideNull(moFlds("SummaryLineFont"), "Arial")
				.FontSize = CSng(m.OverrideNull(moFlds("SummaryLineSize"), 8))
				.FontBold = m.DBBool(moFlds("SummaryLineBold"))
				.FontItalic = m.DBBool(moFlds("SummaryLineItalic"))
			End With


			With Me.StyleSheet("SummaryDesc")
				.FontName = m.OverrideNull(moFlds("SummaryDescFont"), "Arial")
				.FontSize = CSng(m.OverrideNull(moFlds("SummaryDescSize"), 8))
				.FontBold = m.DBBool(moFlds("SummaryDescBold"))
				.FontItalic = m.DBBool(moFlds("SummaryDescItalic"))
			End With

			With Me.StyleSheet("DetailLine")
				.FontName = m.OverrideNull(moFlds("DetailLineFont"), "Arial")
				.FontSize = CSng(m.OverrideNull(moFlds("DetailLineSize"), 8))
				.FontBold = m.DBBool(moFlds("DetailLineBold"))
				.FontItalic = m.DBBool(moFlds("DetailLineItalic"))
			End With


			With Me.StyleSheet("DetailDesc")
				.FontName = m.OverrideNull(moFlds("DetailDescFont"), "Arial")
				.FontSize = CSng(m.OverrideNull(moFlds("DetailDescSize"), 8))
				.FontBold = m.DBBool(moFlds("DetailDescBold"))
				.FontItalic = m.DBBool(moFlds("DetailDescItalic"))
			End With

			With Me.StyleSheet("DetailsHeader")
				.FontName = m.OverrideNull(moFlds("DetailsHeaderFont"), "Arial")
				.FontSize = CSng(m.OverrideNull(moFlds("DetailsHeaderSize"), 8))
				.FontBold = m.DBBool(moFlds("DetailsHeaderBold"))
				.FontItalic = m.DBBool(moFlds("DetailsHeaderItalic"))
			End With

			With Me.StyleSheet("Details")
				.FontName = m.OverrideNull(moFlds("DetailsFont"), "Arial")
				.FontSize = CSng(m.OverrideNull(moFlds("DetailsSize"), 8))
				.FontBold = m.DBBool(moFlds("DetailsBold"))
				.FontItalic = m.DBBool(moFlds("DetailsItalic"))
			End With
			' The border setting for the details header is read here with 3 as its fallback,
			' alongside the font settings.
			miDetailsHeaderBorder = m.OverrideNull(moFlds("DetailsHeaderBorder"), 3)

			With Me.StyleSheet("Footer")
				.FontName = m.OverrideNull(moFlds("FooterFont"), "Arial")
				.FontSize = CSng(m.OverrideNull(moFlds("FooterSize"), 8))
				.FontBold = m.DBBool(moFlds("FooterBold"))
				.FontItalic = m.DBBool(moFlds("FooterItalic"))
			End With

		End Sub

	End Class

End Namespace
