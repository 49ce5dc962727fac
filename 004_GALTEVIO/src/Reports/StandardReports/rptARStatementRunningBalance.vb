' Builds an accounts-receivable statement report that shows a running balance on each detail line
' and a per-client aging summary in the footer. When ReportStart sees a positive
' InvoiceTemplateKey, GetTemplateSettings loads one template row into the fields and
' CustomizeInvoice then applies its positions, fonts, logo and heading; otherwise the company
' address comes from the record's own fields. InvoiceHeader_Format resets the running balance and
' fills the billing block, Detail_Format adds each transaction amount and records the client key,
' and InvoiceFooter_Format uses that key to filter the caller's aging view. Callers must set
' mdvAging, Period1 to Period3 and msAsOfDate before the report runs, because the header and
' footer read them directly.
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework

Namespace Reports.StandardReports

Partial Public Class rptARStatementRunningBalance
    Inherits ActiveReportBase
    ''' <summary>
    ''' Template key; only a value above zero makes ReportStart load and apply template settings.
    ''' </summary>
    Private mlInvoiceTemplateKey As Long = 0
    Private msFooterMessage As String
    ''' <summary>
    ''' Logo box position and size from the template, applied to Image1 only when the custom logo
    ''' file is found.
    ''' </summary>
    Private mdLogoTop As Double
    Private mdLogoLeft As Double
    Private mdLogoHeight As Double
    Private mdLogoWidth As Double
    Private mbHideCompanyName As Boolean
    ''' <summary>
    ''' Company and client address positions and widths from the template, applied in
    ''' CustomizeInvoice to txtAddress and txtBillingAddress.
    ''' </summary>
    Private mdCompanyAddressTop As Double
    Private mdCompanyAddressLeft As Double
    Private mdCompanyAddressWidth As Double
    Private mdClientAddressTop As Double
    Private mdClientAddressLeft As Double
    Private mdClientAddressWidth As Double
    ''' <summary>
    ''' A value of 1 appends "Phone:" and "Fax:" lines to the template address in CustomizeInvoice;
    ''' any other value leaves the address unchanged.
    ''' </summary>
    Public miAddPhoneFaxToAddress As Integer
    Public msPhone As String = ""
    Public msFax As String = ""
    ''' <summary>
    ''' Template company address, filled only when the template row has an AddressKey above zero;
    ''' while it stays empty and no phone or fax is appended, CustomizeInvoice leaves txtAddress
    ''' blank.
    ''' </summary>
    Private msAddress As String = ""
    ''' <summary>
    ''' A value of 1, together with a positive template key, makes CustomizeInvoice look for a logo
    ''' file named after the key.
    ''' </summary>
    Private miCustomLogo As Integer
    Private mdLabelTop As Double
    Private mdLabelLeft As Double
    Private mdLabelWidth As Double
    Private msInvoiceLabel As String = ""
    Private mlInvoiceLabelSize As Single
    Private msFontName As String
    Private mlHeaderFontSize As Single
    Private mlDetailFontSize As Single
    ''' <summary>
    ''' A value of 1 hides the four page-number labels; any other value shows them.
    ''' </summary>
    Private miHidePageNumbers As Int16
    ''' <summary>
    ''' Running total for the current statement; InvoiceHeader_Format zeroes it and Detail_Format
    ''' adds each row's TranAmt to it.
    ''' </summary>
    Private mdRunningBalance As Double
    ''' <summary>
    ''' Client key of the last detail row formatted; the footer uses it to pick that client's aging
    ''' row.
    ''' </summary>
    Private mlClientKey As Long
    Private msInvoiceNameFontColor As System.Drawing.Color
    ''' <summary>
    ''' Template row kept after GetTemplateSettings so SetStyles can read its style columns; it
    ''' stays Nothing when no template was loaded, and SetStyles then does nothing.
    ''' </summary>
    Private row As DataRow
    Public DetailType As Int16 = 1
    Public miGroupByProject As Integer = 0
    ''' <summary>
    ''' Aging data with Period0 to Period3 columns per client; InvoiceFooter_Format overwrites its
    ''' RowFilter for each footer.
    ''' </summary>
    Public mdvAging As DataView

    Public msAsOfDate As String = ""

    ''' <summary>
    ''' Day boundaries of the aging buckets, used only to build the four footer captions.
    ''' </summary>
    Public Period1 As Integer
    Public Period2 As Integer
    Public Period3 As Integer

    Public msForeignCurrencyID As String = ""

    ''' <summary>
    ''' When True, ReportStart calls removeCurrencyFormats on the whole report after the layout has
    ''' been set.
    ''' </summary>
    Public mbRemoveCurrencyFormats As Boolean
    ''' <summary>
    ''' Chooses whether txtProjCamp binds to the ProjCampFullName column or the ProjCamp column.
    ''' </summary>
    Public mbShowProjectName As Boolean
    Private d As New DAL()

    Public Sub New()
        InitializeComponent()
        ' Supplies per-control caption text, string keys and French, Spanish and German
        ' translations, keyed by control name; entries with empty objects belong to data-bound
        ' controls that have no fixed caption.
        loadLanguage( _
    "{'txtAging4':{},'TextBox21':{'text':' ','stringKey':33732},'txtAging1':{},'TextBox8':{'FR':'Montant','stringKe" & _
    "y':33727,'text':'Amount','ES':'Cantidad','DE':'Menge'},'TextBox7':{'FR':'Numéro" & _
    " Tran Ref','stringKey':33730,'text':'Tran Ref #','ES':'Número de referencia de T" & _
    "ran','DE':'Tran Ref-Nummer'},'lblAsOfDate':{'FR':'À partir de','stringKey':3372" & _
    "9,'text':'As of','ES':'A partir de','DE':'Ab'},'txtBillingAddress':{},'txtAsOfD" & _
    "ate':{},'txtThirdPeriod':{},'txtFourthPeriod':{},'lblPage4':{'FR':'M','stringKe" & _
    "y':33731,'text':'m','ES':'M','DE':'M'},'TextBox18':{'text':' ','stringKey':33732" & _
    "},'TextBox19':{'FR':'Projet','stringKey':33733,'text':'Project','ES':'Proyecto'" & _
    ",'DE':'Projekt'},'TextBox16':{'text':' ','stringKey':33732},'TextBox10':{'FR':'D" & _
    "ate d’échéance','stringKey':33734,'text':'Due Date','ES':'Fecha de vencimiento'" & _
    ",'DE':'Fälligkeitsdatum'},'TextBox11':{'text':' ','stringKey':33732},'TextBox20'" & _
    ":{'FR':'Tran Type','stringKey':33735,'text':'Tran Type','ES':'Tipo Tran','DE':'" & _
    "Tran-Typ'},'TextBox13':{'text':' ','stringKey':33732},'S_35832':{'text':'to','D" & _
    "E':'An','stringKey':35832,'ES':'Para','FR':'À'},'S_35833':{'text':'Over','DE':'" & _
    "Über','stringKey':35833,'ES':'Sobre','FR':'Sur'},'txtFirstPeriod':{},'S_35831':{" & _
    "'text':'Days','DE':'Tage','stringKey':35831,'ES':'Días','FR':'Jours'},'txtTranAm" & _
    "t':{'text':' ','stringKey':33732},'TextBox5':{'FR':'Date','stringKey':33736,'tex" & _
    "t':'Date','ES':'Fecha','DE':'Datum'},'txtBalance':{'text':' ','stringKey':33732}" & _
    ",'txtAging3':{},'TextBox12':{'text':' ','stringKey':33732},'lblPage2':{'FR':'#'," & _
    "'stringKey':33728,'text':'#','ES':'#','DE':'#'},'txtFooterComment':{'FR':'Champ8" & _
    "','stringKey':33737,'text':'Field8','ES':'Field8','DE':'Feld8'},'txtAddress':{}," & _
    "'TextBox9':{'FR':'Ballance','stringKey':33738,'text':'Balance','ES':'equilibrar'" & _
    ",'DE':'Gleichgewicht'},'txtSecondPeriod':{},'txtAging2':{},'lblInvoiceHeading':{" & _
    "'FR':'Déclaration','stringKey':33739,'text':'Statement','ES':'Declaración','DE':" & _
    "'Anweisung'}}")
    End Sub

    ''' <summary>
    ''' Set a positive key before the report runs to select a template; GetTemplateSettings replaces
    ''' it with the key stored in the fetched row.
    ''' </summary>
    Public Property InvoiceTemplateKey() As Long
        Get
            Return mlInvoiceTemplateKey
        End Get
        Set(ByVal Value As Long)
            mlInvoiceTemplateKey = Value
        End Set
    End Property

    ''' <summary>
    ''' GetTemplateSettings must run before CustomizeInvoice, because CustomizeInvoice reads only
    ''' the fields it fills. The currency-format removal and the project column binding are set here
    ''' so they are in place before any detail row is formatted.
    ''' </summary>
    Private Sub rptInvoice_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Me.addNumericControlEventHandlers(Nothing)
        TextBox11.OutputFormat = shortDatePattern
        TextBox16.OutputFormat = shortDatePattern
        Dim msAddress As String
        If mlInvoiceTemplateKey > 0 Then
            GetTemplateSettings()
            CustomizeInvoice()
        Else
            ' Without a template, the address comes from the current record's fields; the company
            ' name is prefixed only when the formatted address is not blank, and a single space is
            ' shown otherwise.
            msAddress = formatAddress(Fields("Address1").Value, Fields("Address2").Value, Fields("Address3").Value, Fields("City").Value, Fields("State").Value, Fields("PostalCode").Value, Fields("Country").Value)
            If msAddress.Trim.Length > 0 Then
                txtAddress.Value = m.OverrideNull(Fields("CompanyName").Value, "") & vbCrLf & msAddress
            Else
                txtAddress.Value = " "
            End If
            ' Enlarges the heading by appending a font size to its existing style string, which is
            ' used only on the path without a template.
            lblInvoiceHeading.Style = lblInvoiceHeading.Style & "; font-size:24pt"
        End If

        If mbRemoveCurrencyFormats Then
            Call removeCurrencyFormats(Me)
        End If

        If mbShowProjectName Then
            txtProjCamp.DataField = "ProjCampFullName"
        Else
            txtProjCamp.DataField = "ProjCamp"
        End If
    End Sub

    ''' <summary>
    ''' Runs at each statement header, so every statement's running balance starts again from zero.
    ''' The billing block gets a company-name line only when BCompanyName is non-empty, followed by
    ''' the formatted billing address.
    ''' </summary>
    Private Sub InvoiceHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles InvoiceHeader.Format
        Dim s As String = ""

        mdRunningBalance = 0
        Try
            If Len(m.OverrideNull(Fields("BCompanyName").Value)) > 0 Then
                s = Fields("BCompanyName").Value & vbCrLf
            End If
            s = s & formatAddress(Fields("BAddress1").Value, Fields("BAddress2").Value, Fields("BAddress3").Value, Fields("BCity").Value, Fields("BState").Value, Fields("BPostalCode").Value, Fields("BCountry").Value)
            txtBillingAddress.Text = s.ToString.Trim
            txtAsOfDate.Value = msAsOfDate
            InvoiceHeader.CanGrow = True
            InvoiceHeader.CanShrink = True
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Adds the amount before displaying it, so each line shows the balance including that line.
    ''' For example, amounts 100.00, -40.00 and 25.50 show balances 100.00, 60.00 and 85.50.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        mdRunningBalance += m.OverrideNull(Fields("TranAmt").Value, 0.0, 2)
        txtBalance.Value = mdRunningBalance
        mlClientKey = m.OverrideNull(Fields("ClientKey").Value, 0L)
        ' A row whose Sort is zero still adds to the balance; only its amount cell is hidden.
        If m.OverrideNull(Fields("Sort").Value, 0L) = 0 Then
            txtTranAmt.Visible = False
        Else
            txtTranAmt.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Uses mlClientKey from the last detail row, so the aging figures belong to the client of the
    ''' statement that just printed.
    ''' </summary>
    Private Sub InvoiceFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles InvoiceFooter.Format
        txtFooterComment.Text = msFooterMessage
        txtFooterComment.Visible = True

        ' For example, Period1 = 30, Period2 = 60 and Period3 = 90 give captions built as "< 30",
        ' "30 to 60", "60 to 90" and "Over 90", each followed by the localized word for days.
        txtFirstPeriod.Text = "< " & Period1 & localize("|0| Days|")
        txtSecondPeriod.Text = Period1 & localize("|0| to |") & Period2 & localize("|0| Days|")
        txtThirdPeriod.Text = Period2 & localize("|0| to |") & Period3 & localize("|0| Days|")
        txtFourthPeriod.Text = localize("|0| Over |") & Period3 & localize("|0| Days|")

        Dim dCurrent As Double
        Dim dPeriod1 As Double
        Dim dPeriod2 As Double
        Dim dPeriod3 As Double

        mdvAging.RowFilter = "ClientKey = " & mlClientKey

        ' Only the first matching aging row is read; when no row matches, all four aging boxes
        ' show zero.
        If mdvAging.Count > 0 Then
            dCurrent = m.OverrideNull(mdvAging.Item(0).Item("Period0"), 0.0, 2)
            dPeriod1 = m.OverrideNull(mdvAging.Item(0).Item("Period1"), 0.0, 2)
            dPeriod2 = m.OverrideNull(mdvAging.Item(0).Item("Period2"), 0.0, 2)
            dPeriod3 = m.OverrideNull(mdvAging.Item(0).Item("Period3"), 0.0, 2)
        End If

        txtAging1.Value = dCurrent
        txtAging2.Value = dPeriod1
        txtAging3.Value = dPeriod2
        txtAging4.Value = dPeriod3
    End Sub
    ''' <summary>
    ''' Fetches a single template row by key; when Populated is False the fields keep their earlier
    ''' values, although row is still assigned.
    ''' </summary>
    Private Sub GetTemplateSettings()
        Dim d As New DAL
        d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0, 0)
        row = d.ExecuteDataRow("sptInvoiceTemplateGet")
        If d.Populated Then
            mlInvoiceTemplateKey = m.OverrideNull(row.Item("InvoiceTemplateKey"), 0L)
            msFooterMessage = m.OverrideNull(row.Item("FooterMessage"), "")
            mdLogoTop = m.OverrideNull(row.Item("LogoTop"), 0.0, 2)
            mdLogoLeft = m.OverrideNull(row.Item("LogoLeft"), 0.0, 2)
            mdLogoHeight = m.OverrideNull(row.Item("LogoHeight"), 0.0, 2)
            mdLogoWidth = m.OverrideNull(row.Item("LogoWidth"), 0.0, 2)
            mbHideCompanyName = CBool(m.OverrideNull(row.Item("HideCompanyName"), CObj(False)))
            mdCompanyAddressTop = m.OverrideNull(row.Item("CompanyAddressTop"), 0.0, 2)
            mdCompanyAddressLeft = m.OverrideNull(row.Item("CompanyAddressLeft"), 0.0, 2)
            mdCompanyAddressWidth = m.OverrideNull(row.Item("CompanyAddressWidth"), 0.0, 2)
            mdClientAddressTop = m.OverrideNull(row.Item("ClientAddressTop"), 0.0, 2)
            mdClientAddressLeft = m.OverrideNull(row.Item("ClientAddressLeft"), 0.0, 2)
            mdClientAddressWidth = m.OverrideNull(row.Item("ClientAddressWidth"), 0.0, 2)
            ' The template's own address is used only when AddressKey is above zero; otherwise
            ' msAddress stays as it was.
            If m.OverrideNull(row.Item("AddressKey"), 0L) > 0 Then
                msAddress = formatAddress(row.Item("TAddress1"), row.Item("TAddress2"), row.Item("TAddress3"), row.Item("TCity"), row.Item("TState"), row.Item("TPostalCode"), row.Item("TCountry"))
            End If
            miCustomLogo = m.OverrideNull(row.Item("CustomLogo"), 0L)
            mdLabelTop = m.OverrideNull(row.Item("LabelTop"), 0.0, 2)
            mdLabelLeft = m.OverrideNull(row.Item("LabelLeft"), 0.0, 2)
            mdLabelWidth = m.OverrideNull(row.Item("LabelWidth"), 0.0, 2)
            msInvoiceLabel = m.OverrideNull(row.Item("InvoiceLabel"), "")
            ' ColorTranslator.FromHtml accepts "#RRGGBB" hex strings and named colors.
            msInvoiceNameFontColor = System.Drawing.ColorTranslator.FromHtml( _
  m.OverrideBlank(row.Item("InvoiceNameFontColor")))
            ' Font sizes fall back to 8 and the font name to Arial when the template column is
            ' null.
            mlInvoiceLabelSize = m.OverrideNull(row.Item("InvoiceLabelSize"), 8.0, 2)
            msFontName = m.OverrideNull(row.Item("FontName"), "Arial")
            mlHeaderFontSize = m.OverrideNull(row.Item("HeaderFontSize"), 8.0, 2)
            mlDetailFontSize = m.OverrideNull(row.Item("DetailFontSize"), 8.0, 2)
            miHidePageNumbers = m.OverrideNull(row.Item("HidePageNumbers"), 0L)
            miAddPhoneFaxToAddress = m.OverrideNull(row.Item("AddPhoneFaxToAddress"), 0L)
            msPhone = m.OverrideNull(row.Item("Phone"), "")
            msFax = m.OverrideNull(row.Item("Fax"), "")
        End If
    End Sub
    ''' <summary>
    ''' Positions the header controls from the template and sets the header height to the lowest
    ''' bottom edge among them. For example, address bottom 1.5, billing bottom 1.7, logo bottom 1.3
    ''' and heading bottom 0.9 give a header height of 1.7.
    ''' </summary>
    Private Sub CustomizeInvoice()

        Dim sHeight As String
        Dim lReportOriginTop As Double = 0
        Dim sLogo As String

        ' Replaces zero sizes from the template with 8.
        If mlHeaderFontSize = 0 Then mlHeaderFontSize = 8
        If mlDetailFontSize = 0 Then mlDetailFontSize = 8
        If mlInvoiceLabelSize = 0 Then mlInvoiceLabelSize = 8

        SetStyles()

        With txtAddress
            .Top = mdCompanyAddressTop
            .Left = mdCompanyAddressLeft
            .Width = mdCompanyAddressWidth
            .Text = ""
            ' Despite its name, sHeight holds the address text, not a height.
            sHeight = msAddress
            If miAddPhoneFaxToAddress = 1 Then
                If Len(msPhone) > 0 Then
                    sHeight &= vbCrLf & "Phone: " & msPhone
                End If
                If Len(msFax) > 0 Then
                    sHeight &= vbCrLf & "Fax: " & msFax
                End If
            End If
            If sHeight.Length > 0 Then
                If mbHideCompanyName Then
                    .Text = sHeight
                Else
                    .Text = m.OverrideNull(Fields("CompanyName").Value, "") & vbCrLf & sHeight
                End If
            End If
        End With
        ' Starts the maximum with the address box's bottom edge, using the Height property as it
        ' stands here.
        lReportOriginTop = txtAddress.Top + txtAddress.Height


        With txtBillingAddress
            .Top = mdClientAddressTop
            .Width = mdClientAddressWidth
            .Left = mdClientAddressLeft
        End With
        If txtBillingAddress.Top + txtBillingAddress.Height > lReportOriginTop Then
            lReportOriginTop = txtBillingAddress.Top + txtBillingAddress.Height
        End If

        ' The logo file name is the returned path followed by "invoice" and the key, so key 12
        ' gives a name ending in "invoice12".
        sLogo = m.LogoPath(rootPath, "", Nothing)
        If miCustomLogo = 1 And mlInvoiceTemplateKey > 0 Then
            If m.FileExists(sLogo & "invoice" & mlInvoiceTemplateKey) Then
                With Image1
                    ' The image is built from bytes held in memory, and Zoom fits it inside the
                    ' template box while keeping its proportions.
                    Dim Bytes As Byte() = System.IO.File.ReadAllBytes(sLogo & "invoice" & mlInvoiceTemplateKey)
                    Dim MStream As New System.IO.MemoryStream(Bytes)
                    .Image = System.Drawing.Image.FromStream(MStream)
                    .Visible = True
                    .SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
                    .PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
                    .Top = mdLogoTop
                    .Left = mdLogoLeft
                    .Height = mdLogoHeight
                    .Width = mdLogoWidth
                End With
            Else
                ' A missing file hides the logo and sets its height to zero, so its bottom edge is
                ' just its Top in the comparison below.
                Image1.Visible = False
                Image1.Height = 0

            End If
        Else
            ' With the custom logo off, the image is hidden but keeps its designed size, and those
            ' bounds still count in the comparison below.
            Image1.Visible = False
        End If
        If Image1.Top + Image1.Height > lReportOriginTop Then
            lReportOriginTop = Image1.Top + Image1.Height
        End If

        ' An empty template label hides the heading, but its bounds are still compared below.
        If msInvoiceLabel.Length > 0 Then
            With lblInvoiceHeading
                .Top = mdLabelTop
                .Left = mdLabelLeft
                .Width = mdLabelWidth
                .Text = msInvoiceLabel
                .ForeColor = msInvoiceNameFontColor
            End With
        Else
            lblInvoiceHeading.Visible = False
        End If
        If lblInvoiceHeading.Top + lblInvoiceHeading.Height > lReportOriginTop Then
            lReportOriginTop = lblInvoiceHeading.Top + lblInvoiceHeading.Height
        End If

        InvoiceHeader.Height = lReportOriginTop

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

    ''' <summary>
    ''' Applies fonts from the template row to six named styles, with Arial and size 8 as the
    ''' fallbacks for null columns; the bold and italic flags come from DBBool on each column.
    ''' </summary>
    Private Sub SetStyles()
        If row Is Nothing Then
            Exit Sub
        End If

        With Me.StyleSheet("Label")
            ' Reads the label size straight from the row, not from mlInvoiceLabelSize, so the
            ' zero-to-8 substitution in CustomizeInvoice does not apply to it.
            .FontSize = CSng(m.OverrideNull(row.Item("InvoiceLabelSize"), 8L))
            .FontName = m.OverrideNull(row.Item("FontName"), "Arial")
        End With
        With Me.StyleSheet("Address")
            .FontName = m.OverrideNull(row.Item("AddressFont"), "Arial")
            .FontSize = CSng(m.OverrideNull(row.Item("AddressSize"), 8L))
            .FontBold = m.DBBool(row.Item("AddressBold"))
            .FontItalic = m.DBBool(row.Item("AddressItalic"))
        End With
        With Me.StyleSheet("Header")
            .FontName = m.OverrideNull(row.Item("HeaderFont"), "Arial")
            .FontSize = CSng(m.OverrideNull(row.Item("HeaderSize"), 8L))
            .FontBold = m.DBBool(row.Item("HeaderBold"))
            .FontItalic = m.DBBool(row.Item("HeaderItalic"))
        End With
        With Me.StyleSheet("DetailLine")
            .FontName = m.OverrideNull(row.Item("DetailLineFont"), "Arial")
            .FontSize = CSng(m.OverrideNull(row.Item("DetailLineSize"), 8L))
            .FontBold = m.DBBool(row.Item("DetailLineBold"))
            .FontItalic = m.DBBool(row.Item("DetailLineItalic"))
        End With
        With Me.StyleSheet("DetailsHeader")
            .FontName = m.OverrideNull(row.Item("DetailsHeaderFont"), "Arial")
            .FontSize = CSng(m.OverrideNull(row.Item("DetailsHeaderSize"), 8L))
            .FontBold = m.DBBool(row.Item("DetailsHeaderBold"))
            .FontItalic = m.DBBool(row.Item("DetailsHeaderItalic"))
        End With
        With Me.StyleSheet("Footer")
            .FontName = m.OverrideNull(row.Item("FooterFont"), "Arial")
            .FontSize = CSng(m.OverrideNull(row.Item("FooterSize"), 8L))
            .FontBold = m.DBBool(row.Item("FooterBold"))
            .FontItalic = m.DBBool(row.Item("FooterItalic"))
        End With
    End Sub

End Class
End Namespace
