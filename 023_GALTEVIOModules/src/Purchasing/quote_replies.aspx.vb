' Runs the page where a vendor's reply to a purchasing quote is viewed and edited, costs are
' entered per detail line for up to six quantity options, and a purchase order can be built from a
' completed reply. Page_Load reads keys from the query string and loads the quote header with
' GetQuoteInfo. On a postback it reads hidden fields and runs the posted command, then reloads the
' reply with RefreshForm and builds tabs, buttons and lists. The cost inputs written by
' FormatUnitCost, FormatTotalCost and FormatCostMultiple are named by option index and detail key,
' and Update reads them back under those same names. Reply status moves between 1, 2 and 3 through
' UpdateStatus, and that status together with HasUnapprovedEstimate decides which buttons are
' shown; CreatePO then uses CreatePOHeader and CreatePOLine to turn the chosen option into an
' order.
Option Explicit On 

Imports GALTEVIO.Framework.Controls
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data
Imports System.Text

Namespace Purchasing
Partial Class quote_replies
    Inherits GALTEVIO.Framework.ReportPage

    Dim msSort As String = ""

    Protected mlQuoteKey As Long
    Protected mlQuoteNumber As Long
    ''' <summary>
    ''' Quote-level status read by GetQuoteInfo from sptQuoteGet; ResendEmail offers its link only
    ''' when this is not 1.
    ''' </summary>
    Protected miQuoteStatus As Integer
    Protected mlQuoteReplyKey As Long
    Protected msSubject As String
    Protected mdteQuoteDate As String
    Protected mdteDueDate As String
    Protected msDescription As String
    Protected msSpecialComments As String
    ''' <summary>
    ''' Reply status as mapped by GetStatusString: 1, 2 or 3. A value up to 2 shows Complete Reply
    ''' and Cancel, 3 leads to Create PO or Select Vendor, and any value above 2 adds the Reopen
    ''' Reply action.
    ''' </summary>
    Protected mlQuoteReplyStatus As Long
    Protected msStatusName As String
    Protected msVendorName As String
    Protected msEmail As String
    ''' <summary>
    ''' These three flags start False on each request and are only ever set to True, by
    ''' GetAttachments, GetReplyAttachments and GetQuoteInfo when their queries return data.
    ''' </summary>
    Protected mbHasAttachments As Boolean = False
    Protected mbHasReplyAttachments As Boolean = False
    Protected mbHasDetail As Boolean = False
    Protected msCustomFields As String
    ''' <summary>
    ''' One custom-fields object serves LoadCF, CopyCustomFields, the header display in Page_Load,
    ''' FormatFooter and FormatFooterMultiple. Each of these sets its keys, so at any point it holds
    ''' whatever the last caller set.
    ''' </summary>
    Dim moCF As New GALTEVIO.Framework.Controls.CustomFields
    Protected mlCustomFieldKey As Long
    Protected mlPurchaseOrderTypeKey As Long
    ''' <summary>
    ''' Reply detail row kept by GetData; CreatePOHeader calls GetData again first and then reads
    ''' vendor, project, task, item, contact, currency, text and custom-field values from it.
    ''' </summary>
    Protected mRowQuote As DataRow
    ''' <summary>
    ''' A value of 1 marks a visit from the approvals list: it changes the listing page, crumbs and
    ''' header section, and makes Save and Create PO redirect back there once they succeed.
    ''' </summary>
    Protected miApproval As Integer = 0
    ''' <summary>
    ''' Filled only from the EmailQuoteReplyKey hidden field; Page_Load renders that field blank on
    ''' every response, so it holds a key only when the browser sets it before posting EmailQuote.
    ''' </summary>
    Protected mlEmailQuoteReplyKey As Long
    ''' <summary>
    ''' Taken from the quote header. Zero selects the single-quantity layout (DtlList and PageList);
    ''' any other value selects the multi-option layout (RenderMultipleQuotes and PageListMultiple).
    ''' CreatePO demands a chosen option only when it is exactly 1.
    ''' </summary>
    Protected miMultipleQty As Integer
    ''' <summary>
    ''' Row style toggled by FormatCostMultiple; RenderMultipleQuotes seeds it with list2 so the
    ''' first detail row renders as list1.
    ''' </summary>
    Protected msListClass As String
    ''' <summary>
    ''' Option index from the posted ApprovedQty select built by ApprovedQtyDD: 0 means no choice, 1
    ''' to 6 pick the matching Quantity, UnitCost, UnitDescription and TotalCost columns in
    ''' CreatePO.
    ''' </summary>
    Protected mlApprovedQty As Integer
    ''' <summary>
    ''' Labels of the quote's quantity options. A blank label means the option is not used: Update
    ''' skips its inputs, FormatCostMultiple renders no row for it, FormatReplyTotal shows N/A and
    ''' ApprovedQtyDD leaves it out.
    ''' </summary>
    Protected msQuote1 As String
    Protected msQuote2 As String
    Protected msQuote3 As String
    Protected msQuote4 As String
    Protected msQuote5 As String
    Protected msQuote6 As String
    Protected mbMobile As Boolean

    Protected mlClassKey As Long
    Protected msCurrencyID As String
    Protected mdExchangeRate As Double
    ''' <summary>
    ''' Cleared on every load and set to True only in the branch that adds the Create PO button.
    ''' </summary>
    Protected mbShowQty As Boolean

    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()

	End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        InitPage("quote_edit", "")

        moCF.Session = s

        ' Any nonzero mobile value in the query string hides ctlFormTabs entirely, so no crumbs,
        ' tabs or actions are added.
        mbMobile = u.OverrideBlank(Request.QueryString("mobile"), 0, "") <> 0

        ' On a postback ReadForm later replaces these with hidden-field values, but GetQuoteInfo
        ' just below has already run with the query-string QuoteKey by then.
        mlQuoteReplyKey = u.OverrideBlank(QS("QuoteReplyKey", False), 0, "")
        mlQuoteKey = u.OverrideBlank(QS("QuoteKey", False), 0, "")
        miApproval = u.OverrideBlank(QS("Approval", False), 0, "")


        ' Must come first: option labels, miMultipleQty, the quote number, the custom-field key
        ' and the purchase order type all feed LoadCF, Update, CreatePO, the crumbs and the choice
        ' of list below.
        GetQuoteInfo()
        If miApproval = 1 Then
            msListingPage = "../approval/approval_list.aspx"
        Else
            msListingPage = u.BuildLink("quote_replies.aspx", "QuoteKey=" & mlQuoteKey, False)
        End If

        If Not IsPostBack Then
            ' FormatRemove builds links back to this page with PostAction=Remove, so an attachment
            ' removal arrives as a plain GET and is handled before the reply is loaded.
            If u.OverrideBlank(QS("PostAction", False), "") = "Remove" Then
                RemoveAttachment(u.OverrideBlank(QS("AttachmentKey", False), 0, ""))
            End If

            If mlQuoteReplyKey = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                GetData()
                mbAddMode = False
            End If
            LoadCF()
        Else

            ' ReadForm restores keys, add mode and the chosen option before any command runs, and
            ' LoadCF must follow it because custom fields depend on the quote header already
            ' loaded.
            ReadForm()
            LoadCF()
            Select Case msCommandButton

                ' The status moves to 2 only when Update recorded no errors. The mbAddMode value
                ' set here is overwritten by RefreshForm, which recomputes it from the reply key.
                Case "Save"
                    Update()
                    If u.ErrorCount = 0 Then
                        UpdateStatus(2)
                        mbAddMode = True
                        If Me.miApproval = 1 Then Cancel()
                    End If

                Case "Cancel"
                    Cancel()

                Case "Complete Reply"
                    If Not mbAddMode Then Update()
                    If u.ErrorCount = 0 Then UpdateStatus(3)
                    mbAddMode = False

                ' Setting status 1 makes the button block below show Complete Reply and Cancel
                ' again and hides Create PO and Select Vendor.
                Case "Reopen"
                    UpdateStatus(1)
                    mbAddMode = False

                Case "Create PO"
                    CreatePO()
                    If u.ErrorCount = 0 Then
                        If Me.miApproval = 1 Then Cancel()
                    End If

                ' Both print commands run rptQuoteReply with the company key; PrintReply narrows
                ' it to this reply, PrintAll passes the quote key.
                Case "PrintReply"
                    AddParam("CompanyKey", s.CompanyKey)
                    AddParam("QuoteReplyKey", mlQuoteReplyKey)
                    RunReport("rptQuoteReply")

                Case "PrintAll"
                    AddParam("CompanyKey", s.CompanyKey)
                    AddParam("QuoteKey", mlQuoteKey)
                    RunReport("rptQuoteReply")

                ' Update Estimate and Select Vendor both call UpdateEstimate with the reply key
                ' and the currently posted option.
                Case "Update Estimate"
                    UpdateEstimate()

                Case "Select Vendor"
                    UpdateEstimate()

                ' Uses the reply key the browser placed in the EmailQuoteReplyKey hidden field,
                ' which may differ from the reply being edited.
                Case "EmailQuote"
                    SendEmail(mlEmailQuoteReplyKey)
            End Select
        End If

        ' Reloads the reply after any command so status, vendor name and mRowQuote reflect changes
        ' made above; the buttons chosen below depend on the reloaded status.
        RefreshForm()

        With ctlFormTabs
            If mbMobile Then
                .Visible = False
            Else
                .Theme = mlTheme
                If miApproval = 1 Then
                    .CCSection = CCSection.Staff
                    .AddCrumb("Approvals", "../approval/approval_list.aspx")
                    .AddCrumb("Edit Reply for Quote: " & mlQuoteNumber, "")
                Else
                    .CCSection = CCSection.Purchasing
                    .AddCrumb("Edit Quote: " & mlQuoteNumber, "")
                    .AddTab("Quote Info", u.BuildLink("quote_detail.aspx", "QuoteKey=" & mlQuoteKey, False), 80, False)
                    .AddTab("Line Items", u.BuildLink("quote_lineitems_detail.aspx", "QuoteKey=" & mlQuoteKey, False), 80, False)
                    .AddSelectedTab("Replies", 80)
                End If

                ' Attachment, Reopen and Print Reply actions need an existing reply; Print All
                ' Replies works from the quote key alone and is always offered.
                If Not mbAddMode Then
                    .AddAction("Add Attachment", "AddAttachment();", "#")
                    If mlQuoteReplyStatus > 2 Then
                        .AddAction("Reopen Reply", "Submit('Reopen');", "#")
                    End If

                    .AddAction("Print Reply", "Submit('PrintReply');", "#")
                End If
                .AddAction("Print All Replies", "Submit('PrintAll');", "#")

            End If
        End With

        If Me.miApproval = 1 Then
            Me.Header1.Section = "staff"
            Me.Header1.PageID = "appr"
        Else
            Me.Header1.Section = "purchasing"
            Me.Header1.PageID = "quote"
        End If

        mbShowQty = False

        With ctlFormButtons
            ' Example: status 3, the quote_createpo right granted and HasUnapprovedEstimate False
            ' gives Create PO with the quantity picker; with an unapproved estimate it gives
            ' Select Vendor instead; status 1 or 2 gives Complete Reply and Cancel.
            If mlQuoteReplyStatus <= 2 Then
                .AddButton("Complete Reply")
                .AddButton("Cancel")
            Else
                If mlQuoteReplyStatus = 3 And s.Right("quote_createpo") Then
                    If Not HasUnapprovedEstimate() Then
                        .AddButton("Create PO")
                        mbShowQty = True
                    End If
                End If
            End If
            ' Runs independently of the user's right, so a status-3 reply with an unapproved
            ' linked estimate shows Select Vendor even to users without quote_createpo.
            If mlQuoteReplyStatus = 3 Then
                If HasUnapprovedEstimate() Then
                    .AddButton("Select Vendor")
                End If
            End If
            .StatusMsg = msStatus
        End With

        ' Both branches bind the same sptQuoteReplyGetList result; only the list control differs,
        ' and mlRecordCount is taken from whichever one was bound.
        If miMultipleQty = 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
            PageList.s = s
            PageList.Theme = mlTheme
            PageList.SelectedField = "QuoteReplyKey"
            PageList.SelectedValue = mlQuoteReplyKey
            PageList.DataSource = d.ExecuteDataView("sptQuoteReplyGetList")
            PageList.DataBind()
            mlRecordCount = PageList.RecordCount
        Else
            d.RemoveParameters(False)
            d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
            PageListMultiple.s = s
            PageListMultiple.Theme = mlTheme
            PageListMultiple.SelectedField = "QuoteReplyKey"
            PageListMultiple.SelectedValue = mlQuoteReplyKey
            PageListMultiple.DataSource = d.ExecuteDataView("sptQuoteReplyGetList")
            PageListMultiple.DataBind()
            mlRecordCount = PageListMultiple.RecordCount
        End If

        ' Detail lines, attachments and the rendered header custom fields exist only for a saved
        ' reply, so add mode skips all of them.
        If Not mbAddMode Then
            GetDetailList()
            GetAttachments()
            GetReplyAttachments()
            msCustomFields = moCF.RenderForDisplay(s, False)
        End If

        AddSecondButton()

        ' These hidden fields are what ReadForm reads on the next postback; EmailQuoteReplyKey is
        ' always sent back blank.
        AddField("AddMode", mbAddMode)
        AddField("QuoteReplyKey", mlQuoteReplyKey)
        AddField("QuoteKey", mlQuoteKey)
        AddField("Approval", miApproval)
        AddField("EmailQuoteReplyKey", "")

    End Sub

    ''' <summary>
    ''' Resets the reply fields for add mode and sets the reply key to 0.
    ''' </summary>
    Private Sub ClearForm()

        mlQuoteReplyKey = 0
        ' The quote key is left unchanged so a new reply still belongs to the same quote.
        mlQuoteKey = mlQuoteKey
        msSubject = ""
        mdteQuoteDate = ""
        mdteDueDate = ""
        msDescription = ""
        msSpecialComments = ""

    End Sub

    Private Sub ReadForm()

        ' Called before the Select Case on msCommandButton in Page_Load.
        GetButton("Save", "CommandButton")

        mlQuoteReplyKey = u.OverrideBlank(Request.Form("QuoteReplyKey"), 0, "")
        mlQuoteKey = u.OverrideBlank(Request.Form("QuoteKey"), 0, "")
        ' Add mode round-trips through the AddMode hidden field; a missing field falls back to
        ' False.
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
        miApproval = u.OverrideBlank(Request.Form("Approval"), 0, "")
        mlEmailQuoteReplyKey = u.OverrideBlank(Request.Form("EmailQuoteReplyKey"), 0, "")
        ' The ApprovedQty value comes from the select built by ApprovedQtyDD; without it the value
        ' is 0, which CreatePO rejects in multi-option mode.
        mlApprovedQty = u.OverrideBlank(Request.Form("ApprovedQty"), 0, "")

    End Sub

    ''' <summary>
    ''' Same decision as the first-load branch of Page_Load: a zero key clears the form for adding,
    ''' any other key reloads the reply.
    ''' </summary>
    Private Sub RefreshForm()
        If mlQuoteReplyKey = 0 Then
            ClearForm()
            mbAddMode = True
        Else
            GetData()
            mbAddMode = False
        End If

    End Sub

    ''' <summary>
    ''' Performs no field checks of its own; it returns False only when errors were already recorded
    ''' earlier in the request.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        If u.ErrorCount > 0 Then
            ValidateForm = False
        Else
            ValidateForm = True
        End If
    End Function

    ''' <summary>
    ''' Response.Redirect with one argument ends the request, so nothing after a Cancel call in
    ''' Page_Load runs.
    ''' </summary>
    Private Sub Cancel()

        Response.Redirect(msListingPage)
    End Sub

    ''' <summary>
    ''' Loads one reply through sptQuoteReplyGetDetail and keeps the whole row in mRowQuote for
    ''' CreatePOHeader.
    ''' </summary>
    Private Sub GetData()
        d.RemoveParameters(False)
        d.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, mlQuoteReplyKey, 0, 0)
        row = d.ExecuteDataRow("sptQuoteReplyGetDetail")
        mRowQuote = row
        If d.Populated Then
            mlQuoteKey = u.OverrideNull(row("QuoteKey"), 0)
            mlQuoteReplyStatus = u.OverrideNull(row("QuoteReplyStatus"), 0)
            ' Must follow the status assignment above, since GetStatusString reads
            ' mlQuoteReplyStatus.
            msStatusName = GetStatusString()
            msSubject = u.OverrideNull(row("Subject"), "")
            mdteQuoteDate = u.OverrideNull(row("QuoteDate"), "")
            mdteDueDate = u.OverrideNull(row("DueDate"), "")
            msDescription = u.OverrideNull(row("Description"), "")
            msSpecialComments = u.OverrideNull(row("SpecialComments"), "")
            msVendorName = u.OverrideNull(row("VendorName"), "")
            ' ApprovedReplyKey is written by CreatePOHeader; when it equals this reply's key the
            ' vendor name is suffixed with (Selected).
            If u.OverrideNull(row("ApprovedReplyKey"), 0) = mlQuoteReplyKey Then
                'Selected Vendor
                msVendorName &= " (Selected)"
            End If
            msEmail = u.OverrideNull(row("Email"), "")
        Else
            ' When no row comes back the form is cleared and the reported errors are kept for
            ' display; mRowQuote still holds the empty result.
            ClearForm()
            msErrors = d.ErrorsHTML()
        End If

    End Sub

    ''' <summary>
    ''' Saves the costs and comments posted for every detail line of this reply. Rows come from
    ''' GetDetailDV; input names follow the pattern UnitCostN_key and TotalCostN_key written by the
    ''' Format functions. A row with any invalid number is not saved, but other rows still are.
    ''' </summary>
    Private Sub Update()
        If ValidateForm() Then
            Dim dv As DataView = GetDetailDV()
            Dim lKey As Long
            Dim sQuote1 As String
            Dim sQuote2 As String
            Dim sQuote3 As String
            Dim sQuote4 As String
            Dim sQuote5 As String
            Dim sQuote6 As String
            Dim dblUnitCost1 As Double
            Dim dblUnitCost2 As Double
            Dim dblUnitCost3 As Double
            Dim dblUnitCost4 As Double
            Dim dblUnitCost5 As Double
            Dim dblUnitCost6 As Double
            Dim dblTotalCost1 As Double
            Dim dblTotalCost2 As Double
            Dim dblTotalCost3 As Double
            Dim dblTotalCost4 As Double
            Dim dblTotalCost5 As Double
            Dim dblTotalCost6 As Double
            ' One-based line counter used only in error messages; it is incremented for every row,
            ' valid or not.
            Dim iCount As Integer = 1
            Dim bValid As Boolean
            ' The cost variables are declared outside the loop, so an option skipped for a row
            ' keeps whatever value the previous row left (zero on the first row).
            For Each drv As DataRowView In dv
                lKey = u.OverrideNull(drv("QuoteDetailKey"), 0)
                sQuote1 = u.OverrideNull(drv("Quote1"), "")
                sQuote2 = u.OverrideNull(drv("Quote2"), "")
                sQuote3 = u.OverrideNull(drv("Quote3"), "")
                sQuote4 = u.OverrideNull(drv("Quote4"), "")
                sQuote5 = u.OverrideNull(drv("Quote5"), "")
                sQuote6 = u.OverrideNull(drv("Quote6"), "")
                bValid = True

                ' Option 1 is always checked in single-quantity mode and in multi-option mode only
                ' when the quote has a label for it; options 2 to 6 are checked only when
                ' labelled.
                If miMultipleQty = 0 Or Len(sQuote1) > 0 Then
                    ' Example: for detail key 57 the inputs are UnitCost1_57 and TotalCost1_57; an
                    ' empty box falls back to 0 and is kept to 4 decimals for unit cost and 2 for
                    ' total cost.
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost1_" & lKey), 0, ""), "Invalid Unit Cost Line " & iCount & " " & sQuote1) Then
                        dblUnitCost1 = u.OverrideBlank(Request.Form("UnitCost1_" & lKey), 0, "", 4)
                    Else
                        bValid = False
                    End If
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost1_" & lKey), 0, ""), "Invalid Total Cost Line " & iCount & " " & sQuote1) Then
                        dblTotalCost1 = u.OverrideBlank(Request.Form("TotalCost1_" & lKey), 0, "", 2)
                    Else
                        bValid = False
                    End If
                End If

                ' Options 2 to 6 repeat the option 1 pattern with their own input names and labels
                ' in the error text.
                If Len(sQuote2) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost2_" & lKey), 0, ""), "Invalid Unit Cost Line " & iCount & " " & sQuote2) Then
                        dblUnitCost2 = u.OverrideBlank(Request.Form("UnitCost2_" & lKey), 0, "", 4)
                    Else
                        bValid = False
                    End If
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost2_" & lKey), 0, ""), "Invalid Total Cost Line " & iCount & " " & sQuote2) Then
                        dblTotalCost2 = u.OverrideBlank(Request.Form("TotalCost2_" & lKey), 0, "", 2)
                    Else
                        bValid = False
                    End If
                End If

                If Len(sQuote3) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost3_" & lKey), 0, ""), "Invalid Unit CostLine " & iCount & " " & sQuote3) Then
                        dblUnitCost3 = u.OverrideBlank(Request.Form("UnitCost3_" & lKey), 0, "", 4)
                    Else
                        bValid = False
                    End If
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost3_" & lKey), 0, ""), "Invalid Total Cost Line " & iCount & " " & sQuote3) Then
                        dblTotalCost3 = u.OverrideBlank(Request.Form("TotalCost3_" & lKey), 0, "", 2)
                    Else
                        bValid = False
                    End If
                End If

                If Len(sQuote4) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost4_" & lKey), 0, ""), "Invalid Unit CostLine " & iCount & " " & sQuote4) Then
                        dblUnitCost4 = u.OverrideBlank(Request.Form("UnitCost4_" & lKey), 0, "", 4)
                    Else
                        bValid = False
                    End If
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost4_" & lKey), 0, ""), "Invalid Total Cost  Line " & iCount & " " & sQuote4) Then
                        dblTotalCost4 = u.OverrideBlank(Request.Form("TotalCost4_" & lKey), 0, "", 2)
                    Else
                        bValid = False
                    End If
                End If

                If Len(sQuote5) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost5_" & lKey), 0, ""), "Invalid Unit CostLine " & iCount & " " & sQuote5) Then
                        dblUnitCost5 = u.OverrideBlank(Request.Form("UnitCost5_" & lKey), 0, "", 4)
                    Else
                        bValid = False
                    End If
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost5_" & lKey), 0, ""), "Invalid Total Cost Line " & iCount & " " & sQuote5) Then
                        dblTotalCost5 = u.OverrideBlank(Request.Form("TotalCost5_" & lKey), 0, "", 2)
                    Else
                        bValid = False
                    End If
                End If

                If Len(sQuote6) > 0 Then
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("UnitCost6_" & lKey), 0, ""), "Invalid Unit Cost  Line " & iCount & " " & sQuote6) Then
                        dblUnitCost6 = u.OverrideBlank(Request.Form("UnitCost6_" & lKey), 0, "", 4)
                    Else
                        bValid = False
                    End If
                    If u.ValidateNumber(u.OverrideBlank(Request.Form("TotalCost6_" & lKey), 0, ""), "Invalid Total Cost Line " & iCount & " " & sQuote6) Then
                        dblTotalCost6 = u.OverrideBlank(Request.Form("TotalCost6_" & lKey), 0, "", 2)
                    Else
                        bValid = False
                    End If
                End If
                iCount += 1
                ' Every cost pair is sent on each update, including options with no label, which
                ' go as the values currently held in the variables.
                If bValid Then
                    d.RemoveParameters(False)
                    d.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, u.DBValue(mlQuoteReplyKey), 0, 0)
                    d.AddParameter("@QuoteDetailKey", SqlDbType.Int, 16, u.DBValue(lKey), 0, 0)
                    d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(dblUnitCost1), 0, 0)
                    d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(dblTotalCost1), 0, 0)
                    d.AddParameter("@UnitCost2", SqlDbType.Money, 16, u.DBValue(dblUnitCost2), 0, 0)
                    d.AddParameter("@TotalCost2", SqlDbType.Money, 16, u.DBValue(dblTotalCost2), 0, 0)
                    d.AddParameter("@UnitCost3", SqlDbType.Money, 16, u.DBValue(dblUnitCost3), 0, 0)
                    d.AddParameter("@TotalCost3", SqlDbType.Money, 16, u.DBValue(dblTotalCost3), 0, 0)
                    d.AddParameter("@UnitCost4", SqlDbType.Money, 16, u.DBValue(dblUnitCost4), 0, 0)
                    d.AddParameter("@TotalCost4", SqlDbType.Money, 16, u.DBValue(dblTotalCost4), 0, 0)
                    d.AddParameter("@UnitCost5", SqlDbType.Money, 16, u.DBValue(dblUnitCost5), 0, 0)
                    d.AddParameter("@TotalCost5", SqlDbType.Money, 16, u.DBValue(dblTotalCost5), 0, 0)
                    d.AddParameter("@UnitCost6", SqlDbType.Money, 16, u.DBValue(dblUnitCost6), 0, 0)
                    d.AddParameter("@TotalCost6", SqlDbType.Money, 16, u.DBValue(dblTotalCost6), 0, 0)
                    ' The comment box is named key_Comments by FormatFooter and
                    ' FormatFooterMultiple, for example 57_Comments.
                    d.AddParameter("@Comments", SqlDbType.VarChar, 1000, u.DBValue(u.OverrideNull(Request.Form(CStr(lKey) & "_Comments"), "")), 0, 0)
                    d.ExecNonQuery("sptQuoteReplyDetailUpdate")

                    ' Only a return value of -1 adds a message; any other negative result is not
                    ' reported.
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be updated")
                    End If
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads the quote header through sptQuoteGet for the current quote key; when no row is found
    ''' every header field keeps its default.
    ''' </summary>
    Private Sub GetQuoteInfo()

        d.RemoveParameters(False)
        d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
        row = d.ExecuteDataRow("sptQuoteGet")

        If d.Populated Then
            mlQuoteNumber = u.OverrideNull(row("QuoteNumber"), 0)
            miQuoteStatus = u.OverrideNull(row("Status"), 0)
            mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
            mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
            miMultipleQty = u.OverrideNull(row("MultipleQty"), 0)
            msQuote1 = u.OverrideNull(row("Quote1"), "")
            msQuote2 = u.OverrideNull(row("Quote2"), "")
            msQuote3 = u.OverrideNull(row("Quote3"), "")
            msQuote4 = u.OverrideNull(row("Quote4"), "")
            msQuote5 = u.OverrideNull(row("Quote5"), "")
            msQuote6 = u.OverrideNull(row("Quote6"), "")
            mlClassKey = u.OverrideNull(row("ClassKey"), 0)
            ' DetailCount only ever turns mbHasDetail on.
            If u.OverrideNull(row("DetailCount"), 0) > 0 Then
                mbHasDetail = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' In multi-option mode the detail lines are rendered by RenderMultipleQuotes instead, so
    ''' DtlList stays unbound.
    ''' </summary>
    Private Sub GetDetailList()
        If miMultipleQty > 0 Then
            Exit Sub
        End If
        DtlList.s = s
        DtlList.Theme = mlTheme
        DtlList.DataSource = GetDetailDV()
        DtlList.DataBind()

    End Sub
    
    ''' <summary>
    ''' Runs sptQuoteVendorReplyGet again on every call; Update, CreatePO, GetDetailList and
    ''' RenderMultipleQuotes each get their own fresh result.
    ''' </summary>
    Private Function GetDetailDV() As DataView
        d.RemoveParameters(False)
        d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
        d.AddParameter("@QuoteReplyKey", mlQuoteReplyKey, 0, 0)
        Return d.ExecuteDataView("sptQuoteVendorReplyGet")
    End Function

    ''' <summary>
    ''' Concatenates one FormatCostMultiple table per detail row; with no rows it returns Nothing,
    ''' which renders as nothing.
    ''' </summary>
    Protected Function RenderMultipleQuotes() As String
        ' Seeded with list2 because FormatCostMultiple flips the class before drawing, so the
        ' first row gets list1.
        msListClass = "list2"
        Dim dvMain As DataView = GetDetailDV()
        If dvMain.Count > 0 Then
            For Each drMain As DataRowView In dvMain
                RenderMultipleQuotes &= FormatCostMultiple(drMain)
            Next
        End If
    End Function

    ''' <summary>
    ''' Records the new status locally and writes it through sptQuoteReplyChangeStatus; RefreshForm
    ''' later reloads the stored value anyway.
    ''' </summary>
    Private Sub UpdateStatus(ByVal NewStatus As Long)
        mlQuoteReplyStatus = NewStatus
        d.RemoveParameters(False)
        d.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, mlQuoteReplyKey, 0, 0)
        d.AddParameter("@NewStatus", SqlDbType.Int, 16, NewStatus, 0, 0)
        d.ExecNonQuery("sptQuoteReplyChangeStatus")
    End Sub

    Private Sub CreatePO()


        ' Only a MultipleQty of exactly 1 with no option chosen is rejected; in single-quantity
        ' mode mlApprovedQty is ignored.
        If miMultipleQty = 1 And mlApprovedQty = 0 Then
            u.ErrorAdd("You must select a quantity option before creating a PO.")
        Else
            ' A header key of 0 means the insert failed and its error is already recorded, so no
            ' lines are written.
            Dim lPurchaseOrderKey As Long = CreatePOHeader()
            If lPurchaseOrderKey > 0 Then

                Dim dv As DataView = GetDetailDV()
                Dim iCount As Integer = 1
                Dim lKey As Long
                Dim dblQty As Double
                Dim dblCost As Double
                Dim sUnitDescription As String
                Dim dblTotalCost As Double
                For Each drv As DataRowView In dv
                    ' Single-quantity mode always uses the base columns. In multi-option mode the
                    ' chosen index picks the column set: for mlApprovedQty 3 a row uses Quantity3,
                    ' UnitCost3, UnitDescription3 and TotalCost3.
                    If miMultipleQty = 0 Then
                        dblQty = u.OverrideNull(drv("Quantity"), 0, 4)
                        dblCost = u.OverrideNull(drv("UnitCost"), 0, 4)
                        sUnitDescription = u.OverrideNull(drv("UnitDescription"), "")
                        dblTotalCost = u.OverrideNull(drv("TotalCost"), 0, 2)
                    Else
                        Select Case mlApprovedQty
                            Case 1
                                dblQty = u.OverrideNull(drv("Quantity"), 0, 4)
                                dblCost = u.OverrideNull(drv("UnitCost"), 0, 4)
                                sUnitDescription = u.OverrideNull(drv("UnitDescription"), "")
                                dblTotalCost = u.OverrideNull(drv("TotalCost"), 0, 2)
                            Case 2
                                dblQty = u.OverrideNull(drv("Quantity2"), 0, 4)
                                dblCost = u.OverrideNull(drv("UnitCost2"), 0, 4)
                                sUnitDescription = u.OverrideNull(drv("UnitDescription2"), "")
                                dblTotalCost = u.OverrideNull(drv("TotalCost2"), 0, 2)
                            Case 3
                                dblQty = u.OverrideNull(drv("Quantity3"), 0, 4)
                                dblCost = u.OverrideNull(drv("UnitCost3"), 0, 4)
                                sUnitDescription = u.OverrideNull(drv("UnitDescription3"), "")
                                dblTotalCost = u.OverrideNull(drv("TotalCost3"), 0, 2)
                            Case 4
                                dblQty = u.OverrideNull(drv("Quantity4"), 0, 4)
                                dblCost = u.OverrideNull(drv("UnitCost4"), 0, 4)
                                sUnitDescription = u.OverrideNull(drv("UnitDescription4"), "")
                                dblTotalCost = u.OverrideNull(drv("TotalCost4"), 0, 2)
                            Case 5
                                dblQty = u.OverrideNull(drv("Quantity5"), 0, 4)
                                dblCost = u.OverrideNull(drv("UnitCost5"), 0, 4)
                                sUnitDescription = u.OverrideNull(drv("UnitDescription5"), "")
                                dblTotalCost = u.OverrideNull(drv("TotalCost5"), 0, 2)
                            Case 6
                                dblQty = u.OverrideNull(drv("Quantity6"), 0, 4)
                                dblCost = u.OverrideNull(drv("UnitCost6"), 0, 4)
                                sUnitDescription = u.OverrideNull(drv("UnitDescription6"), "")
                                dblTotalCost = u.OverrideNull(drv("TotalCost6"), 0, 2)


                        End Select
                    End If


                    ' Each line copies its own custom fields. A line rejected by the task check
                    ' inside CreatePOLine records an error, but the loop goes on with the
                    ' remaining rows.
                    CreatePOLine(lPurchaseOrderKey, _
                                iCount, _
                                u.OverrideNull(drv("ProjectKey"), 0), _
                                u.OverrideNull(drv("TaskKey"), 0), _
                                u.OverrideNull(drv("ItemKey"), 0), _
                                u.OverrideNull(drv("ClassKey"), 0), _
                                u.OverrideNull(drv("ShortDescription"), ""), _
                                dblQty, _
                                dblCost, _
                                sUnitDescription, _
                                dblTotalCost, _
                                u.OverrideNull(drv("LongDescription"), ""), _
                                CopyCustomFields(u.OverrideNull(drv("CustomFieldKey"), 0)), _
                                u.OverrideNull(drv("OfficeKey"), 0), _
                                u.OverrideNull(drv("DepartmentKey"), 0), _
                                u.OverrideNull(drv("EstimateTaskExpenseKey"), 0) _
                        )
                    iCount += 1
                Next

                ' Queues a client call that opens the new order; it is added whenever a header was
                ' created, even if some lines failed.
                AddScript("po_open", "PurchaseOrderOpen(" & lPurchaseOrderKey & ");")

            End If

        End If


    End Sub

    ''' <summary>
    ''' Inserts the purchase order header from the reply and quote data and returns its identity, or
    ''' 0 on failure. After a successful insert it copies the spec sheet, marks this reply and
    ''' option as approved on the quote, and logs the creation.
    ''' </summary>
    Private Function CreatePOHeader() As Long

        ' Refreshes mRowQuote so the header uses the reply as stored now.
        GetData()

        ' Currency handling: @CurrencyID goes as null with rate 1, while the reply's currency goes
        ' as @PCurrencyID with a rate of 1 from mdExchangeRate.
        mdExchangeRate = 1
        msCurrencyID = u.OverrideNull(mRowQuote("CurrencyID"), "")

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", u.DBValue(s.CompanyKey), 0, 0)
        d.AddParameter("@POKind", SqlDbType.SmallInt, 16, 0, 0, 0)
        d.AddParameter("@PurchaseOrderTypeKey", u.DBValue(mRowQuote("PurchaseOrderTypeKey")), 0, 0)
        d.AddParameter("@PurchaseOrderNumber", System.DBNull.Value, 0, 0)
        d.AddParameter("@VendorKey", u.DBValue(mRowQuote("VendorKey")), 0, 0)
        d.AddParameter("@ProjectKey", u.DBValue(mRowQuote("ProjectKey")), 0, 0)
        d.AddParameter("@TaskKey", u.DBValue(mRowQuote("TaskKey")), 0, 0)
        d.AddParameter("@ItemKey", u.DBValue(mRowQuote("ItemKey")), 0, 0)
        ' The quote's class key is sent only when classes are required for the session; otherwise
        ' the class is null.
        If s.RequireClasses Then
            d.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0), 0, 0)
        Else
            d.AddParameter("@ClassKey", System.DBNull.Value, 0, 0)
        End If

        d.AddParameter("@Contact", u.DBValue(mRowQuote("ContactName")), 0, 0)

        ' Order date and due date are both set to today.
        d.AddParameter("@PODate", u.DBValue(System.DateTime.Today), 0, 0)
        d.AddParameter("@DueDate", u.DBValue(System.DateTime.Today), 0, 0)
        d.AddParameter("@OrderedBy", u.DBValue(mRowQuote("FirstName") & " " & mRowQuote("LastName")), 0, 0)

        'Transfer the quote CF to the PO
        d.AddParameter("@CustomFieldKey", u.DBValue(CopyCustomFields(mRowQuote("CustomFieldKey"))), 0, 0)

        d.AddParameter("@HeaderTextKey", u.DBValue(mRowQuote("HeaderTextKey")), 0, 0)
        d.AddParameter("@FooterTextKey", u.DBValue(mRowQuote("FooterTextKey")), 0, 0)
        d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
        d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
        d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@OrderDisplayMode", SqlDbType.SmallInt, 16, 1, 0, 0)
        d.AddParameter("@BillAt", SqlDbType.SmallInt, 16, 0, 0, 0)
        d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBValue(""), 0, 0)
        d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(""), 0, 0)
        d.AddParameter("@FlightInterval", SqlDbType.TinyInt, u.DBValue(""))
        d.AddParameter("@PrintClientOnOrder", SqlDbType.TinyInt, u.DBValue(""))
        d.AddParameter("@PrintTraffic", SqlDbType.TinyInt, 16, 0, 0, 0)
        d.AddParameter("@PrintOption", SqlDbType.TinyInt, 16, 1, 0, 0)
        d.AddParameter("@GLCompanyKey", u.DBValue(mRowQuote("GLCompanyKey"), 0), 0, 0)
        d.AddParameter("@CompanyAddressKey", u.DBValue(mRowQuote("CompanyAddressKey"), 0), 0, 0)

        d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, System.DBNull.Value, 0, 0)
        d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, 1, 0, 0)
        d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(msCurrencyID), 0, 0)
        d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, mdExchangeRate, 24, 7)

        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptPurchaseOrderInsert")
        ' -1 and -3 get specific messages; other negative results return 0 without a message.
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then
                u.ErrorAdd("This value could not be updated")
            ElseIf d.ReturnValue = -3 Then
                u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
            End If
            CreatePOHeader = 0
        Else
            Dim lIdentity As Long = d.GetIdentity("@oIdentity")

            'copy the spec sheet
            Try
                ' A failing spec sheet copy is caught and ignored, so it never stops the order
                ' from being created.
                d.RemoveParameters(False)
                d.AddParameter("@EntityFrom", SqlDbType.VarChar, 50, "Est", 0, 0)
                d.AddParameter("@EntityFromKey", SqlDbType.Int, 16, mlQuoteKey, 0, 0)
                d.AddParameter("@EntityTo", SqlDbType.VarChar, 50, "PO", 0, 0)
                d.AddParameter("@EntityToKey", SqlDbType.Int, 16, lIdentity, 0, 0)
                d.ExecNonQuery("sptSpecSheetLinkCopy")
            Catch
            End Try

            'update quote info with the reply info
            Dim sSQL As String = "update tQuote "
            ' Storing ApprovedReplyKey and QuoteApprovedQty is what makes GetData and FormatVendor
            ' mark this reply's vendor as (Selected).
            sSQL &= " set ApprovedReplyKey = " & mlQuoteReplyKey
            sSQL &= "     ,QuoteApprovedQty = " & mlApprovedQty
            sSQL &= " where QuoteKey = " & mlQuoteKey

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sSQL, True)


            'Log Event
            If lIdentity > 0 Then
                ' The order is read back so the event log gets its project, order number and
                ' vendor ID.
                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, lIdentity, 0, 0)
                Dim row As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")

                Dim sDescription As String = "Created from quote " & u.OverrideNull(mRowQuote("QuoteNumber"), "")
                f.LogEvent(s, "Purchase Order", lIdentity, "Inserted", u.OverrideBlank(row("ProjectKey"), 0, ""), sDescription, u.OverrideBlank(row("PurchaseOrderNumber")), u.OverrideBlank(row("VendorID"), ""), 0)
            End If
            CreatePOHeader = lIdentity
        End If

    End Function

    ''' <summary>
    ''' Adds one purchase order line after checking the task. On success, when the line came from an
    ''' estimate task expense, it links that expense to the new line and copies the order's vendor
    ''' onto it.
    ''' </summary>
    Protected Sub CreatePOLine(ByVal lPurchaseOrderKey As Long, _
                                ByVal lLineNumber As Long, _
                                ByVal lProjectKey As Long, _
                                ByVal lTaskKey As Long, _
                                ByVal lItemKey As Long, _
                                ByVal lClassKey As Long, _
                                ByVal sShortDescription As String, _
                                ByVal dQuantity As Double, _
                                ByVal cUnitCost As Double, _
                                ByVal sUnitDescription As String, _
                                ByVal cTotalCost As Double, _
                                ByVal sLongDescription As String, _
                                ByVal lCustomFieldKey As Long, _
                                ByVal lOfficeKey As Long, _
                                ByVal lDepartmentKey As Long, _
                                ByVal lEstimateTaskExpenseKey As Long)

        Dim sSQL As String = ""

        ' Lines without a task skip this check; a result of zero or below adds the message for its
        ' code and returns without inserting.
        If lTaskKey > 0 Then
            Dim ValidTaskPercentComplete As Long = f.ValidTaskPercentComplete("tPurchaseOrderDetail", 0, "", lTaskKey, s.UserKey, -1)
            If ValidTaskPercentComplete <= 0 Then
                Select Case ValidTaskPercentComplete
                    Case -1
                        u.ErrorAdd("The task is invalid")
                    Case -2
                        u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
                    Case -3
                        u.ErrorAdd("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
                    Case Else
                        u.ErrorAdd("The task is invalid")
                End Select
                Return
            End If
        End If

        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(lPurchaseOrderKey), 0, 0)
        d.AddParameter("@LineNumber", SqlDbType.Int, 16, 0, 0, 0)
        d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(lProjectKey), 0, 0)
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(lTaskKey), 0, 0)
        d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(lItemKey), 0, 0)
        d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(lClassKey), 0, 0)
        d.AddParameter("@ShortDescription", SqlDbType.VarChar, 300, u.DBValue(sShortDescription), 0, 0)
        d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(dQuantity), 0, 0)
        d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(cUnitCost), 0, 0)
        d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(sUnitDescription), 0, 0)
        d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(cTotalCost), 0, 0)
        ' Lines are inserted billable with no markup and a billable cost equal to the total cost;
        ' taxes and scheduling dates are left empty.
        d.AddParameter("@UnitRate", SqlDbType.Money, 16, 0, 0, 0)
        d.AddParameter("@Billable", SqlDbType.TinyInt, 16, 1, 0, 0)
        d.AddParameter("@Markup", SqlDbType.Decimal, ParameterDirection.Input, 16, 0, 9, 3)
        d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(cTotalCost), 0, 0)
        d.AddParameter("@LongDescription", u.DBValue(sLongDescription), 0, 0)
        d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(lCustomFieldKey), 0, 0)
        d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, System.DBNull.Value, 0, 0)
        d.AddParameter("@OrderDays", SqlDbType.VarChar, 50, System.DBNull.Value, 0, 0)
        d.AddParameter("@OrderTime", SqlDbType.VarChar, 50, System.DBNull.Value, 0, 0)
        d.AddParameter("@OrderLength", SqlDbType.VarChar, 50, System.DBNull.Value, 0, 0)
        d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, 0, 0, 0)
        d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, 0, 0, 0)

        d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(lOfficeKey), 0, 0)
        d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(lDepartmentKey), 0, 0)

        d.AddIdentity("@oIdentity")

        d.ExecNonQuery("sptPurchaseOrderDetailQuoteInsert")
        ' Only -1 and -3 produce messages; other negative results are silent.
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then
                u.ErrorAdd("This value could not be updated")
            ElseIf d.ReturnValue = -3 Then
                u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
            End If
        Else
            If lEstimateTaskExpenseKey > 0 Then
                ' The insert's return value is taken as the new line key for both link statements
                ' below.
                Dim lExpenseKey As Long = d.ReturnValue
                sSQL = "Update tEstimateTaskExpense " & vbNewLine
                sSQL &= "set tEstimateTaskExpense.PurchaseOrderDetailKey = " & lExpenseKey & vbNewLine
                sSQL &= "   ,tEstimateTaskExpense.VendorKey = po.VendorKey " & vbNewLine
                sSQL &= " from tPurchaseOrder po (nolock) " & vbNewLine
                sSQL &= " Where tEstimateTaskExpense.EstimateTaskExpenseKey = " & lEstimateTaskExpenseKey & " " & vbNewLine
                sSQL &= " And po.PurchaseOrderKey = " & lPurchaseOrderKey
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sSQL, True)

                sSQL = "Insert tEstimateTaskExpenseOrder (EstimateTaskExpenseKey, PurchaseOrderDetailKey) "
                sSQL &= " values  (" & lEstimateTaskExpenseKey & ", " & lExpenseKey & ") "
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sSQL, True)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Returns a copy of the given custom-field set, or 0 when the key is 0 or negative so the new
    ''' record has none.
    ''' </summary>
    Private Function CopyCustomFields(ByVal lCustomFieldKey As Long) As Long
        If lCustomFieldKey > 0 Then
            moCF.Session = s
            Return moCF.Copy(lCustomFieldKey)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' True when any detail line of this quote is tied to an estimate that is not yet approved;
    ''' otherwise the function ends without a return and yields False.
    ''' </summary>
    Public Function HasUnapprovedEstimate() As Boolean
        Dim sSQL As String = "SELECT COUNT(qd.QuoteDetailKey) FROM tQuoteDetail qd (NOLOCK) "
        sSQL &= " INNER JOIN tQuote q (NOLOCK) ON q.QuoteKey = qd.QuoteKey "
        sSQL &= " INNER JOIN tEstimateTaskExpense ete (NOLOCK) ON qd.QuoteDetailKey = ete.QuoteDetailKey "
        sSQL &= " INNER JOIN tEstimate e (NOLOCK) ON ete.EstimateKey = e.EstimateKey "
        sSQL &= " WHERE q.QuoteKey = " & mlQuoteKey
        ' An estimate counts as approved when it has an external approver and external status 4,
        ' or has none and internal status 4. Example: ExternalApprover 12 with ExternalStatus 2 is
        ' counted, so the result is True.
        sSQL &= " AND  NOT ((isnull(e.ExternalApprover, 0) > 0 AND e.ExternalStatus = 4 ) "
        sSQL &= " OR (isnull(e.ExternalApprover, 0) = 0 AND e.InternalStatus = 4 )) "
        d.RemoveParameters(False)

        Dim lCount As Long = CLng(d.ExecScalar(CommandType.Text, sSQL))
        If lCount > 0 Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' Passes the reply and the chosen option to sptQuoteReplyToEstimate, sets the status message
    ''' and raises reloadEstimateExpenses on the client.
    ''' </summary>
    Private Sub UpdateEstimate()
        d.RemoveParameters(False)
        d.AddParameter("@QuoteReplyKey", mlQuoteReplyKey, 0, 0)
        d.AddParameter("@ApprovedQty", mlApprovedQty, 0, 0)
        d.ExecNonQuery("sptQuoteReplyToEstimate")
        msStatus = "(Vendor Selected / Updated Estimate)"
        AddRaiseEventScript("reloadEstimateExpenses")
    End Sub

    ''' <summary>
    ''' Maps the three known statuses to text; any other value returns Nothing, giving an empty
    ''' status name.
    ''' </summary>
    Private Function GetStatusString() As String

        Select Case mlQuoteReplyStatus
            Case 1
                GetStatusString = "Reply Not Completed"
            Case 2
                GetStatusString = "Reply Not Finalized"
            Case 3
                GetStatusString = "Reply Completed"
        End Select

    End Function

    ''' <summary>
    ''' Sends the email_reply page body for this quote and reply to the reply's vendor address, from
    ''' the user's address when set, otherwise from the system address.
    ''' </summary>
    Private Sub SendEmail()

        Dim smtp As New GALTEVIO.Framework.SMTP(s, Nothing)
        With smtp
            .GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_reply.aspx", "QuoteKey=" & mlQuoteKey & "&QuoteReplyKey=" & mlQuoteReplyKey, False), False, True)
            .Subject = "The Quote you Requested"
            .AddTo(msEmail, "")
            If s.UserEmail.Length > 0 Then
                .From = s.UserEmail
            Else
                .From = s.SystemEmail("Quotes@mailhost.example")
            End If
            .SendMail("", "", 0)
        End With

    End Sub

    ''' <summary>
    ''' Emails every vendor row that sptQuoteReplyGetVendor returns for the given reply, using an
    ''' email_quote page body with Action=2.
    ''' </summary>
    Private Sub SendEmail(ByVal quoteReplyKey As Long)

        Dim smtp As New GALTEVIO.Framework.SMTP(s, Nothing)
        d.RemoveParameters(False)
        d.AddParameter("@QuoteReplyKey", quoteReplyKey, 0, 0)
        Dim dv As DataView = d.ExecuteDataView("sptQuoteReplyGetVendor")
        For Each drv As DataRowView In dv
            With smtp
                ' When the body cannot be built, an error is recorded and that row is skipped;
                ' later rows are still tried.
                If .GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_quote.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&QuoteKey=" & drv("QuoteKey") & "&QuoteReplyKey=" & drv("QuoteReplyKey") & "&VendorKey=" & drv("VendorKey") & "&ContactKey=" & drv("ContactKey"), False), False, True) Then
                    .Subject = "A quote has been requested"
                    ' The same mail object is reused across rows, so recipients are cleared to
                    ' keep each message to that row's address.
                    .Recipients.Clear()
                    .AddTo(u.OverrideNull(drv("Email")), "")
                    If s.UserEmail.Length > 0 Then
                        .From = s.UserEmail
                    Else
                        .From = s.SystemEmail("Quotes@mailhost.example")
                    End If
                    .SendMail("", "", 0)
                Else
                    u.ErrorAdd("There was an error sending the email notification")
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Quote-level attachments are keyed by the quote key under the Quotes entity; the flag is set
    ''' when rows come back.
    ''' </summary>
    Private Sub GetAttachments()

        d.RemoveParameters(False)
        d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "Quotes", 0, 0)
        d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlQuoteKey, 0, 0)
        AttList.Theme = mlTheme
        AttList.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
        AttList.DataBind()

        If d.Populated Then
            mbHasAttachments = True
        End If

    End Sub

    ''' <summary>
    ''' Same as GetAttachments, but for files attached to this reply under the QuoteReply entity.
    ''' </summary>
    Private Sub GetReplyAttachments()

        d.RemoveParameters(False)
        d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "QuoteReply", 0, 0)
        d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlQuoteReplyKey, 0, 0)
        ReplyAttList.Theme = mlTheme
        ReplyAttList.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
        ReplyAttList.DataBind()

        If d.Populated Then
            mbHasReplyAttachments = True
        End If

    End Sub

    ''' <summary>
    ''' Never assigns a result, so it returns False; Page_Load ignores the value.
    ''' </summary>
    Private Function RemoveAttachment(ByVal AttachmentKey As Long) As Boolean

        f.DeleteAttachment(AttachmentKey, s.CompanyKey, s.UserKey)

    End Function

    ''' <summary>
    ''' Uses the quote's own field-set instance when it has one; otherwise it starts from the header
    ''' field set of the quote's purchase order type.
    ''' </summary>
    Private Sub LoadCF()

        moCF.Session = s

        If mlCustomFieldKey = 0 Then
            moCF.FieldSetKey = GetAEFieldSet()
        Else
            moCF.ObjectFieldSetKey = mlCustomFieldKey
        End If

        moCF.GetData()

    End Sub

    ''' <summary>
    ''' Returns 0 when the quote has no purchase order type or the type row is not found.
    ''' </summary>
    Private Function GetAEFieldSet() As Long

        If mlPurchaseOrderTypeKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderTypeKey", mlPurchaseOrderTypeKey, 0, 0)
            row = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
            If d.Populated Then
                Return u.OverrideNull(row("HeaderFieldSetKey"), 0)
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Option values match mlApprovedQty and the cases in CreatePO. Example: labels 100, blank and
    ''' 500 produce options 0, 1 and 3. The 0 placeholder is what CreatePO rejects.
    ''' </summary>
    Protected Function ApprovedQtyDD() As String
        ApprovedQtyDD = "<option value='0'>Select an option before creating a PO</option>"

        If msQuote1.Length > 0 Then ApprovedQtyDD &= "<option value='1'>" & Server.HtmlEncode(msQuote1) & "</option>"
        If msQuote2.Length > 0 Then ApprovedQtyDD &= "<option value='2'>" & Server.HtmlEncode(msQuote2) & "</option>"
        If msQuote3.Length > 0 Then ApprovedQtyDD &= "<option value='3'>" & Server.HtmlEncode(msQuote3) & "</option>"
        If msQuote4.Length > 0 Then ApprovedQtyDD &= "<option value='4'>" & Server.HtmlEncode(msQuote4) & "</option>"
        If msQuote5.Length > 0 Then ApprovedQtyDD &= "<option value='5'>" & Server.HtmlEncode(msQuote5) & "</option>"
        If msQuote6.Length > 0 Then ApprovedQtyDD &= "<option value='6'>" & Server.HtmlEncode(msQuote6) & "</option>"

    End Function

    ''' <summary>
    ''' The link carries the quote, reply and attachment keys so Page_Load can remove the file and
    ''' reload the same reply.
    ''' </summary>
    Protected Function FormatRemove(ByVal row As DataRowView) As String

        FormatRemove = "<a href=""" & u.BuildLink("quote_replies.aspx", "QuoteKey=" & mlQuoteKey & "&AttachmentKey=" & row("AttachmentKey") & "&PostAction=Remove&QuoteReplyKey=" & mlQuoteReplyKey, False) & """>Remove</a>"

    End Function

    ''' <summary>
    ''' Builds the footer under a detail line: the line's custom fields, its long description with
    ''' line breaks kept, and a comments box read back by Update.
    ''' </summary>
    Protected Function FormatFooter(ByVal row As DataRowView) As String
        'Get Comments

        Dim lFieldSetKey As Long = u.OverrideNull(row("CustomFieldKey"), 0)
        If lFieldSetKey > 0 Then
            ' This is the shared page-level object, so it keeps this line's field set after the
            ' function ends; setting oCF to Nothing clears only the local reference.
            Dim oCF As GALTEVIO.Framework.Controls.CustomFields = Me.moCF
            oCF.ObjectFieldSetKey = lFieldSetKey

            FormatFooter = "<table border='0' cellspacing='0' cellpadding='0'>" _
                & oCF.RenderForDisplay(s, False) _
                & "</table>"
            oCF = Nothing
        End If

        ' The description is HTML-encoded before line breaks become br tags, so the inserted tags
        ' are not escaped.
        Dim sLongDescription As String = u.OverrideNull(row("LongDescription"), "")
        If sLongDescription.Length > 0 Then
            FormatFooter &= Replace(Server.HtmlEncode(sLongDescription), vbCrLf, "<br>") & "<br>"
        End If

        'Comments:
        FormatFooter &= "<br>Comments:<br><textarea rows=3 cols=60 name='" & row("QuoteDetailKey") & "_Comments' class='textbox'>" & Server.HtmlEncode(u.OverrideNull(row("Comments"), "")) & "</textarea>"



    End Function

    ''' <summary>
    ''' Same footer as FormatFooter, with the short description added before the long one.
    ''' </summary>
    Protected Function FormatFooterMultiple(ByVal row As DataRowView) As String
        'Get Comments

        Dim lFieldSetKey As Long = u.OverrideNull(row("CustomFieldKey"), 0)
        If lFieldSetKey > 0 Then
            Dim oCF As GALTEVIO.Framework.Controls.CustomFields = Me.moCF
            oCF.ObjectFieldSetKey = lFieldSetKey

            FormatFooterMultiple = "<table border='0' cellspacing='0' cellpadding='0'>" _
                & oCF.RenderForDisplay(s, False) _
                & "</table>"
            oCF = Nothing
        End If

        Dim sShort As String = u.OverrideNull(row("ShortDescription"), "")
        If sShort.Length > 0 Then
            FormatFooterMultiple &= Replace(Server.HtmlEncode(sShort), vbCrLf, "<br>") & "<br>"
        End If
        Dim sLongDescription As String = u.OverrideNull(row("LongDescription"), "")
        If sLongDescription.Length > 0 Then
            FormatFooterMultiple &= Replace(Server.HtmlEncode(sLongDescription), vbCrLf, "<br>") & "<br>"
        End If

        'Comments:
        FormatFooterMultiple &= "<br>Comments:<br><textarea rows=3 cols=60 name='" & row("QuoteDetailKey") & "_Comments' class='textbox'>" & Server.HtmlEncode(u.OverrideNull(row("Comments"), "")) & "</textarea>"

    End Function

    ''' <summary>
    ''' Option 1 unit-cost box; its name must match the UnitCost1_key field read by Update, and
    ''' CalcTotal gets the option index and key.
    ''' </summary>
    Protected Function FormatUnitCost(ByVal row As DataRowView) As String

        Dim lKey As Long = u.OverrideNull(row("QuoteDetailKey"), 0)

        FormatUnitCost = "<input type='text' name='UnitCost1_" & lKey & "' class='textbox' size='10' value='" & u.OverrideNull(row("UnitCost"), 0, 4) & "' onchange='CalcTotal(1, " & lKey & ");'>"

    End Function

    ''' <summary>
    ''' Option 1 total box, rounded to 2 places; editing it calls CalcUnitCost for the same option
    ''' and key.
    ''' </summary>
    Protected Function FormatTotalCost(ByVal row As DataRowView) As String
        Dim lKey As Long = u.OverrideNull(row("QuoteDetailKey"), 0)

        FormatTotalCost = "<input type='text' name='TotalCost1_" & lKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost"), 0, 2), 2) & "' onchange='CalcUnitCost(1, " & lKey & ");'>"

    End Function

    ''' <summary>
    ''' Renders one detail line as a table with a header row, a row for each labelled option and a
    ''' footer row; all rows share one alternating class.
    ''' </summary>
    Protected Function FormatCostMultiple(ByVal row As DataRowView) As String
        Dim sb As New System.Text.StringBuilder
        If msListClass = "list2" Then
            msListClass = "list1"
        Else
            msListClass = "list2"
        End If
        Dim lKey As Long = u.OverrideNull(row("QuoteDetailKey"), 0)

        sb.Append("<table cellpadding='0' cellspacing='0' border='0'>")

        sb.Append("<tr>")
        sb.Append("<td class='listheader'>&nbsp;</td><td class='listheader'>Option</td><td class='listheader'>Qty</td><td class='listheader'>Units</td><td class='listheader'>Unit Cost</td><td class='listheader'>Total Cost</td>")
        sb.Append("</tr>")

        ' Each option row shows its label and quantity, keeps the quantity in a hidden
        ' QuantityN_key field, and writes UnitCostN_key and TotalCostN_key inputs. Example: key
        ' 57, option 2 gives UnitCost2_57.
        If Len(u.OverrideNull(row("Quote1"), "")) > 0 Then
            Dim sQty As String = u.OverrideNull(row("Quantity"), 0, 2).ToString
            sb.Append("<tr><td width='1' class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote1"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty)
            sb.Append("<input type='hidden' name='Quantity1_" & lKey & "' value='" & sQty & "'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='UnitCost1_" & lKey & "' class='textbox' size='10' value='" & u.OverrideNull(row("UnitCost"), 0, 4) & "' onchange='CalcTotal(1," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='TotalCost1_" & lKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost"), 0, 2), 2) & "' onchange='CalcUnitCost(1," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("</tr>")
        End If

        If Len(u.OverrideNull(row("Quote2"), "")) > 0 Then
            Dim sQty As String = u.OverrideNull(row("Quantity2"), 0, 2).ToString
            sb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote2"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty)
            sb.Append("<input type='hidden' name='Quantity2_" & lKey & "' value='" & sQty & "'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription2")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='UnitCost2_" & lKey & "' class='textbox' size='10' value='" & u.OverrideNull(row("UnitCost2"), 0, 4) & "' onchange='CalcTotal(2," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='TotalCost2_" & lKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost2"), 0, 2), 2) & "' onchange='CalcUnitCost(2," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("</tr>")
        End If

        If Len(u.OverrideNull(row("Quote3"), "")) > 0 Then
            Dim sQty As String = u.OverrideNull(row("Quantity3"), 0, 2).ToString
            sb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote3"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty)
            sb.Append("<input type='hidden' name='Quantity3_" & lKey & "' value='" & sQty & "'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription3")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='UnitCost3_" & lKey & "' class='textbox' size='10' value='" & u.OverrideNull(row("UnitCost3"), 0, 4) & "' onchange='CalcTotal(3," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='TotalCost3_" & lKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost3"), 0, 2), 2) & "' onchange='CalcUnitCost(3," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("</tr>")
        End If

        If Len(u.OverrideNull(row("Quote4"), "")) > 0 Then
            Dim sQty As String = u.OverrideNull(row("Quantity4"), 0, 2).ToString
            sb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote4"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty)
            sb.Append("<input type='hidden' name='Quantity4_" & lKey & "' value='" & sQty & "'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription4")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='UnitCost4_" & lKey & "' class='textbox' size='10' value='" & u.OverrideNull(row("UnitCost4"), 0, 4) & "' onchange='CalcTotal(4," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='TotalCost4_" & lKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost4"), 0, 2), 2) & "' onchange='CalcUnitCost(4," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("</tr>")
        End If

        If Len(u.OverrideNull(row("Quote5"), "")) > 0 Then
            Dim sQty As String = u.OverrideNull(row("Quantity5"), 0, 2).ToString
            sb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote5"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty)
            sb.Append("<input type='hidden' name='Quantity5_" & lKey & "' value='" & sQty & "'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription5")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='UnitCost5_" & lKey & "' class='textbox' size='10' value='" & u.OverrideNull(row("UnitCost5"), 0, 4) & "' onchange='CalcTotal(5," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='TotalCost5_" & lKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost5"), 0, 2), 2) & "' onchange='CalcUnitCost(5," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("</tr>")
        End If

        If Len(u.OverrideNull(row("Quote6"), "")) > 0 Then
            Dim sQty As String = u.OverrideNull(row("Quantity6"), 0, 2).ToString
            sb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote6"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty)
            sb.Append("<input type='hidden' name='Quantity6_" & lKey & "' value='" & sQty & "'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription6")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='UnitCost6_" & lKey & "' class='textbox' size='10' value='" & u.OverrideNull(row("UnitCost6"), 0, 4) & "' onchange='CalcTotal(6," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>")
            sb.Append("<input type='text' name='TotalCost6_" & lKey & "' class='textbox' size='10' value='" & Math.Round(u.OverrideNull(row("TotalCost6"), 0, 2), 2) & "' onchange='CalcUnitCost(6," & lKey & ");'>")
            sb.Append("</td>")
            sb.Append("</tr>")
        End If

        ' The footer spans the five data columns and adds the custom fields, descriptions and
        ' comments box for this line.
        sb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td><td class='" & msListClass & "' colspan=5>")
        sb.Append(FormatFooterMultiple(row))
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</table>")

        Return sb.ToString

    End Function


    ''' <summary>
    ''' Returns the formatted reply total for option 1 to 6 (ReplyTotal for option 1, ReplyTotalN
    ''' for the rest), N/A for an unlabelled option, and Nothing for any other index.
    ''' </summary>
    Protected Function FormatReplyTotal(ByVal iQuoteNumber As Integer, ByVal row As DataRowView) As String

        Select Case iQuoteNumber
            Case 1
                If Len(msQuote1) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal"), 0, 2), s.Culture, 2).ToString
                End If
            Case 2
                If Len(msQuote2) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal2"), 0, 2), s.Culture, 2).ToString
                End If
            Case 3
                If Len(msQuote3) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal3"), 0, 2), s.Culture, 2).ToString
                End If
            Case 4
                If Len(msQuote4) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal4"), 0, 2), s.Culture, 2).ToString
                End If
            Case 5
                If Len(msQuote5) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal5"), 0, 2), s.Culture, 2).ToString
                End If
            Case 6
                If Len(msQuote6) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal6"), 0, 2), s.Culture, 2).ToString
                End If
        End Select

    End Function

    ''' <summary>
    ''' Returns a link calling the client EmailQuote function with this reply's key, only when a row
    ''' is given and the quote status is not 1; otherwise Nothing.
    ''' </summary>
    Protected Function ResendEmail(ByVal row As DataRowView) As String
        If Not IsNothing(row) And miQuoteStatus <> 1 Then
            Return "<a href=""javascript:EmailQuote(" & u.OverrideNull(row("QuoteReplyKey")) & ");"">Resend Email</a>"
        End If
    End Function
    ''' <summary>
    ''' An ApprovedVendor value of 1 appends (Selected) to the company name.
    ''' </summary>
    Protected Function FormatVendor(ByVal row As DataRowView) As String
        Dim sVendor As String = u.OverrideNull(row("CompanyName"), "")
        Dim lApprovedVendor As Long = u.OverrideNull(row("ApprovedVendor"), 0)
        If lApprovedVendor = 1 Then
            sVendor &= " (Selected)"
        End If
        Return sVendor
    End Function


End Class
End Namespace
