' Edits the layout of one invoice template: the placement of the logo, company address, client
' address, invoice number and invoice label, plus the font face, size, bold and italic flags for
' each text section. On the first request GetData fills the protected fields from
' sptInvoiceTemplateGet, using the key from the query string. On a postback ReadForm fills the
' same fields from the posted form, and the command then chooses Cancel (redirect) or Update
' (validate, save through sptInvoiceTemplateUpdateLayout, then reload through GetData). Each
' request also rebuilds the font list, sets the breadcrumb name through GetTemplateName, and
' writes hidden fields that carry the key into the next postback. The Protected DD functions
' return HTML option strings built from the field values.
Imports System.Drawing
Imports System.Drawing.Text

Namespace Admin
Partial Class invoicetemplate_layout
    Inherits Framework.Page


    ''' <summary>
    ''' Key of the template being edited; it comes from the query string on the first request and
    ''' from the hidden InvoiceTemplateKey field on each postback, and it is passed to every stored
    ''' procedure call and tab link.
    ''' </summary>
    Protected mlInvoiceTemplateKey As Long
    'Logo placement
    Protected mdLogoTop As Double
    Protected mdLogoLeft As Double
    Protected mdLogoHeight As Double
    Protected mdLogoWidth As Double
    'Company address placement
    Protected mdCompanyAddressTop As Double
    Protected mdCompanyAddressLeft As Double
    Protected mdCompanyAddressWidth As Double
    'Client address placement
    Protected mdClientAddressTop As Double
    Protected mdClientAddressLeft As Double
    Protected mdClientAddressWidth As Double
    Protected mlAddressKey As Long
    ''' <summary>
    ''' Travels between requests only through the hidden CustomLogo field, because the form has no
    ''' other input for it; ValidateForm checks logo height and width only when this is 1.
    ''' </summary>
    Protected miCustomLogo As Integer         'Display this "Logo" (0--> Default, 1 --> Custom)
    'Invoice number placement
    Protected mdNumberTop As Double
    Protected mdNumberLeft As Double
    Protected miShowInvoiceNum As Integer        'Should we show invoice number?
    Protected miShowInvoiceDate As Integer      'Should we show invoice date?
    Protected miShowTerms As Integer             'Should we show terms?
    Protected miShowDueDate As Integer          'Should we show due date?
    'Label placement
    Protected mdLabelTop As Double
    Protected mdLabelLeft As Double
    Protected mdLabelWidth As Double
    ''' <summary>
    ''' Declared as Object rather than String; ReadForm passes only the posted value, while GetData
    ''' gives "" for a null column, and Update sends it as VarChar(100).
    ''' </summary>
    Protected msInvoiceLabel As Object
    Protected mlInvoiceLabelSize As Long
    Protected miInvoiceLabelForAll As Integer
    'Font size
    Protected msFontName As String
    Protected mlHeaderFontSize As Long
    Protected mlDetailFontSize As Long
    Protected msFontSizeDD As String
    'Font info
    Protected msAddressFont As String
    Protected miAddressSize As Integer
    Protected miAddressBold As Integer
    Protected miAddressItalic As Integer
    Protected msHeaderFont As String
    Protected miHeaderSize As Integer
    Protected miHeaderBold As Integer
    Protected miHeaderItalic As Integer
    Protected msSummaryLineFont As String
    Protected miSummaryLineSize As Integer
    Protected miSummaryLineBold As Integer
    Protected miSummaryLineItalic As Integer
    Protected msSummaryDescFont As String
    Protected miSummaryDescSize As Integer
    Protected miSummaryDescBold As Integer
    Protected miSummaryDescItalic As Integer
    Protected msDetailLineFont As String
    Protected miDetailLineSize As Integer
    Protected miDetailLineBold As Integer
    Protected miDetailLineItalic As Integer
    Protected msDetailDescFont As String
    Protected miDetailDescSize As Integer
    Protected miDetailDescBold As Integer
    Protected miDetailDescItalic As Integer

    Protected msDetailsHeaderFont As String
    Protected miDetailsHeaderSize As Integer
    Protected miDetailsHeaderBold As Integer
    Protected miDetailsHeaderItalic As Integer
    Protected msDetailsFont As String
    Protected miDetailsSize As Integer
    Protected miDetailsBold As Integer
    Protected miDetailsItalic As Integer
    Protected msFooterFont As String
    Protected miFooterSize As Integer
    Protected miFooterBold As Integer
    Protected miFooterItalic As Integer
    ''' <summary>
    ''' Holds the option value chosen in BorderStyleDD: 1 No Border, 2 Underline, 3 Box; it is saved
    ''' as SmallInt.
    ''' </summary>
    Protected miDetailsHeaderBorder As Integer

    ''' <summary>
    ''' Point-size options rebuilt in Page_Load on every request; this page's code never marks a
    ''' selected item in it.
    ''' </summary>
    Protected msSizeDD As String
    ''' <summary>
    ''' Font options filled by LoadFonts and shared by every FontsDD call.
    ''' </summary>
    Protected msFontDD As String
    Protected miAddPhoneFaxToAddress As Integer
    ''' <summary>
    ''' Used only for the breadcrumb and set by GetTemplateName.
    ''' </summary>
    Protected msTemplateName As String

    ''' <summary>
    ''' Declared as Short but saved as a TinyInt parameter.
    ''' </summary>
    Protected miKeepFooterTogether As Short

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Designer-generated handler; InitializeComponent is empty, so this does no work of its own.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Builds the page for both the first request and postbacks: it loads or reads the field
    ''' values, handles the command, and then sets up the tabs, buttons and hidden fields that the
    ''' next postback depends on.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        InitPage("adminsetup_billing", "")
        ' Puts the initial focus on the logo top input.
        SetFocus("LogoTop")

        ' Used by Cancel as its redirect target and by the first breadcrumb.
        msListingPage = "invoicetemplate.aspx"
        ' Sizes run from 6 to 16, skipping 17, and then jump to 18, 24, 28 and 32.
        msSizeDD = "<option value='6'>6 pt</option>" & _
                    "<option value='7'>7 pt</option>" & _
                    "<option value='8'>8 pt</option>" & _
                    "<option value='9'>9 pt</option>" & _
                    "<option value='10'>10 pt</option>" & _
                    "<option value='11'>11 pt</option>" & _
                    "<option value='12'>12 pt</option>" & _
                    "<option value='13'>13 pt</option>" & _
                    "<option value='14'>14 pt</option>" & _
                    "<option value='15'>15 pt</option>" & _
                    "<option value='16'>16 pt</option>" & _
                    "<option value='18'>18 pt</option>" & _
                    "<option value='24'>24 pt</option>" & _
                    "<option value='28'>28 pt</option>" & _
                    "<option value='32'>32 pt</option>"

        ' Runs before the load/read branch because the font options must exist on every render,
        ' whether or not the page posted back.
        LoadFonts()

        If Not IsPostBack Then
            ' A missing or blank query value gives key 0, which GetData then passes unchanged to
            ' the stored procedure.
            mlInvoiceTemplateKey = u.OverrideBlank(QS("InvoiceTemplateKey", False), 0, "")
            GetData()
            mbAddMode = False
        Else
            ' Must run before the Select: it calls GetButton first and also refills every field,
            ' so Update saves the posted values and not stale ones.
            ReadForm()
            Select Case msCommandButton
                Case "Save"
                    Update()
                Case "Cancel"
                    Cancel()
                ' Does nothing on purpose: the posted values already sit in the fields, so the
                ' page re-renders them without saving.
                Case "RefreshParent"
                ' Any other command, including a blank one (for example a postback from the Enter
                ' key), falls through to a save.
                Case Else
                    Update()
            End Select
        End If

        ' Runs after the branch so that it uses whichever key was settled on; it makes a second
        ' call to the same stored procedure that GetData uses.
        GetTemplateName()

        ' Every tab except the selected Layout tab links to a sibling page, passing the same
        ' template key.
        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = Framework.Controls.CCSection.Admin
            .AddCrumb("Invoice Layouts", msListingPage)
            .AddCrumb("Edit Invoice Layout: " & msTemplateName, "")
            .AddTab("Options", u.BuildLink("invoicetemplate_detail.aspx", "InvoiceTemplateKey=" & mlInvoiceTemplateKey, False), 80, False)
            .AddSelectedTab("Layout", 80)
            .AddTab("Broadcast Orders", u.BuildLink("invoicetemplate_BC_layout.aspx", "InvoiceTemplateKey=" & mlInvoiceTemplateKey, False), 80, False)
            .AddTab("Insertion Orders", u.BuildLink("invoicetemplate_IO_layout.aspx", "InvoiceTemplateKey=" & mlInvoiceTemplateKey, False), 80, False)
            .AddTab("Logo", u.BuildLink("invoicetemplate_logo.aspx", "InvoiceTemplateKey=" & mlInvoiceTemplateKey, False), 80, False)
        End With

        With ctlFormButtons
            .AddButton(" Save ")
            .AddButton("Cancel")
            ' Shows "(Updated)" after a successful save; otherwise msStatus holds whatever it held
            ' before this point.
            .StatusMsg = msStatus
        End With

        Call AddSecondButton()

        ' These hidden fields are read back by ReadForm; without the key field, the next postback
        ' would read 0 and save against the wrong template.
        AddField("AddMode", CStr(mbAddMode))
        AddField("InvoiceTemplateKey", CStr(mlInvoiceTemplateKey))
        AddField("CustomLogo", CStr(miCustomLogo))
    End Sub
    ''' <summary>
    ''' Copies every posted input into its field; each default passed here matches the one GetData
    ''' uses for the same column, so an unposted input acts like a null column.
    ''' </summary>
    Private Sub ReadForm()
        ' Registers "Save" and "CommandButton" before anything else; Page_Load reads
        ' msCommandButton right after this method returns.
        Call GetButton("Save", "CommandButton")
        mlInvoiceTemplateKey = u.OverrideBlank(Request.Form("InvoiceTemplateKey"), 0, "")
        ' AddMode comes back from the hidden field written in Page_Load; False is given as the
        ' default.
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
        miCustomLogo = u.OverrideBlank(Request.Form("CustomLogo"), 0, "")
        mdLogoTop = u.OverrideBlank(Request.Form("LogoTop"), 0, "", 2)
        mdLogoLeft = u.OverrideBlank(Request.Form("LogoLeft"), 0, "", 2)
        mdLogoHeight = u.OverrideBlank(Request.Form("LogoHeight"), 0, "", 2)
        mdLogoWidth = u.OverrideBlank(Request.Form("LogoWidth"), 0, "", 2)

        mdCompanyAddressTop = u.OverrideBlank(Request.Form("CompanyAddressTop"), 0, "", 2)
        mdCompanyAddressLeft = u.OverrideBlank(Request.Form("CompanyAddressLeft"), 0, "", 2)
        mdCompanyAddressWidth = u.OverrideBlank(Request.Form("CompanyAddressWidth"), 0, "", 2)

        mdClientAddressTop = u.OverrideBlank(Request.Form("ClientAddressTop"), 0, "", 2)
        mdClientAddressLeft = u.OverrideBlank(Request.Form("ClientAddressLeft"), 0, "", 2)
        mdClientAddressWidth = u.OverrideBlank(Request.Form("ClientAddressWidth"), 0, "", 2)
        ' The "No Address" option in AddressDD posts an empty value, so AddressKey falls back to 0
        ' here.
        mlAddressKey = u.OverrideBlank(Request.Form("AddressKey"), 0, "")

        mdNumberTop = u.OverrideBlank(Request.Form("NumberTop"), 0, "", 2)
        mdNumberLeft = u.OverrideBlank(Request.Form("NumberLeft"), 0, "", 2)
        ' Checkbox-style flags: an unchecked box is not posted, so each falls back to 0.
        miShowInvoiceNum = u.OverrideBlank(Request.Form("ShowInvoiceNum"), 0, "")
        miShowInvoiceDate = u.OverrideBlank(Request.Form("ShowInvoiceDate"), 0, "")
        miShowTerms = u.OverrideBlank(Request.Form("ShowTerms"), 0, "")
        miShowDueDate = u.OverrideBlank(Request.Form("ShowDueDate"), 0, "")

        mdLabelTop = u.OverrideBlank(Request.Form("LabelTop"), 0, "", 2)
        mdLabelLeft = u.OverrideBlank(Request.Form("LabelLeft"), 0, "", 2)
        mdLabelWidth = u.OverrideBlank(Request.Form("LabelWidth"), 0, "", 2)
        ' Unlike the other fields, no default is passed, so the stored label is whatever this
        ' single-argument call returns.
        msInvoiceLabel = u.OverrideBlank(Request.Form("InvoiceLabel"))
        mlInvoiceLabelSize = u.OverrideBlank(Request.Form("InvoiceLabelSize"), 0, "")
        miInvoiceLabelForAll = u.OverrideBlank(Request.Form("InvoiceLabelForAll"), 0, "")

        msFontName = u.OverrideBlank(Request.Form("FontName"), "")
        mlHeaderFontSize = u.OverrideBlank(Request.Form("HeaderFontSize"), 0, "")
        mlDetailFontSize = u.OverrideBlank(Request.Form("DetailFontSize"), 0, "")

        ' For example, a posted blank AddressFont and AddressSize become Arial and 8, the same
        ' values GetData gives for null columns.
        msAddressFont = u.OverrideBlank(Request.Form("AddressFont"), "Arial")
        miAddressSize = u.OverrideBlank(Request.Form("AddressSize"), 8, "")
        miAddressBold = u.OverrideBlank(Request.Form("AddressBold"), 0, "")
        miAddressItalic = u.OverrideBlank(Request.Form("AddressItalic"), 0, "")

        msHeaderFont = u.OverrideBlank(Request.Form("HeaderFont"), "Arial")
        miHeaderSize = u.OverrideBlank(Request.Form("HeaderSize"), 8, "")
        miHeaderBold = u.OverrideBlank(Request.Form("HeaderBold"), 0, "")
        miHeaderItalic = u.OverrideBlank(Request.Form("HeaderItalic"), 0, "")

        msSummaryLineFont = u.OverrideBlank(Request.Form("SummaryLineFont"), "Arial")
        miSummaryLineSize = u.OverrideBlank(Request.Form("SummaryLineSize"), 8, "")
        miSummaryLineBold = u.OverrideBlank(Request.Form("SummaryLineBold"), 0, "")
        miSummaryLineItalic = u.OverrideBlank(Request.Form("SummaryLineItalic"), 0, "")

        msSummaryDescFont = u.OverrideBlank(Request.Form("SummaryDescFont"), "Arial")
        miSummaryDescSize = u.OverrideBlank(Request.Form("SummaryDescSize"), 8, "")
        miSummaryDescBold = u.OverrideBlank(Request.Form("SummaryDescBold"), 0, "")
        miSummaryDescItalic = u.OverrideBlank(Request.Form("SummaryDescItalic"), 0, "")

        msDetailLineFont = u.OverrideBlank(Request.Form("DetailLineFont"), "Arial")
        miDetailLineSize = u.OverrideBlank(Request.Form("DetailLineSize"), 8, "")
        miDetailLineBold = u.OverrideBlank(Request.Form("DetailLineBold"), 0, "")
        miDetailLineItalic = u.OverrideBlank(Request.Form("DetailLineItalic"), 0, "")

        msDetailDescFont = u.OverrideBlank(Request.Form("DetailDescFont"), "Arial")
        miDetailDescSize = u.OverrideBlank(Request.Form("DetailDescSize"), 8, "")
        miDetailDescBold = u.OverrideBlank(Request.Form("DetailDescBold"), 0, "")
        miDetailDescItalic = u.OverrideBlank(Request.Form("DetailDescItalic"), 0, "")

        msDetailsHeaderFont = u.OverrideBlank(Request.Form("DetailsHeaderFont"), "Arial")
        miDetailsHeaderSize = u.OverrideBlank(Request.Form("DetailsHeaderSize"), 8, "")
        miDetailsHeaderBold = u.OverrideBlank(Request.Form("DetailsHeaderBold"), 0, "")
        miDetailsHeaderItalic = u.OverrideBlank(Request.Form("DetailsHeaderItalic"), 0, "")

        msDetailsFont = u.OverrideBlank(Request.Form("DetailsFont"), "Arial")
        miDetailsSize = u.OverrideBlank(Request.Form("DetailsSize"), 8, "")
        miDetailsBold = u.OverrideBlank(Request.Form("DetailsBold"), 0, "")
        miDetailsItalic = u.OverrideBlank(Request.Form("DetailsItalic"), 0, "")

        msFooterFont = u.OverrideBlank(Request.Form("FooterFont"), "Arial")
        miFooterSize = u.OverrideBlank(Request.Form("FooterSize"), 8, "")
        miFooterBold = u.OverrideBlank(Request.Form("FooterBold"), 0, "")
        miFooterItalic = u.OverrideBlank(Request.Form("FooterItalic"), 0, "")

        miDetailsHeaderBorder = u.OverrideBlank(Request.Form("DetailsHeaderBorder"), 0, "")

        miAddPhoneFaxToAddress = u.OverrideBlank(Request.Form("AddPhoneFaxToAddress"), 0, "")

        miKeepFooterTogether = u.OverrideBlank(Request.Form("KeepFooterTogether"), 0, "")
    End Sub

    ''' <summary>
    ''' Collects every failure before returning, so the user sees all the messages at once. For
    ''' example, with CustomLogo 0, LogoHeight 0 and ClientAddressWidth 0, only the client width
    ''' message is added and False is returned. Top and left values are not checked, so 0 or
    ''' negative positions pass.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        If miCustomLogo = 1 Then
            If mdLogoHeight <= 0 Then u.ErrorAdd("The logo Height must be greater than zero.")
            If mdLogoWidth <= 0 Then u.ErrorAdd("The logo Width must be greater than zero.")
        End If
        If mdCompanyAddressWidth <= 0 Then u.ErrorAdd("The company address width must be greater than 0")
        If mdClientAddressWidth <= 0 Then u.ErrorAdd("The client address width must be greater than 0")
        If mdLabelWidth <= 0 Then u.ErrorAdd("The invoice label width must be greater than 0")
        ' The result depends on u.ErrorCount, not only on the checks above, so an error added
        ' earlier in the same request also blocks the save.
        If u.ErrorCount > 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Leaves without saving; because ReadForm has already run, the posted edits are simply
    ''' dropped.
    ''' </summary>
    Private Sub Cancel()
        Response.Redirect(msListingPage)
    End Sub

    ''' <summary>
    ''' Loads one template row into the fields. If no row is found, only msErrors is set and the
    ''' fields keep their current values; on a first request those are the type defaults (0, or
    ''' Nothing for strings).
    ''' </summary>
    Private Sub GetData()
        With d
            ' Clears parameters left from an earlier call on the same object, since Update and
            ' GetTemplateName reuse it within one request.
            .RemoveParameters(False)
            .AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0, 0)
            row = .ExecuteDataRow("sptInvoiceTemplateGet")
            If .Populated Then
                ' The defaults here mirror ReadForm's, so a null column and a blank input give the
                ' same value.
                mdLogoTop = u.OverrideNull(row("LogoTop"), 0, 2)
                mdLogoLeft = u.OverrideNull(row("LogoLeft"), 0, 2)
                mdLogoHeight = u.OverrideNull(row("LogoHeight"), 0, 2)
                mdLogoWidth = u.OverrideNull(row("LogoWidth"), 0, 2)
                miCustomLogo = u.OverrideNull(row("CustomLogo"), 0)

                mdCompanyAddressTop = u.OverrideNull(row("CompanyAddressTop"), 0, 2)
                mdCompanyAddressLeft = u.OverrideNull(row("CompanyAddressLeft"), 0, 2)
                mdCompanyAddressWidth = u.OverrideNull(row("CompanyAddressWidth"), 0, 2)

                mdClientAddressTop = u.OverrideNull(row("ClientAddressTop"), 0, 2)
                mdClientAddressLeft = u.OverrideNull(row("ClientAddressLeft"), 0, 2)
                mdClientAddressWidth = u.OverrideNull(row("ClientAddressWidth"), 0, 2)
                mlAddressKey = u.OverrideNull(row("AddressKey"), 0)

                mdNumberTop = u.OverrideNull(row("NumberTop"), 0, 2)
                mdNumberLeft = u.OverrideNull(row("NumberLeft"), 0, 2)
                miShowInvoiceNum = u.OverrideNull(row("ShowInvoiceNum"), 0)
                miShowInvoiceDate = u.OverrideNull(row("ShowInvoiceDate"), 0)
                miShowTerms = u.OverrideNull(row("ShowTerms"), 0)
                miShowDueDate = u.OverrideNull(row("ShowDueDate"), 0)

                mdLabelTop = u.OverrideNull(row("LabelTop"), 0, 2)
                mdLabelLeft = u.OverrideNull(row("LabelLeft"), 0, 2)
                mdLabelWidth = u.OverrideNull(row("LabelWidth"), 0, 2)
                msInvoiceLabel = u.OverrideNull(row("InvoiceLabel"), "")
                mlInvoiceLabelSize = u.OverrideNull(row("InvoiceLabelSize"), 0)
                miInvoiceLabelForAll = u.OverrideNull(row("InvoiceLabelForAll"), 0)

                msFontName = u.OverrideNull(row("FontName"), "")
                mlHeaderFontSize = u.OverrideNull(row("HeaderFontSize"), 0)
                mlDetailFontSize = u.OverrideNull(row("DetailFontSize"), 0)

                msAddressFont = u.OverrideNull(row("AddressFont"), "Arial")
                miAddressSize = u.OverrideNull(row("AddressSize"), 8)
                miAddressBold = u.OverrideNull(row("AddressBold"), 0)
                miAddressItalic = u.OverrideNull(row("AddressItalic"), 0)

                msHeaderFont = u.OverrideNull(row("HeaderFont"), "Arial")
                miHeaderSize = u.OverrideNull(row("HeaderSize"), 8)
                miHeaderBold = u.OverrideNull(row("HeaderBold"), 0)
                miHeaderItalic = u.OverrideNull(row("HeaderItalic"), 0)

                msSummaryLineFont = u.OverrideNull(row("SummaryLineFont"), "Arial")
                miSummaryLineSize = u.OverrideNull(row("SummaryLineSize"), 8)
                miSummaryLineBold = u.OverrideNull(row("SummaryLineBold"), 0)
                miSummaryLineItalic = u.OverrideNull(row("SummaryLineItalic"), 0)

                msSummaryDescFont = u.OverrideNull(row("SummaryDescFont"), "Arial")
                miSummaryDescSize = u.OverrideNull(row("SummaryDescSize"), 8)
                miSummaryDescBold = u.OverrideNull(row("SummaryDescBold"), 0)
                miSummaryDescItalic = u.OverrideNull(row("SummaryDescItalic"), 0)

                msDetailLineFont = u.OverrideNull(row("DetailLineFont"), "Arial")
                miDetailLineSize = u.OverrideNull(row("DetailLineSize"), 8)
                miDetailLineBold = u.OverrideNull(row("DetailLineBold"), 0)
                miDetailLineItalic = u.OverrideNull(row("DetailLineItalic"), 0)

                msDetailDescFont = u.OverrideNull(row("DetailDescFont"), "Arial")
                miDetailDescSize = u.OverrideNull(row("DetailDescSize"), 8)
                miDetailDescBold = u.OverrideNull(row("DetailDescBold"), 0)
                miDetailDescItalic = u.OverrideNull(row("DetailDescItalic"), 0)

                msDetailsHeaderFont = u.OverrideNull(row("DetailsHeaderFont"), "Arial")
                miDetailsHeaderSize = u.OverrideNull(row("DetailsHeaderSize"), 8)
                miDetailsHeaderBold = u.OverrideNull(row("DetailsHeaderBold"), 0)
                miDetailsHeaderItalic = u.OverrideNull(row("DetailsHeaderItalic"), 0)

                msDetailsFont = u.OverrideNull(row("DetailsFont"), "Arial")
                miDetailsSize = u.OverrideNull(row("DetailsSize"), 8)
                miDetailsBold = u.OverrideNull(row("DetailsBold"), 0)
                miDetailsItalic = u.OverrideNull(row("DetailsItalic"), 0)

                msFooterFont = u.OverrideNull(row("FooterFont"), "Arial")
                miFooterSize = u.OverrideNull(row("FooterSize"), 8)
                miFooterBold = u.OverrideNull(row("FooterBold"), 0)
                miFooterItalic = u.OverrideNull(row("FooterItalic"), 0)

                miDetailsHeaderBorder = u.OverrideNull(row("DetailsHeaderBorder"), 0)

                miAddPhoneFaxToAddress = u.OverrideNull(row("AddPhoneFaxToAddress"), 0)

                miKeepFooterTogether = u.OverrideNull(row("KeepFooterTogether"), 0)

            Else
                msErrors = .ErrorsHTML()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Saves only when ValidateForm passes; on failure nothing is written and the posted values
    ''' stay in the fields for re-display. Each call sends every layout value, so one call to
    ''' sptInvoiceTemplateUpdateLayout replaces the whole layout.
    ''' </summary>
    Private Sub Update()
        If ValidateForm() Then
            With d
                .RemoveParameters(False)
                ' Key, placement and string values go through u.DBValue, while the per-section
                ' size, bold and italic values below are passed as they are.
                .AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, u.DBValue(mlInvoiceTemplateKey), 0, 0)
                .AddParameter("@LogoTop", SqlDbType.Decimal, 16, u.DBValue(mdLogoTop), 0, 0)
                .AddParameter("@LogoLeft", SqlDbType.Decimal, 16, u.DBValue(mdLogoLeft), 0, 0)
                .AddParameter("@LogoHeight", SqlDbType.Decimal, 16, u.DBValue(mdLogoHeight), 0, 0)
                .AddParameter("@LogoWidth", SqlDbType.Decimal, 16, u.DBValue(mdLogoWidth), 0, 0)
                .AddParameter("@CompanyAddressTop", SqlDbType.Decimal, 16, u.DBValue(mdCompanyAddressTop), 0, 0)
                .AddParameter("@CompanyAddressLeft", SqlDbType.Decimal, 16, u.DBValue(mdCompanyAddressLeft), 0, 0)
                .AddParameter("@CompanyAddressWidth", SqlDbType.Decimal, 16, u.DBValue(mdCompanyAddressWidth), 0, 0)
                ' AddressKey is the only call here that passes a second argument to u.DBValue.
                .AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(mlAddressKey, 0), 0, 0)
                .AddParameter("@ClientAddressTop", SqlDbType.Decimal, 16, u.DBValue(mdClientAddressTop), 0, 0)
                .AddParameter("@ClientAddressLeft", SqlDbType.Decimal, 16, u.DBValue(mdClientAddressLeft), 0, 0)
                .AddParameter("@ClientAddressWidth", SqlDbType.Decimal, 16, u.DBValue(mdClientAddressWidth), 0, 0)
                .AddParameter("@NumberTop", SqlDbType.Decimal, 16, u.DBValue(mdNumberTop), 0, 0)
                .AddParameter("@NumberLeft", SqlDbType.Decimal, 16, u.DBValue(mdNumberLeft), 0, 0)
                .AddParameter("@ShowInvoiceNum", SqlDbType.TinyInt, 16, u.DBValue(miShowInvoiceNum), 0, 0)
                .AddParameter("@ShowInvoiceDate", SqlDbType.TinyInt, 16, u.DBValue(miShowInvoiceDate), 0, 0)
                .AddParameter("@ShowTerms", SqlDbType.TinyInt, 16, u.DBValue(miShowTerms), 0, 0)
                .AddParameter("@ShowDueDate", SqlDbType.TinyInt, 16, u.DBValue(miShowDueDate), 0, 0)
                .AddParameter("@LabelTop", SqlDbType.Decimal, 16, u.DBValue(mdLabelTop), 0, 0)
                .AddParameter("@LabelLeft", SqlDbType.Decimal, 16, u.DBValue(mdLabelLeft), 0, 0)
                .AddParameter("@LabelWidth", SqlDbType.Decimal, 16, u.DBValue(mdLabelWidth), 0, 0)
                ' The label parameter is sized at 100 characters, and the font names below at 50.
                .AddParameter("@InvoiceLabel", SqlDbType.VarChar, 100, u.DBValue(msInvoiceLabel), 0, 0)
                .AddParameter("@InvoiceLabelSize", SqlDbType.Int, 16, u.DBValue(mlInvoiceLabelSize), 0, 0)
                .AddParameter("@InvoiceLabelForAll", SqlDbType.TinyInt, 16, u.DBValue(miInvoiceLabelForAll), 0, 0)
                .AddParameter("@FontName", SqlDbType.VarChar, 50, u.DBValue(msFontName), 0, 0)
                .AddParameter("@HeaderFontSize", SqlDbType.Int, 16, u.DBValue(mlHeaderFontSize), 0, 0)
                .AddParameter("@DetailFontSize", SqlDbType.Int, 16, u.DBValue(mlDetailFontSize), 0, 0)
                .AddParameter("@AddressFont", SqlDbType.VarChar, 50, u.DBValue(msAddressFont), 0, 0)
                .AddParameter("@AddressSize", SqlDbType.SmallInt, 16, miAddressSize, 0, 0)
                .AddParameter("@AddressBold", SqlDbType.TinyInt, 16, miAddressBold, 0, 0)
                .AddParameter("@AddressItalic", SqlDbType.TinyInt, 16, miAddressItalic, 0, 0)
                .AddParameter("@HeaderFont", SqlDbType.VarChar, 50, u.DBValue(msHeaderFont), 0, 0)
                .AddParameter("@HeaderSize", SqlDbType.SmallInt, 16, miHeaderSize, 0, 0)
                .AddParameter("@HeaderBold", SqlDbType.TinyInt, 16, miHeaderBold, 0, 0)
                .AddParameter("@HeaderItalic", SqlDbType.TinyInt, 16, miHeaderItalic, 0, 0)
                .AddParameter("@SummaryLineFont", SqlDbType.VarChar, 50, u.DBValue(msSummaryLineFont), 0, 0)
                .AddParameter("@SummaryLineSize", SqlDbType.SmallInt, 16, miSummaryLineSize, 0, 0)
                .AddParameter("@SummaryLineBold", SqlDbType.TinyInt, 16, miSummaryLineBold, 0, 0)
                .AddParameter("@SummaryLineItalic", SqlDbType.TinyInt, 16, miSummaryLineItalic, 0, 0)
                .AddParameter("@SummaryDescFont", SqlDbType.VarChar, 50, u.DBValue(msSummaryDescFont), 0, 0)
                .AddParameter("@SummaryDescSize", SqlDbType.SmallInt, 16, miSummaryDescSize, 0, 0)
                .AddParameter("@SummaryDescBold", SqlDbType.TinyInt, 16, miSummaryDescBold, 0, 0)
                .AddParameter("@SummaryDescItalic", SqlDbType.TinyInt, 16, miSummaryDescItalic, 0, 0)
                .AddParameter("@DetailLineFont", SqlDbType.VarChar, 50, u.DBValue(msDetailLineFont), 0, 0)
                .AddParameter("@DetailLineSize", SqlDbType.SmallInt, 16, miDetailLineSize, 0, 0)
                .AddParameter("@DetailLineBold", SqlDbType.TinyInt, 16, miDetailLineBold, 0, 0)
                .AddParameter("@DetailLineItalic", SqlDbType.TinyInt, 16, miDetailLineItalic, 0, 0)
                .AddParameter("@DetailDescFont", SqlDbType.VarChar, 50, u.DBValue(msDetailDescFont), 0, 0)
                .AddParameter("@DetailDescSize", SqlDbType.SmallInt, 16, miDetailDescSize, 0, 0)
                .AddParameter("@DetailDescBold", SqlDbType.TinyInt, 16, miDetailDescBold, 0, 0)
                .AddParameter("@DetailDescItalic", SqlDbType.TinyInt, 16, miDetailDescItalic, 0, 0)
                .AddParameter("@DetailsHeaderFont", SqlDbType.VarChar, 50, u.DBValue(msDetailsHeaderFont), 0, 0)
                .AddParameter("@DetailsHeaderSize", SqlDbType.SmallInt, 16, miDetailsHeaderSize, 0, 0)
                .AddParameter("@DetailsHeaderBold", SqlDbType.TinyInt, 16, miDetailsHeaderBold, 0, 0)
                .AddParameter("@DetailsHeaderItalic", SqlDbType.TinyInt, 16, miDetailsHeaderItalic, 0, 0)
                .AddParameter("@DetailsFont", SqlDbType.VarChar, 50, u.DBValue(msDetailsFont), 0, 0)
                .AddParameter("@DetailsSize", SqlDbType.SmallInt, 16, miDetailsSize, 0, 0)
                .AddParameter("@DetailsBold", SqlDbType.TinyInt, 16, miDetailsBold, 0, 0)
                .AddParameter("@DetailsItalic", SqlDbType.TinyInt, 16, miDetailsItalic, 0, 0)
                .AddParameter("@FooterFont", SqlDbType.VarChar, 50, u.DBValue(msFooterFont), 0, 0)
                .AddParameter("@FooterSize", SqlDbType.SmallInt, 16, miFooterSize, 0, 0)
                .AddParameter("@FooterBold", SqlDbType.TinyInt, 16, miFooterBold, 0, 0)
                .AddParameter("@FooterItalic", SqlDbType.TinyInt, 16, miFooterItalic, 0, 0)
                .AddParameter("@DetailsHeaderBorder", SqlDbType.SmallInt, 16, miDetailsHeaderBorder, 0, 0)
                .AddParameter("@AddPhoneFaxToAddress", SqlDbType.SmallInt, 16, miAddPhoneFaxToAddress, 0, 0)
                .AddParameter("@KeepFooterTogether", SqlDbType.TinyInt, 16, miKeepFooterTogether, 0, 0)

                .ExecNonQuery("sptInvoiceTemplateUpdateLayout")
                ' A negative return value means the save failed; only -1 adds a message, so any
                ' other negative value fails with no message added here.
                If .ReturnValue < 0 Then
                    If .ReturnValue = -1 Then AppendError("This value can not be updated")
                Else
                    mbAddMode = False
                    msStatus = "(Updated)"
                    ' Reloads from the database after a successful save, so the form shows the
                    ' stored values rather than the posted ones.
                    GetData()
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Marks the current border choice as selected; for example miDetailsHeaderBorder = 3 selects
    ''' Box, while 0 matches no option.
    ''' </summary>
    Protected Function BorderStyleDD() As String
        Dim sDD As String
        sDD = "<option value='1'>No Border</option>" & _
              "<option value='2'>Underline</option>" & _
              "<option value='3'>Box</option>"
        BorderStyleDD = u.DDSetSelected(sDD, CStr(miDetailsHeaderBorder))
    End Function

    ''' <summary>
    ''' Takes the value to select as an argument, so the single list in msFontDD serves every
    ''' section, for example FontsDD(msHeaderFont) or FontsDD(msFooterFont).
    ''' </summary>
    Protected Function FontsDD(SetValue As String) As String
        FontsDD = u.DDSetSelected(msFontDD, SetValue)
    End Function

    ''' <summary>
    ''' Lists the fonts installed on the server, in the order the collection returns them, using
    ''' GetName(0) (language 0) for both the option value and its text. The collection is disposed
    ''' once the loop ends. This reruns on every request.
    ''' </summary>
    Private Sub LoadFonts()
        Dim f As FontFamily
        Dim oFonts As New InstalledFontCollection

        ' Reset first because the string is appended to in the loop.
        msFontDD = ""
        For Each f In oFonts.Families
            msFontDD &= "<option value='" & f.GetName(0) & "'>" & f.GetName(0) & "</option>"
        Next
        oFonts.Dispose()
    End Sub

    ''' <summary>
    ''' Puts a "No Address" option with an empty value ahead of the options returned by
    ''' f.GetAddressDD, which is given mlAddressKey and s.CompanyKey.
    ''' </summary>
    Protected Function AddressDD() As String
        Dim sDD As String

        sDD = "<option value=''>No Address</option>"
        sDD = sDD & f.GetAddressDD(mlAddressKey, s.CompanyKey, "", "", 0, False)

        Return sDD
    End Function

    ''' <summary>
    ''' Looks up only TemplateName. If no row comes back, msTemplateName stays Nothing, and the
    ''' breadcrumb ends with "Edit Invoice Layout: " followed by nothing.
    ''' </summary>
    Private Sub GetTemplateName()
        With d
            .RemoveParameters(False)
            .AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0, 0)
            row = .ExecuteDataRow("sptInvoiceTemplateGet")
            If .Populated Then
                msTemplateName = u.OverrideNull(row("TemplateName"), "")
            End If
        End With
    End Sub

End Class

End Namespace
