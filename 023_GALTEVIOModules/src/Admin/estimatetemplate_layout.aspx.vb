' Edits the layout of one estimate template: where the logo, company address, client address and
' estimate label sit, and the font, size, bold and italic settings for several text groups. On a
' first request the template key comes from the query string and GetData fills the protected
' fields from sptEstimateTemplateGet. On a postback ReadForm refills the same fields from the
' posted form, and the command button either cancels to the listing page or runs Update, which
' saves through sptEstimateTemplateUpdateLayout and then reloads through GetData. The key travels
' between requests in a hidden field named InvoiceTemplateKey, not in the query string.
Namespace Admin
	Public Class estimatetemplate_layout
		Inherits GALTEVIO.Framework.Page

		''' <summary>
		''' Template being edited. On a first request it comes from the EstimateTemplateKey query
		''' value, and on postback from the InvoiceTemplateKey hidden field. It falls back to 0 when
		''' blank, and it is passed on every tab link so the sibling pages open the same template.
		''' </summary>
		Protected mlEstimateTemplateKey As Int64

		''' <summary>
		''' Position and size values for the logo and the two address blocks are read with an extra
		''' argument of 2 in both ReadForm and GetData, and are sent to the database as Decimal
		''' parameters.
		''' </summary>
		Protected mdLogoTop As Double
		Protected mdLogoLeft As Double
		Protected mdLogoHeight As Double
		Protected mdLogoWidth As Double
    Protected mdCompanyAddressTop As Double
    Protected mdCompanyAddressLeft As Double
    Protected mdCompanyAddressWidth As Double
    Protected mdClientAddressTop As Double
    Protected mdClientAddressLeft As Double
    Protected mdClientAddressWidth As Double
    ''' <summary>
    ''' Selected value of the address dropdown; 0 matches the "No Address" option that AddressDD
    ''' puts first.
    ''' </summary>
    Protected mlAddressKey As Int64
		''' <summary>
		''' Read in ReadForm and loaded in GetData, but not among the parameters that Update passes
		''' to sptEstimateTemplateUpdateLayout.
		''' </summary>
		Protected miCustomLogo As Integer

		Protected mdLabelTop As Double
		Protected mdLabelLeft As Double
		Protected mdLabelWidth As Double
		''' <summary>
		''' Typed as Object, so it holds whatever OverrideBlank or OverrideNull returns. Update
		''' sends it as an Int parameter.
		''' </summary>
		Protected mlLabelSize As Object
		Protected msLabelFontName As String
		Protected msLabelText As String

		''' <summary>
		''' Each text group below uses four fields: a font name saved as VarChar(50), a size saved
		''' as SmallInt, and bold and italic flags saved as TinyInt. A blank form value becomes an
		''' empty name or 0.
		''' </summary>
		Protected msSSubjectFont As String
		Protected miSSubjectSize As String
		Protected miSSubjectBold As Integer
		Protected miSSubjectItalic As Integer
		Protected msSDescFont As String
		Protected miSDescSize As Integer
		Protected miSDescBold As Integer
		Protected miSDescItalic As Integer
		Protected msTSubjectFont As String
		Protected miTSubjectSize As Integer
		Protected miTSubjectBold As Integer
		Protected miTSubjectItalic As Integer
		Protected msTDescFont As String
		Protected miTDescSize As Integer
		Protected miTDescBold As Integer
		Protected miTDescItalic As Integer
		Protected msDHeaderFont As String
		Protected miDHeaderSize As Integer
		Protected miDHeaderBold As Integer
		Protected miDHeaderItalic As Integer
    ''' <summary>
    ''' Holds 1, 2 or 3 to match the BorderStyleDD options. A 0 (blank or null) matches none of
    ''' those options.
    ''' </summary>
    Protected miDHeaderBorderStyle As Integer
    Protected msDDetailFont As String
    Protected miDDetailSize As Integer
		Protected miDDetailBold As Integer
		Protected miDDetailItalic As Integer
    Protected msAddressFont As String
    Protected miAddressSize As Integer
		Protected miAddressBold As Integer
		Protected miAddressItalic As Integer
		Protected msHeaderFont As String
		Protected miHeaderSize As Integer
		Protected miHeaderBold As Integer
		Protected miHeaderItalic As Integer
		Protected msFooterFont As String
		Protected miFooterSize As Integer
		Protected miFooterBold As Integer
		Protected miFooterItalic As Integer

		''' <summary>
		''' Font size option list, rebuilt on every request by Page_Load. It offers 6 to 16 pt, then
		''' 18, 24, 28 and 32 pt, and no option in it is marked selected.
		''' </summary>
		Protected msSizeDD As String
		''' <summary>
		''' Update passes this one straight to its parameter without u.DBValue, unlike every other
		''' layout field.
		''' </summary>
		Protected miAddPhoneFaxToAddress As Integer

		''' <summary>
		''' Filled by GetTemplateName and shown in the second breadcrumb; it stays Nothing when the
		''' template row is not found.
		''' </summary>
		Protected msTemplateName As String

#Region " Web Form Designer Generated Code "

		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub

		Private designerPlaceholderDeclaration As System.Object

		Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
			InitializeComponent()
		End Sub

#End Region

		''' <summary>
		''' Runs the whole request. It loads or reads values, performs the chosen action, then looks
		''' up the template name and builds the crumbs, tabs, buttons and hidden fields from the
		''' resulting state.
		''' </summary>
		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

			InitPage("adminsetup_billing", "")
			SetFocus("LogoTop")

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

			' Target of both the first breadcrumb and the Cancel redirect.
			msListingPage = "estimatetemplate.aspx"


			If Not IsPostBack Then
				' A missing or blank query value gives key 0. GetData then finds no row, so the
				' fields keep their zero defaults and msErrors gets the data layer's error text.
				mlEstimateTemplateKey = u.OverrideBlank(QS("EstimateTemplateKey", False), 0, "")
				GetData()
				mbAddMode = False
			Else
				' The form must be read before the command dispatch so Update saves the posted
				' values and not field defaults.
				ReadForm()
				' Any command other than Cancel saves, including the button added by
				' AddSecondButton or a post with no recognised button.
				Select Case msCommandButton
					Case "Save"
						Update()
					Case "Cancel"
						Cancel()
					Case Else
						Update()
				End Select
			End If


			' Runs after the branch so it uses the key that was finally settled, which on postback
			' came from the hidden field. This is a second call to sptEstimateTemplateGet in the
			' same request.
			GetTemplateName()

			' CRUMBS, TABS, AND BUTTONS
			With ctlFormTabs
				.Theme = mlTheme
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
				.AddCrumb("Estimate Layouts", msListingPage)
				.AddCrumb("Edit Estimate Layout: " & msTemplateName, "")

				.AddTab("Options", u.BuildLink("estimatetemplate_detail.aspx", "EstimateTemplateKey=" & mlEstimateTemplateKey, False), 80, False)
				.AddSelectedTab("Layout", 80)
				.AddTab("Logo", u.BuildLink("estimatetemplate_logo.aspx", "EstimateTemplateKey=" & mlEstimateTemplateKey, False), 80, False)
			End With

			With ctlFormButtons
				.AddButton(" Save ")
				.AddButton("Cancel")
				' Shows "(Updated)" after a successful save; otherwise msStatus is whatever the
				' base page holds.
				.StatusMsg = msStatus
			End With

			AddSecondButton()
			' These hidden field names must match the names ReadForm reads back. The key is stored
			' under InvoiceTemplateKey, so renaming either side alone loses the template key on
			' postback.
			AddField("AddMode", mbAddMode)
			AddField("InvoiceTemplateKey", mlEstimateTemplateKey)

		End Sub

		''' <summary>
		''' Copies every posted layout value into its field. Numeric position fields pass an error
		''' message and the argument 2 to OverrideBlank. ValidateForm later decides success only
		''' from u.ErrorCount.
		''' </summary>
		Private Sub ReadForm()
			GetButton("Save", "CommandButton")

			' hidden fields
			mlEstimateTemplateKey = u.OverrideBlank(Request.Form("InvoiceTemplateKey"), 0, "")
			' A blank AddMode value reads as False.
			mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")

			mdLogoTop = u.OverrideBlank(Request.Form("LogoTop"), 0, "The logo top position is not a valid number", 2)
			mdLogoLeft = u.OverrideBlank(Request.Form("LogoLeft"), 0, "The logo left position is not a valid number", 2)
			mdLogoHeight = u.OverrideBlank(Request.Form("LogoHeight"), 0, "The logo height is not a valid number", 2)
			mdLogoWidth = u.OverrideBlank(Request.Form("LogoWidth"), 0, "The logo width is not a valid number", 2)
			mdCompanyAddressTop = u.OverrideBlank(Request.Form("CompanyAddressTop"), 0, "The company address top position is not a valid number", 2)
			mdCompanyAddressLeft = u.OverrideBlank(Request.Form("CompanyAddressLeft"), 0, "The company address left position is not a valid number", 2)
      mdCompanyAddressWidth = u.OverrideBlank(Request.Form("CompanyAddressWidth"), 0, "The company address width is not a valid number", 2)
      mdClientAddressTop = u.OverrideBlank(Request.Form("ClientAddressTop"), 0, "The " & s.LangS("Client") & " address top position is not a valid number", 2)
      mdClientAddressLeft = u.OverrideBlank(Request.Form("ClientAddressLeft"), 0, "The " & s.LangS("Client") & " address left position is not a valid number", 2)
      mdClientAddressWidth = u.OverrideBlank(Request.Form("ClientAddressWidth"), 0, "The " & s.LangS("Client") & " address width position is not a valid number", 2)
      mlAddressKey = u.OverrideBlank(Request.Form("AddressKey"), 0, "")
			miCustomLogo = u.OverrideBlank(Request.Form("CustomLogo"), 0, "")

			mdLabelTop = u.OverrideBlank(Request.Form("LabelTop"), 0, "The estimate label top position is not a valid number", 2)
			mdLabelLeft = u.OverrideBlank(Request.Form("LabelLeft"), 0, "The estimate label left position is not a valid number", 2)
			mdLabelWidth = u.OverrideBlank(Request.Form("LabelWidth"), 0, "The estimate label width is not a valid number", 2)
			' Unlike the other label fields, the size is read without the argument 2, and its
			' result is stored in an Object field.
			mlLabelSize = u.OverrideBlank(Request.Form("LabelSize"), 0, "The estimate label font size is not a valid number")
			msLabelFontName = u.OverrideBlank(Request.Form("LabelFontName"), "")
			msLabelText = u.OverrideBlank(Request.Form("LabelText"), "")

			msSSubjectFont = u.OverrideBlank(Request.Form("SSubjectFont"), "")
			' Size and flag fields pass an empty message, so blank values simply become 0.
			miSSubjectSize = u.OverrideBlank(Request.Form("SSubjectSize"), 0, "")
			miSSubjectBold = u.OverrideBlank(Request.Form("SSubjectBold"), 0, "")
			miSSubjectItalic = u.OverrideBlank(Request.Form("SSubjectItalic"), 0, "")
			msSDescFont = u.OverrideBlank(Request.Form("SDescFont"), "")
			miSDescSize = u.OverrideBlank(Request.Form("SDescSize"), 0, "")
			miSDescBold = u.OverrideBlank(Request.Form("SDescBold"), 0, "")
			miSDescItalic = u.OverrideBlank(Request.Form("SDescItalic"), 0, "")

			msTSubjectFont = u.OverrideBlank(Request.Form("TSubjectFont"), "")
			miTSubjectSize = u.OverrideBlank(Request.Form("TSubjectSize"), 0, "")
			miTSubjectBold = u.OverrideBlank(Request.Form("TSubjectBold"), 0, "")
			miTSubjectItalic = u.OverrideBlank(Request.Form("TSubjectItalic"), 0, "")
			msTDescFont = u.OverrideBlank(Request.Form("TDescFont"), "")
			miTDescSize = u.OverrideBlank(Request.Form("TDescSize"), 0, "")
			miTDescBold = u.OverrideBlank(Request.Form("TDescBold"), 0, "")
			miTDescItalic = u.OverrideBlank(Request.Form("TDescItalic"), 0, "")

			msDHeaderFont = u.OverrideBlank(Request.Form("DHeaderFont"), "")
      miDHeaderSize = u.OverrideBlank(Request.Form("DHeaderSize"), 0, "")
      miDHeaderBold = u.OverrideBlank(Request.Form("DHeaderBold"), 0, "")
      miDHeaderItalic = u.OverrideBlank(Request.Form("DHeaderItalic"), 0, "")
      miDHeaderBorderStyle = u.OverrideBlank(Request.Form("DHeaderBorderStyle"), 0, "")
			msDDetailFont = u.OverrideBlank(Request.Form("DDetailFont"), "")
			miDDetailSize = u.OverrideBlank(Request.Form("DDetailSize"), 0, "")
			miDDetailBold = u.OverrideBlank(Request.Form("DDetailBold"), 0, "")
			miDDetailItalic = u.OverrideBlank(Request.Form("DDetailItalic"), 0, "")

      msAddressFont = u.OverrideBlank(Request.Form("AddressFont"), "")
      miAddressSize = u.OverrideBlank(Request.Form("AddressSize"), 0, "")
      miAddressBold = u.OverrideBlank(Request.Form("AddressBold"), 0, "")
      miAddressItalic = u.OverrideBlank(Request.Form("AddressItalic"), 0, "")

      msHeaderFont = u.OverrideBlank(Request.Form("HeaderFont"), "")
      miHeaderSize = u.OverrideBlank(Request.Form("HeaderSize"), 0, "")
      miHeaderBold = u.OverrideBlank(Request.Form("HeaderBold"), 0, "")
      miHeaderItalic = u.OverrideBlank(Request.Form("HeaderItalic"), 0, "")

      msFooterFont = u.OverrideBlank(Request.Form("FooterFont"), "")
      miFooterSize = u.OverrideBlank(Request.Form("FooterSize"), 0, "")
      miFooterBold = u.OverrideBlank(Request.Form("FooterBold"), 0, "")
      miFooterItalic = u.OverrideBlank(Request.Form("FooterItalic"), 0, "")

      miAddPhoneFaxToAddress = u.OverrideBlank(Request.Form("AddPhoneFaxToAddress"), 0, "")

		End Sub

		''' <summary>
		''' Does no checks of its own. It fails as soon as u.ErrorCount is above zero, for example
		''' after a position field earlier in the request did not parse.
		''' </summary>
		Private Function ValidateForm() As Boolean


			If u.ErrorCount > 0 Then
				Return False
			End If

			Return True

		End Function

		Private Sub Cancel()

			' Response.Redirect with no second argument ends the response, so the crumb and button
			' setup later in Page_Load does not run after a cancel.
			Response.Redirect(msListingPage)

		End Sub

		''' <summary>
		''' Loads every layout field from the template row for mlEstimateTemplateKey. It runs on
		''' first load and again after a successful Update, so the form shows the stored values
		''' rather than the posted ones.
		''' </summary>
		Private Sub GetData()
			d.RemoveParameters(False)
			d.AddParameter("@EstimateTemplateKey", mlEstimateTemplateKey, 0, 0)

			' The row field is shared with GetTemplateName, which overwrites it with the same
			' procedure's result.
			row = d.ExecuteDataRow("sptEstimateTemplateGet")
			If d.Populated Then
				mdLogoTop = u.OverrideNull(row("LogoTop"), 0, 2)
				mdLogoLeft = u.OverrideNull(row("LogoLeft"), 0, 2)
        mdLogoHeight = u.OverrideNull(row("LogoHeight"), 0, 2)
        mdLogoWidth = u.OverrideNull(row("LogoWidth"), 0, 2)
        mdCompanyAddressTop = u.OverrideNull(row("CompanyAddressTop"), 0, 2)
        mdCompanyAddressLeft = u.OverrideNull(row("CompanyAddressLeft"), 0, 2)
        mdCompanyAddressWidth = u.OverrideNull(row("CompanyAddressWidth"), 0, 2)
        mdClientAddressTop = u.OverrideNull(row("ClientAddressTop"), 0, 2)
        mdClientAddressLeft = u.OverrideNull(row("ClientAddressLeft"), 0, 2)
        mdClientAddressWidth = u.OverrideNull(row("ClientAddressWidth"), 0, 2)
        mlAddressKey = u.OverrideNull(row("AddressKey"), 0)
        ' Address key and custom logo flag are read without the argument 2 that the position
        ' fields use.
        miCustomLogo = u.OverrideNull(row("CustomLogo"), 0)

				mdLabelTop = u.OverrideNull(row("LabelTop"), 0, 2)
				mdLabelLeft = u.OverrideNull(row("LabelLeft"), 0, 2)
				mdLabelWidth = u.OverrideNull(row("LabelWidth"), 0, 2)
				mlLabelSize = u.OverrideNull(row("LabelSize"), 0)
				msLabelFontName = u.OverrideNull(row("LabelFontName"), "")
				msLabelText = u.OverrideNull(row("LabelText"), "")

				msSSubjectFont = u.OverrideNull(row("SSubjectFont"), "")
				miSSubjectSize = u.OverrideNull(row("SSubjectSize"), 0)
				miSSubjectBold = u.OverrideNull(row("SSubjectBold"), 0)
				miSSubjectItalic = u.OverrideNull(row("SSubjectItalic"), 0)
				msSDescFont = u.OverrideNull(row("SDescFont"), "")
				miSDescSize = u.OverrideNull(row("SDescSize"), 0)
				miSDescBold = u.OverrideNull(row("SDescBold"), 0)
				miSDescItalic = u.OverrideNull(row("SDescItalic"), 0)

				msTSubjectFont = u.OverrideNull(row("TSubjectFont"), "")
				miTSubjectSize = u.OverrideNull(row("TSubjectSize"), 0)
				miTSubjectBold = u.OverrideNull(row("TSubjectBold"), 0)
				miTSubjectItalic = u.OverrideNull(row("TSubjectItalic"), 0)
				msTDescFont = u.OverrideNull(row("TDescFont"), "")
				miTDescSize = u.OverrideNull(row("TDescSize"), 0)
				miTDescBold = u.OverrideNull(row("TDescBold"), 0)
				miTDescItalic = u.OverrideNull(row("TDescItalic"), 0)

        msDHeaderFont = u.OverrideNull(row("DHeaderFont"), "")
        miDHeaderSize = u.OverrideNull(row("DHeaderSize"), 0)
        miDHeaderBold = u.OverrideNull(row("DHeaderBold"), 0)
        miDHeaderItalic = u.OverrideNull(row("DHeaderItalic"), 0)
        miDHeaderBorderStyle = u.OverrideNull(row("DHeaderBorderStyle"), 0)
        msDDetailFont = u.OverrideNull(row("DDetailFont"), "")
        miDDetailSize = u.OverrideNull(row("DDetailSize"), 0)
        miDDetailBold = u.OverrideNull(row("DDetailBold"), 0)
        miDDetailItalic = u.OverrideNull(row("DDetailItalic"), 0)

        msAddressFont = u.OverrideNull(row("AddressFont"), "")
        miAddressSize = u.OverrideNull(row("AddressSize"), 0)
        miAddressBold = u.OverrideNull(row("AddressBold"), 0)
        miAddressItalic = u.OverrideNull(row("AddressItalic"), 0)

        msHeaderFont = u.OverrideNull(row("HeaderFont"), "")
        miHeaderSize = u.OverrideNull(row("HeaderSize"), 0)
        miHeaderBold = u.OverrideNull(row("HeaderBold"), 0)
        miHeaderItalic = u.OverrideNull(row("HeaderItalic"), 0)

        msFooterFont = u.OverrideNull(row("FooterFont"), "")
        miFooterSize = u.OverrideNull(row("FooterSize"), 0)
        miFooterBold = u.OverrideNull(row("FooterBold"), 0)
        miFooterItalic = u.OverrideNull(row("FooterItalic"), 0)

        miAddPhoneFaxToAddress = u.OverrideNull(row("AddPhoneFaxToAddress"), 0)

			Else
				' With no row, every field keeps the value it already had: zero defaults on a
				' first load, or the posted values after an update.
				msErrors = d.ErrorsHTML()
			End If

		End Sub

		''' <summary>
		''' Saves only when ValidateForm passes. The procedure's return value then decides the
		''' outcome: -1 adds an error, other negative values change nothing visible, and zero or
		''' more marks the page updated and reloads from the database.
		''' </summary>
		Private Sub Update()

			If ValidateForm() Then
				d.RemoveParameters(False)

				' The Int64 key is sent as an Int parameter.
				d.AddParameter("@EstimateTemplateKey", SqlDbType.Int, 16, u.DBValue(mlEstimateTemplateKey), 0, 0)

				d.AddParameter("@LogoTop", SqlDbType.Decimal, 16, u.DBValue(mdLogoTop), 0, 0)
        d.AddParameter("@LogoLeft", SqlDbType.Decimal, 16, u.DBValue(mdLogoLeft), 0, 0)
        d.AddParameter("@LogoHeight", SqlDbType.Decimal, 16, u.DBValue(mdLogoHeight), 0, 0)
        d.AddParameter("@LogoWidth", SqlDbType.Decimal, 16, u.DBValue(mdLogoWidth), 0, 0)
        d.AddParameter("@CompanyAddressTop", SqlDbType.Decimal, 16, u.DBValue(mdCompanyAddressTop), 0, 0)
        d.AddParameter("@CompanyAddressLeft", SqlDbType.Decimal, 16, u.DBValue(mdCompanyAddressLeft), 0, 0)
        d.AddParameter("@CompanyAddressWidth", SqlDbType.Decimal, 16, u.DBValue(mdCompanyAddressWidth), 0, 0)
        d.AddParameter("@ClientAddressTop", SqlDbType.Decimal, 16, u.DBValue(mdClientAddressTop), 0, 0)
        d.AddParameter("@ClientAddressLeft", SqlDbType.Decimal, 16, u.DBValue(mdClientAddressLeft), 0, 0)
        d.AddParameter("@ClientAddressWidth", SqlDbType.Decimal, 16, u.DBValue(mdClientAddressWidth), 0, 0)
        d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(mlAddressKey, 0), 0, 0)

        d.AddParameter("@LabelTop", SqlDbType.Decimal, 16, u.DBValue(mdLabelTop), 0, 0)
				d.AddParameter("@LabelLeft", SqlDbType.Decimal, 16, u.DBValue(mdLabelLeft), 0, 0)
				d.AddParameter("@LabelWidth", SqlDbType.Decimal, 16, u.DBValue(mdLabelWidth), 0, 0)
				d.AddParameter("@LabelSize", SqlDbType.Int, 16, u.DBValue(mlLabelSize), 0, 0)
				d.AddParameter("@LabelFontName", SqlDbType.VarChar, 50, u.DBValue(msLabelFontName), 0, 0)
				d.AddParameter("@LabelText", SqlDbType.VarChar, 50, u.DBValue(msLabelText), 0, 0)

				d.AddParameter("@SSubjectFont", SqlDbType.VarChar, 50, u.DBValue(msSSubjectFont), 0, 0)
				' Sizes are sent as SmallInt and bold or italic flags as TinyInt, so posted values
				' must fit those ranges; 0 and 1 are the flag values a checkbox round trip
				' produces.
				d.AddParameter("@SSubjectSize", SqlDbType.SmallInt, 16, u.DBValue(miSSubjectSize), 0, 0)
				d.AddParameter("@SSubjectBold", SqlDbType.TinyInt, 16, u.DBValue(miSSubjectBold), 0, 0)
				d.AddParameter("@SSubjectItalic", SqlDbType.TinyInt, 16, u.DBValue(miSSubjectItalic), 0, 0)
				d.AddParameter("@SDescFont", SqlDbType.VarChar, 50, u.DBValue(msSDescFont), 0, 0)
				d.AddParameter("@SDescSize", SqlDbType.SmallInt, 16, u.DBValue(miSDescSize), 0, 0)
				d.AddParameter("@SDescBold", SqlDbType.TinyInt, 16, u.DBValue(miSDescBold), 0, 0)
				d.AddParameter("@SDescItalic", SqlDbType.TinyInt, 16, u.DBValue(miSDescItalic), 0, 0)

				d.AddParameter("@TSubjectFont", SqlDbType.VarChar, 50, u.DBValue(msTSubjectFont), 0, 0)
				d.AddParameter("@TSubjectSize", SqlDbType.SmallInt, 16, u.DBValue(miTSubjectSize), 0, 0)
				d.AddParameter("@TSubjectBold", SqlDbType.TinyInt, 16, u.DBValue(miTSubjectBold), 0, 0)
				d.AddParameter("@TSubjectItalic", SqlDbType.TinyInt, 16, u.DBValue(miTSubjectItalic), 0, 0)
				d.AddParameter("@TDescFont", SqlDbType.VarChar, 50, u.DBValue(msTDescFont), 0, 0)
				d.AddParameter("@TDescSize", SqlDbType.SmallInt, 16, u.DBValue(miTDescSize), 0, 0)
				d.AddParameter("@TDescBold", SqlDbType.TinyInt, 16, u.DBValue(miTDescBold), 0, 0)
				d.AddParameter("@TDescItalic", SqlDbType.TinyInt, 16, u.DBValue(miTDescItalic), 0, 0)

				d.AddParameter("@DHeaderFont", SqlDbType.VarChar, 50, u.DBValue(msDHeaderFont), 0, 0)
        d.AddParameter("@DHeaderSize", SqlDbType.SmallInt, 16, u.DBValue(miDHeaderSize), 0, 0)
        d.AddParameter("@DHeaderBold", SqlDbType.TinyInt, 16, u.DBValue(miDHeaderBold), 0, 0)
        d.AddParameter("@DHeaderItalic", SqlDbType.TinyInt, 16, u.DBValue(miDHeaderItalic), 0, 0)
        d.AddParameter("@DHeaderBorderStyle", SqlDbType.SmallInt, 16, u.DBValue(miDHeaderBorderStyle), 0, 0)

				d.AddParameter("@DDetailFont", SqlDbType.VarChar, 50, u.DBValue(msDDetailFont), 0, 0)
        d.AddParameter("@DDetailSize", SqlDbType.SmallInt, 16, u.DBValue(miDDetailSize), 0, 0)
				d.AddParameter("@DDetailBold", SqlDbType.TinyInt, 16, u.DBValue(miDDetailBold), 0, 0)
				d.AddParameter("@DDetailItalic", SqlDbType.TinyInt, 16, u.DBValue(miDDetailItalic), 0, 0)

        d.AddParameter("@AddressFont", SqlDbType.VarChar, 50, u.DBValue(msAddressFont), 0, 0)
        d.AddParameter("@AddressSize", SqlDbType.SmallInt, 16, u.DBValue(miAddressSize), 0, 0)
        d.AddParameter("@AddressBold", SqlDbType.TinyInt, 16, u.DBValue(miAddressBold), 0, 0)
        d.AddParameter("@AddressItalic", SqlDbType.TinyInt, 16, u.DBValue(miAddressItalic), 0, 0)

        d.AddParameter("@HeaderFont", SqlDbType.VarChar, 50, u.DBValue(msHeaderFont), 0, 0)
        d.AddParameter("@HeaderSize", SqlDbType.SmallInt, 16, u.DBValue(miHeaderSize), 0, 0)
        d.AddParameter("@HeaderBold", SqlDbType.TinyInt, 16, u.DBValue(miHeaderBold), 0, 0)
        d.AddParameter("@HeaderItalic", SqlDbType.TinyInt, 16, u.DBValue(miHeaderItalic), 0, 0)

        d.AddParameter("@FooterFont", SqlDbType.VarChar, 50, u.DBValue(msFooterFont), 0, 0)
        d.AddParameter("@FooterSize", SqlDbType.SmallInt, 16, u.DBValue(miFooterSize), 0, 0)
        d.AddParameter("@FooterBold", SqlDbType.TinyInt, 16, u.DBValue(miFooterBold), 0, 0)
        d.AddParameter("@FooterItalic", SqlDbType.TinyInt, 16, u.DBValue(miFooterItalic), 0, 0)

        ' Sent raw rather than through u.DBValue, so a 0 goes to the procedure as 0.
        d.AddParameter("@AddPhoneFaxToAddress", SqlDbType.SmallInt, 16, miAddPhoneFaxToAddress, 0, 0)

        d.ExecNonQuery("sptEstimateTemplateUpdateLayout")
        ' Only -1 produces a message. Any other negative result leaves the page without error text
        ' and without the "(Updated)" status.
        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then
            AppendError("This value can not be updated")
          End If
        Else
          mbAddMode = False
          msStatus = "(Updated)"
          ' Reloading here replaces the posted values in the fields with what the database now
          ' holds.
          GetData()
        End If
			End If
		End Sub

		''' <summary>
		''' Builds the address options. A fixed "No Address" option with value 0 comes first,
		''' followed by the addresses f.GetAddressDD returns for the current company, and the option
		''' matching mlAddressKey is marked selected.
		''' </summary>
		Protected Function AddressDD() As String


			Return u.DDSetSelected( _
			"<option value='0'>No Address</option>" & _
			f.GetAddressDD(0, s.CompanyKey, "", "", 0, False), mlAddressKey)

		End Function

		''' <summary>
		''' Three fixed choices, 1 = No Border, 2 = Underline and 3 = Box. A stored 0 leaves none
		''' selected.
		''' </summary>
		Protected Function BorderStyleDD() As String
      Dim sRet As String
			sRet = "<option value='1'>No Border</option>" & _
       "<option value='2'>Underline</option>" & _
       "<option value='3'>Box</option>"

			Return u.DDSetSelected(sRet, miDHeaderBorderStyle)
		End Function

		''' <summary>
		''' Lists every font family installed on the web server, using the family name from
		''' GetName(0) as both value and label, and selects the one equal to SetValue. The fonts are
		''' enumerated again on each call, so every font dropdown repeats the scan.
		''' </summary>
		Protected Function FontsDD(ByVal SetValue As String) As String
			Dim sRet As String
			Dim fnt As System.Drawing.FontFamily

			Dim installedFonts As New System.Drawing.Text.InstalledFontCollection
			' sRet starts as Nothing; VB string concatenation treats that as empty, so the first
			' option appends cleanly.
			For Each fnt In installedFonts.Families()
				sRet &= "<option value='" & fnt.GetName(0) & "'>" & fnt.GetName(0) & "</option>"
			Next
			' Releases the font collection's resources once the names have been copied into the
			' string.
			installedFonts.Dispose()
			Return u.DDSetSelected(sRet, SetValue)
		End Function


    ''' <summary>
    ''' Looks up only the template name for the breadcrumb. It runs on every request, including
    ''' postbacks where GetData was not called.
    ''' </summary>
    Private Sub GetTemplateName()
      d.RemoveParameters(False)
      d.AddParameter("@EstimateTemplateKey", mlEstimateTemplateKey, 0, 0)

      row = d.ExecuteDataRow("sptEstimateTemplateGet")
      If d.Populated Then
        msTemplateName = u.OverrideNull(row("TemplateName"), "")
      End If
    End Sub
  End Class
End Namespace
