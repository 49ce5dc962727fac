' Lays out and fills a purchase-order report on the ActiveReports section model, shaping each
' section in its Format and BeforePrint handlers from the bound fields and from option fields the
' caller sets before the run. PONumberHeader_Format saves the current row into moPrevFields and
' builds the vendor and company address blocks. POFooter_Format later reads that saved row to
' choose which subtotal, tax and total lines appear and where they sit, stacking them with a
' running offset. While the footer is formatting, mbFooterInProcess makes the PO-number header
' skip its data work; PONumberFooter_AfterPrint clears the flag. Custom fields, spec sheets and
' applied vouchers print as subreports filled from stored procedures through the DAL.
Imports GALTEVIO.DateAndTime
Imports GALTEVIO.Modules.Reports
Imports GALTEVIO.Modules.Reports.SourceFiles
Imports GALTEVIO.Reports.Framework
Imports System.Drawing
Imports System.Windows.Forms
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
    Partial Public Class rptPurchaseOrder
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase
        ''' <summary>
        ''' Logo source handed to setLogo when the report starts, so it must be assigned before the
        ''' run begins.
        ''' </summary>
        Public msGLCompanyLogo As String = String.Empty
        ''' <summary>
        ''' Status of the row last fetched, stored by FetchData and read by POHeader_Format; a value
        ''' below 4 always shows the signature block.
        ''' </summary>
        Dim iStatus As Short
        ''' <summary>
        ''' Row saved by the PO-number header, so the footer can still read that order's tax keys,
        ''' names and key after the data has moved on.
        ''' </summary>
        Dim moPrevFields As GALTEVIO.Reports.Framework.PrevReportFields
        ''' <summary>
        ''' True from the start of POFooter_Format until PONumberFooter_AfterPrint, so
        ''' PONumberHeader_Format does not save a row or rebuild addresses while the footer is laid
        ''' out.
        ''' </summary>
        Dim mbFooterInProcess As Boolean
        ''' <summary>
        ''' When True, footer text prints below the signature block through txtFooterTextBelow
        ''' rather than above it through txtFooterText.
        ''' </summary>
        Public poFooterBelowSignature As Boolean
        ''' <summary>
        ''' Digits after the decimal point for unit cost; ReportStart turns this into the text box
        ''' format, so the value must be set before the run.
        ''' </summary>
        Dim miUnitCostDecimalPlaces As Integer = 2
        Dim miQtyDecimalPlaces As Integer = 2
        ''' <summary>
        ''' This field and the next two are compared with CheckState.Checked (1) to decide whether
        ''' client, division and client project number are printed.
        ''' </summary>
        Dim miPrintClient As Integer = 0
        Dim miPrintDivision As Integer = 0
        Dim miPOPrintClientProjectNumber As Integer = 0
        Public WithEvents lblProject As GrapeCity.ActiveReports.SectionReportModel.Label
        Public WithEvents txtProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected f As New GALTEVIO.Framework.Functions
        Public msForeignCurrencyID As String = ""
        Private WithEvents txtFooterTextBelow As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' When True, ReportStart passes the whole report to removeCurrencyFormats after setting
        ''' the numeric formats.
        ''' </summary>
        Public mbRemoveCurrencyFormats As Boolean
        Public showTask As Boolean
        ''' <summary>
        ''' This flag and miPOHideVendorPaymentDetails together decide whether the applied-voucher
        ''' subreport appears in the footer.
        ''' </summary>
        Public mbHasAppliedVoucher As Boolean
        Private WithEvents srVoucherApplied As GrapeCity.ActiveReports.SectionReportModel.SubReport
        ''' <summary>
        ''' Zero keeps the accepted/approved signature block; any other value hides it once the
        ''' status is 4 or above, and the footer then does not reserve space for it.
        ''' </summary>
        Public miPOHideApprovedBy As Integer
        Private WithEvents lblDescription As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents txtEmailOrderedBy As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents lblEmail As GrapeCity.ActiveReports.SectionReportModel.Label
        Public miPOHideVendorPaymentDetails As Integer
        Public showOrderedByEmail As Boolean
        Private WithEvents lblRevision As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents txtVendorContactName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtApprovedByName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents linAcceptedDate As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents linApprovedDate As GrapeCity.ActiveReports.SectionReportModel.Line
        ''' <summary>
        ''' A non-empty key lets the media contact name take the place of the vendor contact at the
        ''' top of the vendor address.
        ''' </summary>
        Public restrictUserKey As String

        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' Localized captions are keyed by control name or string key; the localize calls
            ' further down look up the S_ entries by those keys.
            loadLanguage("{'txtSubject':{},'txtAcceptedByLine':{},'S_36058':{'FR':'Client: ','stringKey':36058,'text':'Client:','ES':'Cliente: ','DE':'Kunde: '},'txtDelivery4':{},'Field3':{},'S_36062':{'FR':'Numéro du projet client :','stringKey':36062,'text':'Client Project Number:','ES':'Número de proyecto del cliente:','DE':'Client-Projektnummer:'},'lblTopLabel':{'FR':'Ordre d’achat','stringKey':34661,'text':'Purchase Order','ES':'Orden de compra','DE':'Bestellung'},'S_36060':{'FR':'Total avec ','stringKey':36060,'text':'Total with ','ES':'Total con ','DE':'Insgesamt mit '},'S_36061':{'FR':'Projet:','stringKey':36061,'text':'Project:','ES':'Proyecto:','DE':'Projekt:'},'txtFooterText':{},'txtAcceptedByLine2':{},'txtPOSubtotal':{},'txtApprovedByLine2':{},'txtProject':{'FR':'txtProject','stringKey':34662,'text':'txtProject','ES':'txtProject','DE':'txtProject'},'Field21':{},'txtQty':{},'Field5':{},'txtSalesTaxSubtotal':{},'Field4':{},'txtDescription':{},'lblPage4':{'FR':'M','stringKey':34667,'text':'m','ES':'M','DE':'M'},'txtAcceptedBy':{'FR':'Accepté par','stringKey':34663,'text':'Accepted By','ES':'Aceptado por','DE':'Akzeptiert von'},'txtApprovedByLine':{},'txtCompanyName':{},'txtDeliveryInstructions':{},'txtApprovedBy':{'FR':'Approuvé par','stringKey':34664,'text':'Approved By','ES':'Aprobado por','DE':'Genehmigt von'},'txtSalesTaxDescription2':{'FR':'SalesTaxDescription (en)','stringKey':34665,'text':'SalesTaxDescription','ES':'SalesTaxDescription','DE':'SalesTaxDescription'},'txtSalesTaxDescription1':{'FR':'Taxe de vente','stringKey':34666,'text':'Sales Tax','ES':'Impuesto sobre las ventas','DE':'Umsatzsteuer'},'txtComments':{},'txtSalesTaxAmount2':{},'txtSpecialInstructions':{},'txtSalesTaxAmount1':{},'txtHeaderText':{},'Field19':{},'txtPOAddress':{},'Field17':{},'Field27':{},'lblPage2':{'FR':'#','stringKey':34668,'text':'#','ES':'#','DE':'#'},'S_36059':{'FR':'Division: ','stringKey':36059,'text':'Division:','ES':'División: ','DE':'Aufteilung: '},'Field16':{},'txtUnitCost':{},'Field10':{},'txtDelivery2':{},'txtAddress':{},'txtDelivery3':{},'txtDelivery1':{},'Field2':{},'txtPOTotal':{}}")
        End Sub

        ''' <summary>
        ''' These write-only properties only store values in fields; ReportStart and the section
        ''' handlers read the fields, so callers must set them before the report runs.
        ''' </summary>
        Public WriteOnly Property UnitCostDecimalPlaces() As Integer
            Set(ByVal Value As Integer)
                miUnitCostDecimalPlaces = Value
            End Set
        End Property
        Public WriteOnly Property QtyDecimalPlaces() As Integer
            Set(ByVal Value As Integer)
                miQtyDecimalPlaces = Value
            End Set
        End Property
        Public WriteOnly Property PrintClient() As Integer
            Set
                miPrintClient = Value
            End Set
        End Property
        Public WriteOnly Property PrintDivision() As Integer
            Set
                miPrintDivision = Value
            End Set
        End Property
        Public WriteOnly Property PrintClientProjectNumber() As Integer
            Set
                miPOPrintClientProjectNumber = Value
            End Set
        End Property

        Private Sub rptPurchaseOrder_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
            setLogo(Image1, msGLCompanyLogo)
            addNumericControlEventHandlers(Nothing)
            ' A fresh store is created on each run, so nothing saved in an earlier run reaches
            ' this one.
            moPrevFields = New GALTEVIO.Reports.Framework.PrevReportFields
            'Set the Unit Cost decimal place formatting for the report
            Dim sBaseUnitCostFormat, sBaseQtyFormat As String
            Dim i As Integer
            Dim sComma, sDecimal As String
            sComma = ","
            sDecimal = "."
            ' Builds the base pattern "#,##0." and then adds one "0" per decimal place, so 3
            ' places gives "#,##0.000"; a value of zero or less leaves just the trailing point.
            sBaseUnitCostFormat = "#" & sComma & "##0" & sDecimal
            If miUnitCostDecimalPlaces > 0 Then
                For i = 1 To miUnitCostDecimalPlaces
                    sBaseUnitCostFormat = sBaseUnitCostFormat & "0"
                Next
            End If
            txtUnitCost.OutputFormat = sBaseUnitCostFormat

            'Set the Qty decimal place formatting for the report
            sBaseQtyFormat = "#" & sComma & "##0" & sDecimal
            If miQtyDecimalPlaces > 0 Then
                For i = 1 To miQtyDecimalPlaces
                    sBaseQtyFormat = sBaseQtyFormat & "0"
                Next
            End If
            txtQty.OutputFormat = sBaseQtyFormat

            ' Runs after both formats are set, so removeCurrencyFormats sees the final formats.
            If mbRemoveCurrencyFormats = True Then
                removeCurrencyFormats(Me)
            End If

        End Sub

        Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
            ' A new custom-field subreport is built for every detail row so each line gets its own
            ' data source.
            Dim rptDet As New rptDetailCF
            Dim dvCF As DataView

            addControlStyle(rptDet.txtCaption, "font-size", "9pt")
            addControlStyle(rptDet.txtFieldValue, "font-size", "9pt")

            ' Only a positive custom field key loads the field data; otherwise the subreport is
            ' hidden so an earlier row's fields do not show.
            If m.OverrideNull(Me.Fields("DetailCustomFieldKey").Value, 0) > 0 Then
                dvCF = GetCF(Me.Fields("DetailCustomFieldKey").Value)
                rptDet.DataSource = dvCF
                CFDetailReport.Report = rptDet
                CFDetailReport.Visible = True
            Else
                CFDetailReport.Visible = False
            End If
            ' The detail client is appended only when the header carries no client name, because
            ' GroupHeader1_Format prints the header client on its own; the print-client option
            ' must also be checked.
            If m.OverrideNull(Me.Fields("DetailClientName").Value, "") <> "" And m.OverrideNull(Me.Fields("HeaderClientName").Value, "") = "" And miPrintClient = CheckState.Checked Then
                If txtComments.Text <> "" Then
                    txtComments.Text += ControlChars.CrLf & localize("|36058|Client: |") & Me.Fields("DetailClientName").Value
                Else
                    txtComments.Text = ControlChars.CrLf & localize("|36058|Client: |") & Me.Fields("DetailClientName").Value
                End If
            End If
            ' Division follows the same rule as client: detail value present, header value empty,
            ' option checked.
            If m.OverrideNull(Me.Fields("DetailDivisionName").Value, "") <> "" And m.OverrideNull(Me.Fields("HeaderDivisionName").Value, "") = "" And miPrintDivision = CheckState.Checked Then
                If txtComments.Text <> "" Then
                    txtComments.Text += ControlChars.CrLf & localize("|36059|Division: |") & Me.Fields("DetailDivisionName").Value
                Else
                    txtComments.Text = localize("|36059|Division: |") & Me.Fields("DetailDivisionName").Value
                End If
            End If
            If showTask Then
                ' Builds "ID - Name" from the task fields, uses just one part when only one is
                ' present, and clears the box when both are empty.
                If m.OverrideNull(Me.Fields("TaskID").Value, "").Length > 0 Or m.OverrideNull(Me.Fields("TaskName").Value, "").Length > 0 Then
                    If m.OverrideNull(Me.Fields("TaskID").Value, "").Length > 0 Then
                        txtTask.Value = m.OverrideNull(Me.Fields("TaskID").Value)
                    End If
                    If m.OverrideNull(Me.Fields("TaskName").Value, "").Length > 0 Then
                        ' The separator is added only when an ID is already in the box, so a name
                        ' on its own prints without a leading dash.
                        If txtTask.Text.Length > 0 Then
                            txtTask.Value &= " - "
                        End If
                        txtTask.Value &= m.OverrideNull(Me.Fields("TaskName").Value, "")
                    End If
                Else
                    txtTask.Value = ""
                End If
            End If
        End Sub

        Private Sub PONumberHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberHeader.Format
            ' The email visibility and the revision layout are applied before the footer check, so
            ' they happen on every format of this header.
            txtEmailOrderedBy.Visible = showOrderedByEmail
            lblEmail.Visible = showOrderedByEmail

            ' With the email row hidden, revision moves up into the email's slot and the header
            ' box shrinks by one email row height; PONumberHeader_BeforePrint handles the visible
            ' case.
            If lblEmail.Visible = False Then
                lblRevision.Top = lblEmail.Top
                txtRevision.Top = txtEmailOrderedBy.Top
                boxPOHeader.Height = boxPOHeader.Height - txtEmailOrderedBy.Height
            End If

            If mbFooterInProcess Then Exit Sub

            Try
                ' The row saved here is what POFooter_Format reads later for the tax keys, contact
                ' names and PurchaseOrderKey.
                Me.moPrevFields.SaveRow(Me.Fields)
                Me.txtPOAddress.Text = formatAddress(m.OverrideNull(Me.Fields("Address1").Value), m.OverrideNull(Me.Fields("Address2").Value),
                    m.OverrideNull(Me.Fields("Address3").Value), m.OverrideNull(Me.Fields("City").Value), m.OverrideNull(Me.Fields("State").Value),
                    m.OverrideNull(Me.Fields("PostalCode").Value), m.OverrideNull(Me.Fields("Country").Value))
                ' Phone and fax lines go under the vendor address; an empty phone or fax adds
                ' nothing.
                txtPOAddress.Text = FormatPhoneFax(txtPOAddress.Text, m.OverrideNull(Me.Fields("Phone").Value), m.OverrideNull(Me.Fields("Fax").Value))
                ' The media contact is put first only when it is non-empty and restrictUserKey is
                ' non-empty; otherwise the vendor contact is put first, if present.
                If m.OverrideNull(Me.moPrevFields("MediaContactName")).Length > 0 And restrictUserKey.Length > 0 Then txtPOAddress.Text = Me.moPrevFields("MediaContactName") & ControlChars.NewLine & txtPOAddress.Text Else If m.OverrideNull(Me.moPrevFields("Contact")).Length > 0 Then txtPOAddress.Text = Me.moPrevFields("Contact") & ControlChars.NewLine & txtPOAddress.Text
                If Len(txtDescription.Text) > 0 Then
                    lblDescription.Visible = True
                Else
                    lblDescription.Visible = False
                End If
                ' The C-prefixed fields fill the second address block, which gets the same phone
                ' and fax handling.
                Me.txtAddress.Text = Me.formatAddress(m.OverrideNull(Me.Fields("CAddress1").Value), m.OverrideNull(Me.Fields("CAddress2").Value), m.OverrideNull(Me.Fields("CAddress3").Value), m.OverrideNull(Me.Fields("CCity").Value), m.OverrideNull(Me.Fields("CState").Value), m.OverrideNull(Me.Fields("CPostalCode").Value), m.OverrideNull(Me.Fields("CCountry").Value))
                txtAddress.Text = FormatPhoneFax(txtAddress.Text, m.OverrideNull(Me.Fields("CPhone").Value), m.OverrideNull(Me.Fields("CFax").Value))

            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Appends phone and fax lines to an address block: phone "123" with an empty fax returns
        ''' the block plus a CRLF and "Ph: 123", and two empty values return the block unchanged.
        ''' </summary>
        Private Function FormatPhoneFax(ByVal addrBlock As String, ByVal phone As String, ByVal fax As String) As String
            If phone.Length > 0 Then addrBlock = addrBlock & ControlChars.CrLf & "Ph: " & phone
            If fax.Length > 0 Then addrBlock = addrBlock & ControlChars.CrLf & "Fax: " & fax
            Return addrBlock
        End Function

        Private Sub POHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POHeader.Format
            Dim rptDet As New rptDetailCF
            Dim dvCF As DataView

            Try
                'SHOW OR HIDE DELIVER TO SECTION
                If Len(txtDelivery1.Text & txtDelivery2.Text & txtDelivery3.Text & txtDelivery4.Text & txtDeliveryInstructions.Text) = 0 Then
                    lblDelivery.Visible = False
                Else
                    lblDelivery.Visible = True
                End If
                'SHOW OR HIDE SPECIAL INSTRUCTIONS
                If Len(txtSpecialInstructions.Text) > 0 Then
                    lblSpecialInstructions.Visible = True
                Else
                    lblSpecialInstructions.Visible = False
                End If

                ' A positive header custom field key fills the header custom-field subreport; any
                ' other value hides it.
                If m.OverrideNull(Me.Fields("CustomFieldKey").Value, 0) > 0 Then
                    dvCF = GetCF(Me.Fields("CustomFieldKey").Value)
                    rptDet.DataSource = dvCF
                    CFHeaderReport.Report = rptDet
                    CFHeaderReport.Visible = True
                Else
                    CFHeaderReport.Visible = False
                End If


                ' Statuses below 4 always show GroupHeader2 and the whole signature block; at 4 or
                ' above GroupHeader2 is hidden and the signature controls follow
                ' miPOHideApprovedBy.
                If iStatus < 4 Then
                    Me.GroupHeader2.Visible = True
                    txtAcceptedBy.Visible = True
                    txtApprovedBy.Visible = True
                    linAcceptedDate.Visible = True
                    linApprovedDate.Visible = True
                    txtVendorContactName.Visible = True
                    txtApprovedByName.Visible = True
                Else
                    Me.GroupHeader2.Visible = False
                    txtAcceptedBy.Visible = miPOHideApprovedBy = 0
                    txtApprovedBy.Visible = miPOHideApprovedBy = 0
                    linAcceptedDate.Visible = miPOHideApprovedBy = 0
                    linApprovedDate.Visible = miPOHideApprovedBy = 0
                    txtVendorContactName.Visible = miPOHideApprovedBy = 0
                    txtApprovedByName.Visible = miPOHideApprovedBy = 0
                End If
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Returns the custom field rows for one field set key, fetched with print mode 1, as the
        ''' data source for rptDetailCF.
        ''' </summary>
        Private Function GetCF(ByVal lCustomFieldKey As Long) As DataView
            Dim oDAL As New GALTEVIO.Framework.DAL
            oDAL.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
            oDAL.AddParameter("@PrintMode", 1, 0, 0)
            Return oDAL.ExecuteDataView("spCF_GetFieldData")
        End Function
        ''' <summary>
        ''' Returns the vouchers applied to one purchase order for the applied-voucher subreport.
        ''' </summary>
        Private Function GetPOVoucherList(lPurchaseOrderKey As Long) As DataView
            Dim oDAL As New GALTEVIO.Framework.DAL
            oDAL.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey, 0, 0)
            Return oDAL.ExecuteDataView("sptPurchaseOrderGetVoucherList")
        End Function
        Private Sub rptPurchaseOrder_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles MyBase.FetchData
            ' Runs for each fetched row, so iStatus holds the status of the latest row when
            ' POHeader_Format reads it.
            Me.iStatus = m.OverrideNull(Me.Fields("Status").Value, 1)
        End Sub

        Private Sub PONumberFooter_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberFooter.AfterPrint
            ' Clears the footer flag once the PO-number footer has printed, so the next order's
            ' header saves its row and builds addresses again.
            mbFooterInProcess = False
        End Sub

        Private Sub POFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POFooter.Format
            ' vShrink below is the running vertical offset inside POFooter; each visible block is
            ' placed at it and then pushes it down by its own height plus a gap.
            Dim rptDet As New rptSpecSheetSub
            Dim rstSpec As DataView
            Dim vShrink As Double = 0
            Dim lSalesTaxKey, lSalesTax2Key As Long
            Dim sTaxName1, sTaxName2 As String
            Dim dSubtotal As Double
            Dim sContactName, sApprovedByName As String

            Dim oDAL As New GALTEVIO.Framework.DAL

            ' Set first so the flag is already on while the footer's own layout work runs.
            mbFooterInProcess = True 'used to bypass Header_Format event

            Try
                'GET SALES TAX KEYS
                lSalesTaxKey = m.OverrideNull(moPrevFields("SalesTaxKey"), 0)
                lSalesTax2Key = m.OverrideNull(moPrevFields("SalesTax2Key"), 0)
                'DETERMINE IF SALES TAX SUBTOTAL FOOTER SHOULD PRINT
                sTaxName1 = m.OverrideNull(moPrevFields("SalesTax1Name"), "")
                sTaxName2 = m.OverrideNull(moPrevFields("SalesTax2Name"), "")
                'HIDE OR SHOW SALES TAX SUBTOTAL AND AMOUNT
                txtSalesTaxDescription1.Text = sTaxName1
                txtSalesTaxDescription2.Text = sTaxName2

                'Reset the start Subtotal
                dSubtotal = m.OverrideNull(txtPOSubtotal.Value, 0, 2)

                'hide all POFooter items
                SetVisibility("POSubtotal", False)
                SetVisibility("SalesTaxAmount", False)
                SetVisibility("SalesTaxSubtotal", False)
                SetVisibility("SalesTaxAmount2", False)
                SetVisibility("POTotal", False)
                'SHOW SALES TAX SUBTOTALS IF NECESSARY
                If lSalesTaxKey = 0 And lSalesTax2Key = 0 Then
                    'NO SALES TAXES, JUST SHOW TOTAL
                    SetTop("POTotal", vShrink)
                    vShrink = vShrink + txtPOTotal.Height + 0.5
                    SetVisibility("POTotal", True)
                Else
                    'SHOW SUBTOTAL
                    SetTop("POSubtotal", vShrink)
                    ' Small 0.01 gaps separate the stacked total lines; a wider 0.5 gap follows
                    ' the final total.
                    vShrink = vShrink + txtPOSubtotal.Height + 0.01
                    SetVisibility("POSubtotal", True)
                    If lSalesTaxKey > 0 Then
                        'SHOW SALES TAX AMOUNT AND FINAL SUBTOTAL
                        SetVisibility("SalesTaxAmount", True)
                        SetTop("SalesTaxAmount", vShrink)
                        vShrink = vShrink + txtSalesTaxAmount1.Height + 0.01
                        ' The first tax is added to the subtotal to give the "Total with" line, so
                        ' a 100 subtotal with 8 tax shows 108, labeled with the first tax's name.
                        dSubtotal = dSubtotal + m.OverrideNull(Me.txtSalesTaxAmount1.Value, 0, 2)
                        Me.txtSalesTaxSubtotal.Value = dSubtotal
                        Me.lblSalesTaxSubtotal.Text = localize("|36060|Total with |") & m.OverrideNull(txtSalesTaxDescription1.Text, "")
                    End If
                    ' The "Total with" line is only made visible and placed here, when a second
                    ' tax exists; it is then followed by the second tax amount.
                    If lSalesTax2Key > 0 Then
                        SetVisibility("SalesTaxSubtotal", True)
                        SetTop("SalesTaxSubtotal", vShrink)
                        vShrink = vShrink + txtSalesTaxSubtotal.Height
                        SetVisibility("SalesTaxAmount2", True)
                        SetTop("SalesTaxAmount2", vShrink)
                        vShrink = vShrink + txtSalesTaxAmount2.Height + 0.01
                    End If
                    'SHOW TOTAL
                    SetVisibility("POTotal", True)
                    SetTop("POTotal", vShrink)
                    vShrink = vShrink + txtPOTotal.Height + 0.5
                End If
                'SHOW OR HIDE FOOTER TEXT
                If Not poFooterBelowSignature Then
                    SetTop("FooterText", vShrink)
                    vShrink += 0.5
                End If
                'SHOW OR HIDE ACCEPTED OR APPROVED BY
                If miPOHideApprovedBy = 0 Then
                    sContactName = m.OverrideNull(moPrevFields("VendorContactName"), "")
                    sApprovedByName = m.OverrideNull(moPrevFields("ApprovedByName"), "")
                    txtVendorContactName.Value = sContactName
                    txtApprovedByName.Value = sApprovedByName
                    SetTop("AcceptedApproved", vShrink)
                    vShrink += 0.75
                End If

                ' In below-signature mode the alternate footer text box is placed after the
                ' signatures and the standard one is hidden.
                If poFooterBelowSignature Then
                    SetTop("FooterTextBelow", vShrink)
                    vShrink = vShrink + txtFooterTextBelow.Height + 0.1
                    txtFooterTextBelow.Visible = True
                    txtFooterText.Visible = False
                End If

                'size the Spec subreport
                SetTop("Spec", vShrink)

                ' Clears the DAL parameters, then passes the order key saved from the header row
                ' with entity "PO" to fetch the spec sheet links.
                oDAL.RemoveParameters(False)
                oDAL.AddParameter("@EntityKey", m.OverrideNull(Me.moPrevFields("PurchaseOrderKey"), 0), 0, 0)
                oDAL.AddParameter("@Entity", "PO", 0, 0)
                rstSpec = oDAL.ExecuteDataView("spRptSpecSheetLinkList")

                ' The report is set to Nothing before the new one is attached so the subreport
                ' takes fresh content. With no spec rows the subreport is hidden and the footer
                ' height is cut to the laid-out offset.
                If oDAL.Populated Then
                    Me.srSpec.Report = Nothing
                    rptDet.DataSource = rstSpec
                    Me.srSpec.Report = rptDet
                    srSpec.Visible = True
                Else
                    srSpec.Visible = False
                    Me.POFooter.Height = CSng(vShrink)
                End If

                ' A foreign currency ID is appended to the total label in parentheses, for example
                ' " (XYZ)".
                If msForeignCurrencyID.Length > 0 Then
                    Me.lblPOTotal.Text = Me.lblPOTotal.Text & " (" & Me.msForeignCurrencyID & ")"
                End If

                Dim rptVoucherApplied As New rptPurchaseOrderVoucherApplied
                ' Voucher details print only when an applied voucher exists and vendor payment
                ' details are not hidden.
                If mbHasAppliedVoucher = True And miPOHideVendorPaymentDetails = 0 Then

                    Dim dvCF As DataView = GetPOVoucherList(Me.Fields("PurchaseOrderKey").Value)
                    rptVoucherApplied.DataSource = dvCF
                    ' The subreport gets the order total less the sales tax amount, so 1080 with
                    ' 80 tax passes 1000.
                    rptVoucherApplied.mlPurchaseOrderTotal = m.OverrideNull(Me.Fields("PurchaseOrderTotal").Value, 0, 2) - m.OverrideNull(Me.Fields("SalesTaxAmount").Value, 0, 2)


                    Me.srVoucherApplied.Report = rptVoucherApplied
                    srVoucherApplied.Visible = True
                    vShrink = vShrink + srVoucherApplied.Height + 0.1
                    SetTop("srVoucherApplied", vShrink)
                Else
                    srVoucherApplied.Visible = False
                End If

            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Places one named group of footer controls at the given offset; labels sit 0.02 above
        ''' their value boxes, and an unknown name changes nothing.
        ''' </summary>
        Private Sub SetTop(ByVal sCtrl As String, ByVal dTop As Double)
            Select Case sCtrl
                Case "POSubtotal"
                    lblPOSubtotal.Top = dTop - 0.02
                    txtPOSubtotal.Top = dTop
                Case "SalesTaxAmount"
                    txtSalesTaxDescription1.Top = dTop
                    txtSalesTaxAmount1.Top = dTop
                Case "SalesTaxSubtotal"
                    lblSalesTaxSubtotal.Top = dTop - 0.02
                    txtSalesTaxSubtotal.Top = dTop
                Case "SalesTaxAmount2"
                    txtSalesTaxDescription2.Top = dTop
                    txtSalesTaxAmount2.Top = dTop
                Case "POTotal"
                    lblPOTotal.Top = dTop - 0.02
                    txtPOTotal.Top = dTop
                Case "FooterText"
                    txtFooterText.Top = dTop
                ' Signature captions go at the offset; both date lines and both name boxes go 0.5
                ' below it, so the lines match the 0.75 the footer reserves.
                Case "AcceptedApproved"
                    txtAcceptedBy.Top = dTop
                    txtApprovedBy.Top = dTop
                    Me.linAcceptedDate.Y1 = dTop + 0.5
                    Me.linAcceptedDate.Y2 = dTop + 0.5
                    Me.linApprovedDate.Y1 = dTop + 0.5
                    Me.linApprovedDate.Y2 = dTop + 0.5
                    txtApprovedByName.Top = dTop + 0.5
                    txtVendorContactName.Top = dTop + 0.5
                Case "FooterTextBelow"
                    txtFooterTextBelow.Top = dTop
                Case "Spec"
                    srSpec.Top = dTop
                Case "srVoucherApplied"
                    srVoucherApplied.Top = dTop
            End Select
        End Sub
        ''' <summary>
        ''' Shows or hides the label and value pair of one total block; the other names accepted by
        ''' SetTop are not handled here and are left unchanged.
        ''' </summary>
        Private Sub SetVisibility(ByVal sCtrl As String, ByVal bVisible As Boolean)
            Select Case sCtrl
                Case "POSubtotal"
                    lblPOSubtotal.Visible = bVisible
                    txtPOSubtotal.Visible = bVisible
                Case "SalesTaxAmount"
                    txtSalesTaxDescription1.Visible = bVisible
                    txtSalesTaxAmount1.Visible = bVisible
                Case "SalesTaxSubtotal"
                    lblSalesTaxSubtotal.Visible = bVisible
                    txtSalesTaxSubtotal.Visible = bVisible
                Case "SalesTaxAmount2"
                    txtSalesTaxDescription2.Visible = bVisible
                    txtSalesTaxAmount2.Visible = bVisible
                Case "POTotal"
                    lblPOTotal.Visible = bVisible
                    txtPOTotal.Visible = bVisible
            End Select
        End Sub

        Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
            ' Widths and positions are reset on every format, so widening for an earlier order's
            ' client project number does not carry over.
            lblProject.Width = 0.584
            txtProject.Left = 0.644
            txtProject.Width = 6.823
            ' Project text under 4 characters collapses the row: every control moves up by the
            ' project box height and the section shrinks by the same amount.
            If Len(txtProject.Text) < 4 Then
                For Each ctl As ARControl In GroupHeader1.Controls
                    ctl.Top -= txtProject.Height
                Next
                GroupHeader1.Height -= txtProject.Height
                lblProject.Visible = False
                txtProject.Visible = False
            Else
                'Set larger width for project when client project number is printing on report in order to print it fully.
                lblProject.Visible = True
                txtProject.Visible = True
                lblProject.Text = localize("|36061|Project:|")
                txtProject.Text = m.OverrideNull(Me.Fields("HeaderProject").Value, "")


                ' Each extra line (client, division, client project number) adds 0.19 to the
                ' project box, its label and the section, keeping the label lines level with the
                ' values.
                If m.OverrideNull(Me.Fields("HeaderClientName").Value, "") <> "" And miPrintClient = CheckState.Checked Then
                    txtProject.Text = txtProject.Text & ControlChars.CrLf & Me.Fields("HeaderClientName").Value
                    txtProject.Height += 0.19
                    Me.GroupHeader1.Height += 0.19
                    lblProject.Text += ControlChars.CrLf + localize("|36058|Client:|")
                    lblProject.Height += 0.19
                End If

                If m.OverrideNull(Me.Fields("HeaderDivisionName").Value, "") <> "" And miPrintDivision = CheckState.Checked Then
                    txtProject.Text = txtProject.Text & ControlChars.CrLf & Me.Fields("HeaderDivisionName").Value
                    txtProject.Height += 0.19
                    Me.GroupHeader1.Height += 0.19
                    lblProject.Text += ControlChars.CrLf + localize("|36059|Division:|")
                    lblProject.Height += 0.19
                End If

                ' The long client project number caption needs a wider label column, so the label
                ' widens to 1.49 and the value box moves to 1.55 and narrows to 5.917, keeping its
                ' right edge at 7.467.
                If m.OverrideNull(Me.Fields("HeaderClientProjectNumber").Value, "") <> "" And miPOPrintClientProjectNumber = CheckState.Checked Then
                    lblProject.Width = 1.49
                    txtProject.Left = 1.55
                    txtProject.Width = 5.917
                    txtProject.Text = txtProject.Text & ControlChars.CrLf & Me.Fields("HeaderClientProjectNumber").Value
                    txtProject.Height += 0.19
                    Me.GroupHeader1.Height += 0.19
                    lblProject.Text += ControlChars.CrLf + localize("|36062|Client Project Number:|")
                    lblProject.Height += 0.19
                End If

                ' All other controls shift down by the project box's growth past 0.224; a box that
                ' grew from 0.224 by two lines to 0.604 moves them down 0.38.
                For Each ctl As ARControl In GroupHeader1.Controls
                    If ctl.Name <> "txtProject" And ctl.Name <> "lblProject" Then
                        ctl.Top = ctl.Top + txtProject.Height - 0.224
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Handles the visible-email case that PONumberHeader_Format leaves alone: revision moves
        ''' directly under the email row and the header box grows by the distance it moved.
        ''' </summary>
        Private Sub PONumberHeader_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberHeader.BeforePrint
            If txtEmailOrderedBy.Visible = True Then
                Dim iTop = txtRevision.Top
                Me.lblRevision.Top = Me.txtEmailOrderedBy.Top + Me.txtEmailOrderedBy.Height
                Me.txtRevision.Top = Me.txtEmailOrderedBy.Top + Me.txtEmailOrderedBy.Height
                boxPOHeader.Height += txtRevision.Top - iTop
            End If
        End Sub
    End Class
End Namespace
