' Sets up an estimate report's layout and fonts before it prints. CustomizeEstimate reads the
' template values held in the row columns and the m-prefixed fields. It applies them to the
' stylesheet, places the header controls and sets the header height to the lowest bottom edge
' among them. It then moves the label rows up to fill the gaps left by hidden rows. NoTemplate
' applies fixed Arial styles and display flags instead. GroupHeader1_Format fills the revision
' text box each time a group header is formatted.
Imports System.Drawing.Printing
Imports System.Drawing
Imports WJFramework.Framework
Imports WJFramework.Framework.ClassModules.SystemConstants
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Partial Public Class rptEstimate
    Inherits Framework.ActiveReportBase

#Region " Declarations "

#End Region


#Region " Subroutines by category "

#Region " Utility "

    ''' <summary>
    ''' Applies the template settings in a fixed order: repeat style, fonts, header control
    ''' positions, header height, approver and footer options, label row collapsing, then footer and
    ''' page-number flags. The header height depends on every control being placed first, so
    ''' positioning must stay ahead of the EstimateHeader.Height assignment.
    ''' </summary>
    Private Sub CustomizeEstimate()
        Dim slogoPath As String
        ' Starts at zero so that, when the company address is hidden, the billing address alone
        ' sets the first bottom edge.
        Dim blackBarHeight As Double = 0
        ' options that control rows

        'control the repeat header
        If miRepeatHeader = 1 Then
            ' OnPageIncludeNoDetail repeats both headers on every page, including pages that carry
            ' no detail rows.
            EstimateHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
            GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
        Else
            ' Any value other than 1 turns repeating off for both headers.
            EstimateHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.None
            GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.None
        End If

        ' style sheet components
        Dim ssComponent As GrapeCity.ActiveReports.SectionReportModel.Style
        With Me.StyleSheet
            ssComponent = .Item("Label")
            ' The Label style takes only a font name and size from the row; its bold and italic
            ' keep their designed values.
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("LabelSize"), 8))
            ' When fontOverride is set, every style below is forced to Arial, but size, bold and
            ' italic still come from the row. Each block reads the same four settings from columns
            ' with its own prefix.
            ssComponent.FontName = IIf(Me.fontOverride, "Arial", m.OverrideNull(Me.row.Item("LabelFontName"), "Arial"))
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("LabelSize"), 8))

            ssComponent = .Item("Address")
            ssComponent.FontName = IIf(Me.fontOverride, "Arial", m.OverrideNull(Me.row.Item("AddressFont"), "Arial"))
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("AddressSize"), 8))
            ssComponent.FontBold = m.DBBool(Me.row.Item("AddressBold"))
            ssComponent.FontItalic = m.DBBool(Me.row.Item("AddressItalic"))

            ssComponent = .Item("Header")
            ssComponent.FontName = IIf(Me.fontOverride, "Arial", m.OverrideNull(Me.row.Item("HeaderFont"), "Arial"))
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("HeaderSize"), 8))
            ssComponent.FontBold = m.DBBool(Me.row.Item("HeaderBold"))
            ssComponent.FontItalic = m.DBBool(Me.row.Item("HeaderItalic"))

            ssComponent = .Item("SummarySubject")
            ssComponent.FontName = IIf(Me.fontOverride, "Arial", m.OverrideNull(Me.row.Item("SSubjectFont"), "Arial"))
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("SSubjectSize"), 8))
            ssComponent.FontBold = m.DBBool(Me.row.Item("SSubjectBold"))
            ssComponent.FontItalic = m.DBBool(Me.row.Item("SSubjectItalic"))

            ssComponent = .Item("SummaryDescription")
            ssComponent.FontName = IIf(Me.fontOverride, "Arial", m.OverrideNull(Me.row.Item("SDescFont"), "Arial"))
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("SDescSize"), 8))
            ssComponent.FontBold = m.DBBool(Me.row.Item("SDescBold"))
            ssComponent.FontItalic = m.DBBool(Me.row.Item("SDescItalic"))

            ssComponent = .Item("TrackingSubject")
            ssComponent.FontName = IIf(Me.fontOverride, "Arial", m.OverrideNull(Me.row.Item("TSubjectFont"), "Arial"))
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("TSubjectSize"), 8))
            ssComponent.FontBold = m.DBBool(Me.row.Item("TSubjectBold"))
            ssComponent.FontItalic = m.DBBool(Me.row.Item("TSubjectItalic"))

            ssComponent = .Item("TrackingDescription")
            ssComponent.FontName = IIf(Me.fontOverride, "Arial", m.OverrideNull(Me.row.Item("TDescFont"), "Arial"))
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("TDescSize"), 8))
            ssComponent.FontBold = m.DBBool(Me.row.Item("TDescBold"))
            ssComponent.FontItalic = m.DBBool(Me.row.Item("TDescItalic"))

            ssComponent = .Item("DetailHeader")
            ssComponent.FontName = IIf(Me.fontOverride, "Arial", m.OverrideNull(Me.row.Item("DHeaderFont"), "Arial"))
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("DHeaderSize"), 8))
            ssComponent.FontBold = m.DBBool(Me.row.Item("DHeaderBold"))
            ssComponent.FontItalic = m.DBBool(Me.row.Item("DHeaderItalic"))

            ssComponent = .Item("DetailBody")
            ssComponent.FontName = IIf(Me.fontOverride, "Arial", m.OverrideNull(Me.row.Item("DDetailFont"), "Arial"))
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("DDetailSize"), 8))
            ssComponent.FontBold = m.DBBool(Me.row.Item("DDetailBold"))
            ssComponent.FontItalic = m.DBBool(Me.row.Item("DDetailItalic"))

            ' Kept on the report rather than in a style; NoTemplate sets the same field to 3.
            Me.miHeaderBorderStyle = m.OverrideNull(Me.row.Item("DHeaderBorderStyle"), 3)

            ' Only this template path sets the Footer style; NoTemplate leaves it as designed.
            ssComponent = .Item("Footer")
            ssComponent.FontName = IIf(Me.fontOverride, "Arial", m.OverrideNull(Me.row.Item("FooterFont"), "Arial"))
            ssComponent.FontSize = CSng(m.OverrideNull(Me.row.Item("FooterSize"), 8))
            ssComponent.FontBold = m.DBBool(Me.row.Item("FooterBold"))
            ssComponent.FontItalic = m.DBBool(Me.row.Item("FooterItalic"))
        End With

        ' position all items horizontally and vertically in the right place based on the stored positions

        'address
        If (mlEstimateTemplateKey > 0 And mlTemplateAddressKey = 0) Then
            ' A template with no address key hides the company address, and the address then adds
            ' nothing to the header height.
            txtAddress.Visible = False
        Else
            With txtAddress
                ' Top, left and width come from stored positions; the height stays as designed and
                ' is used for the bottom edge below.
                .Top = mdCompanyAddressTop
                .Left = mdCompanyAddressLeft
                .Width = mdCompanyAddressWidth
                'Check for a company address before binding the address to the address field.
                ' If there is an address then the company name and address
                ' will be displayed.
                If mlTemplateAddressKey > 0 Then
                    Dim saddress As String
                    ' Phone and fax are added on their own labelled lines only when the flag is 1
                    ' and each value is non-empty.
                    saddress = formatAddress(msAddress1, msAddress2, msAddress3, msCity, msState, msPostalCode, msCountry)
                    If miAddPhoneFaxToAddress = 1 Then
                        If Len(m.OverrideNull(Me.Fields.Item("Phone").Value, "")) > 0 Then
                            saddress = saddress & vbCrLf & "Phone: " & m.OverrideNull(Me.Fields.Item("Phone").Value, "")
                        End If
                        If Len(m.OverrideNull(Me.Fields.Item("Fax").Value, "")) > 0 Then
                            saddress = saddress & vbCrLf & "Fax: " & m.OverrideNull(Me.Fields.Item("Fax").Value, "")
                        End If
                    End If
                    ' When the text is blank after trimming, the company name is also left out.
                    ' Otherwise the name goes first unless miHideCompanyName is nonzero, and the
                    ' GL company name is used when GLCompanyKey is above 0.
                    If saddress.Trim.Length > 0 Then
                        If miHideCompanyName = 0 Then
                            If m.OverrideNull(Me.Fields.Item("GLCompanyKey").Value, 0) > 0 Then ' is a GL Company
                                .Value = m.OverrideNull(Me.Fields.Item("GLCCompanyName").Value, "") & vbCrLf & saddress
                            Else ' Company
                                .Value = m.OverrideNull(Me.Fields.Item("CompanyName").Value, "") & vbCrLf & saddress
                            End If
                        Else
                            .Value = saddress
                        End If
                    Else
                        ' A single space is written instead of an empty string.
                        .Value = " "
                    End If
                Else
                    ' This branch runs when the address key is 0 or less. A template key of 0 with
                    ' an address key of 0 was already hidden above, so with a template this only
                    ' happens for a negative address key. Without a template the box keeps its
                    ' existing value.
                    If mlEstimateTemplateKey > 0 Then
                        .Value = " "
                    End If
                End If
            End With
            ' Counted only when the address is shown, because the hidden branch skips this line.
            blackBarHeight = txtAddress.Top + txtAddress.Height
        End If

        With Me.txtBillingAddress
            .Top = mdClientAddressTop
            .Width = mdClientAddressWidth
            .Left = mdClientAddressLeft
        End With
        ' The billing address is always positioned and always competes for the lowest bottom edge.
        If (txtBillingAddress.Top + txtBillingAddress.Height > blackBarHeight) Then blackBarHeight = txtBillingAddress.Top + txtBillingAddress.Height


        'check for logo or custom logo
        slogoPath = m.LogoPath(Me.rootPath, "", Nothing)
        ' A custom logo needs both the flag set to 1 and a template key. The file name is the logo
        ' path plus "Estimate" plus the key, with no extension; for example, key 42 gives
        ' "<path>Estimate42".
        If miCustomLogo = 1 And mlEstimateTemplateKey > 0 Then
            If m.FileExists(slogoPath & "Estimate" & mlEstimateTemplateKey) Then
                With Me.Image1
                    ' The bytes are read into memory and the image is decoded from a MemoryStream.
                    ' Image.FromStream needs that stream open while the image is used, so ms is
                    ' not disposed here.
                    Dim b() As Byte = System.IO.File.ReadAllBytes(slogoPath & "Estimate" & mlEstimateTemplateKey)
                    Dim ms As New System.IO.MemoryStream(b)
                    .Image = System.Drawing.Image.FromStream(ms)
                    .Visible = True
                    ' Zoom scales the picture to fit the stored logo box while keeping its aspect
                    ' ratio, anchored top-left.
                    .SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
                    .PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
                    .Top = mdLogoTop
                    .Left = mdLogoLeft
                    .Height = mdLogoHeight
                    .Width = mdLogoWidth
                End With
            Else
                Image1.Visible = False
                ' Zeroing the height stops a missing logo file from pushing the header down in the
                ' bottom-edge check.
                Image1.Height = 0
            End If
        Else
            ' Here the height is left as designed, so the check below still counts the hidden
            ' image's designed bottom edge.
            Image1.Visible = False
        End If
        ' Visibility is not tested, so any Image1 with a nonzero height contributes to the header
        ' height.
        If (Image1.Top + Image1.Height > blackBarHeight) Then blackBarHeight = Image1.Top + Image1.Height


        'invoice heading 
        If msInvoiceLabel.Length > 0 Then
            ' The heading is placed and filled only when a label text exists. When hidden, it
            ' keeps its designed position, and that position is still measured below.
            With Me.lblInvoiceHeading
                .Top = mdLabelTop
                .Left = mdLabelLeft
                .Width = mdLabelWidth
                .Text = msInvoiceLabel
            End With
        Else
            lblInvoiceHeading.Visible = False
        End If
        If (lblInvoiceHeading.Top + lblInvoiceHeading.Height > blackBarHeight) Then blackBarHeight = lblInvoiceHeading.Top + lblInvoiceHeading.Height


        ' The header becomes as tall as the lowest bottom edge. For example, an address bottom of
        ' 1.5, a billing bottom of 1.8 and a logo bottom of 1.2 give a height of 1.8.
        EstimateHeader.Height = blackBarHeight

        Me.txtFooterText.Text = Me.msFooterText

        ' The approver name is hidden only when the flag is exactly 0.
        If miShowApproverName = 0 Then
            txtApprover.Visible = False
        End If
        ' Treated as a Boolean, so any nonzero value hides every EstimateFooter control tagged
        ' "ApprovedBy".
        If miHideApprover Then
            For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In EstimateFooter.Controls
                If ctl.Tag = "ApprovedBy" Then ctl.Visible = False
            Next
        End If

        'locations of various fields
        Dim llocs(18) As Single
        Dim looper As Integer = 0
        Dim startLoop As Integer = 0
        Dim i As Short, ii As Short
        ' Holds the designed tops of the 19 label rows, indexed 0 to 18. Hidden rows are collapsed
        ' by shifting tops within this array, and -1 marks a vacated slot that later passes skip.
        llocs(0) = lblProductName.Top
        llocs(1) = lblDivisionName.Top
        llocs(2) = lblProjectName.Top
        llocs(3) = lblProjectNumber.Top
        llocs(4) = lblProjectDesc.Top
        llocs(5) = lblEstimateName.Top
        llocs(6) = lblEstimateNumber.Top
        llocs(7) = lblCustom1.Top
        llocs(8) = lblCustom2.Top
        llocs(9) = lblCustom3.Top
        llocs(10) = lblCustom4.Top
        llocs(11) = lblCustom5.Top
        llocs(12) = lblCustom6.Top
        llocs(13) = lblCustom7.Top
        llocs(14) = lblCustom8.Top
        llocs(15) = lblCustom9.Top
        llocs(16) = lblCustom10.Top
        llocs(17) = lblEstimateDesc.Top
        llocs(18) = lblClientProjectNumber.Top

        ' hide client project number if we don't want to display it
        If miShowClientProjectNumber <> 1 Then
            ' Only the controls are hidden. Slot 18 is not vacated, so no other row moves for it.
            lblClientProjectNumber.Visible = False
            Me.txtClientProjectNumber.Visible = False
        End If

        If Me.miShowEstimateNumber <> 1 Then
            ' Each row from index 7 to 18 takes the top of the row above it. For example, with
            ' tops 1.2 at index 6 and 1.4 at index 7, Custom1 moves to 1.2. Slot 6 is then marked
            ' -1 so the passes below skip it.
            For i = 18 To 7 Step -1
                llocs(i) = llocs(i - 1)
            Next
            llocs(6) = -1
            lblEstimateNumber.Visible = False
            txtRevision.Visible = False
        End If


        If miEstShowProduct <> 1 Then
            ' Runs downward so that each slot copies a value not yet changed in this pass; running
            ' upward would collapse every row onto index 0. Each live slot takes the nearest
            ' earlier top that is not -1. For example, if slot 6 is -1, slot 7 takes slot 5's top.
            For i = 18 To 1 Step -1
                If llocs(i) <> -1 Then
                    For ii = 1 To i
                        If llocs(i - ii) > -1 Then
                            llocs(i) = llocs(i - ii)
                            Exit For
                        End If
                    Next
                End If
            Next
            'for reports like estimates, there might be a requirement to not show the product name
            Me.txtProductName.Visible = False
            Me.lblProductName.Visible = False
        End If

        If miEstShowDivision <> 1 Then
            ' Starts at index 2 so that slot 1 keeps its current top. If the product row was also
            ' collapsed, slot 1 already holds the original top of slot 0, so the project row lands
            ' at the very top, two rows up.
            For i = 18 To 2 Step -1
                If llocs(i) <> -1 Then
                    For ii = 1 To i
                        If llocs(i - ii) > -1 Then
                            llocs(i) = llocs(i - ii)
                            Exit For
                        End If
                    Next
                End If
            Next
            'for reports like estimates, there might be a requirement to not show the division name
            Me.txtDivisionName.Visible = False
            Me.lblDivisionName.Visible = False
        End If

        ' Each label and its value box share one slot. The estimate description uses slot 17 and
        ' the client project number slot 18, whatever order the assignments appear in.
        lblProductName.Top = llocs(0)
        Me.txtProductName.Top = llocs(0)
        lblDivisionName.Top = llocs(1)
        Me.txtDivisionName.Top = llocs(1)
        lblProjectName.Top = llocs(2)
        Me.txtProjectShortName.Top = llocs(2)
        lblProjectNumber.Top = llocs(3)
        Me.txtProjectNumber.Top = llocs(3)
        lblProjectDesc.Top = llocs(4)
        Me.txtProjectDescription.Top = llocs(4)
        lblEstimateName.Top = llocs(5)
        Me.txtEstimateName.Top = llocs(5)
        lblEstimateNumber.Top = llocs(6)
        Me.txtRevision.Top = llocs(6)
        lblCustom1.Top = llocs(7)
        Me.txtCustom1.Top = llocs(7)
        lblCustom2.Top = llocs(8)
        Me.txtCustom2.Top = llocs(8)
        lblCustom3.Top = llocs(9)
        Me.txtCustom3.Top = llocs(9)
        lblCustom4.Top = llocs(10)
        Me.txtCustom4.Top = llocs(10)
        lblCustom5.Top = llocs(11)
        Me.txtCustom5.Top = llocs(11)
        lblCustom6.Top = llocs(12)
        Me.txtCustom6.Top = llocs(12)
        lblCustom7.Top = llocs(13)
        Me.txtCustom7.Top = llocs(13)
        lblCustom8.Top = llocs(14)
        Me.txtCustom8.Top = llocs(14)
        lblCustom9.Top = llocs(15)
        Me.txtCustom9.Top = llocs(15)
        lblCustom10.Top = llocs(16)
        Me.txtCustom10.Top = llocs(16)
        lblClientProjectNumber.Top = llocs(18)
        Me.txtClientProjectNumber.Top = llocs(18)
        lblEstimateDesc.Top = llocs(17)
        Me.txtHeaderDescription.Top = llocs(17)


        'keep footer together
        If miKeepFooterTogether = 1 Then
            ' Asks the report engine not to split GroupFooter1 across pages; any flag other than 1
            ' allows a split.
            Me.GroupFooter1.KeepTogether = True
        Else
            Me.GroupFooter1.KeepTogether = False
        End If

        'hide page numbers
        If miHidePageNumbers = 1 Then
            ' All four page labels hide together only when the flag is 1; any other value shows
            ' them all.
            lblPage1.Visible = False : lblPage2.Visible = False : lblPage3.Visible = False : lblPage4.Visible = False
        Else
            lblPage1.Visible = True : lblPage2.Visible = True : lblPage3.Visible = True : lblPage4.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Used when no template applies. It gives each style a fixed Arial 8-point setting with set
    ''' bold and italic values, sets the header border style, and sets several display flags. It
    ''' does not move controls or change the header height.
    ''' </summary>
    Private Sub NoTemplate()

        Dim blackBarHeight As Double = 0
        'style sheet components - defaults when no template is set
        Dim ssComponent As GrapeCity.ActiveReports.SectionReportModel.Style
        With Me.StyleSheet
            ssComponent = .Item("Label")
            ssComponent.FontSize = 14.0F
            ssComponent.FontName = "Arial"
            ssComponent.FontSize = 8.0F

            ssComponent = .Item("Address")
            ssComponent.FontSize = 8.0F
            ssComponent.FontName = "Arial"
            ssComponent.FontSize = 8.0F
            ssComponent.FontBold = True
            ssComponent.FontItalic = False

            ssComponent = .Item("Header")
            ssComponent.FontSize = 8.0F
            ssComponent.FontName = "Arial"
            ssComponent.FontSize = 8.0F
            ssComponent.FontBold = True
            ssComponent.FontItalic = False

            ssComponent = .Item("SummarySubject")
            ssComponent.FontSize = 8.0F
            ssComponent.FontName = "Arial"
            ssComponent.FontSize = 8.0F
            ssComponent.FontBold = True
            ssComponent.FontItalic = False

            ssComponent = .Item("SummaryDescription")
            ssComponent.FontSize = 8.0F
            ssComponent.FontName = "Arial"
            ssComponent.FontSize = 8.0F
            ssComponent.FontBold = False
            ssComponent.FontItalic = True

            ssComponent = .Item("TrackingSubject")
            ssComponent.FontSize = 8.0F
            ssComponent.FontName = "Arial"
            ssComponent.FontSize = 8.0F
            ssComponent.FontBold = False
            ssComponent.FontItalic = True

            ssComponent = .Item("TrackingDescription")
            ssComponent.FontSize = 8.0F
            ssComponent.FontName = "Arial"
            ssComponent.FontSize = 8.0F
            ssComponent.FontBold = False
            ssComponent.FontItalic = False

            ssComponent = .Item("DetailHeader")
            ssComponent.FontSize = 8.0F
            ssComponent.FontName = "Arial"
            ssComponent.FontSize = 8.0F
            ssComponent.FontBold = True
            ssComponent.FontItalic = False


            ssComponent = .Item("DetailBody")
            ssComponent.FontSize = 8.0F
            ssComponent.FontName = "Arial"
            ssComponent.FontSize = 8.0F
            ssComponent.FontBold = False
            ssComponent.FontItalic = False

            ' Same value as the field gets in CustomizeEstimate when no setting is supplied there.
            Me.miHeaderBorderStyle = 3
        End With

        ' Shows the project description and sets the rate, quantity, expense quantity and expense
        ' rate flags to 0.
        mbShowProjectDescription = True
        Me.miEstShowRate = 0
        Me.miEstShowQuantity = 0
        Me.miEstShowExpQuantity = 0
        Me.miEstShowExpRate = 0
    End Sub

#End Region

#Region " Events "
    Private Sub GroupHeader1_Format(sender As Object, e As EventArgs) Handles GroupHeader1.Format
        ' Runs on each group header format, so the text follows the current record, e.g. "1005
        ' Rev: 2". It is filled even when the estimate number row was hidden during customization.
        txtRevision.Text = m.OverrideNull(Me.Fields.Item("EstimateNumber").Value, "") & " Rev: " & m.OverrideNull(Me.Fields.Item("Revision").Value, "")
    End Sub
#End Region

#End Region

End Class
End Namespace
