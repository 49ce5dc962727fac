' Lays out a media insertion order report grouped by publication, driven by the report engine's
' section Format events. ReportStart prepares the logo, the saved-row holder and two fonts that
' later events switch between. Each publication header builds the mailing block and zeroes the
' running totals. Each purchase-order header then adds its amounts to those totals, attaches a
' filtered premium subreport and stacks its controls. The publication footer prints the sums, so
' the header, each order and the footer must format in that order.
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports

Public Class rptMediaInsertionOrderByPub
    Const initTop As Double = 0.0
    Const topOffset As Double = 0.2
    Public dvPremiums As DataView
    ''' <summary>
    ''' Image source passed to setLogo when the report starts.
    ''' </summary>
    Public msGLCompanyLogo As String

    Dim d As New DAL
    Dim row As DataRow
    ''' <summary>
    ''' Created in ReportStart and filled in PublicationHeader_Format, so it must exist before any
    ''' publication header is formatted.
    ''' </summary>
    Dim prevFields As Reports.Framework.PrevReportFields
    ''' <summary>
    ''' Running vertical positions used by formatDetailControls and formatInfoControls; each call
    ''' that places a control moves the matching cursor down.
    ''' </summary>
    Dim detailTop As Double = 0.0
    Dim infoTop As Double = 0.0
    Dim fontDefault As System.Drawing.Font
    Dim fontMinor As System.Drawing.Font
    ''' <summary>
    ''' Per-publication sums, zeroed in PublicationHeader_Format, added to in POHeader_Format and
    ''' printed in PublicationFooter_Format.
    ''' </summary>
    Private dTotalNonTaxAmount As Double
    Private dSalesTaxAmount As Double

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub rptInsertionOrder_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        setLogo(Me.Image1, msGLCompanyLogo)
        prevFields = New GALTEVIO.Reports.Framework.PrevReportFields
        ' fontDefault keeps the order number's own size so Watermark_Format can switch back to it
        ' after using the 7-point fontMinor.
        fontDefault = New Drawing.Font(txtOrderNumber.Font.FontFamily.Name, txtOrderNumber.Font.Size)
        fontMinor = New System.Drawing.Font(txtOrderNumber.Font.FontFamily.Name, 7)
    End Sub


    Private Sub PublicationHeader_Format(sender As Object, e As EventArgs) Handles PublicationHeader.Format
        Dim sMediaAddress As String = ""
        Dim sContact As String = ""
        Dim sPremiums As String = ""
        Dim sPosition As String = ""
        Dim dblTop As Double = 2.3

        ' The fields below are read from the row saved here.
        prevFields.SaveRow(Me.Fields)
        sContact = m.OverrideBlank(prevFields("MediaContactName"), m.OverrideBlank(prevFields("Contact")))
        sMediaAddress = formatAddress(m.OverrideNull(prevFields("CMAddress1")), m.OverrideNull(prevFields("CMAddress2")), m.OverrideNull(prevFields("CMAddress3")), m.OverrideNull(prevFields("CMCity")), m.OverrideNull(prevFields("CMState")), m.OverrideNull(prevFields("CMPostalCode")), m.OverrideNull(prevFields("CMCountry")))
        sPosition = m.OverrideBlank(prevFields("PositionName"))
        ' The CM address fields are used first, and the plain address fields only when the CM
        ' result is empty or all spaces.
        If sMediaAddress.Trim.Length = 0 Then
            sMediaAddress = formatAddress(m.OverrideNull(prevFields("Address1")), m.OverrideNull(prevFields("Address2")), m.OverrideNull(prevFields("Address3")), m.OverrideNull(prevFields("City")), m.OverrideNull(prevFields("State")), m.OverrideNull(prevFields("PostalCode")), m.OverrideNull(prevFields("Country")))
        End If

        ' A non-empty contact is put on its own line above the address.
        If sContact.Length > 0 Then
            txtPOAddress.Value = sContact & vbCrLf & sMediaAddress
        Else
            txtPOAddress.Value = sMediaAddress
        End If

        ' Zeroing here starts each publication's totals fresh before its purchase orders add to
        ' them.
        dTotalNonTaxAmount = 0.0
        dSalesTaxAmount = 0.0
    End Sub


    Private Sub Watermark_Format(sender As Object, e As EventArgs) Handles Watermark.Format
        ' Only status 4 hides the draft label and keeps the normal font. Any other status shows
        ' the label and puts the localized NOT APPROVED text in the smaller font in place of the
        ' order number.
        If m.OverrideBlank(Me.Fields("Status").Value, 0L, "") = 4L Then
            lblDraft.Visible = False
            txtOrderNumber.Font = fontDefault
        Else
            lblDraft.Visible = True
            txtOrderNumber.Font = fontMinor
            txtOrderNumber.Value = Me.localize("|35976|NOT APPROVED|")
        End If

        lblVersion.Text = m.OverrideBlank(Me.Fields("DisplayStatus").Value, "")
        ' The order number box shows only when DisplayStatus gives text.
        If lblVersion.Text.Length > 0 Then
            boxOrderNumber.Visible = True
        Else
            boxOrderNumber.Visible = False
        End If
    End Sub


    Private Sub POHeader_Format(sender As Object, e As EventArgs) Handles POHeader.Format
        ' The premium subreport is attached only when the row carries a premiums label.
        If (m.OverrideNull(Me.Fields("PremiumsLabel").Value, "").Length > 0) Then
            Dim rptPremium As New GALTEVIO.Reports.StandardReports.rptMediaInsertionOrderPremium
            ' This changes RowFilter on the shared dvPremiums view, so the count and data source
            ' below see only this order's premium rows.
            Me.dvPremiums.RowFilter = "PurchaseOrderKey = " & m.OverrideBlank(Me.Fields("PurchaseOrderKey").Value, 0L, "")
            rptPremium.premiumCount = Me.dvPremiums.Count
            rptPremium.DataSource = Me.dvPremiums
            rptPremium.resizeControls = True
            srptPremium.Report = rptPremium
        End If

        ' Each purchase order adds its amounts to the publication sums that the footer prints.
        dTotalNonTaxAmount += m.OverrideBlank(Me.Fields("TotalNonTaxAmount").Value, 0.0, "", 2)
        dSalesTaxAmount += m.OverrideBlank(Me.Fields("SalesTaxAmount").Value, 0.0, "", 2)

        ' Each control is placed directly under the bottom of the one before it, for example Top
        ' 0.5 and Height 0.2 put the next control at 0.7. Labels share the Top of the value they
        ' name, and the gross and net amounts line up with txtSpace.
        txtIssueDatePrev.Top = txtIssueDate.Top + txtIssueDate.Height
        txtSpace.Top = txtIssueDatePrev.Top + txtIssueDatePrev.Height
        txtSpacePrev.Top = txtSpace.Top + txtSpace.Height
        lblSpace.Top = txtSpace.Top
        txtGrossAmount.Top = txtSpace.Top
        txtNetAmount.Top = txtSpace.Top
        ' Cancelled amounts line up with the previous-space row rather than the current one.
        txtCancelledGrossAmount.Top = txtSpacePrev.Top
        txtCancelledNetAmount.Top = txtSpacePrev.Top
        txtPurchaseUnits.Top = txtSpacePrev.Top + txtSpacePrev.Height
        txtPurchaseUnitsPrev.Top = txtPurchaseUnits.Top + txtPurchaseUnits.Height
        lblPurchaseUnits.Top = txtPurchaseUnits.Top
        txtRate.Top = txtPurchaseUnitsPrev.Top + txtPurchaseUnitsPrev.Height
        txtRatePrev.Top = txtRate.Top + txtRate.Height
        lblRate.Top = txtRate.Top
        txtPosition.Top = txtRatePrev.Top + txtRatePrev.Height
        txtPositionPrev.Top = txtPosition.Top + txtPosition.Height
        lblPosition.Top = txtPosition.Top
        lblPremiums.Top = txtPositionPrev.Top + txtPositionPrev.Height
        srptPremium.Top = lblPremiums.Top
        txtPremiumChanges.Top = lblPremiums.Top + lblPremiums.Height
        txtAd.Top = txtPremiumChanges.Top + txtPremiumChanges.Height
        txtAdPrev.Top = txtAd.Top + txtAd.Height
        lblAd.Top = txtAd.Top
        txtMaterials.Top = txtAdPrev.Top + txtAdPrev.Height
        lblMaterials.Top = txtMaterials.Top
        lblUserDate1.Top = txtMaterials.Top + txtMaterials.Height
        txtUserDate1.Top = txtMaterials.Top + txtMaterials.Height
        lblUserDate2.Top = txtUserDate1.Top + txtUserDate1.Height
        txtUserDate2.Top = txtUserDate1.Top + txtUserDate1.Height
        lblUserDate3.Top = txtUserDate2.Top + txtUserDate2.Height
        txtUserDate3.Top = txtUserDate2.Top + txtUserDate2.Height
        lblUserDate4.Top = txtUserDate3.Top + txtUserDate3.Height
        txtUserDate4.Top = txtUserDate3.Top + txtUserDate3.Height
        lblUserDate5.Top = txtUserDate4.Top + txtUserDate4.Height
        txtUserDate5.Top = txtUserDate4.Top + txtUserDate4.Height
        lblUserDate6.Top = txtUserDate5.Top + txtUserDate5.Height
        txtUserDate6.Top = txtUserDate5.Top + txtUserDate5.Height
        txtSpacer.Top = txtUserDate6.Top + txtUserDate6.Height
    End Sub

    Private Sub formatDetailControls(ByRef dataItem As GrapeCity.ActiveReports.SectionReportModel.TextBox, ByVal [data] As String, Optional ByRef labelItem As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing, Optional premGross As Object = Nothing, Optional premNet As Object = Nothing)
        ' Only a non-empty value is shown and advances detailTop by its height, for example
        ' detailTop 1.0 and Height 0.2 leave 1.2. An empty value hides the control and its label
        ' without moving the cursor.
        If Data.Length > 0 Then
            If Not labelItem Is Nothing Then
                labelItem.Visible = True
            End If
            dataItem.Visible = True
            dataItem.Value = [Data]
            If Not labelItem Is Nothing Then
                labelItem.Top = detailTop
            End If
            dataItem.Top = detailTop
            detailTop += dataItem.Height
        Else
            If Not labelItem Is Nothing Then
                labelItem.Visible = False
            End If
            dataItem.Visible = False
        End If
    End Sub

    Private Sub formatInfoControls(ByRef labelItem As GrapeCity.ActiveReports.SectionReportModel.Label, ByRef dataItem As GrapeCity.ActiveReports.SectionReportModel.TextBox, ByVal [label] As String, ByVal [data] As String)
        ' A row is placed only when both label and value are non-empty, and then infoTop moves by
        ' the fixed topOffset of 0.2 whatever the control heights are. Otherwise the controls are
        ' left as they are.
        If label.Length > 0 And Data.Length > 0 Then
            labelItem.Visible = True
            dataItem.Visible = True
            labelItem.Value = [Label] & ":"
            dataItem.Value = m.FormatDate([Data], culture, 0)
            labelItem.Top = infoTop
            dataItem.Top = infoTop
            infoTop += topOffset
        End If
    End Sub

    Private Sub PublicationFooter_Format(sender As Object, e As EventArgs) Handles PublicationFooter.Format
        txtTotalNetAmount.Value = dTotalNonTaxAmount
        txtTax.Value = dSalesTaxAmount
        ' The grand total is net plus tax, for example 100.00 and 8.25 give 108.25.
        txtGrandTotal.Value = txtTotalNetAmount.Value + txtTax.Value
    End Sub
End Class
