' Admin page for creating, editing and deleting one invoice layout, which is a name plus display
' flags, small option codes, ten user-defined labels and a footer message, all held in page
' fields. On a first request it loads the record named by the InvoiceTemplateKey query string
' through GetData, or fills defaults through ClearForm when the key is 0. Each postback rebuilds
' the fields from the posted form in ReadForm and then hands the pressed command to Insert,
' Update, Delete or Cancel, each of which calls a stored procedure through d. The key and the
' add-mode flag reach the next request only as hidden fields written at the end of Page_Load. The
' tabs, buttons and dropdown helpers render from whatever the fields hold after the command has
' run.
Imports GALTEVIO.Framework.Controls
Imports System.Web.UI


Namespace Admin
''' <summary>
''' Every setting lives in its own protected field so the markup can render it. A new setting has to
''' be added by hand to the field list, ClearForm, ReadForm, GetData, Update and Insert, because
''' each of them names the columns itself.
''' </summary>
Public Class invoicetemplate_detail
	Inherits GALTEVIO.Framework.Page

	''' <summary>
	''' Key of the template being edited, where 0 means no stored record yet. It comes from the
	''' query string on first load, from the hidden field on postback, and from the identity output
	''' after a successful insert.
	''' </summary>
	Protected mlInvoiceTemplateKey As Long

	''' <summary>
	''' These fields mirror the columns returned by sptInvoiceTemplateGet. Most hold 0 or 1, but
	''' ShowDetailLines, GroupLaborDetailBy and SortExpBy hold codes listed by the dropdown helpers
	''' at the end of the class.
	''' </summary>
	Protected msTemplateName As String
	Protected miShowTime As Int32
	Protected miTimeSummaryLevel As Int32
	Protected miShowComments As Int32
	Protected miShowExpenses As Int32
	Protected miShowProjectCustFields As Int32
	Protected miShowProjectNumber As Int32
	Protected miShowClientProjectNumber As Int32
	Protected msClientProjectNumberLabel As String
	Protected msLabelUserDefined1 As String
	Protected msLabelUserDefined2 As String
	Protected msLabelUserDefined3 As String
	Protected msLabelUserDefined4 As String
	Protected msLabelUserDefined5 As String
	Protected msLabelUserDefined6 As String
	Protected msLabelUserDefined7 As String
	Protected msLabelUserDefined8 As String
	Protected msLabelUserDefined9 As String
	Protected msLabelUserDefined10 As String
	Protected msFooterMessage As String
	Protected miShowAmountsAtSummary As Int32
	''' <summary>
	''' A three-way code rather than a flag: 0 means top level lines, 1 all summary lines and 2 all
	''' lines, matching the options built in LineLevelDD.
	''' </summary>
	Protected miShowDetailLines As Int32
	Protected miQtyDescription As Int32
	''' <summary>
	''' The Int16 fields are filled with CShort in ReadForm and GetData, so a value outside -32768
	''' to 32767 raises an OverflowException instead of being cut down.
	''' </summary>
	Protected miRepeatHeader As Int16
	Protected miShowAE As Int16

	Protected miShowCampaign As Int16
	Protected miShowClientUserDefined As Int16
	Protected miShowProjectDescription As Int32
	Protected miHidePageNumbers As Int32
	Protected miHideZeroReceipts As Int32
	Protected miShowLaborHrs As Int32
	Protected miShowLaborRate As Int32
	Protected miShowTitle As Int32
	''' <summary>
	''' 0 means no grouping, 1 by person and 2 by service, as offered in GroupLaborDetailByDD; it is
	''' sent to the database as SmallInt.
	''' </summary>
	Protected miGroupLaborDetailBy As Int32
	Protected miShowExpDate As Int32
	Protected miShowExpDescription As Int32
	Protected miShowExpComments As Int32
	Protected miShowExpItemDesc As Int32
	Protected miShowExpQty As Int32
	Protected miShowExpRate As Int32
	Protected miShowExpNet As Int32
	Protected miShowExpMarkup As Int32
	Protected miShowExpGross As Int32
	''' <summary>
	''' 0 means expense description, 1 item description and 2 date, matching SortExpByDD; it is sent
	''' as SmallInt.
	''' </summary>
	Protected miSortExpBy As Int32
	Protected miGroupExpByItem As Int32
	Protected miShowZeroTaxes As Int32
	Protected miHideCompanyName As Int16
	Protected miHideClientName As Int16
	Protected miShowProduct As Int16
	Protected miShowDivision As Int16
	Protected miShowBillingSummary As Int32
	Protected miActive As Int16
	''' <summary>
	''' When this is 1, ReadForm forces ShowTime and ShowExpenses to 0 before anything is saved.
	''' </summary>
	Protected miShowLineQuantityRate As Int32

	#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'The following placeholder declaration is required by the Web Form Designer.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	#End Region

	''' <summary>
	''' The order of steps matters. The listing page is set before the command runs because Cancel
	''' and Delete redirect to it. ReadForm runs before any command because Insert and Update send
	''' the fields it fills. The tabs, buttons and hidden fields are built last so they reflect the
	''' mode and key that the command left behind.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
	InitPage("adminsetup_billing", "")
    SetFocus("TemplateName")
    
    ' Set Defaults
	msListingPage = "invoicetemplate.aspx"

	If Not IsPostBack Then
		' Get current record or set default values
        mlInvoiceTemplateKey = u.OverrideBlank(QS("InvoiceTemplateKey", False), 0L, "")
		If mlInvoiceTemplateKey = 0 Then
			ClearForm()
			mbAddMode = True
		Else
			GetData()
			mbAddMode = False
		End If
	Else
		' Postbacks do not reread the database first; every field comes from the posted form and
		' the hidden fields.
		ReadForm()
		Select Case msCommandButton
			Case "Save"
				' Add mode comes from the AddMode hidden field, so the same Save button inserts on
				' the first save and updates once the page has been rendered again with the new
				' key.
				If mbAddMode Then Insert() Else Update()
			Case "New"
				ClearForm()
				mbAddMode = True
			Case "Cancel"
				Cancel()
			Case "Delete"
				Delete()
			' Command "1" is matched only so that it does nothing and stays out of Case Else.
			Case "1"
			Case Else
				' Any command not named above saves the form as an update using the posted key.
				Update()
		End Select
	End If

	With ctlFormTabs
		.Theme = mlTheme
		.CCSection = CCSection.Admin
		.AddCrumb("Invoice Layouts", "invoicetemplate.aspx")
		.AddCrumb("Edit Invoice Layout", "")
        .AddSelectedTab("Options", 80)
        ' The other tabs link to pages keyed by InvoiceTemplateKey, so they appear only once a
        ' record exists. After a successful Insert in this same request, mbAddMode is already
        ' False and the links carry the new key.
        If Not mbAddMode Then 
            .AddTab("Layout", u.BuildLink("invoicetemplate_layout.aspx","InvoiceTemplateKey=" &  mlInvoiceTemplateKey, False), 80, False)
            .AddTab("Broadcast Orders", u.BuildLink("invoicetemplate_BC_layout.aspx","InvoiceTemplateKey=" &  mlInvoiceTemplateKey, False), 80, False)
            .AddTab("Insertion Orders", u.BuildLink("invoicetemplate_IO_layout.aspx","InvoiceTemplateKey=" &  mlInvoiceTemplateKey, False), 80, False)
            .AddTab("Logo", u.BuildLink("invoicetemplate_logo.aspx","InvoiceTemplateKey=" &  mlInvoiceTemplateKey, False), 80, False)
        End If
  End With

	With ctlFormButtons
		' The button set depends on the mode, and msStatus carries "(Updated)" or "(Added)" as set
		' by the command that just ran.
		.AddStandardButtons(mbAddMode, False)
		.StatusMsg = msStatus
	End With

	AddSecondButton()

	' These two hidden fields are the only state carried to the next postback, where ReadForm
	' reads them back. Without either one, the next save could not choose between Insert and
	' Update, or would not know which record to act on.
	RegisterHiddenField("AddMode", mbAddMode)
	RegisterHiddenField("InvoiceTemplateKey", mlInvoiceTemplateKey)

	End Sub

	''' <summary>
	''' Sets the defaults for a new template: flags off, ShowDetailLines 1 (all summary lines),
	''' TimeSummaryLevel 1, Active 1 and a preset client project number label. It also resets the
	''' key to 0, so any caller turns the page into a fresh record, including GetData when no row
	''' comes back.
	''' </summary>
	Private Sub ClearForm()
		mlInvoiceTemplateKey = 0
		msTemplateName = vbNullString
		miShowTime = 0
		miTimeSummaryLevel = 1
		miShowComments = 0
		miShowExpenses = 0
		miShowProjectCustFields = 0
		miShowProjectNumber = 0
		miShowClientProjectNumber = 0
		msClientProjectNumberLabel = "PO Number"
		msLabelUserDefined1 = vbNullString
		msLabelUserDefined2 = vbNullString
		msLabelUserDefined3 = vbNullString
		msLabelUserDefined4 = vbNullString
		msLabelUserDefined5 = vbNullString
		msLabelUserDefined6 = vbNullString
		msLabelUserDefined7 = vbNullString
		msLabelUserDefined8 = vbNullString
		msLabelUserDefined9 = vbNullString
		msLabelUserDefined10 = vbNullString
		msFooterMessage = vbNullString
		miShowAmountsAtSummary = 0
		miShowDetailLines = 1
		miQtyDescription = 0
        miShowAE = 0
		miShowCampaign = 0
		miShowClientUserDefined = 0

		miRepeatHeader = 0

		miShowProjectDescription = 0
		miHidePageNumbers = 0
		miHideZeroReceipts = 0
		miShowLaborHrs = 0
		miShowLaborRate = 0
		miShowTitle = 0
		miGroupLaborDetailBy = 0
		miShowExpDate = 0
		miShowExpDescription = 0
		miShowExpComments = 0
		miShowExpItemDesc = 0
		miShowExpQty = 0
		miShowExpRate = 0
		miShowExpNet = 0
		miShowExpMarkup = 0
		miShowExpGross = 0
		miSortExpBy = 0
		miGroupExpByItem = 0
		miShowZeroTaxes = 0
		miHideCompanyName = 0
		miHideClientName = 0
		miShowLineQuantityRate = 0
		miShowProduct = 0
		miShowDivision = 0
		miShowBillingSummary = 0
		miActive = 1

	End Sub

	''' <summary>
	''' Rebuilds all state from Request.Form, because page fields do not survive between requests.
	''' Numeric values pass through u.OverrideBlank and then CInt or CShort. TimeSummaryLevel passes
	''' 1L where the other numbers pass 0L, in line with its ClearForm default.
	''' </summary>
	Private Sub ReadForm()

		GetButton("Save", "CommandButton")
        
		mlInvoiceTemplateKey = u.OverrideBlank(Request.Form("InvoiceTemplateKey"), 0L, "")
		' Reads back the AddMode hidden field that RegisterHiddenField wrote at the end of the
		' previous request.
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
		msTemplateName = u.OverrideBlank(Request.Form("TemplateName"), "")
		miShowTime = CInt(u.OverrideBlank(Request.Form("ShowTime"), 0L, ""))
		miTimeSummaryLevel = CInt(u.OverrideBlank(Request.Form("TimeSummaryLevel"), 1L, ""))
		miShowComments = CInt(u.OverrideBlank(Request.Form("ShowComments"), 0L, ""))
		miShowExpenses = CInt(u.OverrideBlank(Request.Form("ShowExpenses"), 0L, ""))
		miShowProjectCustFields = CInt(u.OverrideBlank(Request.Form("ShowProjectCustFields"), 0L, ""))
		miShowProjectNumber = CInt(u.OverrideBlank(Request.Form("ShowProjectNumber"), 0L, ""))
		miShowClientProjectNumber = CInt(u.OverrideBlank(Request.Form("ShowClientProjectNumber"), 0L, ""))
		miQtyDescription = CInt(u.OverrideBlank(Request.Form("QtyDescription"), 0L, ""))
		msClientProjectNumberLabel = u.OverrideBlank(Request.Form("ClientProjectNumberLabel"), "")
		msLabelUserDefined1 = u.OverrideBlank(Request.Form("LabelUserDefined1"), "")
		msLabelUserDefined2 = u.OverrideBlank(Request.Form("LabelUserDefined2"), "")
		msLabelUserDefined3 = u.OverrideBlank(Request.Form("LabelUserDefined3"), "")
		msLabelUserDefined4 = u.OverrideBlank(Request.Form("LabelUserDefined4"), "")
		msLabelUserDefined5 = u.OverrideBlank(Request.Form("LabelUserDefined5"), "")
		msLabelUserDefined6 = u.OverrideBlank(Request.Form("LabelUserDefined6"), "")
		msLabelUserDefined7 = u.OverrideBlank(Request.Form("LabelUserDefined7"), "")
		msLabelUserDefined8 = u.OverrideBlank(Request.Form("LabelUserDefined8"), "")
		msLabelUserDefined9 = u.OverrideBlank(Request.Form("LabelUserDefined9"), "")
		msLabelUserDefined10 = u.OverrideBlank(Request.Form("LabelUserDefined10"), "")
		msFooterMessage = u.OverrideBlank(Request.Form("FooterMessage"), "")
		miShowAmountsAtSummary = CInt(u.OverrideBlank(Request.Form("ShowAmountsAtSummary"), 0L, ""))
		miShowDetailLines = CInt(u.OverrideBlank(Request.Form("ShowDetailLines"), 0L, ""))
        miRepeatHeader = CShort(u.OverrideBlank(Request.Form("RepeatHeader"), 0L, ""))

		miShowAE = CShort(u.OverrideBlank(Request.Form("ShowAE"), 0L, ""))
		miShowCampaign = CShort(u.OverrideBlank(Request.Form("ShowCampaign"), 0L, ""))
		miShowClientUserDefined = CShort(u.OverrideBlank(Request.Form("ShowClientUserDefined"), 0L, ""))
		miShowProjectDescription = CInt(u.OverrideBlank(Request.Form("ShowProjectDescription"), 0L, ""))
		miHidePageNumbers = CInt(u.OverrideBlank(Request.Form("HidePageNumbers"), 0L, ""))
		miHideZeroReceipts = CInt(u.OverrideBlank(Request.Form("HideZeroReceipts"), 0L, ""))
		miShowLaborHrs = CInt(u.OverrideBlank(Request.Form("ShowLaborHrs"), 0L, ""))
		miShowLaborRate = CInt(u.OverrideBlank(Request.Form("ShowLaborRate"), 0L, ""))
		miShowTitle = CInt(u.OverrideBlank(Request.Form("ShowTitle"), 0L, ""))
		miGroupLaborDetailBy = CInt(u.OverrideBlank(Request.Form("GroupLaborDetailBy"), 0L, ""))
		miShowExpDate = CInt(u.OverrideBlank(Request.Form("ShowExpDate"), 0L, ""))
		miShowExpDescription = CInt(u.OverrideBlank(Request.Form("ShowExpDescription"), 0L, ""))
		miShowExpComments = CInt(u.OverrideBlank(Request.Form("ShowExpComments"), 0L, ""))
		miShowExpItemDesc = CInt(u.OverrideBlank(Request.Form("ShowExpItemDesc"), 0L, ""))
		miShowExpQty = CInt(u.OverrideBlank(Request.Form("ShowExpQty"), 0L, ""))
		miShowExpRate = CInt(u.OverrideBlank(Request.Form("ShowExpRate"), 0L, ""))
		miShowExpNet = CInt(u.OverrideBlank(Request.Form("ShowExpNet"), 0L, ""))
		miShowExpMarkup = CInt(u.OverrideBlank(Request.Form("ShowExpMarkup"), 0L, ""))
		miShowExpGross = CInt(u.OverrideBlank(Request.Form("ShowExpGross"), 0L, ""))
		miSortExpBy = CInt(u.OverrideBlank(Request.Form("SortExpBy"), 0L, ""))
		miGroupExpByItem = CInt(u.OverrideBlank(Request.Form("GroupExpByItem"), 0L, ""))
		miShowZeroTaxes = CInt(u.OverrideBlank(Request.Form("ShowZeroTaxes"), 0L, ""))
		miHideCompanyName = CShort(u.OverrideBlank(Request.Form("HideCompanyName"), 0L, ""))
		miHideClientName = CShort(u.OverrideBlank(Request.Form("HideClientName"), 0L, ""))
		miShowLineQuantityRate = CInt(u.OverrideBlank(Request.Form("ShowLineQuantityRate"), 0L, ""))
        miShowProduct = CShort(u.OverrideBlank(Request.Form("ShowProduct"), 0L, ""))
		miShowDivision = CShort(u.OverrideBlank(Request.Form("ShowDivision"), 0L, ""))
		miActive = CShort(u.OverrideBlank(Request.Form("Active"), 0L, ""))
		
		' Line quantity/rate mode overrides the separate time and expense sections. For example, a
		' post with ShowLineQuantityRate=1, ShowTime=1 and ShowExpenses=1 is saved with ShowTime
		' and ShowExpenses both at 0. This check runs after those two fields are read; placed
		' earlier, the posted values would win.
		If miShowLineQuantityRate = 1 Then
			miShowTime = 0
			miShowExpenses = 0
		End If

		' Read after the override above; this field is not affected by ShowLineQuantityRate.
		miShowBillingSummary = CInt(u.OverrideBlank(Request.Form("ShowBillingSummary"), 0L, ""))

	End Sub

	''' <summary>
	''' Only the name is checked. The result comes from whatever u.ErrorCount holds, so any error
	''' already counted on u during this request also makes validation fail.
	''' </summary>
	Private Function ValidateForm() As Boolean

		u.Required(msTemplateName, "A Name is required")

		If u.ErrorCount > 0 Then Return False Else Return True

	End Function

	Private Sub Cancel()
		' Response.Redirect with only a URL ends the current response, so nothing after the
		' command step in Page_Load runs.
		Response.Redirect(msListingPage)
	End Sub

	''' <summary>
	''' Loads one template by key through sptInvoiceTemplateGet and copies each column into its
	''' field, passing database nulls through u.OverrideNull. It runs on first load and again after
	''' a successful Insert or Update, so the form then shows what the procedure stored.
	''' </summary>
	Private Sub GetData()

		' Clears parameters left from any earlier call, since Update, Insert and Delete use the
		' same d.
		d.RemoveParameters(False)
		d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0, 0)
		row = d.ExecuteDataRow("sptInvoiceTemplateGet")

		If d.Populated Then
			msTemplateName = u.OverrideNull(row("TemplateName"), "")
			miShowTime = CInt(u.OverrideNull(row("ShowTime"), 0L))
			' A null TimeSummaryLevel becomes 0 here, although a new form starts it at 1.
			miTimeSummaryLevel = CInt(u.OverrideNull(row("TimeSummaryLevel"), 0L))
			miShowComments = CInt(u.OverrideNull(row("ShowComments"), 0L))
			miShowExpenses = CInt(u.OverrideNull(row("ShowExpenses"), 0L))
			miShowProjectCustFields = CInt(u.OverrideNull(row("ShowProjectCustFields"), 0L))
			miShowProjectNumber = CInt(u.OverrideNull(row("ShowProjectNumber"), 0L))
			miShowClientProjectNumber = CInt(u.OverrideNull(row("ShowClientProjectNumber"), 0L))
			miShowProjectDescription = CInt(u.OverrideNull(row("ShowProjectDescription"), 0L))
			miQtyDescription = CInt(u.OverrideNull(row("QtyDescription"), 0L))
			msClientProjectNumberLabel = u.OverrideNull(row("ClientProjectNumberLabel"), "")
			msLabelUserDefined1 = u.OverrideNull(row("LabelUserDefined1"), "")
			msLabelUserDefined2 = u.OverrideNull(row("LabelUserDefined2"), "")
			msLabelUserDefined3 = u.OverrideNull(row("LabelUserDefined3"), "")
			msLabelUserDefined4 = u.OverrideNull(row("LabelUserDefined4"), "")
			msLabelUserDefined5 = u.OverrideNull(row("LabelUserDefined5"), "")
			msLabelUserDefined6 = u.OverrideNull(row("LabelUserDefined6"), "")
			msLabelUserDefined7 = u.OverrideNull(row("LabelUserDefined7"), "")
			msLabelUserDefined8 = u.OverrideNull(row("LabelUserDefined8"), "")
			msLabelUserDefined9 = u.OverrideNull(row("LabelUserDefined9"), "")
			msLabelUserDefined10 = u.OverrideNull(row("LabelUserDefined10"), "")
			msFooterMessage = u.OverrideNull(row("FooterMessage"), "")
			miShowAmountsAtSummary = CInt(u.OverrideNull(row("ShowAmountsAtSummary"), 0L))
			miShowDetailLines = CInt(u.OverrideNull(row("ShowDetailLines"), 0L))
			miShowAE = CShort(u.OverrideNull(row("ShowAE"), 0L))
			miShowCampaign = CShort(u.OverrideNull(row("ShowCampaign"), 0L))
			miShowClientUserDefined = CShort(u.OverrideNull(row("ShowClientUserDefined"), 0L))
			miRepeatHeader = CShort(u.OverrideNull(row("RepeatHeader"), 0L))
			miHidePageNumbers = CInt(u.OverrideNull(row("HidePageNumbers"), 0L))
			miHideZeroReceipts = CInt(u.OverrideNull(row("HideZeroReceipts"), 0L))
			miShowLaborHrs = CInt(u.OverrideNull(row("ShowLaborHrs"), 0L))
			miShowLaborRate = CInt(u.OverrideNull(row("ShowLaborRate"), 0L))
			miShowTitle = CInt(u.OverrideNull(row("ShowTitle"), 0L))
			miGroupLaborDetailBy = CInt(u.OverrideNull(row("GroupLaborDetailBy"), 0L))
			miShowExpDate = CInt(u.OverrideNull(row("ShowExpDate"), 0L))
			miShowExpDescription = CInt(u.OverrideNull(row("ShowExpDescription"), 0L))
			miShowExpComments = CInt(u.OverrideNull(row("ShowExpComments"), 0L))
			miShowExpItemDesc = CInt(u.OverrideNull(row("ShowExpItemDesc"), 0L))
			miShowExpQty = CInt(u.OverrideNull(row("ShowExpQty"), 0L))
			miShowExpRate = CInt(u.OverrideNull(row("ShowExpRate"), 0L))
			miShowExpNet = CInt(u.OverrideNull(row("ShowExpNet"), 0L))
			miShowExpMarkup = CInt(u.OverrideNull(row("ShowExpMarkup"), 0L))
			miShowExpGross = CInt(u.OverrideNull(row("ShowExpGross"), 0L))
			miSortExpBy = CInt(u.OverrideNull(row("SortExpBy"), 0L))
			miGroupExpByItem = CInt(u.OverrideNull(row("GroupExpByItem"), 0L))
			' ShowZeroTaxes is the only field whose null maps to 1 here, while ClearForm starts
			' new templates at 0.
			miShowZeroTaxes = CInt(u.OverrideNull(row("ShowZeroTaxes"), 1L))
			miHideCompanyName = CShort(u.OverrideNull(row("HideCompanyName"), 0L))
			miHideClientName = CShort(u.OverrideNull(row("HideClientName"), 0L))
			miShowLineQuantityRate = CInt(u.OverrideNull(row("ShowLineQuantityRate"), 0L))
  			miShowProduct = CShort(u.OverrideNull(row("ShowProduct"), 0L))
			miShowDivision = CShort(u.OverrideNull(row("ShowDivision"), 0L))
			miShowBillingSummary = CInt(u.OverrideNull(row("ShowBillingSummary"), 0L))
			miActive = CShort(u.OverrideNull(row("Active"), 0L))
		Else
			' When no row comes back, the fields return to their defaults, which also sets the key
			' to 0, and the error HTML from the data layer is shown.
			ClearForm()
			msErrors = d.ErrorsHTML
		End If

	End Sub

	''' <summary>
	''' Validates, sends every field to sptInvoiceTemplateUpdate, then checks the return value. A
	''' negative value means the change was refused: -1 shows a message, and any other negative
	''' value exits without one. Zero or more means success, and the record is reloaded.
	''' </summary>
	Private Sub Update()

		If Not ValidateForm() Then Exit Sub

		d.RemoveParameters(False)
    	' The key is the one ReadForm took from the hidden field, so an update always targets the
    	' record the page was rendered with.
    	d.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, u.DBValue(mlInvoiceTemplateKey), 0, 0)
    	d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(s.CompanyKey), 0, 0)
    	d.AddParameter("@TemplateName", SqlDbType.VarChar, 200, u.DBValue(msTemplateName), 0, 0)
		d.AddParameter("@ShowAmountsAtSummary", SqlDbType.TinyInt, 16, u.DBValue(miShowAmountsAtSummary), 0, 0)
		d.AddParameter("@ShowDetailLines", SqlDbType.TinyInt, 16, u.DBValue(miShowDetailLines), 0, 0)
		d.AddParameter("@ShowTime", SqlDbType.TinyInt, 16, u.DBValue(miShowTime), 0, 0)
		d.AddParameter("@TimeSummaryLevel", SqlDbType.SmallInt, 16, u.DBValue(miTimeSummaryLevel), 0, 0)
		d.AddParameter("@ShowComments", SqlDbType.TinyInt, 16, u.DBValue(miShowComments), 0, 0)
		d.AddParameter("@ShowExpenses", SqlDbType.TinyInt, 16, u.DBValue(miShowExpenses), 0, 0)
		d.AddParameter("@ShowProjectCustFields", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectCustFields), 0, 0)
		d.AddParameter("@ShowProjectNumber", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectNumber), 0, 0)
		d.AddParameter("@ShowClientProjectNumber", SqlDbType.TinyInt, 16, u.DBValue(miShowClientProjectNumber), 0, 0)
		d.AddParameter("@ShowProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectDescription), 0, 0)
		d.AddParameter("@QtyDescription", SqlDbType.TinyInt, 16, u.DBValue(miQtyDescription), 0, 0)

		d.AddParameter("@ClientProjectNumberLabel", SqlDbType.VarChar, 100, u.DBValue(msClientProjectNumberLabel), 0, 0)
    	d.AddParameter("@LabelUserDefined1", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined1), 0, 0)
    	d.AddParameter("@LabelUserDefined2", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined2), 0, 0)
    	d.AddParameter("@LabelUserDefined3", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined3), 0, 0)
    	d.AddParameter("@LabelUserDefined4", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined4), 0, 0)
    	d.AddParameter("@LabelUserDefined5", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined5), 0, 0)
    	d.AddParameter("@LabelUserDefined6", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined6), 0, 0)
    	d.AddParameter("@LabelUserDefined7", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined7), 0, 0)
    	d.AddParameter("@LabelUserDefined8", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined8), 0, 0)
    	d.AddParameter("@LabelUserDefined9", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined9), 0, 0)
    	d.AddParameter("@LabelUserDefined10", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined10), 0, 0)

		d.AddParameter("@FooterMessage", SqlDbType.VarChar, 2000, u.DBValue(msFooterMessage), 0, 0)
		
		' From here on the parameter list matches Insert entry for entry, so a setting added to
		' one must also be added to the other.
		d.AddParameter("@ShowAE", SqlDbType.TinyInt, 16, miShowAE, 0, 0)
        d.AddParameter("@ShowClientUserDefined", SqlDbType.TinyInt, 16, miShowClientUserDefined, 0, 0)
        d.AddParameter("@RepeatHeader", SqlDbType.TinyInt, 16, miRepeatHeader, 0, 0)

		d.AddParameter("@HidePageNumbers", SqlDbType.TinyInt, 16, miHidePageNumbers, 0, 0)
		d.AddParameter("@HideZeroReceipts", SqlDbType.TinyInt, 16, miHideZeroReceipts, 0, 0)
		d.AddParameter("@ShowLaborHrs", SqlDbType.TinyInt, 16, miShowLaborHrs, 0, 0)
		d.AddParameter("@ShowLaborRate", SqlDbType.TinyInt, 16, miShowLaborRate, 0, 0)
		d.AddParameter("@ShowTitle", SqlDbType.TinyInt, 16, miShowTitle, 0, 0)
		d.AddParameter("@GroupLaborDetailBy", SqlDbType.SmallInt, 16, miGroupLaborDetailBy, 0, 0)
		d.AddParameter("@ShowExpDate", SqlDbType.TinyInt, 16, miShowExpDate, 0, 0)
		d.AddParameter("@ShowExpDescription", SqlDbType.TinyInt, 16, miShowExpDescription, 0, 0)
		d.AddParameter("@ShowExpComments", SqlDbType.TinyInt, 16, miShowExpComments, 0, 0)
		d.AddParameter("@ShowExpItemDesc", SqlDbType.TinyInt, 16, miShowExpItemDesc, 0, 0)
		d.AddParameter("@ShowExpQty", SqlDbType.TinyInt, 16, miShowExpQty, 0, 0)
		d.AddParameter("@ShowExpRate", SqlDbType.TinyInt, 16, miShowExpRate, 0, 0)
		d.AddParameter("@ShowExpNet", SqlDbType.TinyInt, 16, miShowExpNet, 0, 0)
		d.AddParameter("@ShowExpMarkup", SqlDbType.TinyInt, 16, miShowExpMarkup, 0, 0)
		d.AddParameter("@ShowExpGross", SqlDbType.TinyInt, 16, miShowExpGross, 0, 0)
		d.AddParameter("@SortExpBy", SqlDbType.SmallInt, 16, miSortExpBy, 0, 0)
		d.AddParameter("@GroupExpByItem", SqlDbType.TinyInt, 16, miGroupExpByItem, 0, 0)
		d.AddParameter("@ShowZeroTaxes", SqlDbType.TinyInt, 16, miShowZeroTaxes, 0, 0)
		d.AddParameter("@ShowLineQuantityRate", SqlDbType.TinyInt, 16, miShowLineQuantityRate, 0, 0)
		d.AddParameter("@HideCompanyName", SqlDbType.TinyInt, 16, miHideCompanyName, 0, 0)
		d.AddParameter("@HideClientName", SqlDbType.TinyInt, 16, miHideClientName, 0, 0)
		d.AddParameter("@ShowProduct", SqlDbType.TinyInt, 16, u.DBValue(miShowProduct), 0, 0)
		d.AddParameter("@ShowDivision", SqlDbType.TinyInt, 16, u.DBValue(miShowDivision), 0, 0)
		d.AddParameter("@ShowBillingSummary", SqlDbType.TinyInt, 16, miShowBillingSummary, 0, 0)
		d.AddParameter("@ShowCampaign", SqlDbType.TinyInt, 16, miShowCampaign, 0, 0)
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive, 0, 0)

		d.ExecNonQuery("sptInvoiceTemplateUpdate")

		' Data-layer errors are shown and stop the method before the return value is read, which
		' leaves the posted values on the form.
		If d.ErrorCount > 0 Then
			msErrors = d.ErrorsHTML
			Exit Sub
		End If

		If d.ReturnValue < 0 Then
			If d.ReturnValue = -1 Then
				AppendError("This value can not be updated")
			End If
			Exit Sub
		Else
			'success
			mbAddMode = False
			msStatus = "(Updated)"
			' Reloading replaces the posted values with the stored ones, so anything the procedure
			' changed is shown.
			GetData()
		End If

	End Sub

	''' <summary>
	''' Sends the same parameters as Update except the key, and adds an identity output that
	''' receives the new record's key.
	''' </summary>
	Private Sub Insert()

		If Not ValidateForm() Then Exit Sub

		d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(s.CompanyKey), 0, 0)
    d.AddParameter("@TemplateName", SqlDbType.VarChar, 200, u.DBValue(msTemplateName), 0, 0)
		d.AddParameter("@ShowAmountsAtSummary", SqlDbType.TinyInt, 16, u.DBValue(miShowAmountsAtSummary), 0, 0)
		d.AddParameter("@ShowDetailLines", SqlDbType.TinyInt, 16, u.DBValue(miShowDetailLines), 0, 0)
		d.AddParameter("@ShowTime", SqlDbType.TinyInt, 16, u.DBValue(miShowTime), 0, 0)
		d.AddParameter("@TimeSummaryLevel", SqlDbType.SmallInt, 16, u.DBValue(miTimeSummaryLevel), 0, 0)
		d.AddParameter("@ShowComments", SqlDbType.TinyInt, 16, u.DBValue(miShowComments), 0, 0)
		d.AddParameter("@ShowExpenses", SqlDbType.TinyInt, 16, u.DBValue(miShowExpenses), 0, 0)
		d.AddParameter("@ShowProjectCustFields", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectCustFields), 0, 0)
		d.AddParameter("@ShowProjectNumber", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectNumber), 0, 0)
		d.AddParameter("@ShowClientProjectNumber", SqlDbType.TinyInt, 16, u.DBValue(miShowClientProjectNumber), 0, 0)
		d.AddParameter("@ShowProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectDescription), 0, 0)
		d.AddParameter("@QtyDescription", SqlDbType.TinyInt, 16, u.DBValue(miQtyDescription), 0, 0)
		d.AddParameter("@ClientProjectNumberLabel", SqlDbType.VarChar, 100, u.DBValue(msClientProjectNumberLabel), 0, 0)
    	d.AddParameter("@LabelUserDefined1", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined1), 0, 0)
    	d.AddParameter("@LabelUserDefined2", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined2), 0, 0)
    	d.AddParameter("@LabelUserDefined3", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined3), 0, 0)
    	d.AddParameter("@LabelUserDefined4", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined4), 0, 0)
    	d.AddParameter("@LabelUserDefined5", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined5), 0, 0)
    	d.AddParameter("@LabelUserDefined6", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined6), 0, 0)
    	d.AddParameter("@LabelUserDefined7", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined7), 0, 0)
    	d.AddParameter("@LabelUserDefined8", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined8), 0, 0)
    	d.AddParameter("@LabelUserDefined9", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined9), 0, 0)
    	d.AddParameter("@LabelUserDefined10", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined10), 0, 0)
		d.AddParameter("@FooterMessage", SqlDbType.VarChar, 2000, u.DBValue(msFooterMessage), 0, 0)
        d.AddParameter("@ShowAE", SqlDbType.TinyInt, 16, miShowAE, 0, 0)
        d.AddParameter("@ShowClientUserDefined", SqlDbType.TinyInt, 16, miShowClientUserDefined, 0, 0)
        d.AddParameter("@RepeatHeader", SqlDbType.TinyInt, 16, miRepeatHeader, 0, 0)
		d.AddParameter("@HidePageNumbers", SqlDbType.TinyInt, 16, miHidePageNumbers, 0, 0)
		d.AddParameter("@HideZeroReceipts", SqlDbType.TinyInt, 16, miHideZeroReceipts, 0, 0)
		d.AddParameter("@ShowLaborHrs", SqlDbType.TinyInt, 16, miShowLaborHrs, 0, 0)
		d.AddParameter("@ShowLaborRate", SqlDbType.TinyInt, 16, miShowLaborRate, 0, 0)
		d.AddParameter("@ShowTitle", SqlDbType.TinyInt, 16, miShowTitle, 0, 0)
		d.AddParameter("@GroupLaborDetailBy", SqlDbType.SmallInt, 16, miGroupLaborDetailBy, 0, 0)
		d.AddParameter("@ShowExpDate", SqlDbType.TinyInt, 16, miShowExpDate, 0, 0)
		d.AddParameter("@ShowExpDescription", SqlDbType.TinyInt, 16, miShowExpDescription, 0, 0)
		d.AddParameter("@ShowExpComments", SqlDbType.TinyInt, 16, miShowExpComments, 0, 0)
		d.AddParameter("@ShowExpItemDesc", SqlDbType.TinyInt, 16, miShowExpItemDesc, 0, 0)
		d.AddParameter("@ShowExpQty", SqlDbType.TinyInt, 16, miShowExpQty, 0, 0)
		d.AddParameter("@ShowExpRate", SqlDbType.TinyInt, 16, miShowExpRate, 0, 0)
		d.AddParameter("@ShowExpNet", SqlDbType.TinyInt, 16, miShowExpNet, 0, 0)
		d.AddParameter("@ShowExpMarkup", SqlDbType.TinyInt, 16, miShowExpMarkup, 0, 0)
		d.AddParameter("@ShowExpGross", SqlDbType.TinyInt, 16, miShowExpGross, 0, 0)
		d.AddParameter("@SortExpBy", SqlDbType.SmallInt, 16, miSortExpBy, 0, 0)
		d.AddParameter("@GroupExpByItem", SqlDbType.TinyInt, 16, miGroupExpByItem, 0, 0)
		d.AddParameter("@ShowZeroTaxes", SqlDbType.TinyInt, 16, miShowZeroTaxes, 0, 0)
		d.AddParameter("@ShowLineQuantityRate", SqlDbType.TinyInt, 16, miShowLineQuantityRate, 0, 0)
		d.AddParameter("@HideCompanyName", SqlDbType.TinyInt, 16, miHideCompanyName, 0, 0)
		d.AddParameter("@HideClientName", SqlDbType.TinyInt, 16, miHideClientName, 0, 0)
		d.AddParameter("@ShowProduct", SqlDbType.TinyInt, 16, u.DBValue(miShowProduct), 0, 0)
		d.AddParameter("@ShowDivision", SqlDbType.TinyInt, 16, u.DBValue(miShowDivision), 0, 0)
		d.AddParameter("@ShowBillingSummary", SqlDbType.TinyInt, 16, miShowBillingSummary, 0, 0)
		d.AddParameter("@ShowCampaign", SqlDbType.TinyInt, 16, miShowCampaign, 0, 0)
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive, 0, 0)

		' @oIdentity is registered before ExecNonQuery so that GetParameterValue can read it back
		' afterwards.
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptInvoiceTemplateInsert")

		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					AppendError("This value can not be inserted")
				End If
                    ' Staying in add mode means the next Save attempts another insert rather than
                    ' an update.
                    mbAddMode = True
			Else
				'success
                mlInvoiceTemplateKey = CLng(d.GetParameterValue("@oIdentity"))
				mbAddMode = False
				msStatus = "(Added)"
				GetData()
			End If
		End If

	End Sub

	''' <summary>
	''' Deletes by key through sptInvoiceTemplateDelete. A -1 return means the template is used on
	''' existing invoices, so the page stays on it in edit mode; success leaves by redirecting to
	''' the listing page.
	''' </summary>
	Private Sub Delete()

		d.RemoveParameters(False)
		d.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, u.DBValue(mlInvoiceTemplateKey), 0, 0)
		d.ExecNonQuery("sptInvoiceTemplateDelete")

		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					AppendError("This template has been used on existing invoices and can not be deleted")
				End If
				' Keeps edit mode so the tabs and the hidden key still point at the record that
				' was not deleted.
				mbAddMode = False
			Else
				Response.Redirect(msListingPage)
			End If
		End If

	End Sub
    
    ''' <summary>
    ''' Builds the option markup for the detail-line dropdown and passes it, together with the
    ''' current ShowDetailLines code, to u.DDSetSelected; that call's result is what the page
    ''' renders. For a template stored with 2, the call receives 2 along with the markup holding
    ''' value='2' for All Lines. The option values must stay equal to the stored codes.
    ''' </summary>
    Protected Function LineLevelDD() As String
        Dim s As String = "<option value='0'>Top Level Lines</option>" & _
            "<option value='1'>All Summary Lines</option>" & _
            "<option value='2'>All Lines</option>"
        Return u.DDSetSelected(s,miShowDetailLines) 
    End Function
    
    ''' <summary>
    ''' Same pattern for the expense sort order; the option values 0, 1 and 2 are the codes saved in
    ''' SortExpBy.
    ''' </summary>
    Protected Function SortExpByDD() As String
        Dim s As String = "<option value='0'>Expense Description</option>" & _
            "<option value='1'>Item Description</option>" & _
            "<option value='2'>Date</option>"
        Return u.DDSetSelected(s,miSortExpBy)
    End Function
    
    ''' <summary>
    ''' Same pattern for labor grouping; the option values 0, 1 and 2 are the codes saved in
    ''' GroupLaborDetailBy.
    ''' </summary>
    Protected Function GroupLaborDetailByDD() As String
        Dim s As String = "<option value='0'>No grouping</option>" & _
            "<option value='1'>By Person</option>" & _
            "<option value='2'>By Service</option>"
        Return u.DDSetSelected(s,miGroupLaborDetailBy)
    End Function
    
End Class
End Namespace
