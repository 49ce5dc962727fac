' Lays out the actualized estimate report at run time from a format row (`row`) and module-level
' settings. It sets header repetition, applies stylesheet fonts, and places the company address,
' billing address, logo and title. From those it sets the header height, then handles the footer,
' approver and page-number controls. Last, it closes the gaps left in the stacked project and
' estimate label rows when optional rows are hidden. `CustomizeEstimate` reads `row`,
' `fontOverride` and many m-prefixed fields, so these must be populated before it is called.
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing.Printing
Imports GrapeCity.ActiveReports.Document.Section


Namespace Reports.StandardReports
Partial Public Class rptEstimateActualized
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

''' <summary>
''' Works in stages: fonts first, then header elements, each raising `lTop`, then the header height,
''' footer flags, and finally the vertical compaction of label rows through the `yPos` array.
''' </summary>
Private Sub CustomizeEstimate()
		' `lTop` tracks the lowest bottom edge among header elements and becomes the header
		' height; it only ever grows through the comparisons below.
		Dim lTop As Double = 0
		Dim sPath As String

        ' Only the exact value 1 repeats both headers on each page; any other value turns
        ' repetition off.
        If miRepeatHeader = 1 Then
            EstimateHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
            GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
        Else
            EstimateHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.None
            GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.None
        End If

        ' Every style block falls back to Arial and size 8 when the row value is null, and a true
        ' `fontOverride` forces Arial whatever the row says.
        With StyleSheet.Item("Label")
            .FontSize = CSng(OverrideNull(row.Item("LabelSize"), 8))
            .FontName = IIf(fontOverride, "Arial", OverrideNull(row.Item("LabelFontName"), "Arial"))
            .FontSize = CSng(OverrideNull(row.Item("LabelSize"), 8))
        End With
        With StyleSheet.Item("Address")
            .FontName = IIf(fontOverride, "Arial", OverrideNull(row.Item("AddressFont"), "Arial"))
            .FontSize = CSng(OverrideNull(row.Item("AddressSize"), 8))
            .FontBold = DBBool(row.Item("AddressBold"))
            .FontItalic = DBBool(row.Item("AddressItalic"))
        End With
        With StyleSheet.Item("Header")
            .FontName = IIf(fontOverride, "Arial", OverrideNull(row.Item("HeaderFont"), "Arial"))
            .FontSize = CSng(OverrideNull(row.Item("HeaderSize"), 8))
            .FontBold = DBBool(row.Item("HeaderBold"))
            .FontItalic = DBBool(row.Item("HeaderItalic"))
        End With
        With StyleSheet.Item("SummarySubject")
            .FontName = IIf(fontOverride, "Arial", OverrideNull(row.Item("SSubjectFont"), "Arial"))
            .FontSize = CSng(OverrideNull(row.Item("SSubjectSize"), 8))
            .FontBold = DBBool(row.Item("SSubjectBold"))
            .FontItalic = DBBool(row.Item("SSubjectItalic"))
        End With
        With StyleSheet.Item("SummaryDescription")
            .FontName = IIf(fontOverride, "Arial", OverrideNull(row.Item("SDescFont"), "Arial"))
            .FontSize = CSng(OverrideNull(row.Item("SDescSize"), 8))
            .FontBold = DBBool(row.Item("SDescBold"))
            .FontItalic = DBBool(row.Item("SDescItalic"))
        End With
        With StyleSheet.Item("TrackingSubject")
            .FontName = IIf(fontOverride, "Arial", OverrideNull(row.Item("TSubjectFont"), "Arial"))
            .FontSize = CSng(OverrideNull(row.Item("TSubjectSize"), 8))
            .FontBold = DBBool(row.Item("TSubjectBold"))
            .FontItalic = DBBool(row.Item("TSubjectItalic"))
        End With
        With StyleSheet.Item("TrackingDescription")
            .FontName = IIf(fontOverride, "Arial", OverrideNull(row.Item("TDescFont"), "Arial"))
            .FontSize = CSng(OverrideNull(row.Item("TDescSize"), 8))
            .FontBold = DBBool(row.Item("TDescBold"))
            .FontItalic = DBBool(row.Item("TDescItalic"))
        End With
        With StyleSheet.Item("DetailHeader")
            .FontName = IIf(fontOverride, "Arial", OverrideNull(row.Item("DHeaderFont"), "Arial"))
            .FontSize = CSng(OverrideNull(row.Item("DHeaderSize"), 8))
            .FontBold = DBBool(row.Item("DHeaderBold"))
            .FontItalic = DBBool(row.Item("DHeaderItalic"))
        End With
        With StyleSheet.Item("DetailBody")
            .FontName = IIf(fontOverride, "Arial", OverrideNull(row.Item("DDetailFont"), "Arial"))
            .FontSize = CSng(OverrideNull(row.Item("DDetailSize"), 8))
            .FontBold = DBBool(row.Item("DDetailBold"))
            .FontItalic = DBBool(row.Item("DDetailItalic"))
        End With
        ' The detail header border style is read here with the other detail settings, defaulting
        ' to 3 when the column is null.
        miHeaderBorderStyle = CType(OverrideNull(row.Item("DHeaderBorderStyle"), 3), Int16)
        With StyleSheet.Item("Footer")
            .FontName = IIf(fontOverride, "Arial", OverrideNull(row.Item("FooterFont"), "Arial"))
            .FontSize = CSng(OverrideNull(row.Item("FooterSize"), 8))
            .FontBold = DBBool(row.Item("FooterBold"))
            .FontItalic = DBBool(row.Item("FooterItalic"))
        End With

        ' size elements based on data passed in from format table
        If mlEstimateTemplateKey > 0 And mlTemplateAddressKey = 0 Then
            ' A template with no address key hides the company address, and `lTop` is then not
            ' raised by it.
            txtAddress.Visible = False
        Else
            With txtAddress
                .Top = CSng(mdCompanyAddressTop)
                .Left = CSng(mdCompanyAddressLeft)
            .Width = CSng(mdCompanyAddressWidth)
                ' With an address key, the text is built from the stored address parts plus
                ' optional phone, fax and company name lines.
                If mlTemplateAddressKey > 0 Then
                    Dim sAddress As String = FormatAddress(msAddress1, msAddress2, msAddress3, msCity, msState, msPostalCode, msCountry)
                    ' Phone and fax are each added on their own line only when the field is
                    ' non-empty after null is replaced by an empty string.
                    If miAddPhoneFaxToAddress = 1 Then
                        If Len(OverrideNull(Me.Fields("Phone").Value, "")) > 0 Then
                            sAddress = sAddress & vbCrLf & "Phone: " & OverrideNull(Me.Fields("Phone").Value, "")
                        End If
                        If Len(OverrideNull(Me.Fields("Fax").Value, "")) > 0 Then
                            sAddress = sAddress & vbCrLf & "Fax: " & OverrideNull(Me.Fields("Fax").Value, "")
                        End If
                    End If
                    ' An address that is only whitespace becomes a single space, and no company
                    ' name is prefixed.
                    If sAddress.Trim.Length > 0 Then
                        If miHideCompanyName = 0 Then
                            ' A positive `GLCompanyKey` switches the name source to
                            ' `GLCCompanyName`; otherwise `CompanyName` is used.
                            If OverrideNull(Me.Fields("GLCompanyKey").Value, 0) > 0 Then
                                .Value = OverrideNull(Me.Fields("GLCCompanyName").Value, "") & vbCrLf & sAddress
                            Else
                                .Value = OverrideNull(Me.Fields("CompanyName").Value, "") & vbCrLf & sAddress
                            End If
                        Else
                            .Value = sAddress
                        End If
                    Else
                        .Value = " "
                    End If
                Else
                    ' Reached with no positive address key; the value is blanked only when a
                    ' template key is set, and otherwise keeps what it already held.
                    If mlEstimateTemplateKey > 0 Then
                        .Value = " "
                    End If
                End If
            End With
            ' The header bottom so far is the address bottom, for example Top 0.5 plus Height 1.0
            ' gives 1.5.
            lTop = txtAddress.Top + txtAddress.Height
        End If

        'BillingAddress
        With txtBillingAddress
            .Top = CSng(mdClientAddressTop)
            .Width = CSng(mdClientAddressWidth)
            .Left = CSng(mdClientAddressLeft)
        End With
        ' The billing address is always positioned, and it raises `lTop` only if it ends lower,
        ' for example Top 1.2 plus Height 0.5 gives 1.7, which beats 1.5.
        If txtBillingAddress.Top + txtBillingAddress.Height > lTop Then lTop = txtBillingAddress.Top + txtBillingAddress.Height

		'Logo
		sPath = LogoPath(rootPath, "", Nothing)
		' A logo is drawn only when the custom logo flag is 1 and a template key is set; the file
		' name is "Estimate" followed by the key, so key 12 reads `sPath & "Estimate12"`.
		If miCustomLogo = 1 And mlEstimateTemplateKey > 0 Then
			If FileExists(sPath & "Estimate" & mlEstimateTemplateKey) Then
				With Image1
                    ' The bytes are loaded into a `MemoryStream` because `Image.FromStream` needs
                    ' its stream to stay open for the image's lifetime.
                    Dim imageData As Byte() = System.IO.File.ReadAllBytes(sPath & "Estimate" & mlEstimateTemplateKey)
                    Dim stream As New System.IO.MemoryStream(imageData)
                    .Image = System.Drawing.Image.FromStream(stream)
                    .Visible = True
                    .SizeMode = SizeModes.Zoom
                    .PictureAlignment = PictureAlignment.TopLeft
                    .Top = CSng(mdLogoTop)
                    .Left = CSng(mdLogoLeft)
                    .Height = CSng(mdLogoHeight)
                    .Width = CSng(mdLogoWidth)
                End With
            Else
                ' Height is set to 0 so that a missing file does not push the header down in the
                ' check below.
                Image1.Visible = False
                Image1.Height = 0
            End If
        Else
            ' Only visibility changes here, so the designed `Top` and `Height` of `Image1` still
            ' take part in the comparison that follows.
            Image1.Visible = False
        End If
        If Image1.Top + Image1.Height > lTop Then lTop = Image1.Top + Image1.Height

		'Invoice Title
		If msInvoiceLabel.Length > 0 Then
			' The heading is placed from the stored label geometry; when the label is empty it is
			' hidden, but its designed bounds are still compared below.
			With lblInvoiceHeading
				.Top = CSng(mdLabelTop)
				.Left = CSng(mdLabelLeft)
                .Width = CSng(mdLabelWidth)
                .Text = msInvoiceLabel
            End With
        Else
            lblInvoiceHeading.Visible = False
        End If
        If lblInvoiceHeading.Top + lblInvoiceHeading.Height > lTop Then lTop = lblInvoiceHeading.Top + lblInvoiceHeading.Height

        'Set the header height.
        EstimateHeader.Height = CSng(lTop)

        ' The footer text is taken unchanged from `msFooterText`.
        txtFooterText.Text = msFooterText

        If miShowApproverName = 0 Then
            txtApprover.Visible = False
            txtApproverSign.Visible = False
        End If

        ' `miHideApprover` is tested as a Boolean, so any nonzero value hides every footer control
        ' tagged "ApprovedBy".
        If miHideApprover Then
            For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In EstimateFooter.Controls
                If ctl.Tag = "ApprovedBy" Then
                    ctl.Visible = False
                End If
            Next
        End If

        ' `yPos` holds the designed tops of the 19 label rows in display order; hiding a row
        ' shifts later rows up into earlier slots, and -1 marks a slot that must not be copied
        ' from.
        Dim yPos(0 To 18) As Single
        Dim i As Integer = 0
        Dim iLast As Integer = 0

        yPos(0) = lblProductName.Top
        yPos(1) = lblDivisionName.Top
        yPos(2) = lblProjectName.Top
        yPos(3) = lblProjectNumber.Top
        yPos(4) = lblProjectDesc.Top
        yPos(5) = lblEstimateName.Top
        yPos(6) = lblEstimateNumber.Top
        yPos(7) = lblCustom1.Top
        yPos(8) = lblCustom2.Top
        yPos(9) = lblCustom3.Top
        yPos(10) = lblCustom4.Top
        yPos(11) = lblCustom5.Top
        yPos(12) = lblCustom6.Top
        yPos(13) = lblCustom7.Top
        yPos(14) = lblCustom8.Top
        yPos(15) = lblCustom9.Top
        yPos(16) = lblCustom10.Top
        yPos(17) = lblEstimateDesc.Top
        yPos(18) = lblClientProjectNumber.Top

        If miShowClientProjectNumber <> 1 Then
            lblClientProjectNumber.Visible = False
            txtClientProjectNumber.Visible = False
        End If


        ' Each row from Custom1 onward takes the top of the row before it, so Custom1 moves to the
        ' old Estimate Number position and slot 6 is marked -1.
        If miShowEstimateNumber <> 1 Then
            For i = 18 To 7 Step -1
                yPos(i) = yPos(i - 1)
            Next
            yPos(6) = -1   'Set the position of Estimate Number to -1 so that is it never updated
            lblEstimateNumber.Visible = False
            txtRevision.Visible = False
        End If

        ' Walking down from slot 18, each unmarked slot takes the nearest earlier slot that is not
        ' -1. The descending order means each slot reads its neighbour before that neighbour is
        ' overwritten. If Estimate Number was hidden, slot 7 skips slot 6 and takes slot 5's top.
        If miEstShowProduct <> 1 Then
            For i = 18 To 1 Step -1
                If yPos(i) <> -1 Then
                    ' Slot 0 is never -1, so this search always finds a value.
                    For k As Int16 = 1 To i
                        If yPos(i - k) > -1 Then
                            yPos(i) = yPos(i - k)
                            Exit For
                        End If
                    Next
                End If
            Next
            txtProductName.Visible = False
            lblProductName.Visible = False
        End If

        ' Same compaction as for Product but starting at slot 2, so slots 0 and 1 keep their tops
        ' and every row after Division moves up one.
        If miEstShowDivision <> 1 Then
            For i = 18 To 2 Step -1
                If yPos(i) <> -1 Then
                    For k As Int16 = 1 To i
                        If yPos(i - k) > -1 Then
                            yPos(i) = yPos(i - k)
                            Exit For
                        End If
                    Next
                End If
            Next
            txtDivisionName.Visible = False
            lblDivisionName.Visible = False
        End If

        'Position Product Name
        lblProductName.Top = yPos(0)
        txtProductName.Top = yPos(0)

        'Position Division Name
        lblDivisionName.Top = yPos(1)
        txtDivisionName.Top = yPos(1)

        ' Each label and its value box share one top, so a row always moves as a pair.
        lblProjectName.Top = yPos(2)
        txtProjectShortName.Top = yPos(2)

        lblProjectNumber.Top = yPos(3)
        txtProjectNumber.Top = yPos(3)

        lblProjectDesc.Top = yPos(4)
        txtProjectDescription.Top = yPos(4)

        lblEstimateName.Top = yPos(5)
        txtEstimateName.Top = yPos(5)

        ' A hidden row may receive -1 or a top shared with a visible row; because it is invisible,
        ' only the visible rows' positions show.
        lblEstimateNumber.Top = yPos(6)
        txtRevision.Top = yPos(6)

        lblCustom1.Top = yPos(7)
        txtCustom1.Top = yPos(7)

        lblCustom2.Top = yPos(8)
        txtCustom2.Top = yPos(8)

        lblCustom3.Top = yPos(9)
        txtCustom3.Top = yPos(9)

        lblCustom4.Top = yPos(10)
        txtCustom4.Top = yPos(10)

        lblCustom5.Top = yPos(11)
        txtCustom5.Top = yPos(11)

        lblCustom6.Top = yPos(12)
        txtCustom6.Top = yPos(12)

        lblCustom7.Top = yPos(13)
        txtCustom7.Top = yPos(13)

        lblCustom8.Top = yPos(14)
        txtCustom8.Top = yPos(14)

        lblCustom9.Top = yPos(15)
        txtCustom9.Top = yPos(15)

        lblCustom10.Top = yPos(16)
        txtCustom10.Top = yPos(16)

        lblEstimateDesc.Top = yPos(17)
        txtHeaderDescription.Top = yPos(17)

        lblClientProjectNumber.Top = yPos(18)
        txtClientProjectNumber.Top = yPos(18)


        ' Only the value 1 keeps the group footer on a single page.
        If miKeepFooterTogether = 1 Then GroupFooter1.KeepTogether = True Else GroupFooter1.KeepTogether = False
        ' The four page-number labels are always shown or hidden together, and both branches set
        ' them explicitly.
        If miHidePageNumbers = 1 Then
            lblPage1.Visible = False
            lblPage2.Visible = False
            lblPage3.Visible = False
            lblPage4.Visible = False
        Else
            lblPage1.Visible = True
            lblPage2.Visible = True
            lblPage3.Visible = True
            lblPage4.Visible = True
        End If

    End Sub
End Class
End Namespace
